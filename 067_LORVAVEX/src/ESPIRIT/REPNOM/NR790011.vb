' A report form that lets the user pick payroll filters in an embedded prefilter control and then
' opens the report in a viewer. Load creates the control, adds it to the panel, gives it the
' report field names it builds its filter from, and supplies a list of grouping options. Accepting
' reads the selections, rewrites both filter strings into column-alias form with parentheses,
' passes them as parameters to the main report and to its resumen_corte subreport, and shows the
' viewer modally. The viewer and report are disposed once the viewer closes.
Namespace ESPIRIT.REPNOM
Partial Public Class NR790011
    ''' <summary>
    ''' Created in Load and read by btnAceptar_Click for every selection and filter.
    ''' </summary>
    Private mPREFILTRO As CTRL_PREFILTRO2EMP_TN3

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub NR790011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim opciones As New System.Windows.Forms.ComboBox
        ' The control is added to the panel before its field names and options are set.
        mPREFILTRO = New CTRL_PREFILTRO2EMP_TN3
        Me.pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()
        ' These braced names must match the strings btnAceptar_Click replaces; any field it does
        ' not match stays in braced form in the filter parameter.
        mPREFILTRO.campoCia = "{sp_R_ReportePorConceptos_;1.CLAVE_COMPANIA}"
        mPREFILTRO.campoSuc = "{sp_R_ReportePorConceptos_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = "{sp_R_ReportePorConceptos_;1.CLAVE_DEPTO}"
        mPREFILTRO.campoCentroCosto = "{sp_R_ReportePorConceptos_;1.CCOSTO}"
        mPREFILTRO.campoPuesto = "{sp_R_ReportePorConceptos_;1.PUESTO}"
        mPREFILTRO.campoTipoTrabajador = "{sp_R_ReportePorConceptos_;1.CLAVE_INTEGRACION}"
        mPREFILTRO.campoTipoNomina = "{sp_R_ReportePorConceptos_;1.NOMINA}"
        ' Concepts use a bare column name, unlike the braced fields above.
        mPREFILTRO.campoConceptos = "CLAVE_CONCEPTO"
        ' This combo is never placed on the form; it only carries the option list handed to the
        ' prefilter.
        opciones.Items.Add("Departamento")
        opciones.Items.Add("Centro Costo")
        opciones.Items.Add("Puesto")
        opciones.Items.Add("Tipo Trabajador")
        opciones.Items.Add("General")
        mPREFILTRO.cmbOpciones = opciones
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim mReporte As NR790011_R = Nothing
        Dim mVisor As CR_VISOR = Nothing
        Dim mFiltro As String = ""
        Try
            Dim mTipoNomina As String = mPREFILTRO.cmbTipoNomina.SelectedValue
            Dim mPeriodo As String = mPREFILTRO.campoPeriodo.Trim
            ' IIf returns Object, so the result is converted to the string "SI" or "NO".
            Dim mVerCapturas As String = IIf(mPREFILTRO.ckbVerCapturas.Checked, "SI", "NO")
            Dim mFiltroConceptos As String = mPREFILTRO.FiltroConceptos.Trim
            Dim mFiltroGeneral As String = mPREFILTRO.Filtro.Trim
            Dim mCveEmpresa As String = mPREFILTRO.campoCveEmpresa

            ' Removes every "And" and turns square brackets into parentheses, so for example "And
            ' [X]" becomes " (X)".
            mFiltroConceptos = mFiltroConceptos.Replace("And", "")
            mFiltroConceptos = mFiltroConceptos.Replace("[", "(")
            mFiltroConceptos = mFiltroConceptos.Replace("]", ")")

            ' Each braced field becomes an aliased column, t. or n., and brackets become
            ' parentheses, so the filter goes to the report as plain text.
            mFiltroGeneral = mFiltroGeneral.Replace("{sp_R_ReportePorConceptos_;1.CLAVE_COMPANIA}", "t.cve340")
            mFiltroGeneral = mFiltroGeneral.Replace("{sp_R_ReportePorConceptos_;1.CLAVE_SUCURSAL}", "t.cve111")
            mFiltroGeneral = mFiltroGeneral.Replace("{sp_R_ReportePorConceptos_;1.CLAVE_DEPTO}", "t.cve109")
            mFiltroGeneral = mFiltroGeneral.Replace("{sp_R_ReportePorConceptos_;1.CCOSTO}", "t.cve342")
            mFiltroGeneral = mFiltroGeneral.Replace("{sp_R_ReportePorConceptos_;1.PUESTO}", "t.cve110")
            mFiltroGeneral = mFiltroGeneral.Replace("{sp_R_ReportePorConceptos_;1.CLAVE_INTEGRACION}", "t.cve329")
            mFiltroGeneral = mFiltroGeneral.Replace("{sp_R_ReportePorConceptos_;1.NOMINA}", "n.cve116")
            mFiltroGeneral = mFiltroGeneral.Replace("[", "(")
            mFiltroGeneral = mFiltroGeneral.Replace("]", ")")

            Cursor.Current = Cursors.WaitCursor
            mFiltro = mPREFILTRO.Filtro
            ' Both buttons stay disabled while the report is built and shown, and Finally turns
            ' them back on even after an error.
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False

            mReporte = New NR790011_R
            mVisor = New CR_VISOR
            ' Logon is done before any parameter is set.
            mVisor.ReporteLogon(mReporte)
            mReporte.SetParameterValue("@TipoAgrupacion", mPREFILTRO.cmbAgrupacion.SelectedIndex)
            mReporte.SetParameterValue("@CampoSucursal", mPREFILTRO.cmbNivel.Text.Trim)
            mReporte.SetParameterValue("@TIPONOMINA", mTipoNomina.Trim)
            mReporte.SetParameterValue("@PERIODO", mPeriodo.Trim)
            mReporte.SetParameterValue("@VERCAPTURAS", mVerCapturas.Trim)
            mReporte.SetParameterValue("@CONCEPTOS", mFiltroConceptos.Trim)
            mReporte.SetParameterValue("@FILTROGRAL", mFiltroGeneral.Trim)
            mReporte.SetParameterValue("@ORDEN", mPREFILTRO.cmbOrden.SelectedIndex)
            mReporte.SetParameterValue("@CVEEMPRESA", mCveEmpresa.Trim)

            ' The same values go again to the resumen_corte subreport; grouping, level and order
            ' go only to the main report.
            mReporte.SetParameterValue("@TIPONOMINA", mTipoNomina.Trim, "resumen_corte")
            mReporte.SetParameterValue("@PERIODO", mPeriodo.Trim, "resumen_corte")
            mReporte.SetParameterValue("@VERCAPTURAS", mVerCapturas.Trim, "resumen_corte")
            mReporte.SetParameterValue("@CONCEPTOS", mFiltroConceptos.Trim, "resumen_corte")
            mReporte.SetParameterValue("@FILTROGRAL", mFiltroGeneral.Trim, "resumen_corte")
            mReporte.SetParameterValue("@CVEEMPRESA", mCveEmpresa.Trim, "resumen_corte")
            mVisor.crvVisor.ReportSource = mReporte

            ' ShowDialog blocks until the viewer closes, so the disposal in Finally happens
            ' afterwards.
            mVisor.ShowDialog()
        Catch ex As Exception
            ' Any failure is shown with the method name as a prefix instead of being thrown.
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
            If mVisor IsNot Nothing Then mVisor.Dispose()
            If mReporte IsNot Nothing Then mReporte.Dispose()
        End Try

    End Sub

    Private Sub NR790011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control, the same as Tab.
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

End Class
End Namespace
