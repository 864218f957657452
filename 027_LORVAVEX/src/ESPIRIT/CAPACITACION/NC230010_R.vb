' Windows form that gathers a date range, a sort order and an organizational prefilter, then shows
' a Crystal Reports report in a modal viewer. The Load handler creates and configures the
' prefilter control. The report button later reads that control's filter formula and selected
' options, and the form's own pickers, to build the report. The two date pickers keep each other
' ordered so the start never exceeds the end.
Imports LORVAVEX.ESPIRIT
Namespace ESPIRIT.CAPACITACION
Partial Public Class NC230010
    Inherits System.Windows.Forms.Form

    'Variables Globales
    Private mPREFILTRO As CTRL_PREFILTRO2

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub NC230010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Temporary combo used only to carry the grouping option list into the prefilter.
        Dim cmbTmpOpciones As ComboBox = New ComboBox

        dtpFechaInicial.Value = Date.Now
        dtpFechaFinal.Value = Date.Now

        ' Index 0 is sent as "Numerico" in btnReporte_Click, and any other index as "Alfabetico".
        cmbTipoOrden.SelectedIndex = 0

        mPREFILTRO = New CTRL_PREFILTRO2
        pnlPrefiltro.Controls.Add(mPREFILTRO)

        mPREFILTRO.CheckAllItems()

        mPREFILTRO.Panel3.Visible = True
        mPREFILTRO.Label3.Visible = True
        mPREFILTRO.cmbNivel.Visible = True

        ' Field references in Crystal formula syntax, which the prefilter uses when it builds its
        ' Filtro selection formula.
        mPREFILTRO.campoCia = "{sp_CPT_ReporteCursosTomadosByTrabajador_;1.CLAVE_COMPANIA}"
        mPREFILTRO.campoSuc = "{sp_CPT_ReporteCursosTomadosByTrabajador_;1.CLAVE_SUCURSAL}"

        mPREFILTRO.campoDepto = "{sp_CPT_ReporteCursosTomadosByTrabajador_;1.CLAVE_DEPTO}"
        mPREFILTRO.campoCentroCosto = "{sp_CPT_ReporteCursosTomadosByTrabajador_;1.CLAVE_CENTRO}"
        mPREFILTRO.campoPuesto = "{sp_CPT_ReporteCursosTomadosByTrabajador_;1.CLAVE_PUESTO}"
        mPREFILTRO.campoTipoTrabajador = "{sp_CPT_ReporteCursosTomadosByTrabajador_;1.CLAVE_FACTOR}"

        ' 4 matches the position of "Sucursal" in the option list below (Departamento 0 … Sucursal
        ' 4).
        mPREFILTRO.indiceSucursal = 4

        cmbTmpOpciones.Items.Add("Departamento")
        cmbTmpOpciones.Items.Add("Centro Costo")
        cmbTmpOpciones.Items.Add("Puesto")
        cmbTmpOpciones.Items.Add("Tipo Trabajador")
        cmbTmpOpciones.Items.Add("Sucursal")
        cmbTmpOpciones.Items.Add("General")

        mPREFILTRO.cmbOpciones = cmbTmpOpciones

    End Sub

    Private Sub NC230010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus forward like Tab.
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If
    End Sub
    ''' <summary>
    ''' Keeps start &lt;= end. For example, setting the start to the 10th while the end is the 5th
    ''' moves the end to the 10th. That change raises this handler again, but the comparison is then
    ''' false, so it does not loop.
    ''' </summary>
    Private Sub dtps_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFechaInicial.ValueChanged, dtpFechaFinal.ValueChanged
        If sender Is dtpFechaInicial Then
            If dtpFechaInicial.Value > dtpFechaFinal.Value Then
                dtpFechaFinal.Value = dtpFechaInicial.Value
            End If
        Else
            If dtpFechaFinal.Value < dtpFechaInicial.Value Then
                dtpFechaInicial.Value = dtpFechaFinal.Value
            End If
        End If
    End Sub

    Private Sub btnReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReporte.Click
        Dim CR As LORVAVEX.NC230010_R = Nothing
        Dim visor As CR_VISOR = Nothing
        Dim SF As String = ""
        Try
            ' If the prefilter lists fail validation nothing is shown, yet Finally still restores
            ' the buttons.
            If mPREFILTRO.validaListas = True Then
                btnReporte.Enabled = False
                btnCancelar.Enabled = False
                Cursor.Current = Cursors.WaitCursor
                CR = New LORVAVEX.NC230010_R
                visor = New CR_VISOR
                ' Logon is applied before the formula and parameters are set on the report.
                visor.ReporteLogon(CR)
                SF = mPREFILTRO.Filtro
                CR.RecordSelectionFormula = SF
                If cmbTipoOrden.SelectedIndex = 0 Then
                    CR.SetParameterValue("@Orden", "Numerico")
                Else
                    CR.SetParameterValue("@Orden", "Alfabetico")
                End If
                CR.SetParameterValue("@CampoSucursal", mPREFILTRO.cmbNivelSeleccionado)
                CR.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada)
                CR.SetParameterValue("@fecha_inicial", dtpFechaInicial.Value)
                CR.SetParameterValue("@fecha_final", dtpFechaFinal.Value)
                visor.crvVisor.ReportSource = CR
                ' ShowDialog blocks until the viewer closes, so cleanup in Finally happens only
                ' after the user is done.
                visor.ShowDialog()
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " + ex.Message)
        Finally
            ' Runs on success, on failed validation and on error, releasing the viewer and report
            ' and re-enabling the buttons.
            If visor IsNot Nothing Then
                visor.Dispose()
            End If
            If CR IsNot Nothing Then
                CR.Close()
                CR.Dispose()
            End If
            Cursor.Current = Cursors.Default
            btnReporte.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Disposes the form directly instead of calling Close.
        Me.Dispose(True)
    End Sub
End Class
End Namespace
