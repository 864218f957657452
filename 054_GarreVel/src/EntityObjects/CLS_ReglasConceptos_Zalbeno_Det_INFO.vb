' Stores one rule detail as plain get/set properties: an Integer Id, strings for the concept key,
' concept, type and catalog, and three Boolean flags. Nothing in this class refers back to a
' parent rule; the only link is the parent's Detalle list.
Namespace EntityObjects
''' <summary>
''' One detail line of a concept rule. These lines are held in the Detalle list of
''' CLS_ReglasConceptos_Zalbeno_INFO.
''' </summary>
Public Class CLS_ReglasConceptos_Zalbeno_Det_INFO

    Private _Id As Integer
    Private _CLAVE_CONCEPTO As String
    Private _CONCEPTO As String
    Private _TIPO As String
    ''' <summary>
    ''' The three flags default to False, so a detail built without setting them reads as all
    ''' cleared. No field is checked against another.
    ''' </summary>
    Private _OPERACION As Boolean
    Private _CONSERVAR As Boolean
    Private _EXISTCONCEPTO As Boolean
    Private _CATALOGO As String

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
    Public Property OPERACION() As Boolean
        Get
            Return _OPERACION
        End Get
        Set(value As Boolean)
            _OPERACION = value
        End Set
    End Property
    Public Property CONSERVAR() As Boolean
        Get
            Return _CONSERVAR
        End Get
        Set(value As Boolean)
            _CONSERVAR = value
        End Set
    End Property
    Public Property EXISTCONCEPTO() As Boolean
        Get
            Return _EXISTCONCEPTO
        End Get
        Set(value As Boolean)
            _EXISTCONCEPTO = value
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
    ''' <summary>
    ''' Four constants carry a _DET suffix, so none equals the parent's text for the same property.
    ''' OPERACION, CONSERVAR and EXISTCONCEPTO have no parent property of the same name; the parent
    ''' uses EXISTECONCEPTO and CONSERVARTODO instead.
    ''' </summary>
    Public Class FieldNames
        ''' <summary>
        ''' Unlike the suffixed constants, Id's text has no suffix and equals the parent's
        ''' "Num_Doc".
        ''' </summary>
        Public Const Id As String = "Num_Doc"
        Public Const CLAVE_CONCEPTO As String = "CLAVE_CONCEPTO_DET"
        Public Const CONCEPTO As String = "CONCEPTO_DET"
        Public Const TIPO As String = "TIPO_DET"
        Public Const OPERACION As String = "OPERACION"
        Public Const CONSERVAR As String = "CONSERVAR"
        Public Const EXISTCONCEPTO As String = "EXISTCONCEPTO"
        Public Const CATALOGO As String = "CATALOGO_DET"
    End Class
End Class
End Namespace
