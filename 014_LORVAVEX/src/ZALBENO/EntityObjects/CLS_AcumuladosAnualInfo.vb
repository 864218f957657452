' Defines three data holders for yearly accumulations. CLS_AcumuladosAnualInfo is a header with
' ClaveTrabajador and Ano whose Detalle list holds CLS_AcumuladosAnualDETInfo rows.
' CLS_AcumuladosInfo is a single flat record that keeps one ClaveTrabajador and ClaveConcepto
' together with twelve monthly amounts, six bimonthly amounts and an Anual total. None of the
' classes computes anything: every property stores and returns its backing field without checks,
' so any agreement between monthly, bimonthly and annual figures is up to the code that fills
' them. Each class nests a FieldNames class of string constants named after its properties, and
' every Id constant holds Num_Doc.
Namespace Zalbeno.EntityObjects
''' <summary>
''' Visual Basic namespaces are case-insensitive, so LORVAVEX.Zalbeno here is the same namespace as
''' LORVAVEX.ZALBENO in the other files. This class holds one concept's annual amounts: Anual plus
''' the PTU, Aguinaldo, Finiquito and Especial amounts.
''' </summary>
Public Class CLS_AcumuladosAnualDETInfo

    ''' <summary>
    ''' Id is an Integer that defaults to 0; its FieldNames key is Num_Doc, the same string the
    ''' header class below uses for its own Id.
    ''' </summary>
    Private _Id As Integer
    Private _ClaveConcepto As String
    ''' <summary>
    ''' Anual, PTU, Aguinaldo, Finiquito and Especial are independent Doubles. Anual is stored as
    ''' given and is not derived from the other four, so setting one amount never changes another.
    ''' </summary>
    Private _Anual As Double
    Private _PTU As Double
    Private _Aguinaldo As Double
    Private _Finiquito As Double
    Private _Especial As Double
    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property
    Public Property ClaveConcepto() As String
        Get
            Return _ClaveConcepto
        End Get
        Set(ByVal value As String)
            _ClaveConcepto = value
        End Set
    End Property
    Public Property Anual() As Double
        Get
            Return _Anual
        End Get
        Set(ByVal value As Double)
            _Anual = value
        End Set
    End Property
    Public Property PTU() As Double
        Get
            Return _PTU
        End Get
        Set(ByVal value As Double)
            _PTU = value
        End Set
    End Property
    Public Property Aguinaldo() As Double
        Get
            Return _Aguinaldo
        End Get
        Set(ByVal value As Double)
            _Aguinaldo = value
        End Set
    End Property
    Public Property Finiquito() As Double
        Get
            Return _Finiquito
        End Get
        Set(ByVal value As Double)
            _Finiquito = value
        End Set
    End Property
    Public Property Especial() As Double
        Get
            Return _Especial
        End Get
        Set(ByVal value As Double)
            _Especial = value
        End Set
    End Property
    ''' <summary>
    ''' The five amount keys run num209 to num213 in property order, right after the num208 key the
    ''' header uses for Ano. ClaveConcepto uses cve213, while the header's ClaveTrabajador uses
    ''' cve212.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const ClaveConcepto As String = "cve213"
        Public Const Anual As String = "num209"
        Public Const PTU As String = "num210"
        Public Const Aguinaldo As String = "num211"
        Public Const Finiquito As String = "num212"
        Public Const Especial As String = "num213"
    End Class
End Class
End Namespace
Namespace Zalbeno.EntityObjects
''' <summary>
''' This header holds one ClaveTrabajador and Ano with a Detalle list of CLS_AcumuladosAnualDETInfo
''' rows. It is declared in its own Namespace block, which merges with the block above.
''' </summary>
Public Class CLS_AcumuladosAnualInfo
    Private _Id As Integer
    Private _ClaveTrabajador As String
    ''' <summary>
    ''' Ano is a Double here but a String in CLS_AcumuladosInfo below, so copying a year between the
    ''' two classes needs an explicit conversion.
    ''' </summary>
    Private _Ano As Double
    ''' <summary>
    ''' Detalle starts as Nothing, so code that appends rows must first assign a list. Because List
    ''' is a reference type, the getter exposes the stored list, and changes through it show up on
    ''' this object.
    ''' </summary>
    Private _Detalle As List(Of CLS_AcumuladosAnualDETInfo)
    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property

    Public Property ClaveTrabajador() As String
        Get
            Return _ClaveTrabajador
        End Get
        Set(ByVal value As String)
            _ClaveTrabajador = value
        End Set
    End Property

    Public Property Ano() As Double
        Get
            Return _Ano
        End Get
        Set(ByVal value As Double)
            _Ano = value
        End Set
    End Property
    Public Property Detalle() As List(Of CLS_AcumuladosAnualDETInfo)
        Get
            Return _Detalle
        End Get
        Set(ByVal value As List(Of CLS_AcumuladosAnualDETInfo))
            _Detalle = value
        End Set
    End Property

    ''' <summary>
    ''' FieldNames has no Detalle entry; only the three scalar properties map to keys.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const ClaveTrabajador As String = "cve212"
        Public Const Ano As String = "num208"
    End Class

