' Lists the backup catalog in a read-only grid and lets the user add, edit, delete or export
' entries to Excel. On load the grid's column styles are built first, then TomaCatalogo fills the
' grid from ZALBENO.RESPALDO.CLS_CATALOGOS.GetCatalogoRespaldo. Edit and delete both call
' TomaValor, which copies the current grid row into CveResp, _desRespa and _Activado. New and edit
' open NR100040 as a modal dialog, and every path that changes data ends by calling TomaCatalogo
' again. Delete runs two SQL deletes in one transaction and then writes an audit record through
' CreaBitacora.
Imports LORVAVEX.ESPIRIT.RELACION.Datos
Imports System.Data.SqlClient
Imports System.Drawing.Printing


Namespace ESPIRIT.RESPALDO
Public Class NR100030
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the catalog as last loaded; TomaCatalogo replaces it on every reload and binds it to
    ''' the grid.
    ''' </summary>
    Dim dtCATRESPALDOS As New DataTable

    ''' <summary>
    ''' Key of the selected row, set by TomaValor; it stays Nothing until a row has been read, which
    ''' btnEditar_Click checks.
    ''' </summary>
    Dim CveResp As String
    Dim _desRespa As String
    Dim _Activado As String
    Dim lcontinua As Boolean = False
    ''' <summary>
    ''' Operation code: "A" for new and "E" for edit, both passed to NR100040; "B" is set for
    ''' delete.
    ''' </summary>
    Dim Operacion As String
    Public Property usuario As String
    ''' <summary>
    ''' Audit text built by the delete handler; CreaBitacora cuts it to 2000 characters before
    ''' saving.
    ''' </summary>
    Dim _descripcionBITA As String


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "FUNCIONES PARA INICIALIZAR FORMULARIO"

    ''' <summary>
    ''' Column styles are built before the catalog is loaded; lcontinua becomes True only if both
    ''' steps finish without an exception.
    ''' </summary>
    Private Sub NR100030_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            Me.Show()
            'CREA EL ESTILO DEL DATAGRID
            Call SetTableStyle_()

            Call SetCatalogosGenerales()
            lcontinua = True
        Catch ex As Exception

            MessageBox.Show("NR100030_Load : " & ex.Message)

        End Try

    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click

        Me.Dispose(True)

    End Sub

#End Region

#Region "proceso principal"

    Private Sub SetCatalogosGenerales()

        Call TomaCatalogo()

    End Sub

#End Region

#Region "TomaCatalogo"

    Private Sub TomaCatalogo()

        Try

            ' The result may be Nothing or an empty table. Both cases clear the grid and disable
            ' edit, delete and export, so those actions are not offered on an empty list. New
            ' stays enabled.
            dtCATRESPALDOS = ZALBENO.RESPALDO.CLS_CATALOGOS.GetCatalogoRespaldo("*")
            If Not dtCATRESPALDOS Is Nothing Then

                If dtCATRESPALDOS.Rows.Count > 0 Then
                    dgDatos.DataSource = dtCATRESPALDOS

                    ' Selects the first row so the highlighted row and the binding's current row
                    ' agree from the start.
                    dgDatos.Select(0)
                    btnEditar.Enabled = True
                    btnBorrar.Enabled = True
                    btnExcel.Enabled = True
                Else
                    dgDatos.DataSource = Nothing
                    btnEditar.Enabled = False
                    btnBorrar.Enabled = False
                    btnExcel.Enabled = False
                End If
            Else
                dgDatos.DataSource = Nothing
                btnEditar.Enabled = False
                btnBorrar.Enabled = False
                btnExcel.Enabled = False
            End If

        Catch ex As Exception

            MessageBox.Show("TomaCatalogo : " & ex.Message)

        End Try

    End Sub

#End Region


#Region "SetTableStyle_"

    Private Sub SetTableStyle_()

        Try
            dgDatos.AllowNavigation = True
            'CREA LAS COLUMNAS DEL DATAGRID
            Dim tsColumn1 As DataGridTextBoxColumn
            ' Uses the table style already present on the grid. If the grid has none, this lookup
            ' throws and the catch reports it.
            Dim vTS As DataGridTableStyle = dgDatos.TableStyles(0)

            tsColumn1 = New DataGridTextBoxColumn
            ' These mapping names must match the catalog's column names, because TomaValor and the
            ' Excel export read the rows by the same names.
            tsColumn1.MappingName = "CLAVE"
            tsColumn1.HeaderText = "Clave"
            tsColumn1.Alignment = HorizontalAlignment.Left
            tsColumn1.Width = 60
            vTS.GridColumnStyles.Add(tsColumn1)

            tsColumn1 = New DataGridTextBoxColumn
            tsColumn1.MappingName = "DESCRIPCION"
            tsColumn1.HeaderText = "Descripcion"
            tsColumn1.Alignment = HorizontalAlignment.Left
            tsColumn1.Width = 283
            ' Shows DBNull descriptions as blank cells.
            tsColumn1.NullText = ""
            vTS.GridColumnStyles.Add(tsColumn1)

            tsColumn1 = New DataGridTextBoxColumn
            tsColumn1.MappingName = "ACTIVADO"
            tsColumn1.HeaderText = "Activado"
            tsColumn1.Alignment = HorizontalAlignment.Left
            tsColumn1.Width = 60
            vTS.GridColumnStyles.Add(tsColumn1)

            ' The grid is read-only; changes are made only through NR100040 or the delete button.
            vTS.ReadOnly = True
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try

    End Sub

