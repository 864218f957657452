' Holds a rest day as an Id and a Dia string, each with a matching FieldNames constant.
Namespace EntityObjects
Public Class CLS_DiasDescansoInfo
    Public Property Id As Integer
    Public Property Dia As String

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Dia As String = "txt133"
    End Class
End Class
End Namespace