End Class
End Namespace
Namespace Zalbeno.EntityObjects
''' <summary>
''' This flat record combines ClaveTrabajador and ClaveConcepto with every period in one object,
''' instead of splitting header and detail like the two classes above.
''' </summary>
Public Class CLS_AcumuladosInfo
    Private _Id As Integer
    Private _ClaveTrabajador As String
    Private _ClaveConcepto As String
    ''' <summary>
    ''' Ano is kept as a String, unlike the Double year in the header classes, and nothing here
    ''' checks its format.
    ''' </summary>
    Private _Ano As String
    ''' <summary>
    ''' Each monthly, bimonthly and annual amount is a separate Double starting at 0, and no
    ''' property sums or derives from another. For example, setting AcumEnero to 100 and AcumFebreo
    ''' to 50 leaves Bimestre1 and Anual at whatever they were.
    ''' </summary>
    Private _AcumEnero As Double
    ''' <summary>
    ''' The field, the property and the FieldNames constant all use the spelling AcumFebreo, so a
    ''' rename must change all three together or the names stop matching.
    ''' </summary>
    Private _AcumFebreo As Double
    Private _AcumMarzo As Double
    Private _AcumAbril As Double
    Private _AcumMayo As Double
    Private _AcumJunio As Double
    Private _AcumJulio As Double
    Private _AcumAgosto As Double
    Private _AcumSeptiembre As Double
    Private _AcumOctubre As Double
    Private _AcumNoviembre As Double
    Private _AcumDiciembre As Double
    Private _Bimestre1 As Double
    Private _Bimestre2 As Double
    Private _Bimestre3 As Double
    Private _Bimestre4 As Double
    Private _Bimestre5 As Double
    Private _Bimestre6 As Double
    Private _Anual As Double
    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property
    Public Property ClaveTrabajador() As String
        Get
            Return _ClaveTrabajador
        End Get
        Set(ByVal value As String)
            _ClaveTrabajador = value
        End Set
    End Property

    Public Property ClaveConcepto() As String
        Get
            Return _ClaveConcepto
        End Get
        Set(ByVal value As String)
            _ClaveConcepto = value
        End Set
    End Property

    Public Property Ano() As String
        Get
            Return _Ano
        End Get
        Set(ByVal value As String)
            _Ano = value
        End Set
    End Property

    Public Property AcumEnero() As Double
        Get
            Return _AcumEnero
        End Get
        Set(ByVal value As Double)
            _AcumEnero = value
        End Set
    End Property

    Public Property AcumFebreo() As Double
        Get
            Return _AcumFebreo
        End Get
        Set(ByVal value As Double)
            _AcumFebreo = value
        End Set
    End Property

    Public Property AcumMarzo() As Double
        Get
            Return _AcumMarzo
        End Get
        Set(ByVal value As Double)
            _AcumMarzo = value
        End Set
    End Property

    Public Property AcumAbril() As Double
        Get
            Return _AcumAbril
        End Get
        Set(ByVal value As Double)
            _AcumAbril = value
        End Set
    End Property

    Public Property AcumMayo() As Double
        Get
            Return _AcumMayo
        End Get
        Set(ByVal value As Double)
            _AcumMayo = value
        End Set
    End Property

    Public Property AcumJunio() As Double
        Get
            Return _AcumJunio
        End Get
        Set(ByVal value As Double)
            _AcumJunio = value
        End Set
    End Property

    Public Property AcumJulio() As Double
        Get
            Return _AcumJulio
        End Get
        Set(ByVal value As Double)
            _AcumJulio = value
        End Set
    End Property

    Public Property AcumAgosto() As Double
        Get
            Return _AcumAgosto
        End Get
        Set(ByVal value As Double)
            _AcumAgosto = value
        End Set
    End Property

    Public Property AcumSeptiembre() As Double
        Get
            Return _AcumSeptiembre
        End Get
        Set(ByVal value As Double)
            _AcumSeptiembre = value
        End Set
    End Property

    Public Property AcumOctubre() As Double
        Get
            Return _AcumOctubre
        End Get
        Set(ByVal value As Double)
            _AcumOctubre = value
        End Set
    End Property

    Public Property AcumNoviembre() As Double
        Get
            Return _AcumNoviembre
        End Get
        Set(ByVal value As Double)
            _AcumNoviembre = value
        End Set
    End Property

    Public Property AcumDiciembre() As Double
        Get
            Return _AcumDiciembre
        End Get
        Set(ByVal value As Double)
            _AcumDiciembre = value
        End Set
    End Property

    Public Property Bimestre1() As Double
        Get
            Return _Bimestre1
        End Get
        Set(ByVal value As Double)
            _Bimestre1 = value
        End Set
    End Property

    Public Property Bimestre2() As Double
        Get
            Return _Bimestre2
        End Get
        Set(ByVal value As Double)
            _Bimestre2 = value
        End Set
    End Property

    Public Property Bimestre3() As Double
        Get
            Return _Bimestre3
        End Get
        Set(ByVal value As Double)
            _Bimestre3 = value
        End Set
    End Property

    Public Property Bimestre4() As Double
        Get
            Return _Bimestre4
        End Get
        Set(ByVal value As Double)
            _Bimestre4 = value
        End Set
    End Property

    Public Property Bimestre5() As Double
        Get
            Return _Bimestre5
        End Get
        Set(ByVal value As Double)
            _Bimestre5 = value
        End Set
    End Property

    Public Property Bimestre6() As Double
        Get
            Return _Bimestre6
        End Get
        Set(ByVal value As Double)
            _Bimestre6 = value
        End Set
    End Property

    Public Property Anual() As Double
        Get
            Return _Anual
        End Get
        Set(ByVal value As Double)
            _Anual = value
        End Set
    End Property

    ''' <summary>
    ''' The keys follow property order: AcumEnero through AcumDiciembre take num162 to num173,
    ''' Bimestre1 through Bimestre6 take num174 to num179, and Anual takes num180. For example,
    ''' AcumJunio, the sixth month, maps to num167, which is num162 plus 5.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const ClaveTrabajador As String = "cve189"
        ''' <summary>
        ''' ClaveConcepto and Ano use txt keys while ClaveTrabajador uses a cve key, so the three
        ''' text properties do not share one key prefix.
        ''' </summary>
        Public Const ClaveConcepto As String = "txt354"
        Public Const Ano As String = "txt355"
        Public Const AcumEnero As String = "num162"
        Public Const AcumFebreo As String = "num163"
        Public Const AcumMarzo As String = "num164"
        Public Const AcumAbril As String = "num165"
        Public Const AcumMayo As String = "num166"
        Public Const AcumJunio As String = "num167"
        Public Const AcumJulio As String = "num168"
        Public Const AcumAgosto As String = "num169"
        Public Const AcumSeptiembre As String = "num170"
        Public Const AcumOctubre As String = "num171"
        Public Const AcumNoviembre As String = "num172"
        Public Const AcumDiciembre As String = "num173"
        Public Const Bimestre1 As String = "num174"
        Public Const Bimestre2 As String = "num175"
        Public Const Bimestre3 As String = "num176"
        Public Const Bimestre4 As String = "num177"
        Public Const Bimestre5 As String = "num178"
        Public Const Bimestre6 As String = "num179"
        Public Const Anual As String = "num180"
    End Class

End Class
End Namespace
