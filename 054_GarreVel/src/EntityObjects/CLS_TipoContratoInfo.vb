' Contract type record holding an Id, its Contrato text and ClaveContrato key, each with a
' matching stored field name in FieldNames.
Namespace EntityObjects
Public Class CLS_TipoContratoInfo

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Contrato As String = "txt120"
        Public Const ClaveContrato As String = "cve202"
    End Class

    Public Property Id As Integer
    Public Property Contrato As String
    Public Property ClaveContrato As String
End Class
End Namespace
