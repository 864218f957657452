' Holds a header with an Oculto text value and a list of CLS_PercepcionYDeduccionDETInfo lines.
Namespace Zalbeno.EntityObjects

Public Class CLS_PercepcionYDeduccionInfo

    Public Property Id As Integer
    Public Property Oculto As String
    ''' <summary>
    ''' Detalle stays Nothing until a list is assigned. Unlike Id and Oculto, it has no FieldNames
    ''' entry.
    ''' </summary>
    Public Property Detalle As List(Of CLS_PercepcionYDeduccionDETInfo)

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Oculto As String = "txt253"
    End Class

End Class

End Namespace
