' Holds one header record as a plain data object. It stores a worker's name parts (Paterno,
' Materno, Nombre) and ClaveTrabajador, a start and an end date, a folio, type, classification, a
' Double Duracion, a note, and a Detalle list of CLS_IncapacidadesDETInfo rows. Each property is a
' get/set pair over a private field with no checks or derived values, so whatever a caller assigns
' is read back unchanged. The nested FieldNames class pairs each property with a string key, but
' the class itself never reads those keys.
Namespace EntityObjects
Public Class CLS_IncapacidadesInfo
    ''' <summary>
    ''' The constructor sets nothing, so the strings and Detalle start as Nothing, both dates as
    ''' Date.MinValue and Duracion as 0 until a caller assigns them.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Key prefixes line up with the property types here: the fha keys back Date properties, the
    ''' num key backs the Double Duracion, and the txt and cve keys back Strings.
    ''' </summary>
    Public Class FieldNames
        ' Campos Generales 
        Public Const Id As String = "Num_Doc"
        ' Diferentes Campos
        Public Const Paterno As String = "txt197"
        Public Const Materno As String = "txt198"
        Public Const Nombre As String = "txt199"
        Public Const FechaInicio As String = "fha200"
        Public Const FolioIncapacidad As String = "txt201"
        Public Const Nota As String = "txt202"
        Public Const ClaveTrabajador As String = "cve149"

        Public Const TipoIncapacidad As String = "cve150"
        Public Const Clasificacion As String = "cve151"
        Public Const Duracion As String = "num107"
        Public Const FechaFinal As String = "fha325"

    End Class
    ''' <summary>
    ''' Id is an Integer stored under the Num_Doc key; it is not checked for zero or duplicates
    ''' here.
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
    Private _Paterno As String
    Public Property Paterno() As String
        Get
            Return _Paterno
        End Get
        Set(ByVal Value As String)
            _Paterno = Value
        End Set
    End Property
    Private _Materno As String
    Public Property Materno() As String
        Get
            Return _Materno
        End Get
        Set(ByVal Value As String)
            _Materno = Value
        End Set
    End Property
    Private _Nombre As String
    Public Property Nombre() As String
        Get
            Return _Nombre
        End Get
        Set(ByVal Value As String)
            _Nombre = Value
        End Set
    End Property
    Private _FechaInicio As Date
    Public Property FechaInicio() As Date
        Get
            Return _FechaInicio
        End Get
        Set(ByVal Value As Date)
            _FechaInicio = Value
        End Set
    End Property
    Private _FolioIncapacidad As String
    Public Property FolioIncapacidad() As String
        Get
            Return _FolioIncapacidad
        End Get
        Set(ByVal Value As String)
            _FolioIncapacidad = Value
        End Set
    End Property
    Private _Nota As String
    Public Property Nota() As String
        Get
            Return _Nota
        End Get
        Set(ByVal Value As String)
            _Nota = Value
        End Set
    End Property
    Private _ClaveTrabajador As String
    Public Property ClaveTrabajador() As String
        Get
            Return _ClaveTrabajador
        End Get
        Set(ByVal Value As String)
            _ClaveTrabajador = Value
        End Set
    End Property

    Private _TipoIncapacidad As String
    Public Property TipoIncapacidad() As String
        Get
            Return _TipoIncapacidad
        End Get
        Set(ByVal Value As String)
            _TipoIncapacidad = Value
        End Set
    End Property
    Private _Clasificacion As String
    Public Property Clasificacion() As String
        Get
            Return _Clasificacion
        End Get
        Set(ByVal Value As String)
            _Clasificacion = Value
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
    Private _FechaFinal As Date
    ''' <summary>
    ''' FechaFinal is stored as given and is not computed from FechaInicio plus Duracion, so nothing
    ''' here keeps the three values consistent or rejects an end date before the start.
    ''' </summary>
    Public Property FechaFinal() As Date
        Get
            Return _FechaFinal
        End Get
        Set(ByVal Value As Date)
            _FechaFinal = Value
        End Set
    End Property
    ''' <summary>
    ''' Detalle is never created in this class, so it stays Nothing until a caller assigns a list,
    ''' and calling Add on it before then throws a NullReferenceException.
    ''' </summary>
    Private _Detalle As List(Of CLS_IncapacidadesDETInfo)
    Public Property Detalle() As List(Of CLS_IncapacidadesDETInfo)
        Get
            Return _Detalle
        End Get
        Set(ByVal Value As List(Of CLS_IncapacidadesDETInfo))
            _Detalle = Value
        End Set
    End Property
End Class
End Namespace
