' Holds calculation settings as a mutable data object: an Int32 Id, two Double values and a set of
' String settings, each behind a pass-through property. A nested FieldNames class pairs each
' property with a string key. The class computes nothing itself, so readers get back exactly what
' was assigned. The empty constructor leaves Id and both Doubles at 0 and the Strings at Nothing,
' so an unset number is indistinguishable from an explicit zero.
Namespace EntityObjects
Public Class CLS_ConfCalISPTInfo

#Region "Constructores y cerradores"

    Public Sub New()

    End Sub


#End Region

#Region "Propiedades"

    ''' <summary>
    ''' Int32 limits Id to -2,147,483,648 through 2,147,483,647; a wider source value needs checking
    ''' before assignment.
    ''' </summary>
    Private _Id As Int32
    Public Property Id() As Int32
        Get
            Return _Id
        End Get
        Set(ByVal value As Int32)
            _Id = value
        End Set
    End Property
    Private _CalculoAnual As String
    Public Property CalculoAnual() As String
        Get
            Return _CalculoAnual
        End Get
        Set(ByVal value As String)
            _CalculoAnual = value
        End Set
    End Property
    Private _TipoDeCalculo As String
    Public Property TipoDeCalculo() As String
        Get
            Return _TipoDeCalculo
        End Get
        Set(ByVal value As String)
            _TipoDeCalculo = value
        End Set
    End Property
    ''' <summary>
    ''' DiasPProporcion and DiasMinAjAnual are the only Double members. No setter restricts them, so
    ''' fractions and negatives are accepted, and a caller that needs a whole, non-negative number
    ''' must check it.
    ''' </summary>
    Private _DiasPProporcion As Double
    Public Property DiasPProporcion() As Double
        Get
            Return _DiasPProporcion
        End Get
        Set(ByVal value As Double)
            _DiasPProporcion = value
        End Set
    End Property
    Private _DiasMinAjAnual As Double
    Public Property DiasMinAjAnual() As Double
        Get
            Return _DiasMinAjAnual
        End Get
        Set(ByVal value As Double)
            _DiasMinAjAnual = value
        End Set
    End Property
    ''' <summary>
    ''' ConfCalc113141, ConfCalculo86 and ConfCalculo79 are three separate String fields; setting
    ''' one does not affect the others.
    ''' </summary>
    Private _ConfCalc113141 As String
    Public Property ConfCalc113141() As String
        Get
            Return _ConfCalc113141
        End Get
        Set(ByVal value As String)
            _ConfCalc113141 = value
        End Set
    End Property
    Private _ConfCalculo86 As String
    Public Property ConfCalculo86() As String
        Get
            Return _ConfCalculo86
        End Get
        Set(ByVal value As String)
            _ConfCalculo86 = value
        End Set
    End Property
    Private _ConfCalculo79 As String
    Public Property ConfCalculo79() As String
        Get
            Return _ConfCalculo79
        End Get
        Set(ByVal value As String)
            _ConfCalculo79 = value
        End Set
    End Property
    Private _SumarDiasAcum As String
    Public Property SumarDiasAcum() As String
        Get
            Return _SumarDiasAcum
        End Get
        Set(ByVal value As String)
            _SumarDiasAcum = value
        End Set
    End Property
    Private _AusentismoSGoce As String
    Public Property AusentismoSGoce() As String
        Get
            Return _AusentismoSGoce
        End Get
        Set(ByVal value As String)
            _AusentismoSGoce = value
        End Set
    End Property
    ''' <summary>
    ''' ConcPerGrab86 with ConcAcumImp86 and ConcPerGrab79 with ConcAcumImp79 form two parallel
    ''' pairs of Strings, keyed cve85 through cve88 in declaration order. They are stored
    ''' separately, with no check that both members of a pair are filled.
    ''' </summary>
    Private _ConcPerGrab86 As String
    Public Property ConcPerGrab86() As String
        Get
            Return _ConcPerGrab86
        End Get
        Set(ByVal value As String)
            _ConcPerGrab86 = value
        End Set
    End Property
    Private _ConcAcumImp86 As String
    Public Property ConcAcumImp86() As String
        Get
            Return _ConcAcumImp86
        End Get
        Set(ByVal value As String)
            _ConcAcumImp86 = value
        End Set
    End Property
    Private _ConcPerGrab79 As String
    Public Property ConcPerGrab79() As String
        Get
            Return _ConcPerGrab79
        End Get
        Set(ByVal value As String)
            _ConcPerGrab79 = value
        End Set
    End Property
    Private _ConcAcumImp79 As String
    Public Property ConcAcumImp79() As String
        Get
            Return _ConcAcumImp79
        End Get
        Set(ByVal value As String)
            _ConcAcumImp79 = value
        End Set
    End Property
    ''' <summary>
    ''' The semester and annual members are six independent Strings. The annual values are not
    ''' computed here from the two semester values, so a caller must set each one.
    ''' </summary>
    Private _ISPT1erSemestre As String
    Public Property ISPT1erSemestre() As String
        Get
            Return _ISPT1erSemestre
        End Get
        Set(ByVal value As String)
            _ISPT1erSemestre = value
        End Set
    End Property
    Private _ISPT2doSemestre As String
    Public Property ISPT2doSemestre() As String
        Get
            Return _ISPT2doSemestre
        End Get
        Set(ByVal value As String)
            _ISPT2doSemestre = value
        End Set
    End Property
    Private _Cas1erSemestre As String
    Public Property Cas1erSemestre() As String
        Get
            Return _Cas1erSemestre
        End Get
        Set(ByVal value As String)
            _Cas1erSemestre = value
        End Set
    End Property
    Private _Cas2doSemestre As String
    Public Property Cas2doSemestre() As String
        Get
            Return _Cas2doSemestre
        End Get
        Set(ByVal value As String)
            _Cas2doSemestre = value
        End Set
    End Property
    Private _ISPTAnual As String
    Public Property ISPTAnual() As String
        Get
            Return _ISPTAnual
        End Get
        Set(ByVal value As String)
            _ISPTAnual = value
        End Set
    End Property
    Private _CasAnual As String
    Public Property CasAnual() As String
        Get
            Return _CasAnual
        End Get
        Set(ByVal value As String)
            _CasAnual = value
        End Set
    End Property

