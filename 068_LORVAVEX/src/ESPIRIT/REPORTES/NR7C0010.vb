' Builds and shows a Crystal report of productive employees for one date, filtered and grouped
' through an embedded CTRL_PREFILTRO2 control. Load creates that control, maps its filters to
' columns of the sp_R_EmpleadosProductivos2_ result and supplies the grouping choices. The accept
' handler reads those choices back, picks one of two report classes, applies the filter formula
' and parameters, and shows the report in a modal CR_VISOR. Load must run before the accept button
' is clicked, because the prefilter control only exists from then on.
Namespace ESPIRIT.REPORTES
Public Class NR7C0010
    Inherits System.Windows.Forms.Form

    Dim da As LORVAVEX.PROCNASA.DataAccess.DataHelper
    Dim dt As DataTable
    ''' <summary>
    ''' Created and placed in pnlPrefiltro by the Load handler; the accept handler reads its filter
    ''' and selections.
    ''' </summary>
    Dim mPREFILTRO As CTRL_PREFILTRO2

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim myReportDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument = Nothing
        Dim rCrystalReportViewer As CR_VISOR = Nothing
        Dim strFormula As String

        strFormula = ""

        Try
            ' When validaListas returns anything but True, the report is not built and this
            ' handler shows no message.
            If mPREFILTRO.validaListas() = True Then

                ' Both buttons stay disabled while the report is built and shown; the Finally
                ' block re-enables them on success or error.
                btnAceptar.Enabled = False
                btnCancelar.Enabled = False

                Cursor.Current = Cursors.WaitCursor

                ' "Puesto" must match the item text added in Load exactly; it selects NR7C0011_R,
                ' and every other grouping uses NR7C0010_R.
                If Not mPREFILTRO.cmbOpcionSeleccionada = "Puesto" Then
                    myReportDocument = New NR7C0010_R
                Else
                    myReportDocument = New NR7C0011_R
                End If

                rCrystalReportViewer = New CR_VISOR
                ' Logon is done on the new document before its formula and parameters are set.
                rCrystalReportViewer.ReporteLogon(myReportDocument)

                'Aplicamos Filtro al Reporte
                strFormula = mPREFILTRO.Filtro

                'REPORTE
                myReportDocument.RecordSelectionFormula = mPREFILTRO.Filtro
                'PARAMETROS DEL REPORTE
                myReportDocument.SetParameterValue("@fecha_i", dtpFecha.Value)
                myReportDocument.SetParameterValue("@fecha_f", dtpFecha.Value)
                myReportDocument.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada)
                myReportDocument.SetParameterValue("@CampoSucursal", mPREFILTRO.cmbNivelSeleccionado)

                'Mandamos el reporte al Viewr
                rCrystalReportViewer.crvVisor.ReportSource = myReportDocument
                ' ShowDialog blocks until the viewer closes, so the cleanup below runs only after
                ' the user closes the report.
                rCrystalReportViewer.ShowDialog()

            End If

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
            ' Either object is still Nothing when the failure happened before it was created, so
            ' each is checked separately.
            If Not rCrystalReportViewer Is Nothing Then
                rCrystalReportViewer.Dispose()
            End If
            If Not myReportDocument Is Nothing Then
                myReportDocument.Close()
                myReportDocument.Dispose()
            End If
        End Try

    End Sub
    Private Sub NR7C0010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cmbDivisiones As New ComboBox

        mPREFILTRO = New CTRL_PREFILTRO2
        pnlPrefiltro.Controls.Add(mPREFILTRO)
        'Activamos todos los ChecBox
        mPREFILTRO.CheckAllItems()
        ' Field references use Crystal formula syntax {table;1.FIELD}; the prefilter control uses
        ' them when it builds its filter.
        mPREFILTRO.campoCia = "{sp_R_EmpleadosProductivos2_;1.CLAVE_COMPANIA}"
        mPREFILTRO.campoSuc = "{sp_R_EmpleadosProductivos2_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = "{sp_R_EmpleadosProductivos2_;1.CLAVE_DEPTO}"
        mPREFILTRO.campoCentroCosto = "{sp_R_EmpleadosProductivos2_;1.CLAVE_CENTRO}"
        mPREFILTRO.campoPuesto = "{sp_R_EmpleadosProductivos2_;1.CLAVE_PUESTO}"
        mPREFILTRO.campoTipoTrabajador = "{sp_R_EmpleadosProductivos2_;1.CLAVE_FACTOR}"
        mPREFILTRO.Panel3.Visible = True
        mPREFILTRO.Label3.Visible = True
        mPREFILTRO.cmbNivel.Visible = True
        ' These texts are passed as @CampoAgrupacion, and "Puesto" also decides which report class
        ' is used.
        cmbDivisiones.Items.Add("Departamento")
        cmbDivisiones.Items.Add("Centro Costo")
        cmbDivisiones.Items.Add("Puesto")
        cmbDivisiones.Items.Add("Tipo Trabajador")
        mPREFILTRO.cmbOpciones = cmbDivisiones

    End Sub
    Private Sub NR7C0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Return Then
            ' Enter moves focus forward to the next control, as Tab does.
            ProcessTabKey(True)
        End If
    End Sub
    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFecha.GotFocus, btnAceptar.GotFocus, pnlPrefiltro.GotFocus
        If sender Is pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las opciones del Prefiltro"
        ElseIf sender Is dtpFecha Then
            sbpMensaje.Text = "Seleccione la Fecha a Consultar"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If

    End Sub
    Function ValidaFechas_() As Boolean
        ' A future date is reset to the current moment and refocused, and the method returns False
        ' after the warning; otherwise it returns True.
        If dtpFecha.Value > Date.Now Then
            dtpFecha.Focus()
            dtpFecha.Value = Date.Now
            MessageBox.Show("La Fecha no puede ser posterior a la Fecha actual", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If
    End Function

End Class
End Namespace
