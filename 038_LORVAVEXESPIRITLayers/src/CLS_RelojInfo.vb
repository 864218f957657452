''' <summary>
''' Holds one configuration record as plain mutable state, with each Public Property reading or
''' writing exactly one private field. No property validates, converts or triggers anything, so
''' whatever a caller assigns is exactly what later readers get back. No property reads one field to
''' derive another, so the setters can be called in any order. Fields with an initializer start from
''' that value. The rest start from the language defaults: Nothing for String, 0 for the numeric
''' types, False for Boolean and DateTime.MinValue for the DateTime.
''' </summary>
Public Class CLS_RelojInfo
    ''' <summary>
    ''' The fields from m_ID through m_puerto are initialized to 0 or an empty string, so their
    ''' properties return those values on a fresh instance instead of Nothing.
    ''' </summary>
    Private m_ID As Int32 = 0
    Private m_CLAVE_RELOJ As String = ""
    Private m_mensaje As String = ""
    Private m_toleranciaEntrada As Int32 = 0
    Private m_toleranciaRetardo As Int32 = 0
    Private m_retardosFalta As Int32 = 0
    Private m_tiempoEntreChecada As Int32 = 0
    Private m_CLAVE_AUSENTISMO As String = ""
    Private m_CLAVE_RETARDOS As String = ""
    Private m_CLAVE_HRsExtras As String = ""
    Private m_PRIMA_DOMINICAL As String = ""
    Private m_CLAVE_FESTIVO As String = ""
    Private m_CLAVE_OMISION As String = ""
    Private m_CLAVE_INTERFASE As String = ""
    Private m_ID_LECTOR As Int32 = 0
    Private m_ip_lector As String = ""
    Private m_puerto As String = ""
    ''' <summary>
    ''' The four message flags from here to m_msjAniversario default to True, so a new instance
    ''' reports each of those messages as enabled until a caller turns it off.
    ''' </summary>
    Private m_msjPersonal As Boolean = True
    Private m_msjVencimiento As Boolean = True
    Private m_msjCumpleanios As Boolean = True
    Private m_msjAniversario As Boolean = True
    ''' <summary>
    ''' Defaults to 2 and is exposed as VencimientoDiasAnticipo, so a new instance reads 2 until the
    ''' setter is called; the setter stores zero or negative values unchanged.
    ''' </summary>
    Private m_diasAnticipo As Int32 = 2
    ''' <summary>
    ''' From here on most fields have no initializer, so the strings below start as Nothing rather
    ''' than an empty string, and code reading them before any setter runs gets Nothing.
    ''' </summary>
    Private m_HorasCorteDia As Int32
    Private m_DriverLector As Int32
    Private m_DescripcionReloj As String
    Private m_MostrarRegistros As Int32
    Private m_ModeloLector As Int32
    Private m_TomarFecha As Int32
    Private m_EnterAuto As Int32
    Private m_DigitosClave As Integer
    Private m_OrigenSalida As Integer
    ''' <summary>
    ''' Unlike the message flags above, this Boolean has no initializer and starts False.
    ''' </summary>
    Private m_HabilitaConec As Boolean
    Private m_PcReloj As String
    Private m_PcIP As String
    ''' <summary>
    ''' NombreSQL, UsuarioSQL, PassSQL and BaseDatos are independent strings here; the class never
    ''' combines them into anything.
    ''' </summary>
    Private m_NombreSQL As String
    Private m_UsuarioSQL As String
    Private m_PassSQL As String
    Private m_BaseDatos As String
    Private m_ClaveEmpresa As String
    Private m_Reloj_Activo As String
    Private m_Nombre_Pc As String
    Private m_Verifica_Conexcion As String
    Private m_Verifica_Tiempo As String
    Private m_Tiempo_Mensajes As Integer
    Private m_Mensaje_Salida As String
    Private m_msjFestividades As Boolean
    ''' <summary>
    ''' The explicit 0 matches the language default; the setter does not restrict the value, so
    ''' codes outside those listed on the property are stored as given.
    ''' </summary>
    Private m_Origen_Operacion As Integer = 0
    Private m_Transfer_Horas As Integer
    Private m_Transfer_auto As String
    ''' <summary>
    ''' With no initializer this starts as DateTime.MinValue until Horario_Nocturno is assigned.
    ''' </summary>
    Private m_Horario_Nocturno As DateTime

    Public Property Horario_Nocturno() As DateTime
        Get
            Return m_Horario_Nocturno
        End Get
        Set(ByVal Value As DateTime)
            m_Horario_Nocturno = Value
        End Set
    End Property
    Public Property Transfer_auto() As String
        Get
            Return m_Transfer_auto
        End Get
        Set(ByVal Value As String)
            m_Transfer_auto = Value
        End Set
    End Property
    Public Property Transfer_Horas() As Integer
        Get
            Return m_Transfer_Horas
        End Get
        Set(ByVal Value As Integer)
            m_Transfer_Horas = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by m_msjFestividades, which has no initializer, so this flag starts False while the
    ''' other ShowMensaje properties start True.
    ''' </summary>
    Public Property ShowMensajeFestividades() As Boolean
        Get
            Return m_msjFestividades
        End Get
        Set(ByVal Value As Boolean)
            m_msjFestividades = Value
        End Set
    End Property
    Public Property Origen_Operacion() As Integer ' 0 Entrada/salida, 1 entrada, 2 salida
        Get
            Return m_Origen_Operacion
        End Get
        Set(ByVal Value As Integer)
            m_Origen_Operacion = Value
        End Set
    End Property

    Public Property Mensaje_Salida() As String
        Get
            Return m_Mensaje_Salida
        End Get
        Set(ByVal Value As String)
            m_Mensaje_Salida = Value
        End Set
    End Property

    Public Property Tiempo_Mensajes() As Integer
        Get
            Return m_Tiempo_Mensajes
        End Get
        Set(ByVal Value As Integer)
            m_Tiempo_Mensajes = Value
        End Set
    End Property

    Public Property Verifica_Tiempo() As String
        Get
            Return m_Verifica_Tiempo
        End Get
        Set(ByVal Value As String)
            m_Verifica_Tiempo = Value
        End Set
    End Property

    Public Property Verifica_Conexcion() As String
        Get
            Return m_Verifica_Conexcion
        End Get
        Set(ByVal Value As String)
            m_Verifica_Conexcion = Value
        End Set
    End Property

    Public Property OrigenSalida() As Integer
        Get
            Return m_OrigenSalida
        End Get
        Set(ByVal Value As Integer)
            m_OrigenSalida = Value
        End Set
    End Property

    Public Property ClaveEmpresa() As String
        Get
            Return m_ClaveEmpresa
        End Get
        Set(ByVal Value As String)
            m_ClaveEmpresa = Value
        End Set
    End Property

    Public Property BaseDatos() As String
        Get
            Return m_BaseDatos
        End Get
        Set(ByVal Value As String)
            m_BaseDatos = Value
        End Set
    End Property

    Public Property PassSQL() As String
        Get
            Return m_PassSQL
        End Get
        Set(ByVal Value As String)
            m_PassSQL = Value
        End Set
    End Property

    Public Property UsuarioSQL() As String
        Get
            Return m_UsuarioSQL
        End Get
        Set(ByVal Value As String)
            m_UsuarioSQL = Value
        End Set
    End Property

    Public Property NombreSQL() As String
        Get
            Return m_NombreSQL
        End Get
        Set(ByVal Value As String)
            m_NombreSQL = Value
        End Set
    End Property

    Public Property PcIP() As String
        Get
            Return m_PcIP
        End Get
        Set(ByVal Value As String)
            m_PcIP = Value
        End Set
    End Property

    Public Property PcReloj() As String
        Get
            Return m_PcReloj
        End Get
        Set(ByVal Value As String)
            m_PcReloj = Value
        End Set
    End Property
    Public Property HabilitaConec() As Boolean
        Get
            Return m_HabilitaConec
        End Get
        Set(ByVal Value As Boolean)
            m_HabilitaConec = Value
        End Set
    End Property
    Public Property DigitosClave() As Integer
        Get
            Return m_DigitosClave
        End Get
        Set(ByVal Value As Integer)
            m_DigitosClave = Value
        End Set
    End Property
    Public Property EnterAuto() As Integer
        Get
            Return m_EnterAuto
        End Get
        Set(ByVal Value As Integer)
            m_EnterAuto = Value
        End Set
    End Property

    Public Property ModeloLector() As Integer
        Get
            Return m_ModeloLector
        End Get
        Set(ByVal Value As Integer)
            m_ModeloLector = Value
        End Set
    End Property

    Public Property TomarFecha() As Integer
        Get
            Return m_TomarFecha
        End Get
        Set(ByVal Value As Integer)
            m_TomarFecha = Value
        End Set
    End Property

    Public Property DriverLector() As Integer
        Get
            Return m_DriverLector
        End Get
        Set(ByVal Value As Integer)
            m_DriverLector = Value
        End Set
    End Property

    Public Property MostrarRegistros() As Integer
        Get
            Return m_MostrarRegistros
        End Get
        Set(ByVal Value As Integer)
            m_MostrarRegistros = Value
        End Set
    End Property

    Public Property HorasCorteDia() As Integer
        Get
            Return m_HorasCorteDia
        End Get
        Set(ByVal Value As Integer)
            m_HorasCorteDia = Value
        End Set
    End Property

    ''' <summary>
    ''' Id is a simple pass-through, and nothing in the class ties it to IdLector or any other
    ''' field.
    ''' </summary>
    Public Property Id() As Int32
        Get
            Return m_ID
        End Get
        Set(ByVal Value As Int32)
            m_ID = Value
        End Set
    End Property
    ''' <summary>
    ''' Clave reads and writes m_CLAVE_RELOJ; the property and field names differ, so trace uses by
    ''' the property name.
    ''' </summary>
    Public Property Clave() As String
        Get
            Return m_CLAVE_RELOJ
        End Get
        Set(ByVal Value As String)
            m_CLAVE_RELOJ = Value
        End Set
    End Property

    Public Property DescripcionReloj() As String
        Get
            Return m_DescripcionReloj
        End Get
        Set(ByVal Value As String)
            m_DescripcionReloj = Value
        End Set
    End Property

    ''' <summary>
    ''' Mensaje maps to m_mensaje, which starts as an empty string. It is separate from
    ''' Mensaje_Salida, whose field starts as Nothing.
    ''' </summary>
    Public Property Mensaje() As String
        Get
            Return m_mensaje
        End Get
        Set(ByVal value As String)
            m_mensaje = value
        End Set
    End Property
    ''' <summary>
    ''' Backed by m_msjVencimiento, which defaults to True.
    ''' </summary>
    Public Property ShowMensajeVencimiento() As Boolean
        Get
            Return m_msjVencimiento
        End Get
        Set(ByVal Value As Boolean)
            m_msjVencimiento = Value
        End Set
    End Property

    ''' <summary>
    ''' ToleranciaEntrada, ToleranciaRetardo, RetardosFalta and TiempoEntreChecada are stored as
    ''' plain integers, with no unit conversion or range check applied here.
    ''' </summary>
    Public Property ToleranciaEntrada() As Int32
        Get
            Return m_toleranciaEntrada
        End Get
        Set(ByVal value As Int32)
            m_toleranciaEntrada = value
        End Set
    End Property

    Public Property ToleranciaRetardo() As Int32
        Get
            Return m_toleranciaRetardo
        End Get
        Set(ByVal value As Int32)
            m_toleranciaRetardo = value
        End Set
    End Property
    Public Property RetardosFalta() As Int32
        Get
            Return m_retardosFalta
        End Get
        Set(ByVal value As Int32)
            m_retardosFalta = value
        End Set
    End Property
    Public Property TiempoEntreChecada() As Int32
        Get
            Return m_tiempoEntreChecada
        End Get
        Set(ByVal value As Int32)
            m_tiempoEntreChecada = value
        End Set
    End Property
    Public Property ClaveAusentismos() As String
        Get
            Return m_CLAVE_AUSENTISMO
        End Get
        Set(ByVal value As String)
            m_CLAVE_AUSENTISMO = value
        End Set
    End Property
    Public Property ClaveRetardos() As String
        Get
            Return m_CLAVE_RETARDOS
        End Get
        Set(ByVal value As String)
            m_CLAVE_RETARDOS = value
        End Set
    End Property
    Public Property ClaveHorasExtras() As String
        Get
            Return m_CLAVE_HRsExtras
        End Get
        Set(ByVal value As String)
            m_CLAVE_HRsExtras = value
        End Set
    End Property
    ''' <summary>
    ''' ClavePrimaDominical maps to m_PRIMA_DOMINICAL, whose name lacks the CLAVE_ prefix the
    ''' neighbouring fields carry.
    ''' </summary>
    Public Property ClavePrimaDominical() As String
        Get
            Return m_PRIMA_DOMINICAL
        End Get
        Set(ByVal value As String)
            m_PRIMA_DOMINICAL = value
        End Set
    End Property
    Public Property ClaveFestivo() As String
        Get
            Return m_CLAVE_FESTIVO
        End Get
        Set(ByVal value As String)
            m_CLAVE_FESTIVO = value
        End Set
    End Property
    Public Property ClaveOmision() As String
        Get
            Return m_CLAVE_OMISION
        End Get
        Set(ByVal value As String)
            m_CLAVE_OMISION = value
        End Set
    End Property
    ''' <summary>
    ''' Interfase reads and writes m_CLAVE_INTERFASE.
    ''' </summary>
    Public Property Interfase() As String
        Get
            Return m_CLAVE_INTERFASE
        End Get
        Set(ByVal value As String)
            m_CLAVE_INTERFASE = value
        End Set
    End Property
    Public Property IdLector() As Int32
        Get
            Return m_ID_LECTOR
        End Get
        Set(ByVal value As Int32)
            m_ID_LECTOR = value
        End Set
    End Property
    ''' <summary>
    ''' Ip maps to m_ip_lector; the text is returned as assigned with no parsing or format check.
    ''' </summary>
    Public Property Ip() As String
        Get
            Return m_ip_lector
        End Get
        Set(ByVal value As String)
            m_ip_lector = value
        End Set
    End Property
    ''' <summary>
    ''' Puerto is a String, not a number, so it starts as an empty string and any numeric parsing is
    ''' left to the reader.
    ''' </summary>
    Public Property Puerto() As String
        Get
            Return m_puerto
        End Get
        Set(ByVal value As String)
            m_puerto = value
        End Set
    End Property
    ''' <summary>
    ''' Reloj_Activo is a String rather than a Boolean, so the class does not read it as true or
    ''' false and returns whatever text was stored.
    ''' </summary>
    Public Property Reloj_Activo() As String
        Get
            Return m_Reloj_Activo
        End Get
        Set(ByVal Value As String)
            m_Reloj_Activo = Value
        End Set
    End Property

    Public Property Nombre_Pc() As String
        Get
            Return m_Nombre_Pc
        End Get
        Set(ByVal Value As String)
            m_Nombre_Pc = Value
        End Set
    End Property
    ''' <summary>
    ''' ShowMensajePersonal, ShowMensajeCumpleanios and ShowMensajeAniversario all start True from
    ''' their field initializers.
    ''' </summary>
    Public Property ShowMensajePersonal() As Boolean
        Get
            Return m_msjPersonal
        End Get
        Set(ByVal Value As Boolean)
            m_msjPersonal = Value
        End Set
    End Property
    Public Property ShowMensajeCumpleanios() As Boolean
        Get
            Return m_msjCumpleanios
        End Get
        Set(ByVal Value As Boolean)
            m_msjCumpleanios = Value
        End Set
    End Property
    Public Property ShowMensajeAniversario() As Boolean
        Get
            Return m_msjAniversario
        End Get
        Set(ByVal Value As Boolean)
            m_msjAniversario = Value
        End Set
    End Property
    ''' <summary>
    ''' VencimientoDiasAnticipo returns m_diasAnticipo: 2 on a new instance, otherwise the last
    ''' value assigned.
    ''' </summary>
    Public Property VencimientoDiasAnticipo() As Int32
        Get
            Return m_diasAnticipo
        End Get
        Set(ByVal Value As Int32)
            m_diasAnticipo = Value
        End Set
    End Property
End Class
