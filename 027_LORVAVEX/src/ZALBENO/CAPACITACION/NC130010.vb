' Maintains one scheduled course: saving its general data and costs, enrolling and removing
' workers, and laying out the grid of scheduled courses. State is shared through mCAPACITACION,
' which carries the current ClaveCurso, IDCurso and cost fields, and through form-level DataTables
' plus the checados counter of ticked workers. The catalog loaders filter on
' mCAPACITACION.ClaveCurso or IDCurso, so those must be set before they run. Every change to
' enrollment follows the same order: reload the enrolled workers, send the per-person cost back
' with UpdateCatalogoProgramacionPxPByID_, then reload the schedule list with
' GetCatalogoProgramacion.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.CAPACITACION.CLS_CAPACITACION

Namespace ESPIRIT.CAPACITACION
Partial Public Class NC130010
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Both update buttons share one save path. Only the confirmation text differs, and either button
  ''' sends every general, duration and cost field, not just the part its prompt mentions.
  ''' </summary>
  Private Sub btnActualizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnActualizar.Click, btnActualizar2.Click

    Dim strProgramacion As String

    ' Only these two buttons are wired to this handler, so one of the two branches always sets the
    ' prompt text.
    If sender Is btnActualizar Then
      strProgramacion = "¿Desea Actualizar la informacion del Programa?"
    ElseIf sender Is btnActualizar2 Then
      strProgramacion = "¿Desea Actualizar los Costos del Programa?"
    End If
