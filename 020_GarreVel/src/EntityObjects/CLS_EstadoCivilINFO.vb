' Minimal data holder with an Id and one text value, each matched in FieldNames to its external
' field name.
Namespace EntityObjects
    Public Class CLS_EstadoCivilInfo
        Public Sub New()
        End Sub
        Public Property Id As Int32
        Public Property EstadoCivil As String
        Public Class FieldNames
            Public Const Id As String = "Num_Doc" ''int
            Public Const EstadoCivil As String = "txt150"
        End Class
    End Class
End Namespace
