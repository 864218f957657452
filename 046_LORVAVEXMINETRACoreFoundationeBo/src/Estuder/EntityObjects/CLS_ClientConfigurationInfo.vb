Namespace Global.LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects

    ''' <summary>La salida a internet del cliente (CLS_ClientConfiguration.GetConfig).</summary>
    Public Class CLS_ClientConfigurationInfo
        Public Property IsProxy As Boolean
        Public Property ProxyServer As String = ""
        Public Property ProxyPort As Integer
        Public Property ProxyLogin As String = ""
        Public Property ProxyPass As String = ""
    End Class

    ''' <summary>Un aviso de la bitácora de Estuder (CLS_Bitacora.PushBitacora).</summary>
    Public Class CLS_BitacoraInfo
        Public Enum eType
            BIT_INFO = 0
            BIT_WARNING = 1
            BIT_ERROR = 2
        End Enum
    End Class

End Namespace
