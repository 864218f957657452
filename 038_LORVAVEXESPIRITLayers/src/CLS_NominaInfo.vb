''' <summary>
''' One payroll amount for a worker and a concept.
''' </summary>
Public Class CLS_NominaInfo

    ''' <summary>
    ''' Every field starts at zero or empty text, so a new instance reads as a blank record with no
    ''' worker or concept key until its setters are called.
    ''' </summary>
    Private m_ID As Integer = 0
    ''' <summary>
    ''' The key setters store whatever they are given, so assigning Nothing replaces the empty-text
    ''' default, and readers must then handle Nothing.
    ''' </summary>
    Private m_CLAVE_TRABAJADOR As String = ""
    Private m_CLAVE_CONCEPTO As String = ""
    ''' <summary>
    ''' The four Cap amounts are held separately, and no getter or setter adds them up, so changing
    ''' any of them leaves m_total as it was.
    ''' </summary>
    Private m_cap1 As Double = 0.0
    Private m_cap2 As Double = 0.0
    Private m_cap3 As Double = 0.0
    Private m_cap4 As Double = 0.0
    ''' <summary>
    ''' Total, Exento and Gravado are each stored on their own. For example, setting Exento to 30
    ''' and Gravado to 70 leaves Total at whatever was last assigned, not 100, so callers must keep
    ''' the three consistent.
    ''' </summary>
    Private m_total As Double = 0.0
    Private m_exento As Double = 0.0
    Private m_gravado As Double = 0.0
    Private m_saldo As Double = 0.0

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
    Public Property ClaveConcepto() As String
        Get
            Return m_CLAVE_CONCEPTO
        End Get
        Set(ByVal Value As String)
            m_CLAVE_CONCEPTO = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike CLS_ConceptoInfo, amounts here are stored exactly as given, with no rounding. Copying
    ''' them into CLS_ConceptoInfo rounds them to two decimals.
    ''' </summary>
    Public Property Cap1() As Double
        Get
            Return m_cap1
        End Get
        Set(ByVal Value As Double)
            m_cap1 = Value
        End Set
    End Property

    Public Property Cap2() As Double
        Get
            Return m_cap2
        End Get
        Set(ByVal Value As Double)
            m_cap2 = Value
        End Set
    End Property

    Public Property Cap3() As Double
        Get
            Return m_cap3
        End Get
        Set(ByVal Value As Double)
            m_cap3 = Value
        End Set
    End Property

    Public Property Cap4() As Double
        Get
            Return m_cap4
        End Get
        Set(ByVal Value As Double)
            m_cap4 = Value
        End Set
    End Property

    Public Property Total() As Double
        Get
            Return m_total
        End Get
        Set(ByVal Value As Double)
            m_total = Value
        End Set
    End Property

    Public Property Exento() As Double
        Get
            Return m_exento
        End Get
        Set(ByVal Value As Double)
            m_exento = Value
        End Set
    End Property

    Public Property Gravado() As Double
        Get
            Return m_gravado
        End Get
        Set(ByVal Value As Double)
            m_gravado = Value
        End Set
    End Property
    ''' <summary>
    ''' Saldo is likewise a plain stored value with no link to Total or the Cap amounts, and a
    ''' negative value is kept as given.
    ''' </summary>
    Public Property Saldo() As Double
        Get
            Return m_saldo
        End Get
        Set(ByVal Value As Double)
            m_saldo = Value
        End Set
    End Property
End Class
