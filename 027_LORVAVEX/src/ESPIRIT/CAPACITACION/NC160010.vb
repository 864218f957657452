' A form that collects three typed names and a course id, passes them as parameters to a report,
' and shows the result in a modal viewer. The caller should set IDCurso before the report button
' is clicked; otherwise the course id passed is 0.
Namespace ESPIRIT.CAPACITACION
Public Class NC160010
    Dim _id_curso As Integer

    Private Sub NC160010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtAgenteCapacitador.Text = ""
        txtRepTrabajadores.Text = ""
        txtRepEmpresa.Text = ""
    End Sub

    Private Sub NC160010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter moves focus to the next control in tab order, as Tab would.
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub
    Public Property IDCurso() As Integer
        Get
            Return _id_curso
        End Get
        Set(ByVal Value As Integer)
            _id_curso = Value
        End Set
    End Property
    Private Sub btnReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReporte.Click
        Dim Reporte As NC160010_R = Nothing
        Dim Visor As CR_VISOR = Nothing
        ' Both buttons stay disabled while the report is built, and Finally re-enables them and
        ' frees the viewer and report even when logon or a parameter fails.
        Try
            btnReporte.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor
            Reporte = New NC160010_R
            Visor = New CR_VISOR
            Visor.ReporteLogon(Reporte)
            Reporte.SetParameterValue("@ID_CURSO", _id_curso)
            Reporte.SetParameterValue("@RepTrabajadores", txtRepTrabajadores.Text.Trim)
            Reporte.SetParameterValue("@RepEmpresa", txtRepEmpresa.Text.Trim)
            Reporte.SetParameterValue("@AgenteCap", txtAgenteCapacitador.Text.Trim)

            Visor.crvVisor.ReportSource = Reporte
            ' ShowDialog blocks until the viewer closes, so cleanup runs only after the user has
            ' finished viewing.
            Visor.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("btnReporte_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            If Visor IsNot Nothing Then Visor.Dispose()
            If Reporte IsNot Nothing Then
                Reporte.Close()
                Reporte.Dispose()
            End If
            btnReporte.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Dispose(True)
    End Sub

End Class
End Namespace
