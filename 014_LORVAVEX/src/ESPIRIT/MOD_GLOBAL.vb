Namespace ESPIRIT
''' <summary>
''' LORVAVEX.ESPIRIT.MOD_GLOBAL es el nombre con el que la mayoría de los archivos importan gCONFIG,
''' gUSUARIO y gPARAMS02. Guardan y regresan los de LORVAVEX.ZALBENO.MOD_GLOBAL: una sola definición
''' que se ve con los dos nombres.
''' </summary>
Public Module MOD_GLOBAL

    Public Property gCONFIG As LORVAVEX.PROCNASA.BusinessLayer.CLS_Config99
        Get
            Return Global.LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG
        End Get
        Set(value As LORVAVEX.PROCNASA.BusinessLayer.CLS_Config99)
            Global.LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG = value
        End Set
    End Property

    Public Property gUSUARIO As LORVAVEX.PROCNASA.Classes.CLS_USUARIO
        Get
            Return Global.LORVAVEX.ZALBENO.MOD_GLOBAL.gUSUARIO
        End Get
        Set(value As LORVAVEX.PROCNASA.Classes.CLS_USUARIO)
            Global.LORVAVEX.ZALBENO.MOD_GLOBAL.gUSUARIO = value
        End Set
    End Property

    Public Property gPARAMS02 As CLS_PARAMETROS
        Get
            Return Global.LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02
        End Get
        Set(value As CLS_PARAMETROS)
            Global.LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02 = value
        End Set
    End Property

End Module
End Namespace
