''' <summary>
''' Holds one record's settings as plain properties: a key, a description, a day count, four dates,
''' an integer accumulation value, several Boolean flags and a status text. The dates start at
''' Date.MinValue and the flags start False. Nothing here enforces order between the dates or any
''' link between the flags. The one conversion is TipoNomina, which keeps an integer as text
''' internally and parses it back on every read. Callers fill the object in any order, but must set
''' TipoNomina before reading it.
''' </summary>
Public Class CLS_PeriodoInfo

    Private m_ID As Integer = 0
    ''' <summary>
    ''' This field is stored as text but is reachable only as an integer through TipoNomina.
    ''' </summary>
    Private m_CLAVE_NOMINA As String = ""
    ''' <summary>
    ''' m_descripcion and m_estatus have no initializer, so Descripcion and Estatus return Nothing
    ''' until they are set.
    ''' </summary>
    Private m_descripcion As String
    Private m_CLAVE_PERIODO As String = ""
    Private m_dias As Integer = 0
    ''' <summary>
    ''' Date.MinValue marks all four dates as not set. No property checks that a start date precedes
    ''' its end date, or how the cut dates relate to the other pair.
    ''' </summary>
    Private m_fecha_inicial As Date = Date.MinValue
    Private m_fecha_final As Date = Date.MinValue
    Private m_corte_inicial As Date = Date.MinValue
    Private m_corte_final As Date = Date.MinValue
    Private m_estatus As String
    ''' <summary>
    ''' Each start/end flag pair is set independently, so both, one or neither can be True at once.
    ''' </summary>
    Private m_anio_inicio As Boolean = False
    Private m_anio_fin As Boolean = False
    Private m_mes_inicio As Boolean = False
    Private m_mes_fin As Boolean = False
    Private m_bimestre_inicio As Boolean = False
    Private m_bimestre_fin As Boolean = False
    ''' <summary>
    ''' MesAcumula accepts any integer; no range check is applied.
    ''' </summary>
    Private m_mes_acumula As Integer = 0
    Private m_is_especial1 As Boolean = False
    Private m_is_especial2 As Boolean = False
    Private m_is_aguinaldo As Boolean = False
    Private m_is_fondoAhorro As Boolean = False
    Private m_is_ptu As Boolean = False

    Public Property Id() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal Value As Integer)
            m_ID = Value
        End Set
    End Property

    Public Property Clave() As String
        Get
            Return m_CLAVE_PERIODO
        End Get
        Set(ByVal Value As String)
            m_CLAVE_PERIODO = Value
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

    Public Property FechaInicial() As Date
        Get
            Return m_fecha_inicial
        End Get
        Set(ByVal Value As Date)
            m_fecha_inicial = Value
        End Set
    End Property

    Public Property FechaFinal() As Date
        Get
            Return m_fecha_final
        End Get
        Set(ByVal Value As Date)
            m_fecha_final = Value
        End Set
    End Property

    Public Property FechaCorteInicial() As Date
        Get
            Return m_corte_inicial
        End Get
        Set(ByVal Value As Date)
            m_corte_inicial = Value
        End Set
    End Property

    Public Property FechaCorteFinal() As Date
        Get
            Return m_corte_final
        End Get
        Set(ByVal Value As Date)
            m_corte_final = Value
        End Set
    End Property

    Public Property Dias() As Integer
        Get
            Return m_dias
        End Get
        Set(ByVal Value As Integer)
            m_dias = Value
        End Set
    End Property

    'Booleanos
    Public Property IsAnioInicio() As Boolean
        Get
            Return m_anio_inicio
        End Get
        Set(ByVal Value As Boolean)
            m_anio_inicio = Value
        End Set
    End Property

    Public Property IsAnioFin() As Boolean
        Get
            Return m_anio_fin
        End Get
        Set(ByVal Value As Boolean)
            m_anio_fin = Value
        End Set
    End Property

    Public Property IsMesInicio() As Boolean
        Get
            Return m_mes_inicio
        End Get
        Set(ByVal Value As Boolean)
            m_mes_inicio = Value
        End Set
    End Property

    Public Property IsMesFin() As Boolean
        Get
            Return m_mes_fin
        End Get
        Set(ByVal Value As Boolean)
            m_mes_fin = Value
        End Set
    End Property

    Public Property IsBimestreInicio() As Boolean
        Get
            Return m_bimestre_inicio
        End Get
        Set(ByVal Value As Boolean)
            m_bimestre_inicio = Value
        End Set
    End Property

    Public Property IsBimestreFin() As Boolean
        Get
            Return m_bimestre_fin
        End Get
        Set(ByVal Value As Boolean)
            m_bimestre_fin = Value
        End Set
    End Property

    Public Property MesAcumula() As Integer
        Get
            Return m_mes_acumula
        End Get
        Set(ByVal Value As Integer)
            m_mes_acumula = Value
        End Set
    End Property


    Public Property TipoNomina() As Integer
        Get
            ' CInt parses the stored text on each read. After TipoNomina = 3 the field holds "3"
            ' and reads back 3. Before any set, the field holds empty text, and the conversion
            ' throws InvalidCastException.
            Return CInt(m_CLAVE_NOMINA)
        End Get
        Set(ByVal Value As Integer)
            ' CStr makes the integer into text. This keeps the field in a form that the getter's
            ' CInt can read back, including negative values such as -2 stored as "-2".
            m_CLAVE_NOMINA = CStr(Value)
        End Set
    End Property

    Public Property IsEspecial() As Boolean
        Get
            ' IsEspecial is backed by m_is_especial1; IsEspecial2 uses the separate
            ' m_is_especial2.
            Return m_is_especial1
        End Get
        Set(ByVal Value As Boolean)
            m_is_especial1 = Value
        End Set
    End Property
    Public Property IsEspecial2() As Boolean
        Get
            Return m_is_especial2
        End Get
        Set(ByVal Value As Boolean)
            m_is_especial2 = Value
        End Set
    End Property
    Public Property IsAguinaldo() As Boolean
        Get
            Return m_is_aguinaldo
        End Get
        Set(ByVal Value As Boolean)
            m_is_aguinaldo = Value
        End Set
    End Property
    Public Property IsFondoAhorro() As Boolean
        Get
            Return m_is_fondoAhorro
        End Get
        Set(ByVal Value As Boolean)
            m_is_fondoAhorro = Value
        End Set
    End Property
    Public Property IsPtu() As Boolean
        Get
            Return m_is_ptu
        End Get
        Set(ByVal Value As Boolean)
            m_is_ptu = Value
        End Set
    End Property
    ''' <summary>
    ''' Estatus is free text with no allowed set of values checked here.
    ''' </summary>
    Public Property Estatus() As String
        Get
            Return m_estatus
        End Get
        Set(ByVal value As String)
            m_estatus = value
        End Set
    End Property

End Class
