' Carries three string identifiers for one selected receipt: its UUID, its comprobante id and its
' comprobante book id. No property validates its input.
Namespace EntityLayer.Dto
Public Class CLS_RecibosSelectDtoInfo

    ''' <summary>
    ''' Every field starts as Nothing until it is set, so callers must handle missing values.
    ''' </summary>
    Private _UUID As String

    Public Property UUID As String
        Get
            Return _UUID
        End Get
        Set(ByVal value As String)
            _UUID = value
        End Set
    End Property

    Private _ComprobanteId As String

    Public Property ComprobanteId As String
        Get
            Return _ComprobanteId
        End Get
        Set(ByVal value As String)
            _ComprobanteId = value
        End Set
    End Property

    Private _ComprobanteBookId As String

    Public Property ComprobanteBookId As String
        Get
            Return _ComprobanteBookId
        End Get
        Set(ByVal value As String)
            _ComprobanteBookId = value
        End Set
    End Property

End Class
End Namespace
