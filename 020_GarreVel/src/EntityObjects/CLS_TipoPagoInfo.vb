' Holds one record with an integer Id and two strings, and FieldNames gives the column name for
' each property.
Namespace EntityObjects
Public Class CLS_TipoPagoInfo
    Public Property Id As Integer
    Public Property FormaPago As String
    Public Property CVE_METODO As String
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const FormaPago As String = "txt132"
        Public Const CVE_METODO As String = "CVE_METODO"
    End Class
End Class
End Namespace
