' Holds one record as private fields behind plain Get/Set properties, plus a list of
' CLS_ABCTrabajadoresDETInfo detail rows and a nested FieldNames class of string constants. Code
' that fills or saves a record is expected to pair each property with the FieldNames constant of
' the same name. The class itself does no loading, converting, validating or computing. Each
' instance keeps its own values; the only shared members are constant strings. Properties can be
' set in any order, but Detalle must be assigned a list before rows are added to it.
Namespace EntityObjects

#Region " CLS_ABCTrabajadores "

	''' <summary>
	''' One employee record. Every property just wraps its field with no checks, so whatever a
	''' caller sets, including Nothing for strings, is kept as given. The column that backs each
	''' property is listed in the nested FieldNames class.
	''' </summary>
	Public Class CLS_ABCTrabajadoresInfo
        ''' <summary>
        ''' Int32 starts at 0, so a new record reports Id 0 until it is assigned. Code that treats 0
        ''' as "not yet saved" relies on no real record using that number.
        ''' </summary>
        Private _Id As Int32
        ''' <summary>
        ''' Date is a value type. A date that is never set holds Date.MinValue rather than Nothing,
        ''' so a test for a missing date must compare against Date.MinValue.
        ''' </summary>
        Private _FechaIngreso As Date
        ''' <summary>
        ''' The name parts are kept in three separate fields, and nothing here joins them. With the
        ''' &amp; operator a part that is Nothing becomes an empty string, so "A" &amp; Nothing
        ''' &amp; "B" gives "AB". With String methods such as Trim called on that part, it throws
        ''' instead.
        ''' </summary>
        Private _ApellidoPaterno As String
        Private _ApellidoMaterno As String
        Private _Nombre As String
        ''' <summary>
        ''' This key is stored as a String, so a value such as "007" keeps its leading zeros. The
        ''' Double fields further down lose them: "007" stored as a Double reads back as 7.
        ''' </summary>
        Private _ClaveTrabajador As String
        ''' <summary>
        ''' Departamento, Puesto and Sucursal are backed by cve columns, while DescripcionDep,
        ''' DescripcionPuesto and DescripcionSucursal are separate txt fields. Setting a key does
        ''' not change the matching description, so the two can drift apart unless the caller sets
        ''' both.
        ''' </summary>
        Private _Departamento As String
        Private _Puesto As String
        Private _Sucursal As String
        ''' <summary>
        ''' Pay amounts are Double, so sums over many entries can pick up binary rounding error.
        ''' Round before comparing totals for equality.
        ''' </summary>
        Private _SueldoDiario As Double
        ''' <summary>
        ''' SueldoDiario, SueldoVariable, SueldoIntegrado and SueldoMensual are four independent
        ''' values. No property derives one from another, so changing one leaves the others as they
        ''' were.
        ''' </summary>
        Private _SueldoVariable As Double
        Private _SueldoIntegrado As Double
        ''' <summary>
        ''' These properties, through Contratacion, are Double and read as 0 when never set. A
        ''' stored zero cannot be told apart from a value that was never loaded.
        ''' </summary>
        Private _ImsseInfonavit As Double
        ''' <summary>
        ''' A Double holds whole numbers exactly only up to 2^53. Beyond that, or for any fractional
        ''' value read from the column, the stored value may not match the source digit for digit.
        ''' </summary>
        Private _DatosdeNomina As Double
        Private _DatosdeRH As Double
        Private _DatosExtras As Double
        Private _RegistrodeNotas As Double
        Private _Reloj As Double
        Private _Contratacion As Double
        ''' <summary>
        ''' The file name or path is stored as given. Nothing checks that it exists or that it is
        ''' well formed.
        ''' </summary>
        Private _ArchivodeFoto As String
        Private _DescripcionDep As String
        Private _DescripcionPuesto As String
        Private _DescripcionSucursal As String
        ''' <summary>
        ''' IntegradoInfonavit and SueldoIntegrado are separate fields with separate columns.
        ''' Neither is computed from the other.
        ''' </summary>
        Private _IntegradoInfonavit As Double
        Private _Descripcion As String
        ''' <summary>
        ''' TipoTrabajador and Tipo are both free strings backed by cve columns. No list of allowed
        ''' values is enforced here, so comparisons against them should allow for case and spacing
        ''' differences.
        ''' </summary>
        Private _TipoTrabajador As String
        Private _Tipo As String
        ''' <summary>
        ''' Factor reads 0 when never set. Dividing a Double by it does not throw: 5 / 0 yields
        ''' Infinity and 0 / 0 yields NaN. Either result then spreads silently through later
        ''' arithmetic.
        ''' </summary>
        Private _Factor As Double
        Private _DescripcionEmpresa As String
        ''' <summary>
        ''' Empresa holds the key and DescripcionEmpresa the text, set separately. The same holds
        ''' for ClaveCentroCostos and DescripcionCentros.
        ''' </summary>
        Private _Empresa As String
        Private _ClaveCentroCostos As String
        Private _DescripcionCentros As String
        ''' <summary>
        ''' Activo is text, not a Boolean. Whatever value the column holds passes through here
        ''' unchanged.
        ''' </summary>
        Private _Activo As String
        ''' <summary>
        ''' FechaAlta is independent of FechaIngreso. Either can be Date.MinValue while the other
        ''' holds a real date.
        ''' </summary>
        Private _FechaAlta As Date
        ''' <summary>
        ''' FechaInicioPension, FhaOtorgaPension and FechaBaja are ordinary Date fields. When unset
        ''' they read as Date.MinValue, like every other date here.
        ''' </summary>
        Private _FechaInicioPension As Date
        Private _FhaOtorgaPension As Date
        ''' <summary>
        ''' NumerodeOficina is a Double, so any leading zeros or letters in an office number cannot
        ''' be kept in this field.
        ''' </summary>
        Private _NumerodeOficina As Double
        ''' <summary>
        ''' Valor, TipoPension and TratamientoPension are Double even where the values may be codes.
        ''' A code such as 2 is therefore compared as 2.0, and a code with letters cannot be stored.
        ''' </summary>
        Private _Valor As Double
        Private _TipoPension As Double
        Private _TratamientoPension As Double
        ''' <summary>
        ''' FechaBaja reads Date.MinValue for a record that has never had this date set. A check
        ''' such as FechaBaja &gt; Date.Today is therefore False for both a past date and an unset
        ''' one.
        ''' </summary>
        Private _FechaBaja As Date
        ''' <summary>
        ''' ANTIGUEDAD is a stored value, not one computed from FechaIngreso. After FechaIngreso
        ''' changes it keeps its old value until a caller sets it again.
        ''' </summary>
        Private _ANTIGUEDAD As Double
        Private _SueldoMensual As Double
        ''' <summary>
        ''' REQUISICION is a String backed by a column with a plain name. It may be Nothing on any
        ''' record where it was not assigned.
        ''' </summary>
        Private _REQUISICION As String
        ''' <summary>
        ''' The detail list starts as Nothing, not as an empty list. Assign a list before adding
        ''' rows or reading its Count.
        ''' </summary>
        Private _Detalle As List(Of CLS_ABCTrabajadoresDETInfo)
        ''' <summary>
        ''' Every property below follows the same pattern: the getter returns the field and the
        ''' setter overwrites it. None raises change notifications or keeps track of whether a value
        ''' was modified.
        ''' </summary>
        Public Property Id() As Int32
            Get
                Return _Id
            End Get
            Set(ByVal value As Int32)
                _Id = value
            End Set
        End Property
        ''' <summary>
        ''' Date values are copied in and out, so changing a Date read from here does not affect the
        ''' record. It has to be assigned back through the setter.
        ''' </summary>
        Public Property FechaIngreso() As Date
            Get
                Return _FechaIngreso
            End Get
            Set(ByVal value As Date)
                _FechaIngreso = value
            End Set
        End Property
        Public Property ApellidoPaterno() As String
            Get
                Return _ApellidoPaterno
            End Get
            Set(ByVal value As String)
                _ApellidoPaterno = value
            End Set
        End Property
        Public Property ApellidoMaterno() As String
            Get
                Return _ApellidoMaterno
            End Get
            Set(ByVal value As String)
                _ApellidoMaterno = value
            End Set
        End Property
        Public Property Nombre() As String
            Get
                Return _Nombre
            End Get
            Set(ByVal value As String)
                _Nombre = value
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
        Public Property Departamento() As String
            Get
                Return _Departamento
            End Get
            Set(ByVal value As String)
                _Departamento = value
            End Set
        End Property
        Public Property Puesto() As String
            Get
                Return _Puesto
            End Get
            Set(ByVal value As String)
                _Puesto = value
            End Set
        End Property
        Public Property Sucursal() As String
            Get
                Return _Sucursal
            End Get
            Set(ByVal value As String)
                _Sucursal = value
            End Set
        End Property
        Public Property SueldoDiario() As Double
            Get
                Return _SueldoDiario
            End Get
            Set(ByVal value As Double)
                _SueldoDiario = value
            End Set
        End Property
        Public Property SueldoVariable() As Double
            Get
                Return _SueldoVariable
            End Get
            Set(ByVal value As Double)
                _SueldoVariable = value
            End Set
        End Property
        Public Property SueldoIntegrado() As Double
            Get
                Return _SueldoIntegrado
            End Get
            Set(ByVal value As Double)
                _SueldoIntegrado = value
            End Set
        End Property
        Public Property ImsseInfonavit() As Double
            Get
                Return _ImsseInfonavit
            End Get
            Set(ByVal value As Double)
                _ImsseInfonavit = value
            End Set
        End Property
        Public Property DatosdeNomina() As Double
            Get
                Return _DatosdeNomina
            End Get
            Set(ByVal value As Double)
                _DatosdeNomina = value
            End Set
        End Property
        Public Property DatosdeRH() As Double
            Get
                Return _DatosdeRH
            End Get
            Set(ByVal value As Double)
                _DatosdeRH = value
            End Set
        End Property
        Public Property DatosExtras() As Double
            Get
                Return _DatosExtras
            End Get
            Set(ByVal value As Double)
                _DatosExtras = value
            End Set
        End Property
        Public Property RegistrodeNotas() As Double
            Get
                Return _RegistrodeNotas
            End Get
            Set(ByVal value As Double)
                _RegistrodeNotas = value
            End Set
        End Property
        Public Property Reloj() As Double
            Get
                Return _Reloj
            End Get
            Set(ByVal value As Double)
                _Reloj = value
            End Set
        End Property
        Public Property Contratacion() As Double
            Get
                Return _Contratacion
            End Get
            Set(ByVal value As Double)
                _Contratacion = value
            End Set
        End Property
        Public Property ArchivodeFoto() As String
            Get
                Return _ArchivodeFoto
            End Get
            Set(ByVal value As String)
                _ArchivodeFoto = value
            End Set
        End Property
        Public Property DescripcionDep() As String
            Get
                Return _DescripcionDep
            End Get
            Set(ByVal value As String)
                _DescripcionDep = value
            End Set
        End Property
        Public Property DescripcionPuesto() As String
            Get
                Return _DescripcionPuesto
            End Get
            Set(ByVal value As String)
                _DescripcionPuesto = value
            End Set
        End Property
        Public Property DescripcionSucursal() As String
            Get
                Return _DescripcionSucursal
            End Get
            Set(ByVal value As String)
                _DescripcionSucursal = value
            End Set
        End Property
        Public Property IntegradoInfonavit() As Double
            Get
                Return _IntegradoInfonavit
            End Get
            Set(ByVal value As Double)
                _IntegradoInfonavit = value
            End Set
        End Property
        Public Property Descripcion() As String
            Get
                Return _Descripcion
            End Get
            Set(ByVal value As String)
                _Descripcion = value
            End Set
        End Property
        Public Property TipoTrabajador() As String
            Get
                Return _TipoTrabajador
            End Get
            Set(ByVal value As String)
                _TipoTrabajador = value
            End Set
        End Property
        Public Property Tipo() As String
            Get
                Return _Tipo
            End Get
            Set(ByVal value As String)
                _Tipo = value
            End Set
        End Property
        Public Property Factor() As Double
            Get
                Return _Factor
            End Get
            Set(ByVal value As Double)
                _Factor = value
            End Set
        End Property
        Public Property DescripcionEmpresa() As String
            Get
                Return _DescripcionEmpresa
            End Get
            Set(ByVal value As String)
                _DescripcionEmpresa = value
            End Set
        End Property
        Public Property Empresa() As String
            Get
                Return _Empresa
            End Get
            Set(ByVal value As String)
                _Empresa = value
            End Set
        End Property
        Public Property ClaveCentroCostos() As String
            Get
                Return _ClaveCentroCostos
            End Get
            Set(ByVal value As String)
                _ClaveCentroCostos = value
            End Set
        End Property
        Public Property DescripcionCentros() As String
            Get
                Return _DescripcionCentros
            End Get
            Set(ByVal value As String)
                _DescripcionCentros = value
            End Set
        End Property
        Public Property Activo() As String
            Get
                Return _Activo
            End Get
            Set(ByVal value As String)
                _Activo = value
            End Set
        End Property
        Public Property FechaAlta() As Date
            Get
                Return _FechaAlta
            End Get
            Set(ByVal value As Date)
                _FechaAlta = value
            End Set
        End Property
        Public Property FechaInicioPension() As Date
            Get
                Return _FechaInicioPension
            End Get
            Set(ByVal value As Date)
                _FechaInicioPension = value
            End Set
        End Property
        Public Property FhaOtorgaPension() As Date
            Get
                Return _FhaOtorgaPension
            End Get
            Set(ByVal value As Date)
                _FhaOtorgaPension = value
            End Set
        End Property
        Public Property NumerodeOficina() As Double
            Get
                Return _NumerodeOficina
            End Get
            Set(ByVal value As Double)
                _NumerodeOficina = value
            End Set
        End Property
        Public Property Valor() As Double
            Get
                Return _Valor
            End Get
            Set(ByVal value As Double)
                _Valor = value
            End Set
        End Property
        Public Property TipoPension() As Double
            Get
                Return _TipoPension
            End Get
            Set(ByVal value As Double)
                _TipoPension = value
            End Set
        End Property
        Public Property TratamientoPension() As Double
            Get
                Return _TratamientoPension
            End Get
            Set(ByVal value As Double)
                _TratamientoPension = value
            End Set
        End Property
        Public Property FechaBaja() As Date
            Get
                Return _FechaBaja
            End Get
            Set(ByVal value As Date)
                _FechaBaja = value
            End Set
        End Property
        Public Property ANTIGUEDAD() As Double
            Get
                Return _ANTIGUEDAD
            End Get
            Set(ByVal value As Double)
                _ANTIGUEDAD = value
            End Set
        End Property
        Public Property SueldoMensual() As Double
            Get
                Return _SueldoMensual
            End Get
            Set(ByVal value As Double)
                _SueldoMensual = value
            End Set
        End Property
        Public Property REQUISICION() As String
            Get
                Return _REQUISICION
            End Get
            Set(ByVal value As String)
                _REQUISICION = value
            End Set
        End Property

        ''' <summary>
        ''' The getter returns the stored list itself. Rows added or removed through it change this
        ''' record.
        ''' </summary>
        Public Property Detalle() As List(Of CLS_ABCTrabajadoresDETInfo)
            Get
                ' Returns Nothing until the setter has run, so For Each over this property or a
                ' call to Add on it throws NullReferenceException on a fresh record.
                Return _Detalle
            End Get
            Set(ByVal value As List(Of CLS_ABCTrabajadoresDETInfo))
                ' Stores the caller's list reference, not a copy. After assignment the caller and
                ' the record see the same rows, and assigning Nothing puts the record back in its
                ' unset state.
                _Detalle = value
            End Set
        End Property
        ''' <summary>
        ''' Column names for reading and writing each property. The prefix follows the property
        ''' type: fha columns back Date properties, num columns back Double, and txt and cve columns
        ''' back String.
        ''' </summary>
        Public Class FieldNames
            ''' <summary>
            ''' Every class in this namespace maps Id to the column Num_Doc.
            ''' </summary>
            Public Const Id As String = "Num_Doc"
            ''' <summary>
            ''' These are Const members, so their values are inlined into every assembly that refers
            ''' to them. Changing a column name here takes effect elsewhere only after those
            ''' assemblies are recompiled.
            ''' </summary>
            Public Const FechaIngreso As String = "fha90"
            Public Const ApellidoPaterno As String = "txt91"
            Public Const ApellidoMaterno As String = "txt92"
            Public Const Nombre As String = "txt93"
            ''' <summary>
            ''' The cve constants back String key properties. A reader that converted these columns
            ''' to numbers would lose leading zeros that the String properties keep.
            ''' </summary>
            Public Const ClaveTrabajador As String = "cve107"
            Public Const Departamento As String = "cve109"
            Public Const Puesto As String = "cve110"
            Public Const Sucursal As String = "cve111"
            ''' <summary>
            ''' The three pay columns are numbered consecutively and in the same order as the
            ''' SueldoDiario, SueldoVariable and SueldoIntegrado fields. The order of the fields
            ''' does not depend on it.
            ''' </summary>
            Public Const SueldoDiario As String = "num65"
            Public Const SueldoVariable As String = "num66"
            Public Const SueldoIntegrado As String = "num67"
            ''' <summary>
            ''' num74 through num80 run in the same order as the seven Double properties from
            ''' ImsseInfonavit to Contratacion. Swapping two constants would load each value into
            ''' the other's property without any error.
            ''' </summary>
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
            ''' <summary>
            ''' Activo maps to a cve column and a String property. Whatever text the column holds is
            ''' passed through, and any comparison against it has to use that exact text.
            ''' </summary>
            Public Const Activo As String = "cve343"
            Public Const FechaAlta As String = "fha569"
            Public Const FechaInicioPension As String = "fha572"
            Public Const FhaOtorgaPension As String = "fha573"
            ''' <summary>
            ''' This constant is named NumerodeOficio. Lookups that build the constant name from the
            ''' property name will not match it.
            ''' </summary>
            Public Const NumerodeOficio As String = "num336"
            Public Const Valor As String = "num337"
            Public Const TipoPension As String = "num338"
            Public Const TratamientoPension As String = "num339"
            ''' <summary>
            ''' FechaBaja follows the fha prefix and backs a Date property. When this column has no
            ''' value, a reader that converts it to Date must choose what to store, since the
            ''' property cannot hold Nothing.
            ''' </summary>
            Public Const FechaBaja As String = "fha578"
            ''' <summary>
            ''' The last three columns use plain names instead of the prefix-and-number pattern. The
            ''' type of the column cannot be read from the name.
            ''' </summary>
            Public Const ANTIGUEDAD As String = "ANTIGUEDAD"
            ''' <summary>
            ''' SueldoMensual uses a lowercase name with an underscore. A lookup that compares
            ''' column names by exact case would need "sueldo_mensual" spelled exactly as it is
            ''' here.
            ''' </summary>
            Public Const SueldoMensual As String = "sueldo_mensual"
            Public Const REQUISICION As String = "REQUISICION"

        End Class
    End Class
#End Region


End Namespace
