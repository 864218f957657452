' Shows a filtered report: on load it embeds a prefilter control and gives it the report's field
' references and grouping options, and the report button reads that control's filter and
' selections back. The button validates the prefilter first, builds the report, logs it on through
' the viewer, applies the selection formula and parameters, then shows the viewer modally.
' Afterwards the report and viewer are always released.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Namespace ESPIRIT.CAPACITACION
Partial Public Class NC250010
    ''' <summary>
    ''' Created in Load; the report button reads its filter and selections.
    ''' </summary>
    Private mPREFILTRO As CTRL_PREFILTRO2

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#Region " Declaraciones "

    Private Sub NC250010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Not added to the form here; it only carries the grouping option list handed to the
        ' prefilter.
        Dim drop As New ComboBox
        Me.dtpFechaInicial.Value = Date.Now
        Me.cmbTipoOrden.SelectedIndex = 0
        Me.mPREFILTRO = New CTRL_PREFILTRO2()
        Me.pnlPrefiltro.Controls.Add(Me.mPREFILTRO)
        Me.mPREFILTRO.CheckAllItems()
        Me.mPREFILTRO.Panel3.Visible = True
        Me.mPREFILTRO.Label3.Visible = True
        Me.mPREFILTRO.cmbNivel.Visible = True
        ' Crystal field references in {table.field} form, matching the report's data source.
        Me.mPREFILTRO.campoCia = "{sp_CPT_AltasInduccion_;1.CLAVE_COMPANIA}"
        Me.mPREFILTRO.campoSuc = "{sp_CPT_AltasInduccion_;1.CLAVE_SUCURSAL}"
        Me.mPREFILTRO.campoDepto = "{sp_CPT_AltasInduccion_;1.CLAVE_DEPTO}"
        Me.mPREFILTRO.campoCentroCosto = "{sp_CPT_AltasInduccion_;1.CLAVE_CENTRO}"
        Me.mPREFILTRO.campoPuesto = "{sp_CPT_AltasInduccion_;1.CLAVE_PUESTO}"
        Me.mPREFILTRO.campoTipoTrabajador = "{sp_CPT_AltasInduccion_;1.CLAVE_FACTOR}"
        ' Matches "Sucursal", the fifth item (index 4) of the option list built below.
        Me.mPREFILTRO.indiceSucursal = 4
        drop.Items.Add("Departamento")
        drop.Items.Add("Centro Costo")
        drop.Items.Add("Puesto")
        drop.Items.Add("Tipo Trabajador")
        drop.Items.Add("Sucursal")
        drop.Items.Add("General")
        Me.mPREFILTRO.cmbOpciones = drop
    End Sub

    Private Sub NC250010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter acts like Tab, moving focus forward.
        If e.KeyCode = Keys.Enter Then ProcessTabKey(True)
    End Sub

#End Region


    Private Sub btnReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReporte.Click
        Dim report As LORVAVEX.NC250010_R = Nothing
        Dim visor As CR_VISOR = Nothing
        Dim filtro As String = ""
        Try
            ' If validation fails nothing runs, and Finally still re-enables the buttons.
            If Me.mPREFILTRO.validaListas() Then
                Me.btnReporte.Enabled = False
                Me.btnCancelar.Enabled = False
                Cursor.Current = Cursors.WaitCursor
                report = New LORVAVEX.NC250010_R
                visor = New CR_VISOR
                ' Logon happens before the formula and parameters are set.
                visor.ReporteLogon(report)

                filtro = Me.mPREFILTRO.Filtro
                report.RecordSelectionFormula = filtro
                ' Index 0 sends "Numerico"; any other index sends "Alfabetico".
                If Me.cmbTipoOrden.SelectedIndex = 0 Then
                    report.SetParameterValue("@Orden", "Numerico")
                Else
                    report.SetParameterValue("@Orden", "Alfabetico")
                End If
                report.SetParameterValue("@CampoSucursal", Me.mPREFILTRO.cmbNivelSeleccionado)
                report.SetParameterValue("@CampoAgrupacion", Me.mPREFILTRO.cmbOpcionSeleccionada)
                report.SetParameterValue("@fecha", CDate(dtpFechaInicial.Value))
                visor.crvVisor.ReportSource = report
                ' ShowDialog blocks, so Finally disposes the report only after the viewer closes.
                visor.ShowDialog()
            End If
        Catch ex As Exception
            MessageBox.Show("btnReporte_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            Me.btnReporte.Enabled = True
            Me.btnCancelar.Enabled = True
            If visor IsNot Nothing Then visor.Dispose()
            If report IsNot Nothing Then
                report.Close()
                report.Dispose()
            End If
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Disposing the form closes it.
        Me.Dispose(True)
    End Sub

End Class
End Namespace
