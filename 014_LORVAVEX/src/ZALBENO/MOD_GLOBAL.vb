' Keeps program-wide state: a configuration object named Zalbeno, a parameters object, and a user
' stored in another module's field.
Namespace ZALBENO
Public Module MOD_GLOBAL

    Public gCONFIG As New LORVAVEX.PROCNASA.BusinessLayer.CLS_Config99("Zalbeno")
    ' El mismo usuario que LORVAVEX.PROCNASA.[GLOBAL].gUsuario (el que leen GarreVel y ReciboNET): uno solo.
    Public Property gUSUARIO As LORVAVEX.PROCNASA.Classes.CLS_USUARIO
        Get
            ' Creates the user on first read, so the getter never returns Nothing, even after
            ' Nothing is assigned.
            If LORVAVEX.PROCNASA.[GLOBAL].gUsuario Is Nothing Then LORVAVEX.PROCNASA.[GLOBAL].gUsuario = New LORVAVEX.PROCNASA.Classes.CLS_USUARIO
            Return LORVAVEX.PROCNASA.[GLOBAL].gUsuario
        End Get
        Set(value As LORVAVEX.PROCNASA.Classes.CLS_USUARIO)
            LORVAVEX.PROCNASA.[GLOBAL].gUsuario = value
        End Set
    End Property
    Public gPARAMS02 As New CLS_PARAMETROS

End Module
End Namespace
