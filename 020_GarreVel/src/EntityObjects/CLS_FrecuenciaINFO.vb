' Data holder for an Id, a description and a key, each matched in FieldNames to its external field
' name.
Namespace EntityObjects
    Public Class CLS_FrecuenciaInfo
        Public Sub New()
        End Sub
        Public Property Id As Int32
        Public Property Descripcion As String
        Public Property Clave As String
        Public Class FieldNames
            Public Const Id As String = "Num_Doc" ''int
            Public Const Descripcion As String = "txt86"
            Public Const Clave As String = "cve104"
        End Class
    End Class
End Namespace
