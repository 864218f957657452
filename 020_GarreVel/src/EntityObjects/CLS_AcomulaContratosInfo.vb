' Header of a record whose rows sit in Detalle as CLS_AcomulaContratosDETInfo objects. Detalle is
' Nothing until assigned and has no FieldNames constant.
Namespace EntityObjects
Public Class CLS_AcomulaContratosInfo

    Public Property Id As Integer
    Public Property Descripcion As String
    Public Property Detalle As List(Of CLS_AcomulaContratosDETInfo)


    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt390"
    End Class

End Class

End Namespace
