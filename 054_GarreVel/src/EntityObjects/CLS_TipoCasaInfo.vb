' Minimal record pairing an Id with a TipodeCasa text, each mapped to its stored field name.
Namespace EntityObjects
Public Class CLS_TipoCasaInfo

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const TipodeCasa As String = "txt375"
    End Class

    Public Property Id As Integer
    Public Property TipodeCasa As String
End Class
End Namespace
