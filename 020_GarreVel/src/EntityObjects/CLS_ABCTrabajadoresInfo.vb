' Holds one worker record as plain properties, with a nested FieldNames class that gives the
' string field name for nearly every property. Nothing here reads, computes or validates a value:
' callers set and read the properties directly and look up names through the constants. Detalle
' carries a list of CLS_ABCTrabajadoresDETInfo rows next to the flat fields and has no field-name
' constant of its own.
Namespace EntityObjects
Public Class CLS_ABCTrabajadoresInfo

    ''' <summary>
    ''' Id maps to the field name Num_Doc, the same name both CLS_AcomulaContratos classes use for
    ''' their Id.
    ''' </summary>
    Public Property Id As Integer
    ''' <summary>
    ''' Date properties hold Date.MinValue until assigned, so an unset FechaIngreso, FechaAlta,
    ''' FechaBaja or pension date looks the same as one holding that value.
    ''' </summary>
    Public Property FechaIngreso As Date
    Public Property ApellidoPaterno As String
    Public Property ApellidoMaterno As String
    Public Property Nombre As String
    Public Property ClaveTrabajador As String
    Public Property Departamento As String
    Public Property Puesto As String
    Public Property Sucursal As String
    ''' <summary>
    ''' Salary and other numeric amounts are Double, so an unassigned one reads as 0 and sums of
    ''' them can carry binary rounding.
    ''' </summary>
    Public Property SueldoDiario As Double
    Public Property SueldoVariable As Double
    Public Property SueldoIntegrado As Double
    Public Property ImsseInfonavit As Double
    Public Property DatosdeNomina As Double
    Public Property DatosdeRH As Double
    Public Property DatosExtras As Double
    Public Property RegistrodeNotas As Double
    Public Property Reloj As Double
    Public Property Contratacion As Double
    ''' <summary>
    ''' String properties stay Nothing, not an empty string, until a caller sets them.
    ''' </summary>
    Public Property ArchivodeFoto As String
    Public Property DescripcionDep As String
    Public Property DescripcionPuesto As String
    Public Property DescripcionSucursal As String
    Public Property IntegradoInfonavit As Double
    Public Property Descripcion As String
    Public Property TipoTrabajador As String
    Public Property Tipo As String
    Public Property Factor As Double
    Public Property DescripcionEmpresa As String
    Public Property Empresa As String
    Public Property ClaveCentroCostos As String
    Public Property DescripcionCentros As String
    Public Property Activo As String
    Public Property FechaAlta As Date
    Public Property FechaInicioPension As Date
    Public Property FhaOtorgaPension As Date
    ''' <summary>
    ''' Its constant in FieldNames is named NumerodeOficio (num336), so code that looks up a
    ''' constant by this property's name will not find one.
    ''' </summary>
    Public Property NumerodeOficina As Double
    Public Property Valor As Double
    Public Property TipoPension As Double
    Public Property TratamientoPension As Double
    Public Property FechaBaja As Date
    Public Property ANTIGUEDAD As Double
    Public Property SueldoMensual As Double
    Public Property REQUISICION As String
    ''' <summary>
    ''' Detalle is not created here and is Nothing until a caller assigns a list.
    ''' </summary>
    Public Property Detalle As List(Of CLS_ABCTrabajadoresDETInfo)

    ''' <summary>
    ''' Each constant shares its property's name, except NumerodeOficio, and Detalle has none. Field
    ''' names starting with fha belong to Date properties, those starting with txt or cve belong to
    ''' String properties, and those starting with num belong to Double properties.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const FechaIngreso As String = "fha90"
        Public Const ApellidoPaterno As String = "txt91"
        Public Const ApellidoMaterno As String = "txt92"
        Public Const Nombre As String = "txt93"
        Public Const ClaveTrabajador As String = "cve107"
        Public Const Departamento As String = "cve109"
        Public Const Puesto As String = "cve110"
        Public Const Sucursal As String = "cve111"
        Public Const SueldoDiario As String = "num65"
        Public Const SueldoVariable As String = "num66"
        Public Const SueldoIntegrado As String = "num67"
        Public Const ImsseInfonavit As String = "num74"
        Public Const DatosdeNomina As String = "num75"
        Public Const DatosdeRH As String = "num76"
        Public Const DatosExtras As String = "num77"
        Public Const RegistrodeNotas As String = "num78"
        Public Const Reloj As String = "num79"
        Public Const Contratacion As String = "num80"
        Public Const ArchivodeFoto As String = "txt162"
        Public Const DescripcionDep As String = "txt462"
        Public Const DescripcionPuesto As String = "txt463"
        Public Const DescripcionSucursal As String = "txt464"
        Public Const IntegradoInfonavit As String = "num273"
        Public Const Descripcion As String = "txt545"
        Public Const TipoTrabajador As String = "cve329"
        Public Const Tipo As String = "cve330"
        Public Const Factor As String = "num316"
        Public Const DescripcionEmpresa As String = "txt564"
        Public Const Empresa As String = "cve340"
        Public Const ClaveCentroCostos As String = "cve342"
        Public Const DescripcionCentros As String = "txt568"
        Public Const Activo As String = "cve343"
        Public Const FechaAlta As String = "fha569"
        Public Const FechaInicioPension As String = "fha572"
        Public Const FhaOtorgaPension As String = "fha573"
        Public Const NumerodeOficio As String = "num336"
        Public Const Valor As String = "num337"
        Public Const TipoPension As String = "num338"
        Public Const TratamientoPension As String = "num339"
        Public Const FechaBaja As String = "fha578"
        ''' <summary>
        ''' These three names, and Num_Doc for Id, carry no type prefix, unlike the other field
        ''' names.
        ''' </summary>
        Public Const ANTIGUEDAD As String = "ANTIGUEDAD"
        Public Const SueldoMensual As String = "sueldo_mensual"
        Public Const REQUISICION As String = "REQUISICION"


    End Class

End Class
End Namespace
