' Record with an identifier, a description and a key; FieldNames pairs each property with the
' field string of the same constant name.
Namespace EntityObjects
Public Class CLS_FrecuenciaInfo
    Public Property Id As Integer

    Public Property Descripcion As String

    Public Property Clave As String

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt86"
        Public Const Clave As String = "cve104"
    End Class
End Class
End Namespace
