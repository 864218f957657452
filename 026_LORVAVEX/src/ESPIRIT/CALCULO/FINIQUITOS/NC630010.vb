' Windows form that lets the user pick a company, then a worker, and lists that worker's
' settlements in a grid, from which one can be opened for consultation or reversed. On load, the
' grid's column styles are built and the user's companies are loaded into the combo, which in turn
' loads that company's workers into dsTABLAS. A worker key typed into txtClave or picked from the
' F4/double-click help feeds SetCatalogoFiniquitos_, which filters the settlements by the company
' held in _FiltroEmpresa. The two flags order the events: lContinua stops the LostFocus lookup
' while the help dialog is open, and lContinua2 keeps combo changes from reloading workers until
' Load has finished. Reversing checks stamping and balance-type concepts first, then writes an
' audit entry and refreshes the grid.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace ESPIRIT.CALCULO.FINIQUITOS
Public Class NC630010
    Inherits System.Windows.Forms.Form


#Region "Variables Generales"

    'CLASSES
    Private dsTABLAS As New DataSet
    ''' <summary>
    ''' When False, txtClave_LostFocus skips its lookup; it is cleared around the help dialog
    ''' because opening the dialog takes focus away, and ayudaTrabajadores_ does its own lookup
    ''' after a selection.
    ''' </summary>
    Private lContinua As Boolean = True
    ''' <summary>
    ''' Stays False until NC630010_Load finishes, so the SelectedIndexChanged events raised while
    ''' TomaCatalogo binds the combo do not load workers a second time.
    ''' </summary>
    Private lContinua2 As Boolean = False
    ''' <summary>
    ''' Audit text built by btnDesacumular_Click and written by CreaBitacora.
    ''' </summary>
    Private _descripcion As String
    Private dtEMPRESA As DataTable
    ''' <summary>
    ''' CLAVE_COMPANIA of the selected company; used by GetTrabajadores_ and as the filter in
    ''' SetCatalogoFiniquitos_.
    ''' </summary>
    Private _FiltroEmpresa As String
#End Region


#Region " Código generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

#End Region

#Region "Control de Forma"

    Private Sub NC630010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The styles must exist before any data is bound; their mapping name matches the TableName
        ' that SetCatalogoFiniquitos_ gives the data.
        SetTableStyle_()

        Call SetCatalogosGenerales()

        ' From here on, a company change in the combo reloads the worker list.
        lContinua2 = True


    End Sub

    Private Sub SetCatalogosGenerales()

        Call TomaCatalogo()

    End Sub

    Private Sub TomaCatalogo()
        Try

            ' Companies for the logged-in user's login; an empty or Nothing result disables worker
            ' entry.
            dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)


            If dtEMPRESA IsNot Nothing AndAlso dtEMPRESA.Rows.Count > 0 Then

                cmbEmpresa.DataSource = dtEMPRESA
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                ' This raises SelectedIndexChanged, but lContinua2 is still False, so only the
                ' explicit load below runs.
                cmbEmpresa.SelectedIndex = 0

                HabilitaDesa(True)

                ' Read after ValueMember is set, so it yields the first company's CLAVE_COMPANIA
                ' rather than the row object.
                _FiltroEmpresa = cmbEmpresa.SelectedValue

                ' GetTrabajadores_ calls HabilitaDesa again, so the final enabled state depends on
                ' whether workers were found.
                GetTrabajadores_(_FiltroEmpresa)

            Else
                HabilitaDesa(False)
            End If

        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try
    End Sub

    Private Sub NC630010_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control, as Tab does.
            ProcessTabKey(True)
        End If

    End Sub

    Private Sub NC630010_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

    End Sub

#End Region

