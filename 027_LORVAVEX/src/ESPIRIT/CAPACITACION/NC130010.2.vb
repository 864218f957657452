' Schedules training programs for the company picked in cmbEmpresa and handles new, edit, view,
' evaluate, attendance-list and delete actions on them. Load fills the company combo, and that
' choice sets the shared cveempresa field. The field then drives loading of the course catalog
' (dtCURSOS) and the program grid (dtPROGRAMACION). Picking a grid row sets which action buttons
' are usable, based on the program status. New, Edit and Consult load the shared mCAPACITACION
' object into the capture panel and then refresh its catalogs and the workers, resources and
' sessions tabs. Each change writes a summary into the _descripcionBITA field before CreaBitacora
' is called.
Imports System.Windows.Forms
Imports LORVAVEX.PROCNASA

Namespace ESPIRIT.CAPACITACION
Partial Public Class NC130010
    Inherits System.Windows.Forms.Form

#Region "DECLARACIONES"
#End Region

#Region "CARGA FORMULARIO"
    ''' <summary>
    ''' The order of steps matters here. mCAPACITACION is created first because
    ''' SetCatalogosGenerales goes on to filtraporempresa and GetCatalogoProgramacion, which call
    ''' methods on it. The grid table styles are also applied before any DataSource is bound to
    ''' dgDatos.
    ''' </summary>
    Private Sub NC130010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mCAPACITACION = New CLS_CAPACITACION()
        LimpiaCampos()
        ' The capture panel starts hidden so the form opens on the program list. Only New, Edit
        ' and Consult make it visible.
        pnlCaptura.Visible = False

        ' Crea Tabla 
        SetTableStyle_()

        SetCatalogosGenerales()

        ' The initial date is set first. If the final picker holds an earlier date,
        ' dtps_ValueChanged pushes it forward, and the next line then sets it to the current time.
        dtpFechaInicial.Value = Date.Now
        dtpFechaFinal.Value = Date.Now

        ' Pestaña de Trabajadores 
        pnlCapturaTrabajadores.Visible = False
        SetTableStyleTrabajadores_()
        SetTableStyleTrabajadoresVigentes_()

        ' Pestaña de Recursos
        pnlCapturaRecursos.Visible = False
        SetTableStyleRecursos_()

        ' Pestaña de Sesiones
        pnlCapturaSesiones.Visible = False
        SetTableStyleSesiones_()


        lcontinua = True 'Implementación de Requerimiento Laboral
    End Sub

    ''' <summary>
    ''' Loads the companies allowed for the current user's login. The combo is bound only when the
    ''' result is not Nothing and has at least one row. With an empty result, filtraporempresa never
    ''' runs, so cveempresa, dtCURSOS and the grid stay unset.
    ''' </summary>
    Private Sub SetCatalogosGenerales()

        dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If dtEMPRESA IsNot Nothing AndAlso dtEMPRESA.Rows.Count > 0 Then
            Me.cmbEmpresa.DataSource = dtEMPRESA
            Me.cmbEmpresa.DisplayMember = "nombre_compania"
            Me.cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' Selecting index 0 explicitly makes SelectedValue hold the first company's
            ' CLAVE_COMPANIA before filtraporempresa reads it.
            Me.cmbEmpresa.SelectedIndex = 0

            filtraporempresa()
        End If

    End Sub

    ''' <summary>
    ''' Copies the selected company key into cveempresa, which later queries and log entries reuse.
    ''' It then reloads the course list (the source for the New lookup) and the program grid for
    ''' that company.
    ''' </summary>
    Private Sub filtraporempresa()
        cveempresa = Me.cmbEmpresa.SelectedValue

        dtCURSOS = mCAPACITACION.GetCatalogoCursosByEmpresa(cveempresa.Trim())

        'DGPROGRAMACION

        GetCatalogoProgramacion()
    End Sub

#End Region

