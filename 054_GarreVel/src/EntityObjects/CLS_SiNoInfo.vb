' Holds an Id, a description and a key string. Its Id key is written num_doc in lower case, unlike
' Num_Doc in several sibling records.
Namespace EntityObjects
    Public Class CLS_SiNoInfo
        Public Property Id As Integer
        Public Property Descripcion As String
        Public Property Clave As String
        Public Class FieldNames
            Public Const Id As String = "num_doc"
            Public Const Descripcion As String = "txt15"
            Public Const Clave As String = "cve22"
        End Class
    End Class
End Namespace
