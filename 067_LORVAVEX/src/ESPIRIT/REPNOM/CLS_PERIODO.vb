' Carries one payroll period plus the fields of one receipt line, and moves both between two
' databases. Period data comes in from the book connection: inline queries select dbDET46 rows,
' and the three object loaders copy the first row into a new CLS_PERIODO, turning SI/S flag text
' into Booleans and month names into 1 to 12, with GetPeriodoByTipoNominaFromBook_ handing its key
' on to GetPeriodoByClaveFromBook_. The other Shared readers call stored procedures on the system
' connection from MOD_GLOBAL.gCONFIG, and each call opens and disposes its own connection. Receipt
' lines go the other way: a caller fills the receipt properties and calls
' AfectaTablaInterfaceReciboNet once per line, with a connection string from the CLS_Config99 it
' passes. Every Catch here shows a message box instead of rethrowing, so callers see failure only
' as Nothing or as a missing write.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA

Namespace ESPIRIT.REPNOM
''' <summary>
''' Holds one payroll period together with the fields of one electronic payroll receipt line. The
''' period part covers dates, cutoff dates, day count, start/end flags and accumulation month.
''' Instance members only carry data. Shared functions wrap stored procedures on the system database
''' or inline queries on the book database, and return DataTables or loaded CLS_PERIODO objects.
''' </summary>
Public Class CLS_PERIODO
    ' Lo que esta copia no tiene (GetPeriodoActual, GetPeriodoActualEmpresa, GetPeriodoByClaveEmpresa, ...) lo da la de 014.
    Inherits Global.LORVAVEX.ESPIRIT.CLS_PERIODO
	''' <summary>
	''' Exposed as Id. None of the loaders in this class assigns it, so a period read from the book
	''' database reports Id 0 unless the caller sets it afterwards.
	''' </summary>
	Private nID As Integer = 0
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so reading Clave on a freshly constructed
    ''' object returns "" and string calls on it do not throw. The loaders replace it with the
    ''' stored cve64 text.
    ''' </summary>
    Private cclave_periodo As String = ""
    Private _categoria As String
	''' <summary>
	''' The period bounds come from fha64 and fha65. GetPeriodoByFechaFromBook_ treats both bounds
	''' as inclusive.
	''' </summary>
	Private dfecha_i As Date
	Private dfecha_f As Date
	''' <summary>
	''' The cutoff dates come from fha538 and fha539. Every loader reads them with CDate, so a NULL
	''' there prevents the period from loading.
	''' </summary>
	Private dfechaCorte_i As Date
	Private dfechaCorte_f As Date
	''' <summary>
	''' Dias holds num48 as stored and is not derived from the two dates. A period from the 1st to
	''' the 15th spans 15 calendar days counting both ends, but Dias reports whatever num48 holds
	''' for that row, after CInt rounding.
	''' </summary>
	Private ndias As Integer = 0
    ''' <summary>
    ''' The loaders set these flags only from the SI/S text columns. Each stays False unless its
    ''' column reads SI or S.
    ''' </summary>
    Private banio_inicio As Boolean = False
    Private banio_fin As Boolean = False
    Private bmes_inicio As Boolean = False
    Private bmes_fin As Boolean = False
	Private bbim_inicio As Boolean = False
	Private bbim_fin As Boolean = False
	Private bespecial As Boolean = False
	''' <summary>
	''' Starts at 1, but every loader below writes 0 for a missing or unrecognised month. The value
	''' 1 therefore survives only on objects created with New and filled by hand.
	''' </summary>
	Private nmes_acumula As Integer = 1
	''' <summary>
	''' No loader in this class fills Ejercicio. The timbrado and conciliation functions take the
	''' exercise year as an argument, so this property has no effect on what they send.
	''' </summary>
	Private _Ejercicio As Integer
    Private ntipo_nomina As Integer = 0
    ''' <summary>
    ''' The receipt fields from here down are set only through their properties. No loader in this
    ''' class touches them, so a period object returned by a FromBook_ function carries none of them
    ''' and cannot be sent by AfectaTablaInterfaceReciboNet until a caller fills them.
    ''' </summary>
    Private _SERIE As String
    Private _SUCURSAL As String
    Private _MONEDA As String
    Private _NOCONTROL As String
    Private _METODODEPAGO As String
    Private _CONDICIONESDEPAGO As String
    Private _FORMADEPAGO As String
    Private _EMISORCURP As String
    Private _EMISORRFC As String
    Private _RFC As String
    Private _RAZONSOCIAL As String
    Private _CALLE As String
    Private _NOEXTERIOR As String
    Private _NOINTERIOR As String
    Private _REFERENCIA As String
    Private _COLONIA As String
    Private _LOCALIDAD As String
    Private _MUNICIPIO As String
    Private _CLAVEENTFED As String
    Private _ESTADO As String
    Private _PAIS As String
    Private _CODIGOPOSTAL As String
    Private _EMAIL As String
    Private _CONCEPTOPAGO As String
    Private _TIPONOMINARN As String
    Private _REGISTROPATRONAL As String
    Private _RFCPATRONORIGEN As String
    Private _ORIGENRECURSO As String
    Private _NUMEMPLEADO As String
    Private _CURP As String
    Private _TIPOREGIMEN As String
    Private _NUMSEGURIDADSOCIAL As String
    Private _DEPARTAMENTO As String
    Private _CUENTABANCARIA As String
    Private _CLABE As String
    Private _BANCO As String
    Private _ANTIGUEDAD As String
    Private _PUESTO As String
    Private _TIPOCONTRATO As String
    Private _SINDICALIZADO As String
    Private _TIPOJORNADA As String
    Private _PERIODICIDADPAGO As String
    Private _SUBRFCLABORA As String
    Private _TIPOMOVIMIENTO As String
    Private _TIPOPERCEPCION_DEDUCCION As String
    Private _CLAVERN As String
    Private _CONCEPTO As String
    Private _TIPOINCAPACIDAD As String
    Private _TIPOHORASEXTRA As String
    Private _TIPOOTROPAGO As String
    Private _OTROPAGOCLAVE As String
    Private _OTROPAGOCONCEPTO As String
    Private _TIPORELACION As String
    Private _UUID As String
    Private _ESPIRIT_EMPRESA As String
    Private _ESPIRIT_SUCURSAL As String
    Private _ESPIRIT_PERIODO As String
    Private _ESPIRIT_TIPONOMINA As String
    ''' <summary>
    ''' The Double receipt amounts are sent unrounded. A value built as 0.1 + 0.2 reaches the
    ''' procedure as 0.30000000000000004, so any rounding to cents has to happen before the value is
    ''' assigned.
    ''' </summary>
    Private _TIPODECAMBIO As Double
    Private _SUBTOTAL As Double
    Private _IVAIMPORTE As Double
    Private _TOTAL As Double
    Private _MONTORECURSOPROPIO As Double
    Private _NUMDIASPAGADOS As Double
    Private _SALARIOBASECOTAPOR As Double
    Private _SALARIODIARIOINTEGRADO As Double
    Private _SUBPORCENTAJETIEMPO As Double
    Private _IMPORTEGRAVADO As Double
    Private _IMPORTEEXENTO As Double
    Private _ACCIONVALORMERCADO As Double
    Private _ACCIONPRECIOALOTORGARSE As Double
    Private _DESCUENTOINCAPACIDAD As Double
    Private _IMPORTEPAGADOHORASEXTRA As Double
    Private _JUBTOTALPAGADO As Double
    Private _JUBTOTALPARCIALIDAD As Double
    Private _JUBMONTODIARIO As Double
    Private _JUBINGRESOACUMULABLE As Double
    Private _JUBINGRESONOACUMULABLE As Double
    Private _SEPTOTALPAGADO As Double
    Private _SEPNUMANIOSSERVICIO As Double
    Private _SEPULTIMOSUELDOMENSORD As Double
    Private _SEPINGRESOACUMULABLE As Double
    Private _SEPINGRESONOACUMULABLE As Double
    Private _OTROPAGOIMPORTE As Double
    Private _OTROPAGOSUBSIDIOCAUSADO As Double
    Private _COMPENSACIONSALDOAFAVOR As Double
    Private _COMPENSASIONREMANENTESALFAV As Double
    Private _SUELDO_DIARIO As Double
    ''' <summary>
    ''' The receipt dates keep their time of day. Nothing truncates them before they become datetime
    ''' parameters, so a payment date set from Now carries its hours and minutes into the procedure.
    ''' </summary>
    Private _FECHAPAGO As Date
    Private _FECHAINICIALPAGO As Date
    Private _FECHAFINALPAGO As Date
    Private _FECHAINICIORELLABORAL As Date
    ''' <summary>
    ''' The Integer receipt fields start at 0 and are sent as 0 when left unset. An unset string
    ''' fails the whole send, and an unset date gives a value out of datetime range.
    ''' </summary>
    Private _RIESGOPUESTO As Integer
    Private _DIASINCAPACIDAD As Integer
    Private _DIASHORASEXTRA As Integer
    Private _HORASEXTRA As Integer
    Private _COMPENSACIONANIO As Integer

    ''' <summary>
    ''' Like every receipt property below, SERIE is a plain pass-through with no validation.
    ''' Whitespace is removed only at send time, so reading SERIE back returns any padding the
    ''' caller assigned.
    ''' </summary>
    Public Property SERIE() As String
        Get
            Return Me._SERIE
        End Get
        Set(ByVal Value As String)
            Me._SERIE = Value
        End Set
    End Property
    Public Property SUCURSAL() As String
        Get
            Return Me._SUCURSAL
        End Get
        Set(ByVal Value As String)
            Me._SUCURSAL = Value
        End Set
    End Property
    Public Property MONEDA() As String
        Get
            Return Me._MONEDA
        End Get
        Set(ByVal Value As String)
            Me._MONEDA = Value
        End Set
    End Property
    Public Property NOCONTROL() As String
        Get
            Return Me._NOCONTROL
        End Get
        Set(ByVal Value As String)
            Me._NOCONTROL = Value
        End Set
    End Property
    Public Property METODODEPAGO() As String
        Get
            Return Me._METODODEPAGO
        End Get
        Set(ByVal Value As String)
            Me._METODODEPAGO = Value
        End Set
    End Property
    Public Property CONDICIONESDEPAGO() As String
        Get
            Return Me._CONDICIONESDEPAGO
        End Get
        Set(ByVal Value As String)
            Me._CONDICIONESDEPAGO = Value
        End Set
    End Property
    Public Property FORMADEPAGO() As String
        Get
            Return Me._FORMADEPAGO
        End Get
        Set(ByVal Value As String)
            Me._FORMADEPAGO = Value
        End Set
    End Property
    Public Property EMISORCURP() As String
        Get
            Return Me._EMISORCURP
        End Get
        Set(ByVal Value As String)
            Me._EMISORCURP = Value
        End Set
    End Property
    Public Property EMISORRFC() As String
        Get
            Return Me._EMISORRFC
        End Get
        Set(ByVal Value As String)
            Me._EMISORRFC = Value
        End Set
    End Property
    ''' <summary>
    ''' RFC is separate from EMISORRFC, and each feeds its own parameter. Assigning one value to the
    ''' wrong property raises no error here and changes only what the procedure receives.
    ''' </summary>
    Public Property RFC() As String
        Get
            Return Me._RFC
        End Get
        Set(ByVal Value As String)
            Me._RFC = Value
        End Set
    End Property
    Public Property RAZONSOCIAL() As String
        Get
            Return Me._RAZONSOCIAL
        End Get
        Set(ByVal Value As String)
            Me._RAZONSOCIAL = Value
        End Set
    End Property
    Public Property CALLE() As String
        Get
            Return Me._CALLE
        End Get
        Set(ByVal Value As String)
            Me._CALLE = Value
        End Set
    End Property
    Public Property NOEXTERIOR() As String
        Get
            Return Me._NOEXTERIOR
        End Get
        Set(ByVal Value As String)
            Me._NOEXTERIOR = Value
        End Set
    End Property
    Public Property NOINTERIOR() As String
        Get
            Return Me._NOINTERIOR
        End Get
        Set(ByVal Value As String)
            Me._NOINTERIOR = Value
        End Set
    End Property
    Public Property REFERENCIA() As String
        Get
            Return Me._REFERENCIA
        End Get
        Set(ByVal Value As String)
            Me._REFERENCIA = Value
        End Set
    End Property
    Public Property COLONIA() As String
        Get
            Return Me._COLONIA
        End Get
        Set(ByVal Value As String)
            Me._COLONIA = Value
        End Set
    End Property
    Public Property LOCALIDAD() As String
        Get
            Return Me._LOCALIDAD
        End Get
        Set(ByVal Value As String)
            Me._LOCALIDAD = Value
        End Set
    End Property
    Public Property MUNICIPIO() As String
        Get
            Return Me._MUNICIPIO
        End Get
        Set(ByVal Value As String)
            Me._MUNICIPIO = Value
        End Set
    End Property
    Public Property CLAVEENTFED() As String
        Get
            Return Me._CLAVEENTFED
        End Get
        Set(ByVal Value As String)
            Me._CLAVEENTFED = Value
        End Set
    End Property
    Public Property ESTADO() As String
        Get
            Return Me._ESTADO
        End Get
        Set(ByVal Value As String)
            Me._ESTADO = Value
        End Set
    End Property
    Public Property PAIS() As String
        Get
            Return Me._PAIS
        End Get
        Set(ByVal Value As String)
            Me._PAIS = Value
        End Set
    End Property
    Public Property CODIGOPOSTAL() As String
        Get
            Return Me._CODIGOPOSTAL
        End Get
        Set(ByVal Value As String)
            Me._CODIGOPOSTAL = Value
        End Set
    End Property
    Public Property EMAIL() As String
        Get
            Return Me._EMAIL
        End Get
        Set(ByVal Value As String)
            Me._EMAIL = Value
        End Set
    End Property
    Public Property CONCEPTOPAGO() As String
        Get
            Return Me._CONCEPTOPAGO
        End Get
        Set(ByVal Value As String)
            Me._CONCEPTOPAGO = Value
        End Set
    End Property
    ''' <summary>
    ''' Text, independent of the numeric TipoNomina property that GetPeriodoActualFromBook_ fills
    ''' from cve63.
    ''' </summary>
    Public Property TIPONOMINARN() As String
        Get
            Return Me._TIPONOMINARN
        End Get
        Set(ByVal Value As String)
            Me._TIPONOMINARN = Value
        End Set
    End Property
    Public Property REGISTROPATRONAL() As String
        Get
            Return Me._REGISTROPATRONAL
        End Get
        Set(ByVal Value As String)
            Me._REGISTROPATRONAL = Value
        End Set
    End Property
    Public Property RFCPATRONORIGEN() As String
        Get
            Return Me._RFCPATRONORIGEN
        End Get
        Set(ByVal Value As String)
            Me._RFCPATRONORIGEN = Value
        End Set
    End Property
    Public Property ORIGENRECURSO() As String
        Get
            Return Me._ORIGENRECURSO
        End Get
        Set(ByVal Value As String)
            Me._ORIGENRECURSO = Value
        End Set
    End Property
    Public Property NUMEMPLEADO() As String
        Get
            Return Me._NUMEMPLEADO
        End Get
        Set(ByVal Value As String)
            Me._NUMEMPLEADO = Value
        End Set
    End Property
    Public Property CURP() As String
        Get
            Return Me._CURP
        End Get
        Set(ByVal Value As String)
            Me._CURP = Value
        End Set
    End Property
    Public Property TIPOREGIMEN() As String
        Get
            Return Me._TIPOREGIMEN
        End Get
        Set(ByVal Value As String)
            Me._TIPOREGIMEN = Value
        End Set
    End Property
    Public Property NUMSEGURIDADSOCIAL() As String
        Get
            Return Me._NUMSEGURIDADSOCIAL
        End Get
        Set(ByVal Value As String)
            Me._NUMSEGURIDADSOCIAL = Value
        End Set
    End Property
    Public Property DEPARTAMENTO() As String
        Get
            Return Me._DEPARTAMENTO
        End Get
        Set(ByVal Value As String)
            Me._DEPARTAMENTO = Value
        End Set
    End Property
    Public Property CUENTABANCARIA() As String
        Get
            Return Me._CUENTABANCARIA
        End Get
        Set(ByVal Value As String)
            Me._CUENTABANCARIA = Value
        End Set
    End Property
    Public Property CLABE() As String
        Get
            Return Me._CLABE
        End Get
        Set(ByVal Value As String)
            Me._CLABE = Value
        End Set
    End Property
    Public Property BANCO() As String
        Get
            Return Me._BANCO
        End Get
        Set(ByVal Value As String)
            Me._BANCO = Value
        End Set
    End Property
    Public Property ANTIGUEDAD() As String
        Get
            Return Me._ANTIGUEDAD
        End Get
        Set(ByVal Value As String)
            Me._ANTIGUEDAD = Value
        End Set
    End Property
    Public Property PUESTO() As String
        Get
            Return Me._PUESTO
        End Get
        Set(ByVal Value As String)
            Me._PUESTO = Value
        End Set
    End Property
    Public Property TIPOCONTRATO() As String
        Get
            Return Me._TIPOCONTRATO
        End Get
        Set(ByVal Value As String)
            Me._TIPOCONTRATO = Value
        End Set
    End Property
    Public Property SINDICALIZADO() As String
        Get
            Return Me._SINDICALIZADO
        End Get
        Set(ByVal Value As String)
            Me._SINDICALIZADO = Value
        End Set
    End Property
    Public Property TIPOJORNADA() As String
        Get
            Return Me._TIPOJORNADA
        End Get
        Set(ByVal Value As String)
            Me._TIPOJORNADA = Value
        End Set
    End Property
    Public Property PERIODICIDADPAGO() As String
        Get
            Return Me._PERIODICIDADPAGO
        End Get
        Set(ByVal Value As String)
            Me._PERIODICIDADPAGO = Value
        End Set
    End Property
    Public Property SUBRFCLABORA() As String
        Get
            Return Me._SUBRFCLABORA
        End Get
        Set(ByVal Value As String)
            Me._SUBRFCLABORA = Value
        End Set
    End Property
    Public Property TIPOMOVIMIENTO() As String
        Get
            Return Me._TIPOMOVIMIENTO
        End Get
        Set(ByVal Value As String)
            Me._TIPOMOVIMIENTO = Value
        End Set
    End Property
    Public Property TIPOPERCEPCION_DEDUCCION() As String
        Get
            Return Me._TIPOPERCEPCION_DEDUCCION
        End Get
        Set(ByVal Value As String)
            Me._TIPOPERCEPCION_DEDUCCION = Value
        End Set
    End Property
    ''' <summary>
    ''' Independent of Clave. Loading a period never changes CLAVERN, and assigning CLAVERN never
    ''' changes Clave.
    ''' </summary>
    Public Property CLAVERN() As String
        Get
            Return Me._CLAVERN
        End Get
        Set(ByVal Value As String)
            Me._CLAVERN = Value
        End Set
    End Property
    Public Property CONCEPTO() As String
        Get
            Return Me._CONCEPTO
        End Get
        Set(ByVal Value As String)
            Me._CONCEPTO = Value
        End Set
    End Property
    Public Property TIPOINCAPACIDAD() As String
        Get
            Return Me._TIPOINCAPACIDAD
        End Get
        Set(ByVal Value As String)
            Me._TIPOINCAPACIDAD = Value
        End Set
    End Property
    Public Property TIPOHORASEXTRA() As String
        Get
            Return Me._TIPOHORASEXTRA
        End Get
        Set(ByVal Value As String)
            Me._TIPOHORASEXTRA = Value
        End Set
    End Property
    Public Property TIPOOTROPAGO() As String
        Get
            Return Me._TIPOOTROPAGO
        End Get
        Set(ByVal Value As String)
            Me._TIPOOTROPAGO = Value
        End Set
    End Property
    Public Property OTROPAGOCLAVE() As String
        Get
            Return Me._OTROPAGOCLAVE
        End Get
        Set(ByVal Value As String)
            Me._OTROPAGOCLAVE = Value
        End Set
    End Property
    Public Property OTROPAGOCONCEPTO() As String
        Get
            Return Me._OTROPAGOCONCEPTO
        End Get
        Set(ByVal Value As String)
            Me._OTROPAGOCONCEPTO = Value
        End Set
    End Property
    Public Property TIPORELACION() As String
        Get
            Return Me._TIPORELACION
        End Get
        Set(ByVal Value As String)
            Me._TIPORELACION = Value
        End Set
    End Property
    Public Property UUID() As String
        Get
            Return Me._UUID
        End Get
        Set(ByVal Value As String)
            Me._UUID = Value
        End Set
    End Property
    Public Property ESPIRIT_EMPRESA() As String
        Get
            Return Me._ESPIRIT_EMPRESA
        End Get
        Set(ByVal Value As String)
            Me._ESPIRIT_EMPRESA = Value
        End Set
    End Property
    Public Property ESPIRIT_SUCURSAL() As String
        Get
            Return Me._ESPIRIT_SUCURSAL
        End Get
        Set(ByVal Value As String)
            Me._ESPIRIT_SUCURSAL = Value
        End Set
    End Property
    Public Property ESPIRIT_PERIODO() As String
        Get
            Return Me._ESPIRIT_PERIODO
        End Get
        Set(ByVal Value As String)
            Me._ESPIRIT_PERIODO = Value
        End Set
    End Property
    Public Property ESPIRIT_TIPONOMINA() As String
        Get
            Return Me._ESPIRIT_TIPONOMINA
        End Get
        Set(ByVal Value As String)
            Me._ESPIRIT_TIPONOMINA = Value
        End Set
    End Property
    ''' <summary>
    ''' Any Date is accepted here. A value earlier than 1753 is still held and is refused only when
    ''' AfectaTablaInterfaceReciboNet sends it.
    ''' </summary>
    Public Property FECHAPAGO() As Date
        Get
            Return Me._FECHAPAGO
        End Get
        Set(ByVal Value As Date)
            Me._FECHAPAGO = Value
        End Set
    End Property
    Public Property FECHAINICIALPAGO() As Date
        Get
            Return Me._FECHAINICIALPAGO
        End Get
        Set(ByVal Value As Date)
            Me._FECHAINICIALPAGO = Value
        End Set
    End Property
    Public Property FECHAFINALPAGO() As Date
        Get
            Return Me._FECHAFINALPAGO
        End Get
        Set(ByVal Value As Date)
            Me._FECHAFINALPAGO = Value
        End Set
    End Property
    Public Property FECHAINICIORELLABORAL() As Date
        Get
            Return Me._FECHAINICIORELLABORAL
        End Get
        Set(ByVal Value As Date)
            Me._FECHAINICIORELLABORAL = Value
        End Set
    End Property
    Public Property RIESGOPUESTO() As Integer
        Get
            Return Me._RIESGOPUESTO
        End Get
        Set(ByVal Value As Integer)
            Me._RIESGOPUESTO = Value
        End Set
    End Property
    Public Property DIASINCAPACIDAD() As Integer
        Get
            Return Me._DIASINCAPACIDAD
        End Get
        Set(ByVal Value As Integer)
            Me._DIASINCAPACIDAD = Value
        End Set
    End Property
    Public Property DIASHORASEXTRA() As Integer
        Get
            Return Me._DIASHORASEXTRA
        End Get
        Set(ByVal Value As Integer)
            Me._DIASHORASEXTRA = Value
        End Set
    End Property
    Public Property HORASEXTRA() As Integer
        Get
            Return Me._HORASEXTRA
        End Get
        Set(ByVal Value As Integer)
            Me._HORASEXTRA = Value
        End Set
    End Property
    Public Property COMPENSACIONANIO() As Integer
        Get
            Return Me._COMPENSACIONANIO
        End Get
        Set(ByVal Value As Integer)
            Me._COMPENSACIONANIO = Value
        End Set
    End Property
    Public Property TIPODECAMBIO() As Double
        Get
            Return Me._TIPODECAMBIO
        End Get
        Set(ByVal Value As Double)
            Me._TIPODECAMBIO = Value
        End Set
    End Property
    Public Property SUBTOTAL() As Double
        Get
            Return Me._SUBTOTAL
        End Get
        Set(ByVal Value As Double)
            Me._SUBTOTAL = Value
        End Set
    End Property
    Public Property IVAIMPORTE() As Double
        Get
            Return Me._IVAIMPORTE
        End Get
        Set(ByVal Value As Double)
            Me._IVAIMPORTE = Value
        End Set
    End Property
    Public Property TOTAL() As Double
        Get
            Return Me._TOTAL
        End Get
        Set(ByVal Value As Double)
            Me._TOTAL = Value
        End Set
    End Property
    Public Property MONTORECURSOPROPIO() As Double
        Get
            Return Me._MONTORECURSOPROPIO
        End Get
        Set(ByVal Value As Double)
            Me._MONTORECURSOPROPIO = Value
        End Set
    End Property
    ''' <summary>
    ''' Double, so fractional paid days such as 7.5 are kept. It is not taken from Dias, which is an
    ''' Integer filled by the period loaders.
    ''' </summary>
    Public Property NUMDIASPAGADOS() As Double
        Get
            Return Me._NUMDIASPAGADOS
        End Get
        Set(ByVal Value As Double)
            Me._NUMDIASPAGADOS = Value
        End Set
    End Property
    Public Property SALARIOBASECOTAPOR() As Double
        Get
            Return Me._SALARIOBASECOTAPOR
        End Get
        Set(ByVal Value As Double)
            Me._SALARIOBASECOTAPOR = Value
        End Set
    End Property
    Public Property SALARIODIARIOINTEGRADO() As Double
        Get
            Return Me._SALARIODIARIOINTEGRADO
        End Get
        Set(ByVal Value As Double)
            Me._SALARIODIARIOINTEGRADO = Value
        End Set
    End Property
    Public Property SUBPORCENTAJETIEMPO() As Double
        Get
            Return Me._SUBPORCENTAJETIEMPO
        End Get
        Set(ByVal Value As Double)
            Me._SUBPORCENTAJETIEMPO = Value
        End Set
    End Property
    Public Property IMPORTEGRAVADO() As Double
        Get
            Return Me._IMPORTEGRAVADO
        End Get
        Set(ByVal Value As Double)
            Me._IMPORTEGRAVADO = Value
        End Set
    End Property
    Public Property IMPORTEEXENTO() As Double
        Get
            Return Me._IMPORTEEXENTO
        End Get
        Set(ByVal Value As Double)
            Me._IMPORTEEXENTO = Value
        End Set
    End Property
    Public Property ACCIONVALORMERCADO() As Double
        Get
            Return Me._ACCIONVALORMERCADO
        End Get
        Set(ByVal Value As Double)
            Me._ACCIONVALORMERCADO = Value
        End Set
    End Property
    Public Property ACCIONPRECIOALOTORGARSE() As Double
        Get
            Return Me._ACCIONPRECIOALOTORGARSE
        End Get
        Set(ByVal Value As Double)
            Me._ACCIONPRECIOALOTORGARSE = Value
        End Set
    End Property
    Public Property DESCUENTOINCAPACIDAD() As Double
        Get
            Return Me._DESCUENTOINCAPACIDAD
        End Get
        Set(ByVal Value As Double)
            Me._DESCUENTOINCAPACIDAD = Value
        End Set
    End Property
    Public Property IMPORTEPAGADOHORASEXTRA() As Double
        Get
            Return Me._IMPORTEPAGADOHORASEXTRA
        End Get
        Set(ByVal Value As Double)
            Me._IMPORTEPAGADOHORASEXTRA = Value
        End Set
    End Property
    Public Property JUBTOTALPAGADO() As Double
        Get
            Return Me._JUBTOTALPAGADO
        End Get
        Set(ByVal Value As Double)
            Me._JUBTOTALPAGADO = Value
        End Set
    End Property
    Public Property JUBTOTALPARCIALIDAD() As Double
        Get
            Return Me._JUBTOTALPARCIALIDAD
        End Get
        Set(ByVal Value As Double)
            Me._JUBTOTALPARCIALIDAD = Value
        End Set
    End Property
    Public Property JUBMONTODIARIO() As Double
        Get
            Return Me._JUBMONTODIARIO
        End Get
        Set(ByVal Value As Double)
            Me._JUBMONTODIARIO = Value
        End Set
    End Property
    Public Property JUBINGRESOACUMULABLE() As Double
        Get
            Return Me._JUBINGRESOACUMULABLE
        End Get
        Set(ByVal Value As Double)
            Me._JUBINGRESOACUMULABLE = Value
        End Set
    End Property
    Public Property JUBINGRESONOACUMULABLE() As Double
        Get
            Return Me._JUBINGRESONOACUMULABLE
        End Get
        Set(ByVal Value As Double)
            Me._JUBINGRESONOACUMULABLE = Value
        End Set
    End Property
    Public Property SEPTOTALPAGADO() As Double
        Get
            Return Me._SEPTOTALPAGADO
        End Get
        Set(ByVal Value As Double)
            Me._SEPTOTALPAGADO = Value
        End Set
    End Property
    Public Property SEPNUMANIOSSERVICIO() As Double
        Get
            Return Me._SEPNUMANIOSSERVICIO
        End Get
        Set(ByVal Value As Double)
            Me._SEPNUMANIOSSERVICIO = Value
        End Set
    End Property
    Public Property SEPULTIMOSUELDOMENSORD() As Double
        Get
            Return Me._SEPULTIMOSUELDOMENSORD
        End Get
        Set(ByVal Value As Double)
            Me._SEPULTIMOSUELDOMENSORD = Value
        End Set
    End Property
    Public Property SEPINGRESOACUMULABLE() As Double
        Get
            Return Me._SEPINGRESOACUMULABLE
        End Get
        Set(ByVal Value As Double)
            Me._SEPINGRESOACUMULABLE = Value
        End Set
    End Property
    Public Property SEPINGRESONOACUMULABLE() As Double
        Get
            Return Me._SEPINGRESONOACUMULABLE
        End Get
        Set(ByVal Value As Double)
            Me._SEPINGRESONOACUMULABLE = Value
        End Set
    End Property
    Public Property OTROPAGOIMPORTE() As Double
        Get
            Return Me._OTROPAGOIMPORTE
        End Get
        Set(ByVal Value As Double)
            Me._OTROPAGOIMPORTE = Value
        End Set
    End Property
    Public Property OTROPAGOSUBSIDIOCAUSADO() As Double
        Get
            Return Me._OTROPAGOSUBSIDIOCAUSADO
        End Get
        Set(ByVal Value As Double)
            Me._OTROPAGOSUBSIDIOCAUSADO = Value
        End Set
    End Property
    Public Property COMPENSACIONSALDOAFAVOR() As Double
        Get
            Return Me._COMPENSACIONSALDOAFAVOR
        End Get
        Set(ByVal Value As Double)
            Me._COMPENSACIONSALDOAFAVOR = Value
        End Set
    End Property
    Public Property COMPENSASIONREMANENTESALFAV() As Double
        Get
            Return Me._COMPENSASIONREMANENTESALFAV
        End Get
        Set(ByVal Value As Double)
            Me._COMPENSASIONREMANENTESALFAV = Value
        End Set
    End Property
    ''' <summary>
    ''' Kept separately from SALARIODIARIOINTEGRADO and SALARIOBASECOTAPOR. None of the three is
    ''' computed from another in this class.
    ''' </summary>
    Public Property SUELDO_DIARIO() As Double
        Get
            Return Me._SUELDO_DIARIO
        End Get
        Set(ByVal Value As Double)
            Me._SUELDO_DIARIO = Value
        End Set
    End Property
    ''' <summary>
    ''' A plain pass-through. It starts as Nothing and is not read by any query or send in this
    ''' class.
    ''' </summary>
    Public Property categoria() As String
        Get
            Return Me._categoria
        End Get
        Set(ByVal Value As String)
            Me._categoria = Value
        End Set
    End Property
    Public Property Ejercicio() As Integer
        Get
            Return Me._Ejercicio
        End Get
        Set(ByVal Value As Integer)
            Me._Ejercicio = Value
        End Set
    End Property
    Public Property Id() As Integer
        Get
            Return Me.nID
        End Get
        Set(ByVal Value As Integer)
            Me.nID = Value
        End Set
    End Property
    ''' <summary>
    ''' Holds cve64 as loaded, untrimmed. GetPeriodoByTipoNominaFromBook_ trims it only for its own
    ''' reload.
    ''' </summary>
    Public Property Clave() As String
        Get
            Return Me.cclave_periodo
        End Get
        Set(ByVal Value As String)
            Me.cclave_periodo = Value
        End Set
    End Property
    ''' <summary>
    ''' The setter accepts any date. Nothing checks that FechaInicial falls on or before FechaFinal,
    ''' so a hand-filled object can hold a reversed range that GetPeriodoByFechaFromBook_ would
    ''' never return.
    ''' </summary>
    Public Property FechaInicial() As Date
        Get
            Return Me.dfecha_i
        End Get
        Set(ByVal Value As Date)
            Me.dfecha_i = Value
        End Set
    End Property
    Public Property FechaFinal() As Date
        Get
            Return Me.dfecha_f
        End Get
        Set(ByVal Value As Date)
            Me.dfecha_f = Value
        End Set
    End Property
    ''' <summary>
    ''' Filled from fha538 by every loader. It is kept apart from FechaInicial, so the cutoff range
    ''' can differ from the period range.
    ''' </summary>
    Public Property FechaCorteInicial() As Date
        Get
            Return Me.dfechaCorte_i
        End Get
        Set(ByVal Value As Date)
            Me.dfechaCorte_i = Value
        End Set
    End Property
    Public Property FechaCorteFinal() As Date
        Get
            Return Me.dfechaCorte_f
        End Get
        Set(ByVal Value As Date)
            Me.dfechaCorte_f = Value
        End Set
    End Property
	''' <summary>
	''' Whole days only. A loader reading 14.5 from num48 stores 14, because CInt rounds halves to
	''' the even neighbour.
	''' </summary>
	Public Property Dias() As Integer
		Get
			Return Me.ndias
		End Get
		Set(ByVal Value As Integer)
			Me.ndias = Value
		End Set
	End Property
	Public Property AnioInicio() As Boolean
		Get
			Return Me.banio_inicio
		End Get
		Set(ByVal Value As Boolean)
			Me.banio_inicio = Value
		End Set
	End Property
	Public Property AnioFin() As Boolean
		Get
			Return Me.banio_fin
		End Get
		Set(ByVal Value As Boolean)
			Me.banio_fin = Value
		End Set
	End Property
	''' <summary>
	''' Set to True by the loaders only when cve65, upper-cased and right-trimmed, equals SI or S. A
	''' value such as "si " therefore counts as True, while " SI" with a leading space does not.
	''' </summary>
	Public Property MesInicio() As Boolean
		Get
            Return Me.bmes_inicio
		End Get
		Set(ByVal Value As Boolean)
            Me.bmes_inicio = Value
		End Set
	End Property
	Public Property MesFin() As Boolean
		Get
            Return Me.bmes_fin
		End Get
		Set(ByVal Value As Boolean)
            Me.bmes_fin = Value
		End Set
	End Property
	Public Property BimestreInicio() As Boolean
		Get
            Return Me.bbim_inicio
		End Get
		Set(ByVal Value As Boolean)
            Me.bbim_inicio = Value
		End Set
	End Property
	Public Property BimestreFin() As Boolean
		Get
            Return Me.bbim_fin
		End Get
		Set(ByVal Value As Boolean)
            Me.bbim_fin = Value
		End Set
	End Property
	''' <summary>
	''' Comes from cve71 through the same SI/S test as the other flags. A NULL cve71 leaves it False
	''' rather than failing the load.
	''' </summary>
	Public Property Especial() As Boolean
		Get
			Return Me.bespecial
		End Get
		Set(ByVal Value As Boolean)
			Me.bespecial = Value
		End Set
	End Property
	''' <summary>
	''' Any integer is accepted. The loaders store only 0 to 12, with 0 for a missing or
	''' unrecognised month name.
	''' </summary>
	Public Property MesAcumula() As Integer
		Get
			Return Me.nmes_acumula
		End Get
		Set(ByVal Value As Integer)
			Me.nmes_acumula = Value
		End Set
	End Property
    ''' <summary>
    ''' Only GetPeriodoActualFromBook_ fills this, from cve63 through CInt. The other loaders leave
    ''' it at 0.
    ''' </summary>
    Public Property TipoNomina() As Integer
        Get
            Return Me.ntipo_nomina
        End Get
        Set(ByVal Value As Integer)
            Me.ntipo_nomina = Value
        End Set
    End Property

    ''' <summary>
    ''' After New, the receipt strings are Nothing, numbers are 0 and dates are Date.MinValue.
    ''' AfectaTablaInterfaceReciboNet needs every string and date set first.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Shared and parameterless. Like AfectaTablaInterfaceReciboNet, it takes the connection string
    ''' from the ConnObj passed in rather than from MOD_GLOBAL.gCONFIG. Any rows the procedure
    ''' returns are discarded.
    ''' </summary>
    Public Shared Sub CreaTablaInterfaceReciboNet_(ByVal ConnObj As PROCNASA.BusinessLayer.CLS_Config99)
        ' The four locals are declared here and created inside the Try, so a failure at any step
        ' still reaches the same Finally cleanup.
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Dim dt As New DataTable
        Try
            ' The connection string comes from the CLS_Config99 passed in, so this call reaches
            ' whichever system database that object names, even when MOD_GLOBAL.gCONFIG points
            ' somewhere else.
            Conn = New SqlConnection(ConnObj.SystemConnectionString)
            ' Open is inside the Try, so a bad connection string or an unreachable server is
            ' reported in the message box instead of being thrown to the caller.
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            ' CommandTimeout is measured in seconds, so 30000 is about 8 hours 20 minutes. The
            ' calling thread waits in Fill for up to that long before the error reaches the Catch.
            ' Every procedure call in this class uses the same value.
            cmd.CommandTimeout = 30000
            ' With StoredProcedure, CommandText holds only the procedure name. No parameters are
            ' added for this procedure.
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CreaTablaInterfaceReciboNet_"
            adp = New SqlDataAdapter(cmd)
            ' The connection is already open, so Fill uses it and leaves it open. The Finally
            ' block closes it afterwards.
            adp.Fill(dt)
        Catch ex As Exception
            MessageBox.Show("CreaTablaInterfaceReciboNet_ : " & ex.Message)
        Finally
            ' The Finally runs after success and after failure, closing the connection and then
            ' disposing the command, table, adapter and connection.
            Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            Conn.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Instance method: sends this object's receipt fields in a single procedure call. The
    ''' connection string comes from ConnObj, not from MOD_GLOBAL. Errors are shown in a message box
    ''' and are not rethrown.
    ''' </summary>
    Public Sub AfectaTablaInterfaceReciboNet(ByVal ConnObj As PROCNASA.BusinessLayer.CLS_Config99)
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Dim dt As New DataTable
        Try
            ' Opened fresh for each call. Sending many receipt lines means one connection open and
            ' close per line, each returned to the pool on Dispose.
            Conn = New SqlConnection(ConnObj.SystemConnectionString)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_AfectaTablaInterfaceReciboNet_"
            ' Every string field is trimmed before it is sent, so each one must be set before this
            ' call, at least to an empty string. A field left as Nothing throws on Trim, control
            ' jumps to the Catch, and nothing is written for this receipt line. Only
            ' cclave_periodo starts as an empty string; every receipt string starts as Nothing.
            cmd.Parameters.Add("@SERIE", Me._SERIE.Trim)
            cmd.Parameters.Add("@SUCURSAL", Me._SUCURSAL.Trim)
            cmd.Parameters.Add("@MONEDA", Me._MONEDA.Trim)
            ' Each parameter's SQL type is inferred from the .NET value. Double goes as float,
            ' Integer as int, Date as datetime and String as nvarchar. Changing a field's declared
            ' type changes what the procedure receives.
            cmd.Parameters.Add("@TIPODECAMBIO", Me._TIPODECAMBIO)
            ' Each text parameter takes the trimmed value, so "  A01  " assigned to NOCONTROL
            ' arrives as "A01". Empty strings go as empty nvarchar, not NULL.
            cmd.Parameters.Add("@NOCONTROL", Me._NOCONTROL.Trim)
            cmd.Parameters.Add("@METODODEPAGO", Me._METODODEPAGO.Trim)
            cmd.Parameters.Add("@CONDICIONESDEPAGO", Me._CONDICIONESDEPAGO.Trim)
            cmd.Parameters.Add("@FORMADEPAGO", Me._FORMADEPAGO.Trim)
            cmd.Parameters.Add("@EMISORCURP", Me._EMISORCURP.Trim)
            cmd.Parameters.Add("@EMISORRFC", Me._EMISORRFC.Trim)
            ' @EMISORRFC and @RFC are filled from two different fields. The procedure matches them
            ' by parameter name, not by the order they are added here.
            cmd.Parameters.Add("@RFC", Me._RFC.Trim)
            cmd.Parameters.Add("@RAZONSOCIAL", Me._RAZONSOCIAL.Trim)
            cmd.Parameters.Add("@CALLE", Me._CALLE.Trim)
            cmd.Parameters.Add("@NOEXTERIOR", Me._NOEXTERIOR.Trim)
            cmd.Parameters.Add("@NOINTERIOR", Me._NOINTERIOR.Trim)
            cmd.Parameters.Add("@REFERENCIA", Me._REFERENCIA.Trim)
            cmd.Parameters.Add("@COLONIA", Me._COLONIA.Trim)
            cmd.Parameters.Add("@LOCALIDAD", Me._LOCALIDAD.Trim)
            cmd.Parameters.Add("@MUNICIPIO", Me._MUNICIPIO.Trim)
            cmd.Parameters.Add("@CLAVEENTFED", Me._CLAVEENTFED.Trim)
            cmd.Parameters.Add("@ESTADO", Me._ESTADO.Trim)
            cmd.Parameters.Add("@PAIS", Me._PAIS.Trim)
            cmd.Parameters.Add("@CODIGOPOSTAL", Me._CODIGOPOSTAL.Trim)
            cmd.Parameters.Add("@EMAIL", Me._EMAIL.Trim)
            ' SUBTOTAL, IVAIMPORTE and TOTAL go as assigned and no sum is checked here. For
            ' example, 1000 and 160 with TOTAL set to 1100 reach the procedure unchanged.
            cmd.Parameters.Add("@SUBTOTAL", Me._SUBTOTAL)
            cmd.Parameters.Add("@IVAIMPORTE", Me._IVAIMPORTE)
            cmd.Parameters.Add("@TOTAL", Me._TOTAL)
            cmd.Parameters.Add("@CONCEPTOPAGO", Me._CONCEPTOPAGO.Trim)
            ' @TIPONOMINA is filled from the text property TIPONOMINARN, not from the numeric
            ' TipoNomina property. Nothing copies one into the other.
            cmd.Parameters.Add("@TIPONOMINA", Me._TIPONOMINARN.Trim)
            cmd.Parameters.Add("@REGISTROPATRONAL", Me._REGISTROPATRONAL.Trim)
            cmd.Parameters.Add("@RFCPATRONORIGEN", Me._RFCPATRONORIGEN.Trim)
            cmd.Parameters.Add("@ORIGENRECURSO", Me._ORIGENRECURSO.Trim)
            ' Sent as a float beside ORIGENRECURSO, which goes as text. Neither is checked against
            ' the other, so an amount is sent whatever the origin text holds.
            cmd.Parameters.Add("@MONTORECURSOPROPIO", Me._MONTORECURSOPROPIO)
            cmd.Parameters.Add("@NUMEMPLEADO", Me._NUMEMPLEADO.Trim)
            cmd.Parameters.Add("@CURP", Me._CURP.Trim)
            cmd.Parameters.Add("@TIPOREGIMEN", Me._TIPOREGIMEN.Trim)
            cmd.Parameters.Add("@NUMSEGURIDADSOCIAL", Me._NUMSEGURIDADSOCIAL.Trim)
            ' An unset Date field holds Date.MinValue, which is year 1. SQL Server datetime starts
            ' at year 1753, so FECHAPAGO, FECHAINICIALPAGO, FECHAFINALPAGO and
            ' FECHAINICIORELLABORAL must all be assigned first, or this parameter is rejected.
            cmd.Parameters.Add("@FECHAPAGO", Me._FECHAPAGO)
            cmd.Parameters.Add("@FECHAINICIALPAGO", Me._FECHAINICIALPAGO)
            cmd.Parameters.Add("@FECHAFINALPAGO", Me._FECHAFINALPAGO)
            ' The paid-day count goes as a float and can carry fractions, unlike the whole-day
            ' Dias a loaded period holds.
            cmd.Parameters.Add("@NUMDIASPAGADOS", Me._NUMDIASPAGADOS)
            cmd.Parameters.Add("@DEPARTAMENTO", Me._DEPARTAMENTO.Trim)
            cmd.Parameters.Add("@CUENTABANCARIA", Me._CUENTABANCARIA.Trim)
            cmd.Parameters.Add("@CLABE", Me._CLABE.Trim)
            cmd.Parameters.Add("@BANCO", Me._BANCO.Trim)
            cmd.Parameters.Add("@FECHAINICIORELLABORAL", Me._FECHAINICIORELLABORAL)
            ' ANTIGUEDAD is text, so it reaches the procedure exactly as the caller formatted it.
            ' No value is computed here from FECHAINICIORELLABORAL.
            cmd.Parameters.Add("@ANTIGUEDAD", Me._ANTIGUEDAD.Trim)
            cmd.Parameters.Add("@PUESTO", Me._PUESTO.Trim)
            cmd.Parameters.Add("@TIPOCONTRATO", Me._TIPOCONTRATO.Trim)
            cmd.Parameters.Add("@SINDICALIZADO", Me._SINDICALIZADO.Trim)
            cmd.Parameters.Add("@TIPOJORNADA", Me._TIPOJORNADA.Trim)
            cmd.Parameters.Add("@PERIODICIDADPAGO", Me._PERIODICIDADPAGO.Trim)
            cmd.Parameters.Add("@SALARIOBASECOTAPOR", Me._SALARIOBASECOTAPOR)
            ' RIESGOPUESTO is an Integer and goes as int. The two salary amounts around it are
            ' Doubles and go as float.
            cmd.Parameters.Add("@RIESGOPUESTO", Me._RIESGOPUESTO)
            cmd.Parameters.Add("@SALARIODIARIOINTEGRADO", Me._SALARIODIARIOINTEGRADO)
            cmd.Parameters.Add("@SUBRFCLABORA", Me._SUBRFCLABORA.Trim)
            cmd.Parameters.Add("@SUBPORCENTAJETIEMPO", Me._SUBPORCENTAJETIEMPO)
            cmd.Parameters.Add("@TIPOMOVIMIENTO", Me._TIPOMOVIMIENTO.Trim)
            cmd.Parameters.Add("@TIPOPERCEPCION_DEDUCCION", Me._TIPOPERCEPCION_DEDUCCION.Trim)
            ' @CLAVE is filled from CLAVERN, not from Clave, which holds the period key loaded
            ' from the book database.
            cmd.Parameters.Add("@CLAVE", Me._CLAVERN.Trim)
            cmd.Parameters.Add("@CONCEPTO", Me._CONCEPTO.Trim)
            ' Taxed and exempt amounts are separate floats. For a 1500 perception with 500 exempt,
            ' the caller assigns 1000 and 500, since nothing here splits the amount.
            cmd.Parameters.Add("@IMPORTEGRAVADO", Me._IMPORTEGRAVADO)
            cmd.Parameters.Add("@IMPORTEEXENTO", Me._IMPORTEEXENTO)
            cmd.Parameters.Add("@ACCIONVALORMERCADO", Me._ACCIONVALORMERCADO)
            cmd.Parameters.Add("@ACCIONPRECIOALOTORGARSE", Me._ACCIONPRECIOALOTORGARSE)
            ' Day and hour counts go as int. The matching amounts, DESCUENTOINCAPACIDAD and
            ' IMPORTEPAGADOHORASEXTRA, go as float.
            cmd.Parameters.Add("@DIASINCAPACIDAD", Me._DIASINCAPACIDAD)
            cmd.Parameters.Add("@TIPOINCAPACIDAD", Me._TIPOINCAPACIDAD.Trim)
            cmd.Parameters.Add("@DESCUENTOINCAPACIDAD", Me._DESCUENTOINCAPACIDAD)
            cmd.Parameters.Add("@DIASHORASEXTRA", Me._DIASHORASEXTRA)
            cmd.Parameters.Add("@TIPOHORASEXTRA", Me._TIPOHORASEXTRA.Trim)
            cmd.Parameters.Add("@HORASEXTRA", Me._HORASEXTRA)
            cmd.Parameters.Add("@IMPORTEPAGADOHORASEXTRA", Me._IMPORTEPAGADOHORASEXTRA)
            ' The JUB parameters are sent on every call, even for lines that have nothing to do
            ' with them. Unset values arrive as 0, not NULL.
            cmd.Parameters.Add("@JUBTOTALPAGADO", Me._JUBTOTALPAGADO)
            cmd.Parameters.Add("@JUBTOTALPARCIALIDAD", Me._JUBTOTALPARCIALIDAD)
            cmd.Parameters.Add("@JUBMONTODIARIO", Me._JUBMONTODIARIO)
            cmd.Parameters.Add("@JUBINGRESOACUMULABLE", Me._JUBINGRESOACUMULABLE)
            cmd.Parameters.Add("@JUBINGRESONOACUMULABLE", Me._JUBINGRESONOACUMULABLE)
            ' The SEP parameters follow the same rule as the JUB group: an unset value goes as 0.
            cmd.Parameters.Add("@SEPTOTALPAGADO", Me._SEPTOTALPAGADO)
            cmd.Parameters.Add("@SEPNUMANIOSSERVICIO", Me._SEPNUMANIOSSERVICIO)
            cmd.Parameters.Add("@SEPULTIMOSUELDOMENSORD", Me._SEPULTIMOSUELDOMENSORD)
            cmd.Parameters.Add("@SEPINGRESOACUMULABLE", Me._SEPINGRESOACUMULABLE)
            cmd.Parameters.Add("@SEPINGRESONOACUMULABLE", Me._SEPINGRESONOACUMULABLE)
            cmd.Parameters.Add("@TIPOOTROPAGO", Me._TIPOOTROPAGO.Trim)
            cmd.Parameters.Add("@OTROPAGOCLAVE", Me._OTROPAGOCLAVE.Trim)
            cmd.Parameters.Add("@OTROPAGOCONCEPTO", Me._OTROPAGOCONCEPTO.Trim)
            ' The other-payment amounts travel with their own TIPOOTROPAGO, OTROPAGOCLAVE and
            ' OTROPAGOCONCEPTO text. An unset key string stops the whole send at its Trim.
            cmd.Parameters.Add("@OTROPAGOIMPORTE", Me._OTROPAGOIMPORTE)
            cmd.Parameters.Add("@OTROPAGOSUBSIDIOCAUSADO", Me._OTROPAGOSUBSIDIOCAUSADO)
            cmd.Parameters.Add("@COMPENSACIONSALDOAFAVOR", Me._COMPENSACIONSALDOAFAVOR)
            ' The compensation year goes as an int between two float amounts. Parameter names, not
            ' their positions, tie each value to the procedure's arguments.
            cmd.Parameters.Add("@COMPENSACIONANIO", Me._COMPENSACIONANIO)
            cmd.Parameters.Add("@COMPENSASIONREMANENTESALFAV", Me._COMPENSASIONREMANENTESALFAV)
            cmd.Parameters.Add("@TIPORELACION", Me._TIPORELACION.Trim)
            cmd.Parameters.Add("@UUID", Me._UUID.Trim)
            ' The four ESPIRIT parameters are trimmed text like the rest. None is filled
            ' automatically from the period fields of this object.
            cmd.Parameters.Add("@ESPIRIT_EMPRESA", Me._ESPIRIT_EMPRESA.Trim)
            cmd.Parameters.Add("@ESPIRIT_SUCURSAL", Me._ESPIRIT_SUCURSAL.Trim)
            cmd.Parameters.Add("@ESPIRIT_PERIODO", Me._ESPIRIT_PERIODO.Trim)
            cmd.Parameters.Add("@ESPIRIT_TIPONOMINA", Me._ESPIRIT_TIPONOMINA.Trim)
            ' Last parameter. Adding a new one means declaring its field and property and adding
            ' it here under the name the procedure expects.
            cmd.Parameters.Add("@SUELDO_DIARIO", Me._SUELDO_DIARIO)
            adp = New SqlDataAdapter(cmd)
            ' Fill is used only to run the procedure; any result set lands in dt and is discarded.
            ' One call sends one receipt line built from the current field values.
            adp.Fill(dt)
        Catch ex As Exception
            ' The message box is the only signal that this receipt line failed. The caller gets no
            ' return value or exception to check.
            MessageBox.Show("CreaTablaInterfaceReciboNet_ : " & ex.Message)
        Finally
            Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            Conn.Dispose()
        End Try

    End Sub

#Region "TIMBRADO"
    ''' <summary>
    ''' The Shared readers in this class follow one pattern. Each opens a connection on
    ''' MOD_GLOBAL.gCONFIG.CONN_STRING_SIST, runs one stored procedure and fills a new DataTable.
    ''' When Fill fails, the message box is shown and the function returns Nothing, so callers must
    ''' check for Nothing. Here the month travels as trimmed text, not as a number.
    ''' </summary>
    Public Shared Function GetConsultaTimbradoDetalle(ByVal CveEmpresa As String, _
                                                      ByVal Ejercicio As Integer, _
                                                       ByVal Mes As String) As DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Dim dt As New DataTable
        Try
            ' Unlike the two receipt methods, the readers from here on take their connection
            ' string from MOD_GLOBAL.gCONFIG, so it must be set before the first call.
            Conn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_XML_ConsultaTimbradoDetalle_"
            ' The company key and the month are trimmed text and the exercise is an int. A month
            ' passed as "3" and one passed as "03" therefore reach the procedure as different
            ' strings.
            cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@EJERCICIO", Ejercicio)
            cmd.Parameters.Add("@MES", Mes.Trim)
            adp = New SqlDataAdapter(cmd)
            ' The rows and columns in dt are whatever the detail procedure returns. No column
            ' names are checked here.
            adp.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetConsultaTimbradoDetalle : " & ex.Message)
        Finally
            Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            Conn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Takes the same three arguments as GetConsultaTimbradoDetalle but runs the confronta
    ''' procedure. The result columns depend on that procedure.
    ''' </summary>
    Public Shared Function GetConsultaTimbradoConfronta(ByVal CveEmpresa As String, _
                                                        ByVal Ejercicio As Integer, _
                                                        ByVal Mes As String) As DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Dim dt As New DataTable
        Try
            Conn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_XML_ConsultaTimbradoConfronta_"
            ' Same parameter names and types as the detail call. The only difference is the
            ' procedure name.
            cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@EJERCICIO", Ejercicio)
            cmd.Parameters.Add("@MES", Mes.Trim)
            adp = New SqlDataAdapter(cmd)
            adp.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetConsultaTimbradoConfronta : " & ex.Message)
        Finally
            Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            Conn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Yearly variant: only company and exercise are sent. Any grouping by month is done by the
    ''' procedure.
    ''' </summary>
    Public Shared Function GetAcumuladoTimbrado(ByVal CveEmpresa As String, _
                                                        ByVal Ejercicio As Integer) As DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Dim dt As New DataTable
        Try
            Conn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_XML_ConsultaTimbradoAnual_"
            ' No @MES parameter is added. Passing a month to this procedure would need a new
            ' parameter here.
            cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@EJERCICIO", Ejercicio)
            adp = New SqlDataAdapter(cmd)
            adp.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetAcumuladoTimbrado : " & ex.Message)
        Finally
            Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            Conn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Sends no parameters, so the procedure alone decides which workers are reported.
    ''' </summary>
    Public Shared Function GetTrabNoExisten() As DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Dim dt As New DataTable
        Try
            Conn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            ' No Parameters.Add call runs before Fill.
            cmd.CommandText = "sp_XML_ConsultaTrabajadoresNoExisten_"
            adp = New SqlDataAdapter(cmd)
            adp.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabNoExisten : " & ex.Message)
        Finally
            Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            Conn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' All five keys are sent as trimmed text. The procedure alone interprets the values of Opcion.
    ''' </summary>
    Public Shared Function GetManifiestoDetalle(ByVal CveGrupo As String, ByVal CveEmpresa As String, ByVal TipoNom As String, ByVal CvePer As String, ByVal Opcion As String) As DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Dim dt As New DataTable
        Try
            Conn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetManifiestoDetalle_"
            ' Payroll type and period key go as text here, unlike the TipoNomina property on this
            ' object, which is an Integer.
            cmd.Parameters.Add("@CVEGRUPO", CveGrupo.Trim)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@TIPONOMINA", TipoNom.Trim)
            cmd.Parameters.Add("@CVEPERIODO", CvePer.Trim)
            ' Opcion is a String, so "1" and " 1 " both arrive as "1" after Trim.
            cmd.Parameters.Add("@OPCION", Opcion.Trim)
            adp = New SqlDataAdapter(cmd)
            adp.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetManifiestoDetalle : " & ex.Message)
        Finally
            Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            Conn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Same five arguments as GetManifiestoDetalle, sent to the caratula procedure instead.
    ''' </summary>
    Public Shared Function GetCaratulaNominaDetalle(ByVal CveGrupo As String, ByVal CveEmpresa As String, ByVal TipoNom As String, ByVal CvePer As String, ByVal Opcion As String) As DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Dim dt As New DataTable
        Try
            Conn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            ' Identical parameter block to GetManifiestoDetalle. Only the procedure name differs,
            ' so both must be changed together if a key is added.
            cmd.CommandText = "sp_CLS_CALCULO_GetCaratulaNominaDetalle_"
            cmd.Parameters.Add("@CVEGRUPO", CveGrupo.Trim)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@TIPONOMINA", TipoNom.Trim)
            cmd.Parameters.Add("@CVEPERIODO", CvePer.Trim)
            cmd.Parameters.Add("@OPCION", Opcion.Trim)
            adp = New SqlDataAdapter(cmd)
            adp.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCaratulaNominaDetalle : " & ex.Message)
        Finally
            Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            Conn.Dispose()
        End Try
    End Function