#Region "CATALOGO DE CURSOS"
    ''' <summary>
    ''' Rebinds dgDatos to the current company's programs. This is also called after evaluate,
    ''' delete and save to refresh the list.
    ''' </summary>
    Sub GetCatalogoProgramacion()
        dtPROGRAMACION = mCAPACITACION.GetCatalogoProgramacionByEmpresa(cveempresa.Trim())
        ' With rows, row 0 is selected and CurrentCellChangedProgramacion is called directly, so
        ' the buttons match the first row's status; btnEvaluar is left to that call. With no rows,
        ' every row-based button is disabled, so handlers that read dgDatos(CurrentRowIndex, …)
        ' can't be reached through them.
        If dtPROGRAMACION.Rows.Count > 0 Then
            Me.dgDatos.DataSource = dtPROGRAMACION
            btnEditar.Enabled = True
            btnListaAsistencia.Enabled = True
            btnBorrar.Enabled = True
            dgDatos.Select(0)
            CurrentCellChangedProgramacion(dgDatos)
        Else
            btnEditar.Enabled = False
            btnEvaluar.Enabled = False
            btnListaAsistencia.Enabled = False
            btnBorrar.Enabled = False
            Me.dgDatos.DataSource = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Fills the capture panel's lookup lists. New, Edit and Consult call it after the course data
    ''' has been put on the panel.
    ''' </summary>
    Private Sub SetCatalogosdeProgramacion()
        ' Catalogo de Instructores
        GetCatalogoInstructoresCursos()

        ' Deptos a los que va dirigido el Curso
        GetCatalogoCursosDeptos()

        ' Puestos a los que va dirigido el Curso
        GetCatalogoCursosPuestos()
    End Sub

    ''' <summary>
    ''' Reloads the three detail tabs. btnGuardar_Click calls it again after the insert so the tabs
    ''' reflect the newly saved program.
    ''' </summary>
    Private Sub SetCatalogosdeProgramacionDetalle()
        ' Pestaña de Trabajadores
        GetCatalogoProgramacionTrabajadores()

        ' Pestaña de Recursos
        GetCatalogoProgramacionRecursos()

        ' Pestaña de sesiones
        GetCatalogoProgramacionSesiones()
    End Sub
#End Region