#Region "Bitacora"
    'Inicio: Bitácora de Eventos
    Dim Answer As Integer

    ' MessageBox.Show returns a DialogResult; it is kept as an Integer and compared with
    ' DialogResult.Yes, so No or closing the dialog skips the whole save.
    Answer = MessageBox.Show(strProgramacion, "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

    If Answer = DialogResult.Yes Then

      With mCAPACITACION

        'SE ENVIA LA INFORMACION PARA GRABAR EL REGISTRO-------->
        .ClaveCurso = lblClaveCurso.Text.Trim
        ' IIf evaluates both arms before choosing. When the course has no instructors loaded into
        ' the combo, an empty string is sent as the instructor key instead of SelectedValue.
        .ClaveInstructor = IIf(cmbInstructor.Items.Count <> 0, cmbInstructor.SelectedValue, "")
        .Lugar = txtLugar.Text.Trim
        .Estado = cmbEstado.Text.Trim
        ' The NumericUpDown values are Decimal and are converted implicitly to whatever types the
        ' mCAPACITACION properties declare.
        .CupoMinimo = nudCupoMinimo.Value
        .CupoMaximo = nudCupoMaximo.Value
        .Dias = nudDias.Value
        .Horas = nudHoras.Value
        .FechaInicial = dtpFechaInicial.Value
        .FechaFinal = dtpFechaFinal.Value
        ' Only the instructor, expense and per-person costs are sent; txtCostoRecurso and
        ' txtCostoTotal are shown but not written by this save.
        .CostoInstructor = txtCostoInstructor.Text.Trim
        .CostoGastos = txtCostoGastos.Text.Trim
        .CostoXPersona = txtCostoPxP.Text.Trim
        ' All properties must be assigned before this call, because the update persists whatever
        ' mCAPACITACION holds at that moment.
        .UpdateCatalogoProgramacion()
      End With
      'SE ALMACENA LA INFORMACION PARA LA BITACORA DE EVENTOS------->
      _descripcionBITA = "PROGRAMACION DE CURSOS, ACTUALIZAR Operacion: " & IIf(_operacion.Trim = "A", "ALTA", "EDITAR")
      ' The log text is built from the on-screen controls rather than from mCAPACITACION. The
      ' instructor therefore appears as the combo's display text, and the operation reads ALTA
      ' when _operacion is "A" and EDITAR for anything else.
      _descripcionBITA += ", Empresa: " & cveempresa.Trim
      _descripcionBITA += ", Clave: " & Me.lblClaveCurso.Text.Trim
      _descripcionBITA += ", Nombre : " & Me.lblDescripcionCurso.Text.Trim
      _descripcionBITA += ", Instructor: " & Me.cmbInstructor.Text.Trim
      _descripcionBITA += ", Lugar: " & Me.txtLugar.Text.Trim
      _descripcionBITA += ", Estado: " & Me.cmbEstado.Text.Trim
      _descripcionBITA += ", Cupo Min.: " & Me.nudCupoMinimo.Value
      _descripcionBITA += ", Cupo Max: " & Me.nudCupoMaximo.Value
      _descripcionBITA += ", Inscritos: " & Me.lblInscritos1.Text.Trim
      _descripcionBITA += ", Dias: " & Me.nudDias.Value
      _descripcionBITA += ", Horas: " & Me.nudHoras.Value
      ' ToShortDateString follows the current culture, so the logged date format can differ from
      ' the fixed dd/MM/yyyy used in the grid.
      _descripcionBITA += ", Fecha Inicio: " & Me.dtpFechaInicial.Value.ToShortDateString.Trim
      _descripcionBITA += ", Fecha Final: " & Me.dtpFechaFinal.Value.ToShortDateString.Trim


      'SE CREA EL REGISTRO ------------------------------------------>
      CreaBitacora()
#End Region
      ' The confirmation appears only after the update and the log entry have both run.
      MessageBox.Show("Los datos del Programa se han actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      ' Reloading the catalog makes the grid show the values just saved.
      GetCatalogoProgramacion()
    End If

  End Sub

  ''' <summary>
  ''' Closes the capture panel and returns the form to new-record mode, with Guardar shown and
  ''' Actualizar hidden. It then clears the fields, hides the detail panels and re-enables the
  ''' editing controls so the next capture starts unlocked.
  ''' </summary>
  Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click

    pnlCaptura.SendToBack()
    pnlCaptura.Visible = False
    dgDatos.Focus()
    ' LimpiaCampos does not touch cmbEstado, so the state combo is reset here to its first item.
    cmbEstado.SelectedIndex = 0
    btnGuardar.Enabled = True
    btnGuardar.Visible = True
    btnActualizar.Enabled = False
    btnActualizar.Visible = False

    LimpiaCampos()
    DeshabilitaDetalleCurso()
    SetPantallaConsulta_(True)

  End Sub

  ''' <summary>
  ''' Appends column styles to tsProgramacion in the order they appear on screen. Each column is
  ''' bound by MappingName to a field of the schedule table, and the style is then made read-only
  ''' with no row headers.
  ''' </summary>
  Private Sub SetTableStyle_()

    Try
      Dim myTableStyle As DataGridTableStyle
      myTableStyle = tsProgramacion
      Dim columnTextBox As DataGridTextBoxColumn
      columnTextBox = New DataGridTextBoxColumn
      columnTextBox.MappingName = "ID"
      columnTextBox.HeaderText = "Id"
      columnTextBox.Alignment = HorizontalAlignment.Left
      ' A width of 0 keeps the ID column bound in the first position but hides it from the user.
      columnTextBox.Width = 0
      columnTextBox.NullText = ""
      myTableStyle.GridColumnStyles.Add(columnTextBox)
      columnTextBox = New DataGridTextBoxColumn
      columnTextBox.MappingName = "estado"
      columnTextBox.HeaderText = "Estado"
      columnTextBox.Alignment = HorizontalAlignment.Center
      columnTextBox.Width = 100
      columnTextBox.NullText = ""
      myTableStyle.GridColumnStyles.Add(columnTextBox)
      columnTextBox = New DataGridTextBoxColumn
      columnTextBox.MappingName = "fecha_inicial"
      columnTextBox.HeaderText = "F. Inicio"
      columnTextBox.Alignment = HorizontalAlignment.Center
      columnTextBox.Width = 80
      columnTextBox.NullText = ""
      ' The fixed format shows dates as day/month/year whatever the machine's culture.
      columnTextBox.Format = "dd/MM/yyyy"
      myTableStyle.GridColumnStyles.Add(columnTextBox)
      'ID del Curso---->
      columnTextBox = New DataGridTextBoxColumn
      columnTextBox.MappingName = "CLAVE_CURSO"
      columnTextBox.HeaderText = "Clave"
      columnTextBox.Alignment = HorizontalAlignment.Center
      columnTextBox.Width = 50
      columnTextBox.NullText = ""
      myTableStyle.GridColumnStyles.Add(columnTextBox)
      'Descripcion del Curso---->
      columnTextBox = New DataGridTextBoxColumn
      columnTextBox.MappingName = "nombre_curso"
      columnTextBox.HeaderText = "Curso"
      columnTextBox.Alignment = HorizontalAlignment.Left
      columnTextBox.Width = 200
      columnTextBox.NullText = ""
      myTableStyle.GridColumnStyles.Add(columnTextBox)
      columnTextBox = New DataGridTextBoxColumn
      columnTextBox.MappingName = "inscritos"
      columnTextBox.HeaderText = "Inscritos"
      columnTextBox.Alignment = HorizontalAlignment.Center
      columnTextBox.Width = 60
      ' Rows with no enrollment value show 0 instead of a blank cell.
      columnTextBox.NullText = "0"
      myTableStyle.GridColumnStyles.Add(columnTextBox)
      'Clave del Instructor---->
      columnTextBox = New DataGridTextBoxColumn
      columnTextBox.MappingName = "CLAVE_INSTRUCTOR"
      columnTextBox.HeaderText = "Instructor"
      columnTextBox.Alignment = HorizontalAlignment.Center
      columnTextBox.Width = 70
      columnTextBox.NullText = ""
      myTableStyle.GridColumnStyles.Add(columnTextBox)
      'Descripcion del Instructor---->
      columnTextBox = New DataGridTextBoxColumn
      columnTextBox.MappingName = "nombre_instructor"
      columnTextBox.HeaderText = "Nombre"
      columnTextBox.Alignment = HorizontalAlignment.Left
      columnTextBox.Width = 250
      columnTextBox.NullText = ""
      myTableStyle.GridColumnStyles.Add(columnTextBox)
      columnTextBox = New DataGridTextBoxColumn
      columnTextBox.MappingName = "fecha_final"
      columnTextBox.HeaderText = "F. Final"
      columnTextBox.Alignment = HorizontalAlignment.Center
      columnTextBox.Width = 80
      columnTextBox.NullText = ""
      columnTextBox.Format = "dd/MM/yyyy"
      myTableStyle.GridColumnStyles.Add(columnTextBox)
      columnTextBox = New DataGridTextBoxColumn
      columnTextBox.MappingName = "dias"
      columnTextBox.HeaderText = "Dias"
      columnTextBox.Alignment = HorizontalAlignment.Center
      columnTextBox.Width = 50
      ' NullText is a String, so the integer 0 is converted implicitly to "0".
      columnTextBox.NullText = 0
      myTableStyle.GridColumnStyles.Add(columnTextBox)
      columnTextBox = New DataGridTextBoxColumn
      columnTextBox.MappingName = "horas"
      columnTextBox.HeaderText = "Horas"
      columnTextBox.Alignment = HorizontalAlignment.Center
      columnTextBox.Width = 50
      columnTextBox.NullText = 0
      myTableStyle.GridColumnStyles.Add(columnTextBox)
      columnTextBox = New DataGridTextBoxColumn
      columnTextBox.MappingName = "cupo_minimo"
      columnTextBox.HeaderText = "Cup. Min."
      columnTextBox.Alignment = HorizontalAlignment.Center
      columnTextBox.Width = 60
      columnTextBox.NullText = 0
      myTableStyle.GridColumnStyles.Add(columnTextBox)
      columnTextBox = New DataGridTextBoxColumn
      columnTextBox.MappingName = "cupo_maximo"
      columnTextBox.HeaderText = "Cup. Max."
      columnTextBox.Alignment = HorizontalAlignment.Center
      columnTextBox.Width = 60
      columnTextBox.NullText = 0
      myTableStyle.GridColumnStyles.Add(columnTextBox)
      columnTextBox = New DataGridTextBoxColumn
      columnTextBox.MappingName = "costo_instructor"
      columnTextBox.HeaderText = "Cos. Inst."
      columnTextBox.Alignment = HorizontalAlignment.Center
      columnTextBox.Width = 80
      columnTextBox.NullText = 0
      ' The custom format groups thousands and forces two decimals, with at least one integer
      ' digit. For example, 12345.5 displays as 12,345.50 and 0 displays as 0.00, using the
      ' culture's separators.
      columnTextBox.Format = "###,###,#0.00"
      myTableStyle.GridColumnStyles.Add(columnTextBox)
      columnTextBox = New DataGridTextBoxColumn
      columnTextBox.MappingName = "costo_xpersona"
      columnTextBox.HeaderText = "Cos. xPer."
      columnTextBox.Alignment = HorizontalAlignment.Center
      columnTextBox.Width = 80
      columnTextBox.NullText = 0
      columnTextBox.Format = "###,###,#0.00"
      myTableStyle.GridColumnStyles.Add(columnTextBox)
      columnTextBox = New DataGridTextBoxColumn
      columnTextBox.MappingName = "costo_recursos"
      columnTextBox.HeaderText = "Cos. Recu."
      columnTextBox.Alignment = HorizontalAlignment.Center
      columnTextBox.Width = 80
      columnTextBox.NullText = 0
      columnTextBox.Format = "###,###,#0.00"
      myTableStyle.GridColumnStyles.Add(columnTextBox)
      columnTextBox = New DataGridTextBoxColumn
      columnTextBox.MappingName = "lugar"
      columnTextBox.HeaderText = "Lugar"
      columnTextBox.Alignment = HorizontalAlignment.Left
      columnTextBox.Width = 200
      columnTextBox.NullText = ""
      myTableStyle.GridColumnStyles.Add(columnTextBox)

      columnTextBox = New DataGridTextBoxColumn
      columnTextBox.MappingName = "costo_gastos"
      columnTextBox.HeaderText = "Cos. Gas."
      columnTextBox.Alignment = HorizontalAlignment.Center
      columnTextBox.Width = 80
      columnTextBox.NullText = 0
      columnTextBox.Format = "###,###,#0.00"
      myTableStyle.GridColumnStyles.Add(columnTextBox)

      myTableStyle.ReadOnly = True
      myTableStyle.RowHeadersVisible = False

    Catch objException As Exception
      ' If any step throws, the columns added so far stay in the style and the rest are skipped;
      ' the error is only shown, not rethrown.
      MessageBox.Show("SetTableStyle_ : " & objException.Message)
    End Try

  End Sub

  ''' <summary>
  ''' Returns every capture control to its empty state. Counters become "0", cost boxes become
  ''' "0.00", the detail grids and lists are unbound, and the tab control goes back to its first
  ''' page. The instructor and state combos are not changed here.
  ''' </summary>
  Public Sub LimpiaCampos()

    lblClaveCurso.Text = ""
    lblDescripcionCurso.Text = ""
    txtLugar.Text = ""
    nudCupoMinimo.Value = 0
    nudCupoMaximo.Value = 0
    nudDias.Value = 0
    nudHoras.Value = 0
    dtpFechaInicial.Value = Date.Now
    dtpFechaFinal.Value = Date.Now
    lbDeptos.DataSource = Nothing
    lbPuestos.DataSource = Nothing
    lblInscritos1.Text = "0"

    tcProgramacion.SelectedIndex = 0

    lblInscritos2.Text = "0"
    lblCostoInscritos.Text = "0"
    txtCostoInstructor.Text = "0.00"
    txtCostoGastos.Text = "0.00"
    txtCostoRecurso.Text = "0.00"
    txtCostoTotal.Text = "0.00"
    txtCostoPxP.Text = "0.00"

    dgTrabajadores.DataSource = Nothing
    dgVigentes.DataSource = Nothing
    dgRecursos.DataSource = Nothing
    dgSesiones.DataSource = Nothing

  End Sub

  ''' <summary>
  ''' Shows the workers, resources and sessions panels together; DeshabilitaDetalleCurso below hides
  ''' the same three.
  ''' </summary>
  Public Sub HabilitaDetalleCurso()

    pnlTrabajadores.Visible = True
    pnlRecursos.Visible = True
    pnlSesiones.Visible = True

  End Sub

  Public Sub DeshabilitaDetalleCurso()

    pnlTrabajadores.Visible = False
    pnlRecursos.Visible = False
    pnlSesiones.Visible = False

  End Sub

  ''' <summary>
  ''' True enables and False disables every editable control on the general, duration, workers,
  ''' resources and sessions sections. This includes the cost boxes and the cost-update button,
  ''' which are switched together.
  ''' </summary>
  Public Sub SetPantallaConsulta_(ByVal estado As Boolean)

    'group Datos Generales
    cmbInstructor.Enabled = estado
    txtLugar.Enabled = estado
    cmbEstado.Enabled = estado

    'CUPO Y DURACION
    gbCupo.Enabled = estado
    gbDuracion.Enabled = estado
    'TRABAJADORES
    pnlTrabajadoresBotones.Enabled = estado
    'RECURSOS
    pnlRecursosBotones.Enabled = estado
    'SESIONES
    btnActualizar2.Enabled = estado
    txtCostoInstructor.Enabled = estado
    txtCostoGastos.Enabled = estado
    pnlSesionesBotones.Enabled = estado

  End Sub

  ''' <summary>
  ''' Filters a key code for an amount field. It returns the code to accept the key or 0 to reject
  ''' it. Backspace (8) and digits pass, and a decimal point passes only if texto does not yet
  ''' contain one.
  ''' </summary>
  Public Function NumerosMonto(ByVal Keyascii As Short, ByVal texto As String) As Short

    Dim strTexto As String

    If Keyascii = 8 Then
      NumerosMonto = Keyascii
      Exit Function
    End If
    ' Any non-digit, including the point, is rejected first; the Select Case below may then accept
    ' the point again.
    If InStr("1234567890", Chr(Keyascii)) = 0 Then
      NumerosMonto = 0
    Else
      NumerosMonto = Keyascii
    End If
    strTexto = texto
    Select Case Keyascii
      Case CShort(46)
        ' InStr returns the position of the point, and any nonzero position counts as True. For
        ' example, texto "12.5" with key 46 keeps the earlier 0 and the second point is rejected,
        ' while texto "12" returns 46 and the point is accepted.
        If InStr(strTexto, ".") Then
        Else
          NumerosMonto = Keyascii
        End If
    End Select

  End Function

  ''' <summary>
  ''' Loads every instructor-course row for the company, then narrows the view to the current
  ''' course. Both instructor combos are bound to that same table, so they list the same filtered
  ''' instructors and, sharing the form's binding context, move their selection together.
  ''' </summary>
  Public Sub GetCatalogoInstructoresCursos()

    dtINSTRUCTORES_CURSOS = mCAPACITACION.GetCatalogoInstructoresCursosByEmpresa(cveempresa.Trim)
    ' The filter is set on DefaultView, which is what data binding displays, so
    ' mCAPACITACION.ClaveCurso must already hold the current course.
    dtINSTRUCTORES_CURSOS.DefaultView.RowFilter = "CLAVE_CURSO = '" & mCAPACITACION.ClaveCurso & "'"

    cmbInstructor.DataSource = dtINSTRUCTORES_CURSOS
    cmbInstructor.DisplayMember = "clave_nombre"
    cmbInstructor.ValueMember = "CLAVE_INSTRUCTOR"


    cmbSesionInstructor.DataSource = dtINSTRUCTORES_CURSOS
    cmbSesionInstructor.DisplayMember = "clave_nombre"
    cmbSesionInstructor.ValueMember = "CLAVE_INSTRUCTOR"

  End Sub

  Public Sub GetCatalogoCursosDeptos()

    dtCURSOS_DEPTOS = mCAPACITACION.GetCatalogoCursosDeptosByEmpresa(cveempresa.Trim)
    dtCURSOS_DEPTOS.DefaultView.RowFilter = "CLAVE_CURSO = '" & mCAPACITACION.ClaveCurso & "'"
    ' The list is bound only when the course has departments. Otherwise it keeps whatever
    ' DataSource it had, which LimpiaCampos clears to Nothing.
    If dtCURSOS_DEPTOS.DefaultView.Count > 0 Then
      lbDeptos.DataSource = dtCURSOS_DEPTOS
      lbDeptos.DisplayMember = "clave_nombre"
    End If

  End Sub

  Public Sub GetCatalogoCursosPuestos()

    dtCURSOS_PUESTOS = mCAPACITACION.GetCatalogoCursosPuestosByEmpresa(cveempresa.Trim)
    dtCURSOS_PUESTOS.DefaultView.RowFilter = "CLAVE_CURSO = '" & mCAPACITACION.ClaveCurso & "'"
    ' Same rule as for departments: an empty filtered view leaves lbPuestos unbound, or bound as
    ' before.
    If dtCURSOS_PUESTOS.DefaultView.Count > 0 Then
      lbPuestos.DataSource = dtCURSOS_PUESTOS
      lbPuestos.DisplayMember = "clave_nombre"
    End If

  End Sub

#Region "Trabajadores"

  ''' <summary>
  ''' With nobody enrolled, the user is offered bulk enrollment of the workers of the course's
  ''' departments and positions; declining opens manual selection instead. Once anyone is enrolled,
  ''' only manual selection among current workers is offered.
  ''' </summary>
  Private Sub btnNuevoTrabajador_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevoTrabajador.Click

    ' The count is taken from the view that GetCatalogoProgramacionTrabajadores filtered to the
    ' current IDCurso, so that method must have run for this course first.
    If dtPROGRAMACION_TRABAJADORES.DefaultView.Count = 0 Then

      Dim Answer As Integer

      Answer = MessageBox.Show("¿Desea Inscribir a los Trabajadores de los Departamentos y Puestos Seleccionados?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

      If Answer = DialogResult.Yes Then
        mCAPACITACION.InsertTrabajadoresVigentesByDeptosPuestosByEmpresa_(cveempresa.Trim)
        GetCatalogoProgramacionTrabajadores()
        With mCAPACITACION
          ' After the enrolled list is reloaded, the per-person cost currently in txtCostoPxP is
          ' written back, and the schedule list is refreshed so the grid matches.
          .CostoXPersona = txtCostoPxP.Text.Trim
          .UpdateCatalogoProgramacionPxPByID_()
        End With
        GetCatalogoProgramacion()
      Else
        GetCatalogoProgramacionTrabajadoresVigentes()
      End If

    Else
      Dim Answer As Integer

      Answer = MessageBox.Show("¿Desea Inscribir Trabajadores Vigentes entre las Fechas del Curso?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

      If Answer = DialogResult.Yes Then
        GetCatalogoProgramacionTrabajadoresVigentes()
      End If
    End If


  End Sub

  Private Sub btnBorrarTrabajador_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrarTrabajador.Click

    Try

      Dim Answer As Integer

      Answer = MessageBox.Show("¿Desea borrar el registro seleccionado?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

      If Answer = DialogResult.Yes Then

        Dim IdTrabajador As Integer
        ' Column 0 of the enrolled grid holds the enrollment ID. The delete button is enabled only
        ' when GetCatalogoProgramacionTrabajadores found rows, so a current row exists.
        IdTrabajador = dgTrabajadores(dgTrabajadores.CurrentRowIndex, 0)
        mCAPACITACION.DeleteCatalogoProgramacionTrabajadores(IdTrabajador)
        GetCatalogoProgramacionTrabajadores()
        'ACTUALIZA COSTO POR PERSONA------->
        With mCAPACITACION
          .CostoXPersona = txtCostoPxP.Text.Trim
          .UpdateCatalogoProgramacionPxPByID_()
        End With
        GetCatalogoProgramacion()
      End If

    Catch objException As Exception
      MessageBox.Show("btnBorrarTrabajador_Click : " & objException.Message)
    End Try

  End Sub

  Private Sub btnBorrarTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrarTodos.Click

    Try

      Dim Answer As Integer
      Answer = MessageBox.Show("¿Desea borrar todos los registros?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
      If Answer = DialogResult.Yes Then


        Dim dtrow As DataRow
        ' Select applies the same ID_PROGRA filter as the view, so only this course's enrollments
        ' are deleted, one call per row.
        Dim dtrowtrabas() As DataRow = dtPROGRAMACION_TRABAJADORES.Select("ID_PROGRA = '" & mCAPACITACION.IDCurso & "'")
        Dim IdTrabajador As Integer
        For Each dtrow In dtrowtrabas
          IdTrabajador = dtrow("ID")
          mCAPACITACION.DeleteCatalogoProgramacionTrabajadores(IdTrabajador)
        Next
        GetCatalogoProgramacionTrabajadores()
        ' GetCatalogoProgramacionTrabajadores updates the counters only when rows remain, so after
        ' removing everyone they are reset here by hand.
        lblCostoInscritos.Text = "0"
        lblInscritos1.Text = "0"
        lblInscritos2.Text = "0"
        'ACTUALIZA COSTO POR PERSONA------->
        With mCAPACITACION
          .CostoXPersona = txtCostoPxP.Text.Trim
          .UpdateCatalogoProgramacionPxPByID_()
        End With
        GetCatalogoProgramacion()
      End If

    Catch objException As Exception
      MessageBox.Show("btnBorrarTrabajador_Click : " & objException.Message)
    End Try

  End Sub

  ''' <summary>
  ''' Toggles a select-all over the current-workers table. A caption starting with "S", or no ticked
  ''' rows, ticks every row, swaps "S" for "Des" in the caption and sets checados to the row count.
  ''' Otherwise everything is unticked, the caption is swapped back and checados becomes 0.
  ''' </summary>
  Private Sub btnSeleccionar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionar.Click

    Dim strBoton As String = Mid(btnSeleccionar.Text, 1, 1)
    Dim dtRow As DataRow
    Dim seleccionar As Boolean

    ' With checados at 0 the branch always selects, even if the caption already starts with "Des".
    If checados = 0 Or strBoton = "S" Then
      seleccionar = True
      btnSeleccionar.Text = btnSeleccionar.Text.Replace("S", "Des")
      checados = dtPROGRAMACION_TRABAJADORES_VIGENTES.Rows.Count
    Else
      seleccionar = False
      btnSeleccionar.Text = btnSeleccionar.Text.Replace("Des", "S")
      checados = 0
    End If

    For Each dtRow In dtPROGRAMACION_TRABAJADORES_VIGENTES.Rows
      dtRow("seleccionar") = seleccionar
    Next

    ' Rebinding the table makes the grid redraw the changed seleccionar values.
    dgVigentes.DataSource = dtPROGRAMACION_TRABAJADORES_VIGENTES


  End Sub

  ''' <summary>
  ''' Refuses to save when checados is 0. Otherwise it moves the grid's current cell through each
  ''' row of the current-workers table, and for each ticked row inserts an enrollment. Columns are
  ''' read by index: 1 is the worker key, 3 the department and 5 the position.
  ''' </summary>
  Private Sub btnGuardarTrabajador_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardarTrabajador.Click

    If checados = 0 Then
      MessageBox.Show("Debe seleccionar al menos 1 Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    Else

      Dim x As Integer
      Dim datacell As System.Windows.Forms.DataGridCell

      For x = 0 To dtPROGRAMACION_TRABAJADORES_VIGENTES.Rows.Count - 1

        ' DataGridCell is a structure, so the declared variable already exists with column 0; only
        ' its row number changes on each pass.
        datacell.RowNumber = x
        dgVigentes.CurrentCell = datacell
        dgVigentes.Select(datacell.RowNumber)
        'Verifica si el Check esta Seleccionado----->
        If dgVigentes(dgVigentes.CurrentRowIndex, 0) = True Then

          With mCAPACITACION
            .ClaveTrabajador = dgVigentes(dgVigentes.CurrentRowIndex, 1)
            .ClaveDepto = dgVigentes(dgVigentes.CurrentRowIndex, 3)
            .ClavePuesto = dgVigentes(dgVigentes.CurrentRowIndex, 5)
            .InsertCatalogoProgramacionTrabajadores()
          End With

        End If

      Next

      ' After the inserts, the same reload, per-person cost update and list refresh run as for the
      ' other enrollment changes. The capture panel then closes and the main Cancel, disabled when
      ' the panel opened, is enabled again.
      GetCatalogoProgramacionTrabajadores()

      'ACTUALIZA COSTO POR PERSONA------->
      With mCAPACITACION
        .CostoXPersona = txtCostoPxP.Text.Trim
        .UpdateCatalogoProgramacionPxPByID_()
      End With
      GetCatalogoProgramacion()
      pnlCapturaTrabajadores.SendToBack()
      pnlCapturaTrabajadores.Visible = False
      dgTrabajadores.Focus()
      dgVigentes.DataSource = Nothing
      btnCancelar.Enabled = True

    End If

  End Sub

  Private Sub btnCancelarTrabajador_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelarTrabajador.Click

    ' Closes worker selection without inserting anything and re-enables the main Cancel that
    ' GetCatalogoProgramacionTrabajadoresVigentes disabled.
    pnlCapturaTrabajadores.SendToBack()
    pnlCapturaTrabajadores.Visible = False
    dgTrabajadores.Focus()
    dgVigentes.DataSource = Nothing
    btnCancelar.Enabled = True

  End Sub

  Private Sub dgVigentes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgVigentes.Click

    ' Only clicks on the checkbox column toggle the tick. Each toggle moves checados by one, so
    ' clicking the same row twice adds 1 and then subtracts 1, leaving the count where it started.
    If dgVigentes.CurrentCell.ColumnNumber = 0 Then
      If dgVigentes(dgVigentes.CurrentRowIndex, 0) = False Then
        dgVigentes(dgVigentes.CurrentRowIndex, 0) = True
        checados += 1
      Else
        dgVigentes(dgVigentes.CurrentRowIndex, 0) = False
        checados -= 1
      End If
    End If

  End Sub

  Public Sub GetCatalogoProgramacionTrabajadores()

    ' Loads every enrollment for the company and shows only those whose ID_PROGRA matches the
    ' current IDCurso.
    dtPROGRAMACION_TRABAJADORES = GetCatalogoProgramacionTrabajadoresByEmpresa(cveempresa.Trim)
    dtPROGRAMACION_TRABAJADORES.DefaultView.RowFilter = "ID_PROGRA = '" & mCAPACITACION.IDCurso & "'"

    If dtPROGRAMACION_TRABAJADORES.DefaultView.Count > 0 Then
      Me.dgTrabajadores.DataSource = dtPROGRAMACION_TRABAJADORES
      ' The filtered row count becomes the enrolled total shown in all three counters; for
      ' example, 12 matching rows display "12" in each.
      lblCostoInscritos.Text = dtPROGRAMACION_TRABAJADORES.DefaultView.Count
      lblInscritos1.Text = lblCostoInscritos.Text
      lblInscritos2.Text = lblCostoInscritos.Text
      btnBorrarTrabajador.Enabled = True
      btnBorrarTodos.Enabled = True
      dgTrabajadores.Select(0)
    Else
      btnBorrarTrabajador.Enabled = False
      btnBorrarTodos.Enabled = False
      ' When nobody is enrolled, both delete buttons are disabled and the grid is unbound, but the
      ' counters are left as they were; callers that empty the list reset them.
      Me.dgTrabajadores.DataSource = Nothing
    End If

  End Sub

  Public Sub GetCatalogoProgramacionTrabajadoresVigentes()

    ' Loads the current workers for the company into the selection table, which btnSeleccionar,
    ' dgVigentes_Click and btnGuardarTrabajador all read.
    dtPROGRAMACION_TRABAJADORES_VIGENTES = mCAPACITACION.GetCatalogoTrabajadoresVigentesByEmpresa(cveempresa.Trim)
    pnlCapturaTrabajadores.Visible = True
    pnlCapturaTrabajadores.BringToFront()
    ' The main Cancel stays disabled while the selection panel is open; saving or cancelling the
    ' selection enables it again.
    btnCancelar.Enabled = False

    ' With no current workers, both select-all and save are disabled, so nothing can be inserted
    ' from an empty list.
    If dtPROGRAMACION_TRABAJADORES_VIGENTES.Rows.Count > 0 Then
      dgVigentes.DataSource = dtPROGRAMACION_TRABAJADORES_VIGENTES
      btnSeleccionar.Enabled = True
      btnGuardarTrabajador.Enabled = True
    Else
      btnSeleccionar.Enabled = False
      btnGuardarTrabajador.Enabled = False
      dgVigentes.DataSource = Nothing
    End If

  End Sub

#End Region

End Class
End Namespace
