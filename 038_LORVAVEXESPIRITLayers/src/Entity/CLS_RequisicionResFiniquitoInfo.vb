' Holds one detail line of a settlement request: a concept key, three captured amounts, a total,
' an exempt amount, a capture flag and a loan reference, each as a plain property. ID_FINIQUITO
' names the parent request by number. Nothing here checks it against the ID of the
' CLS_RequisicionFiniquitoInfo whose zReqResFiniquito list holds the line.
Namespace Entity
Public Class CLS_RequisicionResFiniquitoInfo
    ''' <summary>
    ''' One constant per property, each value spelled exactly like its name.
    ''' </summary>
    Public Class DataBaseFieldName
        Public Const ID As String = "ID"
        Public Const ID_FINIQUITO As String = "ID_FINIQUITO"
        Public Const CLAVE_CONCEPTO As String = "CLAVE_CONCEPTO"
        Public Const CAP1 As String = "CAP1"
        Public Const CAP2 As String = "CAP2"
        Public Const CAP3 As String = "CAP3"
        Public Const TOTAL As String = "TOTAL"
        Public Const EXENTO As String = "EXENTO"
        Public Const CAPTURADO As String = "CAPTURADO"
        Public Const ID_PRESTAMO As String = "ID_PRESTAMO"
    End Class

    Private m_ID As Integer
    Private m_ID_FINIQUITO As Integer
    ''' <summary>
    ''' Visual Basic identifiers are case-insensitive, so this capital M field is reached the same
    ''' way as the lowercase m fields around it.
    ''' </summary>
    Private M_CLAVE_CONCEPTO As String
    Private m_CAP1 As Double
    Private m_CAP2 As Double
    Private m_CAP3 As Double
    Private m_TOTAL As Double
    Private m_EXENTO As Double
    Private m_CAPTURADO As Boolean
    Private m_ID_PRESTAMO As Integer

    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property

    Public Property ID_FINIQUITO() As Integer
        Get
            Return m_ID_FINIQUITO
        End Get
        Set(ByVal value As Integer)
            m_ID_FINIQUITO = value
        End Set
    End Property

    Public Property CLAVE_CONCEPTO() As String
        Get
            Return M_CLAVE_CONCEPTO
        End Get
        Set(ByVal value As String)
            M_CLAVE_CONCEPTO = value
        End Set
    End Property

    Public Property CAP1() As Double
        Get
            Return m_CAP1
        End Get
        Set(ByVal value As Double)
            m_CAP1 = value
        End Set
    End Property

    Public Property CAP2() As Double
        Get
            Return m_CAP2
        End Get
        Set(ByVal value As Double)
            m_CAP2 = value
        End Set
    End Property

    Public Property CAP3() As Double
        Get
            Return m_CAP3
        End Get
        Set(ByVal value As Double)
            m_CAP3 = value
        End Set
    End Property

    ''' <summary>
    ''' TOTAL is stored, not derived. Setting CAP1, CAP2 or CAP3 leaves it unchanged, so a caller
    ''' who wants CAP1 + CAP2 + CAP3 must compute it and assign it; for 10, 20 and 5 that is 35.
    ''' </summary>
    Public Property TOTAL() As Double
        Get
            Return m_TOTAL
        End Get
        Set(ByVal value As Double)
            m_TOTAL = value
        End Set
    End Property

    ''' <summary>
    ''' EXENTO is an independent amount. Nothing keeps it at or below TOTAL.
    ''' </summary>
    Public Property EXENTO() As Double
        Get
            Return m_EXENTO
        End Get
        Set(ByVal value As Double)
            m_EXENTO = value
        End Set
    End Property

    Public Property CAPTURADO() As Boolean
        Get
            Return m_CAPTURADO
        End Get
        Set(ByVal value As Boolean)
            m_CAPTURADO = value
        End Set
    End Property

    ''' <summary>
    ''' An Integer, so an unset loan reference reads as 0, the same as an explicit 0.
    ''' </summary>
    Public Property ID_PRESTAMO() As Integer
        Get
            Return m_ID_PRESTAMO
        End Get
        Set(ByVal value As Integer)
            m_ID_PRESTAMO = value
        End Set
    End Property
End Class
End Namespace
