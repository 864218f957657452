' Collects a date range and an ordering choice, then builds a report from them and shows it in a
' modal viewer. On load both dates start at now and the first ordering is selected. The date
' handler keeps the start no later than the end. The report button logs the report on through the
' viewer, sets three parameters, and frees both objects once the viewer closes.
Option Strict On
Option Explicit On 

Namespace ESPIRIT.CAPACITACION
Public Class NC280010

    Private Sub NC280010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.dtpFechaInicial.Value = Date.Now
        Me.dtpFechaFinal.Value = Date.Now
        Me.cmbTipoOrden.SelectedIndex = 0
    End Sub

    Private Sub NC280010_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter acts like Tab, so the user can step through the fields with it.
        If e.KeyCode = Keys.Enter Then Me.ProcessTabKey(True)
    End Sub

    Private Sub dtps_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFechaFinal.ValueChanged, dtpFechaInicial.ValueChanged
        ' The picker just changed wins: with the end on the 5th, setting the start to the 10th
        ' moves the end to the 10th. The change this causes re-enters the handler, but the test is
        ' then false.
        If sender Is dtpFechaInicial Then
            If dtpFechaInicial.Value > dtpFechaFinal.Value Then dtpFechaFinal.Value = dtpFechaInicial.Value
        Else
            If dtpFechaFinal.Value < dtpFechaInicial.Value Then dtpFechaInicial.Value = dtpFechaFinal.Value
        End If
    End Sub

    Private Sub btnReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReporte.Click
        Dim creRepor As LORVAVEX.NC280010_R = Nothing
        Dim cvVisor As CR_VISOR = Nothing
        Try
            ' The Finally block turns these back on, even after an error.
            Me.btnReporte.Enabled = False
            Me.btnCancelar.Enabled = False
            Windows.Forms.Cursor.Current = Cursors.WaitCursor

            creRepor = New LORVAVEX.NC280010_R()
            cvVisor = New CR_VISOR()
            cvVisor.ReporteLogon(creRepor)

            ' Index 0 sends "Numerico"; any other index sends "Alfabetico".
            If Me.cmbTipoOrden.SelectedIndex = 0 Then
                creRepor.SetParameterValue("@Orden", "Numerico")
            Else
                creRepor.SetParameterValue("@Orden", "Alfabetico")
            End If

            creRepor.SetParameterValue("@fecha_inicial", Me.dtpFechaInicial.Value)
            creRepor.SetParameterValue("@fecha_final", Me.dtpFechaFinal.Value)

            cvVisor.crvVisor.ReportSource = creRepor
            cvVisor.ShowDialog()

        Catch excepcion As Exception
            MessageBox.Show("btnReporte_Click : " + excepcion.Message)
        Finally
            ' ShowDialog returns only after the viewer closes, so disposing here never cuts the
            ' report off.
            If cvVisor IsNot Nothing Then cvVisor.Dispose()
            If creRepor IsNot Nothing Then
                creRepor.Close()
                creRepor.Dispose()
            End If
            Windows.Forms.Cursor.Current = Cursors.Default
            Me.btnReporte.Enabled = True
            Me.btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Dispose(True)
    End Sub

End Class
End Namespace
