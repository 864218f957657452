' Holds a flat set of payroll and company settings in private fields behind plain get/set
' properties, plus three shared helpers that query stored procedures over the
' gCONFIG.CONN_STRING_SIST connection. No property validates or converts anything: each setter
' stores the value as given and each getter returns it, so the field initializers are the only
' defaults an instance has until a caller fills it. The shared functions never touch instance
' state. Each opens its own connection, runs one stored procedure, fills a DataTable and then
' closes and disposes its objects. Exceptions are shown in a message box instead of being
' rethrown, so on failure a caller gets a fallback value or Nothing.
Imports System.Data.SqlClient

Namespace ESPIRIT
Partial Public Class CLS_PARAMETROS

    ''' <summary>
    ''' The company and branch keys start as empty strings, not Nothing, so string members such as
    ''' Trim or Length work on them before anything is assigned.
    ''' </summary>
    Private _CLAVE_COMPANIA As String = ""
    Private _CLAVE_SUCURSAL As String = ""
    ''' <summary>
    ''' The minimum-wage Doubles start at 0. A caller that reads one before assigning it gets zero
    ''' rather than an error.
    ''' </summary>
    Private _minimo_df As Double = 0
    Private _minimo_zona As Double = 0
    ''' <summary>
    ''' _minimo_fronterizo and _zona have no initializer. The Double still starts at 0 by language
    ''' default, but the String starts as Nothing rather than an empty string, unlike
    ''' _SINDICALIZADOS below.
    ''' </summary>
    Private _minimo_fronterizo As Double
    Private _zona As String
    Private _SINDICALIZADOS As String = ""
    Private _CONFIANZA As String

    ''' <summary>
    ''' _cuota_sindical_c backs CuotaSindicalMonto and _cuota_sindical_p backs
    ''' CuotaSindicalPorcentaje. Both start at 0, as do the inscription and both life-insurance
    ''' amounts.
    ''' </summary>
    Private _cuota_sindical_c As Double = 0
    Private _cuota_sindical_p As Double = 0
    Private _inscripcion_sindical As Double = 0
    Private _seguroVida_sindicato As Double = 0
    Private _seguroVida_confianza As Double = 0


    ''' <summary>
    ''' Each of the four groups that follow (vales despensa, fondo ahorro, premio puntual, premio
    ''' asistencia) has one Double per suffix Sp, Sc, Cp and Cc. Every one defaults to 0 and is
    ''' exposed by a property ending in the same suffix.
    ''' </summary>
    Private _vales_despensa_Sp As Double = 0
    Private _vales_despensa_Sc As Double = 0
    Private _vales_despensa_Cp As Double = 0
    Private _vales_despensa_Cc As Double = 0

    Private _fondo_ahorro_Sp As Double = 0
    Private _fondo_ahorro_Sc As Double = 0
    Private _fondo_ahorro_Cp As Double = 0
    Private _fondo_ahorro_Cc As Double = 0

    Private _premio_puntual_Sp As Double = 0
    Private _premio_puntual_Sc As Double = 0
    Private _premio_puntual_Cp As Double = 0
    Private _premio_puntual_Cc As Double = 0

    Private _premio_asistencia_Sp As Double = 0
    Private _premio_asistencia_Sc As Double = 0
    Private _premio_asistencia_Cp As Double = 0
    Private _premio_asistencia_Cc As Double = 0

    ''' <summary>
    ''' These numeric settings start at 0 and are never clamped. A negative or oversized value set
    ''' through their properties is stored unchanged.
    ''' </summary>
    Private _factor_subcidio As Double = 0
    Private _prima_dominical As Double = 0
    Private _cuartos_extras As Double = 0
    ''' <summary>
    ''' _descuento_comedor is explicitly False. _primaDom_automatica and _pago_confianza are too,
    ''' and _pago_sindical also starts False by language default even though it has no initializer.
    ''' </summary>
    Private _descuento_comedor As Boolean = False
    Private _alimentos As Double = 0
    ''' <summary>
    ''' The no-paga lists for fondo start as empty strings, so NoPagaFondoDepto and
    ''' NoPagaFondoPuesto never return Nothing unless a caller assigns Nothing.
    ''' </summary>
    Private _noPaga_fondo_Depto As String = ""
    Private _noPaga_fondo_Puesto As String = ""
    ''' <summary>
    ''' _modo_operacion has no initializer, so Modo_Operacion returns Nothing until assigned, unlike
    ''' the neighbouring string fields that start empty.
    ''' </summary>
    Private _modo_operacion As String
    Private _primaDom_automatica As Boolean = False
    Private _polizaSeguro_infonavit As Double = 0
    Private _conceptos_2pSn As String = ""
    ''' <summary>
    ''' _2pSn_p backs the public property _2PorcientoSobreNomina, whose name keeps the leading
    ''' underscore. _conceptos_2pSn backs Conceptos2pSn.
    ''' </summary>
    Private _2pSn_p As Double = 0
    Private _conceptos_prevision As String = ""

    ''' <summary>
    ''' The three tipo corte fields start as empty strings and are read back unchanged by
    ''' TipoCorteAusentismo, TipoCorteVacaciones and TipoCorteIncapacidades.
    ''' </summary>
    Private _tipo_corte_ause As String = ""
    Private _tipo_corte_vaca As String = ""
    Private _tipo_corte_incap As String = ""

    Private _pago_confianza As Boolean = False
    Private _pago_sindical As Boolean
    ''' <summary>
    ''' _trab_p_punt and _trab_p_asis have no initializer, so Trab_p_punt and Trab_p_asis return
    ''' Nothing on a fresh instance.
    ''' </summary>
    Private _trab_p_punt As String
    Private _trab_p_asis As String

    Private _CLAVE_FORMULARIO As String = ""
    ''' <summary>
    ''' None of the six DateTime fields is initialised, so each reads as DateTime.MinValue until its
    ''' property is set. An unset date can only be told apart by comparing against that value.
    ''' </summary>
    Private _fecha_faltaInicial As DateTime
    Private _fecha_faltaFinal As DateTime
    Private _fecha_incapacidadInicial As DateTime
    Private _fecha_incapacidadFinal As DateTime
    Private _fecha_vacacionesInicial As DateTime
    Private _fecha_vacacionesFinal As DateTime

    ''' <summary>
    ''' The three no-paga prima dominical fields, for Depto, Puesto and TT, start as empty strings.
    ''' </summary>
    Private _noPaga_primaDominical_Depto As String = ""
    Private _noPaga_primaDominical_Puesto As String = ""
    Private _noPaga_primaDominical_TT As String = ""

    ''' <summary>
    ''' _conceptos_IETU starts empty, while _valor_IETU and _tipo_cambio start at 0. A zero exchange
    ''' rate is therefore what TipoCambio returns on an unfilled instance.
    ''' </summary>
    Private _conceptos_IETU As String = ""
    Private _valor_IETU As Double = 0
    Private _tipo_cambio As Double = 0


    Private _tipo_prima_vacacional As String = ""
    ''' <summary>
    ''' _dias_proyecta is the only fractional default here: DiasProyecta returns 30.4166 until a
    ''' caller stores another value, while the other Double fields start at 0.
    ''' </summary>
    Private _dias_proyecta As Double = 30.4166
    Private _diasaplica As String = ""
    Private _tipotrabajador As String = ""

    ''' <summary>
    ''' _pagovigencia defaults to the text "SI", so PagoVigencia is never empty on a fresh instance.
    ''' _isptproyectaperiodo starts at 0.
    ''' </summary>
    Private _pagovigencia As String = "SI"
    Private _isptproyectaperiodo As Integer = 0

    ''' <summary>
    ''' The PTU complement and socio fields have no initializers: the Integer and both Doubles start
    ''' at 0, and _SocioActivo starts as Nothing.
    ''' </summary>
    Private _PagoComplementoPTU As Integer
    Private _ImporteComplementoPTU As Double
    Private _SocioActivo As String
    Private _SocioPorcentaje As Double

    ''' <summary>
    ''' _bita_fecha starts at DateTime.MinValue and the five bita string fields start as Nothing.
    ''' None of the shared functions in this class reads them.
    ''' </summary>
    Private _bita_fecha As DateTime
    Private _bita_hora As String
    Private _bita_usuario As String
    Private _bita_ejecuta As String
    Private _bita_descripcion As String
    Private _bita_nombrepc As String

    ''' <summary>
    ''' These fields have no initializers. The String ones (_aplica_vaca_c, _aplica_vaca_s,
    ''' _aplica_integridad) start as Nothing, _fecha_minimos as DateTime.MinValue, and the two
    ''' Integers as 0.
    ''' </summary>
    Private _aplica_vaca_c As String
    Private _aplica_vaca_s As String
    Private _fecha_minimos As DateTime
    Private _ValesFormaPago As Integer
    Private _aplica_integridad As String
    Private _subsidio_incap As Integer

    ''' <summary>
    ''' The UMA and ps amounts start at 0 by default. _frecuencia_primavac, _ps_conceptos and
    ''' _Aplica_Consn start as Nothing because they have no initializer.
    ''' </summary>
    Private _frecuencia_primavac As String
    Private _uma_diario As Double
    Private _uma_mensual As Double
    Private _uma_anual As Double
    Private _ps_mensual As Double
    Private _ps_anual As Double
    Private _ps_conceptos As String
    Private _Aplica_Consn As String
    Private _Ejercicio As Int32 = 0
    Private _SalMin As Double = 0
    Private _Personal As String = "Activo"
    Private _AumentoSueldo As Double = 0
    ''' <summary>
    ''' _DiasPago starts at 1, not 0. Its property accepts any Integer, including 0 or negatives,
    ''' without a check.
    ''' </summary>
    Private _DiasPago As Int32 = 1
    Private _AplicaStaffing As String = "NO"
    Private _ValorStaffing As Integer = 0
    Private _TipoNomina As String = "*"
    Private _AplicaUMA As String = "NO"
    Private _TipoContrato As String = "Todos"
    Private _AumentoUMA As Double = 0

    ''' <summary>
    ''' FiniBaja is auto-implemented, with no backing field declared among the fields above. It
    ''' starts as Nothing and has no getter or setter body of its own.
    ''' </summary>
    Property FiniBaja As String

    Property TipoContrato As String
        Get
            Return _TipoContrato
        End Get
        Set(ByVal value As String)
            _TipoContrato = value
        End Set
    End Property

    Property AumentoUMA As Double
        Get
            ' Starts at 0. Any Double, including a negative one, is stored as given.
            Return _AumentoUMA
        End Get
        Set(ByVal value As Double)
            _AumentoUMA = value
        End Set
    End Property

    Property AplicaUMA As String
        Get
            ' Returns the text "NO" on a fresh instance. The value is free text and is not checked
            ' against "SI"/"NO".
            Return _AplicaUMA
        End Get
        Set(ByVal value As String)
            _AplicaUMA = value
        End Set
    End Property

    Property TipoNomina As String
        Get
            ' Returns "*" until a caller stores another payroll type.
            Return _TipoNomina
        End Get
        Set(ByVal value As String)
            _TipoNomina = value
        End Set
    End Property

    Property AplicaStaffing As String
        Get
            ' Free-text flag defaulting to "NO". It is independent of ValorStaffing, which keeps
            ' its own value whatever this holds.
            Return _AplicaStaffing
        End Get
        Set(ByVal value As String)
            _AplicaStaffing = value
        End Set
    End Property

    Property ValorStaffing As Integer
        Get
            ' Starts at 0. Because it is an Integer, a fractional value assigned under Option
            ' Strict Off is rounded by the language before storage.
            Return _ValorStaffing
        End Get
        Set(ByVal value As Integer)
            _ValorStaffing = value
        End Set
    End Property

    Property DiasPago As Integer
        Get
            ' Returns 1 on a fresh instance, since the field initializer runs before the empty
            ' constructor body.
            Return _DiasPago
        End Get
        Set(ByVal value As Integer)
            _DiasPago = value
        End Set
    End Property

    Property AumentoSueldo As Double
        Get
            ' Starts at 0 and is stored as given, with no conversion between amount and percentage
            ' forms.
            Return _AumentoSueldo
        End Get
        Set(ByVal value As Double)
            _AumentoSueldo = value
        End Set
    End Property

    Property Personal As String
        Get
            ' Returns "Activo" until set.
            Return _Personal
        End Get
        Set(ByVal value As String)
            _Personal = value
        End Set
    End Property

    Property SalMin As Double
        Get
            Return _SalMin
        End Get
        Set(ByVal value As Double)
            _SalMin = value
        End Set
    End Property

    Property Ejercicio As Int32
        Get
            ' Int32 and Integer are the same type, so this property and the field behind it hold
            ' the same range.
            Return _Ejercicio
        End Get
        Set(ByVal value As Int32)
            _Ejercicio = value
        End Set
    End Property

    Property Aplica_Consn As String
        Get
            Return _Aplica_Consn
        End Get
        Set(ByVal value As String)
            _Aplica_Consn = value
        End Set
    End Property

    Property PS_Conceptos As String
        Get
            ' Starts as Nothing, not an empty string, because _ps_conceptos has no initializer.
            Return _ps_conceptos
        End Get
        Set(ByVal value As String)
            _ps_conceptos = value
        End Set
    End Property

    Property PS_Anual As Double
        Get
            Return _ps_anual
        End Get
        Set(ByVal value As Double)
            _ps_anual = value
        End Set
    End Property

    Property PS_Mensual As Double
        Get
            Return _ps_mensual
        End Get
        Set(ByVal value As Double)
            _ps_mensual = value
        End Set
    End Property

    Property UMA_Anual As Double
        Get
            ' The three UMA properties store daily, monthly and annual values separately. Setting
            ' one does not derive or update the other two.
            Return _uma_anual
        End Get
        Set(ByVal value As Double)
            _uma_anual = value
        End Set
    End Property

    Property UMA_Mensual As Double
        Get
            Return _uma_mensual
        End Get
        Set(ByVal value As Double)
            _uma_mensual = value
        End Set
    End Property

    Property UMA_Diario As Double
        Get
            Return _uma_diario
        End Get
        Set(ByVal value As Double)
            _uma_diario = value
        End Set
    End Property

    Property Frecuencia_PrimaVac As String
        Get
            Return _frecuencia_primavac
        End Get
        Set(ByVal value As String)
            _frecuencia_primavac = value
        End Set
    End Property

    Property Aplica_Integridad As String
        Get
            Return _aplica_integridad
        End Get
        Set(ByVal value As String)
            _aplica_integridad = value
        End Set
    End Property

    Property Subsidio_Incap As Integer
        Get
            ' Stored as an Integer with a default of 0.
            Return _subsidio_incap
        End Get
        Set(ByVal value As Integer)
            _subsidio_incap = value
        End Set
    End Property

    Property ValesFormaPago As Integer
        Get
            ' Stored as an Integer with a default of 0.
            Return _ValesFormaPago
        End Get
        Set(ByVal value As Integer)
            _ValesFormaPago = value
        End Set
    End Property

    Property Fecha_Minimos As DateTime
        Get
            ' Returns DateTime.MinValue until assigned.
            Return _fecha_minimos
        End Get
        Set(ByVal value As DateTime)
            _fecha_minimos = value
        End Set
    End Property

    Property Aplica_Vaca_C As String
        Get
            Return _aplica_vaca_c
        End Get
        Set(ByVal value As String)
            _aplica_vaca_c = value
        End Set
    End Property

    Property Aplica_Vaca_S As String
        Get
            Return _aplica_vaca_s
        End Get
        Set(ByVal value As String)
            _aplica_vaca_s = value
        End Set
    End Property

    Property SocioActivo As String
        Get
            ' Returns Nothing until set. SocioPorcentaje keeps its own value regardless of this
            ' flag.
            Return _SocioActivo
        End Get
        Set(ByVal value As String)
            _SocioActivo = value
        End Set
    End Property

    Property SocioPorcentaje As Double
        Get
            Return _SocioPorcentaje
        End Get
        Set(ByVal value As Double)
            _SocioPorcentaje = value
        End Set
    End Property

    Property Bita_Fecha As DateTime
        Get
            Return _bita_fecha
        End Get
        Set(ByVal value As DateTime)
            _bita_fecha = value
        End Set
    End Property

    Property Zona As String
        Get
            ' Returns Nothing until set, because _zona has no initializer.
            Return _zona
        End Get
        Set(ByVal value As String)
            _zona = value
        End Set
    End Property

    Property Modo_Operacion As String
        Get
            Return _modo_operacion
        End Get
        Set(ByVal value As String)
            _modo_operacion = value
        End Set
    End Property

    Property Bita_Hora As String
        Get
            Return _bita_hora
        End Get
        Set(ByVal value As String)
            _bita_hora = value
        End Set
    End Property

    Property Bita_Usuario As String
        Get
            Return _bita_usuario
        End Get
        Set(ByVal value As String)
            _bita_usuario = value
        End Set
    End Property

    Property Bita_Ejecuta As String
        Get
            Return _bita_ejecuta
        End Get
        Set(ByVal value As String)
            _bita_ejecuta = value
        End Set
    End Property

    Property Bita_Descripcion As String
        Get
            Return _bita_descripcion
        End Get
        Set(ByVal value As String)
            _bita_descripcion = value
        End Set
    End Property

    Property Bita_NombrePc As String
        Get
            Return _bita_nombrepc
        End Get
        Set(ByVal value As String)
            _bita_nombrepc = value
        End Set
    End Property

    'PARAMETROS GENERALES PARA CLIENTE
    Property ClaveCompania As String
        Get
            ' Returns an empty string until set, because _CLAVE_COMPANIA is initialised to "".
            Return _CLAVE_COMPANIA
        End Get
        Set(ByVal Value As String)
            _CLAVE_COMPANIA = Value
        End Set
    End Property

    Property ClaveSucursal As String
        Get
            Return _CLAVE_SUCURSAL
        End Get
        Set(ByVal Value As String)
            _CLAVE_SUCURSAL = Value
        End Set
    End Property

    Property SalarioMinimoDf As Double
        Get
            ' Three separate minimum-wage values are kept side by side. Nothing links or derives
            ' one from another when any of them changes.
            Return _minimo_df
        End Get
        Set(ByVal Value As Double)
            _minimo_df = Value
        End Set
    End Property

    Property SalarioMinimoZona As Double
        Get
            Return _minimo_zona
        End Get
        Set(ByVal Value As Double)
            _minimo_zona = Value
        End Set
    End Property

    Property SalarioMinimoFronterizo As Double
        Get
            Return _minimo_fronterizo
        End Get
        Set(ByVal Value As Double)
            _minimo_fronterizo = Value
        End Set
    End Property


    Property SINDICALIZADOS As String
        Get
            ' Returns an empty string until set.
            Return _SINDICALIZADOS
        End Get
        Set(ByVal Value As String)
            _SINDICALIZADOS = Value
        End Set
    End Property

    'fin



    Property CuotaSindicalMonto As Double
        Get
            ' Returns the field with the _c suffix.
            Return _cuota_sindical_c
        End Get
        Set(ByVal Value As Double)
            _cuota_sindical_c = Value
        End Set
    End Property

    Property CuotaSindicalPorcentaje As Double
        Get
            ' Returns the field with the _p suffix. The value is stored exactly as given, with no
            ' scaling between 5 and 0.05 forms.
            Return _cuota_sindical_p
        End Get
        Set(ByVal Value As Double)
            _cuota_sindical_p = Value
        End Set
    End Property

    Property InscripcionSindical As Double

        Get

            Return _inscripcion_sindical

        End Get

        Set(ByVal Value As Double)

            _inscripcion_sindical = Value

        End Set

    End Property
    Property SeguroVidaSindicato As Double

        Get

            Return _seguroVida_sindicato

        End Get

        Set(ByVal Value As Double)

            _seguroVida_sindicato = Value

        End Set

    End Property

    Property SeguroVidaConfianza As Double

        Get

            Return _seguroVida_confianza

        End Get

        Set(ByVal Value As Double)

            _seguroVida_confianza = Value

        End Set

    End Property

    Property ValesDespensaSp As Double

        Get

            ' The vales, fondo and premio properties below all follow the same pattern. Each
            ' suffix property reads and writes only its own field, so changing ValesDespensaSp
            ' leaves Sc, Cp and Cc untouched.
            Return _vales_despensa_Sp

        End Get

        Set(ByVal Value As Double)

            _vales_despensa_Sp = Value

        End Set

    End Property


    Property ValesDespensaSc As Double

        Get

            Return _vales_despensa_Sc

        End Get

        Set(ByVal Value As Double)

            _vales_despensa_Sc = Value

        End Set

    End Property

    Property ValesDespensaCp As Double

        Get

            Return _vales_despensa_Cp

        End Get

        Set(ByVal Value As Double)

            _vales_despensa_Cp = Value

        End Set

    End Property

    Property ValesDespensaCc As Double

        Get

            Return _vales_despensa_Cc

        End Get

        Set(ByVal Value As Double)

            _vales_despensa_Cc = Value

        End Set

    End Property

    Property FondoAhorroSp As Double

        Get

            Return _fondo_ahorro_Sp

        End Get

        Set(ByVal Value As Double)

            _fondo_ahorro_Sp = Value

        End Set

    End Property

    Property FondoAhorroSc As Double

        Get

            Return _fondo_ahorro_Sc

        End Get

        Set(ByVal Value As Double)

            _fondo_ahorro_Sc = Value

        End Set

    End Property

    Property FondoAhorroCp As Double

        Get

            Return _fondo_ahorro_Cp

        End Get

        Set(ByVal Value As Double)

            _fondo_ahorro_Cp = Value

        End Set

    End Property

    Property FondoAhorroCc As Double

        Get

            Return _fondo_ahorro_Cc

        End Get

        Set(ByVal Value As Double)

            _fondo_ahorro_Cc = Value

        End Set

    End Property

    Property PremioPuntualidadSp As Double

        Get

            Return _premio_puntual_Sp

        End Get

        Set(ByVal Value As Double)

            _premio_puntual_Sp = Value

        End Set

    End Property

    Property PremioPuntualidadSc As Double

        Get

            Return _premio_puntual_Sc

        End Get

        Set(ByVal Value As Double)

            _premio_puntual_Sc = Value

        End Set

    End Property

    Property PremioPuntualidadCp As Double

        Get

            Return _premio_puntual_Cp

        End Get

        Set(ByVal Value As Double)

            _premio_puntual_Cp = Value

        End Set

    End Property

    Property PremioPuntualidadCc As Double

        Get

            Return _premio_puntual_Cc

        End Get

        Set(ByVal Value As Double)

            _premio_puntual_Cc = Value

        End Set

    End Property

    Property PremioAsistenciaSp As Double

        Get

            Return _premio_asistencia_Sp

        End Get

        Set(ByVal Value As Double)

            _premio_asistencia_Sp = Value

        End Set

    End Property

    Property PremioAsistenciaSc As Double

        Get

            Return _premio_asistencia_Sc

        End Get

        Set(ByVal Value As Double)

            _premio_asistencia_Sc = Value

        End Set

    End Property

    Property PremioAsistenciaCp As Double

        Get

            Return _premio_asistencia_Cp

        End Get

        Set(ByVal Value As Double)

            _premio_asistencia_Cp = Value

        End Set

    End Property

    Property PremioAsistenciaCc As Double

        Get

            Return _premio_asistencia_Cc

        End Get

        Set(ByVal Value As Double)

            _premio_asistencia_Cc = Value

        End Set

    End Property

    Property FactorSubcidio As Double
        Get
            ' Backed by _factor_subcidio. It starts at 0 and is stored as given.
            Return _factor_subcidio
        End Get

        Set(ByVal Value As Double)
            _factor_subcidio = Value
        End Set
    End Property

    Property PrimaDominical As Double
        Get

            Return _prima_dominical

        End Get

        Set(ByVal Value As Double)

            _prima_dominical = Value

        End Set

    End Property

    Property CuartosExtras As Double
        Get

            Return _cuartos_extras

        End Get

        Set(ByVal Value As Double)

            _cuartos_extras = Value

        End Set

    End Property

    Property DescuentoComedor As Boolean
        Get

            ' Boolean flag that starts False. Setting it has no effect on Alimentos, which keeps
            ' its own value.
            Return _descuento_comedor

        End Get

        Set(ByVal Value As Boolean)

            _descuento_comedor = Value

        End Set

    End Property

    Property Alimentos As Double
        Get

            Return _alimentos

        End Get

        Set(ByVal Value As Double)

            _alimentos = Value

        End Set

    End Property

    Property NoPagaFondoDepto As String
        Get

            ' Free text stored as given. No parsing into a list happens here, so any separator
            ' format is kept exactly as supplied.
            Return _noPaga_fondo_Depto

        End Get

        Set(ByVal Value As String)

            _noPaga_fondo_Depto = Value

        End Set

    End Property

    Property NoPagaFondoPuesto As String
        Get

            Return _noPaga_fondo_Puesto

        End Get

        Set(ByVal Value As String)

            _noPaga_fondo_Puesto = Value

        End Set

    End Property
    Property PrimaDominicalAutomatica As Boolean
        Get
            ' Starts False. It is stored independently of PrimaDominical, so turning it on does
            ' not change the PrimaDominical amount.
            Return _primaDom_automatica
        End Get
        Set(ByVal Value As Boolean)
            _primaDom_automatica = Value
        End Set
    End Property

    Property PolizaSeguroInfonavit As Double
        Get
            Return _polizaSeguro_infonavit
        End Get
        Set(ByVal Value As Double)
            _polizaSeguro_infonavit = Value
        End Set
    End Property

    Property Conceptos2pSn As String
        Get
            Return _conceptos_2pSn
        End Get
        Set(ByVal value As String)
            _conceptos_2pSn = value
        End Set
    End Property

    Property _2PorcientoSobreNomina As Double
        Get
            ' The property name starts with an underscore but is public. It reads and writes
            ' _2pSn_p.
            Return _2pSn_p
        End Get
        Set(ByVal value As Double)
            _2pSn_p = value
        End Set
    End Property

    Property ConceptosPrevisionSocial As String
        Get
            Return _conceptos_prevision
        End Get
        Set(ByVal value As String)
            _conceptos_prevision = value
        End Set
    End Property

    Property ClaveFormulario As String

        Get

            Return _CLAVE_FORMULARIO

        End Get

        Set(ByVal value As String)

            _CLAVE_FORMULARIO = value

        End Set

    End Property

    Property FechaFaltaInicial As DateTime

        Get

            ' No check ties FechaFaltaInicial to FechaFaltaFinal. A final date earlier than the
            ' initial one is stored as given, and the same holds for the incapacidad and
            ' vacaciones pairs below.
            Return _fecha_faltaInicial

        End Get

        Set(ByVal value As DateTime)

            _fecha_faltaInicial = value

        End Set

    End Property

    Property FechaFaltaFinal As DateTime

        Get

            Return _fecha_faltaFinal

        End Get

        Set(ByVal value As DateTime)

            _fecha_faltaFinal = value

        End Set

    End Property

    Property FechaIncapacidadInicial As DateTime

        Get

            Return _fecha_incapacidadInicial

        End Get

        Set(ByVal value As DateTime)

            _fecha_incapacidadInicial = value

        End Set

    End Property

    Property FechaIncapacidadFinal As DateTime

        Get

            Return _fecha_incapacidadFinal

        End Get

        Set(ByVal value As DateTime)

            _fecha_incapacidadFinal = value

        End Set

    End Property

    Property FechaVacacionesInicial As DateTime

        Get

            Return _fecha_vacacionesInicial

        End Get

        Set(ByVal value As DateTime)

            _fecha_vacacionesInicial = value

        End Set

    End Property

    Property FechaVacacionesFinal As DateTime

        Get

            Return _fecha_vacacionesFinal

        End Get

        Set(ByVal value As DateTime)

            _fecha_vacacionesFinal = value

        End Set

    End Property

    Property PagoConfianza As Boolean
        Get
            ' PagoConfianza and PagoSindical are independent Booleans. Both, one or neither can be
            ' True at the same time.
            Return _pago_confianza
        End Get
        Set(ByVal Value As Boolean)
            _pago_confianza = Value
        End Set
    End Property

    Property PagoSindical As Boolean
        Get
            Return _pago_sindical
        End Get
        Set(ByVal Value As Boolean)
            _pago_sindical = Value
        End Set
    End Property

    Property TipoCorteAusentismo As String
        Get
            ' Returns an empty string until set.
            Return _tipo_corte_ause
        End Get
        Set(ByVal value As String)
            _tipo_corte_ause = value
        End Set
    End Property

    Property TipoCorteVacaciones As String
        Get
            Return _tipo_corte_vaca
        End Get
        Set(ByVal value As String)
            _tipo_corte_vaca = value
        End Set
    End Property

    Property TipoCorteIncapacidades As String
        Get
            Return _tipo_corte_incap
        End Get
        Set(ByVal value As String)
            _tipo_corte_incap = value
        End Set
    End Property

    Property NoPagaPrimaDominicalDepto As String
        Get

            ' The Depto, Puesto and TT lists are stored separately as free text, with no parsing
            ' or cross-checking between them.
            Return _noPaga_primaDominical_Depto

        End Get

        Set(ByVal Value As String)

            _noPaga_primaDominical_Depto = Value

        End Set

    End Property

    Property NoPagaPrimaDominicalPuesto As String
        Get

            Return _noPaga_primaDominical_Puesto

        End Get

        Set(ByVal Value As String)

            _noPaga_primaDominical_Puesto = Value

        End Set

    End Property

    Property NoPagaPrimaDominicalTT As String
        Get

            Return _noPaga_primaDominical_TT

        End Get

        Set(ByVal Value As String)

            _noPaga_primaDominical_TT = Value

        End Set

    End Property


    Property ConceptosIETU As String
        Get

            Return _conceptos_IETU

        End Get

        Set(ByVal Value As String)

            _conceptos_IETU = Value

        End Set

    End Property

    Property ValorIETU As Double
        Get

            Return _valor_IETU

        End Get

        Set(ByVal Value As Double)

            _valor_IETU = Value

        End Set

    End Property

    Property TipoCambio As Double
        Get

            ' Returns 0 on an unfilled instance, so any division by TipoCambio needs a value
            ' assigned first.
            Return _tipo_cambio

        End Get

        Set(ByVal Value As Double)

            _tipo_cambio = Value

        End Set

    End Property

    Property TipoPrimaVacacional As String

        Get

            Return _tipo_prima_vacacional

        End Get

        Set(ByVal value As String)

            _tipo_prima_vacacional = value

        End Set

    End Property

    Property DiasProyecta As Double
        Get
            ' Returns 30.4166 until set. The setter accepts any Double, including 0.
            Return _dias_proyecta
        End Get
        Set(ByVal value As Double)
            _dias_proyecta = value
        End Set
    End Property

    Property DiasAplica As String
        Get
            Return _diasaplica
        End Get
        Set(ByVal value As String)
            _diasaplica = value
        End Set
    End Property

    Property TipoTrabajador As String
        Get
            Return _tipotrabajador
        End Get
        Set(ByVal value As String)
            _tipotrabajador = value
        End Set
    End Property

    Property PagoVigencia As String
        Get
            ' Returns "SI" until set.
            Return _pagovigencia
        End Get
        Set(ByVal value As String)
            _pagovigencia = value
        End Set
    End Property

    Property ISPTProyectaPeriodo As Integer
        Get
            ' An Integer with a default of 0.
            Return _isptproyectaperiodo
        End Get
        Set(ByVal value As Integer)
            _isptproyectaperiodo = value
        End Set
    End Property


    Property PagoComplementoPTU As Integer
        Get

            ' An Integer with a default of 0. ImporteComplementoPTU holds the amount separately as
            ' a Double.
            Return _PagoComplementoPTU

        End Get

        Set(ByVal Value As Integer)

            _PagoComplementoPTU = Value

        End Set

    End Property

    Property ImporteComplementoPTU As Double
        Get

            Return _ImporteComplementoPTU

        End Get

        Set(ByVal Value As Double)

            _ImporteComplementoPTU = Value

        End Set

    End Property

    Property Trab_p_punt As String
        Get
            ' Returns Nothing until set.
            Return _trab_p_punt
        End Get
        Set(ByVal value As String)
            _trab_p_punt = value
        End Set
    End Property

    Property Trab_p_asis As String
        Get
            Return _trab_p_asis
        End Get
        Set(ByVal value As String)
            _trab_p_asis = value
        End Set
    End Property


    ''' <summary>
    ''' Returns the CLAVE_PERFIL column from the first row that sp_GRL_GetClavePerfilUsuario_
    ''' produces for the trimmed user name. It returns "000" when the procedure gives no rows or a
    ''' DBNull in that column, and any further rows are ignored. The return value is assigned only
    ''' inside Try, so any exception (including Trim on a Nothing user) shows a message box and the
    ''' function returns Nothing instead of "000".
    ''' </summary>
    Public Shared Function GetClavePerfilUsuario(ByVal Usuario As String) As String

        ' These are declared without New so the Finally block can test each for Nothing. If the
        ' connection constructor or Open fails first, only the objects that were created get
        ' closed or disposed.
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        ' The DataTable is created at declaration, outside Try, so Finally can dispose it without
        ' a Nothing check.
        Dim dt As New DataTable
        Dim dr As DataRow

        Dim ClavePerfil As String

        Try

            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand()
            cm.Connection = cn
            ' CommandTimeout is measured in seconds, so 30000 lets the procedure run for more than
            ' eight hours before the client stops waiting.
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetClavePerfilUsuario_"
            ' Parameters.Add(name, value) passes the trimmed text as an object, and the SQL type
            ' is inferred from the .NET String. A user given as "  abc " is sent as "abc".
            cm.Parameters.Add("@USUARIO", Usuario.Trim)

            da = New SqlDataAdapter(cm)
            da.Fill(dt)

            ' The default is set only after Fill succeeded. When Fill throws, this line is never
            ' reached and the function returns Nothing rather than "000".
            ClavePerfil = "000"

            If dt.Rows.Count > 0 Then
                dr = dt.Rows(0)
                ' IIf evaluates both branches before choosing, which is harmless here because
                ' reading the column twice has no side effect. DBNull falls back to "000", and any
                ' other value is converted to String on assignment.
                ClavePerfil = IIf(Not IsDBNull(dr("CLAVE_PERFIL")), dr("CLAVE_PERFIL"), "000")
            End If

            ' Assigning to the function name sets the result without leaving. The Finally block
            ' still runs before the caller receives the value.
            GetClavePerfilUsuario = ClavePerfil

        Catch ex As Exception
            ' The error is shown, not rethrown. A caller can only detect the failure through the
            ' Nothing result.
            MessageBox.Show("GetClavePerfilUsuario : " & ex.Message)
        Finally
            ' The connection is closed first, the command and adapter are disposed next, and the
            ' connection is disposed last. Close and Dispose on the connection are each reached
            ' only when the object exists.
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Shared reader of one yes/no value from the "valor" column of the first row of
    ''' sp_GetEsNorberia_. When no row comes back it returns False.
    ''' </summary>
    Public Shared Function GetEsNorberia() As Boolean

        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Dim dr As DataRow

        ' flag starts False, so an empty result gives False. On an exception the Return inside Try
        ' is skipped, and the function ends with the Boolean default, which is also False.
        Dim flag As Boolean = False

        Try

            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' No parameters are added; the procedure is called with none.
            cm.CommandText = "sp_GetEsNorberia_"
            da = New SqlDataAdapter(cm)
            da.Fill(dt)

            If dt.Rows.Count > 0 Then
                dr = dt.Rows(0)
                ' The column value passes through IIf as Object and is converted to Boolean on
                ' assignment, so 0 becomes False and any other number True. A DBNull is first
                ' replaced by 0, so a NULL reads as False.
                flag = IIf(Not IsDBNull(dr("valor")), dr("valor"), 0)
            End If

            Return flag

        Catch ex As Exception
            ' The error is only displayed. The caller receives False and cannot tell a failure
            ' from a genuine False row.
            MessageBox.Show("GetEsNorberia : " & ex.Message)
        Finally
            ' Same cleanup order as GetClavePerfilUsuario: close, dispose command, table and
            ' adapter, then dispose the connection.
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Runs sp_GetEjercicioParamsProy_ with the trimmed Tipo and the Ejercicio number and returns
    ''' the filled DataTable with every row the procedure produced, not only the first. On any
    ''' exception, such as Trim failing on a Nothing Tipo, a message box is shown and the function
    ''' returns Nothing.
    ''' </summary>
    Public Shared Function GetEjercicioParamsProy(ByVal Tipo As String, ByVal Ejercicio As Integer) As DataTable

        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try

            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GetEjercicioParamsProy_"
            cm.Parameters.Add("@TIPO", Tipo.Trim)
            ' Ejercicio is passed as an Integer object, so the parameter goes out as an int. No
            ' range check is made, so 0 or a negative value reaches the procedure unchanged.
            cm.Parameters.Add("@EJERCICIO", Ejercicio)
            da = New SqlDataAdapter(cm)
            ' Fill opens no connection of its own because cn is already open. It leaves the
            ' connection open afterwards for the Finally block to close.
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            ' The error is shown rather than rethrown, and the function then ends without a
            ' Return, so its result is Nothing.
            MessageBox.Show("GetEjercicioParamsProy : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' The constructor body is empty. Every default comes from the field initializers, which run
    ''' before it.
    ''' </summary>
    Public Sub New()
    End Sub
End Class
End Namespace
