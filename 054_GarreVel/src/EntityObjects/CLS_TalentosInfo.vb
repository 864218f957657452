' Plain record pairing an Id with a Talentos key and its Describe text, with FieldNames giving
' each property's stored field.
Namespace EntityObjects
Public Class CLS_TalentosInfo

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Talentos As String = "cve258"
        Public Const Describe As String = "txt506"
    End Class

    Public Property Id As Integer
    Public Property Talentos As String
    Public Property Describe As String

End Class
End Namespace