#End Region
#Region "TomaValor"

    Private Sub TomaValor()

        Try
            ' If the grid has no data source, the cast yields Nothing and nothing is read, so the
            ' previous key stays in place.
            Dim vdtData As DataTable = CType(dgDatos.DataSource, DataTable)
            If vdtData IsNot Nothing Then
                If vdtData.Rows.Count > 0 Then
                    Dim drRowSeleccionado As DataRow
                    ' The binding manager's Current is the DataRowView under the cursor, and .Row
                    ' maps it back to the underlying DataRow even when the grid is sorted.
                    Dim currencyManager1 As BindingManagerBase = dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember)
                    drRowSeleccionado = CType(currencyManager1.Current, DataRowView).Row

                    ' CStr throws on DBNull, so a null CLAVE or ACTIVADO ends in the catch.
                    ' Convert.ToString turns a null DESCRIPCION into an empty string.
                    CveResp = CStr(drRowSeleccionado("CLAVE"))
                    _desRespa = Convert.ToString(drRowSeleccionado("DESCRIPCION"))
                    _Activado = CStr(drRowSeleccionado("ACTIVADO"))

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("TomaValor : " & ex.Message)
        End Try

    End Sub

#End Region

#Region "Botones"

    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        ' A new entry has no key yet, so CveRespa is empty. The catalog is reloaded after the
        ' dialog closes, whatever the user did in it.
        Operacion = "A"
        Dim f As New NR100040
        f.Operacion = Operacion.Trim
        f.CveRespa = ""
        f.usuario = gUSUARIO.Login
        f.ShowDialog()
        f.Dispose()
        Call TomaCatalogo()
    End Sub

    ''' <summary>
    ''' Also runs on a grid double-click, so the Enabled check stops editing when the grid is empty.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick
        TomaValor()
        If Not btnEditar.Enabled OrElse CveResp Is Nothing Then Exit Sub
        Operacion = "E"
        Dim f As New NR100040
        f.Operacion = Operacion.Trim
        f.CveRespa = CveResp.Trim
        f.usuario = gUSUARIO.Login
        f.ShowDialog()
        f.Dispose()
        Call TomaCatalogo()
    End Sub

    ''' <summary>
    ''' TomaValor refreshes CveResp and _desRespa from the current row before the key is used in the
    ''' deletes and in the audit text.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click

        TomaValor()
        Operacion = "B"

        Dim _sql As String
        Dim Cnn As SqlConnection
        Dim Comm As SqlCommand
        Dim da As SqlDataAdapter
        Dim tran As SqlTransaction

        Dim dt As New DataTable
        Dim RowsBusqueda() As DataRow


        Try
            TomaValor()
            ' The catalog row is deleted before its dependent rows in dbrespaldos. Both deletes
            ' run on one connection inside one transaction, so if the second fails, the
            ' first is not committed.
            _sql = "delete from dbCATRESPALDOS where (clave = @clave)"

            'conexion a la base
            Cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cnn.Open()
            tran = Cnn.BeginTransaction()

            Comm = New SqlCommand()
            Comm.Connection = Cnn
            Comm.Transaction = tran
            Comm.CommandTimeout = 180
            Comm.CommandType = CommandType.Text
            Comm.CommandText = _sql
            Comm.Parameters.AddWithValue("@clave", CveResp.Trim)

            da = New SqlDataAdapter(Comm)
            ' Fill is used only to execute the DELETE; it returns no rows, so dt stays empty.
            da.Fill(dt)

            Comm.Dispose()
            dt.Dispose()
            da.Dispose()

            _sql = "delete from dbrespaldos where (clave_respaldo = @clave)"

            Comm = New SqlCommand()
            Comm.Connection = Cnn
            Comm.Transaction = tran
            Comm.CommandTimeout = 180
            Comm.CommandType = CommandType.Text
            Comm.CommandText = _sql
            Comm.Parameters.AddWithValue("@clave", CveResp.Trim)

            da = New SqlDataAdapter(Comm)
            da.Fill(dt)
            ' Commit is reached only after both deletes succeed; an exception before this point
            ' skips it.
            tran.Commit()

            Cnn.Close()
            Comm.Dispose()
            dt.Dispose()
            da.Dispose()
            Cnn.Dispose()

            ' For example, key "R01" with description "Diario" gives "CATALOGO RESPALDOS,
            ' Operacion: BORRAR, Respaldo: R01-Diario".
            _descripcionBITA = "CATALOGO RESPALDOS" + ", " & "Operacion: BORRAR"
            _descripcionBITA &= ", Respaldo: " + CveResp.Trim + "-" + _desRespa.Trim
            ' The audit record is written only after the commit, so it is skipped whenever the
            ' deletes fail.
            Call CreaBitacora()

            MessageBox.Show("Respaldo Borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Call TomaCatalogo()


        Catch ex As Exception

            MessageBox.Show("btnBorrar_Click  : " & ex.Message)

        Finally

            ' Runs after the success path as well; calling Close and Dispose again on objects
            ' already closed or disposed is allowed.
            Cnn.Close()
            If Comm IsNot Nothing Then Comm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            Cnn.Dispose()

        End Try


    End Sub

#End Region

    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click

        ' Buttons are disabled during the export and all re-enabled afterwards, whatever state
        ' they were in before.
        btnNuevo.Enabled = False
        btnEditar.Enabled = False
        btnBorrar.Enabled = False
        btnCerrar.Enabled = False

        Call ExportaDataGridToExcel(dgDatos)

        btnNuevo.Enabled = True
        btnEditar.Enabled = True
        btnBorrar.Enabled = True
        btnCerrar.Enabled = True

    End Sub

    ''' <summary>
    ''' Drives Excel through late-bound COM. Row 1 gets the header texts from the grid's table
    ''' style, and rows 2 onward get each DataTable row in the table's own order, not the grid's
    ''' sort order. The arrays hold at most 201 columns.
    ''' </summary>
    Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)

        Dim i As Integer
        Dim fila As DataRow
        Dim CAMPO As DataColumn
        Dim xlApp As Object
        Dim j, x As Integer
        Dim grdTableStyle As DataGridTableStyle
        Dim txtColumna As DataGridColumnStyle
        Dim enc(200) As String
        Dim columna(200) As String
        Dim col As Integer
        Dim dat, campo1 As String
        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

            i = 1
            j = 0

            'obtengo el numero de columnas
            col = 0
            ' Only columns defined in the table style are exported, in their display order.
            If Not Datos.TableStyles(0) Is Nothing Then
                grdTableStyle = Datos.TableStyles(0)
                'recorro las columnas del datagrid
                For Each txtColumna In grdTableStyle.GridColumnStyles
                    enc(col) = txtColumna.HeaderText
                    columna(col) = txtColumna.MappingName
                    col = col + 1
                Next
            End If

            'objeto excell
            xlApp = CreateObject("Excel.Application")
            With xlApp
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                'inserto los encabezados
                For j = 0 To col - 1
                    dat = enc(j)

                    .Cells(i, j + 1).Value = dat
                Next

                'inserto los datos
                i = i + 1

                For Each fila In CType(Datos.DataSource, DataTable).Rows
                    j = 1
                    x = 0
                    For j = 0 To col - 1

                        ' Reads each value by the column's mapping name, so only columns that
                        ' exist in the table can be exported.
                        .Cells(i, j + 1).Value = fila(columna(j).Trim)

                    Next

                    i = i + 1
                Next

                ' Shows the finished workbook to the user. The Finally block releases only this
                ' process's COM reference and leaves Excel open.
                xlApp.Visible = True
            End With


        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            'liberamos el proceso excel de la memoria
            If xlApp IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Whatever cell is clicked, the current cell is moved to column 0 and the whole row is
    ''' highlighted, so the grid always shows a full-row selection.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim objCurrentCell As DataGridCell
        objCurrentCell.RowNumber = Me.dgDatos.CurrentRowIndex
        objCurrentCell.ColumnNumber = 0
        dgDatos.CurrentCell = objCurrentCell
        dgDatos.Select(objCurrentCell.RowNumber)
    End Sub

#Region "Bitacora"

    ''' <summary>
    ''' Fills a CLS_PARAMETROS audit entry and inserts it. Errors are shown but not rethrown, so a
    ''' failed audit does not undo the delete that came before it.
    ''' </summary>
    Private Sub CreaBitacora()

        Try

            Dim Bita As New CLS_PARAMETROS
            ' Keeps the first 2000 characters; shorter text is unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            With Bita

                .Bita_Fecha = Now.Date
                ' 24-hour time, for example 14:05:09.
                .Bita_Hora = Format(Date.Now(), "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = _descripcionBITA
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()

            End With
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try

    End Sub

#End Region

End Class
End Namespace
