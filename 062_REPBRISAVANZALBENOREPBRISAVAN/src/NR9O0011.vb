' Collects prefilter selections, a finiquito status and a date range, then builds a Crystal report
' of employee finiquitos and shows it in a modal viewer. On load, the form creates the prefilter
' control, gives it the report's field names and a list of grouping options. On accept,
' validaListas and then validaFechas must both pass before anything is built. The selection
' formula is the prefilter's Filtro plus an activo condition, and the dates and status are pushed
' to the main report and to each named subreport. Finally re-enables both buttons whether or not
' the report ran.
Imports CrystalDecisions.CrystalReports.Engine
Public Class NR9O0011
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Created only in the Load handler, so btnAceptar_Click relies on Load having run first.
    ''' </summary>
    Dim mPREFILTRO As CTRL_PREFILTRO2


    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim mstrFiltPri As String = ""
        Try
            ' Lists are checked before dates; validaFechas shows its own message, so a failure
            ' here just exits with the buttons untouched.
            If mPREFILTRO.validaListas() Then
                If validaFechas() = True Then
                    ' Both buttons stay disabled until the viewer closes; the Finally block turns
                    ' them back on even after an error.
                    btnAceptar.Enabled = False
                    btnCancelar.Enabled = False
                    Cursor.Current = Cursors.WaitCursor

                    Dim frm As New NR9O0012_R
                    Dim visor As New CR_VISOR

                    ' Called on the new report before the selection formula or any parameter is
                    ' set.
                    visor.ReporteLogon(frm)

                    ' The activo condition below is joined with " AND ", so this formula needs
                    ' Filtro to hold at least one condition.
                    mstrFiltPri = mPREFILTRO.Filtro

                    '******** Condición para Activos e Inactivos ****
                    If cmbTipoFiniquito.SelectedIndex = 0 Then
                        mstrFiltPri = mstrFiltPri & " AND {sp_RPT_ReporteNominaFiniquitosEmpleados_;1.activo} = 1"
                    Else
                        mstrFiltPri = mstrFiltPri & " AND {sp_RPT_ReporteNominaFiniquitosEmpleados_;1.activo} = 0"
                    End If

                    '********* Establece los Parámetros y la Formula de Selección **********
                    frm.RecordSelectionFormula = mstrFiltPri
                    frm.SetParameterValue("@FECHA_I", DirectCast(dtpFechaInicial.Value, Date))
                    frm.SetParameterValue("@FECHA_F", DirectCast(dtpFechaFinal.Value, Date))
                    ' The status goes in as the combo's trimmed display text, not its index.
                    frm.SetParameterValue("@ESTATUS", cmbTipoFiniquito.Text.Trim)
                    ' @CampoAgrupacion is passed only to the main report and the three _AGRUPAR
                    ' subreports; the general, sucursal and empresa subreports get only dates and
                    ' status.
                    frm.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada) 'Opcion Agrupacion Seleccionada

                    '************** Sub Reportes en General ******************
                    frm.SetParameterValue("@FECHA_I", DirectCast(dtpFechaInicial.Value, Date), "SR_PERCEPCIONES_TRAB")
                    frm.SetParameterValue("@FECHA_F", DirectCast(dtpFechaFinal.Value, Date), "SR_PERCEPCIONES_TRAB")
                    frm.SetParameterValue("@ESTATUS", cmbTipoFiniquito.Text.Trim, "SR_PERCEPCIONES_TRAB")

                    frm.SetParameterValue("@FECHA_I", DirectCast(dtpFechaInicial.Value, Date), "SR_DEDUCCIONES_TRAB")
                    frm.SetParameterValue("@FECHA_F", DirectCast(dtpFechaFinal.Value, Date), "SR_DEDUCCIONES_TRAB")
                    frm.SetParameterValue("@ESTATUS", cmbTipoFiniquito.Text.Trim, "SR_DEDUCCIONES_TRAB")

                    frm.SetParameterValue("@FECHA_I", DirectCast(dtpFechaInicial.Value, Date), "SR_CONCEPTOS_TRAB")
                    frm.SetParameterValue("@FECHA_F", DirectCast(dtpFechaFinal.Value, Date), "SR_CONCEPTOS_TRAB")
                    frm.SetParameterValue("@ESTATUS", cmbTipoFiniquito.Text.Trim, "SR_CONCEPTOS_TRAB")

                    '************** Sub Reportes por Opcion de Agrupación ******************
                    frm.SetParameterValue("@FECHA_I", DirectCast(dtpFechaInicial.Value, Date), "SR_PERCEPCIONES_AGRUPAR")
                    frm.SetParameterValue("@FECHA_F", DirectCast(dtpFechaFinal.Value, Date), "SR_PERCEPCIONES_AGRUPAR")
                    frm.SetParameterValue("@ESTATUS", cmbTipoFiniquito.Text.Trim, "SR_PERCEPCIONES_AGRUPAR")
                    frm.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada, "SR_PERCEPCIONES_AGRUPAR")

                    frm.SetParameterValue("@FECHA_I", DirectCast(dtpFechaInicial.Value, Date), "SR_DEDUCCIONES_AGRUPAR")
                    frm.SetParameterValue("@FECHA_F", DirectCast(dtpFechaFinal.Value, Date), "SR_DEDUCCIONES_AGRUPAR")
                    frm.SetParameterValue("@ESTATUS", cmbTipoFiniquito.Text.Trim, "SR_DEDUCCIONES_AGRUPAR")
                    frm.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada, "SR_DEDUCCIONES_AGRUPAR")

                    frm.SetParameterValue("@FECHA_I", DirectCast(dtpFechaInicial.Value, Date), "SR_CONCEPTOS_AGRUPAR")
                    frm.SetParameterValue("@FECHA_F", DirectCast(dtpFechaFinal.Value, Date), "SR_CONCEPTOS_AGRUPAR")
                    frm.SetParameterValue("@ESTATUS", cmbTipoFiniquito.Text.Trim, "SR_CONCEPTOS_AGRUPAR")
                    frm.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada, "SR_CONCEPTOS_AGRUPAR")

                    '************** Sub Reportes por Sucursal ******************
                    frm.SetParameterValue("@FECHA_I", DirectCast(dtpFechaInicial.Value, Date), "SR_PERCEPCIONES_SUCURSAL")
                    frm.SetParameterValue("@FECHA_F", DirectCast(dtpFechaFinal.Value, Date), "SR_PERCEPCIONES_SUCURSAL")
                    frm.SetParameterValue("@ESTATUS", cmbTipoFiniquito.Text.Trim, "SR_PERCEPCIONES_SUCURSAL")

                    frm.SetParameterValue("@FECHA_I", DirectCast(dtpFechaInicial.Value, Date), "SR_DEDUCCIONES_SUCURSAL")
                    frm.SetParameterValue("@FECHA_F", DirectCast(dtpFechaFinal.Value, Date), "SR_DEDUCCIONES_SUCURSAL")
                    frm.SetParameterValue("@ESTATUS", cmbTipoFiniquito.Text.Trim, "SR_DEDUCCIONES_SUCURSAL")

                    frm.SetParameterValue("@FECHA_I", DirectCast(dtpFechaInicial.Value, Date), "SR_CONCEPTOS_SUCURSAL")
                    frm.SetParameterValue("@FECHA_F", DirectCast(dtpFechaFinal.Value, Date), "SR_CONCEPTOS_SUCURSAL")
                    frm.SetParameterValue("@ESTATUS", cmbTipoFiniquito.Text.Trim, "SR_CONCEPTOS_SUCURSAL")

                    '************** Sub Reportes por Empresa ******************
                    frm.SetParameterValue("@FECHA_I", DirectCast(dtpFechaInicial.Value, Date), "SR_PERCEPCIONES_EMPRESA")
                    frm.SetParameterValue("@FECHA_F", DirectCast(dtpFechaFinal.Value, Date), "SR_PERCEPCIONES_EMPRESA")
                    frm.SetParameterValue("@ESTATUS", cmbTipoFiniquito.Text.Trim, "SR_PERCEPCIONES_EMPRESA")

                    frm.SetParameterValue("@FECHA_I", DirectCast(dtpFechaInicial.Value, Date), "SR_DEDUCCIONES_EMPRESA")
                    frm.SetParameterValue("@FECHA_F", DirectCast(dtpFechaFinal.Value, Date), "SR_DEDUCCIONES_EMPRESA")
                    frm.SetParameterValue("@ESTATUS", cmbTipoFiniquito.Text.Trim, "SR_DEDUCCIONES_EMPRESA")

                    frm.SetParameterValue("@FECHA_I", DirectCast(dtpFechaInicial.Value, Date), "SR_CONCEPTOS_EMPRESA")
                    frm.SetParameterValue("@FECHA_F", DirectCast(dtpFechaFinal.Value, Date), "SR_CONCEPTOS_EMPRESA")
                    frm.SetParameterValue("@ESTATUS", cmbTipoFiniquito.Text.Trim, "SR_CONCEPTOS_EMPRESA")


                    ' ShowDialog blocks until the viewer is closed, so the viewer and report are
                    ' released only after the user finishes with them.
                    visor.crvVisor.ReportSource = frm
                    visor.ShowDialog()
                    visor.Dispose()
                    frm.Close()
                    frm.Dispose()

                End If
            End If
        Catch ex As Exception
            ' Any error from validation, report setup or display ends here; the message is
            ' prefixed with the handler name and nothing is rethrown.
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try


    End Sub

    Private Sub NR9O0011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cmbAgrupar As New ComboBox
        ' Index 0 is the default, which btnAceptar_Click maps to activo = 1.
        cmbTipoFiniquito.SelectedIndex = 0
        mPREFILTRO = New CTRL_PREFILTRO2
        pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()
        ' Field names use Crystal's {procedure;1.field} form, the same form as the activo
        ' condition appended in btnAceptar_Click.
        mPREFILTRO.campoCia = "{sp_RPT_ReporteNominaFiniquitosEmpleados_;1.CLAVE_COMPANIA}"
        mPREFILTRO.campoSuc = "{sp_RPT_ReporteNominaFiniquitosEmpleados_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = "{sp_RPT_ReporteNominaFiniquitosEmpleados_;1.CLAVE_DEPTO}"
        mPREFILTRO.campoPuesto = "{sp_RPT_ReporteNominaFiniquitosEmpleados_;1.CLAVE_PUESTO}"
        mPREFILTRO.campoTipoTrabajador = "{sp_RPT_ReporteNominaFiniquitosEmpleados_;1.tipo_factor}"
        ' The list belongs to a new combo that is never added to this form; it is only handed to
        ' the prefilter as its options.
        cmbAgrupar.Items.Add("Departamento")
        cmbAgrupar.Items.Add("Puesto")
        cmbAgrupar.Items.Add("Tipo Trabajador")
        cmbAgrupar.Items.Add("Sucursal")
        cmbAgrupar.Items.Add("General")
        mPREFILTRO.cmbOpciones = cmbAgrupar
        ' These prefilter parts are hidden or disabled here, and the grouping panel is
        ' repositioned afterwards.
        mPREFILTRO.Label7.Visible = False
        mPREFILTRO.btnSeleccion3.Visible = False
        mPREFILTRO.chklTrabajadores.Enabled = False
        mPREFILTRO.setCoordenadaspnlAgrupacion()
    End Sub



    Private Sub NR9O0011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' Enter is turned into a Tab keystroke so that it moves focus to the next control instead
        ' of acting on the focused one.
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If

    End Sub

    ''' <summary>
    ''' Shows a status-bar hint for whichever control gains focus; the accept button clears the
    ''' hint.
    ''' </summary>
    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlPrefiltro.GotFocus, cmbTipoFiniquito.GotFocus, _
       dtpFechaInicial.GotFocus, dtpFechaFinal.GotFocus, btnAceptar.GotFocus

        If sender Is pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las opciones del Prefiltro"
        ElseIf sender Is cmbTipoFiniquito Then
            sbpMensaje.Text = "Seleccione el Estatus del Finiquito a Consultar"
        ElseIf sender Is dtpFechaInicial Then
            sbpMensaje.Text = "Seleccione la Fecha Inicial"
        ElseIf sender Is dtpFechaFinal Then
            sbpMensaje.Text = "Seleccione la Fecha Final"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If
    End Sub

    Public Function validaFechas() As Boolean
        ' Equal values pass. Because Value carries a time of day, a final date of the 9th against
        ' an initial date of the 10th fails.
        If dtpFechaFinal.Value < dtpFechaInicial.Value Then
            dtpFechaFinal.Focus()
            ' On failure the final date is reset to the current date and time before the message
            ' appears, and False stops the report from being built.
            dtpFechaFinal.Value = Date.Now
            MessageBox.Show("La Fecha Inicial no puede ser posterior a Fecha Final", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        Return True
    End Function
End Class
