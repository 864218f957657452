' One dated note entry under CLS_RegistroNotasInfo; its Id uses the header's Num_Doc key.
Namespace EntityObjects
Public Class CLS_RegistroNotasDETInfo
    Public Property Id As Integer
    Public Property FechaRegistro As Date
    Public Property Detalle As String

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const FechaRegistro As String = "fha159"
        Public Const Detalle As String = "txt160"
    End Class
End Class
End Namespace
