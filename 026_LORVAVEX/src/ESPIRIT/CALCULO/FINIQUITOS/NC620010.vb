' Lists the settlements (finiquitos) of a chosen company in a grid and lets the user add, edit or
' delete them. Load builds the grid's column styles, then SetCatalogoFiniquitos_ fills the company
' combo from the user's profile and FiltraPorEmpresa loads that company's rows; the two combos
' re-query and the search box re-filters from there. New and edit open NC620010_01 as a modal
' dialog, then the catalog is reloaded and the saved combo positions are restored. An edit first
' reads a lock row and stops if the record is marked in use, and a delete writes an audit entry
' before removing the record.
Imports LORVAVEX.ESPIRIT
Imports System.Data.OleDb

Namespace ESPIRIT.CALCULO.FINIQUITOS
Public Class NC620010
    Inherits System.Windows.Forms.Form
    Dim dtCOMPANIAS As DataTable
    Private FiltroEmpresa As String
    Private FiltroFiniquito As String
    Dim _descripcion As String
    Dim _Operacion As String
    ''' <summary>
    ''' Combo positions saved before a dialog or delete, because SetCatalogoFiniquitos_ resets both
    ''' combos to index 0 when it reloads.
    ''' </summary>
    Private _seleccionActual As Integer
    Private _seleccionfiniquito As Integer
    ''' <summary>
    ''' Stays False during Load so the combos' SelectedIndexChanged handlers do not query while the
    ''' form is being set up; after Load every combo change re-queries the grid.
    ''' </summary>
    Dim lcontinua As Boolean = False
    ''' <summary>
    ''' Holds the lock row returned for the record being edited; its CLAVE_TRABAJADOR, USUARIO,
    ''' OPCION and ENLINEA columns are copied into the _FINI fields below.
    ''' </summary>
    Dim dtTRABFINI As DataTable
    Dim _FINIcvetra As String
    Dim _FINIusuario As String
    Dim _FINIopcion As String
    Dim _FINIenLinea As Boolean

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' The column styles must exist before any data is bound, so SetTableStyle_ runs first;
    ''' lcontinua is set last because SetCatalogoFiniquitos_ already loads the grid directly.
    ''' </summary>
    Private Sub NC620010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetTableStyle_()
        SetCatalogoFiniquitos_()
        lcontinua = True
    End Sub
    Private Sub NC620010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If
    End Sub

    Private Sub NC620010_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

    End Sub
    ''' <summary>
    ''' Opens the dialog in "NUEVO" mode for the company in FiltroEmpresa, then rebuilds the list
    ''' and puts both combos back where they were.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            _seleccionActual = cmbEmpresa.SelectedIndex
            _seleccionfiniquito = cmbFiniquito.SelectedIndex
            _Operacion = "NUEVO"
            Dim objForm As New NC620010_01
            objForm.ClaveEmpresa = FiltroEmpresa.Trim
            objForm.Operacion = _Operacion.Trim
            objForm.ShowDialog()

            SetCatalogoFiniquitos_()
            ' Assigning the index raises SelectedIndexChanged, which reloads the grid for that
            ' company when the index differs from the 0 set by the reload.
            cmbEmpresa.SelectedIndex = _seleccionActual
            cmbFiniquito.SelectedIndex = _seleccionfiniquito
            ' Reapplies the search-box text to the reloaded rows.
            FiltraFiniquitos()
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        End Try

    End Sub
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        EditarRegistro()
        FiltraFiniquitos()

    End Sub
    ''' <summary>
    ''' Grid column indices follow the order of the column styles in SetTableStyle_: 0 is the hidden
    ''' ID and 1 is the worker key.
    ''' </summary>
    Private Sub EditarRegistro()
        Try
            Dim objForm As NC620010_01
            _Operacion = "EDITAR"
            _seleccionActual = cmbEmpresa.SelectedIndex
            Dim _idFiniquito As Integer = dgFiniquitos.Item(dgFiniquitos.CurrentRowIndex, 0)
            Dim _cvetra As String = dgFiniquitos.Item(dgFiniquitos.CurrentRowIndex, 1)
            ' If the returned table has no rows, Rows(0) throws and the Catch shows the message,
            ' so no dialog opens.
            dtTRABFINI = CLS_TRABAJADOR.GetFiniquitoenLinea(_idFiniquito, _cvetra.Trim(), gUSUARIO.Login.Trim, _Operacion.Trim)

            _FINIcvetra = dtTRABFINI.Rows(0).Item("CLAVE_TRABAJADOR")
            _FINIusuario = dtTRABFINI.Rows(0).Item("USUARIO")
            _FINIopcion = dtTRABFINI.Rows(0).Item("OPCION")
            _FINIenLinea = dtTRABFINI.Rows(0).Item("ENLINEA")
            ' A True ENLINEA means the record is marked busy; the message names the user and
            ' option holding it, and the method returns without opening the dialog.
            If _FINIenLinea Then
                MessageBox.Show("El Registro del Finiquito " & _idFiniquito.ToString.Trim & " del Trabajador " &
                            _FINIcvetra.Trim & " se Encuentra Ocupado por el Usuario " & _FINIusuario.Trim &
                            " en la Opcion " & _FINIopcion.Trim, "Presione el botón para continuar",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            objForm = New NC620010_01
            objForm.IdFiniquito = _idFiniquito
            objForm.ClaveEmpresa = FiltroEmpresa.Trim
            objForm.Operacion = _Operacion.Trim
            objForm.ModoOperacion = _Operacion.Trim
            objForm.ShowDialog()

            ' Only the company position is restored here; SetCatalogoFiniquitos_ leaves the
            ' settlement-type combo at index 0.
            SetCatalogoFiniquitos_()
            cmbEmpresa.SelectedIndex = _seleccionActual
        Catch ex As Exception
            MessageBox.Show("EditarRegistro : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Runs only on a Yes answer; the audit text is built from the selected row before the record
    ''' is deleted.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        If MessageBox.Show("¿Desea borrar éste finiquito?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Try
                _Operacion = "BORRAR"
                _seleccionActual = cmbEmpresa.SelectedIndex
                Dim _idFiniquito As Integer = dgFiniquitos.Item(dgFiniquitos.CurrentRowIndex, 0)
                _descripcion = "FINIQUITOS Operacion : " & _Operacion.Trim
                ' Columns 4 and 5 are the leave and application dates, written in their default
                ' string form rather than the grid's dd/MM/yyyy format.
                _descripcion &= (", Empresa: " & cmbEmpresa.SelectedValue.ToString.Trim)
                _descripcion &= (", ID : " & _idFiniquito)
                _descripcion &= (", Trabajador : " & dgFiniquitos.Item(dgFiniquitos.CurrentRowIndex, 1).Trim)
                _descripcion &= (", Fecha Baja : " & dgFiniquitos.Item(dgFiniquitos.CurrentRowIndex, 4))
                _descripcion &= (", Fecha Aplicacion : " & dgFiniquitos.Item(dgFiniquitos.CurrentRowIndex, 5))
                ' CreaBitacora catches its own errors, so a failed audit insert still lets the
                ' delete go ahead.
                CreaBitacora()

                Dim finiquito As New CLS_FINIQUITO
                finiquito.Id = _idFiniquito
                finiquito.Delete()

                SetCatalogoFiniquitos_()
                cmbEmpresa.SelectedIndex = _seleccionActual
            Catch ex As Exception
                MessageBox.Show("btnBorrar_Click : " & ex.Message)
            End Try
        End If
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing the form closes it.
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Moves the current cell to column 0 of the clicked row and selects the whole row, so a click
    ''' on any cell highlights the full row.
    ''' </summary>
    Private Sub dgFiniquitos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgFiniquitos.CurrentCellChanged
        Dim dgCelda As DataGridCell
        dgCelda.RowNumber = dgFiniquitos.CurrentRowIndex
        dgCelda.ColumnNumber = 0
        dgFiniquitos.CurrentCell = dgCelda
        dgFiniquitos.Select(dgCelda.RowNumber)

        ' A value of "Definitivo" in grid column 8 disables Delete for that row; any other value
        ' enables it.
        Dim estado As String = dgFiniquitos.Item(dgFiniquitos.CurrentRowIndex, 8)
        btnBorrar.Enabled = IIf(estado.Trim = "Definitivo", False, True)
    End Sub
    ''' <summary>
    ''' Reloads the companies allowed for the logged-in user; when none are returned all the combos
    ''' and buttons are disabled and the grid is not reloaded.
    ''' </summary>
    Private Sub SetCatalogoFiniquitos_()
        Try
            ' Setting the settlement-type combo to 0 also raises its SelectedIndexChanged, which
            ' reloads the grid once lcontinua is True.
            cmbFiniquito.SelectedIndex = 0
            dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
            If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtCOMPANIAS
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresa.SelectedIndex = 0
                HabilitaDesa(True)
                FiltraPorEmpresa()
            Else
                HabilitaDesa(False)
            End If
        Catch ex As Exception
            MessageBox.Show("SetCatalogoFiniquitos_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds eleven column styles to the designer's first table style; their order sets the column
    ''' indices read elsewhere through dgFiniquitos.Item.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            Dim TableStyle As DataGridTableStyle = dgFiniquitos.TableStyles.Item(0)
            ' Must match the TableName given to the data in FiltraPorEmpresa, or the DataGrid
            ' ignores this style and shows default columns.
            TableStyle.MappingName = "FINIQUITOS"

            Dim col As DataGridTextBoxColumn = New DataGridTextBoxColumn
            col.MappingName = "ID"
            col.HeaderText = "ID"
            ' Width 0 keeps the ID column in the grid so its value can be read, but hides it from
            ' view.
            col.Width = 0
            TableStyle.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "CLAVE_TRABAJADOR"
            col.HeaderText = "Clave"
            col.Width = 57
            TableStyle.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "nombre"
            col.HeaderText = "Nombre Completo"
            col.Width = 245
            TableStyle.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "rfc"
            col.HeaderText = "RFC"
            col.Width = 105
            TableStyle.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "fecha_baja"
            col.HeaderText = "Fecha Baja"
            col.Format = "dd/MM/yyyy"
            col.Width = 68
            TableStyle.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "fecha_Aplicacion"
            col.HeaderText = "Aplicacion"
            col.Format = "dd/MM/yyyy"
            col.Width = 68
            TableStyle.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "fecha_pago"
            col.HeaderText = "Pago"
            col.Format = "dd/MM/yyyy"
            col.Width = 68
            TableStyle.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "TOTAL_PAGO"
            col.HeaderText = "Total Pago"
            col.Format = "##,###0.00"
            col.Alignment = HorizontalAlignment.Right
            col.Width = 68
            TableStyle.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "MODO"
            col.HeaderText = "Modo"
            col.Width = 70
            TableStyle.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "CATEGORIA"
            col.HeaderText = "Categoria"
            col.Width = 70
            TableStyle.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "ESTADO_CALCULO"
            col.HeaderText = "Estado"
            col.Width = 65
            TableStyle.GridColumnStyles.Add(col)

            TableStyle.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Queries the selected company's settlements and binds them; index 0 of the settlement-type
    ''' combo sends an empty filter, any other index sends "NO".
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        FiltroEmpresa = cmbEmpresa.SelectedValue
        FiltroFiniquito = IIf(cmbFiniquito.SelectedIndex = 0, "", "NO")
        ' The grid is unbound before the new query so it never shows the previous company's rows.
        dgFiniquitos.DataSource = Nothing
        Dim dtFINIQUITOS As DataTable = CLS_FINIQUITO.GetFiniquitosAtivosPorEmpresa(FiltroEmpresa.Trim, FiltroFiniquito.Trim)
        dtFINIQUITOS.TableName = "FINIQUITOS"
        ' With rows, the first row is selected and Edit and Delete are enabled; with none, both
        ' are disabled so they cannot act on a missing row.
        If Not dtFINIQUITOS Is Nothing AndAlso dtFINIQUITOS.Rows.Count > 0 Then
            dgFiniquitos.DataSource = dtFINIQUITOS
            dgFiniquitos.Select(0)
            btnEditar.Enabled = True
            btnBorrar.Enabled = True
        Else
            dgFiniquitos.DataSource = Nothing
            btnEditar.Enabled = False
            btnBorrar.Enabled = False
        End If
        Label4.Text = "Finiquitos : " & dtFINIQUITOS.Rows.Count.ToString
    End Sub
    Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lcontinua Then FiltraPorEmpresa()
    End Sub
    ''' <summary>
    ''' Writes one audit record with the date, time, user, executable path with form name, machine
    ''' name and _descripcion.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim Clase As New CLS_PARAMETROS
            ' Mid keeps at most the first 4000 characters; a shorter description passes through
            ' unchanged.
            _descripcion = Mid(_descripcion, 1, 4000)
            With Clase
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(Date.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Me.Name
                .Bita_Descripcion = _descripcion
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Turns the two combos and the New, Edit and Delete buttons on or off together.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor : cmbFiniquito.Enabled = Valor
        btnAceptar.Enabled = Valor
        btnEditar.Enabled = Valor
        btnBorrar.Enabled = Valor
    End Sub
    Private Sub cmbFiniquito_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFiniquito.SelectedIndexChanged
        If lcontinua Then FiltraPorEmpresa()
    End Sub
    ''' <summary>
    ''' Same as the Edit button, except the search filter is not reapplied afterwards.
    ''' </summary>
    Private Sub dgFiniquitos_DoubleClick(sender As Object, e As EventArgs) Handles dgFiniquitos.DoubleClick
        EditarRegistro()
    End Sub
    ''' <summary>
    ''' Narrows the bound rows in place through the table's DefaultView, matching the search text
    ''' anywhere in the worker key or the name.
    ''' </summary>
    Private Sub FiltraFiniquitos()
        Try
            If Not dgFiniquitos.DataSource Is Nothing Then
                Dim dtFINIQUITOS As DataTable = dgFiniquitos.DataSource
                Dim r As Integer
                ' Single quotes are doubled so the text stays a valid filter literal, e.g. O'Neil
                ' becomes 'O''Neil'; empty text gives like '%%', which matches every row with
                ' non-null values.
                dtFINIQUITOS.DefaultView.RowFilter = "((CLAVE_TRABAJADOR like '%" & txtBuscar.Text.Trim.Replace("'", "''") & "%') or (NOMBRE like '%" & txtBuscar.Text.Trim().Replace("'", "''") & "%'))"
                ' Counts the rows left after filtering; zero disables Edit and Delete.
                r = dtFINIQUITOS.DefaultView.Count
                If r > 0 Then
                    dgFiniquitos.Select(0)
                    btnEditar.Enabled = True
                    btnBorrar.Enabled = True
                Else
                    btnEditar.Enabled = False
                    btnBorrar.Enabled = False
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("FiltraFiniquitos : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Refilters on every keystroke, without a new database query.
    ''' </summary>
    Private Sub txtBuscar_TextChanged(sender As Object, e As EventArgs) Handles txtBuscar.TextChanged
        FiltraFiniquitos()
    End Sub
End Class
End Namespace