#End Region

#Region "Conciliacion"
    'GeneraConciliacionMensual
    'sp_CONCILIACION_AcumuladosDetalles_
    Public Shared Function GeneraConciliacionMensual(ByVal CveEmpresa As String, _
                                                       ByVal Ejercicio As Integer, _
                                                       ByVal LetMes As String, _
                                                       ByVal Nummes As Integer, _
                                                       ByVal TipoNomina As String, _
                                                       ByVal VerDiferencias As String, _
                                                       ByVal Operacion As Integer) As DataTable
        ' Each call opens its own connection and runs one procedure. Nothing is held between a
        ' GeneraConciliacionMensual call and a later GetConciliacionMensual call.
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Dim dt As New DataTable
        Try
            Conn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CONCILIACION_AcumuladosDetalles_"
            ' The company key is trimmed and the exercise goes as an int, matching the other
            ' readers.
            cmd.Parameters.Add("@cveEmpresa", CveEmpresa.Trim)
            cmd.Parameters.Add("@ejercicio", Ejercicio)
            ' The month goes twice, as the text LetMes and as the number Nummes. Nothing here
            ' checks that the two agree. VerDiferencias is sent as trimmed text and Operacion as
            ' an int.
            cmd.Parameters.Add("@Letmes", LetMes.Trim)
            cmd.Parameters.Add("@Nummes", Nummes)
            cmd.Parameters.Add("@tiponom", TipoNomina.Trim)
            cmd.Parameters.Add("@VerDife", VerDiferencias.Trim)
            ' Operacion is an int whose meanings are defined in the procedure. One function serves
            ' every value the procedure accepts.
            cmd.Parameters.Add("@Operacion", Operacion)
            adp = New SqlDataAdapter(cmd)
            ' Whatever rows the procedure returns become the caller's table. A procedure that
            ' returns no rows gives an empty table, not Nothing.
            adp.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GeneraConciliacionMensual : " & ex.Message)
        Finally
            Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            Conn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Takes a single key and none of GeneraConciliacionMensual's company, exercise or month
    ''' arguments, so the caller must already hold the key.
    ''' </summary>
    Public Shared Function GetConciliacionMensual(ByVal clave As String) As DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Dim dt As New DataTable
        Try
            Conn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GetCONCILIACION_Acumulados_"
            ' The single key is trimmed before it is sent, so keys that differ only in surrounding
            ' spaces look the same to the procedure.
            cmd.Parameters.Add("@clave", clave.Trim)
            adp = New SqlDataAdapter(cmd)
            adp.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetConciliacionMensual : " & ex.Message)
        Finally
            Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            Conn.Dispose()
        End Try
    End Function
