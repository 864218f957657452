Namespace ZALBENO
''' <summary>
''' One shared instance of each for the whole application, so a change made by any form is seen
''' everywhere.
''' </summary>
Public Module MOD_GLOBAL

    Public gCONFIG As New LORVAVEX.PROCNASA.BusinessLayer.CLS_Config99("Zalbeno")
    Public gUSUARIO As New LORVAVEX.PROCNASA.Classes.CLS_USUARIO
    Public gPARAMS02 As New CLS_PARAMETROS

End Module
End Namespace
