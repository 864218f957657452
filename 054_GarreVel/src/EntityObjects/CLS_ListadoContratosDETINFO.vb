' Carries one contract detail row as a plain data object. It holds a start date FechaInicial, an
' end date FindeContrato, Double values Duracion and Contrato, and the text values Descripcion,
' ClavedeContrato and TipodeContrato. The properties are field-backed get/set pairs with no
' checks, and FieldNames pairs each property with its string key.
Namespace EntityObjects
Public Class CLS_ListadoContratosDETInfo
    Public Sub New()
    End Sub

    Public Class FieldNames
        ' Campos Generales 
        Public Const Id As String = "Num_Doc"
        ' Diferentes Campos
        Public Const FechaInicial As String = "fha481"
        Public Const Descripcion As String = "txt482"
        Public Const FindeContrato As String = "fha483"
        Public Const Duracion As String = "num268"
        Public Const Contrato As String = "num269"
        Public Const ClavedeContrato As String = "txt485"
        Public Const TipodeContrato As String = "txt486"

    End Class

    ''' <summary>
    ''' Id is an Integer under the Num_Doc key and defaults to 0 until assigned.
    ''' </summary>
    Private _Id As Integer
    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal Value As Integer)
            _Id = Value
        End Set
    End Property

    Private _FechaInicial As Date
    Public Property FechaInicial() As Date
        Get
            Return _FechaInicial
        End Get
        Set(ByVal Value As Date)
            _FechaInicial = Value
        End Set
    End Property
    Private _Descripcion As String
    Public Property Descripcion() As String
        Get
            Return _Descripcion
        End Get
        Set(ByVal Value As String)
            _Descripcion = Value
        End Set
    End Property
    ''' <summary>
    ''' FindeContrato is stored independently of FechaInicial and Duracion. Nothing here derives one
    ''' from the others or checks their order, so an end date before the start date is accepted.
    ''' </summary>
    Private _FindeContrato As Date
    Public Property FindeContrato() As Date
        Get
            Return _FindeContrato
        End Get
        Set(ByVal Value As Date)
            _FindeContrato = Value
        End Set
    End Property
    Private _Duracion As Double
    Public Property Duracion() As Double
        Get
            Return _Duracion
        End Get
        Set(ByVal Value As Double)
            _Duracion = Value
        End Set
    End Property
    ''' <summary>
    ''' Contrato is a Double under a num key and is kept separate from the text ClavedeContrato, so
    ''' the two are not tied together here.
    ''' </summary>
    Private _Contrato As Double
    Public Property Contrato() As Double
        Get
            Return _Contrato
        End Get
        Set(ByVal Value As Double)
            _Contrato = Value
        End Set
    End Property

    Private _ClavedeContrato As String
    Public Property ClavedeContrato() As String
        Get
            Return _ClavedeContrato
        End Get
        Set(ByVal Value As String)
            _ClavedeContrato = Value
        End Set
    End Property

    ''' <summary>
    ''' TipodeContrato is free text, so any value, including Nothing, is stored as given.
    ''' </summary>
    Private _TipodeContrato As String
    Public Property TipodeContrato() As String
        Get
            Return _TipodeContrato
        End Get
        Set(ByVal Value As String)
            _TipodeContrato = Value
        End Set
    End Property

End Class
End Namespace
