' Maintains a per-company catalog of training instructors and the courses linked to each
' instructor. Choosing a company in cmbEmpresa sets cveempresa and reloads the worker, schooling,
' course, instructor and instructor-course tables. The New and Edit buttons open a capture panel
' whose values pass through the one shared mCAPACITACION object. The ClaveInstructor that object
' holds also filters the course grid and is the instructor that new course links attach to.
' Saving, opening for edit and deleting an instructor each build a description in _descripcionBITA
' and write it to the user log through CreaBitacora.
Imports LORVAVEX.PROCNASA

Namespace ESPIRIT.CAPACITACION
Public Class NC110010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Created once in Load and reused by every operation, so properties set by Edit or Save (above
    ''' all ClaveInstructor) carry over into the course handlers that run later.
    ''' </summary>
    Private mCAPACITACION As CLS_CAPACITACION
    ''' <summary>
    ''' Rebuilt each time a worker key passes the LostFocus check, only to read that worker's
    ''' address, phone and schooling.
    ''' </summary>
    Private mTRABAJADOR As CLS_TRABAJADOR
    ''' <summary>
    ''' Cached tables reloaded by filtraporempresa. dtTRABAJADORES and dtCURSOS back the in-memory
    ''' key checks and the F4 lookups, and dtINSTRUCTORES_CURSOS holds every link of the company,
    ''' not just the shown instructor's.
    ''' </summary>
    Private dtINSTRUCTORES_CURSOS, dtTRABAJADORES, dtESCOLARIDAD, dtINSTRUCTORES, dtCURSOS, dtEMPRESA As DataTable
    ''' <summary>
    ''' Set False while an F4 or double-click lookup runs, so the LostFocus checks skip validation
    ''' while the lookup dialog takes focus.
    ''' </summary>
    Dim lContinua As Boolean = True
    ''' <summary>
    ''' Stays False until the end of Load, so the SelectedIndexChanged events raised while
    ''' cmbEmpresa is bound do not reload catalogs that SetCatalogosGenerales already loads
    ''' explicitly.
    ''' </summary>
    Dim lContinua2 As Boolean = False
    ''' <summary>
    ''' Key of the selected company, trimmed and passed to every catalog query, save, delete and log
    ''' text.
    ''' </summary>
    Dim cveempresa As String
    Private _descripcionBITA As String
    ''' <summary>
    ''' "A" from New, "E" from Edit; it only chooses the ALTA/EDITAR word in the log text.
    ''' </summary>
    Private _operacion As String

    ''' <summary>
    ''' Order matters: mCAPACITACION must exist before SetCatalogosGenerales, because
    ''' filtraporempresa calls its catalog methods. lContinua2 is switched on last, so later company
    ''' changes reload through the combo event.
    ''' </summary>
    Private Sub NC110010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        mCAPACITACION = New CLS_CAPACITACION
        LimpiaCampos()
        Me.pnlCaptura.Visible = False
        SetTableStyle_()
        SetCatalogosGenerales()
        cmbTipoInstructor.SelectedIndex = 0
        cmbEscolaridad.SelectedIndex = 0
        Me.lblNombre.Text = ""
        dgCursos.Height = 200
        pnlCapturaCursos.Visible = False
        SetTableStyleCursos_()
        Me.lblCurso.Text = ""
        lContinua2 = True

    End Sub

    ''' <summary>
    ''' Loads the companies the logged-in user's profile may see. Only when at least one exists is
    ''' the combo bound, the first one selected and the dependent catalogs loaded.
    ''' </summary>
    Private Sub SetCatalogosGenerales()

        dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If dtEMPRESA IsNot Nothing AndAlso dtEMPRESA.Rows.Count > 0 Then cmbEmpresa.DataSource = dtEMPRESA : Me.cmbEmpresa.DisplayMember = "nombre_compania" : Me.cmbEmpresa.ValueMember = "CLAVE_COMPANIA" : cmbEmpresa.SelectedIndex = 0 : filtraporempresa()

    End Sub

    ''' <summary>
    ''' Reads the company key from the combo, fetches that company's active workers and courses plus
    ''' the general schooling list, and rebinds the schooling combo. It then refreshes the
    ''' instructor grid and the course-link grid so both match the new company.
    ''' </summary>
    Private Sub filtraporempresa()

        cveempresa = CStr(cmbEmpresa.SelectedValue)
        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresActivosPorEmpresa(gUSUARIO.Login.Trim, cveempresa.Trim)
        dtESCOLARIDAD = CLS_CATALOGOS.GetCatalogoEscolaridad
        dtCURSOS = mCAPACITACION.GetCatalogoCursosByEmpresa(cveempresa.Trim)
        cmbEscolaridad.DataSource = dtESCOLARIDAD
        cmbEscolaridad.DisplayMember = "descripcion"
        cmbEscolaridad.ValueMember = "CLAVE_ESCOLARIDAD"
        GetCatalogoInstructores()
        GetCatalogoInstructoresCursos()
    End Sub

    ''' <summary>
    ''' Enter behaves like Tab: ProcessTabKey(True) moves focus to the next control in tab order.
    ''' </summary>
    Private Sub NC110010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' One handler serves both grids and passes along whichever grid raised the event.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged, dgCursos.CurrentCellChanged
        If sender Is dgDatos Then
            CurrentCellChanged(dgDatos)
        ElseIf sender Is dgCursos Then
            CurrentCellChanged(dgCursos)
        End If
    End Sub

    ''' <summary>
    ''' Moves the current cell to column 0 of the same row and selects the whole row, so clicking
    ''' any cell highlights the full record. The Edit and Delete handlers then read cells of
    ''' CurrentRowIndex.
    ''' </summary>
    Public Sub CurrentCellChanged(ByVal dg As DataGrid)
        Dim ddgC As DataGridCell

        ddgC.RowNumber = dg.CurrentRowIndex
        ddgC.ColumnNumber = 0
        dg.CurrentCell = ddgC
        dg.Select(ddgC.RowNumber)

    End Sub

    ''' <summary>
    ''' Index 0 is an internal instructor, whose name comes from a worker key lookup into lblNombre.
    ''' Any other index is an external instructor, whose name is typed in txtNombre. The fields of
    ''' the mode being left are cleared, and pnlInterno.Visible is what ValidaCampos and btnGuardar
    ''' later test to know the mode.
    ''' </summary>
    Private Sub cmbTipoInstructor_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoInstructor.SelectedIndexChanged
        If cmbTipoInstructor.SelectedIndex = 0 Then
            pnlInterno.Visible = True
            txtNombre.Text = ""
            Label5.Enabled = False
            txtNombre.Enabled = False
        Else
            pnlInterno.Visible = False
            txtClaveTrabajador.Text = ""
            lblNombre.Text = ""
            Label5.Enabled = True
            txtNombre.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Shows a status-bar hint that F4 opens the lookup for the focused key field.
    ''' </summary>
    Private Sub txtCampos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.GotFocus, txtClaveCurso.GotFocus
        If sender Is txtClaveTrabajador Then
            sbpMensaje.Text = "<F4> Ayuda de Trabajadores"
        ElseIf sender Is txtClaveCurso Then
            sbpMensaje.Text = "<F4> Ayuda de Cursos"
        End If
    End Sub

    ''' <summary>
    ''' Each key is passed through NumerosMonto; a result of 0 marks the key as handled, so it is
    ''' discarded.
    ''' </summary>
    Private Sub txtTarifa_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTarifa.KeyPress
        Dim intKeyAscii As Short = Asc(e.KeyChar)
        intKeyAscii = NumerosMonto(intKeyAscii, CType(sender, TextBox).Text)

        If intKeyAscii = 0 Then
            e.Handled = True
        Else : e.Handled = False
        End If

    End Sub

    ''' <summary>
    ''' F4 opens the worker lookup, with lContinua lowered around the call so LostFocus does not
    ''' validate meanwhile.
    ''' </summary>
    Private Sub txtClaveTrabajador_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveTrabajador.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaTrabajadores_()
            lContinua = True
        End If
    End Sub

    Private Sub txtClaveTrabajador_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.DoubleClick
        lContinua = False
        ayudaTrabajadores_()
        lContinua = True
    End Sub

    ''' <summary>
    ''' Validates only outside a lookup, for a non-empty key in internal mode. The key is searched
    ''' in dtTRABAJADORES, so inactive workers or those of other companies count as missing. A match
    ''' fills the name, then loads RH data for the address (street, number, colony, town and state
    ''' joined by ", "), phone and schooling. A miss warns, clears the key and refocuses the field.
    ''' </summary>
    Private Sub txtClaveTrabajador_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.LostFocus
        Try
            If lContinua = True Then
                If Me.txtClaveTrabajador.Text.Trim <> String.Empty And pnlInterno.Visible = True Then
                    sbpMensaje.Text = ""
                    Dim dr() As DataRow = dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtClaveTrabajador.Text.Trim & "'")
                    If dr.Length > 0 Then
                        mTRABAJADOR = New CLS_TRABAJADOR
                        Me.lblNombre.Text = Trim(dr(0).Item("nombre_completo"))
                        With mTRABAJADOR
                            .Clave = Me.txtClaveTrabajador.Text.Trim
                            .GetTrabajadorDatosRh()
                            Me.txtDireccion.Text = .Calle.Trim & ", " & .Numero.Trim & ", " & .Colonia.Trim & ", " & .Poblacion.Trim & ", " & .Estado.Trim
                            Me.txtTelefono.Text = .Telefono1.Trim
                            ' An empty schooling falls back to the first item of the schooling
                            ' combo; otherwise the combo is positioned by its CLAVE_ESCOLARIDAD
                            ' value.
                            If IsDBNull(.Escolaridad) Or .Escolaridad = "" Then
                                cmbEscolaridad.SelectedIndex = 0
                            Else : cmbEscolaridad.SelectedValue = .Escolaridad
                            End If
                        End With
                    Else
                        MessageBox.Show("La Clave del Empleado no existe o es una baja", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Me.txtClaveTrabajador.Text = ""
                        Me.txtClaveTrabajador.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClaveTrabajador_LostFocus : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Starts an "A" capture. The company combo is locked so cveempresa cannot change mid-capture,
    ''' and the course panel stays hidden until the instructor is saved.
    ''' </summary>
    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        _operacion = "A"
        txtClaveInstructor.Enabled = True
        cmbEmpresa.Enabled = False
        pnlCaptura.Visible = True
        pnlCaptura.BringToFront()
        txtClaveInstructor.Focus()
        cmbTipoInstructor.SelectedIndex = 0
        cmbEscolaridad.SelectedIndex = 0
        pnlCursos.Visible = False
    End Sub

    ''' <summary>
    ''' Reads the instructor key from column 1 of the selected row, loads that instructor for the
    ''' current company into mCAPACITACION and copies it into the controls. It logs the opening,
    ''' shows the course panel and refreshes both grids, so the course grid is filtered by the
    ''' loaded key.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Try
            Dim lClaveInstr As String

            _operacion = "E"
            txtClaveInstructor.Enabled = False
            cmbEmpresa.Enabled = False
            lClaveInstr = dgDatos.Item(dgDatos.CurrentRowIndex, 1).trim   'Clave_Instructor
            mCAPACITACION.ClaveInstructor = lClaveInstr.Trim
            mCAPACITACION.cveempresa = cveempresa.Trim
            mCAPACITACION.LoadDatosInstructorByEmpresa()
            pnlCaptura.Visible = True
            pnlCaptura.BringToFront()
            With mCAPACITACION
                txtClaveInstructor.Text = .ClaveInstructor
                ' TipoInstructor is used directly as the combo index. Setting it raises
                ' SelectedIndexChanged, which clears the worker key, the name label or the typed
                ' name, so it has to run before those fields are filled below.
                cmbTipoInstructor.SelectedIndex = .TipoInstructor
                txtClaveTrabajador.Text = .ClaveTrabajador
                txtNombre.Text = .NombreInstructor
                lblNombre.Text = .NombreInstructor
                txtDireccion.Text = .Direccion
                txtTelefono.Text = .Telefono
                cmbEscolaridad.SelectedValue = .ClaveEscolaridad
                txtSTYPS.Text = .STYPS
                ' Shows the rate with grouping and two decimals, e.g. 1234.5 becomes "1,234.50".
                txtTarifa.Text = Format(.Tarifa, "###,##0.00")
                txtRfc.Text = .Rfc.Trim
            End With

            '
            '---- grabar informacion en bitacora --- :
            '
            _descripcionBITA = "CATALOGO DE INSTRUCTORES, Operacion: " & IIf(_operacion.Trim = "A", "ALTA", "EDITAR")
            _descripcionBITA &= ", Empresa: " & cveempresa.Trim
            _descripcionBITA &= ", Clave: " & txtClaveInstructor.Text.Trim
            _descripcionBITA &= ", Tipo: " & cmbTipoInstructor.Text.Trim
            ' Internal instructors log the worker key and looked-up name; external ones log only
            ' the typed name.
            If cmbTipoInstructor.SelectedIndex = 0 Then
                _descripcionBITA &= ", Clave Trabajador: " & txtClaveTrabajador.Text.Trim
                _descripcionBITA &= ", Nombre: " & lblNombre.Text.Trim
            Else
                _descripcionBITA &= ", Nombre: " & txtNombre.Text.Trim
            End If
            _descripcionBITA &= ", Direccion: " & txtDireccion.Text.Trim
            _descripcionBITA &= ", Telefono: " & txtTelefono.Text.Trim
            _descripcionBITA &= ", Escolaridad: " & cmbEscolaridad.Text.Trim
            _descripcionBITA &= ", STYPS: " & txtSTYPS.Text.Trim
            _descripcionBITA &= ", Tarifa: " & txtTarifa.Text.Trim
            _descripcionBITA &= ", RFC: " & txtRfc.Text.Trim
            ' Logged as soon as the record is opened for editing, before anything is saved.
            CreaBitacora()

            pnlCursos.Visible = True
            GetCatalogoInstructores()
            GetCatalogoInstructoresCursos()
            '
        Catch ex As Exception
            MessageBox.Show("btnEditar_Click : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' After confirmation, reads the numeric ID (column 0), key (column 1) and name (column 4) of
    ''' the selected row. If DeleteValidaInstructores reports course links, nothing is deleted.
    ''' Otherwise the log is written first and the row is then deleted by ID. The grid is reloaded
    ''' in both cases.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Try
            Dim lIdInstructor As Integer
            Dim lClaveInstructor, lNomInstructor As String
            If MessageBox.Show("¿Desea borrar el registro seleccionado?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                lIdInstructor = dgDatos.Item(dgDatos.CurrentRowIndex, 0)
                lClaveInstructor = dgDatos.Item(dgDatos.CurrentRowIndex, 1)
                lNomInstructor = dgDatos.Item(dgDatos.CurrentRowIndex, 4)
                '
                If CLS_CAPACITACION.DeleteValidaInstructores(cveempresa.Trim, lClaveInstructor.Trim) = True Then
                    MessageBox.Show("El instructor seleccionado tiene relacion con cursos ... NO SE BORRA", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Else
                    '
                    '---- grabar informacion en bitacora --- :
                    _descripcionBITA = "CATALOGO DE INSTRUCTORES, Operacion: BORRAR"
                    _descripcionBITA &= ", Empresa: " & cveempresa.Trim
                    _descripcionBITA &= ", Clave: " & lClaveInstructor.Trim
                    _descripcionBITA &= ", Nombre: " & lNomInstructor.Trim
                    CreaBitacora()

                    ' Deletion uses the hidden numeric ID, not the instructor key.
                    mCAPACITACION.DeleteCatalogoInstructores(lIdInstructor)
                End If
                GetCatalogoInstructores()
            End If

        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        End Try

    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Closes the form by disposing it.
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Runs only when ValidaCampos passes, which also turns an empty rate into 0 so CDbl gets a
    ''' number. Name and worker key come from whichever mode is shown, and the same update call is
    ''' made for new and edited instructors. After logging, the save button is hidden (only Cancel
    ''' restores it), the course panel opens and the second tab is selected.
    ''' </summary>
    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        If ValidaCampos() = True Then
            txtClaveInstructor.Enabled = False
            mCAPACITACION.cveempresa = cveempresa.Trim
            '
            Dim lNomCurso As String
            ' Internal mode stores the worker key and the looked-up name; external mode stores an
            ' empty worker key and the typed name.
            If pnlInterno.Visible = True Then
                lNomCurso = lblNombre.Text.Trim
                mCAPACITACION.ClaveTrabajador = txtClaveTrabajador.Text.Trim
                mCAPACITACION.NombreInstructor = lblNombre.Text.Trim
            Else
                lNomCurso = txtNombre.Text.Trim
                mCAPACITACION.ClaveTrabajador = ""
                mCAPACITACION.NombreInstructor = txtNombre.Text.Trim
            End If
            With mCAPACITACION
                .ClaveInstructor = txtClaveInstructor.Text.Trim
                .TipoInstructor = cmbTipoInstructor.SelectedIndex
                .Direccion = txtDireccion.Text.Trim
                .Telefono = txtTelefono.Text
                .ClaveEscolaridad = CStr(cmbEscolaridad.SelectedValue)
                .STYPS = txtSTYPS.Text.Trim
                .Tarifa = CDbl(txtTarifa.Text.Trim)
                .Rfc = txtRfc.Text.Trim
                .ActualizaCatalogoInstructoresByEmpresa()
            End With
            '
            '---- grabar informacion en bitacora --- :
            '
            _descripcionBITA = "CATALOGO DE INSTRUCTORES, Operacion : GRABAR , Operacion: " & IIf(_operacion.Trim = "A", "ALTA", "EDITAR")
            _descripcionBITA &= ", Empresa: " & cveempresa.Trim
            _descripcionBITA &= ", Clave: " & txtClaveInstructor.Text.Trim
            _descripcionBITA &= ", Tipo: " & cmbTipoInstructor.Text.Trim
            If cmbTipoInstructor.SelectedIndex = 0 Then
                _descripcionBITA &= ", Clave Trabajador: " & txtClaveTrabajador.Text.Trim
                _descripcionBITA &= ", Nombre: " & lblNombre.Text.Trim
            Else
                _descripcionBITA &= ", Nombre: " & txtNombre.Text.Trim
            End If
            _descripcionBITA &= ", Direccion: " & txtDireccion.Text.Trim
            _descripcionBITA &= ", Telefono: " & txtTelefono.Text.Trim
            _descripcionBITA &= ", Escolaridad: " & cmbEscolaridad.Text.Trim
            _descripcionBITA &= ", STYPS: " & txtSTYPS.Text.Trim
            _descripcionBITA &= ", Tarifa: " & txtTarifa.Text.Trim
            _descripcionBITA &= ", RFC: " & txtRfc.Text.Trim
            CreaBitacora()

            ' Hiding save after one write keeps this capture from being saved again until Cancel
            ' resets the panel.
            btnGuardar.Enabled = False
            btnGuardar.Visible = False
            pnlCursos.Visible = True
            dgCursos.Height = 200
            GetCatalogoInstructores()
            GetCatalogoInstructoresCursos()
            MessageBox.Show("Los datos del Instructor se han guardado, continue configurando", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' Switches to the second tab, where course links for the just-saved instructor are
            ' managed.
            tcDetalleCurso.SelectedIndex = 1

        End If

    End Sub

    ''' <summary>
    ''' Returns the screen to its idle state: closes the capture panel, resets both combos, restores
    ''' the save button and the key field, and clears fields and the course grid. It then shows the
    ''' first tab and unlocks the company combo.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        pnlCaptura.SendToBack()
        pnlCaptura.Visible = False
        dgDatos.Focus()
        txtClaveTrabajador.Enabled = True
        cmbTipoInstructor.SelectedIndex = 0
        cmbEscolaridad.SelectedIndex = 0
        btnGuardar.Enabled = True
        btnGuardar.Visible = True
        LimpiaCampos()
        pnlCursos.Visible = False
        tcDetalleCurso.SelectedIndex = 0
        txtClaveInstructor.Enabled = True
        cmbEmpresa.Enabled = True
    End Sub

    ''' <summary>
    ''' Builds the instructor grid columns. The order fixes the cell indexes that Edit and Delete
    ''' read: 0 is the ID (width 0, hidden but still present), 1 the instructor key and 4 the name.
    ''' </summary>
    Private Sub SetTableStyle_()
        '
        Try
            With Me.tsInstructores
                Dim tColumn As DataGridTextBoxColumn
                Dim tbcBoolean As DataGridBoolColumn
                '
                tColumn = New DataGridTextBoxColumn
                tColumn.MappingName = "ID"
                tColumn.HeaderText = "Id"
                tColumn.Alignment = HorizontalAlignment.Left
                tColumn.Width = 0
                tColumn.NullText = ""
                .GridColumnStyles.Add(tColumn)
                '
                tColumn = New DataGridTextBoxColumn
                tColumn.MappingName = "CLAVE_INSTRUCTOR"
                tColumn.HeaderText = "Instr."
                tColumn.Alignment = HorizontalAlignment.Center
                tColumn.Width = 50
                tColumn.NullText = ""
                .GridColumnStyles.Add(tColumn)
                '
                tColumn = New DataGridTextBoxColumn
                tColumn.MappingName = "tipo_instructor"
                tColumn.HeaderText = "Tipo"
                tColumn.Alignment = HorizontalAlignment.Center
                tColumn.Width = 60
                tColumn.NullText = ""
                .GridColumnStyles.Add(tColumn)
                '
                tColumn = New DataGridTextBoxColumn
                tColumn.MappingName = "CLAVE_TRABAJADOR"
                tColumn.HeaderText = "Trab."
                tColumn.Alignment = HorizontalAlignment.Center
                tColumn.Width = 50
                tColumn.NullText = ""
                .GridColumnStyles.Add(tColumn)
                '
                tColumn = New DataGridTextBoxColumn
                tColumn.MappingName = "nombre_instructor"
                tColumn.HeaderText = "Nombre"
                tColumn.Alignment = HorizontalAlignment.Left
                tColumn.Width = 200
                tColumn.NullText = ""
                .GridColumnStyles.Add(tColumn)
                '
                tColumn = New DataGridTextBoxColumn
                tColumn.MappingName = "direccion"
                tColumn.HeaderText = "Direccion"
                tColumn.Alignment = HorizontalAlignment.Left
                tColumn.Width = 200
                tColumn.NullText = ""
                .GridColumnStyles.Add(tColumn)
                '
                tColumn = New DataGridTextBoxColumn
                tColumn.MappingName = "telefono"
                tColumn.HeaderText = "Telefono"
                tColumn.Alignment = HorizontalAlignment.Left
                tColumn.Width = 100
                tColumn.NullText = ""
                .GridColumnStyles.Add(tColumn)
                '
                tColumn = New DataGridTextBoxColumn
                tColumn.MappingName = "nombre_escolaridad"
                tColumn.HeaderText = "Escolaridad"
                tColumn.Alignment = HorizontalAlignment.Left
                tColumn.Width = 100
                tColumn.NullText = ""
                .GridColumnStyles.Add(tColumn)
                '
                tColumn = New DataGridTextBoxColumn
                tColumn.MappingName = "styps"
                tColumn.HeaderText = "STYPS"
                tColumn.Alignment = HorizontalAlignment.Left
                tColumn.Width = 70
                tColumn.NullText = ""
                .GridColumnStyles.Add(tColumn)
                '
                tColumn = New DataGridTextBoxColumn
                tColumn.MappingName = "tarifa"
                tColumn.HeaderText = "Costo"
                tColumn.Alignment = HorizontalAlignment.Right
                tColumn.Width = 80
                ' A null rate shows as 0, and the format groups thousands, e.g. 1500 shows as
                ' "1,500.00".
                tColumn.NullText = 0
                tColumn.Format = "###,###,#0.00"
                .GridColumnStyles.Add(tColumn)
                '
                .ReadOnly = True
                .RowHeadersVisible = False
                '
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Checks fields in order and stops at the first failure, with a warning and focus on that
    ''' field. The instructor key is always required, and the worker key only in internal mode. An
    ''' empty rate is not an error: it is set to 0 and validation passes.
    ''' </summary>
    Public Function ValidaCampos() As Boolean
        If txtClaveInstructor.Text.Trim = String.Empty Then
            MessageBox.Show("Se necesita Capturar la Clave de Instructor", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtClaveInstructor.Focus()
            Return False
        ElseIf pnlInterno.Visible = True And txtClaveTrabajador.Text.Trim = String.Empty Then
            MessageBox.Show("Se necesita Capturar la Clave de Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtClaveTrabajador.Focus()
            Return False
        ElseIf txtTarifa.Text.Trim = String.Empty Then
            txtTarifa.Text = 0
        End If
        Return True
    End Function

    ''' <summary>
    ''' Clears text fields and unbinds the course grid; combos are reset by the callers.
    ''' </summary>
    Public Sub LimpiaCampos()
        txtClaveInstructor.Text = ""
        txtClaveTrabajador.Text = ""
        lblNombre.Text = ""
        txtNombre.Text = ""
        txtDireccion.Text = ""
        txtTelefono.Text = ""
        txtSTYPS.Text = ""
        txtTarifa.Text = ""
        dgCursos.DataSource = Nothing
    End Sub


    ''' <summary>
    ''' Reloads the company's instructors. With rows, it enables Edit and Delete, selects the first
    ''' row and sums every rate into txtTotal, e.g. rates 100 and 250.5 give "350.50". With none, it
    ''' clears the total, disables both buttons and unbinds the grid.
    ''' </summary>
    Public Sub GetCatalogoInstructores()
        Dim lTotal As Double = 0

        dtINSTRUCTORES = mCAPACITACION.GetCatalogoInstructoresByEmpresa(cveempresa.Trim)
        If dtINSTRUCTORES.Rows.Count > 0 Then
            dgDatos.DataSource = dtINSTRUCTORES
            btnEditar.Enabled = True
            btnBorrar.Enabled = True
            dgDatos.Select(0)
            '
            Dim Dr As DataRow
            For Each Dr In dtINSTRUCTORES.Rows
                lTotal += Dr.Item("tarifa")
            Next Dr
            txtTotal.Text = Format(lTotal, "###,###,#0.00")
        Else
            txtTotal.Text = ""
            btnEditar.Enabled = False
            btnBorrar.Enabled = False
            dgDatos.DataSource = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Returns the key code to accept it or 0 to reject it. Backspace (8) and digits pass. A "."
    ''' passes only when the current text has none, e.g. "12" then "." is kept but "12.5" then "."
    ''' is dropped. Every other character, including other control keys, is rejected.
    ''' </summary>
    Public Function NumerosMonto(ByVal Keyascii As Short, ByVal texto As String) As Short
        Select Case Keyascii
            Case 8
                NumerosMonto = Keyascii
            Case Else
                If InStr("1234567890", Chr(Keyascii)) = 0 Then
                    NumerosMonto = 0
                Else
                    NumerosMonto = Keyascii
                End If
                Select Case Keyascii
                    Case Asc(".")
                        If InStr(texto, ".") = 0 Then NumerosMonto = Keyascii
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Opens the shared lookup over dtTRABAJADORES, starting from the typed key and showing key and
    ''' full name. A chosen row fills only the key and name. Address, phone and schooling are filled
    ''' by the LostFocus check once the field is left.
    ''' </summary>
    Public Sub ayudaTrabajadores_()
        Try
            Dim dRow As DataRow = Funciones.ayudaF4x_(dtTRABAJADORES, txtClaveTrabajador.Text.Trim, "Catalogo trabajadores", "CLAVE_TRABAJADOR", "Clave", "nombre_completo", "Nombre", "", "", "", "")
            If dRow IsNot Nothing Then
                txtClaveTrabajador.Text = Trim(dRow.Item("CLAVE_TRABAJADOR"))
                Me.lblNombre.Text = Trim(dRow.Item("nombre_completo"))
                txtClaveTrabajador.Focus()
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub

#Region "Cursos"

    ''' <summary>
    ''' Shrinks the course grid from 200 to 150 to make room for the capture panel, and disables the
    ''' instructor Cancel until this course capture is saved or cancelled.
    ''' </summary>
    Private Sub btnNuevoCurso_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevoCurso.Click
        dgCursos.Height = 150
        pnlCapturaCursos.Visible = True
        pnlCapturaCursos.BringToFront()
        txtClaveCurso.Focus()

        btnCancelar.Enabled = False
    End Sub

    ''' <summary>
    ''' After confirmation, deletes the link whose hidden ID sits in column 0 of the course grid,
    ''' then reloads the filtered list.
    ''' </summary>
    Private Sub btnBorrarCurso_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrarCurso.Click

        Try
            Dim lIdInstructorCurso As Integer
            If MessageBox.Show("¿Desea borrar el registro seleccionado?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                lIdInstructorCurso = dgCursos.Item(dgCursos.CurrentRowIndex, 0)
                mCAPACITACION.DeleteCatalogoInstructoresCursos(lIdInstructorCurso)
                GetCatalogoInstructoresCursos()
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrarCurso_Click : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Links the entered course to the instructor already held in mCAPACITACION, the one set by
    ''' Edit or Save. After inserting, it reloads the list, closes the capture panel, restores the
    ''' grid height to 200 and re-enables the instructor Cancel.
    ''' </summary>
    Private Sub btnGuardarCurso_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardarCurso.Click
        If ValidaCursos() = True Then
            With mCAPACITACION
                ' Assigns the property to itself, so the instructor key set earlier is kept
                ' unchanged.
                .ClaveInstructor = .ClaveInstructor
                .ClaveCurso = txtClaveCurso.Text.Trim
                .cveempresa = cveempresa.Trim
                .InsertCatalogoInstructoresCursosByEmpresa()
            End With
            GetCatalogoInstructoresCursos()
            pnlCapturaCursos.SendToBack()
            pnlCapturaCursos.Visible = False
            dgCursos.Height = 200
            dgCursos.Focus()
            txtClaveCurso.Text = ""
            lblCurso.Text = ""
            sbpMensaje.Text = ""
            btnCancelar.Enabled = True

        End If
    End Sub

    ''' <summary>
    ''' Closes the course capture the same way a save does, without writing anything.
    ''' </summary>
    Private Sub btnCancelarCurso_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelarCurso.Click
        pnlCapturaCursos.SendToBack()
        pnlCapturaCursos.Visible = False
        dgCursos.Height = 200
        dgCursos.Focus()
        txtClaveCurso.Text = ""
        lblCurso.Text = ""
        sbpMensaje.Text = ""
        btnCancelar.Enabled = True
    End Sub

    ''' <summary>
    ''' F4 opens the course lookup, with lContinua lowered around the call so LostFocus does not
    ''' validate meanwhile.
    ''' </summary>
    Private Sub txtClaveCurso_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveCurso.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaCursos_()
            lContinua = True
        End If
    End Sub

    Private Sub txtClaveCurso_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveCurso.DoubleClick
        lContinua = False
        ayudaCursos_()
        lContinua = True
    End Sub

    ''' <summary>
    ''' Outside a lookup, checks a non-empty course key against dtCURSOS of the current company and
    ''' shows its name. An unknown key warns, clears the field and refocuses it.
    ''' </summary>
    Private Sub txtClaveCurso_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveCurso.LostFocus
        Try
            If lContinua = True Then
                If Me.txtClaveCurso.Text.Trim <> String.Empty Then
                    Dim dr() As DataRow = dtCURSOS.Select("CLAVE_CURSO ='" & txtClaveCurso.Text.Trim & "'")
                    If dr.Length > 0 Then
                        Me.lblCurso.Text = Trim(dr(0).Item("nombre_curso"))
                    Else
                        MessageBox.Show("La Clave de Curso no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Me.txtClaveCurso.Text = ""
                        Me.txtClaveCurso.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClaveCurso_LostFocus : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fetches all course links of the company, then filters the table's DefaultView by the
    ''' instructor key in mCAPACITACION. Binding the table shows that default view, so only this
    ''' instructor's courses appear. The filtered count decides whether delete is enabled and the
    ''' grid bound.
    ''' </summary>
    Public Sub GetCatalogoInstructoresCursos()
        dtINSTRUCTORES_CURSOS = mCAPACITACION.GetCatalogoInstructoresCursosByEmpresa(cveempresa.Trim)
        dtINSTRUCTORES_CURSOS.DefaultView.RowFilter = "CLAVE_INSTRUCTOR = '" & mCAPACITACION.ClaveInstructor & "'"
        If dtINSTRUCTORES_CURSOS.DefaultView.Count > 0 Then
            dgCursos.DataSource = dtINSTRUCTORES_CURSOS
            btnBorrarCurso.Enabled = True
            dgCursos.Select(0)
        Else
            btnBorrarCurso.Enabled = False
            dgCursos.DataSource = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Builds the course grid columns. ID, instructor key and instructor name have width 0, yet ID
    ''' stays at index 0 for btnBorrarCurso; sorting is off.
    ''' </summary>
    Private Sub SetTableStyleCursos_()
        '
        Try
            With Me.tsCursos
                Dim tColumn As DataGridTextBoxColumn
                Dim tbcBoolean As DataGridBoolColumn
                '
                tColumn = New DataGridTextBoxColumn
                tColumn.MappingName = "ID"
                tColumn.HeaderText = "Id"
                tColumn.Alignment = HorizontalAlignment.Left
                tColumn.Width = 0
                tColumn.NullText = ""
                .GridColumnStyles.Add(tColumn)
                '
                tColumn = New DataGridTextBoxColumn
                tColumn.MappingName = "CLAVE_INSTRUCTOR"
                tColumn.HeaderText = ""
                tColumn.Alignment = HorizontalAlignment.Center
                tColumn.Width = 0
                tColumn.NullText = ""
                .GridColumnStyles.Add(tColumn)
                '
                tColumn = New DataGridTextBoxColumn
                tColumn.MappingName = "nombre_instructor"
                tColumn.HeaderText = ""
                tColumn.Alignment = HorizontalAlignment.Left
                tColumn.Width = 0
                tColumn.NullText = ""
                .GridColumnStyles.Add(tColumn)
                '
                tColumn = New DataGridTextBoxColumn
                tColumn.MappingName = "CLAVE_CURSO"
                tColumn.HeaderText = "Clave"
                tColumn.Alignment = HorizontalAlignment.Center
                tColumn.Width = 130
                tColumn.NullText = ""
                .GridColumnStyles.Add(tColumn)
                '
                tColumn = New DataGridTextBoxColumn
                tColumn.MappingName = "nombre_curso"
                tColumn.HeaderText = "Curso"
                tColumn.Alignment = HorizontalAlignment.Left
                tColumn.Width = 450
                tColumn.NullText = ""
                .GridColumnStyles.Add(tColumn)
                '
                .ReadOnly = True
                .AllowSorting = False
                .RowHeadersVisible = False
                '
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyleCursos_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same lookup flow as ayudaTrabajadores_, over dtCURSOS, filling the course key and name.
    ''' </summary>
    Public Sub ayudaCursos_()
        Try
            Dim dRow As DataRow = Funciones.ayudaF4x_(dtCURSOS, txtClaveCurso.Text.Trim, "Catalogo Cursos", "CLAVE_CURSO", "Clave", "nombre_curso", "Curso", "", "", "", "")
            If dRow IsNot Nothing Then
                txtClaveCurso.Text = Trim(dRow.Item("CLAVE_CURSO"))
                Me.lblCurso.Text = Trim(dRow.Item("nombre_curso"))
                txtClaveCurso.Focus()
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaCursos_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Searches the full link table, since Select ignores the DefaultView filter, for the same
    ''' course and instructor pair. An empty key is rejected first. A duplicate pair is rejected and
    ''' the key and name are cleared.
    ''' </summary>
    Public Function ValidaCursos() As Boolean
        Dim dr() As DataRow = dtINSTRUCTORES_CURSOS.Select("CLAVE_CURSO = '" & txtClaveCurso.Text.Trim & "' AND " & _
                                                           "CLAVE_INSTRUCTOR = '" & mCAPACITACION.ClaveInstructor & "'")
        If txtClaveCurso.Text.Trim = String.Empty Then
            MessageBox.Show("Se necesita Capturar la Clave de Curso", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.txtClaveCurso.Focus()
            Return False
        ElseIf dr.Length > 0 Then
            MessageBox.Show("La Clave de curso ya esta dada de alta", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.txtClaveCurso.Text = ""
            Me.lblCurso.Text = ""
            Return False
        End If
        Return True
    End Function

#End Region

    ''' <summary>
    ''' Reloads all company-dependent catalogs only once Load has finished.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua2 Then filtraporempresa()
    End Sub

    ''' <summary>
    ''' Writes one user-log row: the description cut to its first 2000 characters, the date, the
    ''' time as HH:mm:ss (24-hour), the user, the executable path plus form name and the
    ''' COMPUTERNAME environment value. Errors are shown and not rethrown, so the caller goes on; in
    ''' btnBorrar_Click the delete still runs.
    ''' </summary>
    Private Sub CreaBitacora()

        Try
            Dim oBita As New CLS_PARAMETROS

            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            With oBita
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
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


End Class
End Namespace
