' Represents one language catalog entry as an identifier, a description and a key, with FieldNames
' giving the external name of each.
Namespace EntityObjects
    Public Class CLS_IdiomasInfo
        Public Property Id As Integer
        Public Property Descripcion As String
        Public Property Clave As String

        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Descripcion As String = "txt27"
            Public Const Clave As String = "cve38"
        End Class
    End Class
End Namespace
