' Holds one record of text keys and labels, two DateTime bounds, a Double refunica and three
' BLOQUEA strings, each a plain get/set over a private field. The nested constants name the field
' for each property, but the list also carries further names that have no property in this class,
' so those values have no place on this object. No member checks ranges or derives one value from
' another.
Namespace EntityObjects
Public Class CLS_TiposNominaInfo
#Region " Field Names "

    ''' <summary>
    ''' The Id string here is lowercase "num_doc", unlike "Num_Doc" in CLS_TipoPagoInfo, so the two
    ''' are different strings under any ordinal comparison.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "num_doc"
        Public Const Descripcion As String = "txt60"
        Public Const PeriodoActual As String = "txt61"
        Public Const FhaIniCorteReloj As String = "fha62"
        Public Const FhaFinCorteReloj As String = "fha63"
        Public Const ClaveTipoNomina As String = "cve63"
        Public Const CATEGORIA As String = "CATEGORIA"
        Public Const clave_empresa As String = "clave_empresa"
        Public Const refunica As String = "refunica"
        Public Const tabla_ispt As String = "tabla_ispt"
        Public Const BLOQUEACAL As String = "BLOQUEACAL"
        Public Const BLOQUEATIPO As String = "BLOQUEATIPO"
        Public Const BLOQUEAAANT As String = "BLOQUEAAANT"

        ''' <summary>
        ''' From here down, the constants have no matching property in this class.
        ''' </summary>
        Public Const ClavePeriodo As String = "cve64"
        Public Const FhaInicioPeriodo As String = "fha64"
        Public Const FhaFinPeriodo As String = "fha65"
        Public Const DiasPeriodo As String = "num48"
        Public Const IdParametros As String = "num49"
        Public Const Estado As String = "txt388"
        Public Const SecuenciaMes As String = "num280"
        Public Const NumeroSecuenciasMes As String = "num281"
        Public Const FhaInicioCorteAdmin As String = "fha538"
        Public Const FhaFinCorteAdmin As String = "fha539"
        ''' <summary>
        ''' These last five names are plain words rather than a letter prefix followed by a number,
        ''' as is also true of CATEGORIA through BLOQUEAAANT above.
        ''' </summary>
        Public Const Ejercicio As String = "Ejercicio"
        Public Const Bisiesto As String = "Bisiesto"
        Public Const Dias_Bim As String = "Dias_Bim"
        Public Const Cerrado_Omitir As String = "Cerrado_Omitir"
        Public Const Fecha_Pago As String = "Fecha_Pago"
    End Class
#End Region

#Region " Propiedades "
    Private _Id As Int32
    Public Property Id() As Int32
        Get
            Return (_Id)
        End Get
        Set(ByVal Value As Int32)
            _Id = Value
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion() As String
        Get
            Return (_Descripcion)
        End Get
        Set(ByVal Value As String)
            _Descripcion = Value
        End Set
    End Property

    Private _PeriodoActual As String
    Public Property PeriodoActual() As String
        Get
            Return (_PeriodoActual)
        End Get
        Set(ByVal Value As String)
            _PeriodoActual = Value
        End Set
    End Property

    ''' <summary>
    ''' Both DateTime properties are value types that start at DateTime.MinValue and are never
    ''' Nothing, so an unset range shows up as that minimum rather than as missing.
    ''' </summary>
    Private _FhaIniCorteReloj As DateTime
    Public Property FhaIniCorteReloj() As DateTime
        Get
            Return (_FhaIniCorteReloj)
        End Get
        Set(ByVal Value As DateTime)
            _FhaIniCorteReloj = Value
        End Set
    End Property

    ''' <summary>
    ''' No check keeps FhaFinCorteReloj at or after FhaIniCorteReloj; either one can be set alone
    ''' and in any order.
    ''' </summary>
    Private _FhaFinCorteReloj As DateTime
    Public Property FhaFinCorteReloj() As DateTime
        Get
            Return (_FhaFinCorteReloj)
        End Get
        Set(ByVal Value As DateTime)
            _FhaFinCorteReloj = Value
        End Set
    End Property

    Private _ClaveTipoNomina As String
    Public Property ClaveTipoNomina() As String
        Get
            Return (_ClaveTipoNomina)
        End Get
        Set(ByVal Value As String)
            _ClaveTipoNomina = Value
        End Set
    End Property

    Private _CATEGORIA As String
    Public Property CATEGORIA() As String
        Get
            Return (_CATEGORIA)
        End Get
        Set(ByVal Value As String)
            _CATEGORIA = Value
        End Set
    End Property

    Private _clave_empresa As String
    Public Property clave_empresa() As String
        Get
            Return (_clave_empresa)
        End Get
        Set(ByVal Value As String)
            _clave_empresa = Value
        End Set
    End Property

    ''' <summary>
    ''' refunica is Double here but Int32 in CLS_TiposintegracionInfo, so moving a value across
    ''' rounds it to a whole number; for example, 2.5 becomes 2 under VB's banker's rounding.
    ''' </summary>
    Private _refunica As Double
    Public Property refunica() As Double
        Get
            Return (_refunica)
        End Get
        Set(ByVal Value As Double)
            _refunica = Value
        End Set
    End Property

    Private _tabla_ispt As String
    Public Property tabla_ispt() As String
        Get
            Return (_tabla_ispt)
        End Get
        Set(ByVal Value As String)
            _tabla_ispt = Value
        End Set
    End Property

    ''' <summary>
    ''' The three BLOQUEA flags are Strings rather than Booleans, so any text is accepted, and a
    ''' fresh object holds Nothing in each of them.
    ''' </summary>
    Private _BLOQUEACAL As String
    Public Property BLOQUEACAL() As String
        Get
            Return (_BLOQUEACAL)
        End Get
        Set(ByVal Value As String)
            _BLOQUEACAL = Value
        End Set
    End Property
    Private _BLOQUEATIPO As String
    Public Property BLOQUEATIPO() As String
        Get
            Return (_BLOQUEATIPO)
        End Get
        Set(ByVal Value As String)
            _BLOQUEATIPO = Value
        End Set
    End Property

    Private _BLOQUEAAANT As String
    Public Property BLOQUEAAANT() As String
        Get
            Return (_BLOQUEAAANT)
        End Get
        Set(ByVal Value As String)
            _BLOQUEAAANT = Value
        End Set
    End Property


#End Region

End Class
End Namespace
