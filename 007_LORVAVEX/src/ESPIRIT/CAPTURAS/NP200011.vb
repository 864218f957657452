' A Windows form that physically deletes workers and logs each deletion. The user picks a company,
' which loads its branches, and a branch, which loads its workers into the left grid. Rows are
' moved between the left grid and the right grid, which holds the workers chosen for deletion. On
' confirmation, each worker in the right grid is deleted and an audit entry is written. Both grids
' are bound to form-level DataTables, and ValidaReg recomputes the counts and button states from
' those tables after every change.
Imports System.ComponentModel

Namespace ESPIRIT.CAPTURAS
Public Class NP200011

    ''' <summary>
    ''' dtTRABAJADORES holds the candidate workers shown in dgTrabajadores1. dtTRABAJADORES2 is an
    ''' empty clone of it, bound to dgTrabajadores2, which collects the workers selected for
    ''' deletion.
    ''' </summary>
    Private dtTRABAJADORES, dtTRABAJADORES2, dtCOMPANIAS As DataTable
    Dim lContinua As Boolean = True
    ''' <summary>
    ''' Stays False until Load finishes, so the SelectedIndexChanged events raised while the combos
    ''' are first bound do not trigger reloads; Load drives the first reload explicitly instead.
    ''' </summary>
    Dim lContinua2 As Boolean = False

    ''' <summary>
    ''' Both filter keys are re-read from the combos on each reload; the delete loop uses the
    ''' company key to identify the worker and to build the log text.
    ''' </summary>
    Dim _filtroCveEmpresa As String
    Dim _filtroCveSucursal As String
    Dim dtSUCURSALES As DataTable

    ''' <summary>
    ''' Built once per deleted worker and consumed by CreaBitacora.
    ''' </summary>
    Dim _descripcionBITA As String

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub NP200010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Grid column styles are prepared first; then the company catalog loads and cascades into
        ' branches and workers.
        SetTableStyle1_()
        SetTableStyle2_()

        SetCatalogoTrabajadores_()
        Label2.Visible = False

        ' From here on, user changes to either combo reload the dependent data.
        lContinua2 = True
    End Sub

    Private Sub NP200010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter behaves like Tab, moving focus to the next control.
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If
    End Sub

    Private Sub NP200010_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing

    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        Try
            ' Button2 makes No the default answer.
            If MessageBox.Show("Confirma el Borrado Fisico de los Empleados Seleccionados?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                ' Grabar is not re-enabled directly; ValidaReg sets it from the row counts once
                ' the loop ends or fails.
                btnGrabar.Enabled = False
                btnCerrar.Enabled = False
                Label2.Visible = True

                Dim dt_TRABAJADOR As DataTable
                Dim dr_TRABAJADOR As DataRow
                Dim _CveTrabajador As String
                Dim o_TRABAJADOR As CLS_TRABAJADOR

                ' Walks every row of the right grid's table, so only workers moved there are
                ' deleted.
                dt_TRABAJADOR = dgTrabajadores2.DataSource
                For Each dr_TRABAJADOR In dt_TRABAJADOR.Rows
                    _CveTrabajador = dr_TRABAJADOR.Item("CLAVE_TRABAJADOR")
                    Label2.Text = "Borrando Trabajador : " & _CveTrabajador.Trim
                    ' Lets the progress label repaint between deletions.
                    Application.DoEvents()

                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                    o_TRABAJADOR = New CLS_TRABAJADOR
                    o_TRABAJADOR.Clave = _CveTrabajador.Trim
                    o_TRABAJADOR.ClaveCompania = _filtroCveEmpresa.Trim
                    ' If a delete throws, control jumps to Catch: earlier workers stay deleted,
                    ' the remaining ones are skipped, and the failed one gets no log entry.
                    o_TRABAJADOR.BorradoFisico()

                    _descripcionBITA = "BORRADO FISICO DE TRABAJADOR"
                    _descripcionBITA += ", Usuario: " & Trim(MOD_GLOBAL.gUSUARIO.Login)
                    _descripcionBITA += ", Clave Empresa: " & Trim(_filtroCveEmpresa)
                    _descripcionBITA += ", Clave Trabajador: " & Trim(_CveTrabajador)

                    ' CreaBitacora catches its own errors, so a failed log write shows a message
                    ' but the loop continues.
                    CreaBitacora()

                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                Next dr_TRABAJADOR

                MessageBox.Show("Registros Borrados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Label2.Visible = False
                btnCerrar.Enabled = True
                ' Reloads branches and workers for the current company, which rebuilds both
                ' tables; the selection table comes back empty, and ValidaReg then disables Grabar
                ' and Back.
                filtraporempresa()
                ValidaReg()
            End If

        Catch ex As Exception
            ' On failure the grids are not reloaded, so the right grid still lists every selected
            ' worker, including those already deleted.
            MessageBox.Show("btnGrabar_Click: " & ex.Message)
            Label2.Visible = False
            btnCerrar.Enabled = True
            ValidaReg()
        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    Private Sub btnAyuda_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub

    Private Sub SetCatalogoTrabajadores_()
        ' Companies come from the logged-in user's profile; a null or empty result disables the
        ' company combo and the delete button.
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(MOD_GLOBAL.gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' The index change raised here is ignored because lContinua2 is still False, hence the
            ' explicit filtraporempresa call below.
            cmbEmpresa.SelectedIndex = 0

            HabilitaDesa(True)
            filtraporempresa()
        Else
            HabilitaDesa(False)
        End If
    End Sub

    Private Sub filtraporempresa()
        _filtroCveEmpresa = CStr(cmbEmpresa.SelectedValue)
        ' With no branches, the combo is unbound, SelectedValue becomes Nothing and
        ' FiltraTrabajador clears both grids.
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesOpcionalByGrupoPfl(MOD_GLOBAL.gUSUARIO.Login, _filtroCveEmpresa.Trim, "S")
        If Not dtSUCURSALES Is Nothing AndAlso dtSUCURSALES.Rows.Count > 0 Then
            cmbSucursal.DataSource = dtSUCURSALES
            cmbSucursal.DisplayMember = "CVEDES"
            cmbSucursal.ValueMember = "CLAVE_SUCURSAL"
            cmbSucursal.SelectedIndex = 0
        Else
            cmbSucursal.DataSource = Nothing
        End If
        ' Runs even when setting SelectedIndex did not change the index, so the workers always
        ' match the new company.
        FiltraTrabajador()
    End Sub

    Private Sub FiltraTrabajador()
        _filtroCveEmpresa = CStr(cmbEmpresa.SelectedValue)
        _filtroCveSucursal = CStr(cmbSucursal.SelectedValue)
        dgTrabajadores1.DataSource = Nothing
        dgTrabajadores2.DataSource = Nothing
        ' No branch selected: both tables are dropped and the counts show 0.
        If _filtroCveSucursal Is Nothing Then
            dtTRABAJADORES = Nothing
            dtTRABAJADORES2 = Nothing
            ValidaReg()
            Exit Sub
        End If
        dtTRABAJADORES = CLS_CATALOGOS.GetTrabajadoresTodosEmpresaSucursalByGrupoEstadoPflABC(_filtroCveEmpresa.Trim, _filtroCveSucursal.Trim, "TODOS")
        If Not dtTRABAJADORES Is Nothing AndAlso dtTRABAJADORES.Rows.Count > 0 Then
            dtTRABAJADORES.DefaultView.Sort = "CLAVE_TRABAJADOR"
            dtTRABAJADORES.DefaultView.AllowNew = False
            ' Clone copies only the columns, so the right grid starts empty and rows imported
            ' later fit its schema.
            dtTRABAJADORES2 = dtTRABAJADORES.Clone
            dtTRABAJADORES2.DefaultView.Sort = "CLAVE_TRABAJADOR"
            dtTRABAJADORES2.DefaultView.AllowNew = False
            dgTrabajadores1.DataSource = dtTRABAJADORES
            dgTrabajadores2.DataSource = dtTRABAJADORES2
            ' Selects the first row so btnSelect has a current row to move.
            dgTrabajadores1.Select(0)
        Else
            dgTrabajadores1.DataSource = Nothing
            dgTrabajadores2.DataSource = Nothing
        End If
        ValidaReg()
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua2 = True Then
            filtraporempresa()
        End If
    End Sub

    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        ' ValidaReg later overrides btnGrabar based on how many rows are selected.
        btnGrabar.Enabled = Valor

    End Sub

    Private Sub CreaBitacora()
        Try
            Dim o_TRANSACCION As CLS_PARAMETROS
            Dim _Instruccion As String

            o_TRANSACCION = New CLS_PARAMETROS

            ' Keeps at most the first 2000 characters; shorter text is unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            With o_TRANSACCION
                .Bita_Fecha = Now.Date
                ' Date and time are stored separately; the time uses the 24-hour clock, e.g.
                ' 14:05:09.
                .Bita_Hora = Format(Date.Now, "HH:mm:ss")
                .Bita_Usuario = MOD_GLOBAL.gUSUARIO.Login.Trim
                ' Records which executable and which form produced the entry.
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = _descripcionBITA
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try

    End Sub

    Private Sub btnSelect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        Try
            ' Cargando los DataTable
            Dim _dtSource As DataTable = dgTrabajadores1.DataSource
            Dim _dtTarget As DataTable = dgTrabajadores2.DataSource

            If Not _dtSource Is Nothing AndAlso _dtSource.Rows.Count > 0 Then
                ' The binding manager follows the sorted, filtered view, so Current is the row
                ' highlighted in the left grid.
                Dim objCurrencyMan As BindingManagerBase = dgTrabajadores1.BindingContext(dgTrabajadores1.DataSource, dgTrabajadores1.DataMember)
                Dim _drSource As DataRow = CType(objCurrencyMan.Current, DataRowView).Row

                'pregunta para los empleados vigentes
                If _drSource("vigente").ToString.Trim = "SI" Then
                    If MessageBox.Show("El Empleado Seleccionado es VIGENTE, desea continuar?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                        ' The row is copied into the selection table before being removed from the
                        ' candidates, so it appears in only one grid at a time.
                        _dtTarget.ImportRow(_drSource)
                        _dtSource.Rows.Remove(_drSource)
                        ' Clears any search filter so the full remaining list shows again.
                        _dtSource.DefaultView.RowFilter = ""
                    End If
                Else
                    _dtTarget.ImportRow(_drSource)
                    _dtSource.Rows.Remove(_drSource)
                    _dtSource.DefaultView.RowFilter = ""
                End If

                ValidaReg()
                txtBuscar.Text = ""
            End If

        Catch ex As Exception
            MessageBox.Show("btnSelect_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBack.Click
        Try
            ' Cargando los DataTable
            Dim _dtSource As DataTable = dgTrabajadores1.DataSource
            Dim _dtTarget As DataTable = dgTrabajadores2.DataSource

            If Not _dtTarget Is Nothing AndAlso _dtTarget.Rows.Count > 0 Then
                ' Takes the current row of the selection table so it can be returned to the
                ' candidate list.
                Dim objCurrencyMan As BindingManagerBase = dgTrabajadores1.BindingContext(dgTrabajadores2.DataSource, dgTrabajadores2.DataMember)
                Dim _drTarget As DataRow = CType(objCurrencyMan.Current, DataRowView).Row

                ' The candidate view is sorted on CLAVE_TRABAJADOR, so the returned row reappears
                ' in key order.
                _dtSource.ImportRow(_drTarget)
                _dtTarget.Rows.Remove(_drTarget)
                ValidaReg()
                txtBuscar.Text = ""
            End If

        Catch ex As Exception
            MessageBox.Show("btnBack_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub SetTableStyle1_()
        Try
            Dim _ncol As DataGridTextBoxColumn
            ' Relies on the grid already having a table style at index 0; any failure is only
            ' reported in a message box.
            Dim _summaryTableStyle As DataGridTableStyle = dgTrabajadores1.TableStyles(0)

            _ncol = New DataGridTextBoxColumn()
            _ncol.MappingName = "CLAVE_TRABAJADOR"
            _ncol.HeaderText = "CLAVE"
            _ncol.Alignment = HorizontalAlignment.Left
            _ncol.Width = 60
            _ncol.NullText = ""
            _summaryTableStyle.GridColumnStyles.Add(_ncol)

            _ncol = New DataGridTextBoxColumn()
            _ncol.MappingName = "nombre_completo"
            _ncol.HeaderText = "NOMBRE"
            _ncol.Alignment = HorizontalAlignment.Left
            ' The name column is 218 wide here and 235 in the right grid; the key column is 60 in
            ' both.
            _ncol.Width = 218
            _ncol.NullText = ""
            _summaryTableStyle.GridColumnStyles.Add(_ncol)

            _summaryTableStyle.ReadOnly = True
            _summaryTableStyle.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " & ex.Message)
        End Try
    End Sub

    Private Sub SetTableStyle2_()
        Try
            Dim _ncol As DataGridTextBoxColumn
            Dim _summaryTableStyle As DataGridTableStyle = dgTrabajadores2.TableStyles(0)

            _ncol = New DataGridTextBoxColumn()
            _ncol.MappingName = "CLAVE_TRABAJADOR"
            _ncol.HeaderText = "CLAVE"
            _ncol.Alignment = HorizontalAlignment.Left
            _ncol.Width = 60
            _ncol.NullText = ""
            _summaryTableStyle.GridColumnStyles.Add(_ncol)

            _ncol = New DataGridTextBoxColumn()
            _ncol.MappingName = "nombre_completo"
            _ncol.HeaderText = "NOMBRE"
            _ncol.Alignment = HorizontalAlignment.Left
            _ncol.Width = 235
            _ncol.NullText = ""
            _summaryTableStyle.GridColumnStyles.Add(_ncol)

            _summaryTableStyle.ReadOnly = True
            _summaryTableStyle.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " & ex.Message)
        End Try
    End Sub

    Private Sub ValidaReg()
        ' "#,##0" adds thousands separators, so 1234 rows shows as "Trabajadores: 1,234".
        Label7.Text = "Trabajadores: " & Format(If(dtTRABAJADORES Is Nothing, 0, dtTRABAJADORES.Rows.Count), "#,##0")
        Label8.Text = "Trabajadores: " & Format(If(dtTRABAJADORES2 Is Nothing, 0, dtTRABAJADORES2.Rows.Count), "#,##0")

        ' Delete and Back need at least one selected row; Select needs at least one candidate.
        btnGrabar.Enabled = IIf(Not dtTRABAJADORES2 Is Nothing AndAlso dtTRABAJADORES2.Rows.Count > 0, True, False)
        btnSelect.Enabled = IIf(Not dtTRABAJADORES Is Nothing AndAlso dtTRABAJADORES.Rows.Count > 0, True, False)
        btnBack.Enabled = IIf(Not dtTRABAJADORES2 Is Nothing AndAlso dtTRABAJADORES2.Rows.Count > 0, True, False)

    End Sub

    Private Sub txtBuscar_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBuscar.TextChanged
        Try
            Dim _dt As DataTable
            ' The typed text is escaped before it is placed inside the RowFilter expression.
            Dim _buscar As String = EscapaFiltro(txtBuscar.Text.Trim)
            _dt = dgTrabajadores1.DataSource
            ' Matches workers whose key or full name contains the text anywhere.
            _dt.DefaultView.RowFilter = "(CLAVE_TRABAJADOR like '%" & _buscar & "%') or (nombre_completo like '%" & _buscar & "%')"
            If _dt.DefaultView.Count > 0 Then
                dgTrabajadores1.Select(0)
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_TextChanged : " & ex.Message)
        End Try
    End Sub

    Private Function EscapaFiltro(ByVal valor As String) As String
        Dim sb As New System.Text.StringBuilder()
        For Each c As Char In valor
            Select Case c
                ' In a RowFilter LIKE pattern, brackets make wildcard characters literal, and a
                ' doubled quote stays inside the string literal: "50%" becomes "50[%]" and
                ' "O'Neil" becomes "O''Neil".
                Case "["c, "]"c, "*"c, "%"c
                    sb.Append("[").Append(c).Append("]")
                Case "'"c
                    sb.Append("''")
                Case Else
                    sb.Append(c)
            End Select
        Next
        Return sb.ToString()
    End Function

    Private Sub dgTrabajadores1_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgTrabajadores1.CurrentCellChanged
        Dim currentCell As New DataGridCell
        ' Moves the current cell to column 0 and selects the whole row, so clicking any cell
        ' highlights the entire worker row.
        currentCell.RowNumber = dgTrabajadores1.CurrentRowIndex
        currentCell.ColumnNumber = 0
        dgTrabajadores1.CurrentCell = currentCell
        dgTrabajadores1.Select(currentCell.RowNumber)
    End Sub

    Private Sub cmbSucursal_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSucursal.SelectedIndexChanged
        ' After load, a branch change reloads only the workers, not the branches.
        If lContinua2 = True Then
            FiltraTrabajador()
        End If
    End Sub
End Class
End Namespace
