''' <summary>
''' Holds one record as a mutable property bag: integer ids and a sequence number, string keys, a
''' date with a separate free-text time, a type code and a Boolean flag. No property validates,
''' converts or links its value to another; each getter returns exactly what the matching setter
''' stored. The fields m_fechaOrigen and m_CLAVE_TurnoORIGEN have no property, so nothing outside
''' the class can read or set them. Callers fill the object field by field in any order.
''' </summary>
Public Class CLS_ChecadaInfo

    Private m_ID As Integer = 0
    Private m_CLAVE_TRABAJADOR As String = ""
    ''' <summary>
    ''' Unlike the other string fields, this one has no initializer, so ClaveEmpresa returns Nothing
    ''' until it is set, while the other string properties start as empty text.
    ''' </summary>
    Private m_CLAVE_EMPRESA As String
    ''' <summary>
    ''' Date.MinValue is the "not set" value for Fecha; test against it rather than Nothing, because
    ''' a DateTime can never be null.
    ''' </summary>
    Private m_fecha As DateTime = Date.MinValue
    Private m_fechaOrigen As DateTime = Date.MinValue
    ''' <summary>
    ''' The time is kept as text apart from Fecha, so nothing here checks its format or keeps it in
    ''' step with the time part of Fecha.
    ''' </summary>
    Private m_hora As String = ""
    Private m_tipo As Integer = 0
    Private m_CLAVE_LECTOR As String = ""
    Private m_CLAVE_TURNO As String = ""
    Private m_CLAVE_TurnoORIGEN As String = ""
    Private m_autoriza As String = ""
    Private m_descripcion As String = ""
    Private m_secuencia As Integer = 0
    ''' <summary>
    ''' These three fields have no initializer and start at the type defaults: False for m_isRetardo
    ''' and 0 for m_OrigenSal and m_idUltEntrada.
    ''' </summary>
    Private m_isRetardo As Boolean
    Private m_OrigenSal As Integer
    Private m_idUltEntrada As Integer

    Public Property IdUltEntrada() As Integer
        Get
            Return m_idUltEntrada
        End Get
        Set(ByVal value As Integer)
            m_idUltEntrada = value
        End Set
    End Property

    Public Property OrigenSal() As Integer
        Get
            Return m_OrigenSal
        End Get
        Set(ByVal value As Integer)
            m_OrigenSal = value
        End Set
    End Property

    Public Property Id() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal Value As Integer)
            m_ID = Value
        End Set
    End Property

    Public Property ClaveTrabajador() As String
        Get
            Return m_CLAVE_TRABAJADOR
        End Get
        Set(ByVal Value As String)
            m_CLAVE_TRABAJADOR = Value
        End Set
    End Property

    Public Property ClaveEmpresa() As String
        Get
            Return m_CLAVE_EMPRESA
        End Get
        Set(ByVal value As String)
            m_CLAVE_EMPRESA = value
        End Set
    End Property

    Public Property Fecha() As DateTime
        Get
            Return m_fecha
        End Get
        Set(ByVal Value As DateTime)
            m_fecha = Value
        End Set
    End Property

    Public Property FechaOrigen() As DateTime
        Get
            Return m_fechaOrigen
        End Get
        Set(ByVal Value As DateTime)
            m_fechaOrigen = Value
        End Set
    End Property

    Public Property Hora() As String
        Get
            Return m_hora
        End Get
        Set(ByVal Value As String)
            m_hora = Value
        End Set
    End Property

    Public Property Tipo() As Integer
        Get
            Return m_tipo
        End Get
        Set(ByVal Value As Integer)
            m_tipo = Value
        End Set
    End Property

    Public Property ClaveLector() As String
        Get
            Return m_CLAVE_LECTOR
        End Get
        Set(ByVal Value As String)
            m_CLAVE_LECTOR = Value
        End Set
    End Property

    Public Property Autoriza() As String
        Get
            Return m_autoriza
        End Get
        Set(ByVal Value As String)
            m_autoriza = Value
        End Set
    End Property

    Public Property Descripcion() As String
        Get
            Return m_descripcion
        End Get
        Set(ByVal Value As String)
            m_descripcion = Value
        End Set
    End Property

    ''' <summary>
    ''' Secuencia is a plain integer; nothing here keeps it unique or ordered across records.
    ''' </summary>
    Public Property Secuencia() As Integer
        Get
            Return m_secuencia
        End Get
        Set(ByVal Value As Integer)
            m_secuencia = Value
        End Set
    End Property

    Public Property ClaveTurno() As String
        Get
            Return m_CLAVE_TURNO
        End Get
        Set(ByVal Value As String)
            m_CLAVE_TURNO = Value
        End Set
    End Property

    Public Property IsRetardo() As Boolean
        Get
            Return m_isRetardo
        End Get
        Set(ByVal Value As Boolean)
            m_isRetardo = Value
        End Set
    End Property

End Class
