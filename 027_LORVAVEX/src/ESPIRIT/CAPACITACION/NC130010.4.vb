' Drives the cost boxes, the grid column layouts and the Resources and Sessions tabs of the
' training program form. Cost edits cascade through TextChanged handlers: the instructor, resource
' and expense boxes sum into txtCostoTotal, which with lblCostoInscritos gives the per-person
' cost. Resources and sessions arrive as tables from mCAPACITACION, are narrowed to the open
' program by ID_PROGRA = IDCurso and are bound to their grids. Reloading resources also rewrites
' txtCostoRecurso, which restarts the cascade. Each capture panel copies its fields into
' properties of the shared mCAPACITACION object, calls its insert and reloads the grid;
' btnCancelar stays disabled while a panel is open.
Imports System.Windows.Forms

Namespace ESPIRIT.CAPACITACION
''' <summary>
''' Lo que NC130010 llama: los estilos de las rejillas de trabajadores, vigentes,
''' recursos y sesiones, la carga de recursos y sesiones del programa, y los eventos de la empresa, de las
''' pestañas Recursos y Sesiones, de las horas de la sesión y de los costos.
''' </summary>
Partial Public Class NC130010
    Inherits System.Windows.Forms.Form

#Region "EMPRESA Y COSTOS"
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' lcontinua se prende al final del Load: antes, SetCatalogosGenerales ya filtra la primera empresa.
        If lcontinua Then
            filtraporempresa()
        End If
    End Sub

    ''' <summary>
    ''' Shared key filter for the five editable amount boxes. txtCostoRecurso is absent from this
    ''' list; its text is written by GetCatalogoProgramacionRecursos.
    ''' </summary>
    Private Sub txtCostos_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCostoInstructor.KeyPress, txtCostoGastos.KeyPress, txtRecursoCantidad.KeyPress, txtRecursoCosto.KeyPress, txtCostoPxP.KeyPress
        Dim pkeyascii As Int16
        ' NumerosMonto receives the key code together with the box's current text and returns a
        ' code; 0 marks a key to refuse.
        pkeyascii = NumerosMonto(CShort(Asc(e.KeyChar)), CType(sender, TextBox).Text)
        ' Handled = True drops the typed character, so only keys that NumerosMonto lets through
        ' reach the box.
        e.Handled = (pkeyascii = 0)
    End Sub

    ''' <summary>
    ''' Costo total = instructor + recursos + gastos.
    ''' </summary>
    Private Sub txtCostos_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCostoInstructor.TextChanged, txtCostoRecurso.TextChanged, txtCostoGastos.TextChanged
        ' Blank or non-numeric boxes add nothing. Example: instructor "1,000.00", resources
        ' "250.50" and blank expenses give 1250.5, written as "1,250.50" under a culture with
        ' comma groups and point decimals.
        Dim total As Double = 0
        For Each txt As TextBox In New TextBox() {txtCostoInstructor, txtCostoRecurso, txtCostoGastos}
            If IsNumeric(txt.Text.Trim) Then total += CDbl(txt.Text.Trim)
        Next
        ' Writing the total fires txtCostoTotal_TextChanged, so the per-person cost follows every
        ' change in these three boxes; the group separators written here are parsed back there by
        ' IsNumeric and CDbl.
        txtCostoTotal.Text = Format(total, "###,##0.00")
    End Sub

    ''' <summary>
    ''' Costo por persona = costo total / inscritos (0 sin inscritos). Sigue al total y a los inscritos, así la
    ''' inscripción guarda el costo ya repartido (UpdateCatalogoProgramacionPxPByID_); btnActualizar2 también lo guarda.
    ''' </summary>
    Private Sub txtCostoTotal_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCostoTotal.TextChanged, lblCostoInscritos.TextChanged
        Dim total As Double = 0
        Dim inscritos As Integer = 0
        If IsNumeric(txtCostoTotal.Text.Trim) Then total = CDbl(txtCostoTotal.Text.Trim)
        If IsNumeric(lblCostoInscritos.Text.Trim) Then inscritos = CInt(lblCostoInscritos.Text.Trim)
        ' Example: a total of "1,250.50" with 5 enrolled gives 250.10. An enrolled count of 0,
        ' blank or non-numeric skips the division and shows 0.00.
        If inscritos > 0 Then
            txtCostoPxP.Text = Format(total / inscritos, "###,##0.00")
        Else
            txtCostoPxP.Text = "0.00"
        End If
    End Sub
