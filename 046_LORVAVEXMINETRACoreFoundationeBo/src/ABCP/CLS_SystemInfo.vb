Namespace Global.LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects

    ''' <summary>Un sistema del control de acceso ABCP (dbTABSIST: ID, CVESIST, DESSIST).</summary>
    Public Class CLS_SystemInfo

        Public Property Id As Integer
        Public Property Code As String = ""
        Public Property Description As String = ""

    End Class

End Namespace