#Region "Clave de Trabajador"

    Private Sub txtClave_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus
        sbpMensaje.Text = "<F4> Ayuda de trabajadores"
    End Sub

    Private Sub txtClave_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            Call ayudaTrabajadores_()
            lContinua = True
        End If
    End Sub

    Private Sub txtClave_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClave.DoubleClick

        lContinua = False
        Call ayudaTrabajadores_()
        lContinua = True

    End Sub

    Private Sub txtClave_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClave.LostFocus
        Dim resFind() As DataRow
        Dim resRow As DataRow

        Try

            ' No lookup runs while the help dialog is active or while the field is blank.
            If lContinua Then
                If txtClave.Text.Trim <> String.Empty Then

                    Call SetCatalogoFiniquitos_(txtClave.Text.Trim)
                End If

            End If


        Catch x As Exception
            MessageBox.Show("txtClave_LostFocus : " & x.Message)
        End Try


    End Sub


    Private Sub ayudaTrabajadores_()

        'ayuda de Trabajadores

        Dim Tabla As Data.DataTable = dsTABLAS.Tables.Item("TRABAJADORES")
        Dim resrow As DataRow

        Try
            ' The worker table, the current text and the column/header pairs
            ' CLAVE_TRABAJADOR/Clave and nombre/Nombre are passed in; a Nothing result leaves the
            ' field and grid unchanged.
            resrow = Funciones.ayudaF4x_(Tabla, txtClave.Text, "Ayuda trabajadores", _
                                             "CLAVE_TRABAJADOR", "Clave", _
                                             "nombre", "Nombre", _
                                             "", "", _
                                             "", "")

            If resrow IsNot Nothing Then
                txtClave.Text = Trim(CType(resrow("CLAVE_TRABAJADOR"), String))
                Call SetCatalogoFiniquitos_(txtClave.Text.Trim)
            End If

        Catch x As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & x.Message)
        End Try
    End Sub


#End Region

