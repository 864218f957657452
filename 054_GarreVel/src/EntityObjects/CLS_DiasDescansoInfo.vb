' Holds a record of two properties, Id and Dia, with FieldNames giving the stored field name for
' each under the same identifier.
Imports MinetraCore.EntityObjects
Imports MinetraCore.Validations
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
