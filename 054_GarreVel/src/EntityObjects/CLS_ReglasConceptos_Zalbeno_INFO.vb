' Describes one concept rule as plain get/set properties: the concept key, concept name, type and
' catalog strings, the strings EXCLUSIVO_TRABAJADOR and DOBLE_REFERENCIA, two Boolean flags, and a
' Detalle list of CLS_ReglasConceptos_Zalbeno_Det_INFO lines. A rule and its details travel
' together in one object. No member reads or changes another. FieldNames gives column texts for
' every property except Detalle.
Namespace EntityObjects
Public Class CLS_ReglasConceptos_Zalbeno_INFO

    Private _Id As Integer
    Private _CLAVE_CONCEPTO As String
    Private _CONCEPTO As String
    Private _TIPO As String
    ''' <summary>
    ''' EXISTECONCEPTO and CONSERVARTODO default to False. EXCLUSIVO_TRABAJADOR and DOBLE_REFERENCIA
    ''' are strings, not flags, and start as Nothing.
    ''' </summary>
    Private _EXISTECONCEPTO As Boolean
    Private _EXCLUSIVO_TRABAJADOR As String
    Private _DOBLE_REFERENCIA As String
    Private _CONSERVARTODO As Boolean
    Private _CATALOGO As String
    ''' <summary>
    ''' Detalle starts as Nothing because the class has no constructor to create the list. Code must
    ''' assign a list before adding details or reading Count, or a NullReferenceException follows.
    ''' </summary>
    Private _Detalle As List(Of CLS_ReglasConceptos_Zalbeno_Det_INFO)

    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(value As Integer)
            _Id = value
        End Set
    End Property
    Public Property CLAVE_CONCEPTO() As String
        Get
            Return _CLAVE_CONCEPTO
        End Get
        Set(value As String)
            _CLAVE_CONCEPTO = value
        End Set
    End Property
    Public Property CONCEPTO() As String
        Get
            Return _CONCEPTO
        End Get
        Set(value As String)
            _CONCEPTO = value
        End Set
    End Property
    Public Property TIPO() As String
        Get
            Return _TIPO
        End Get
        Set(value As String)
            _TIPO = value
        End Set
    End Property
    Public Property EXISTECONCEPTO() As Boolean
        Get
            Return _EXISTECONCEPTO
        End Get
        Set(value As Boolean)
            _EXISTECONCEPTO = value
        End Set
    End Property
    Public Property EXCLUSIVO_TRABAJADOR() As String
        Get
            Return _EXCLUSIVO_TRABAJADOR
        End Get
        Set(value As String)
            _EXCLUSIVO_TRABAJADOR = value
        End Set
    End Property
    Public Property DOBLE_REFERENCIA() As String
        Get
            Return _DOBLE_REFERENCIA
        End Get
        Set(value As String)
            _DOBLE_REFERENCIA = value
        End Set
    End Property
    Public Property CONSERVARTODO() As Boolean
        Get
            Return _CONSERVARTODO
        End Get
        Set(value As Boolean)
            _CONSERVARTODO = value
        End Set
    End Property
    Public Property CATALOGO() As String
        Get
            Return _CATALOGO
        End Get
        Set(value As String)
            _CATALOGO = value
        End Set
    End Property
    Public Property Detalle() As List(Of CLS_ReglasConceptos_Zalbeno_Det_INFO)
        Get
            Return _Detalle
        End Get
        Set(value As List(Of CLS_ReglasConceptos_Zalbeno_Det_INFO))
            ' The setter stores the given list reference itself, so later changes made through the
            ' caller's reference show in Detalle. Assigning Nothing empties the property again.
            _Detalle = value
        End Set
    End Property
    ''' <summary>
    ''' There is no column for Detalle. Detail lines use the "_DET" names defined in
    ''' CLS_ReglasConceptos_Zalbeno_Det_INFO.
    ''' </summary>
    Public Class FieldNames
        ''' <summary>
        ''' This is the same "Num_Doc" text used by the detail class's Id constant.
        ''' </summary>
        Public Const Id As String = "Num_Doc"
        Public Const CLAVE_CONCEPTO As String = "CLAVE_CONCEPTO"
        Public Const CONCEPTO As String = "CONCEPTO"
        Public Const TIPO As String = "TIPO"
        Public Const EXISTECONCEPTO As String = "EXISTECONCEPTO"
        Public Const EXCLUSIVO_TRABAJADOR As String = "EXCLUSIVO_TRABAJADOR"
        Public Const DOBLE_REFERENCIA As String = "DOBLE_REFERENCIA"
        Public Const CONSERVARTODO As String = "CONSERVARTODO"
        Public Const CATALOGO As String = "CATALOGO"

    End Class
End Class
End Namespace
