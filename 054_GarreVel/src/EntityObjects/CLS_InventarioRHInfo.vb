' Carries one worker's record as a plain data object. It holds a worker key, three name parts, and
' five Double values named Generales, Familiares, Escolaridad, Idiomas and Conocimientos. Each
' property is a get/set pair over a private field with no checks, so any Double, including a
' negative or NaN, is stored as given. FieldNames pairs each property with a string key, and
' nothing in the class uses the keys itself.
Namespace EntityObjects
Public Class CLS_InventarioRHInfo
    ''' <summary>
    ''' The constructor sets nothing, so the strings start as Nothing and the five Doubles as 0, and
    ''' an unset value cannot be told apart from an explicit zero.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' The key numbers do not follow property order: Idiomas has the lowest num key and Familiares
    ''' the highest. Look each key up here rather than deriving it from its neighbours.
    ''' </summary>
    Public Class FieldNames
        ' Campos Generales 
        Public Const Id As String = "Num_Doc"
        ' Diferentes Campos
        Public Const ClaveDeTrabajador as string = "cve200"
        Public Const Paterno as string = "txt372"
        Public Const Materno as string = "txt373"
        Public Const Nombre as string = "txt374"
        Public Const Generales as string = "num184"
        Public Const Familiares as string = "num185"
        Public Const Escolaridad as string = "num183"
        Public Const Idiomas as string = "num181"
        Public Const Conocimientos as string = "num182"

    End Class

    Private _Id As Integer
    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal Value As Integer)
            _Id = Value
        End Set
    End Property
    ''' <summary>
    ''' ClaveDeTrabajador is held as a String, so leading zeros or letters in the worker key survive
    ''' unchanged.
    ''' </summary>
    Private _ClaveDeTrabajador As String
    Public Property ClaveDeTrabajador() As String
        Get
            Return _ClaveDeTrabajador
        End Get
        Set(ByVal Value As String)
            _ClaveDeTrabajador = Value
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
    Private _Generales As Double
    Public Property Generales() As Double
        Get
            Return _Generales
        End Get
        Set(ByVal Value As Double)
            _Generales = Value
        End Set
    End Property
    Private _Familiares As Double
    Public Property Familiares() As Double
        Get
            Return _Familiares
        End Get
        Set(ByVal Value As Double)
            _Familiares = Value
        End Set
    End Property
    Private _Escolaridad As Double
    Public Property Escolaridad() As Double
        Get
            Return _Escolaridad
        End Get
        Set(ByVal Value As Double)
            _Escolaridad = Value
        End Set
    End Property
    Private _Idiomas As Double
    Public Property Idiomas() As Double
        Get
            Return _Idiomas
        End Get
        Set(ByVal Value As Double)
            _Idiomas = Value
        End Set
    End Property
    Private _Conocimientos As Double
    Public Property Conocimientos() As Double
        Get
            Return _Conocimientos
        End Get
        Set(ByVal Value As Double)
            _Conocimientos = Value
        End Set
    End Property
End Class
End Namespace