#End Region

#Region "CONCEPTOS NO CALCULADOS"
    ''' <summary>
    ''' Takes company, payroll type and period key. GetPeriodosNoCalculados takes the first two
    ''' without a period, and BorraConceptosNoCalculados works by row ID.
    ''' </summary>
    Public Shared Function GetConceptosNoCalculados(ByVal CveEmpresa As String, ByVal TipoNomina As String, ByVal CvePeriodo As String) As DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Dim dt As New DataTable
        Try
            Conn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CONCEPTOS_NoCalculados_"
            ' Concepts are selected by company, payroll type and period key, all sent as trimmed
            ' text.
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@TIPONOMINA", TipoNomina.Trim)
            cmd.Parameters.Add("@CVEPERIODO", CvePeriodo.Trim)
            adp = New SqlDataAdapter(cmd)
            ' Rows come back as the procedure shapes them. On failure the caller gets Nothing, not
            ' an empty table.
            adp.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetConceptosNoCalculados : " & ex.Message)
        Finally
            Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            Conn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Two keys instead of three. The caller gets one table for the whole company and payroll type.
    ''' </summary>
    Public Shared Function GetPeriodosNoCalculados(ByVal CveEmpresa As String, ByVal TipoNomina As String) As DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Dim dt As New DataTable
        Try
            Conn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            ' Period is not a parameter here; the procedure returns the uncalculated periods for
            ' the company and payroll type.
            cmd.CommandText = "sp_CLS_CONCEPTOS_PeriodosNoCalculados_"
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@TIPONOMINA", TipoNomina.Trim)
            adp = New SqlDataAdapter(cmd)
            adp.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetPeriodosNoCalculados : " & ex.Message)
        Finally
            Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            Conn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Sends one ID as an int and returns 0 once the procedure has run.
    ''' </summary>
    Public Shared Function BorraConceptosNoCalculados(ByVal id As Integer) As Integer
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Dim dt As New DataTable
        Try
            Conn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CONCEPTOS_BorraNoCalculados_"
            ' The ID goes untouched as an int. Unlike the text keys elsewhere, there is nothing to
            ' trim.
            cmd.Parameters.Add("@ID", id)
            adp = New SqlDataAdapter(cmd)
            ' Fill only runs the delete procedure for the given ID; any rows it returns are
            ' discarded.
            adp.Fill(dt)
            Return 0
        Catch ex As Exception
            MessageBox.Show("GetConceptosNoCalculados : " & ex.Message)
        Finally
            Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            Conn.Dispose()
        End Try
    End Function
