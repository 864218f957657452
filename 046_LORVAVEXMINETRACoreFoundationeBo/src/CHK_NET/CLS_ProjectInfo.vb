Namespace Global.LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects

    ''' <summary>
    ''' Un proyecto (instalación) registrado en Projects.xml junto a los programas: su Id, el nombre
    ''' de su configuración y la carpeta de su TABGRL01.xml (vacía = la de los programas).
    ''' </summary>
    <Serializable>
    Public Class CLS_ProjectInfo

        Public Property Id As Integer
        Public Property ConfigurationName As String = ""
        Public Property Directory As String = ""

    End Class

End Namespace
