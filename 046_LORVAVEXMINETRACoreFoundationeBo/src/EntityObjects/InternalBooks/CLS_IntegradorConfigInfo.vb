Namespace EntityObjects.InternalBooks

    ''' <summary>Una configuración del integrador (dbINTEGRADOR_CONFIG), identificada por su código.</summary>
    Public Class CLS_IntegradorConfigInfo

        Public Property Id As Integer
        Public Property Code As String = ""
        Public Property Description As String = ""

    End Class

End Namespace