#End Region


#Region "Clase FieldNames"
    ''' <summary>
    ''' Keys use three prefixes, cve, num and txt. In this class each Double property has a num key
    ''' and each String property has a cve or txt key.
    ''' </summary>
    Public Class FieldNames
        ''' <summary>
        ''' Num_Doc matches the Id key of CLS_ConfCajaYFondoAhorroInfo exactly but differs in case
        ''' from the one in CLS_ConceptosInfo.
        ''' </summary>
        Public Const Id As String = "Num_Doc"
        Public Const CalculoAnual As String = "cve81"
        Public Const TipoDeCalculo As String = "cve82"
        Public Const DiasPProporcion As String = "num52"
        Public Const DiasMinAjAnual As String = "num53"
        Public Const ConfCalc113141 As String = "txt70"
        Public Const ConfCalculo86 As String = "txt71"
        Public Const ConfCalculo79 As String = "txt72"
        Public Const SumarDiasAcum As String = "cve83"
        Public Const AusentismoSGoce As String = "cve84"
        Public Const ConcPerGrab86 As String = "cve85"
        Public Const ConcAcumImp86 As String = "cve86"
        Public Const ConcPerGrab79 As String = "cve87"
        Public Const ConcAcumImp79 As String = "cve88"
        Public Const ISPT1erSemestre As String = "txt173"
        Public Const ISPT2doSemestre As String = "txt174"
        Public Const Cas1erSemestre As String = "txt175"
        Public Const Cas2doSemestre As String = "txt176"
        Public Const ISPTAnual As String = "txt177"
        Public Const CasAnual As String = "txt178"
    End Class
#End Region

End Class
End Namespace
