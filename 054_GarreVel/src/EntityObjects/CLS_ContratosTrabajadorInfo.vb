' Holds one record with a worker key and name parts, a contract key and Descripcion, a start date,
' a duration, an end date, and the values InicialSub and DescTipo. Each property just stores what
' it is given. FinContrato is not derived from FechaInicial and Duracion, so callers must keep
' those three consistent themselves. FieldNames lists the column key for every property under the
' property's own name.
Namespace EntityObjects
Public Class CLS_ContratosTrabajadorInfo

    Private _Id As Integer
    Private _ClaveTrabajador As String
    Private _Paterno As String
    Private _Materno As String
    Private _Nombre As String
    Private _ClaveContrato As String
    Private _Descripcion As String
    ''' <summary>
    ''' Unset Date fields read back as Date.MinValue and unset Double fields as 0, so a
    ''' default-constructed instance has a Duracion of zero rather than a missing one.
    ''' </summary>
    Private _FechaInicial As Date
    ''' <summary>
    ''' Duracion is a Double, so a fractional value such as 1.5 is kept as given, and this class
    ''' fixes no unit for it.
    ''' </summary>
    Private _Duracion As Double
    Private _FinContrato As Date
    ''' <summary>
    ''' InicialSub and DescTipo are stored separately, and setting one never updates the other.
    ''' </summary>
    Private _InicialSub As String
    Private _DescTipo As String

    Public Property Id As Integer
        Get
            Return _Id 
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property

    Public Property ClaveTrabajador As String
        Get
            Return _ClaveTrabajador 
        End Get
        Set(ByVal value As String)
            _ClaveTrabajador = value
        End Set
    End Property

    Public Property Paterno As String
        Get
            Return _Paterno 
        End Get
        Set(ByVal value As String)
            _Paterno = value
        End Set
    End Property

    Public Property Materno As String
        Get
            Return _Materno 
        End Get
        Set(ByVal value As String)
            _Materno = value
        End Set
    End Property

    Public Property Nombre As String
        Get
            Return _Nombre 
        End Get
        Set(ByVal value As String)
            _Nombre = value
        End Set
    End Property

    Public Property ClaveContrato As String
        Get
            Return _ClaveContrato 
        End Get
        Set(ByVal value As String)
            _ClaveContrato = value
        End Set
    End Property

    Public Property Descripcion As String
        Get
            Return _Descripcion 
        End Get
        Set(ByVal value As String)
            _Descripcion = value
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

    Public Property Duracion As Double
        Get
            Return _Duracion 
        End Get
        Set(ByVal value As Double)
            _Duracion = value
        End Set
    End Property

    Public Property FinContrato As Date
        Get
            Return _FinContrato 
        End Get
        Set(ByVal value As Date)
            _FinContrato = value
        End Set
    End Property

    Public Property InicialSub As String
        Get
            Return _InicialSub 
        End Get
        Set(ByVal value As String)
            _InicialSub = value
        End Set
    End Property

    Public Property DescTipo As String
        Get
            Return _DescTipo 
        End Get
        Set(ByVal value As String)
            _DescTipo = value
        End Set
    End Property

    Public Class FieldNames

        ''' <summary>
        ''' Most classes here use the same "Num_Doc" key text for Id, so the key alone does not say
        ''' which entity a value belongs to.
        ''' </summary>
        Public Const Id As String = "Num_Doc"
        Public Const ClaveTrabajador As String = "cve207"
        Public Const Paterno As String = "txt385"
        Public Const Materno As String = "txt386"
        Public Const Nombre As String = "txt387"
        Public Const ClaveContrato As String = "cve201"
        Public Const Descripcion As String = "txt376"
        Public Const FechaInicial As String = "fha377"
        Public Const Duracion As String = "num186"
        Public Const FinContrato As String = "fha378"
        ''' <summary>
        ''' InicialSub has a cve-prefixed key while DescTipo's key is txt-prefixed, the same pattern
        ''' as ClaveContrato and Descripcion above.
        ''' </summary>
        Public Const InicialSub As String = "cve204"
        Public Const DescTipo As String = "txt381"

    End Class

End Class
End Namespace
