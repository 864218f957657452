' Pairs a ClaveTrabajador string and an Ano year with a Detalle list of
' CLS_AcomuladosBimestralDETInfo rows, each row holding a ClaveConsepto and six Bimestre amounts.
Namespace ZALBENO.EntityObjects

Public Class CLS_AcomuladosBimestralInfo
    Private _Id As Integer
    Private _ClaveTrabajador As String
    ''' <summary>
    ''' Ano is a Double here, as in CLS_AcumuladosAnualInfo, while CLS_AcumuladosInfo stores Ano as
    ''' a String, so moving a year between them needs a conversion.
    ''' </summary>
    Private _Ano As Double
    ''' <summary>
    ''' Detalle starts as Nothing until a list is assigned; the getter returns the stored reference,
    ''' so rows added through it belong to this header.
    ''' </summary>
    Private _Detalle As List(Of CLS_AcomuladosBimestralDETInfo)
    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property

    Public Property ClaveTrabajador() As String
        Get
            Return _ClaveTrabajador
        End Get
        Set(ByVal value As String)
            _ClaveTrabajador = value
        End Set
    End Property

    Public Property Ano() As Double
        Get
            Return _Ano
        End Get
        Set(ByVal value As Double)
            _Ano = value
        End Set
    End Property

    Public Property Detalle() As List(Of CLS_AcomuladosBimestralDETInfo)
        Get
            Return _Detalle
        End Get
        Set(ByVal value As List(Of CLS_AcomuladosBimestralDETInfo))
            _Detalle = value
        End Set
    End Property

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const ClaveTrabajador As String = "cve210"
        Public Const Ano As String = "num201"
    End Class
End Class

End Namespace
