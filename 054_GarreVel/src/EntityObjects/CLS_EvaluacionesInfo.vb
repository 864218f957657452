' Holds a header with one key field, PresioneF9, and its Detalle list of CLS_EvaluacionesDETInfo
' rows; FieldNames omits Detalle.
Imports MinetraCore.EntityObjects
Imports MinetraCore.Validations
Namespace EntityObjects
Public Class CLS_EvaluacionesInfo
    Public Property Id As Integer
    Public Property PresioneF9 As String
    Public Property Detalle As List(Of CLS_EvaluacionesDETInfo)

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const PresioneF9 As String = "cve240"
    End Class
End Class

End Namespace