#End Region

#Region "ESTILOS DE REJILLAS"
    ''' <summary>
    ''' Builds one left-aligned text column bound by MappingName to the table column campo. A null
    ''' cell shows blank, and an empty formato leaves the value's default text. A width of 0 hides a
    ''' column while its cell can still be read by index; the delete buttons rely on this to read
    ''' the ID.
    ''' </summary>
    Private Sub AgregaColumna(ByVal ts As DataGridTableStyle, ByVal campo As String, ByVal titulo As String, ByVal ancho As Integer, Optional ByVal formato As String = "")
        Dim columnTextBox As New DataGridTextBoxColumn
        columnTextBox.MappingName = campo
        columnTextBox.HeaderText = titulo
        columnTextBox.Alignment = HorizontalAlignment.Left
        columnTextBox.Width = ancho
        columnTextBox.NullText = ""
        columnTextBox.Format = formato
        ts.GridColumnStyles.Add(columnTextBox)
    End Sub

    Private Sub SetTableStyleTrabajadores_()
        Try
            ' Columna 0: ID del renglón (btnBorrarTrabajador lo lee).
            AgregaColumna(tsTrabajadores, "ID", "Id", 0)
            AgregaColumna(tsTrabajadores, "CLAVE_TRABAJADOR", "Clave", 70)
            AgregaColumna(tsTrabajadores, "nombre_completo", "Nombre", 250)
            AgregaColumna(tsTrabajadores, "CLAVE_DEPTO", "Depto.", 60)
            AgregaColumna(tsTrabajadores, "nombre_depto", "Departamento", 150)
            AgregaColumna(tsTrabajadores, "CLAVE_PUESTO", "Puesto", 60)
            AgregaColumna(tsTrabajadores, "nombre_puesto", "Nombre Puesto", 150)
            tsTrabajadores.ReadOnly = True
            tsTrabajadores.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyleTrabajadores_ : " & ex.Message)
        End Try
    End Sub

    Private Sub SetTableStyleTrabajadoresVigentes_()
        Try
            ' Columna 0: casilla "seleccionar"; 1 clave, 3 depto y 5 puesto (btnGuardarTrabajador los lee).
            Dim bul As New DataGridBoolColumn
            ' Binds to a "seleccionar" column that the bound table must carry. AllowNull False
            ' keeps the box two-state, checked or unchecked, with no indeterminate state.
            bul.MappingName = "seleccionar"
            bul.HeaderText = ""
            bul.Width = 25
            bul.AllowNull = False
            tsVigentes.GridColumnStyles.Add(bul)
            AgregaColumna(tsVigentes, "CLAVE_TRABAJADOR", "Clave", 70)
            AgregaColumna(tsVigentes, "nombre_completo", "Nombre", 250)
            AgregaColumna(tsVigentes, "CLAVE_DEPTO", "Depto.", 60)
            AgregaColumna(tsVigentes, "nombre_depto", "Departamento", 150)
            AgregaColumna(tsVigentes, "CLAVE_PUESTO", "Puesto", 60)
            AgregaColumna(tsVigentes, "nombre_puesto", "Nombre Puesto", 150)
            tsVigentes.ReadOnly = True
            tsVigentes.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyleTrabajadoresVigentes_ : " & ex.Message)
        End Try
    End Sub

    Private Sub SetTableStyleRecursos_()
        Try
            ' Hidden ID column at index 0; btnBorrarRecurso reads dgRecursos(row, 0) from it.
            AgregaColumna(tsRecursos, "ID", "Id", 0)
            AgregaColumna(tsRecursos, "descripcion", "DESCRIPCION", 200)
            AgregaColumna(tsRecursos, "cantidad", "CANTIDAD", 70)
            AgregaColumna(tsRecursos, "x_persona", "P/P", 70)
            ' Cost and total use the same "###,##0.00" mask as the cost text boxes.
            AgregaColumna(tsRecursos, "costo", "COSTO", 100, "###,##0.00")
            AgregaColumna(tsRecursos, "total", "TOTAL", 100, "###,##0.00")
            AgregaColumna(tsRecursos, "nota", "NOTA", 200)
            tsRecursos.ReadOnly = True
            tsRecursos.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyleRecursos_ : " & ex.Message)
        End Try
    End Sub

    Private Sub SetTableStyleSesiones_()
        Try
            ' Hidden ID at index 0, read by btnBorrarSesion to pick the session to delete.
            AgregaColumna(tsSesiones, "ID", "Id", 0)
            AgregaColumna(tsSesiones, "fecha_sesion", "Fecha", 80, "dd/MM/yyyy")
            ' "hh:mm tt" is a 12-hour clock with an AM/PM designator, so 14:30 shows as 02:30 PM
            ' under an English culture.
            AgregaColumna(tsSesiones, "hora_inicio", "Inicio", 70, "hh:mm tt")
            AgregaColumna(tsSesiones, "hora_fin", "Fin", 70, "hh:mm tt")
            AgregaColumna(tsSesiones, "CLAVE_INSTRUCTOR", "Instructor", 70)
            AgregaColumna(tsSesiones, "tema", "Tema", 200)
            AgregaColumna(tsSesiones, "lugar", "Lugar", 150)
            tsSesiones.ReadOnly = True
            tsSesiones.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyleSesiones_ : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "RECURSOS"
    ''' <summary>
    ''' Recursos del programa abierto (ID_PROGRA = IDCurso); su suma va a txtCostoRecurso.
    ''' </summary>
    Public Sub GetCatalogoProgramacionRecursos()
        Dim lcostototal As Double = 0.0
        ' The call takes no arguments. The open program's rows are picked afterwards by ID_PROGRA,
        ' compared as text against mCAPACITACION.IDCurso.
        dtPROGRAMACION_RECURSOS = mCAPACITACION.GetCatalogoProgramacionRecursos()
        ' With no table, the grid, the delete button and txtCostoRecurso keep whatever they showed
        ' before.
        If dtPROGRAMACION_RECURSOS Is Nothing Then Exit Sub
        ' The filter goes on DefaultView, which is what the grid displays when bound to the table,
        ' so dgRecursos lists only this program's rows.
        dtPROGRAMACION_RECURSOS.DefaultView.RowFilter = "ID_PROGRA = '" & mCAPACITACION.IDCurso & "'"
        If dtPROGRAMACION_RECURSOS.DefaultView.Count > 0 Then
            dgRecursos.DataSource = dtPROGRAMACION_RECURSOS
            ' The sum walks the table rather than the view, so Select repeats the same filter.
            ' Example: totals of 100 and 250.50 give "350.50"; DBNull totals count as nothing.
            For Each renglon As DataRow In dtPROGRAMACION_RECURSOS.Select("ID_PROGRA = '" & mCAPACITACION.IDCurso & "'")
                If Not IsDBNull(renglon("total")) Then lcostototal += renglon("total")
            Next
            btnBorrarRecurso.Enabled = True
            dgRecursos.Select(0)
        Else
            ' Without rows, the delete button is off and the grid is unbound. The sum stays 0, so
            ' the box below shows 0.00.
            btnBorrarRecurso.Enabled = False
            dgRecursos.DataSource = Nothing
        End If
        ' Writing this box fires txtCostos_TextChanged, which refreshes the total and, from it,
        ' the per-person cost.
        txtCostoRecurso.Text = Format(lcostototal, "###,##0.00")
    End Sub

    Private Sub btnNuevoRecurso_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevoRecurso.Click
        pnlCapturaRecursos.Visible = True
        pnlCapturaRecursos.BringToFront()
        ' Index 1 is the not-per-person choice, so a new resource's total is its cost alone until
        ' the user switches to index 0.
        cmbRecursoxPersona.SelectedIndex = 1
        txtNombreRecurso.Focus()
        ' lcargado and btnCancelar keep these values until LimpiaCapturaRecurso restores them on
        ' save or cancel.
        lcargado = True
        btnCancelar.Enabled = False
    End Sub

    Private Sub btnGuardarRecurso_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardarRecurso.Click
        Try
            If txtNombreRecurso.Text.Trim() = String.Empty Then
                MessageBox.Show("Se necesita Capturar la Descripcion del Recurso", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtNombreRecurso.Focus()
                Exit Sub
            End If
            With mCAPACITACION
                .Descripcion = txtNombreRecurso.Text.Trim()
                ' A blank or non-numeric quantity or cost is sent as 0; XPersona gets the combo's
                ' text, not its index.
                .Cantidad = IIf(IsNumeric(txtRecursoCantidad.Text.Trim()), txtRecursoCantidad.Text.Trim(), 0)
                .XPersona = cmbRecursoxPersona.Text.Trim()
                .Costo = IIf(IsNumeric(txtRecursoCosto.Text.Trim()), txtRecursoCosto.Text.Trim(), 0)
                .Nota = txtRecursoNota.Text.Trim()
                ' The insert call takes no arguments; what it stores comes from the properties
                ' assigned just above on the shared object.
                .InsertCatalogoProgramacionRecursos()
            End With
            ' Reloading refreshes the grid and txtCostoRecurso, and through it the total and the
            ' per-person cost.
            GetCatalogoProgramacionRecursos()
            LimpiaCapturaRecurso()
        Catch ex As Exception
            MessageBox.Show("btnGuardarRecurso_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCancelarRecurso_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelarRecurso.Click
        LimpiaCapturaRecurso()
    End Sub

    ''' <summary>
    ''' Used by both save and cancel. It hides the panel and resets the fields to the state
    ''' btnNuevoRecurso sets, index 1 included. Clearing quantity and cost also fires
    ''' txtRecurso_TextChanged, which writes 0.00 to the total.
    ''' </summary>
    Private Sub LimpiaCapturaRecurso()
        pnlCapturaRecursos.SendToBack()
        pnlCapturaRecursos.Visible = False
        dgRecursos.Focus()
        txtNombreRecurso.Text = ""
        txtRecursoCantidad.Text = ""
        cmbRecursoxPersona.SelectedIndex = 1
        txtRecursoCosto.Text = ""
        txtRecursoTotal.Text = "0.00"
        txtRecursoNota.Text = ""
        lcargado = False
        btnCancelar.Enabled = True
    End Sub

    Private Sub btnBorrarRecurso_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrarRecurso.Click
        Try
            If MessageBox.Show("¿Desea borrar el registro seleccionado?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' Column 0 is the hidden ID, so the current row's ID is the one deleted. The
                ' reload that follows also recomputes the resource cost.
                mCAPACITACION.DeleteCatalogoProgramacionRecursos(dgRecursos(dgRecursos.CurrentRowIndex, 0))
                GetCatalogoProgramacionRecursos()
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrarRecurso_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Total del recurso: cantidad × costo cuando es por persona ("SI", índice 0); si no, el costo.
    ''' </summary>
    Private Sub txtRecurso_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRecursoCosto.TextChanged, txtRecursoCantidad.TextChanged, cmbRecursoxPersona.SelectedIndexChanged
        ' Both boxes must be numeric, or the total is 0.00. Example: quantity 3 and cost 120 give
        ' "360.00" at index 0 and "120.00" at any other index.
        If IsNumeric(txtRecursoCosto.Text.Trim()) And IsNumeric(txtRecursoCantidad.Text.Trim()) Then
            If cmbRecursoxPersona.SelectedIndex = 0 Then
                txtRecursoTotal.Text = Format(CDbl(txtRecursoCantidad.Text.Trim()) * CDbl(txtRecursoCosto.Text.Trim()), "###,##0.00")
            Else
                txtRecursoTotal.Text = Format(CDbl(txtRecursoCosto.Text.Trim()), "###,##0.00")
            End If
        Else
            txtRecursoTotal.Text = "0.00"
        End If
    End Sub
#End Region

#Region "SESIONES"
    ''' <summary>
    ''' Same load pattern as GetCatalogoProgramacionRecursos, without a cost sum. It filters on
    ''' ID_PROGRA, binds when rows remain, and otherwise clears the grid and disables delete; a
    ''' Nothing table leaves everything as it was.
    ''' </summary>
    Public Sub GetCatalogoProgramacionSesiones()
        dtPROGRAMACION_SESIONES = mCAPACITACION.GetCatalogoProgramacionSesiones()
        If dtPROGRAMACION_SESIONES Is Nothing Then Exit Sub
        dtPROGRAMACION_SESIONES.DefaultView.RowFilter = "ID_PROGRA = '" & mCAPACITACION.IDCurso & "'"
        If dtPROGRAMACION_SESIONES.DefaultView.Count > 0 Then
            dgSesiones.DataSource = dtPROGRAMACION_SESIONES
            btnBorrarSesion.Enabled = True
            dgSesiones.Select(0)
        Else
            btnBorrarSesion.Enabled = False
            dgSesiones.DataSource = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Misma regla que las fechas del programa (dtps_ValueChanged): la hora inicial de la sesión no queda después de la
    ''' final. Guardar pide además que la final sea mayor.
    ''' </summary>
    Private Sub dtpSesionHoras_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpSesionHoraInicial.ValueChanged, dtpSesionHoraFinal.ValueChanged
        ' Example: moving the start to 10:00 while the end is 09:00 copies the start's whole
        ' Value, date part included, into the end. That assignment raises this handler for the
        ' other picker, but the times are then equal, so it stops there.
        If sender Is Me.dtpSesionHoraInicial Then
            If Me.dtpSesionHoraInicial.Value.TimeOfDay > Me.dtpSesionHoraFinal.Value.TimeOfDay Then Me.dtpSesionHoraFinal.Value = Me.dtpSesionHoraInicial.Value
        Else
            If Me.dtpSesionHoraFinal.Value.TimeOfDay < Me.dtpSesionHoraInicial.Value.TimeOfDay Then Me.dtpSesionHoraInicial.Value = Me.dtpSesionHoraFinal.Value
        End If
    End Sub

    Private Sub btnNuevoSesion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevoSesion.Click
        pnlCapturaSesiones.Visible = True
        pnlCapturaSesiones.BringToFront()
        ' A new session defaults to the program's start date, place and instructor. The instructor
        ' is copied only when cmbInstructor has items.
        dtpSesionFecha.Value = dtpFechaInicial.Value
        txtSesionLugar.Text = txtLugar.Text
        If cmbInstructor.Items.Count > 0 Then cmbSesionInstructor.SelectedValue = cmbInstructor.SelectedValue
        txtSesionTema.Focus()
        btnCancelar.Enabled = False
    End Sub

    Private Sub btnGuardarSesion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardarSesion.Click
        Try
            ' Equal times pass the pickers' rule but are refused here, for example 09:00 to 09:00.
            If dtpSesionHoraFinal.Value.TimeOfDay <= dtpSesionHoraInicial.Value.TimeOfDay Then
                MessageBox.Show("La hora final debe ser mayor a la hora inicial", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                dtpSesionHoraFinal.Focus()
                Exit Sub
            End If
            With mCAPACITACION
                ' An empty instructor combo sends "" instead of a SelectedValue.
                .ClaveInstructor = IIf(cmbSesionInstructor.Items.Count <> 0, cmbSesionInstructor.SelectedValue, "")
                .FechaSesion = dtpSesionFecha.Value.Date
                ' Only TimeOfDay is taken from the time pickers and added to the session date. The
                ' session day with 09:30 gives that day at 09:30, whatever date the picker itself
                ' holds.
                .HoraInicio = dtpSesionFecha.Value.Date + dtpSesionHoraInicial.Value.TimeOfDay
                .HoraFin = dtpSesionFecha.Value.Date + dtpSesionHoraFinal.Value.TimeOfDay
                .Tema = txtSesionTema.Text.Trim()
                .Lugar = txtSesionLugar.Text.Trim()
                .InsertCatalogoProgramacionSesiones()
                ' InsertCatalogoProgramacionSesiones manda Lugar e instructor del objeto: se regresan los del programa.
                .Lugar = txtLugar.Text.Trim()
                .ClaveInstructor = IIf(cmbInstructor.Items.Count <> 0, cmbInstructor.SelectedValue, "")
            End With
            GetCatalogoProgramacionSesiones()
            LimpiaCapturaSesion()
        Catch ex As Exception
            MessageBox.Show("btnGuardarSesion_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCancelarSesion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelarSesion.Click
        LimpiaCapturaSesion()
    End Sub

    ''' <summary>
    ''' Resets only the topic and place. Date, times and instructor keep their last values until
    ''' btnNuevoSesion sets the date, place and instructor again.
    ''' </summary>
    Private Sub LimpiaCapturaSesion()
        pnlCapturaSesiones.SendToBack()
        pnlCapturaSesiones.Visible = False
        dgSesiones.Focus()
        txtSesionTema.Text = ""
        txtSesionLugar.Text = ""
        btnCancelar.Enabled = True
    End Sub

    Private Sub btnBorrarSesion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrarSesion.Click
        Try
            If MessageBox.Show("¿Desea borrar el registro seleccionado?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' Deletes by the hidden ID in column 0 of the current row, then reloads so the
                ' grid and the delete button match what remains.
                mCAPACITACION.DeleteCatalogoProgramacionSesiones(dgSesiones(dgSesiones.CurrentRowIndex, 0))
                GetCatalogoProgramacionSesiones()
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrarSesion_Click : " & ex.Message)
        End Try
    End Sub
#End Region

End Class
End Namespace
