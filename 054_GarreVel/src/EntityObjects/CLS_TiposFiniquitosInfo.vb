' Holds one record as an Int32 key, two strings and eight Double values, each a plain get/set over
' a private field, with nested constants giving the field name that pairs with each property.
' Nothing validates or derives any value, so whatever fills the object decides its contents.
Namespace EntityObjects
Public Class CLS_TiposFiniquitosInfo

#Region " Field Names "
    ''' <summary>
    ''' One constant per property, with the same name and in the same order; keep the two paired
    ''' when a property is added or renamed.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const ClavedeFiniquito As String = "cve331"
        Public Const Descripcion As String = "txt546"
        Public Const DiasFijos As String = "num317"
        Public Const MesesFijos As String = "num318"
        Public Const ImporteFijo As String = "num319"
        Public Const PrimadeAntiguedad As String = "num320"
        Public Const DiasVar As String = "num321"
        Public Const MesesVar As String = "num322"
        Public Const ImporteVar As String = "num323"
    End Class
#End Region

#Region " Propiedades "
    ''' <summary>
    ''' Id is Int32, so a new instance reads 0 until it is set, and that cannot be told apart from a
    ''' stored key of 0.
    ''' </summary>
    Private _Id As Int32
    Public Property Id() As Int32
        Get
            Return (_Id)
        End Get
        Set(ByVal Value As Int32)
            _Id = Value
        End Set
    End Property

    ''' <summary>
    ''' String properties start as Nothing rather than an empty string, so readers must check for
    ''' Nothing before calling string methods on them.
    ''' </summary>
    Private _ClavedeFiniquito As String
    Public Property ClavedeFiniquito() As String
        Get
            Return (_ClavedeFiniquito)
        End Get
        Set(ByVal Value As String)
            _ClavedeFiniquito = Value
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion() As String
        Get
            Return (_Descripcion)
        End Get
        Set(ByVal Value As String)
            _Descripcion = Value
        End Set
    End Property

    ''' <summary>
    ''' The Double values default to 0.0, so an amount never assigned and one assigned 0 look the
    ''' same; for example, DiasFijos reads 0 on a fresh object.
    ''' </summary>
    Private _DiasFijos As Double
    Public Property DiasFijos() As Double
        Get
            Return (_DiasFijos)
        End Get
        Set(ByVal Value As Double)
            _DiasFijos = Value
        End Set
    End Property

    Private _MesesFijos As Double
    Public Property MesesFijos() As Double
        Get
            Return (_MesesFijos)
        End Get
        Set(ByVal Value As Double)
            _MesesFijos = Value
        End Set
    End Property

    Private _ImporteFijo As Double
    Public Property ImporteFijo() As Double
        Get
            Return (_ImporteFijo)
        End Get
        Set(ByVal Value As Double)
            _ImporteFijo = Value
        End Set
    End Property

    Private _PrimadeAntiguedad As Double
    Public Property PrimadeAntiguedad() As Double
        Get
            Return (_PrimadeAntiguedad)
        End Get
        Set(ByVal Value As Double)
            _PrimadeAntiguedad = Value
        End Set
    End Property

    ''' <summary>
    ''' DiasVar, MesesVar and ImporteVar are kept apart from DiasFijos, MesesFijos and ImporteFijo;
    ''' nothing here links, compares or sums the two sets.
    ''' </summary>
    Private _DiasVar As Double
    Public Property DiasVar() As Double
        Get
            Return (_DiasVar)
        End Get
        Set(ByVal Value As Double)
            _DiasVar = Value
        End Set
    End Property

    Private _MesesVar As Double
    Public Property MesesVar() As Double
        Get
            Return (_MesesVar)
        End Get
        Set(ByVal Value As Double)
            _MesesVar = Value
        End Set
    End Property

    Private _ImporteVar As Double
    Public Property ImporteVar() As Double
        Get
            Return (_ImporteVar)
        End Get
        Set(ByVal Value As Double)
            _ImporteVar = Value
        End Set
    End Property

#End Region

#Region " Relaciones "
#End Region

#Region " Tipos Detalle Integración "
#End Region


End Class
End Namespace
