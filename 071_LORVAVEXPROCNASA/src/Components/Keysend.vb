Namespace Components
    ''' <summary>Envía teclas a la ventana activa (p.ej. Enter como Tab en los diálogos).</summary>
    Public Class Keysend
        ''' <summary>nESPERA distinto de 0 espera a que la aplicación procese las teclas.</summary>
        Public Shared Sub Sendkey(ByVal cTECLAS As String, ByVal nESPERA As Integer)
            If nESPERA <> 0 Then
                SendKeys.SendWait(cTECLAS)
            Else
                SendKeys.Send(cTECLAS)
            End If
        End Sub
    End Class
End Namespace
