Option Compare Text

Imports LORVAVEX.ESPIRIT.Layers
Imports LORVAVEX.ESPIRIT.Layers.Business
Imports LORVAVEX.ESPIRIT.Layers.Entities

Namespace ZALBENO.RELOJ
''' <summary>
''' "Checadas HandPunch" (clave 10.21): carga el archivo de checadas de las terminales HandPunch (PUNCH.DAT:
''' reloj,yyyyMMdd,HHmmss,secuencia,trabajador,tipo con * entrada y # salida) por HandPunchBusinessObject: cada checada
''' queda como entrada o salida del trabajador y el archivo pasa a la carpeta datos. Importar sólo carga el archivo
''' que ya está; Descargar además arranca el programa de descarga de las terminales. La carpeta de inicio es Recursos
''' junto al programa. Abajo, la última checada de cada trabajador.
''' </summary>
Public Class RC100021

    Private mHandPunchBAL As New HandPunchBusinessObject
    Private mRelojBAL As New CLS_RelojBusinessObject
    Private mConfiguracionInfo As ConfiguracionEntityObject

    Private Sub RC100021_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            mConfiguracionInfo = New ConfiguracionEntityObject
            mConfiguracionInfo.ClockStationOutputPath = IO.Path.Combine(Application.StartupPath, "Recursos")
            mConfiguracionInfo.ApplicationDirectory = Application.StartupPath
            If LORVAVEX.PROCNASA.[GLOBAL].gUsuario IsNot Nothing Then mConfiguracionInfo.Usuario = LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Login
            pgHandPunch.SelectedObject = mConfiguracionInfo
            CargaChecadas()
        Catch ex As Exception
            MessageBox.Show("RC100021_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub RC100021_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub CargaChecadas()
        Dim dt As DataTable = mRelojBAL.GetLastCheckInCkeckOut()
        dt.DefaultView.AllowNew = False
        dgChecadas.DataSource = dt
    End Sub

    Private Sub btnImportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImportar.Click
        Procesa(False)
    End Sub

    Private Sub btnDescargar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDescargar.Click
        Procesa(True)
    End Sub

    Private Sub Procesa(ByVal Descargar As Boolean)
        Try
            Dim archivo As String = IO.Path.Combine(mConfiguracionInfo.ClockStationOutputPath, mConfiguracionInfo.ClockStationOutputFile)
            If Not IO.File.Exists(archivo) Then
                MessageBox.Show(String.Format("No existe el archivo de checadas {0}.", archivo), "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                If Not Descargar Then Exit Sub
            End If
            Cursor.Current = Cursors.WaitCursor
            Dim correcto As Boolean
            If Descargar Then
                correcto = mHandPunchBAL.GetTransaccionesFromHandPunch(mConfiguracionInfo)
            Else
                correcto = mHandPunchBAL.GetAndProccessTransactionsBatch(mConfiguracionInfo)
            End If
            Cursor.Current = Cursors.Default
            CargaChecadas()
            sbpMensaje.Text = IIf(correcto, "Checadas procesadas.", "El proceso terminó con error (ver la bitácora).")
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show("RC100021.Procesa : " & ex.Message)
        End Try
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

End Class
End Namespace
