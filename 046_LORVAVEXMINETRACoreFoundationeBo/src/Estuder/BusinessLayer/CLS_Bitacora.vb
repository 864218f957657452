Namespace Global.LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer

    ''' <summary>
    ''' La bitácora de Estuder: los avisos de los módulos (errores al timbrar, certificados por vencer, ...) se agregan al
    ''' archivo Bitacora.log junto a los programas, un renglón por aviso con fecha, usuario, módulo y tipo.
    ''' </summary>
    Public Class CLS_Bitacora

        Public Sub PushBitacora(ByVal Modulo As Integer, ByVal Tipo As EntityObjects.CLS_BitacoraInfo.eType, ByVal Mensaje As String)
            Dim Usuario As String = If(LORVAVEX.PROCNASA.GLOBAL.gUsuario Is Nothing, "", LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login)
            IO.File.AppendAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Bitacora.log"),
                                  String.Format("{0:yyyy-MM-dd HH:mm:ss}|{1}|{2}|{3}|{4}{5}", Date.Now, Usuario, Modulo, Tipo, Mensaje, Environment.NewLine))
        End Sub

    End Class

End Namespace
