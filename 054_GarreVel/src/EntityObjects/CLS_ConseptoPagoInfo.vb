' Holds one entry as an Id, a ClavePago and a DescripcionPago, with FieldNames giving the column
' key text for each. The class only stores values and applies no checks.
Namespace EntityObjects
Public Class CLS_ConseptoPagoInfo

    Private _Id As Integer
    ''' <summary>
    ''' String properties default to Nothing, so an unset key or description reads back as Nothing
    ''' rather than an empty string.
    ''' </summary>
    Private _ClavePago As String
    Private _DescripcionPago As String

    Public Property Id As Integer
        Get
            Return _Id 
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property

    Public Property ClavePago As String
        Get
            Return _ClavePago 
        End Get
        Set(ByVal value As String)
            _ClavePago = value
        End Set
    End Property

    Public Property DescripcionPago As String
        Get
            Return _DescripcionPago 
        End Get
        Set(ByVal value As String)
            _DescripcionPago = value
        End Set
    End Property

    Public Class FieldNames

        Public Const Id As String = "Num_Doc"
        Public Const ClavePago As String = "cve163"
        Public Const DescripcionPago As String = "txt250"

    End Class

End Class
End Namespace
