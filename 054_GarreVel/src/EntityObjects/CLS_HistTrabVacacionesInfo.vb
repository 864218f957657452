' Holds one vacation-history record for a worker: a start date, a worker key, a duration, a
' premium amount and three text values. Every property is a plain pass-through to its backing
' field, with no checks or conversion. FieldNames pairs each property with the external field name
' string used for it.
Namespace EntityObjects
Public Class CLS_HistTrabVacacionesInfo
    Private _Id As Integer
    Private _FechaInicial As Date
    ''' <summary>
    ''' D1, D2 and VacAlantadas are stored as String, so whatever they hold is kept exactly as given
    ''' and is never parsed here.
    ''' </summary>
    Private _D1 As String
    Private _D2 As String
    Private _VacAlantadas As String
    Private _ClavedeTrabajador As String
    ''' <summary>
    ''' Duracion and Prima are Double and default to 0 when never set. This means an unset value
    ''' cannot be told apart from a real zero.
    ''' </summary>
    Private _Duracion As Double
    Private _Prima As Double


    Public Property Id As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property
    Public Property FechaInicial As Date
        Get
            Return _FechaInicial
        End Get
        Set(ByVal value As Date)
            _FechaInicial = value
        End Set
    End Property
    Public Property D1 As String
        Get
            Return _D1
        End Get
        Set(ByVal value As String)
            _D1 = value
        End Set
    End Property
    Public Property D2 As String
        Get
            Return _D2
        End Get
        Set(ByVal value As String)
            _D2 = value
        End Set
    End Property
    Public Property VacAlantadas As String
        Get
            Return _VacAlantadas
        End Get
        Set(ByVal value As String)
            _VacAlantadas = value
        End Set
    End Property
    Public Property ClavedeTrabajador As String
        Get
            Return _ClavedeTrabajador
        End Get
        Set(ByVal value As String)
            _ClavedeTrabajador = value
        End Set
    End Property
    Public Property Duracion As Double
        Get
            Return _Duracion
        End Get
        Set(ByVal value As Double)
            _Duracion = value
        End Set
    End Property
    Public Property Prima As Double
        Get
            Return _Prima
        End Get
        Set(ByVal value As Double)
            _Prima = value
        End Set
    End Property

    ''' <summary>
    ''' Every constant is a field name string. Id maps to "Num_Doc", the same key string that every
    ''' entity class in this namespace uses for its Id.
    ''' </summary>
    Public Class FieldNames
        Public Const Id = "Num_Doc"
        Public Const FechaInicial = "fha301"
        Public Const D1 = "txt302"
        Public Const D2 = "txt303"
        Public Const VacAlantadas = "txt304"
        Public Const ClavedeTrabajador = "cve179"
        Public Const Duracion = "num131"
        Public Const Prima = "num132"
    End Class
End Class
End Namespace
