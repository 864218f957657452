' Minimal data holder with an Id and one status text, each matched in FieldNames to its external
' field name.
Namespace EntityObjects
    Public Class CLS_EstadoCursosInfo
        Public Sub New()
        End Sub
        Public Property Id As Int32
        Public Property Estado As String
        Public Class FieldNames
            Public Const Id As String = "Num_Doc" ''int
            Public Const Estado As String = "txt473"
        End Class
    End Class
End Namespace
