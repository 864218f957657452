' Maintains the course catalogue for the company chosen in cmbEmpresa. On load the form fills the
' company list, and choosing a company loads that company's knowledge and department tables, the
' thematic-area combo and the course grid dgDatos. New, Edit and Cancel show or hide the capture
' panel pnlCaptura. Save inserts a new course, Update sends the edited fields of the loaded
' course, and Delete removes a course after a relation check; each of these builds a text in
' _descripcionBITA and then calls CreaBitacora. The handlers share _operacion ("A" or "E"),
' cveempresa and mCAPACITACION, so Update depends on a course having first been loaded into
' mCAPACITACION by Edit or Save.
Imports lorvavex.ZALBENO.CAPACITACION.MOD_GLOBAL
Imports System.Data
Imports System.Data.SqlClient

Namespace ESPIRIT.CAPACITACION
Partial Public Class NC120010
    Inherits System.Windows.Forms.Form


#Region " Metodos  "
    ''' <summary>
    ''' The course object is created before SetCatalogosGenerales, because that call reaches
    ''' GetCatalogoCursos, which reads the course list through mCAPACITACION. All grid styles are
    ''' set here, once, before any data is bound.
    ''' </summary>
    Private Sub NC120010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Levantar el recurso
        mCAPACITACION = New CLS_CAPACITACION
        LimpiaCampos()
        pnlCaptura.Visible = False
        SetTableStyle_()

        ' Modality and objective start on their first entries. Their zero-based indexes are stored
        ' as index plus one, so index 0 becomes key 1.
        cmbModalidad.SelectedIndex = 0
        cmbObjetivo.SelectedIndex = 0
        txtNoHrs.Text = "0"

        ' Loads the companies and, when there is at least one, the catalogues and courses of the
        ' first company.
        SetCatalogosGenerales()

        'COnocimientos
        dgConocimientos.Height = 224
        ' The three detail grids (knowledge, departments, positions) follow the same steps: fixed
        ' height, hidden capture panel, column styles, and an empty selection label.
        pnlCapturaConocimientos.Visible = False
        SetTableStyleConocimientos_()
        lblConocimiento.Text = ""

        'Departamentos
        dgDeptos.Height = 224
        pnlCapturaDeptos.Visible = False
        SetTableStyleDeptos_()
        lblDepto.Text = ""

        'Puestos
        dgPuestos.Height = 224
        pnlCapturaPuestos.Visible = False
        SetTableStylePuestos_()
        lblPuesto.Text = ""

        'Recursos
        pnlCapturaRecursos.Visible = False
        SetTableStyleRecursos_()

    End Sub

    ''' <summary>
    ''' Asks for the companies tied to the trimmed login. When the call returns Nothing or no rows,
    ''' the combo stays unbound, filtraporempresa is not called, no course is listed, and lcontinua2
    ''' is left unchanged.
    ''' </summary>
    Private Sub SetCatalogosGenerales()
        dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

        If dtEMPRESA IsNot Nothing Then
            If dtEMPRESA.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtEMPRESA
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                ' Selecting index 0 before filtraporempresa makes SelectedValue hold the first
                ' company's CLAVE_COMPANIA, which filtraporempresa reads.
                cmbEmpresa.SelectedIndex = 0
                filtraporempresa()
                lcontinua2 = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the selected company key into cveempresa. Every later catalogue load, insert, delete
    ''' and log text reads that field. Knowledge and departments are filtered by company, and
    ''' departments also by the login. The thematic catalogue takes no company, but it is rebound on
    ''' every call, and setting SelectedIndex to 0 needs at least one row.
    ''' </summary>
    Private Sub filtraporempresa()
        cveempresa = cmbEmpresa.SelectedValue

        dtCONOCIMIENTOS = CLS_CAPACITACION.GetCatalogoConocimientosByEmpresa(cveempresa.Trim)
        dtDEPTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login.Trim, cveempresa.Trim)

        dtSTPSTematicas = CLS_CATALOGOS.GetCatalogoSTPSTematicas

        cmbTematica.DataSource = dtSTPSTematicas
        cmbTematica.DisplayMember = "CLAVE_DESCRIPCION"
        cmbTematica.ValueMember = "CLAVE"
        cmbTematica.SelectedIndex = 0

        ' The course grid is loaded last because it reads the cveempresa value set just above.
        GetCatalogoCursos()

    End Sub

    ''' <summary>
    ''' Reloads dtCURSOS for cveempresa. ValidaCampos also searches this table for duplicate keys.
    ''' With rows, the grid is bound, Edit/Delete/Excel are enabled and row 0 is selected. With
    ''' none, the grid is unbound and those three buttons are disabled, so they never read a row
    ''' from an empty grid. Rows is read without a null check, so the call must return a table.
    ''' </summary>
    Public Sub GetCatalogoCursos()
        dtCURSOS = mCAPACITACION.GetCatalogoCursosByEmpresa(cveempresa.Trim)

        If dtCURSOS.Rows.Count > 0 Then
            dgDatos.DataSource = dtCURSOS

            btnEditar.Enabled = True
            btnBorrar.Enabled = True
            btnExcel.Enabled = True

            dgDatos.Select(0)
        Else
            btnEditar.Enabled = False
            btnBorrar.Enabled = False
            btnExcel.Enabled = False

            dgDatos.DataSource = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Loads the four detail tables of the current course. It is called only after Save or Edit,
    ''' when the course already exists.
    ''' </summary>
    Private Sub SetCatalogosdeCurso()

        GetCatalogoCursosConocimientos()
        GetCatalogoCursosDeptos()
        GetCatalogoCursosPuestos()

        GetCatalogoCursosRecursos()

    End Sub

    ''' <summary>
    ''' Enter acts like Tab on the listed capture fields and moves focus to the next control in tab
    ''' order.
    ''' </summary>
    Private Sub Campos_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
    Handles txtClaveCurso.KeyDown, txtDescripcion.KeyDown, cmbTipoCurso.KeyDown, cmbObligatorio.KeyDown, nudCupoMinimo.KeyDown, nudCupoMaximo.KeyDown, txtValorCurricular.KeyDown, txtRequisitos.KeyDown, _
         txtClaveDepto.KeyDown, txtClaveConocimiento.KeyDown, txtClavePuesto.KeyDown, _
         txtNombreRecurso.KeyDown, cmbRecursoxPersona.KeyDown, txtRecursoCantidad.KeyDown, txtRecursoCosto.KeyDown, txtRecursoNota.KeyDown
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Sends each attached grid to CurrentCellChanged, so a click on any cell selects the whole
    ''' row.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles dgConocimientos.CurrentCellChanged, dgDeptos.CurrentCellChanged, dgPuestos.CurrentCellChanged, dgRecursos.CurrentCellChanged
        If sender Is dgDatos Then
            CurrentCellChanged(dgDatos)
        ElseIf sender Is dgConocimientos Then
            CurrentCellChanged(dgConocimientos)
        ElseIf sender Is dgDeptos Then
            CurrentCellChanged(dgDeptos)
        ElseIf sender Is dgPuestos Then
            CurrentCellChanged(dgPuestos)
        ElseIf sender Is dgRecursos Then
            CurrentCellChanged(dgRecursos)
        End If
    End Sub

    ''' <summary>
    ''' Moves the current cell to column 0 of the current row and highlights that row. For example,
    ''' a click on row 3, column 5 leaves cell (3,0) current and row 3 selected.
    ''' </summary>
    Public Sub CurrentCellChanged(ByVal dg As DataGrid)
        Dim cell As New DataGridCell

        cell.RowNumber = dg.CurrentRowIndex
        cell.ColumnNumber = 0
        dg.CurrentCell = cell
        dg.Select(cell.RowNumber)

    End Sub

    ''' <summary>
    ''' Keeps minimum ≤ maximum. With min 10 and max 20, setting min to 25 lifts max to 25, and
    ''' setting max to 8 lowers min to 8. The assignment raises ValueChanged on the other control,
    ''' whose check then finds the two values equal and changes nothing.
    ''' </summary>
    Private Sub nuds_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles nudCupoMinimo.ValueChanged, nudCupoMaximo.ValueChanged
        If sender Is nudCupoMinimo Then
            If nudCupoMinimo.Value > nudCupoMaximo.Value Then
                nudCupoMaximo.Value = nudCupoMinimo.Value
            End If

        Else
            If nudCupoMaximo.Value < nudCupoMinimo.Value Then
                nudCupoMinimo.Value = nudCupoMaximo.Value
            End If

        End If
    End Sub

    ''' <summary>
    ''' Tells the user in the status panel which help list F4 opens for the focused key field.
    ''' </summary>
    Private Sub txtCampos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles txtClaveConocimiento.GotFocus, txtClaveDepto.GotFocus, txtClavePuesto.GotFocus
        If sender Is txtClaveConocimiento Then
            sbpMensaje.Text = "<F4> Ayuda Conocimientos"
        ElseIf sender Is txtClaveDepto Then
            sbpMensaje.Text = "<F4> Ayuda Departamentos"
        ElseIf sender Is txtClavePuesto Then
            sbpMensaje.Text = "<F4> Ayuda Puestos"
        End If
    End Sub

    ''' <summary>
    ''' Passes each keystroke and the current text to NumerosMonto. A result of 0 marks the key as
    ''' handled, so the character never reaches the box.
    ''' </summary>
    Private Sub txtValorCurricular_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtValorCurricular.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        KeyAscii = NumerosMonto(KeyAscii, DirectCast(sender, TextBox).Text)
        If KeyAscii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Switches to insert mode. The company combo is locked so cveempresa cannot change during
    ''' capture. Type and obligatory are reset to their defaults, and the detail sections are
    ''' disabled until the course has been saved.
    ''' </summary>
    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        _operacion = "A"

        txtClaveCurso.Enabled = True
        cmbEmpresa.Enabled = False

        pnlCaptura.Visible = True
        pnlCaptura.BringToFront()
        txtClaveCurso.Focus()

        cmbTipoCurso.SelectedIndex = 0
        cmbObligatorio.SelectedIndex = 1
        DeshabilitaDetalleCurso()
    End Sub

    ''' <summary>
    ''' Reads the course ID from hidden column 0 and the key from column 1 of the current row. This
    ''' matches the column order set in SetTableStyle_. The course is loaded into mCAPACITACION and
    ''' its values are copied into the capture panel.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Try

            _operacion = "E"
            cmbEmpresa.Enabled = False

            clave_curso = dgDatos.Item(dgDatos.CurrentRowIndex, 1).trim
            id_curso = dgDatos.Item(dgDatos.CurrentRowIndex, 0)

            'Cargar puestos
            dtPUESTOS = CLS_CATALOGOS.GetCursosDeptoPuestosByEmpresa(cveempresa.Trim, clave_curso.Trim)

            ' Both the key and the ID go to mCAPACITACION. That object then supplies every value
            ' copied into the form below.
            mCAPACITACION.ClaveCurso = clave_curso
            mCAPACITACION.LoadCatalogoCursosByID(id_curso)


            pnlCaptura.Visible = True
            pnlCaptura.BringToFront()

            With mCAPACITACION
                txtClaveCurso.Text = .ClaveCurso
                txtDescripcion.Text = .NombreCurso
                cmbTipoCurso.SelectedItem = .TipoCurso
                cmbObligatorio.SelectedItem = .Obligatorio
                txtRequisitos.Text = .Requisitos
                txtValorCurricular.Text = .ValorCurricular
                nudCupoMinimo.Value = .CupoMinimo
                nudCupoMaximo.Value = .CupoMaximo
                txtObservaciones.Text = .Observaciones
                txtDirigido.Text = .Dirigido
                txtTemario.Text = .Temario
                cmbTematica.SelectedValue = .CveSTPStematica
                ' Stored modality and objective keys are one-based and combo indexes are
                ' zero-based, so key 2 selects index 1. A key of 0 gives -1, which clears the
                ' selection.
                cmbModalidad.SelectedIndex = .CveSTPSModalidad - 1
                cmbObjetivo.SelectedIndex = .CveSTPSObjetivo - 1
                txtNoHrs.Text = .NumHoras.Trim

            End With

            ' Logs that the record was opened. _operacion was set to "E" just above, so the IIf
            ' always yields "EDITAR" here.
            _descripcionBITA = "CATALOGO DE CURSOS, Operacion: " & IIf(_operacion.Trim = "A", "ALTA", "EDITAR")
            _descripcionBITA &= ", Empresa: " & cveempresa.Trim
            _descripcionBITA &= ", Clave: " & txtClaveCurso.Text.Trim
            _descripcionBITA &= ", Descripcion: " & txtDescripcion.Text.Trim
            _descripcionBITA &= ", Tipo: " & cmbTipoCurso.Text.Trim
            _descripcionBITA &= ", Obligado: " & cmbObligatorio.Text.Trim
            _descripcionBITA &= ", Area Tematica: " & cmbTematica.Text.Trim
            _descripcionBITA &= ", Cupo Min.: " & nudCupoMinimo.Value
            _descripcionBITA &= ", Cupo Max: " & nudCupoMaximo.Value
            _descripcionBITA &= ", Horas: " & (txtNoHrs.Text.Trim)
            _descripcionBITA &= ", Modalidad: " & cmbModalidad.Text.Trim
            _descripcionBITA &= ", Objetivo: " & cmbObjetivo.Text.Trim
            CreaBitacora()

            ' The key stays locked while editing. Save is swapped for Update, so the next write
            ' goes through btnActualizar_Click.
            txtClaveCurso.Enabled = False

            btnGuardar.Enabled = False
            btnGuardar.Visible = False
            btnActualizar.Enabled = True
            btnActualizar.Visible = True

            ' The detail sections are enabled and loaded only after the header fields have been
            ' filled.
            HabilitaDetalleCurso()
            SetCatalogosdeCurso()

        Catch ex As Exception
            ' Any error is shown together with the handler name instead of being passed on.
            MessageBox.Show("btnEditar_Click : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Both Update buttons run this code, and only the confirmation text differs. Either one writes
    ''' every header field, including the instructor cost, through InsertCatalogoCursos. ClaveCurso
    ''' is not reassigned here, so the key set by Edit or Save is kept.
    ''' </summary>
    Private Sub btnActualizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnActualizar.Click, btnActualizar2.Click
        Dim smensaje As String

        'Actualizar el recurso
        If sender Is btnActualizar Then
            smensaje = "¿Desea Actualizar la informacion del Curso?"
        ElseIf sender Is btnActualizar2 Then
            smensaje = "¿Desea Actualizar el Costo del Instructor?"
        End If

        If MessageBox.Show(smensaje, "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            With mCAPACITACION
                .NombreCurso = txtDescripcion.Text.Trim
                .TipoCurso = cmbTipoCurso.Text.Trim
                .Obligatorio = cmbObligatorio.Text.Trim
                .Requisitos = txtRequisitos.Text.Trim
                ' Both this text and txtCostoInstructor must hold numbers here. ValidaCampos is
                ' not run on this path, so empty text is read as 0.
                .ValorCurricular = CType(IIf(txtValorCurricular.Text.Trim = String.Empty, "0", txtValorCurricular.Text.Trim), Double)
                .CupoMinimo = Convert.ToInt32(nudCupoMinimo.Value)
                .CupoMaximo = Convert.ToInt32(nudCupoMaximo.Value)
                .Observaciones = txtObservaciones.Text.Trim
                .Dirigido = txtDirigido.Text.Trim
                .Temario = txtTemario.Text.Trim
                .CostoInstructor = CDbl(IIf(txtCostoInstructor.Text.Trim = String.Empty, "0", txtCostoInstructor.Text.Trim))
                .cveempresa = cveempresa.Trim
                .CveSTPStematica = cmbTematica.SelectedValue
                ' Converts the zero-based index into a one-based key. The second entry, index 1,
                ' is stored as 2.
                .CveSTPSModalidad = cmbModalidad.SelectedIndex + 1
                .CveSTPSObjetivo = cmbObjetivo.SelectedIndex + 1
                .NumHoras = (txtNoHrs.Text.Trim)
                .InsertCatalogoCursos()
            End With
            ' The log text repeats the values just written, read back from the form controls.
            _descripcionBITA = "CATALOGO DE CURSOS, GRABAR Operacion: " & IIf(_operacion.Trim = "A", "ALTA", "EDITAR")
            _descripcionBITA &= ", Empresa: " & cveempresa.Trim
            _descripcionBITA &= ", Clave: " & txtClaveCurso.Text.Trim
            _descripcionBITA &= ", Descripcion: " & txtDescripcion.Text.Trim
            _descripcionBITA &= ", Tipo: " & cmbTipoCurso.Text.Trim
            _descripcionBITA &= ", Obligado: " & cmbObligatorio.Text.Trim
            _descripcionBITA &= ", Area Tematica: " & cmbTematica.Text.Trim
            _descripcionBITA &= ", Cupo Min.: " & nudCupoMinimo.Value
            _descripcionBITA &= ", Cupo Max: " & nudCupoMaximo.Value
            _descripcionBITA &= ", Horas: " & (txtNoHrs.Text.Trim)
            _descripcionBITA &= ", Modalidad: " & cmbModalidad.Text.Trim
            _descripcionBITA &= ", Objetivo: " & cmbObjetivo.Text.Trim
            CreaBitacora()

            MessageBox.Show("Los datos del Curso se han actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            ' Reloads the grid so it shows the saved values. The capture panel stays open.
            GetCatalogoCursos()
        End If

    End Sub

    ''' <summary>
    ''' Reads the ID, key and name from columns 0, 1 and 2 of the current row. When
    ''' DeleteValidaCursos returns True, the course is linked to the programming section and the
    ''' delete is refused. Otherwise the delete and the log run only after the user answers Yes
    ''' twice.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Try
            Dim icurso As Integer
            Dim sclave As String = dgDatos.Item(dgDatos.CurrentRowIndex, 1).trim
            Dim sdescripcion As String = dgDatos.Item(dgDatos.CurrentRowIndex, 2).trim

            If CLS_CAPACITACION.DeleteValidaCursos(cveempresa.Trim, sclave.Trim) = True Then
                MessageBox.Show("El curso seleccionado tiene relacion en la seccion de PROGRAMACION ... NO SE BORRA", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Else

                If MessageBox.Show("¿Desea borrar el Curso seleccionado?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

                    If MessageBox.Show("Se borraran todos los registros relacionados al curso, ¿Desea Continuar?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        icurso = dgDatos.Item(dgDatos.CurrentRowIndex, 0)
                        mCAPACITACION.DeleteCatalogoCursos(icurso)

                        _descripcionBITA = "CATALOGO DE CURSOS, BORRAR"
                        _descripcionBITA &= ", Empresa: " & cveempresa.Trim
                        _descripcionBITA &= ", Clave: " & sclave.Trim
                        _descripcionBITA &= ", Descripcion: " & sdescripcion.Trim
                        CreaBitacora()

                        ' When the last course is deleted, the reload disables Edit, Delete and
                        ' Excel.
                        GetCatalogoCursos()
                    End If

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Disposes the form, which also removes its window.
    ''' </summary>
    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Dispose(True)
    End Sub

    ''' <summary>
    ''' Runs only when ValidaCampos succeeds. The key box is locked right away so the saved key
    ''' cannot be changed. After the insert, the grid is reloaded, the form switches to Update mode,
    ''' the detail sections are enabled and loaded, and the second tab is shown.
    ''' </summary>
    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click

        If ValidaCampos() Then

            txtClaveCurso.Enabled = False

            With mCAPACITACION
                .ClaveCurso = txtClaveCurso.Text.Trim
                .NombreCurso = txtDescripcion.Text.Trim
                .TipoCurso = cmbTipoCurso.Text.Trim
                .Obligatorio = cmbObligatorio.Text.Trim
                .Requisitos = txtRequisitos.Text.Trim
                ' ValidaCampos has already replaced empty text with "0", so an empty box reaches
                ' this conversion as 0.
                .ValorCurricular = CType(txtValorCurricular.Text.Trim, Double)
                .CupoMinimo = Convert.ToInt32(nudCupoMinimo.Value)
                .CupoMaximo = Convert.ToInt32(nudCupoMaximo.Value)
                .Observaciones = txtObservaciones.Text.Trim
                .Dirigido = txtDirigido.Text.Trim
                ' A new course starts with all three costs at zero. The instructor cost can later
                ' be changed through the Update path.
                .CostoInstructor = 0
                .CostoRecursos = 0
                .CostoXPersona = 0
                .Temario = txtTemario.Text.Trim
                .cveempresa = cveempresa.Trim
                .CveSTPStematica = cmbTematica.SelectedValue
                .CveSTPSModalidad = cmbModalidad.SelectedIndex + 1
                .CveSTPSObjetivo = cmbObjetivo.SelectedIndex + 1
                .NumHoras = (txtNoHrs.Text.Trim)
                .InsertCatalogoCursos()
            End With

            ' _operacion is "A" when Save is reached from New, so this log usually reads "ALTA".
            _descripcionBITA = "CATALOGO DE CURSOS, GRABAR Operacion: " & IIf(_operacion.Trim = "A", "ALTA", "EDITAR")
            _descripcionBITA &= ", Empresa: " & cveempresa.Trim
            _descripcionBITA &= ", Clave: " & txtClaveCurso.Text.Trim
            _descripcionBITA &= ", Descripcion: " & txtDescripcion.Text.Trim
            _descripcionBITA &= ", Tipo: " & cmbTipoCurso.Text.Trim
            _descripcionBITA &= ", Obligado: " & cmbObligatorio.Text.Trim
            _descripcionBITA &= ", Area Tematica: " & cmbTematica.Text.Trim
            _descripcionBITA &= ", Cupo Min.: " & nudCupoMinimo.Value
            _descripcionBITA &= ", Cupo Max: " & nudCupoMaximo.Value
            _descripcionBITA &= ", Horas: " & (txtNoHrs.Text.Trim)
            _descripcionBITA &= ", Modalidad: " & cmbModalidad.Text.Trim
            _descripcionBITA &= ", Objetivo: " & cmbObjetivo.Text.Trim
            CreaBitacora()

            GetCatalogoCursos()

            btnGuardar.Enabled = False
            btnGuardar.Visible = False
            btnActualizar.Enabled = True
            btnActualizar.Visible = True

            HabilitaDetalleCurso()
            SetCatalogosdeCurso()

            MessageBox.Show("Los datos del Curso se han guardado, continue configurando el curso", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            tcCurso.SelectedIndex = 1
        End If

    End Sub

#Region " Captura "
    ''' <summary>
    ''' Returns to list mode. The company combo is unlocked, the panel is hidden, and defaults and
    ''' buttons go back to Save mode so the next New starts as an insert. _operacion is not reset
    ''' here; New and Edit set it each time.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        cmbEmpresa.Enabled = True
        pnlCaptura.SendToBack()
        pnlCaptura.Visible = False
        dgDatos.Focus()


        txtClaveCurso.Enabled = True
        cmbTipoCurso.SelectedIndex = 0
        cmbObligatorio.SelectedIndex = 1
        btnGuardar.Enabled = True
        btnGuardar.Visible = True
        btnActualizar.Enabled = False
        btnActualizar.Visible = False

        LimpiaCampos()
        DeshabilitaDetalleCurso()
    End Sub

#End Region

    ''' <summary>
    ''' Adds column styles to tsCursos in a fixed order. Edit and Delete read cells by position (0
    ''' ID, 1 key, 2 name), so reordering these columns changes what they read. A width of 0 hides a
    ''' column while keeping it in the style. Each MappingName must match a column of dtCURSOS for
    ''' its data to show.
    ''' </summary>
    Private Sub SetTableStyle_()
        Dim cs As DataGridTableStyle = tsCursos
        Dim ts As DataGridTextBoxColumn
        Dim tb As DataGridBoolColumn
        Try
            'ID
            ts = New DataGridTextBoxColumn
            ts.MappingName = "ID"
            ts.HeaderText = "Id"
            ts.Alignment = HorizontalAlignment.Left
            ts.Width = 0
            ts.NullText = ""
            cs.GridColumnStyles.Add(ts)
            'CLAVE_CURSO
            ts = New DataGridTextBoxColumn
            ts.MappingName = "CLAVE_CURSO"
            ts.HeaderText = "Clave"
            ts.Alignment = HorizontalAlignment.Center
            ts.Width = 50
            ts.NullText = ""
            cs.GridColumnStyles.Add(ts)
            'DESCRIPCION
            ts = New DataGridTextBoxColumn
            ts.MappingName = "nombre_curso"
            ts.HeaderText = "Curso"
            ts.Alignment = HorizontalAlignment.Left
            ts.Width = 200
            ts.NullText = ""
            cs.GridColumnStyles.Add(ts)
            'Tipo curso
            ts = New DataGridTextBoxColumn
            ts.MappingName = "tipo_curso"
            ts.HeaderText = "Tipo"
            ts.Alignment = HorizontalAlignment.Center
            ts.Width = 100
            ts.NullText = ""
            cs.GridColumnStyles.Add(ts)
            'Obligatorio
            ts = New DataGridTextBoxColumn
            ts.MappingName = "obligatorio"
            ts.HeaderText = "Oblig."
            ts.Alignment = HorizontalAlignment.Center
            ts.Width = 50
            ts.NullText = "NO"
            cs.GridColumnStyles.Add(ts)
            'Valor Curricular
            ts = New DataGridTextBoxColumn
            ts.MappingName = "valor_curricular"
            ts.HeaderText = "Val. Curri."
            ts.Alignment = HorizontalAlignment.Center
            ts.Width = 70
            ts.NullText = ""
            cs.GridColumnStyles.Add(ts)
            'Cupo Min
            ts = New DataGridTextBoxColumn
            ts.MappingName = "cupo_minimo"
            ts.HeaderText = "Cup. Min."
            ts.Alignment = HorizontalAlignment.Center
            ts.Width = 70
            ' The integer 0 is converted to the text "0", so null numeric cells show 0 rather than
            ' blank.
            ts.NullText = 0
            cs.GridColumnStyles.Add(ts)
            'Cupo Max
            ts = New DataGridTextBoxColumn
            ts.MappingName = "cupo_maximo"
            ts.HeaderText = "Cup. Max."
            ts.Alignment = HorizontalAlignment.Center
            ts.Width = 70
            ts.NullText = 0
            cs.GridColumnStyles.Add(ts)
            'Observaciones
            ts = New DataGridTextBoxColumn
            ts.MappingName = "observaciones"
            ts.HeaderText = ""
            ts.Alignment = HorizontalAlignment.Left
            ts.Width = 0
            ts.NullText = ""
            cs.GridColumnStyles.Add(ts)
            'dirigido
            ts = New DataGridTextBoxColumn
            ts.MappingName = "dirigido"
            ts.HeaderText = ""
            ts.Alignment = HorizontalAlignment.Left
            ts.Width = 0
            ts.NullText = ""
            cs.GridColumnStyles.Add(ts)
            'costo instructor
            ts = New DataGridTextBoxColumn
            ts.MappingName = "costo_instructor"
            ts.HeaderText = "Cos. Inst."
            ts.Alignment = HorizontalAlignment.Center
            ts.Width = 80
            ts.NullText = 0
            ' Shows two decimals with group separators. Under a culture that uses commas, 1234.5
            ' is shown as "1,234.50".
            ts.Format = "###,###,#0.00"
            cs.GridColumnStyles.Add(ts)

            'costo recurso
            ts = New DataGridTextBoxColumn
            ts.MappingName = "costo_recursos"
            ts.HeaderText = "Cos. Recu."
            ts.Alignment = HorizontalAlignment.Center
            ts.Width = 80
            ts.NullText = 0
            ts.Format = "###,###,#0.00"
            cs.GridColumnStyles.Add(ts)

            'costo por persona
            ts = New DataGridTextBoxColumn
            ts.MappingName = "costo_xpersona"
            ts.HeaderText = ""
            ts.Alignment = HorizontalAlignment.Center
            ts.Width = 0
            ts.NullText = 0
            ts.Format = "###,###,#0.00"
            cs.GridColumnStyles.Add(ts)

            'Temario
            ts = New DataGridTextBoxColumn
            ts.MappingName = "temario"
            ts.HeaderText = ""
            ts.Alignment = HorizontalAlignment.Left
            ts.Width = 0
            ts.NullText = ""
            cs.GridColumnStyles.Add(ts)
            'Borrado
            ts = New DataGridTextBoxColumn
            ts.MappingName = "borrar"
            ts.HeaderText = ""
            ts.Alignment = HorizontalAlignment.Center
            ts.Width = 0
            ts.NullText = ""
            cs.GridColumnStyles.Add(ts)

            'CLAVE_STPS
            ts = New DataGridTextBoxColumn
            ts.MappingName = "CLAVE_STPS"
            ts.HeaderText = "Clave STPS"
            ts.Alignment = HorizontalAlignment.Left
            ts.Width = 150
            ts.NullText = ""
            cs.GridColumnStyles.Add(ts)


            ' The grid is read-only and has no row headers. Changes are made only in the capture
            ' panel.
            cs.ReadOnly = True
            cs.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Looks up the typed key in dtCURSOS, doubling single quotes so a key such as O'NEIL is
    ''' matched literally as O''NEIL. An empty key fails, and so does an existing key in insert
    ''' mode, which also clears the box. As a side effect, an empty curricular value becomes "0".
    ''' dtCURSOS must already be loaded.
    ''' </summary>
    Public Function ValidaCampos() As Boolean
        Dim drCURSOS As DataRow()

        drCURSOS = dtCURSOS.Select("CLAVE_CURSO = '" & txtClaveCurso.Text.Trim.Replace("'", "''") & "'")

        'ClaveCurso
        If txtClaveCurso.Text.Trim = String.Empty Then
            MessageBox.Show("Se necesita Capturar la Clave de Curso", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtClaveCurso.Focus()
            Return False
        ElseIf drCURSOS.Length > 0 And _operacion.Trim = "A" Then
            MessageBox.Show("La Clave de Curso ya existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtClaveCurso.Text = ""
            txtClaveCurso.Focus()
            Return False
        End If


        If txtValorCurricular.Text.Trim = String.Empty Then
            txtValorCurricular.Text = "0"
        End If

        Return True
    End Function

End Class
End Namespace
