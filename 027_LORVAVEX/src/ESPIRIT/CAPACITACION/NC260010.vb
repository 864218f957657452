' Builds and shows a report of employees with or without the induction course for a date range, in
' numeric or alphabetical order. On load it embeds a CTRL_PREFILTRO2 control and binds its field
' names to the report's stored-procedure columns. The report button turns the prefilter's formula
' and selections, plus the form's own choices, into the report's selection formula and parameters.
' It then shows the report modally in CR_VISOR. The two date pickers keep each other ordered so
' the start never passes the end.
Namespace ESPIRIT.CAPACITACION
Public Class NC260010

    ''' <summary>
    ''' Created in Load and read by btnReporte_Click, so it is Nothing until the form has loaded.
    ''' </summary>
    Dim mPREFILTRO As CTRL_PREFILTRO2

#Region "Control de Eventos del Formulario"

    Private Sub NC260010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim lcCombo As New ComboBox

        dtpFechaInicial.Value = DateTime.Now
        dtpFechaFinal.Value = DateTime.Now
        ' Index 0 of these combos maps to "SI" and "Numerico" in btnReporte_Click, so both reports
        ' start with those defaults.
        cmbSINO.SelectedIndex = 0
        cmbTipoOrden.SelectedIndex = 0

        mPREFILTRO = New CTRL_PREFILTRO2
        pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()
        mPREFILTRO.Panel3.Visible = True
        mPREFILTRO.Label3.Visible = True
        mPREFILTRO.cmbNivel.Visible = True
        ' These are formula field references to the stored procedure's result columns, so the
        ' Filtro the prefilter builds selects against those columns.
        mPREFILTRO.campoCia = "{sp_CPT_Induccion_SI_;1.CLAVE_COMPANIA}"
        mPREFILTRO.campoSuc = "{sp_CPT_Induccion_SI_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = "{sp_CPT_Induccion_SI_;1.CLAVE_DEPTO}"
        mPREFILTRO.campoCentroCosto = "{sp_CPT_Induccion_SI_;1.CLAVE_CENTRO}"
        mPREFILTRO.campoPuesto = "{sp_CPT_Induccion_SI_;1.CLAVE_PUESTO}"
        mPREFILTRO.campoTipoTrabajador = "{sp_CPT_Induccion_SI_;1.CLAVE_FACTOR}"
        mPREFILTRO.indiceSucursal = 4

        ' This combo is never displayed. Only its item list is handed over as the grouping
        ' choices, whose selection later becomes @CampoAgrupacion.
        lcCombo.Items.Add("Departamento")
        lcCombo.Items.Add("Centro Costo")
        lcCombo.Items.Add("Puesto")
        lcCombo.Items.Add("Tipo Trabajador")
        lcCombo.Items.Add("Sucursal")
        lcCombo.Items.Add("General")

        mPREFILTRO.cmbOpciones = lcCombo

    End Sub
    Private Sub NC260010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Key code 13 is Enter, which moves focus to the next control as Tab would.
        If e.KeyCode = 13 Then

            Me.ProcessTabKey(True)

        End If
    End Sub

#End Region

#Region "Control de Eventos de Clases"

    Private Sub dtps_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFechaInicial.ValueChanged, dtpFechaFinal.ValueChanged

        ' Whichever picker changed wins and the other is pulled to it. If the end is the 5th and
        ' the start is set to the 10th, the end becomes the 10th. The assignment re-enters this
        ' handler, but the comparison is then false, so it stops.
        If sender Is dtpFechaInicial Then

            If dtpFechaInicial.Value > Me.dtpFechaFinal.Value Then

                dtpFechaFinal.Value = dtpFechaInicial.Value

            End If

        Else

            If dtpFechaFinal.Value < dtpFechaInicial.Value Then

                dtpFechaInicial.Value = dtpFechaFinal.Value

            End If


        End If

    End Sub

    Private Sub btnReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReporte.Click

        Dim lrReporte As LORVAVEX.NC260010_R = Nothing
        Dim lrVisor As CR_VISOR = Nothing
        Dim lsSelectionFormula As String

        lsSelectionFormula = ""

        Try

            ' When validaListas is false, this method does nothing and shows no message.
            If mPREFILTRO.validaListas = True Then

                ' Disabled during the build so the report cannot be started twice. The Finally
                ' block turns them back on.
                btnReporte.Enabled = False
                btnCancelar.Enabled = False

                Cursor.Current = Cursors.WaitCursor

                lrReporte = New LORVAVEX.NC260010_R
                lrVisor = New CR_VISOR

                lrVisor.ReporteLogon(lrReporte)

                lsSelectionFormula = mPREFILTRO.Filtro

                lrReporte.RecordSelectionFormula = lsSelectionFormula

                If cmbTipoOrden.SelectedIndex = 0 Then

                    lrReporte.SetParameterValue("@Orden", "Numerico")
                Else

                    lrReporte.SetParameterValue("@Orden", "Alfabetico")

                End If

                If cmbSINO.SelectedIndex = 0 Then

                    lrReporte.SetParameterValue("@status", "SI")
                    lrReporte.SetParameterValue("@titulo", "EMPLEADOS CON CURSO DE INDUCCION")

                Else

                    lrReporte.SetParameterValue("@status", "NO")
                    lrReporte.SetParameterValue("@titulo", "EMPLEADOS SIN CURSO DE INDUCCION")

                End If

                lrReporte.SetParameterValue("@CampoSucursal", mPREFILTRO.cmbNivelSeleccionado)
                lrReporte.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada)
                lrReporte.SetParameterValue("@fecha_i", dtpFechaInicial.Value)
                lrReporte.SetParameterValue("@fecha_f", dtpFechaFinal.Value)


                lrVisor.crvVisor.ReportSource = lrReporte
                ' ShowDialog blocks until the viewer closes, so the Finally disposal runs only
                ' after viewing.
                lrVisor.ShowDialog()

            End If

        Catch ex As Exception
            MessageBox.Show("btnReporte_Click : " & ex.Message)
        Finally

            Cursor.Current = Cursors.Default

            If lrVisor IsNot Nothing Then lrVisor.Dispose()
            If lrReporte IsNot Nothing Then
                lrReporte.Close()
                lrReporte.Dispose()
            End If

            btnReporte.Enabled = True
            btnCancelar.Enabled = True

        End Try

    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click

        ' Disposing the form closes it.
        Dispose(True)

    End Sub

#End Region

End Class
End Namespace
