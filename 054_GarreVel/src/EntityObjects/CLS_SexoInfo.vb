' Holds an integer Id with a description and a key string, each matched by identifier to a
' FieldNames constant holding its external field key.
Namespace EntityObjects
    Public Class CLS_SexoInfo
        Public Property Id As Integer
        Public Property DescripcionSexo As String
        Public Property ClaveSexo As String

        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const DescripcionSexo As String = "txt151"
            Public Const ClaveSexo As String = "cve190"
        End Class

    End Class
End Namespace
