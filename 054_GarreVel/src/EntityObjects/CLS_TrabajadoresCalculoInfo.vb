' Carries one worker's data for a calculation as a flat object. It has thirty-nine private fields,
' each behind a read/write property that only stores and returns its value. A nested FieldNames
' class holds one string constant per property. No member computes, validates or converts
' anything, so every day count, salary and date reaches consumers exactly as the filling code set
' it, and any consistency between related values is the caller's job.
Option Explicit On
Imports Minetra.Common

Namespace EntityObjects
Public Class CLS_TrabajadoresCalculoInfo
    ''' <summary>
    ''' Id is the only Integer field. The salary, factor and count fields are Double, and the rest
    ''' are String or Date.
    ''' </summary>
    Private _Id As Integer
    Private _Clave As String
    Private _ClaveCompania As String
    Private _ClaveSucursal As String
    ''' <summary>
    ''' Date fields such as FechaUltimoMov default to Date.MinValue rather than Nothing when an
    ''' instance is built without setting them. Code that tests for a missing date must compare
    ''' against that value.
    ''' </summary>
    Private _FechaUltimoMov As Date
    Private _ClaveTipoNomina As String
    ''' <summary>
    ''' DiasTrabajados is a Double, so fractional values are kept as given, and nothing clamps it to
    ''' zero or to any upper bound.
    ''' </summary>
    Private _DiasTrabajados As Double
    Private _TipoTrabajador As String
    ''' <summary>
    ''' SueldoIntegrado and SueldoDiario are stored independently. Setting one never updates the
    ''' other, so any relation between them is maintained only by the code that fills the object.
    ''' </summary>
    Private _SueldoIntegrado As Double
    Private _SueldoDiario As Double
    Private _CategoriaFactor As String
    Private _DiasMovimiento As Double
    ''' <summary>
    ''' SalarioAnterior has no link to the current salary fields, so whoever fills the object
    ''' decides when it differs from SueldoDiario.
    ''' </summary>
    Private _SalarioAnterior As Double
    Private _ClaveDepartamento As String
    Private _ClavePuesto As String
    ''' <summary>
    ''' Descanso1 is free text, and nothing here restricts it to a set of allowed values.
    ''' </summary>
    Private _Descanso1 As String
    ''' <summary>
    ''' f_pvaca and f_vaca keep their lower-case, underscored names in the field, the property and
    ''' the FieldNames constant alike, so searches must use that exact spelling.
    ''' </summary>
    Private _f_pvaca As Double
    Private _FechaIngreso As Date
    Private _FechaAlta As Date
    Private _f_vaca As Double
    ''' <summary>
    ''' Aplica_Uma is a String rather than a Boolean, so any yes/no test on it compares text, and an
    ''' unset value is Nothing rather than False.
    ''' </summary>
    Private _Aplica_Uma As String
    Private _FechaIniciaCredito As Date
    Private _FechaOtorgamiento As Date
    ''' <summary>
    ''' ValorCredito is independent of FechaIniciaCredito and FechaOtorgamiento. A zero amount with
    ''' dates set, or an amount with unset dates, is stored without complaint.
    ''' </summary>
    Private _ValorCredito As Double
    Private _TipoFactor As String
    Private _MovimientoEnPeriodoActual As Double
    ''' <summary>
    ''' DIASF through DVAC are Double values kept side by side. None of them is combined with
    ''' another or with DiasTrabajados here, so any total over them must be built by the caller.
    ''' </summary>
    Private _DIASF As Double
    Private _DPXP As Double
    Private _DINCAP As Double
    Private _DIASM As Double
    Private _DIAST As Double
    Private _DIASO As Double
    Private _DIASP As Double
    Private _DIASR As Double
    Private _DIASS As Double
    Private _DIASC As Double
    Private _DDESC As Double
    Private _DIASX As Double
    Private _DVAC As Double
    ''' <summary>
    ''' Every constant equals its property name except Id, which maps to the lower-case "num_doc".
    ''' The other entity classes use "Num_Doc" or "NUM_DOC" for their Id key, so a lookup shared
    ''' across them depends on whether the consumer compares case-sensitively.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "num_doc"
        Public Const Clave As String = "Clave"
        Public Const ClaveCompania As String = "ClaveCompania"
        Public Const ClaveSucursal As String = "ClaveSucursal"
        Public Const FechaUltimoMov As String = "FechaUltimoMov"
        Public Const ClaveTipoNomina As String = "ClaveTipoNomina"
        Public Const DiasTrabajados As String = "DiasTrabajados"
        Public Const TipoTrabajador As String = "TipoTrabajador"
        Public Const SueldoIntegrado As String = "SueldoIntegrado"
        Public Const SueldoDiario As String = "SueldoDiario"
        Public Const CategoriaFactor As String = "CategoriaFactor"
        Public Const DiasMovimiento As String = "DiasMovimiento"
        Public Const SalarioAnterior As String = "SalarioAnterior"
        Public Const ClaveDepartamento As String = "ClaveDepartamento"
        Public Const ClavePuesto As String = "ClavePuesto"
        Public Const Descanso1 As String = "Descanso1"
        Public Const f_pvaca As String = "f_pvaca"
        Public Const FechaIngreso As String = "FechaIngreso"
        Public Const FechaAlta As String = "FechaAlta"
        Public Const f_vaca As String = "f_vaca"
        Public Const Aplica_Uma As String = "Aplica_Uma"
        Public Const FechaIniciaCredito As String = "FechaIniciaCredito"
        Public Const FechaOtorgamiento As String = "FechaOtorgamiento"
        Public Const ValorCredito As String = "ValorCredito"
        Public Const TipoFactor As String = "TipoFactor"
        Public Const MovimientoEnPeriodoActual As String = "MovimientoEnPeriodoActual"
        Public Const DIASF As String = "DIASF"
        Public Const DPXP As String = "DPXP"
        Public Const DINCAP As String = "DINCAP"
        Public Const DIASM As String = "DIASM"
        Public Const DIAST As String = "DIAST"
        Public Const DIASO As String = "DIASO"
        Public Const DIASP As String = "DIASP"
        Public Const DIASR As String = "DIASR"
        Public Const DIASS As String = "DIASS"
        Public Const DIASC As String = "DIASC"
        Public Const DDESC As String = "DDESC"
        Public Const DIASX As String = "DIASX"
        Public Const DVAC As String = "DVAC"
    End Class
    ''' <summary>
    ''' Id reads 0 until it is set, which cannot be told apart from a stored zero.
    ''' </summary>
    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal Value As Integer)
            _Id = Value
        End Set
    End Property
    Public Property Clave() As String
        Get
            Return _Clave
        End Get
        Set(ByVal Value As String)
            _Clave = Value
        End Set
    End Property
    Public Property ClaveCompania() As String
        Get
            Return _ClaveCompania
        End Get
        Set(ByVal Value As String)
            _ClaveCompania = Value
        End Set
    End Property
    Public Property ClaveSucursal() As String
        Get
            Return _ClaveSucursal
        End Get
        Set(ByVal Value As String)
            _ClaveSucursal = Value
        End Set
    End Property
    Public Property FechaUltimoMov() As Date
        Get
            Return _FechaUltimoMov
        End Get
        Set(ByVal Value As Date)
            _FechaUltimoMov = Value
        End Set
    End Property
    Public Property ClaveTipoNomina() As String
        Get
            Return _ClaveTipoNomina
        End Get
        Set(ByVal Value As String)
            _ClaveTipoNomina = Value
        End Set
    End Property
    Public Property DiasTrabajados() As Double
        Get
            Return _DiasTrabajados
        End Get
        Set(ByVal Value As Double)
            _DiasTrabajados = Value
        End Set
    End Property
    Public Property TipoTrabajador() As String
        Get
            Return _TipoTrabajador
        End Get
        Set(ByVal Value As String)
            _TipoTrabajador = Value
        End Set
    End Property
    Public Property SueldoIntegrado() As Double
        Get
            Return _SueldoIntegrado
        End Get
        Set(ByVal Value As Double)
            _SueldoIntegrado = Value
        End Set
    End Property
    Public Property SueldoDiario() As Double
        Get
            Return _SueldoDiario
        End Get
        Set(ByVal Value As Double)
            _SueldoDiario = Value
        End Set
    End Property
    ''' <summary>
    ''' CategoriaFactor and TipoFactor are both plain strings with no link to each other or to any
    ''' numeric field.
    ''' </summary>
    Public Property CategoriaFactor() As String
        Get
            Return _CategoriaFactor
        End Get
        Set(ByVal Value As String)
            _CategoriaFactor = Value
        End Set
    End Property
    Public Property DiasMovimiento() As Double
        Get
            Return _DiasMovimiento
        End Get
        Set(ByVal Value As Double)
            _DiasMovimiento = Value
        End Set
    End Property
    Public Property SalarioAnterior() As Double
        Get
            Return _SalarioAnterior
        End Get
        Set(ByVal Value As Double)
            _SalarioAnterior = Value
        End Set
    End Property
    Public Property ClaveDepartamento() As String
        Get
            Return _ClaveDepartamento
        End Get
        Set(ByVal Value As String)
            _ClaveDepartamento = Value
        End Set
    End Property
    Public Property ClavePuesto() As String
        Get
            Return _ClavePuesto
        End Get
        Set(ByVal Value As String)
            _ClavePuesto = Value
        End Set
    End Property
    Public Property Descanso1() As String
        Get
            Return _Descanso1
        End Get
        Set(ByVal Value As String)
            _Descanso1 = Value
        End Set
    End Property
    Public Property f_pvaca() As Double
        Get
            Return _f_pvaca
        End Get
        Set(ByVal Value As Double)
            _f_pvaca = Value
        End Set
    End Property
    Public Property FechaIngreso() As Date
        Get
            Return _FechaIngreso
        End Get
        Set(ByVal Value As Date)
            _FechaIngreso = Value
        End Set
    End Property
    ''' <summary>
    ''' FechaAlta is declared without the empty parentheses its neighbours use, but in Visual Basic
    ''' both forms declare the same kind of property.
    ''' </summary>
    Public Property FechaAlta As Date
        Get
            Return _FechaAlta
        End Get
        Set(ByVal Value As Date)
            _FechaAlta = Value
        End Set
    End Property
    Public Property f_vaca() As Double
        Get
            Return _f_vaca
        End Get
        Set(ByVal Value As Double)
            _f_vaca = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter's parameter has no ByVal keyword, but parameters are passed by value by default,
    ''' so it behaves like the other setters.
    ''' </summary>
    Public Property Aplica_Uma As String
        Get
            Return _Aplica_Uma
        End Get
        Set(value As String)
            _Aplica_Uma = value
        End Set
    End Property
    Public Property FechaIniciaCredito() As Date
        Get
            Return _FechaIniciaCredito
        End Get
        Set(ByVal Value As Date)
            _FechaIniciaCredito = Value
        End Set
    End Property

    Public Property FechaOtorgamiento() As Date
        Get
            Return _FechaOtorgamiento
        End Get
        Set(ByVal Value As Date)
            _FechaOtorgamiento = Value
        End Set
    End Property

    Public Property ValorCredito() As Double
        Get
            Return _ValorCredito
        End Get
        Set(ByVal Value As Double)
            _ValorCredito = Value
        End Set
    End Property
    ''' <summary>
    ''' As with Aplica_Uma, the setter parameter is passed by value by default, so assignment
    ''' behaves the same as in the ByVal setters.
    ''' </summary>
    Public Property TipoFactor() As String
        Get
            Return _TipoFactor
        End Get
        Set(value As String)
            _TipoFactor = value
        End Set
    End Property
    ''' <summary>
    ''' MovimientoEnPeriodoActual holds a Double rather than a flag, so any test on it compares
    ''' numbers, and an unset value reads as 0.
    ''' </summary>
    Public Property MovimientoEnPeriodoActual() As Double
        Get
            Return _MovimientoEnPeriodoActual
        End Get
        Set(ByVal Value As Double)
            _MovimientoEnPeriodoActual = Value
        End Set
    End Property
    Public Property DIASF() As Double
        Get
            Return _DIASF
        End Get
        Set(ByVal Value As Double)
            _DIASF = Value
        End Set
    End Property
    Public Property DPXP() As Double
        Get
            Return _DPXP
        End Get
        Set(ByVal Value As Double)
            _DPXP = Value
        End Set
    End Property
    Public Property DINCAP() As Double
        Get
            Return _DINCAP
        End Get
        Set(ByVal Value As Double)
            _DINCAP = Value
        End Set
    End Property
    Public Property DIASM() As Double
        Get
            Return _DIASM
        End Get
        Set(ByVal Value As Double)
            _DIASM = Value
        End Set
    End Property
    Public Property DIAST() As Double
        Get
            Return _DIAST
        End Get
        Set(ByVal Value As Double)
            _DIAST = Value
        End Set
    End Property
    Public Property DIASO() As Double
        Get
            Return _DIASO
        End Get
        Set(ByVal Value As Double)
            _DIASO = Value
        End Set
    End Property
    Public Property DIASP() As Double
        Get
            Return _DIASP
        End Get
        Set(ByVal Value As Double)
            _DIASP = Value
        End Set
    End Property
    Public Property DIASR() As Double
        Get
            Return _DIASR
        End Get
        Set(ByVal Value As Double)
            _DIASR = Value
        End Set
    End Property
    Public Property DIASS() As Double
        Get
            Return _DIASS
        End Get
        Set(ByVal Value As Double)
            _DIASS = Value
        End Set
    End Property
    Public Property DIASC() As Double
        Get
            Return _DIASC
        End Get
        Set(ByVal Value As Double)
            _DIASC = Value
        End Set
    End Property
    Public Property DDESC() As Double
        Get
            Return _DDESC
        End Get
        Set(ByVal Value As Double)
            _DDESC = Value
        End Set
    End Property
    Public Property DIASX() As Double
        Get
            Return _DIASX
        End Get
        Set(ByVal Value As Double)
            _DIASX = Value
        End Set
    End Property
    ''' <summary>
    ''' DVAC closes the list of pass-through properties. Adding a new value means adding a field, a
    ''' property and a FieldNames constant, and keeping all three under the same name so lookups by
    ''' constant keep lining up.
    ''' </summary>
    Public Property DVAC() As Double
        Get
            Return _DVAC
        End Get
        Set(ByVal Value As Double)
            _DVAC = Value
        End Set
    End Property
End Class
End Namespace