#End Region

#Region "FUNCIONES PARA USO DIRECTO A LA BD DE BOOK"
    ''' <summary>
    ''' The functions in this region send inline SQL text through DataAccess.SqlHelper to the book
    ''' connection string. On any exception they show a message box and return Nothing.
    ''' </summary>
    Public Shared Function GetTipoNominasFromBook_() As DataTable
        Dim str As String
        Dim tb As DataTable
        Try
            ' LEFT OUTER JOIN keeps payroll types whose txt61 key has no matching detail row;
            ' their FECHA_I and FECHA_F come back NULL. Headers with a NULL txt61 are left out
            ' entirely.
            str = "SELECT E.cve63 AS CLAVE_TIPO_NOMINA, E.txt60 AS descripcion, E.txt61 AS CLAVE_PERIODO, D.fha64 AS FECHA_I, D.fha65 AS FECHA_F " &
                  "FROM dbo.dbENC46 E LEFT OUTER JOIN dbo.dbDET46 D ON E.NUM_DOC = D.NUM_DOC AND E.txt61 = D.cve64 " &
                  "WHERE(E.txt61 Is Not NULL)"

            ' ExecuteDatatable runs the SQL text against the book connection string. This query
            ' takes no values from the caller, so it runs exactly as written.
            tb = DataAccess.SqlHelper.ExecuteDatatable(str, MOD_GLOBAL.gCONFIG.CONN_STRING_BOOK)
            ' A header matched by two detail rows with the same NUM_DOC and cve64 appears twice in
            ' this table.
            Return tb
        Catch ex As Exception
            MessageBox.Show("GetTipoNominasFromBook_ : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' No header table is joined, so the result has no payroll type column. The estado text is
    ''' returned as stored, in whatever case it was saved.
    ''' </summary>
    Public Shared Function GetCatalogoPeriodosFromBook_() As DataTable
        Dim str As String
        Dim tb As DataTable
        Try
            ' Periods of every payroll type come back mixed together and in no set order. Only
            ' rows with NUM_DOC greater than 0 are included.
            str = "SELECT cve64 AS CLAVE_PERIODO, fha64 AS fecha_inicial, fha65 AS fecha_final, num48 AS dias, txt388 AS estado FROM dbo.dbDET46 WHERE (NUM_DOC > 0)"

            ' The caller gets every period with NUM_DOC above 0. An empty book table gives an
            ' empty DataTable, not Nothing.
            tb = DataAccess.SqlHelper.ExecuteDatatable(str, MOD_GLOBAL.gCONFIG.CONN_STRING_BOOK)
            Return tb
        Catch ex As Exception
            MessageBox.Show("GetTipoNominasFromBook_ : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Same columns as GetCatalogoPeriodosFromBook_, limited to closed periods. Because SQL
    ''' Server's = ignores trailing spaces, a stored "cerrado " still matches, but " CERRADO" with a
    ''' leading space does not.
    ''' </summary>
    Public Shared Function GetCatalogoPeriodosCerradosFromBook_() As DataTable
        Dim str As String
        Dim tb As DataTable
        Try
            ' UPPER makes the CERRADO match case-insensitive. Rows whose txt388 is NULL never
            ' match and are excluded.
            str = "SELECT cve64 AS CLAVE_PERIODO, fha64 AS fecha_inicial, fha65 AS fecha_final, num48 AS dias, txt388 AS estado " &
                  "FROM dbo.dbDET46 WHERE (NUM_DOC > 0) and (UPPER(txt388) = 'CERRADO')"

            tb = DataAccess.SqlHelper.ExecuteDatatable(str, MOD_GLOBAL.gCONFIG.CONN_STRING_BOOK)
            Return tb
        Catch ex As Exception
            MessageBox.Show("GetTipoNominasFromBook_ : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Limits the closed periods to one payroll type by joining the header on NUM_DOC and matching
    ''' cve63. Unlike GetPeriodoActualFromBook_, it does not require txt61 = cve64, so every closed
    ''' period of that type qualifies, not just the one its header names.
    ''' </summary>
    Public Shared Function GetCatalogoPeriodosCerradosFromBook2_(ByVal CveTipoNom As String) As DataTable
        Dim str As String
        Dim tb As DataTable
        Try
            ' Doubling single quotes keeps the payroll type key inside the string literal. In SQL
            ' Server, LEN ignores trailing spaces, so keys with up to 3 visible characters are
            ' excluded whatever their padding. Only periods whose estado upper-cases to CERRADO
            ' are returned.
            str = "SELECT " &
                        "dn.cve64 AS CLAVE_PERIODO, dn.fha64 AS fecha_inicial, dn.fha65 AS fecha_final, dn.num48 AS dias, dn.txt388 AS estado " &
                        "FROM dbENC46 tn inner join dbDET46 dn ON tn.NUM_DOC = dn.NUM_DOC " &
                        "WHERE (tn.cve63 = '" & CveTipoNom.Trim.Replace("'", "''") & "') and (dn.NUM_DOC > 0) and (UPPER(dn.txt388) = 'CERRADO') and (LEN(cve64 ) > 3) "

            ' The key is compared after Trim, so " Q1" and "Q1" select the same headers. The key
            ' is not upper-cased here, so whether case counts depends on the column's collation.
            tb = DataAccess.SqlHelper.ExecuteDatatable(str, MOD_GLOBAL.gCONFIG.CONN_STRING_BOOK)
            Return tb
        Catch ex As Exception
            MessageBox.Show("GetTipoNominasFromBook_ : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Takes no argument. The current period is whichever detail row a header names in txt61, so
    ''' changing txt61 on a header changes which period this function returns.
    ''' </summary>
    Public Shared Function GetPeriodoActualFromBook_() As CLS_PERIODO
        Dim cPeriodo As CLS_PERIODO
        Dim str As String
        Dim tb As DataTable
        Try
            ' A flag column becomes 1 only when its text, upper-cased and right-trimmed, is 'SI'
            ' or 'S'. NULL, 'NO', blanks or any other text give 0, and CBool below turns 1 into
            ' True and 0 into False. The mapping is cve65/cve66 for month start/end, cve69/cve70
            ' for two-month start/end, cve67/cve68 for year start/end, and cve71 for special. The
            ' join on E.txt61 = D.cve64 keeps, for each header, only the detail row named by its
            ' txt61. The inner join to dbENC45 drops periods whose num49 has no match. There is no
            ' ORDER BY, so with several headers the row read below is whichever the server returns
            ' first.
            str = "SELECT   D.cve64 AS CLAVE_PERIODO, D.fha64 AS fecha_inicial, D.fha65 AS fecha_final, D.num48 AS dias," & _
            "(CASE WHEN UPPER(RTRIM(cve65))='SI' OR UPPER(RTRIM(cve65))='S' THEN 1 ELSE 0 END) AS mes_inicia," & _
            "(CASE WHEN UPPER(RTRIM(cve66))='SI' OR UPPER(RTRIM(cve66))='S' THEN 1 ELSE 0 END) AS mes_final," & _
            "(CASE WHEN UPPER(RTRIM(cve69))='SI' OR UPPER(RTRIM(cve69))='S' THEN 1 ELSE 0 END) AS bim_inicia," & _
            "(CASE WHEN UPPER(RTRIM(cve70))='SI' OR UPPER(RTRIM(cve70))='S' THEN 1 ELSE 0 END) AS bim_final," & _
            "(CASE WHEN UPPER(RTRIM(cve67))='SI' OR UPPER(RTRIM(cve67))='S' THEN 1 ELSE 0 END) AS anio_inicia," & _
            "(CASE WHEN UPPER(RTRIM(cve68))='SI' OR UPPER(RTRIM(cve68))='S' THEN 1 ELSE 0 END) AS anio_final," & _
            "(CASE WHEN UPPER(RTRIM(cve71))='SI' OR UPPER(RTRIM(cve71))='S' THEN 1 ELSE 0 END) AS especial," & _
            "D.fha538 AS fecha_corte_i, D.fha539 AS fecha_corte_f, P.cve73 AS mes_acumulacion, E.cve63 AS tipo_nomina " & _
            "FROM dbo.dbENC46 E INNER JOIN dbo.dbDET46 D ON E.NUM_DOC=D.NUM_DOC AND E.txt61=D.cve64 INNER JOIN dbo.dbENC45 P ON D.num49 = P.NUM_DOC" & _
            " WHERE(E.NUM_DOC > 0)"

            tb = DataAccess.SqlHelper.ExecuteDatatable(str, MOD_GLOBAL.gCONFIG.CONN_STRING_BOOK)
            If tb IsNot Nothing Then
                ' Only the first row is read. With an empty result or a Nothing table, cPeriodo is
                ' never assigned and the function returns Nothing.
                If tb.Rows.Count > 0 Then
                    Dim dr As DataRow = tb.Rows(0)
                    ' A fresh object is built, so the receipt fields, Id, Ejercicio and categoria
                    ' keep their defaults and only the period fields below are filled.
                    cPeriodo = New CLS_PERIODO
                    ' A NULL in any column read with CStr, CDate, CInt or CBool throws here. The
                    ' Catch shows the message and the function returns Nothing, so a single NULL
                    ' date, cutoff date or day count loses the whole period.
                    cPeriodo.Clave = CStr(dr("CLAVE_PERIODO"))
                    ' A NULL fha64 makes CDate throw here, and the period is lost even though its
                    ' key was already read.
                    cPeriodo.FechaInicial = CDate(dr("fecha_inicial"))
                    cPeriodo.FechaFinal = CDate(dr("fecha_final"))
                    ' If num48 is fractional, CInt rounds to the nearest even number: 14.5 gives
                    ' 14 and 15.5 gives 16.
                    cPeriodo.Dias = CInt(dr("dias"))
                    ' The SQL CASE has already reduced each flag to 1 or 0, so CBool never sees
                    ' the raw SI/S text.
                    cPeriodo.MesInicio = CBool(dr("mes_inicia"))
                    cPeriodo.MesFin = CBool(dr("mes_final"))
                    cPeriodo.BimestreInicio = CBool(dr("bim_inicia"))
                    cPeriodo.BimestreFin = CBool(dr("bim_final"))
                    cPeriodo.AnioInicio = CBool(dr("anio_inicia"))
                    cPeriodo.AnioFin = CBool(dr("anio_final"))
                    cPeriodo.Especial = CBool(dr("especial"))
                    ' Cutoff dates are read last among the dates, so a NULL here fails the load
                    ' after the flags have been copied. The half-built object is discarded,
                    ' because only Nothing is returned from the Catch.
                    cPeriodo.FechaCorteInicial = CDate(dr("fecha_corte_i"))
                    cPeriodo.FechaCorteFinal = CDate(dr("fecha_corte_f"))
                    ' tipo_nomina is converted with CInt, so cve63 must hold a number or numeric
                    ' text. Leading zeros are lost, so "007" becomes 7. Non-numeric text ends the
                    ' load through the Catch.
                    cPeriodo.TipoNomina = CInt(dr("tipo_nomina"))
                    ' A NULL accumulation month becomes the text "0" and falls to Case Else. The
                    ' match is exact and case-sensitive after Trim, so "Enero" or "ENE" also gives
                    ' 0. IIf evaluates both branches every time, which is harmless here because
                    ' neither branch has side effects.
                    Dim m As String = CStr(IIf(Not IsDBNull(dr("mes_acumulacion")), dr("mes_acumulacion"), 0))
                    Select Case m.Trim
                        Case "ENERO"
                            cPeriodo.MesAcumula = 1
                        Case "FEBRERO"
                            cPeriodo.MesAcumula = 2
                        Case "MARZO"
                            cPeriodo.MesAcumula = 3
                        Case "ABRIL"
                            cPeriodo.MesAcumula = 4
                        Case "MAYO"
                            cPeriodo.MesAcumula = 5
                        Case "JUNIO"
                            cPeriodo.MesAcumula = 6
                        Case "JULIO"
                            cPeriodo.MesAcumula = 7
                        Case "AGOSTO"
                            cPeriodo.MesAcumula = 8
                        Case "SEPTIEMBRE"
                            cPeriodo.MesAcumula = 9
                        Case "OCTUBRE"
                            cPeriodo.MesAcumula = 10
                        Case "NOVIEMBRE"
                            cPeriodo.MesAcumula = 11
                        Case "DICIEMBRE"
                            cPeriodo.MesAcumula = 12
                        ' 0 means the month was missing or not recognised. This overrides the
                        ' field's starting value of 1, so a loaded period never reports 1 unless
                        ' the text was ENERO.
                        Case Else
                            cPeriodo.MesAcumula = 0
                    End Select
                End If
            End If
            ' Returns the object filled from the first row, or Nothing when no row was found.
            Return cPeriodo
        Catch ex As Exception
            MessageBox.Show("GetPeriodoActualFromBook_: " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Runs two queries, each on its own connection. This one finds the period key that the header
    ''' of the given type names, and GetPeriodoByClaveFromBook_ then loads that period in full.
    ''' </summary>
    Public Shared Function GetPeriodoByTipoNominaFromBook_(ByVal TipoNomina As String) As CLS_PERIODO
        Dim cPeriodo As CLS_PERIODO
        Dim str As String
        Dim tb As DataTable
        Try
            ' This query reads only the key of the period each header names through txt61. The
            ' first row's key is trimmed and reloaded through GetPeriodoByClaveFromBook_, which
            ' supplies the flags, cutoff dates and accumulation month that this query does not
            ' select.
            str = "SELECT dbo.dbENC46.cve63 AS CLAVE_TIPO_NOMINA, dbo.dbDET46.cve64 AS CLAVE_PERIODO, dbo.dbDET46.fha64 AS fecha_inicial, dbo.dbDET46.fha65 AS fecha_final, " & _
                  "dbo.dbDET46.num48 AS dias, dbo.dbDET46.fha538 AS fecha_corte_i, dbo.dbDET46.fha539 AS fecha_corte_f " & _
                  "FROM dbo.dbENC46 INNER JOIN dbo.dbDET46 ON dbo.dbENC46.NUM_DOC = dbo.dbDET46.NUM_DOC AND dbo.dbENC46.txt61 = dbo.dbDET46.cve64 " & _
                  "WHERE(dbo.dbENC46.NUM_DOC > 0) AND (dbo.dbENC46.cve63=@TIPO_NOMINA) "

            ' Unlike the other book functions, this one binds the type as a real parameter and
            ' fills through its own SqlDataAdapter. Given a connection string, the adapter opens
            ' and closes the connection inside Fill.
            tb = New DataTable
            Using da As New SqlDataAdapter(str, MOD_GLOBAL.gCONFIG.CONN_STRING_BOOK)
                ' AddWithValue sends the trimmed key as nvarchar, so " 01 " and "01" select the
                ' same header.
                da.SelectCommand.Parameters.AddWithValue("@TIPO_NOMINA", Trim(TipoNomina))
                da.Fill(tb)
            End Using
            ' tb was created just above and cannot be Nothing here. The row count alone decides
            ' whether a reload happens.
            If tb IsNot Nothing Then
                If tb.Rows.Count > 0 Then
                    Dim dr As DataRow = tb.Rows(0)
                    ' The key is trimmed before the reload, so padding stored in cve64 does not
                    ' reach the equality test in GetPeriodoByClaveFromBook_.
                    Dim clave As String = Trim(CStr(dr("CLAVE_PERIODO")))
                    ' The reload does not read cve63, so a caller that needs the payroll type has
                    ' to keep its own TipoNomina argument rather than read it from the result.
                    cPeriodo = GetPeriodoByClaveFromBook_(clave)
                End If
            End If
            ' Nothing is returned when the query gives no rows, or when GetPeriodoByClaveFromBook_
            ' finds no period for that key.
            Return cPeriodo
        Catch ex As Exception
            MessageBox.Show("GetPeriodoByTipoNomina_: " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Looks up the key in dbDET46 without the header table. If the same key exists under more than
    ''' one NUM_DOC, the first row the server returns is loaded.
    ''' </summary>
    Public Shared Function GetPeriodoByClaveFromBook_(ByVal ClavePeriodo As String) As CLS_PERIODO
        Dim cPeriodo As CLS_PERIODO
        Dim str As String
        Dim tb As DataTable
        Try
            ' The key is trimmed and its single quotes doubled before being compared with =
            ' against cve64. The flag columns map as in GetPeriodoActualFromBook_. There is no
            ' header join here, so TipoNomina stays at 0 on the returned object.
            str = "SELECT   D.cve64 AS CLAVE_PERIODO, D.fha64 AS fecha_inicial, D.fha65 AS fecha_final, D.num48 AS dias," & _
            "(CASE WHEN UPPER(RTRIM(cve65))='SI' OR UPPER(RTRIM(cve65))='S' THEN 1 ELSE 0 END) AS mes_inicia," & _
            "(CASE WHEN UPPER(RTRIM(cve66))='SI' OR UPPER(RTRIM(cve66))='S' THEN 1 ELSE 0 END) AS mes_final," & _
            "(CASE WHEN UPPER(RTRIM(cve69))='SI' OR UPPER(RTRIM(cve69))='S' THEN 1 ELSE 0 END) AS bim_inicia," & _
            "(CASE WHEN UPPER(RTRIM(cve70))='SI' OR UPPER(RTRIM(cve70))='S' THEN 1 ELSE 0 END) AS bim_final," & _
            "(CASE WHEN UPPER(RTRIM(cve67))='SI' OR UPPER(RTRIM(cve67))='S' THEN 1 ELSE 0 END) AS anio_inicia," & _
            "(CASE WHEN UPPER(RTRIM(cve68))='SI' OR UPPER(RTRIM(cve68))='S' THEN 1 ELSE 0 END) AS anio_final," & _
            "(CASE WHEN UPPER(RTRIM(cve71))='SI' OR UPPER(RTRIM(cve71))='S' THEN 1 ELSE 0 END) AS especial," & _
            "D.fha538 AS fecha_corte_i, D.fha539 AS fecha_corte_f, P.cve73 AS mes_acumulacion " & _
            "FROM dbo.dbDET46 D INNER JOIN dbo.dbENC45 P ON D.num49 = P.NUM_DOC" & _
            " WHERE(D.NUM_DOC > 0) AND (D.cve64='" & ClavePeriodo.Trim.Replace("'", "''") & "')"


            ' The key is written into the SQL text, so each distinct key gives a distinct
            ' statement. The inner join to dbENC45 drops a period whose num49 has no match, which
            ' also yields Nothing.
            tb = DataAccess.SqlHelper.ExecuteDatatable(str, MOD_GLOBAL.gCONFIG.CONN_STRING_BOOK)
            If tb IsNot Nothing Then
                If tb.Rows.Count > 0 Then
                    Dim dr As DataRow = tb.Rows(0)
                    cPeriodo = New CLS_PERIODO
                    ' Clave takes the stored cve64, not the argument. If the column holds trailing
                    ' spaces, a call with "Q01" can return "Q01  ".
                    cPeriodo.Clave = CStr(dr("CLAVE_PERIODO"))
                    cPeriodo.FechaInicial = CDate(dr("fecha_inicial"))
                    cPeriodo.FechaFinal = CDate(dr("fecha_final"))
                    ' Day count conversion matches GetPeriodoActualFromBook_. A NULL num48 ends
                    ' the load through the Catch.
                    cPeriodo.Dias = CInt(dr("dias"))
                    cPeriodo.MesInicio = CBool(dr("mes_inicia"))
                    cPeriodo.MesFin = CBool(dr("mes_final"))
                    cPeriodo.BimestreInicio = CBool(dr("bim_inicia"))
                    cPeriodo.BimestreFin = CBool(dr("bim_final"))
                    cPeriodo.AnioInicio = CBool(dr("anio_inicia"))
                    cPeriodo.AnioFin = CBool(dr("anio_final"))
                    cPeriodo.Especial = CBool(dr("especial"))
                    cPeriodo.FechaCorteInicial = CDate(dr("fecha_corte_i"))
                    cPeriodo.FechaCorteFinal = CDate(dr("fecha_corte_f"))
                    ' The same month-name mapping as in GetPeriodoActualFromBook_. Any change to
                    ' accepted month spellings has to be made in all three loaders.
                    Dim m As String = CStr(IIf(Not IsDBNull(dr("mes_acumulacion")), dr("mes_acumulacion"), 0))
                    Select Case m.Trim
                        Case "ENERO"
                            cPeriodo.MesAcumula = 1
                        Case "FEBRERO"
                            cPeriodo.MesAcumula = 2
                        Case "MARZO"
                            cPeriodo.MesAcumula = 3
                        Case "ABRIL"
                            cPeriodo.MesAcumula = 4
                        Case "MAYO"
                            cPeriodo.MesAcumula = 5
                        Case "JUNIO"
                            cPeriodo.MesAcumula = 6
                        Case "JULIO"
                            cPeriodo.MesAcumula = 7
                        Case "AGOSTO"
                            cPeriodo.MesAcumula = 8
                        Case "SEPTIEMBRE"
                            cPeriodo.MesAcumula = 9
                        Case "OCTUBRE"
                            cPeriodo.MesAcumula = 10
                        Case "NOVIEMBRE"
                            cPeriodo.MesAcumula = 11
                        Case "DICIEMBRE"
                            cPeriodo.MesAcumula = 12
                        Case Else
                            cPeriodo.MesAcumula = 0
                    End Select
                End If
            End If
            ' Nothing comes back for an unknown key, for a period whose accumulation header is
            ' missing, or after any conversion failure.
            Return cPeriodo
        Catch ex As Exception
            MessageBox.Show("GetPeriodoByClaveFromBook_: " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Finds the period containing one date. No payroll type is given, so periods of every type
    ''' compete and the first matching row wins.
    ''' </summary>
    Public Shared Function GetPeriodoByFechaFromBook_(ByVal Fecha As Date) As CLS_PERIODO
        Dim cPeriodo As CLS_PERIODO
        Dim str As String
        Dim tb As DataTable
        Try
            ' The date is written into the SQL text in yyyyMMdd form, which the server reads the
            ' same under any language setting, and any time of day is dropped. Both bounds are inclusive,
            ' so a date equal to a period's first or last day matches that period. Periods whose
            ' trimmed key is 3 characters or fewer are excluded. If periods overlap, the first row
            ' returned is used.
            str = "SELECT D.cve64 AS CLAVE_PERIODO, D.fha64 AS fecha_inicial, D.fha65 AS fecha_final, D.num48 AS dias," & _
            "(CASE WHEN UPPER(RTRIM(cve65))='SI' OR UPPER(RTRIM(cve65))='S' THEN 1 ELSE 0 END) AS mes_inicia," & _
            "(CASE WHEN UPPER(RTRIM(cve66))='SI' OR UPPER(RTRIM(cve66))='S' THEN 1 ELSE 0 END) AS mes_final," & _
            "(CASE WHEN UPPER(RTRIM(cve69))='SI' OR UPPER(RTRIM(cve69))='S' THEN 1 ELSE 0 END) AS bim_inicia," & _
            "(CASE WHEN UPPER(RTRIM(cve70))='SI' OR UPPER(RTRIM(cve70))='S' THEN 1 ELSE 0 END) AS bim_final," & _
            "(CASE WHEN UPPER(RTRIM(cve67))='SI' OR UPPER(RTRIM(cve67))='S' THEN 1 ELSE 0 END) AS anio_inicia," & _
            "(CASE WHEN UPPER(RTRIM(cve68))='SI' OR UPPER(RTRIM(cve68))='S' THEN 1 ELSE 0 END) AS anio_final," & _
            "(CASE WHEN UPPER(RTRIM(cve71))='SI' OR UPPER(RTRIM(cve71))='S' THEN 1 ELSE 0 END) AS especial," & _
            "D.fha538 AS fecha_corte_i, D.fha539 AS fecha_corte_f, P.cve73 AS mes_acumulacion " & _
            "FROM dbo.dbDET46 D INNER JOIN dbo.dbENC45 P ON D.num49 = P.NUM_DOC" & _
            " WHERE(D.NUM_DOC > 0) AND (D.fha64<='" & Format(Fecha, "yyyyMMdd") & "') AND (D.fha65>='" & Format(Fecha, "yyyyMMdd") & "') AND (LEN(RTRIM(D.cve64))>3)"

            ' For 2024-03-15, both comparisons use '20240315'. A period from 20240301 to 20240315
            ' matches, and so does one from 20240315 to 20240331.
            tb = DataAccess.SqlHelper.ExecuteDatatable(str, MOD_GLOBAL.gCONFIG.CONN_STRING_BOOK)
            If tb IsNot Nothing Then
                If tb.Rows.Count > 0 Then
                    Dim dr As DataRow = tb.Rows(0)
                    cPeriodo = New CLS_PERIODO
                    ' Clave is taken as stored. Keys of four or more characters are the only ones
                    ' that can reach this point, because of the LEN filter in the query.
                    cPeriodo.Clave = CStr(dr("CLAVE_PERIODO"))
                    cPeriodo.FechaInicial = CDate(dr("fecha_inicial"))
                    cPeriodo.FechaFinal = CDate(dr("fecha_final"))
                    cPeriodo.Dias = CInt(dr("dias"))
                    cPeriodo.MesInicio = CBool(dr("mes_inicia"))
                    cPeriodo.MesFin = CBool(dr("mes_final"))
                    cPeriodo.BimestreInicio = CBool(dr("bim_inicia"))
                    cPeriodo.BimestreFin = CBool(dr("bim_final"))
                    cPeriodo.AnioInicio = CBool(dr("anio_inicia"))
                    cPeriodo.AnioFin = CBool(dr("anio_final"))
                    cPeriodo.Especial = CBool(dr("especial"))
                    cPeriodo.FechaCorteInicial = CDate(dr("fecha_corte_i"))
                    cPeriodo.FechaCorteFinal = CDate(dr("fecha_corte_f"))
                    Dim m As String = CStr(IIf(Not IsDBNull(dr("mes_acumulacion")), dr("mes_acumulacion"), 0))
                    Select Case m.Trim
                        Case "ENERO"
                            cPeriodo.MesAcumula = 1
                        Case "FEBRERO"
                            cPeriodo.MesAcumula = 2
                        Case "MARZO"
                            cPeriodo.MesAcumula = 3
                        Case "ABRIL"
                            cPeriodo.MesAcumula = 4
                        Case "MAYO"
                            cPeriodo.MesAcumula = 5
                        Case "JUNIO"
                            cPeriodo.MesAcumula = 6
                        Case "JULIO"
                            cPeriodo.MesAcumula = 7
                        Case "AGOSTO"
                            cPeriodo.MesAcumula = 8
                        Case "SEPTIEMBRE"
                            cPeriodo.MesAcumula = 9
                        Case "OCTUBRE"
                            cPeriodo.MesAcumula = 10
                        Case "NOVIEMBRE"
                            cPeriodo.MesAcumula = 11
                        Case "DICIEMBRE"
                            cPeriodo.MesAcumula = 12
                        Case Else
                            cPeriodo.MesAcumula = 0
                    End Select
                End If
            End If
            ' Nothing when no period covers the date, for example a date in a gap between two
            ' periods or one before the first period.
            Return cPeriodo
        Catch ex As Exception
            MessageBox.Show("GetPeriodoByClaveFromBook_: " & ex.Message)
        Finally
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Reads periods through a stored procedure on the system connection, unlike the FromBook_
    ''' functions, which query dbDET46 with inline SQL on the book connection.
    ''' </summary>
    Public Shared Function GetPeriodosByTipoNomina(ByVal TipoNomina As String) As DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Dim dt As New DataTable
        Try
            Conn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_rpt_GetPeriodosByTipoNomina_"
            ' The payroll type key is trimmed before it is sent. The procedure decides which
            ' periods are listed and in what order.
            cmd.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim)
            adp = New SqlDataAdapter(cmd)
            ' Rows are whatever the procedure returns. On failure the caller gets Nothing.
            adp.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetConceptosPeriodoActual : " & ex.Message)
        Finally
            Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            Conn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Adds a company key to the call that GetPeriodosByTipoNomina makes. Both keys are trimmed
    ''' text.
    ''' </summary>
    Public Shared Function GetPeriodosByTipoNominaEmpresa(ByVal TipoNomina As String, ByVal CveEmpresa As String) As DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Dim dt As New DataTable
        Try
            Conn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_rpt_GetPeriodosByTipoNominaEmpresa_"
            ' Both keys are sent as trimmed text. The company filter is applied inside the
            ' procedure.
            cmd.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            adp = New SqlDataAdapter(cmd)
            ' An empty result is an empty DataTable. Nothing is returned only when an exception
            ' reached the Catch.
            adp.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetPeriodosByTipoNominaEmpresa : " & ex.Message)
        Finally
            Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            Conn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Same arguments and same handling as GetPeriodosByTipoNominaEmpresa. It differs only in the
    ''' procedure it calls.
    ''' </summary>
    Public Shared Function GetPeriodosByTipoNominaEmpresaUltimo(ByVal TipoNomina As String, ByVal CveEmpresa As String) As DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Dim dt As New DataTable
        Try
            Conn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            ' Takes the same arguments as GetPeriodosByTipoNominaEmpresa. Which period counts as
            ' the last one is decided inside the procedure.
            cmd.CommandText = "sp_rpt_GetPeriodosByTipoNominaEmpresaUltimo_"
            cmd.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            adp = New SqlDataAdapter(cmd)
            ' The caller still receives a DataTable, not a single period object, even if the
            ' procedure returns one row.
            adp.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetPeriodosByTipoNominaEmpresaUltimo : " & ex.Message)
        Finally
            Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            Conn.Dispose()
        End Try
    End Function
End Class
End Namespace