#Region "EVENTOS CONTROLES"


    ''' <summary>
    ''' Enter acts like Tab: ProcessTabKey(True) moves focus to the next control in tab order.
    ''' </summary>
    Private Sub NC130010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all five grids. dgDatos gets the status-dependent button logic,
    ''' dgVigentes keeps the column the user clicked, and the other grids snap back to column 0.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged, dgRecursos.CurrentCellChanged, dgTrabajadores.CurrentCellChanged, dgVigentes.CurrentCellChanged, dgSesiones.CurrentCellChanged
        If sender Is Me.dgDatos Then
            CurrentCellChangedProgramacion(dgDatos)
        ElseIf sender Is Me.dgTrabajadores Then
            CurrentCellChanged(dgTrabajadores, 0)
        ElseIf sender Is Me.dgVigentes Then
            CurrentCellChanged(dgVigentes, dgVigentes.CurrentCell.ColumnNumber)
        ElseIf sender Is Me.dgRecursos Then
            CurrentCellChanged(dgRecursos, 0)
        ElseIf sender Is Me.dgSesiones Then
            CurrentCellChanged(dgSesiones, 0)
        End If
    End Sub

    ''' <summary>
    ''' Moves the current cell to column 0 of the current row and highlights the whole row, then
    ''' reads the status from column 1 with spaces trimmed. "Impartiendose" enables evaluate, edit,
    ''' attendance list and delete, and hides Consultar. "Efectuado" disables all changes and shows
    ''' only Consultar. Any other status enables everything except evaluate. For example, a cell
    ''' holding "Efectuado  " trims to "Efectuado", so Consultar is the only action left.
    ''' </summary>
    Sub CurrentCellChangedProgramacion(ByVal dg As DataGrid)
        ' DataGridCell is a structure, so the local can be filled field by field without New.
        Dim CurrentCell As DataGridCell

        CurrentCell.RowNumber = dg.CurrentRowIndex
        CurrentCell.ColumnNumber = 0

        dg.CurrentCell = CurrentCell
        dg.Select(CurrentCell.RowNumber)

        If dg(dg.CurrentRowIndex, 1).trim = "Impartiendose" Then
            btnEvaluar.Enabled = True
            btnEditar.Enabled = True
            btnEditar.Visible = True
            btnListaAsistencia.Enabled = True
            btnBorrar.Enabled = True
            btnConsultar.Enabled = False
            btnConsultar.Visible = False
        ElseIf dg(dg.CurrentRowIndex, 1).trim = "Efectuado" Then
            btnEvaluar.Enabled = False
            btnEditar.Enabled = False
            btnEditar.Visible = False
            btnListaAsistencia.Enabled = False
            btnBorrar.Enabled = False
            btnConsultar.Enabled = True
            btnConsultar.Visible = True
        Else
            btnEvaluar.Enabled = False
            btnEditar.Enabled = True
            btnEditar.Visible = True
            btnListaAsistencia.Enabled = True
            btnBorrar.Enabled = True
            btnConsultar.Enabled = False
            btnConsultar.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Moves the current cell to the given column in the current row and selects the full row. No
    ''' buttons are touched.
    ''' </summary>
    Sub CurrentCellChanged(ByVal dg As DataGrid, ByVal columna As Integer)
        Dim CurrentCell As DataGridCell

        CurrentCell.RowNumber = dg.CurrentRowIndex
        CurrentCell.ColumnNumber = columna

        dg.CurrentCell = CurrentCell
        dg.Select(CurrentCell.RowNumber)
    End Sub


    ''' <summary>
    ''' Keeps minimum ≤ maximum: raising the minimum above the maximum pulls the maximum up, and
    ''' lowering the maximum below the minimum pulls the minimum down. For example, with maximum 3
    ''' and the minimum set to 5, the maximum becomes 5. That assignment re-enters this handler, but
    ''' the values are then equal, so nothing more changes.
    ''' </summary>
    Private Sub nuds_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudCupoMinimo.ValueChanged, nudCupoMaximo.ValueChanged
        If sender Is Me.nudCupoMinimo Then
            If Me.nudCupoMinimo.Value > Me.nudCupoMaximo.Value Then Me.nudCupoMaximo.Value = Me.nudCupoMinimo.Value
        Else
            If Me.nudCupoMaximo.Value < Me.nudCupoMinimo.Value Then Me.nudCupoMinimo.Value = Me.nudCupoMaximo.Value
        End If
    End Sub

    ''' <summary>
    ''' Same rule for dates: the initial date never stays after the final date, because whichever
    ''' picker the user did not change is moved to match.
    ''' </summary>
    Private Sub dtps_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFechaInicial.ValueChanged, dtpFechaFinal.ValueChanged
        If sender Is Me.dtpFechaInicial Then
            If Me.dtpFechaInicial.Value > Me.dtpFechaFinal.Value Then Me.dtpFechaFinal.Value = Me.dtpFechaInicial.Value
        Else
            If Me.dtpFechaFinal.Value < Me.dtpFechaInicial.Value Then Me.dtpFechaInicial.Value = Me.dtpFechaFinal.Value
        End If
    End Sub

    ''' <summary>
    ''' New sets the operation to "A" and loads the status list for adding. It then opens a lookup
    ''' over dtCURSOS keyed by CLAVE_CURSO and showing nombre_curso. If the lookup returns Nothing,
    ''' nothing else happens and the panel stays hidden.
    ''' </summary>
    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        Dim dr As DataRow
        Try
            _operacion = "A"

            CargaComboEstados(_operacion.Trim)

            dr = AyudaF4x_(dtCURSOS, "", "CATALOGO CURSOS", "CLAVE_CURSO", "Clave", "nombre_curso", "Curso", "", "", "", "")

            If dr IsNot Nothing Then
                cmbInstructor.Focus()
                Me.cmbEstado.SelectedIndex = 0 ' Estado = Por Iniciar

                Dim claveCurso As String = dr!CLAVE_CURSO.trim
                ' Both the course key and the company must be set before
                ' LoadCatalogoCursosByEmpresa; the default minimum/maximum capacity and hours are
                ' then read back from the same object.
                With Me.mCAPACITACION
                    .ClaveCurso = claveCurso
                    ' ... para obtener los datos de curso 
                    .cveempresa = cveempresa
                    .LoadCatalogoCursosByEmpresa()
                    Me.lblClaveCurso.Text = .ClaveCurso
                    Me.lblDescripcionCurso.Text = .NombreCurso
                    Me.nudCupoMinimo.Value = .CupoMinimo
                    Me.nudCupoMaximo.Value = .CupoMaximo
                    Me.nudHoras.Value = .Horas
                End With

                Me.pnlCaptura.Visible = True
                Me.pnlCaptura.BringToFront()

                SetCatalogosdeProgramacion()
                SetCatalogosdeProgramacionDetalle()

                ' Details stay disabled for a program not yet saved. btnGuardar_Click enables them
                ' after the insert succeeds.
                DeshabilitaDetalleCurso()

            End If

        Catch ex As Exception
            MessageBox.Show("btnNuevo_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Edit reads the program ID from column 0 of the selected row. It loads that program through
    ''' IDCurso and LoadCatalogoProgramacion, fills the panel, writes a log entry, and swaps Guardar
    ''' for Actualizar.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Dim idcurso As Integer

        Try

            _operacion = "E"

            CargaComboEstados(_operacion.Trim)

            idcurso = dgDatos(dgDatos.CurrentRowIndex, 0)

            Me.pnlCaptura.Visible = True
            With Me.mCAPACITACION
                .IDCurso = idcurso
                ' ... para obtener los datos del curso con el campo ID 
                .LoadCatalogoProgramacion()
                ' The course key is shown before the catalog methods run, and the instructor
                ' selection is made only after SetCatalogosdeProgramacion has run.
                Me.lblClaveCurso.Text = .ClaveCurso
                SetCatalogosdeProgramacion()
                SetCatalogosdeProgramacionDetalle()
                Me.lblDescripcionCurso.Text = .NombreCurso
                Me.cmbInstructor.SelectedValue = .ClaveInstructor
                Me.txtLugar.Text = .Lugar
                ' FindStringExact returns -1 when the stored status text is not among the items
                ' CargaComboEstados loaded, which leaves no status selected.
                Me.cmbEstado.SelectedIndex = Me.cmbEstado.FindStringExact(.Estado)
                Me.nudCupoMinimo.Value = .CupoMinimo
                Me.nudCupoMaximo.Value = .CupoMaximo
                Me.nudDias.Value = .Dias
                Me.nudHoras.Value = .Horas
                Me.dtpFechaInicial.Value = .FechaInicial
                Me.dtpFechaFinal.Value = .FechaFinal
                ' For example, a cost of 1234.5 displays as "1,234.50"; the separators follow the
                ' current culture.
                Me.txtCostoInstructor.Text = Format(.CostoInstructor, "###,##0.00")
                Me.txtCostoGastos.Text = Format(.CostoGastos, "###,##0.00")

            End With

            ''Registrar en la Bitácora 
            _descripcionBITA = "PROGRAMACION DE CURSOS, Operacion: " & IIf(_operacion.Trim = "A", "ALTA", "EDITAR")
            ' The log text is built up in the shared _descripcionBITA field in a fixed order, and
            ' CreaBitacora is called only after the last field is appended. With _operacion set to
            ' "E", the prefix reads EDITAR.
            _descripcionBITA = _descripcionBITA & ", Empresa: " & cveempresa.Trim()
            _descripcionBITA = _descripcionBITA & ", Clave: " & lblClaveCurso.Text.Trim
            _descripcionBITA = _descripcionBITA & ", Nombre : " & lblDescripcionCurso.Text.Trim
            _descripcionBITA = _descripcionBITA & ", Instructor: " & cmbInstructor.Text.Trim()
            _descripcionBITA = _descripcionBITA & ", Lugar: " & txtLugar.Text.Trim()
            _descripcionBITA = _descripcionBITA & ", Estado: " & cmbEstado.Text.Trim()
            _descripcionBITA = _descripcionBITA & ", Cupo Min.: " & nudCupoMinimo.Value
            _descripcionBITA = _descripcionBITA & ", Cupo Max: " & nudCupoMaximo.Value
            _descripcionBITA = _descripcionBITA & ", Inscritos: " & lblInscritos1.Text.Trim()
            _descripcionBITA = _descripcionBITA & ", Dias: " & nudDias.Value
            _descripcionBITA = _descripcionBITA & ", Horas: " & nudHoras.Value
            _descripcionBITA = _descripcionBITA & ", Fecha Inicio: " & dtpFechaInicial.ToString().Trim()
            _descripcionBITA = _descripcionBITA & ", Fecha Final: " & dtpFechaFinal.ToString.Trim()
            CreaBitacora()

            Me.pnlCaptura.BringToFront()
            ' In edit mode only Actualizar is offered; Guardar stays for the insert path reached
            ' through New.
            Me.btnGuardar.Enabled = False
            Me.btnGuardar.Visible = False
            Me.btnActualizar.Enabled = True
            Me.btnActualizar.Visible = True

            HabilitaDetalleCurso()

        Catch ex As Exception
            MessageBox.Show("btnEditar_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Consult loads exactly as Edit does, but CargaComboEstados gets "C" and both save buttons are
    ''' hidden. SetPantallaConsulta_(False) runs last, after the detail tabs are enabled. _operacion
    ''' is set to "E", so the log prefix after CONSULTAR reads EDITAR.
    ''' </summary>
    Private Sub btnConsultar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConsultar.Click
        Dim idcurso As Integer

        Try

            _operacion = "E"

            CargaComboEstados("C")

            idcurso = dgDatos(dgDatos.CurrentRowIndex, 0)

            Me.pnlCaptura.Visible = True
            With Me.mCAPACITACION
                .IDCurso = idcurso
                ' ... para obtener los datos del curso con el campo ID 
                .LoadCatalogoProgramacion()
                Me.lblClaveCurso.Text = .ClaveCurso
                SetCatalogosdeProgramacion()
                SetCatalogosdeProgramacionDetalle()
                Me.lblDescripcionCurso.Text = .NombreCurso
                Me.cmbInstructor.SelectedValue = .ClaveInstructor
                Me.txtLugar.Text = .Lugar
                Me.cmbEstado.SelectedIndex = Me.cmbEstado.FindStringExact(.Estado)
                Me.nudCupoMinimo.Value = .CupoMinimo
                Me.nudCupoMaximo.Value = .CupoMaximo
                Me.nudDias.Value = .Dias
                Me.nudHoras.Value = .Horas
                Me.dtpFechaInicial.Value = .FechaInicial
                Me.dtpFechaFinal.Value = .FechaFinal
                Me.txtCostoInstructor.Text = Format(.CostoInstructor, "###,##0.00")
                Me.txtCostoGastos.Text = Format(.CostoGastos, "###,##0.00")

            End With

            ''Registrar en la Bitácora 
            _descripcionBITA = "PROGRAMACION DE CURSOS, CONSULTAR Operacion: " & IIf(_operacion.Trim = "A", "ALTA", "EDITAR")
            _descripcionBITA = _descripcionBITA & ", Empresa: " & cveempresa.Trim()
            _descripcionBITA = _descripcionBITA & ", Clave: " & lblClaveCurso.Text.Trim
            _descripcionBITA = _descripcionBITA & ", Nombre : " & lblDescripcionCurso.Text.Trim
            _descripcionBITA = _descripcionBITA & ", Instructor: " & cmbInstructor.Text.Trim()
            _descripcionBITA = _descripcionBITA & ", Lugar: " & txtLugar.Text.Trim()
            _descripcionBITA = _descripcionBITA & ", Estado: " & cmbEstado.Text.Trim()
            _descripcionBITA = _descripcionBITA & ", Cupo Min.: " & nudCupoMinimo.Value
            _descripcionBITA = _descripcionBITA & ", Cupo Max: " & nudCupoMaximo.Value
            _descripcionBITA = _descripcionBITA & ", Inscritos: " & lblInscritos1.Text.Trim()
            _descripcionBITA = _descripcionBITA & ", Dias: " & nudDias.Value
            _descripcionBITA = _descripcionBITA & ", Horas: " & nudHoras.Value
            _descripcionBITA = _descripcionBITA & ", Fecha Inicio: " & dtpFechaInicial.ToString().Trim()
            _descripcionBITA = _descripcionBITA & ", Fecha Final: " & dtpFechaFinal.ToString.Trim()
            CreaBitacora()

            Me.pnlCaptura.BringToFront()
            Me.btnGuardar.Enabled = False
            Me.btnGuardar.Visible = False
            Me.btnActualizar.Enabled = False
            Me.btnActualizar.Visible = False

            HabilitaDetalleCurso()
            SetPantallaConsulta_(False)

        Catch ex As Exception
            MessageBox.Show("btnConsultar_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Evaluate opens NC140010 modally with the selected row's values, while this form is disabled.
    ''' </summary>
    Private Sub btnEvaluar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEvaluar.Click
        Dim f As NC140010 = Nothing
        Try
            Me.Enabled = False
            ' Grid column map: 0 is the program ID, 1 the status, 2 the start date, 3 the course
            ' key, 4 the name and 7 the instructor.
            Dim idcurso As Integer = dgDatos(dgDatos.CurrentRowIndex, 0)
            Dim estatuscurso As String = dgDatos(dgDatos.CurrentRowIndex, 1).trim
            Dim Clave As String = dgDatos(dgDatos.CurrentRowIndex, 3)
            Dim Nombre As String = dgDatos(dgDatos.CurrentRowIndex, 4)
            Dim fechainicio As String = dgDatos(dgDatos.CurrentRowIndex, 2)
            Dim Instructor As String = dgDatos(dgDatos.CurrentRowIndex, 7)

            f = New NC140010
            f.IDCurso = idcurso
            f.EstatusCurso = estatuscurso.Trim
            f.Clave = Clave.Trim
            f.Nombre = Nombre.Trim
            f.Fechainicio = fechainicio.Trim
            f.Instructor = Instructor.Trim
            f.Cveempresa = cveempresa.Trim
            f.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("btnEvaluar_Click : " & ex.Message)

        Finally
            Me.Enabled = True
            If (f IsNot Nothing) Then
                f.Dispose()
            End If

            GetCatalogoProgramacion()
        End Try
    End Sub

    Private Sub btnListaAsistencia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnListaAsistencia.Click
        Dim _rpt As NC270010_R = Nothing
        Dim _frm As CR_VISOR = Nothing
        Try
            Me.Enabled = False
            Dim idcurso As Integer = dgDatos(dgDatos.CurrentRowIndex, 0)

            _rpt = New NC270010_R
            _frm = New CR_VISOR
            _frm.ReporteLogon(_rpt)
            _rpt.SetParameterValue("@ID_PROGRA", idcurso)
            _frm.crvVisor.ReportSource = _rpt
            _frm.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("btnListaAsistencia_Click : " & ex.Message)

        Finally

            Me.Enabled = True
            If (_frm IsNot Nothing) Then
                _frm.Dispose()
            End If
            If (_rpt IsNot Nothing) Then
                _rpt.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Delete asks for confirmation twice, and either No cancels. The row values are read before
    ''' DeleteCatalogoProgramacion because the log entry needs them and the grid is reloaded
    ''' afterwards.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Try
            If MessageBox.Show("¿Desea borrar el Programa seleccionado?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                If MessageBox.Show("Se borraran todos los registros relacionados al Programa, ¿Desea Continuar?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

                    Dim idcurso As Integer = dgDatos(dgDatos.CurrentRowIndex, 0)
                    Dim Clave As String = dgDatos(dgDatos.CurrentRowIndex, 3)
                    Dim Nombre As String = dgDatos(dgDatos.CurrentRowIndex, 4)
                    Dim Estado As String = dgDatos(dgDatos.CurrentRowIndex, 1)
                    Dim Fechainicio As String = dgDatos(dgDatos.CurrentRowIndex, 2)
                    Dim Instructor As String = dgDatos(dgDatos.CurrentRowIndex, 7)

                    mCAPACITACION.DeleteCatalogoProgramacion(idcurso)


                    ''Registrar en la Bitácora 
                    _descripcionBITA = "PROGRAMACION DE CURSOS, BORRAR"
                    _descripcionBITA = _descripcionBITA & ", Empresa: " & cveempresa.Trim()
                    _descripcionBITA = _descripcionBITA & ", Clave: " & Clave.Trim()
                    _descripcionBITA = _descripcionBITA & ", Nombre : " & Nombre.Trim()
                    _descripcionBITA = _descripcionBITA & ", Instructor: " & Instructor.Trim()
                    _descripcionBITA = _descripcionBITA & ", Estado: " & Estado.Trim()
                    _descripcionBITA = _descripcionBITA & ", Fecha Inicio: " & Fechainicio.Trim()
                    CreaBitacora()

                    GetCatalogoProgramacion()
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Disposes the form directly rather than calling Close.
    ''' </summary>
    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Dispose(True)
    End Sub

    ''' <summary>
    ''' Save copies the panel into mCAPACITACION and inserts the program. Unlike the other handlers,
    ''' it has no Try, so an error from the insert leaves the panel and buttons unchanged.
    ''' </summary>
    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        With Me.mCAPACITACION
            .ClaveCurso = lblClaveCurso.Text.Trim()
            ' IIf evaluates both branches, and when cmbInstructor has no items, ClaveInstructor
            ' becomes an empty string.
            .ClaveInstructor = IIf(cmbInstructor.Items.Count <> 0, cmbInstructor.SelectedValue, "")
            .Lugar = txtLugar.Text.Trim()
            .Estado = cmbEstado.Text.Trim()
            .CupoMinimo = nudCupoMinimo.Value
            .CupoMaximo = nudCupoMaximo.Value
            .Dias = nudDias.Value
            .Horas = nudHoras.Value
            .FechaInicial = dtpFechaInicial.Value
            .FechaFinal = dtpFechaFinal.Value
            .CostoXPersona = 0
            .CostoGastos = 0
            .cveempresa = cveempresa.Trim()
            .InsertCatalogoProgramacion()
        End With


        ''Registrar en la Bitácora 
        _descripcionBITA = "PROGRAMACION DE CURSOS, GRABAR Operacion: " & IIf(_operacion.Trim = "A", "ALTA", "EDITAR")
        _descripcionBITA = _descripcionBITA & ", Empresa: " & cveempresa.Trim()
        _descripcionBITA = _descripcionBITA & ", Clave: " & lblClaveCurso.Text.Trim
        _descripcionBITA = _descripcionBITA & ", Nombre : " & lblDescripcionCurso.Text.Trim
        _descripcionBITA = _descripcionBITA & ", Instructor: " & cmbInstructor.Text.Trim()
        _descripcionBITA = _descripcionBITA & ", Lugar: " & txtLugar.Text.Trim()
        _descripcionBITA = _descripcionBITA & ", Estado: " & cmbEstado.Text.Trim()
        _descripcionBITA = _descripcionBITA & ", Cupo Min.: " & nudCupoMinimo.Value
        _descripcionBITA = _descripcionBITA & ", Cupo Max: " & nudCupoMaximo.Value
        _descripcionBITA = _descripcionBITA & ", Inscritos: " & lblInscritos1.Text.Trim()
        _descripcionBITA = _descripcionBITA & ", Dias: " & nudDias.Value
        _descripcionBITA = _descripcionBITA & ", Horas: " & nudHoras.Value
        _descripcionBITA = _descripcionBITA & ", Fecha Inicio: " & dtpFechaInicial.ToString().Trim()
        _descripcionBITA = _descripcionBITA & ", Fecha Final: " & dtpFechaFinal.ToString.Trim()
        CreaBitacora()

        ' Reloading the grid selects row 0 again and resets the row buttons from its status.
        GetCatalogoProgramacion()
        Me.btnGuardar.Enabled = False
        Me.btnGuardar.Visible = False
        Me.btnActualizar.Enabled = True
        Me.btnActualizar.Visible = True

        ' The detail tabs are enabled and refreshed only now, after the program has been inserted.
        HabilitaDetalleCurso()

        SetCatalogosdeProgramacionDetalle()

        MessageBox.Show("Los datos del Programa se han guardado, continue configurando el curso", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        ' Switches to the second tab (index 1) so the user goes on configuring the program.
        Me.tcProgramacion.SelectedIndex = 1

    End Sub


#End Region

End Class
End Namespace
