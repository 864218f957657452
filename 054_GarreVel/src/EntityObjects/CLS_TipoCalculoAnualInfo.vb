' Minimal record: an Id and a TipoAjuste text, each paired with its stored field name in
' FieldNames.
Namespace EntityObjects
Public Class CLS_TipoCalculoAnualInfo

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const TipoAjuste As String = "txt76"
    End Class

    Public Property Id As Integer
    Public Property TipoAjuste As String
End Class
End Namespace
