' Records one language for a worker, with its key, its description and text values for spoken,
' read and written.
Namespace EntityObjects
    Public Class CLS_IdiomasTrabajadorDETInfo
        Public Property Id As Integer
        Public Property ClaveIdioma As String
        Public Property Descripcion As String
        ''' <summary>
        ''' These three values are plain strings with no range check, so any text, an empty string
        ''' or Nothing can be stored.
        ''' </summary>
        Public Property Hablado As String
        Public Property Leido As String
        Public Property Escrito As String
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const ClaveIdioma As String = "cve194"
            Public Const Descripcion As String = "txt357"
            Public Const Hablado As String = "txt358"
            Public Const Leido As String = "txt359"
            Public Const Escrito As String = "txt360"
        End Class
    End Class
End Namespace
