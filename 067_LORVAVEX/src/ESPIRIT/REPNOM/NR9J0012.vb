' Builds a payroll report from the selections in an embedded prefilter control. Load creates that
' control first and gives it the report field tokens it uses to write its filter, so Load must run
' before Accept can be clicked. On Accept the code checks the selections and turns the prefilter's
' report formula into a SQL condition. It runs the stored procedure sp_R_CreaTrabEgresos_ with the
' period, that condition and the company key. It then sets the same values on the report and its
' subreports and shows the report in a modal viewer.
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Data.SqlClient
Imports System.Windows.Forms

Namespace ESPIRIT.REPNOM
Public Class NR9J0012
    Inherits System.Windows.Forms.Form

    Dim da As PROCNASA.DataAccess.DataHelper
    Dim dt As DataTable
    Dim row As DataRow

    ''' <summary>
    ''' These are set only during one Accept click, and Finally disposes them and sets them back to
    ''' Nothing.
    ''' </summary>
    Dim conn As SqlConnection
    Dim cmd As SqlCommand

    Dim nRes As Integer
    ''' <summary>
    ''' This is created in Load; every value Accept reads comes from it.
    ''' </summary>
    Dim mPREFILTRO As CTRL_PREFILTRO2EMP_TN
    Dim lContinua As Boolean = True

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            ' If validation fails nothing is built, but Finally still restores the buttons and the
            ' cursor.
            If mPREFILTRO.validaListas() Then
                btnAceptar.Enabled = False
                btnCancelar.Enabled = False
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                Dim report As NR9J0013_R = New NR9J0013_R()
                Dim visor As CR_VISOR = New CR_VISOR()
                visor.ReporteLogon(report)
                ' filt keeps the original formula syntax with braced field names for
                ' RecordSelectionFormula, while filter is rewritten below for SQL.
                Dim filt As String = mPREFILTRO.Filtro

                Dim filter = mPREFILTRO.Filtro
                ' Brackets become parentheses, and each token assigned in Load becomes a column
                ' name, so "{sp_R_EgresosTrab_;1.Puesto}" turns into "PUESTO"; a token that
                ' differs by even one character from the Load strings passes through unchanged.
                filter = filter.Replace("[", "(")
                filter = filter.Replace("]", ")")
                filter = filter.Replace("{sp_R_EgresosTrab_;1.Empresa}", "COMPANIA")
                filter = filter.Replace("{sp_R_EgresosTrab_;1.Sucursal}", "SUCURSAL")
                filter = filter.Replace("{sp_R_EgresosTrab_;1.Depto}", "DEPARTAMENTO")
                filter = filter.Replace("{sp_R_EgresosTrab_;1.Centro Costo}", "CCOSTO")
                filter = filter.Replace("{sp_R_EgresosTrab_;1.Puesto}", "PUESTO")
                filter = filter.Replace("{sp_R_EgresosTrab_;1.Tipo Trabajador}", "TIPO")
                filter = filter.Replace("{sp_R_EgresosTrab_;1.TipoN}", "NOMINA")

                Dim tipoNom As String = mPREFILTRO.campoTipoNomina.Trim
                Dim periodo As String = mPREFILTRO.campoPeriodo.Trim
                Dim estatus As String = mPREFILTRO.campoOperacion.Trim
                Dim nomActual As String = mPREFILTRO.campoNominaActual.Trim
                ' SelectedIndex is kept as a string and VB converts it back for the numeric
                ' comparisons below; index 1 adds "importe > 0", 2 adds "importe = 0", 3 adds
                ' "importe < 0", 0 adds a condition true for any non-null importe, and -1 adds
                ' nothing.
                Dim importes As String = CStr(mPREFILTRO.cmbImportes.SelectedIndex)
                Dim empresa As String = mPREFILTRO.campoCveEmpresa.Trim

                If importes = 0 Then
                    filter &= " and ((importe <> 0) or (importe = 0))"
                ElseIf importes = 1 Then
                    filter &= " and (importe > 0) "
                ElseIf importes = 2 Then
                    filter &= " and (importe = 0) "
                ElseIf importes = 3 Then
                    filter &= " and (importe < 0) "
                End If

                ' The connection stays open only around the procedure call; the report below gets
                ' its own logon through the viewer.
                conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                conn.Open()

                cmd = New SqlCommand
                With cmd
                    .Connection = conn
                    .CommandTimeout = 30000
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_R_CreaTrabEgresos_"
                    .Parameters.Add("@PERIODO", periodo)
                    .Parameters.Add("@FILTRO", filter)
                    .Parameters.Add("@CVEEMPRESA", empresa.Trim)
                    nRes = .ExecuteNonQuery
                    ' Clearing the parameters leaves the command empty before Finally disposes it.
                    .Parameters.Clear()
                End With

                conn.Close()

                report.RecordSelectionFormula = filt

                ' A call without a subreport name targets the main report; the calls that follow
                ' repeat each value by name for the subreports sr_percepciones, sr_deducciones and
                ' sr_conceptos and the three .rpt subreports, so that each one receives it.
                report.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada)
                report.SetParameterValue("@Estatus", estatus.Trim)
                report.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada, "sr_percepciones")
                report.SetParameterValue("@Estatus", estatus.Trim, "sr_percepciones")
                report.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada, "sr_deducciones")
                report.SetParameterValue("@Estatus", estatus.Trim, "sr_deducciones")
                report.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada, "sr_conceptos")
                report.SetParameterValue("@Estatus", estatus.Trim, "sr_conceptos")
                report.SetParameterValue("@PERIODO", periodo)
                report.SetParameterValue("@CVEEMPRESA", empresa.Trim)
                report.SetParameterValue("@PERIODO", periodo, "sr_percepciones")
                report.SetParameterValue("@CVEEMPRESA", empresa.Trim, "sr_percepciones")
                report.SetParameterValue("@PERIODO", periodo, "sr_deducciones")
                report.SetParameterValue("@CVEEMPRESA", empresa.Trim, "sr_deducciones")
                report.SetParameterValue("@PERIODO", periodo, "sr_conceptos")
                report.SetParameterValue("@CVEEMPRESA", empresa.Trim, "sr_conceptos")
                report.SetParameterValue("@PERIODO", periodo, "Regresos_Cgeneral_Percepciones.rpt")
                report.SetParameterValue("@CVEEMPRESA", empresa.Trim, "Regresos_Cgeneral_Percepciones.rpt")
                report.SetParameterValue("@PERIODO", periodo, "Regresos_Cgeneral_Deducciones.rpt")
                report.SetParameterValue("@CVEEMPRESA", empresa.Trim, "Regresos_Cgeneral_Deducciones.rpt")
                report.SetParameterValue("@PERIODO", periodo, "Regresos_Cgeneral_Conceptos.rpt")
                report.SetParameterValue("@CVEEMPRESA", empresa.Trim, "Regresos_Cgeneral_Conceptos.rpt")

                visor.crvVisor.ReportSource = report
                visor.ShowDialog()
            End If
        Catch ex As Exception
            ' Every error ends here with the handler name as a prefix and is not rethrown; Finally
            ' still runs.
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            ' This runs after success, failed validation or an error, so the UI is always
            ' unlocked.
            If cmd IsNot Nothing Then cmd.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
            cmd = Nothing
            conn = Nothing
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub NR9J0012_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cmb As ComboBox
        cmb = New ComboBox
        ' The prefilter is added to the panel and has all its items checked before its field
        ' tokens are assigned.
        mPREFILTRO = New CTRL_PREFILTRO2EMP_TN
        pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()

        ' These tokens must match the Replace strings in the Accept handler exactly.
        mPREFILTRO.campoCia = "{sp_R_EgresosTrab_;1.Empresa}"
        mPREFILTRO.campoSuc = "{sp_R_EgresosTrab_;1.Sucursal}"
        mPREFILTRO.campoDepto = "{sp_R_EgresosTrab_;1.Depto}"
        mPREFILTRO.campoCentroCosto = "{sp_R_EgresosTrab_;1.Centro Costo}"
        mPREFILTRO.campoPuesto = "{sp_R_EgresosTrab_;1.Puesto}"
        mPREFILTRO.campoTipoTrabajador = "{sp_R_EgresosTrab_;1.Tipo Trabajador}"

        mPREFILTRO.campoTipoNomina = "{sp_R_EgresosTrab_;1.TipoN}"

        ' This list goes to the prefilter as its grouping choices, and Accept passes the chosen
        ' one as @CampoAgrupacion.
        cmb.Items.Add("Departamento")
        cmb.Items.Add("Centro Costo")
        cmb.Items.Add("Puesto")
        cmb.Items.Add("Tipo Trabajador")
        cmb.Items.Add("Sucursal")
        cmb.Items.Add("General")
        mPREFILTRO.cmbOpciones = cmb

    End Sub

    Private Sub NR9J0012_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        'Si se presiona el <Enter> se procesa la propiedad TabIndex
        If e.KeyCode = Keys.Enter Then ProcessTabKey(True)
    End Sub

    '---------------------------------------------------------------------------------
    ' Muestra en el StatusBar el mensaje relativo cuando el objeto recibe el focus.  
    '<--- 05/Mayo/2005
    '---------------------------------------------------------------------------------
    Private Sub pnlPrefiltro_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.GotFocus, pnlPrefiltro.GotFocus
        ' Focus on the panel shows the hint, and focus on Accept clears it.
        If sender Is pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las opciones del Prefiltro"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If
    End Sub

End Class
End Namespace
