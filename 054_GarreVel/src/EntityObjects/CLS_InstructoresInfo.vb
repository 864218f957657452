' Holds one instructor as flat properties, each paired by name with a column in the nested
' FieldNames class, plus a Detalle list of CLS_InstructoresDETInfo rows. The detail class exposes
' the columns txt45 and cve54 as its own properties, and these are the same columns that back
' Descripcion and Clave here. Nothing is validated or defaulted: Id and Tarifa start at 0, and the
' strings and Detalle start at Nothing.
Imports GarreVel.EntityObjects

Namespace EntityObjects
''' <summary>
''' One instructor record with contact data, academic level, registration, type and Tarifa. Its
''' detail rows are in Detalle.
''' </summary>
Public Class CLS_InstructoresInfo

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Tarifa is the only field here mapped to a num column. Apart from Id, every other field maps
    ''' to a txt or cve column.
    ''' </summary>
    Public Class FieldNames
        ' Campos Generales 
        Public Const Id As String = "Num_Doc"
        ' Diferentes Campos
        Public Const Descripcion As String = "txt45"
        Public Const Direccion As String = "txt46"
        Public Const Telefono As String = "txt47"
        Public Const NivelAcademico As String = "txt48"
        Public Const RegistroSTYPS As String = "txt49"
        ''' <summary>
        ''' Clave (cve54) and Tipo (cve55) are stored as free strings, and no set of allowed keys is
        ''' checked here.
        ''' </summary>
        Public Const Clave As String = "cve54"
        Public Const Tipo As String = "cve55"
        Public Const Tarifa As String = "num46"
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
    ''' Descripcion is backed by column txt45, which the detail class exposes as a property under
    ''' that raw name.
    ''' </summary>
    Private _Descripcion As String
    Public Property Descripcion() As String
        Get
            Return _Descripcion
        End Get
        Set(ByVal Value As String)
            _Descripcion = Value
        End Set
    End Property

    Private _Direccion As String
    Public Property Direccion() As String
        Get
            Return _Direccion
        End Get
        Set(ByVal Value As String)
            _Direccion = Value
        End Set
    End Property

    Private _Telefono As String
    Public Property Telefono() As String
        Get
            Return _Telefono
        End Get
        Set(ByVal Value As String)
            _Telefono = Value
        End Set
    End Property

    Private _NivelAcademico As String
    Public Property NivelAcademico() As String
        Get
            Return _NivelAcademico
        End Get
        Set(ByVal Value As String)
            _NivelAcademico = Value
        End Set
    End Property

    Private _RegistroSTYPS As String
    Public Property RegistroSTYPS() As String
        Get
            Return _RegistroSTYPS
        End Get
        Set(ByVal Value As String)
            _RegistroSTYPS = Value
        End Set
    End Property

    Private _Clave As String
    Public Property Clave() As String
        Get
            Return _Clave
        End Get
        Set(ByVal Value As String)
            _Clave = Value
        End Set
    End Property

    Private _Tipo As String
    Public Property Tipo() As String
        Get
            Return _Tipo
        End Get
        Set(ByVal Value As String)
            _Tipo = Value
        End Set
    End Property

    ''' <summary>
    ''' Tarifa is a Double, so amounts are binary floating point and may not hold exact decimal
    ''' cents.
    ''' </summary>
    Private _Tarifa As Double
    Public Property Tarifa() As Double
        Get
            Return _Tarifa
        End Get
        Set(ByVal Value As Double)
            _Tarifa = Value
        End Set
    End Property

    ''' <summary>
    ''' Detalle is Nothing until a list is assigned, and FieldNames has no column for it.
    ''' </summary>
    Private _Detalle As List(Of CLS_InstructoresDETInfo)
    ''' <summary>
    ''' The getter returns the same list object that was assigned, so adding rows to the returned
    ''' list changes this instructor's details.
    ''' </summary>
    Public Property Detalle() As List(Of CLS_InstructoresDETInfo)
        Get
            Return _Detalle
        End Get
        Set(ByVal Value As List(Of CLS_InstructoresDETInfo))
            _Detalle = Value
        End Set
    End Property
End Class
End Namespace
