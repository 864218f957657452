' Holds one origin record's Id, description and key as plain properties, with FieldNames giving
' each property's stored field name.
Namespace EntityObjects
    Public Class CLS_OrigenInfo

        Public Property Id As Integer
        Public Property Descripcion As String
        Public Property Clave As String

        Public Class FieldNames
            Public Const Id = "Num_Doc"
            Public Const Descripcion = "txt22"
            Public Const Clave = "cve32"
        End Class

    End Class
End Namespace
