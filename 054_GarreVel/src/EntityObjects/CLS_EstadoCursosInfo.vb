' Holds a two-property record, Id and Estado, with FieldNames giving the stored field name for
' each.
Imports MinetraCore.EntityObjects
Imports MinetraCore.Validations
Namespace EntityObjects
Public Class CLS_EstadoCursosInfo
    Public Property Id As Integer
    Public Property Estado As String

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Estado As String = "txt473"
    End Class
End Class

End Namespace
