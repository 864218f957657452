' Lets the user pick a prefilter, a unified option and a period, then shows a Crystal report in a
' modal viewer. Load fills the period list, sets defaults and builds the prefilter control with
' report field names. Accept checks the prefilter and builds a record selection formula from it.
' It sets three report parameters, shows the viewer, and always re-enables the buttons and
' disposes the viewer and report afterwards.
Imports Evrera.MinetraPresentation.MisFunciones


Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared

Namespace ZALBENO.QUATADOR
Public Class NR680011
    ''' <summary>
    ''' Created in Load, so btnAceptar_Click relies on Load having run.
    ''' </summary>
    Dim mPREFILTRO As CTRL_PREFILTRO2
    Dim dtPERIODOS As DataTable


    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim tmpSQL As String = ""
        Dim rptReporte As NR680011_R = Nothing
        Dim oCRVisor As CR_VISOR = Nothing

        Try

            If mPREFILTRO.validaListas() = True Then

                btnAceptar.Enabled = False
                btnCancelar.Enabled = False
                Cursor.Current = Cursors.WaitCursor

                'Creamos la instancia de la clase del reporte
                rptReporte = New NR680011_R

                'Creamos la instancia del visor de reportes
                oCRVisor = New CR_VISOR
                oCRVisor.ReporteLogon(rptReporte)

                'Checamos si pasamos parámetros al reporte
                Dim pRestriccion As String = mPREFILTRO.Filtro

                ' True for any choice other than the current period; it is sent as
                ' @periodo_anterior.
                Dim tmpBOLRHISTORICO As Boolean

                If rbPeriodoActual.Checked = True Then
                    tmpBOLRHISTORICO = False
                Else
                    tmpBOLRHISTORICO = True
                End If


                ' Index 0 keeps only 'UNIFICADO' rows and index 1 excludes them. Any other index
                ' adds no clause, including 2, the default set in Load. For example, a filter F
                ' with index 1 becomes "F AND {...unificado} <> 'UNIFICADO'".
                If cmbUnificado.SelectedIndex = 0 Then
                    pRestriccion = pRestriccion & " AND {sp_RPT_ReportePropinas_;1.unificado} = 'UNIFICADO'"
                ElseIf cmbUnificado.SelectedIndex = 1 Then
                    pRestriccion = pRestriccion & " AND {sp_RPT_ReportePropinas_;1.unificado} <> 'UNIFICADO'"
                End If

                rptReporte.RecordSelectionFormula = pRestriccion
                rptReporte.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada)
                ' The period text is sent even when the current period is chosen and cmbPeriodos
                ' is disabled.
                rptReporte.SetParameterValue("@CLAVE_PERIODO", cmbPeriodos.Text.Trim)
                rptReporte.SetParameterValue("@periodo_anterior", tmpBOLRHISTORICO)

                'En el visor ponemos el reporte
                oCRVisor.crvVisor.ReportSource = rptReporte
                ' ShowDialog blocks until the viewer closes, so the Finally block disposes the
                ' report only after it has been viewed.
                oCRVisor.ShowDialog()

            End If

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)

        Finally

            ' Runs after a failed validation or an exception too, so the buttons and cursor are
            ' always restored.
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True

            If oCRVisor IsNot Nothing Then oCRVisor.Dispose()
            If rptReporte IsNot Nothing Then
                rptReporte.Close()
                rptReporte.Dispose()
            End If

        End Try


    End Sub

    Private Sub NR680010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim cmb As New ComboBox
        ' The period list is loaded first, so the last period is already selected before the
        ' prefilter is built.
        SetCatalogosGenerales_()

        cmbUnificado.SelectedIndex = 2
        mPREFILTRO = New CTRL_PREFILTRO2
        pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()
        ' Names are in Crystal formula syntax and point at the stored procedure columns, so
        ' mPREFILTRO.Filtro can be used directly as a selection formula.
        mPREFILTRO.campoCia = "{sp_RPT_ReportePropinas_;1.CLAVE_COMPANIA}"
        mPREFILTRO.campoSuc = "{sp_RPT_ReportePropinas_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = "{sp_RPT_ReportePropinas_;1.CLAVE_DEPTO}"
        mPREFILTRO.campoCentroCosto = "{sp_RPT_ReportePropinas_;1.CLAVE_CENTRO}"
        mPREFILTRO.campoPuesto = "{sp_RPT_ReportePropinas_;1.CLAVE_PUESTO}"
        mPREFILTRO.campoTipoTrabajador = "{sp_RPT_ReportePropinas_;1.CLAVE_FACTOR}"
        ' This combo is never shown. Its items become the grouping choices, and the chosen one is
        ' passed as @CampoAgrupacion.
        cmb.Items.Add("Departamento")
        cmb.Items.Add("Centro Costo")
        cmb.Items.Add("Puesto")
        cmb.Items.Add("Tipo Trabajador")
        cmb.Items.Add("General")
        mPREFILTRO.cmbOpciones = cmb
    End Sub

    Private Sub NR680010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control, like Tab.
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If
    End Sub

    ''' <summary>
    ''' When cmbUnificado gets focus, the status message is left unchanged.
    ''' </summary>
    Private Sub Campos_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnlPrefiltro.GotFocus, btnAceptar.GotFocus, cmbUnificado.GotFocus

        If sender Is pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las opciones del Prefiltro"

        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""

        End If
    End Sub

    ''' <summary>
    ''' Both radio buttons share this handler, so the combo follows whichever one is now checked.
    ''' </summary>
    Private Sub rbs_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbPeriodoActual.CheckedChanged, rbPeriodosAnteriores.CheckedChanged
        If rbPeriodoActual.Checked = True Then
            cmbPeriodos.Enabled = False
        ElseIf rbPeriodosAnteriores.Checked = True Then
            cmbPeriodos.Enabled = True
        End If
    End Sub
    Private Sub SetCatalogosGenerales_()
        dtPERIODOS = CLS_PERIODO.GetCatalogoPeriodosFromBook_
        cmbPeriodos.DataSource = dtPERIODOS
        cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
        ' Selects the last row. With an empty table the index is -1, which leaves nothing
        ' selected.
        cmbPeriodos.SelectedIndex = cmbPeriodos.Items.Count - 1

    End Sub
End Class
End Namespace
