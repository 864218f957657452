' Holds one record of four string properties and an Id; FieldNames gives the stored field name for
' each, using the property name as the constant identifier.
Imports MinetraCore.EntityObjects
Imports MinetraCore.Validations
Namespace EntityObjects
Public Class CLS_EvaluadoresInfo
    Public Property Id As Integer
    Public Property Nombre As String
    Public Property TipodeEvaluador As String
    Public Property Nota As String
    Public Property Clave As String

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Nombre As String = "txt260"
        Public Const TipodeEvaluador As String = "txt261"
        Public Const Nota As String = "txt262"
        Public Const Clave As String = "cve169"
    End Class
End Class

End Namespace
