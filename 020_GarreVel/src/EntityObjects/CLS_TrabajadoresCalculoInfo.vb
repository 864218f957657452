' Holds one worker's calculation inputs as plain auto-properties. These include keys for company,
' branch, department, position and payroll type, several dates, salary amounts and a set of Double
' day counts. The class runs no logic, so values are only set and read by other code. The nested
' FieldNames class gives each property a string constant to use as its source field name.
Namespace EntityObjects
Public Class CLS_TrabajadoresCalculoInfo

    ''' <summary>
    ''' The matching FieldNames constant is "num_doc", so the field name for this property differs
    ''' from the property name.
    ''' </summary>
    Public Property Id As Integer

    Public Property Clave As String

    Public Property ClaveCompania As String

    Public Property ClaveSucursal As String

    ''' <summary>
    ''' Date is a value type, so an unset date holds Date.MinValue rather than Nothing, and the same
    ''' holds for every Date property here.
    ''' </summary>
    Public Property FechaUltimoMov As Date

    Public Property ClaveTipoNomina As String

    ''' <summary>
    ''' Double properties default to 0 when not assigned, so a zero may mean either a real zero or a
    ''' value never set.
    ''' </summary>
    Public Property DiasTrabajados As Double

    Public Property TipoTrabajador As String

    Public Property SueldoIntegrado As Double

    Public Property SueldoDiario As Double

    Public Property CategoriaFactor As String

    Public Property DiasMovimiento As Double

    Public Property SalarioAnterior As Double

    Public Property ClaveDepartamento As String

    Public Property ClavePuesto As String

    Public Property Descanso1 As String

    Public Property f_pvaca As Double

    Public Property FechaIngreso As Date

    Public Property FechaAlta As Date

    Public Property f_vaca As Double

    Public Property Aplica_Uma As String

    Public Property FechaIniciaCredito As Date

    Public Property FechaOtorgamiento As Date

    Public Property ValorCredito As Double

    Public Property TipoFactor As String

    Public Property MovimientoEnPeriodoActual As Double

    ''' <summary>
    ''' From here through DVAC, every property is a Double whose FieldNames constant repeats the
    ''' property name exactly.
    ''' </summary>
    Public Property DIASF As Double

    Public Property DPXP As Double

    Public Property DINCAP As Double

    Public Property DIASM As Double

    Public Property DIAST As Double

    Public Property DIASO As Double

    Public Property DIASP As Double

    Public Property DIASR As Double

    Public Property DIASS As Double

    Public Property DIASC As Double

    Public Property DDESC As Double

    Public Property DIASX As Double

    Public Property DVAC As Double

    ''' <summary>
    ''' Members are Const, so their values are compiled into code that uses them, and referencing
    ''' projects must be rebuilt after a value changes.
    ''' </summary>
    Public Class FieldNames

        ''' <summary>
        ''' This is the only constant here whose value differs from its member name.
        ''' </summary>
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
End Class
End Namespace
