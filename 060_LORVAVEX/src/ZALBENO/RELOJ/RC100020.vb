Option Compare Text

Imports LORVAVEX.ESPIRIT.Layers.Business
Imports LORVAVEX.ESPIRIT.Layers.Entities

Namespace ZALBENO.RELOJ
''' <summary>
''' "Configuración del Servicio de Reloj" (clave 10.20): los datos con que el servicio del reloj lee el lector
''' (número, descripción, IP y puerto, tipo, estación, intervalo, carpetas de checadas y de respaldo, si borra las
''' checadas del lector) por RelojServiceConfiguracionBusinessObject. Sin configuración guardada se ven los valores
''' de inicio de RelojServiceConfiguracionEntityObject; Grabar los guarda y los vuelve a leer.
''' </summary>
Public Class RC100020

    Private mServicioBAL As New RelojServiceConfiguracionBusinessObject
    Private mServicioInfo As RelojServiceConfiguracionEntityObject

    Private Sub RC100020_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            mServicioInfo = mServicioBAL.LoadConfigurationService()
            pgServicio.SelectedObject = mServicioInfo
        Catch ex As Exception
            MessageBox.Show("RC100020_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub RC100020_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        Try
            mServicioBAL.SaveConfigurationService(mServicioInfo)
            mServicioInfo = mServicioBAL.LoadConfigurationService()
            pgServicio.SelectedObject = mServicioInfo
            sbpMensaje.Text = String.Format("Configuración del lector {0} grabada.", mServicioInfo.DeviceId)
        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

End Class
End Namespace
