' Lists SQL Server instance records in a read-only DataGrid and lets the user add or edit them
' through a CS400011 dialog, delete them after confirmation with an audit entry, or export the
' grid to Excel. On load the form applies its column styles and then fills the grid via
' TomaCatalogo, which runs again after every dialog or deletion so the grid and the Edit, Delete
' and Excel buttons match the current row count. TomaValor copies the selected row into the
' private fields that the edit, delete and audit code read afterwards. The Excel export drives
' Excel through late-bound COM calls.
Imports LORVAVEX.Datos
Imports System.Data.OleDb
Imports LORVAVEX.Datos.CLS_GENERAL


Namespace ESPIRIT.CONSOLIDA
Public Class CS300010
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Holds the last result of GetInstanciasSql and is bound directly to dgDatos; TomaCatalogo
    ''' replaces it on every reload.
    ''' </summary>
    Private dtINSTANCIASSQL As New DataTable
    Private lcontinua As Boolean = False
    ''' <summary>
    ''' These fields are filled by TomaValor from the selected row and stay stale until it runs
    ''' again, so edit and delete call it first.
    ''' </summary>
    Private _RegID As Integer
    Private Operacion As String
    Private _descripcionBITA As String
    Private _NomServidor As String
    Private _NomInstancia As String
    Private _UsuarioSql As String
    Private _PassSql As String
    Private _BaseEspirit As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub CS300010_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Try
            ' Shows the form before loading so it is visible while the styles and data load; if
            ' any step throws, the message is shown and lcontinua stays False.
            Me.Show()
            SetTableStyle_()
            SetCatalogosGenerales()
            lcontinua = True
        Catch ex As Exception
            MessageBox.Show("CS300010_Load : " + ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Dispose(True) closes the form and releases its controls in one step.
        Me.Dispose(True)
    End Sub

    Private Sub SetCatalogosGenerales()
        TomaCatalogo()
    End Sub

    Private Sub TomaCatalogo()
        Try

            ' A Nothing result and an empty table are both handled the same way below: the grid is
            ' unbound.
            dtINSTANCIASSQL = GetInstanciasSql(0)

            If dtINSTANCIASSQL IsNot Nothing Then
                If dtINSTANCIASSQL.Rows.Count > 0 Then
                    dgDatos.DataSource = dtINSTANCIASSQL
                    ' Highlights the first row so an immediate Edit or double-click has a current
                    ' record.
                    dgDatos.Select(0)
                Else
                    dgDatos.DataSource = Nothing
                End If
            Else
                dgDatos.DataSource = Nothing
            End If

            ' IIf returns Object, which is converted to Boolean here; all three buttons depend on
            ' at least one row being present.
            btnEditar.Enabled = IIf(dtINSTANCIASSQL IsNot Nothing AndAlso dtINSTANCIASSQL.Rows.Count > 0, True, False)
            btnBorrar.Enabled = IIf(dtINSTANCIASSQL IsNot Nothing AndAlso dtINSTANCIASSQL.Rows.Count > 0, True, False)
            btnExcel.Enabled = IIf(dtINSTANCIASSQL IsNot Nothing AndAlso dtINSTANCIASSQL.Rows.Count > 0, True, False)

        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " + ex.Message)
        End Try
    End Sub


    Private Sub SetTableStyle_()
        Try
            Dim tsNew As DataGridTextBoxColumn
            Dim ts As DataGridTableStyle

            Me.dgDatos.AllowNavigation = True

            ' Relies on a table style already existing at index 0; if there is none, Item(0)
            ' throws and the Catch reports it, leaving the grid unstyled.
            ts = Me.dgDatos.TableStyles.Item(0)

            tsNew = New DataGridTextBoxColumn()
            ' MappingName must match the DataTable column name exactly or the column shows
            ' nothing; a width of 0 keeps ID in the style but hides it on screen.
            tsNew.MappingName = "ID"
            tsNew.HeaderText = "ID"
            tsNew.Alignment = HorizontalAlignment.Left
            tsNew.Width = 0
            ts.GridColumnStyles.Add(tsNew)

            tsNew = New DataGridTextBoxColumn()
            tsNew.MappingName = "NOMBRE_SERVIDOR"
            tsNew.HeaderText = "Nombre Servidor"
            tsNew.Alignment = HorizontalAlignment.Left
            tsNew.Width = 115
            tsNew.NullText = ""
            ts.GridColumnStyles.Add(tsNew)

            tsNew = New DataGridTextBoxColumn()
            tsNew.MappingName = "INSTANCIA_SQL"
            tsNew.HeaderText = "Instancia SQL"
            tsNew.Alignment = HorizontalAlignment.Left
            tsNew.Width = 198
            tsNew.NullText = ""
            ts.GridColumnStyles.Add(tsNew)

            tsNew = New DataGridTextBoxColumn()
            tsNew.MappingName = "USUARIO_SQL"
            tsNew.HeaderText = "Usuario"
            tsNew.Alignment = HorizontalAlignment.Left
            tsNew.Width = 95
            tsNew.NullText = ""
            ts.GridColumnStyles.Add(tsNew)

            tsNew = New DataGridTextBoxColumn()
            tsNew.MappingName = "PASSWORD_SQL"
            tsNew.HeaderText = "Password SQL"
            tsNew.Alignment = HorizontalAlignment.Left
            ' A width of 0 hides the password in the grid, while its value is still read from the
            ' row by TomaValor.
            tsNew.Width = 0
            tsNew.NullText = ""
            ts.GridColumnStyles.Add(tsNew)

            tsNew = New DataGridTextBoxColumn()
            tsNew.MappingName = "BASE_ESPIRIT"
            tsNew.HeaderText = "Base ESPIRIT"
            tsNew.Alignment = HorizontalAlignment.Left
            tsNew.Width = 170
            tsNew.NullText = ""
            ts.GridColumnStyles.Add(tsNew)

            tsNew = New DataGridTextBoxColumn()
            tsNew.MappingName = "TIPO_BASE"
            tsNew.HeaderText = "Tipo Base"
            tsNew.Alignment = HorizontalAlignment.Left
            tsNew.Width = 100
            tsNew.NullText = ""
            ts.GridColumnStyles.Add(tsNew)

            ' Makes the whole table style non-editable; changes go only through the CS400011
            ' dialog.
            ts.ReadOnly = True
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " + ex.Message)
        End Try
    End Sub
    Private Sub TomaValor()
        Try
            Dim bmAsunto As BindingManagerBase
            Dim ldt As DataTable

            ldt = CType(dgDatos.DataSource, DataTable)

            If ldt IsNot Nothing Then
                If ldt.Rows.Count > 0 Then
                    ' The BindingManagerBase for the same DataSource and DataMember gives the row
                    ' the grid considers current, which can differ from the highlighted row if
                    ' only the selection changed.
                    bmAsunto = dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember)
                    Dim drv As DataRowView = CType(bmAsunto.Current, DataRowView)

                    With drv.Row
                        ' A DBNull in the ID column fails the conversion. The Catch reports it,
                        ' and the remaining fields keep their old values. A DBNull in a text
                        ' column becomes an empty string.
                        _RegID = .Item("ID")
                        _NomServidor = .Item("NOMBRE_SERVIDOR").ToString()
                        _NomInstancia = .Item("INSTANCIA_SQL").ToString()
                        _UsuarioSql = .Item("USUARIO_SQL").ToString()
                        _PassSql = .Item("PASSWORD_SQL").ToString()
                        _BaseEspirit = .Item("BASE_ESPIRIT").ToString()
                    End With
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("TomaValor : " + ex.Message)
        End Try
    End Sub


    Private Sub btnNuevo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNuevo.Click

        Operacion = "A"
        ' The dialog is modal; after it closes it is disposed and the grid reloads so a newly
        ' added record appears. RegID 0 is sent for a new record.
        Dim lObjeto As New CS400011
        lObjeto.Operacion = Operacion.Trim()
        lObjeto.RegID = 0
        lObjeto.ShowDialog()
        lObjeto.Dispose()
        TomaCatalogo()
    End Sub

    Private Sub btnEditar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick
        ' Needed because a double-click on the grid also reaches this handler, even when the
        ' button is disabled for an empty grid.
        If Not btnEditar.Enabled Then Exit Sub
        TomaValor()
        Operacion = "E"
        Dim lObjeto As New CS400011
        lObjeto.Operacion = Operacion.Trim()
        lObjeto.RegID = _RegID
        lObjeto.ShowDialog()
        lObjeto.Dispose()
        TomaCatalogo()
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Try

            ' Reads the selected row before deleting, because the audit text below is built from
            ' these fields after the record is gone.
            TomaValor()
            Operacion = "B"

            ' Button2 makes No the default, so pressing Enter does not delete.
            If MessageBox.Show("Desea Borrar la Instancia de SQL", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

                BorraInstanciasSql(_RegID)

                'insertando bitácora
                _descripcionBITA = "INSTANCIAS SQL, Operacion: BORRAR "
                _descripcionBITA = _descripcionBITA + " Nombre Servidor : " + Me._NomServidor.Trim()
                _descripcionBITA = _descripcionBITA + ", Instancia SQL : " + Me._NomInstancia.Trim()
                _descripcionBITA = _descripcionBITA + ", Usuario SQL : " + Me._UsuarioSql.Trim()
                ' The password is masked in the audit text instead of being copied from _PassSql.
                _descripcionBITA = _descripcionBITA + ", Password SQL : " + "*****"
                _descripcionBITA = _descripcionBITA + ", Base ESPIRIT : " + Me._BaseEspirit.Trim()
                CreaBitacora()
            End If

            ' Reloads whether or not the user confirmed, so the grid and button states are
            ' refreshed either way.
            TomaCatalogo()


        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click  : " + ex.Message)
        End Try

    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim _Cell As New DataGridCell
        ' Forces the current cell back to column 0 of the row just entered and selects the whole
        ' row, so the grid acts as a row picker instead of a cell editor.
        _Cell.RowNumber = dgDatos.CurrentRowIndex
        _Cell.ColumnNumber = 0
        dgDatos.CurrentCell = _Cell
        dgDatos.Select(_Cell.RowNumber)
    End Sub

    Private Sub CreaBitacora()
        Try

            Dim oCls As New CLS_PARAMETROS

            ' Mid is 1-based; a 2,500-character description keeps only its first 2,000 characters,
            ' and shorter text passes through unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            With oCls
                .Bita_Fecha = Now.Date
                ' HH gives a 24-hour clock, so 2:05:09 PM is stored as 14:05:09.
                .Bita_Hora = Format(Date.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim()
                .Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Me.Name
                .Bita_Descripcion = _descripcionBITA
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " + ex.Message)
        End Try


    End Sub


    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click

        ' Nuevo, Editar, Borrar and Cerrar are disabled during the export and re-enabled
        ' afterwards, including Editar and Borrar regardless of their state before.
        btnNuevo.Enabled = False
        btnEditar.Enabled = False
        btnBorrar.Enabled = False
        btnCerrar.Enabled = False

        Me.ExportaDataGridToExcel(Me.dgDatos)

        btnNuevo.Enabled = True
        btnEditar.Enabled = True
        btnBorrar.Enabled = True
        btnCerrar.Enabled = True
    End Sub

    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)

        Const maximoCol As Integer = 200
        Dim Col As Integer
        Dim Fil As Integer
        Dim Excel As Object = Nothing
        ' With an upper bound of 200, each array has indices 0 to 200, so it has room for 201
        ' exported columns.
        Dim ArrCol(maximoCol) As String
        Dim ArrFld(maximoCol) As String
        Dim rs As DataRow

        Dim ts As DataGridTableStyle
        Dim tsc As DataGridColumnStyle
        Dim nmCol As Integer
        Dim Titulo As String
        Dim culturaOriginal As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture

        Try
            If Datos.DataSource Is Nothing Then
                Windows.Forms.MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Windows.Forms.MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' Excel rows and columns are 1-based, so headers go in row 1 and the zero-based array
            ' index Col is written to column Col + 1.
            Fil = 1
            Col = 0
            nmCol = 0

            If Datos.TableStyles.Item(0) IsNot Nothing Then

                ts = Datos.TableStyles.Item(0)

                For Each tsc In ts.GridColumnStyles

                    ' The password column is skipped, so it never reaches the spreadsheet; if the
                    ' style holds only the seven columns from SetTableStyle_, nmCol ends at 6,
                    ' which gives Excel columns 1 to 6.
                    If tsc.MappingName <> "PASSWORD_SQL" Then
                        ArrCol(nmCol) = tsc.HeaderText
                        ArrFld(nmCol) = tsc.MappingName
                        nmCol += 1
                    End If
                Next

            End If

            ' CreateObject starts Excel through late binding, so every member used on Excel below
            ' is resolved at run time.
            Excel = CreateObject("Excel.Application")
            ' The culture is restored when the export ends.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

            'libro de trabajo
            With Excel
                ' A new workbook created here has exactly one sheet, and that sheet receives the
                ' data.
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                For Col = 0 To nmCol - 1
                    Titulo = ArrCol(Col)
                    .Cells(Fil, Col + 1).Value = Titulo
                Next
                Fil += 1
                For Each rs In CType(Datos.DataSource, DataTable).Rows
                    Col = 1
                    Dim ncolum As Integer = 0
                    For Col = 0 To nmCol - 1
                        ' Each cell value is looked up by column name in the DataRow instead of by
                        ' grid position, so the order of the exported columns follows the table
                        ' style.
                        .Cells(Fil, Col + 1).Value = rs(ArrFld(Col).Trim())
                    Next
                    Fil += 1
                Next

                ' Excel is made visible only after all cells are written, and it stays open for
                ' the user after the export ends.
                Excel.Visible = True
            End With
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " + ex.Message)
        Finally
            ' Runs on success and on failure, so the thread culture is restored and the COM
            ' reference is released in both cases.
            System.Threading.Thread.CurrentThread.CurrentCulture = culturaOriginal
            If Excel IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(Excel)
            End If
        End Try

    End Sub


End Class
End Namespace
