' Holds a worker's IMSS and INFONAVIT data in one flat record: identity and affiliation text,
' worker and week settings, a credit number with its dates and type, three amounts, and the type
' and date of a credit movement. Every property is a plain pass-through to its backing field, with
' no validation, conversion or rule across fields. Keeping related values consistent, such as
' NumeroCredito and its dates, therefore rests with the caller. FieldNames pairs each property
' with its external field name string.
Namespace EntityObjects
Public Class CLS_ImssEInfonavitInfo
    Private _Id As Integer
    ''' <summary>
    ''' NumeroAfiliacion and Curp are kept as String, which preserves leading zeros and letters. No
    ''' length or format check is made.
    ''' </summary>
    Private _NumeroAfiliacion As String
    Private _Curp As String
    Private _Afore As String
    Private _UnidadMedicaFam As String
    ''' <summary>
    ''' TipoTrabajador, SemanaReducida, IMSS, INFONAVIT and Jornada are text, so any coded value
    ''' they carry is stored exactly as given and is not interpreted here.
    ''' </summary>
    Private _TipoTrabajador As String
    Private _SemanaReducida As String
    Private _IMSS As String
    Private _NumeroCredito As String
    ''' <summary>
    ''' FechaInicio, Otorgamiento and FechaMovInf default to Date.MinValue (1/1/0001) when never
    ''' set. That value is the only sign here that a date was not supplied.
    ''' </summary>
    Private _FechaInicio As Date
    Private _Otorgamiento As Date
    Private _TipoCredito As String
    Private _INFONAVIT As String
    ''' <summary>
    ''' AportacionAdicional, ValorCredito and ValorBimestre are Double and default to 0. Binary
    ''' floating point stores a value like 0.1 only approximately, and nothing in this class rounds
    ''' these amounts.
    ''' </summary>
    Private _AportacionAdicional As Double
    Private _ValorCredito As Double
    Private _ValorBimestre As Double
    ''' <summary>
    ''' TipoMovInf is an Integer code that defaults to 0. The values it may take are not defined in
    ''' this class.
    ''' </summary>
    Private _TipoMovInf As Integer
    Private _FechaMovInf As Date
    Private _Jornada As String

    Public Property Id As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property
    Public Property NumeroAfiliacion As String
        Get
            Return _NumeroAfiliacion
        End Get
        Set(ByVal value As String)
            _NumeroAfiliacion = value
        End Set
    End Property
    Public Property Curp As String
        Get
            Return _Curp
        End Get
        Set(ByVal value As String)
            _Curp = value
        End Set
    End Property
    Public Property Afore As String
        Get
            Return _Afore
        End Get
        Set(ByVal value As String)
            _Afore = value
        End Set
    End Property
    Public Property UnidadMedicaFam As String
        Get
            Return _UnidadMedicaFam
        End Get
        Set(ByVal value As String)
            _UnidadMedicaFam = value
        End Set
    End Property
    Public Property TipoTrabajador As String
        Get
            Return _TipoTrabajador
        End Get
        Set(ByVal value As String)
            _TipoTrabajador = value
        End Set
    End Property
    Public Property SemanaReducida As String
        Get
            Return _SemanaReducida
        End Get
        Set(ByVal value As String)
            _SemanaReducida = value
        End Set
    End Property
    Public Property IMSS As String
        Get
            Return _IMSS
        End Get
        Set(ByVal value As String)
            _IMSS = value
        End Set
    End Property
    Public Property NumeroCredito As String
        Get
            Return _NumeroCredito
        End Get
        Set(ByVal value As String)
            _NumeroCredito = value
        End Set
    End Property
    Public Property FechaInicio As Date
        Get
            Return _FechaInicio
        End Get
        Set(ByVal value As Date)
            _FechaInicio = value
        End Set
    End Property
    Public Property Otorgamiento As Date
        Get
            Return _Otorgamiento
        End Get
        Set(ByVal value As Date)
            _Otorgamiento = value
        End Set
    End Property
    Public Property TipoCredito As String
        Get
            Return _TipoCredito
        End Get
        Set(ByVal value As String)
            _TipoCredito = value
        End Set
    End Property
    Public Property INFONAVIT As String
        Get
            Return _INFONAVIT
        End Get
        Set(ByVal value As String)
            _INFONAVIT = value
        End Set
    End Property
    Public Property AportacionAdicional As Double
        Get
            Return _AportacionAdicional
        End Get
        Set(ByVal value As Double)
            _AportacionAdicional = value
        End Set
    End Property
    Public Property ValorCredito As Double
        Get
            Return _ValorCredito
        End Get
        Set(ByVal value As Double)
            _ValorCredito = value
        End Set
    End Property
    Public Property ValorBimestre As Double
        Get
            Return _ValorBimestre
        End Get
        Set(ByVal value As Double)
            _ValorBimestre = value
        End Set
    End Property
    Public Property TipoMovInf As Integer
        Get
            Return _TipoMovInf
        End Get
        Set(ByVal value As Integer)
            _TipoMovInf = value
        End Set
    End Property
    Public Property FechaMovInf As Date
        Get
            Return _FechaMovInf
        End Get
        Set(ByVal value As Date)
            _FechaMovInf = value
        End Set
    End Property
    Public Property Jornada As String
        Get
            Return _Jornada
        End Get
        Set(ByVal value As String)
            _Jornada = value
        End Set
    End Property

    ''' <summary>
    ''' The keys from NumeroAfiliacion through ValorBimestre follow a prefix-and-number pattern. The
    ''' last three are descriptive names, one of them in upper case, so each key must be used
    ''' exactly as written.
    ''' </summary>
    Public Class FieldNames
        Public Const Id = "Num_Doc"
        Public Const NumeroAfiliacion = "txt106"
        Public Const Curp = "txt107"
        Public Const Afore = "txt108"
        Public Const UnidadMedicaFam = "txt109"
        Public Const TipoTrabajador = "txt110"
        Public Const SemanaReducida = "txt111"
        Public Const IMSS = "txt112"
        Public Const NumeroCredito = "txt113"
        Public Const FechaInicio = "fha114"
        Public Const Otorgamiento = "fha115"
        Public Const TipoCredito = "txt116"
        Public Const INFONAVIT = "txt117"
        Public Const AportacionAdicional = "num71"
        Public Const ValorCredito = "num72"
        Public Const ValorBimestre = "num73"
        Public Const TipoMovInf = "tipo_mov_inf"
        Public Const FechaMovInf = "fecha_mov_inf"
        Public Const Jornada = "JORNADA"
    End Class
End Class
End Namespace
