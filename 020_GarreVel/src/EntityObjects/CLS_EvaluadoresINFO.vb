' Data holder for an Id and four text properties. FieldNames supplies a constant field name for
' each one: three use txt names and the key uses a cve name.
Namespace EntityObjects
    Public Class CLS_EvaluadoresInfo
        Public Sub New()
        End Sub
        Public Property Id As Int32
        Public Property Nombre As String
        Public Property TipodeEvaluador As String
        Public Property Nota As String
        Public Property Clave As String
        Public Class FieldNames
            Public Const Id As String = "Num_Doc" ''int
            Public Const Nombre As String = "txt260"
            Public Const TipodeEvaluador As String = "txt261"
            Public Const Nota As String = "txt262"
            Public Const Clave As String = "cve169"
        End Class
    End Class
End Namespace