#Region "Consulta de Calculos "


    Private Sub btnConsultar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConsultar.Click
        Dim Id As Integer
        Dim Trabajador As String

        Try

            Dim dt As DataTable = dgFiniquitos.DataSource

            If dt.Rows.Count > 0 Then
                ' Column 0 is the zero-width ID column from SetTableStyle_, so the current row's
                ' settlement ID is read even though it is not shown.
                Id = CType(dgFiniquitos.Item(dgFiniquitos.CurrentRowIndex, 0), Integer)

                Dim frmBusquedaCalculo As New NC620010_01(Id)

                ' The mode is set before ShowDialog so the opened form starts in CONSULTA mode.
                frmBusquedaCalculo.ModoOperacion = "CONSULTA"

                Call frmBusquedaCalculo.ShowDialog()

            End If

        Catch ex As Exception
            MessageBox.Show("btnConsultar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Dispose(True)
    End Sub

#End Region

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgFiniquitos.CurrentCellChanged
        Dim myCell As DataGridCell

        ' Whatever cell is clicked, the current cell is forced back to column 0 of the same row
        ' and the whole row is selected, so the grid acts as a row picker.
        With myCell
            .RowNumber = dgFiniquitos.CurrentRowIndex
            .ColumnNumber = 0
        End With

        dgFiniquitos.CurrentCell = myCell
        dgFiniquitos.Select(myCell.RowNumber)

    End Sub

    Private Sub SetCatalogoFiniquitos_(ByVal ClaveTrabajador As String)

        Try

            ' The worker's settlement list, which is narrowed to the selected company below.
            Dim dt As DataTable = CLS_FINIQUITO.GetFiniquitosCerradosByTrabajador(ClaveTrabajador.Trim)

            ' Only settlements of the selected company are kept. This list has no company
            ' column, so the company is read from the closed-settlements catalog by ID.
            Dim dtCia As DataTable = CLS_FINIQUITO.GetFiniquitosCerrados()
            ' Rows are walked from last to first so RemoveAt does not shift rows not yet visited;
            ' with three rows, removing index 2 and then index 0 leaves the original row 1 alone,
            ' without skipping it.
            For i As Integer = dt.Rows.Count - 1 To 0 Step -1
                Dim drsCia() As DataRow = dtCia.Select("ID = " & CInt(dt.Rows(i)("ID")))
                ' A row is dropped when its ID is absent from the catalog or its company differs;
                ' the comparison is trimmed and case-insensitive, so "abc " matches "ABC".
                If drsCia.Length = 0 OrElse String.Compare(Convert.ToString(drsCia(0)("CLAVE_COMPANIA")).Trim, _FiltroEmpresa.Trim, True) <> 0 Then
                    dt.Rows.RemoveAt(i)
                End If
            Next

            ' Must equal the table style's MappingName "FINIQUITOS", or the custom columns,
            ' including the hidden ID at index 0, would not apply.
            dt.TableName = "FINIQUITOS"
            ' Hides the blank new-row line in the grid.
            dt.DefaultView.AllowNew = False
            dgFiniquitos.DataSource = dt

            ' For example, 1234 rows shows "Registros : 1,234" under a culture that groups with
            ' commas.
            lblRegistros.Text = "Registros : " & Format(dt.Rows.Count, "#,##0")

            If dt.Rows.Count > 0 Then

                Dim row As DataRow = dt.Rows(0)

                ' Name and RFC come from the first row; DBNull becomes an empty string.
                lblNombreEmp.Text = CType(IIf(Not IsDBNull(row.Item("nombre")), row.Item("nombre"), ""), String)
                lblRfcEmp.Text = CType(IIf(Not IsDBNull(row.Item("rfc")), row.Item("rfc"), ""), String)

                dgFiniquitos.Select(0)
                btnConsultar.Enabled = True
                btnDesacumular.Enabled = True
            Else

                Dim Mens As String
                Mens = "No existen finiquitos del Trabajador " & ClaveTrabajador.Trim & ""


                MessageBox.Show(Mens, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                ' With no settlements left after filtering, the key and name are cleared and both
                ' action buttons are disabled.
                txtClave.Text = ""
                lblNombreEmp.Text = ""
                txtClave.Focus()
                btnConsultar.Enabled = False
                btnDesacumular.Enabled = False

            End If


        Catch ex As Exception
            MessageBox.Show("SetCatalogoFiniquitos_ : " & ex.Message)
        End Try

    End Sub

    Private Sub SetTableStyle_()
        Try

            Dim tablestyle As DataGridTableStyle
            Dim tb As DataGridTextBoxColumn

            ' Reuses the first table style defined on the grid, so at least one must already
            ' exist; otherwise the exception is caught and shown.
            tablestyle = Me.dgFiniquitos.TableStyles(0)
            tablestyle.MappingName = "FINIQUITOS"

            tb = New DataGridTextBoxColumn
            tb.MappingName = "ID"
            tb.HeaderText = "ID"
            ' Zero width hides the ID but keeps it as column 0, which btnConsultar_Click and
            ' btnDesacumular_Click read by position.
            tb.Width = 0
            tablestyle.GridColumnStyles.Add(tb)

            tb = New DataGridTextBoxColumn
            tb.MappingName = "fecha_ingreso"
            tb.HeaderText = "Ingreso"
            tb.Format = "dd/MM/yyyy"
            tb.Width = 80
            tablestyle.GridColumnStyles.Add(tb)

            ' Column order matters: fecha_baja is index 2 and fecha_aplicacion index 3, the
            ' positions read in btnDesacumular_Click.
            tb = New DataGridTextBoxColumn
            tb.MappingName = "fecha_baja"
            tb.HeaderText = "Baja"
            tb.Format = "dd/MM/yyyy"
            tb.Width = 80
            tablestyle.GridColumnStyles.Add(tb)

            tb = New DataGridTextBoxColumn
            tb.MappingName = "fecha_aplicacion"
            tb.HeaderText = "Aplicacion"
            tb.Format = "dd/MM/yyyy"
            tb.Width = 80
            tablestyle.GridColumnStyles.Add(tb)

            tb = New DataGridTextBoxColumn
            tb.MappingName = "fecha_pago"
            tb.HeaderText = "Pago"
            tb.Format = "dd/MM/yyyy"
            tb.Width = 68
            tablestyle.GridColumnStyles.Add(tb)

            tb = New DataGridTextBoxColumn
            tb.MappingName = "TOTAL_PAGO"
            tb.HeaderText = "Total Pago"
            tb.Format = "##,###0.00"
            tb.Alignment = HorizontalAlignment.Right
            tb.Width = 68
            tablestyle.GridColumnStyles.Add(tb)

            tb = New DataGridTextBoxColumn
            tb.MappingName = "fecha_timbrado"
            tb.HeaderText = "Timbrado"
            tb.Format = "dd/MM/yyyy"
            tb.Width = 80
            tablestyle.GridColumnStyles.Add(tb)
            ' Set after Add on the same object, so the Timbrado column shows blank instead of the
            ' default null text.
            tb.NullText = ""

            tb = New DataGridTextBoxColumn
            tb.MappingName = "folio_uuid"
            tb.HeaderText = "UUID"
            tb.Width = 270
            tablestyle.GridColumnStyles.Add(tb)

            tb = New DataGridTextBoxColumn
            tb.MappingName = "SUBTOTAL"
            tb.HeaderText = "Total"
            tb.Width = 97
            tb.Alignment = HorizontalAlignment.Right
            tb.Format = "#,###,##0.00"
            tablestyle.GridColumnStyles.Add(tb)

            tablestyle.RowHeadersVisible = False
            tablestyle.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub


#Region "TRABAJADORES"


    Private Sub GetTrabajadores_(ByVal cveemp As String)
        Dim dt As DataTable
        Dim query As String

        Try
            ' Empties dsTABLAS, whose only table is the worker list rebuilt below.
            dsTABLAS.Tables.Clear()

            ' One row per worker of company cveemp who has a settlement with ACTIVO = 0 and
            ' NUM_DOC > 0; GROUP BY collapses workers with several settlements. The name joins
            ' three trimmed parts with NULLs turned into '', COLLATE lets the join compare columns
            ' of differing collations, and single quotes in the key are doubled so it stays inside
            ' the literal.
            query = "SELECT RTRIM(T.cve107) AS CLAVE_TRABAJADOR, (CASE WHEN T.txt93 IS NOT NULL THEN RTRIM(T.txt93) ELSE '' END) + ' ' +" & _
                    " (CASE WHEN T.txt91 IS NOT NULL THEN RTRIM(T.txt91) ELSE '' END) + ' ' +" & _
                    " (CASE WHEN T.txt92 IS NOT NULL THEN RTRIM(T.txt92) ELSE '' END) as nombre" & _
                    " FROM dbENC77 T INNER JOIN" & _
                    " dbFINIQUITOS F ON T.cve107 COLLATE SQL_Latin1_General_CP1_CI_AS = F.clave_trabajador and " & _
                    "                                            T.cve340 COLLATE SQL_Latin1_General_CP1_CI_AS = F.CLAVE_COMPANIA" & _
                    " WHERE (T.NUM_DOC > 0) AND (F.ACTIVO = 0) AND (T.cve340 = '" & cveemp.Trim.Replace("'", "''") & "')" & _
                    "GROUP BY T.cve107, T.txt93, T.txt91, T.txt92 "
            ' Runs against the CONN_STRING_BOOK connection from gCONFIG.
            dt = SqlHelper.ExecuteDatatable(query, gCONFIG.CONN_STRING_BOOK)

            dt.TableName = "TRABAJADORES"
            dsTABLAS.Tables.Add(dt)

            ' Worker entry is enabled only when at least one worker came back.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                HabilitaDesa(True)
            Else
                HabilitaDesa(False)
            End If


        Catch ex As Exception
            MessageBox.Show("GetTrabajadores_ : " & ex.Message)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Besides toggling input, it always clears the key, the name and the grid, so even a call with
    ''' True resets the screen.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        txtClave.Enabled = Valor
        btnOtraConsulta.Enabled = Valor
        txtClave.Text = ""
        lblNombreEmp.Text = ""
        dgFiniquitos.DataSource = Nothing
        txtClave.Focus()
    End Sub

    Private Sub btnDesacumular_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDesacumular.Click

        Dim IdFiniquito As Integer
        Dim clave_trabajador, Nombre, RFC As String
        Dim FechaBaja, FechaAplicacion As Date

        Try

            ' The grid's DataSource is read as the DataTable bound by SetCatalogoFiniquitos_.
            Dim dt As DataTable = dgFiniquitos.DataSource

            If dt.Rows.Count > 0 Then
                IdFiniquito = CType(dgFiniquitos.Item(dgFiniquitos.CurrentRowIndex, 0), Integer)

                clave_trabajador = txtClave.Text.Trim
                Nombre = lblNombreEmp.Text.Trim
                RFC = lblRfcEmp.Text.Trim
                ' Dates are read from columns 2 and 3 by position, matching the column order in
                ' SetTableStyle_.
                FechaBaja = CType(dgFiniquitos.Item(dgFiniquitos.CurrentRowIndex, 2), Date)
                FechaAplicacion = CType(dgFiniquitos.Item(dgFiniquitos.CurrentRowIndex, 3), Date)

            End If

            Dim borrar As Boolean = False

            ' Reversal proceeds only when this check returns True; otherwise the user is told the
            ' settlement must be cancelled first.
            If CLS_FINIQUITO.ValidaTimbradoFiniquito(IdFiniquito) Then
                '' valida conceptos tipo saldos
                If CLS_FINIQUITO.ValidaConceptosFiniquitos(IdFiniquito) Then
                    ' Balance-type concepts need explicit confirmation, with No as the default
                    ' button; any other case reverses without asking.
                    If MessageBox.Show("El Finiquito tiene Conceptos de Tipo Saldo, si continua, los Saldos Permaneceran Cerrados." & vbNewLine _
                                       & "Desea Continuar?", _
                                       "Desacumula Finiquitos", MessageBoxButtons.YesNo, _
                                       MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

                        borrar = True
                    End If
                Else
                    borrar = True
                End If

                If borrar Then

                    ' This inner Try makes a failed reversal show its own error and skip both the
                    ' audit entry and the refresh.
                    Try

                        CLS_FINIQUITO.DesacumulaFiniquitos(IdFiniquito)

                        MessageBox.Show("El Finiquito se Desacumulado Correctamente", "Consulta de Finiquitos", MessageBoxButtons.OK, MessageBoxIcon.Information)

                        _descripcion = "FINIQUITOS Operacion : Desacumular "
                        _descripcion += ", ID : " & IdFiniquito
                        _descripcion += ", Trabajador : " & clave_trabajador.Trim
                        _descripcion += ", Nombre : " & Nombre.Trim
                        _descripcion += ", RFC : " & RFC.Trim
                        ' Dates are concatenated through the current culture's date format.
                        _descripcion += ", Fecha Baja : " & FechaBaja.Date
                        _descripcion += ", Fecha Aplicacion : " & FechaAplicacion.Date

                        'crea bitacora
                        Call CreaBitacora()

                        '' refrescar grid de finiquitos
                        Call SetCatalogoFiniquitos_(txtClave.Text)

                    Catch x As Exception

                        MessageBox.Show("Error al Desacumular Finiquito : " & x.Message, "Consulta de Finiquitos", MessageBoxButtons.OK, MessageBoxIcon.Error)

                    End Try
                End If
            Else
                MessageBox.Show("El Finiquito se Encuentra Timbrado, se Require Cancelar Primeramente.", "Consulta de Finiquitos", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        Catch ex As Exception
            MessageBox.Show("btnDesacumular_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub CreaBitacora()
        Try
            Dim work As New LORVAVEX.ESPIRIT.CLS_PARAMETROS
            ' Keeps at most the first 4000 characters of the audit text.
            _descripcion = Mid(_descripcion, 1, 4000)

            With work
                .Bita_Fecha = Now.Date
                ' 24-hour time, such as 14:05:09.
                .Bita_Hora = Format(System.DateTime.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = System.Windows.Forms.Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = _descripcion

                ' Machine name taken from the COMPUTERNAME environment variable.
                .Bita_NombrePc = Environ("COMPUTERNAME")

                .InsertBitacoraUsuarios()
            End With
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the screen for a new worker but keeps the company and the loaded worker list, and
    ''' leaves txtClave enabled.
    ''' </summary>
    Private Sub btnOtraConsulta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOtraConsulta.Click
        dgFiniquitos.DataSource = Nothing
        lblRegistros.Text = "Registros : 0"
        lblRfcEmp.Text = ""
        btnDesacumular.Enabled = False
        btnConsultar.Enabled = False
        txtClave.Text = ""
        lblNombreEmp.Text = ""
        txtClave.Focus()
    End Sub

    ''' <summary>
    ''' Ignored during load; afterwards, it reloads workers for the new company, and
    ''' GetTrabajadores_ clears the key and the grid through HabilitaDesa.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua2 Then

            _FiltroEmpresa = cmbEmpresa.SelectedValue

            GetTrabajadores_(_FiltroEmpresa)

        End If
    End Sub
End Class
End Namespace
