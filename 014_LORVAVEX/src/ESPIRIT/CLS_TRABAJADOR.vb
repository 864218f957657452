' Stores one employee's data in a flat set of fields. A property either returns its field or
' stores the value it is given. Outside callers fill a record through the setters and read it back
' through the getters. No member here reads a database, computes an amount or checks one value
' against another. Beyond plain storage, the only state that links fields is the one-step history
' of the company, branch, department and position keys, which the four placement setters update on
' every assignment. No call order is required, but related values such as salary and factor, or a
' pair of dates, agree only when the caller assigns them together.
Imports System.Data.SqlClient

Namespace ESPIRIT
Partial Public Class CLS_TRABAJADOR

    ''' <summary>
    ''' Plain record for one employee, filled and read by other code. The only setters with a side
    ''' effect are ClaveCompania, ClaveSucursal, ClaveDepartamento and ClavePuesto. Every other
    ''' setter stores its value as given, with no check of range, sign or empty input. Fields never
    ''' assigned keep the language defaults: Date fields hold Date.MinValue (1/1/0001), numbers hold
    ''' 0, Booleans hold False and strings hold Nothing. Code reading a record has to treat those
    ''' defaults as "not set".
    ''' </summary>
    Protected _ID As Integer
    ''' <summary>
    ''' The text key behind Clave. Because it is a String, leading zeros and letters are kept
    ''' exactly, so "007" and "7" are two different keys here.
    ''' </summary>
    Protected _CLAVE_TRABAJADOR As String
    ''' <summary>
    ''' The name parts start as Nothing. Joining them with &amp; treats an unset part as empty, so
    ''' Nombre &amp; " " &amp; Paterno gives "ANA " when only Nombre was set. Calling a String
    ''' method such as Trim on an unset part throws NullReferenceException instead.
    ''' </summary>
    Protected _nombre As String
    Protected _paterno As String
    Protected _materno As String
    ''' <summary>
    ''' The three hiring dates are held apart. Subtracting one that was never set gives a
    ''' meaningless span: (Date.Today - FechaIngreso).Days on a fresh record is well over 700,000
    ''' days. Compare with Date.MinValue before doing date arithmetic.
    ''' </summary>
    Protected _fecha_alta As Date
    Protected _fecha_ingreso As Date
    Protected _fecha_antiguedad As Date
    ''' <summary>
    ''' _planta is typed Date, so it holds a point in time rather than a yes/no value, and it reads
    ''' as Date.MinValue until assigned.
    ''' </summary>
    Protected _planta As Date
    ''' <summary>
    ''' Holds text, not image bytes. Whatever string the caller stores is returned unchanged.
    ''' </summary>
    Protected _foto As String
    ''' <summary>
    ''' The five organisational keys are independent strings. Changing the company does not clear or
    ''' check the branch, department, position or cost-centre keys. A record can therefore keep a
    ''' branch key from the earlier company until the caller reassigns it.
    ''' </summary>
    Protected _CLAVE_COMPANIA As String
    Protected _CLAVE_SUCURSAL As String
    Protected _CLAVE_DEPTO As String
    Protected _CLAVE_PUESTO As String
    Protected _CLAVE_CENTRO As String
    ''' <summary>
    ''' Salary amounts are Double. Binary floating point holds most decimal fractions only
    ''' approximately: 0.1 + 0.2 gives 0.30000000000000004. Equality tests on computed amounts can
    ''' fail, and long sums drift in the last digits unless they are rounded.
    ''' </summary>
    Protected _sueldo_diario As Double
    Protected _sueldo_integrado As Double
    Protected _sueldo_variable As Double
    Protected _sueldo_infonavit As Double
    ''' <summary>
    ''' The monthly amount is stored on its own and is not derived from _sueldo_diario. With a daily
    ''' salary of 300, SueldoMensual still reads 0 until the caller assigns a figure such as 9000.
    ''' </summary>
    Protected _sueldo_mensual As Double
    Protected _tipo_factor As String
    Protected _categoria_factor As String
    Protected _factor_integracion As Double
    ''' <summary>
    ''' Defaults to False, so a freshly created record reads as inactive until Activo is set to
    ''' True.
    ''' </summary>
    Protected _activo As Boolean
    ''' <summary>
    ''' An Integer, unlike the Double _antiguedad, so it holds no fractions. If a Double is assigned
    ''' with Option Strict Off, Visual Basic converts it with banker's rounding: 2.5 becomes 2 and
    ''' 3.5 becomes 4.
    ''' </summary>
    Protected _antfactor As Integer
    Protected _altaenperiodo As Boolean
    ''' <summary>
    ''' This amount and the Boolean _cuota_sindical are separate fields. Turning the flag off does
    ''' not zero the amount, and setting an amount does not turn the flag on.
    ''' </summary>
    Protected _cuotasindpuesto As Double
    ''' <summary>
    ''' The _vig_ amounts are independent of _sueldo_diario and _sueldo_integrado. Assigning
    ''' SueldoDiario leaves vig_sueldo_diario at its earlier value, so the two can differ until the
    ''' caller sets both.
    ''' </summary>
    Protected _vig_sueldo_diario As Double
    Protected _vig_sueldo_integrado As Double
    Protected _vig_septimo_dia As Double
    ''' <summary>
    ''' The two _Prom values are stored separately. Neither is computed from vig_sueldo_diario or
    ''' vig_sueldo_integrado.
    ''' </summary>
    Protected _vig_sueldo_diario_Prom As Double
    Protected _vig_sueldo_integrado_Prom As Double

    ''' <summary>
    ''' Written only by the four placement setters. Because the _CLAVE_* fields are Protected, other
    ''' parts of this partial class or a derived class can write them directly. Such a write leaves
    ''' these values untouched, so they can trail the current key by more than one change or still
    ''' be Nothing. Compare them with the current key before reading a difference as a real move.
    ''' </summary>
    Protected _old_compania As String
    Protected _old_sucursal As String
    Protected _old_puesto As String
    Protected _old_depto As String

    ''' <summary>
    ''' The SueldoDiario and SueldoIntegrado setters replace the salary without copying the prior
    ''' amount here. These two fields change only when other code assigns them.
    ''' </summary>
    Protected _old_salario_diario As Double
    Protected _old_salario_integrado As Double

    ''' <summary>
    ''' A stored flag that is not derived from _nota, _fecha_nota or _descripcion_nota. It can read
    ''' False while Nota holds text, or True while every note field is empty.
    ''' </summary>
    Protected _tiene_notas As Boolean

    Protected _req_personal As String

    ''' <summary>
    ''' These three Doubles have no enforced relation to the salaries. FACTOR_SD and
    ''' FactorIntegracion are two distinct values; setting one leaves the other as it was.
    ''' </summary>
    Protected _FACTOR_SD As Double
    Protected _Puesto_Tope_SM As Double
    Protected _Puesto_Proy_Importe As Double

    ''' <summary>
    ''' All three flags start False. Within this class only the matching properties write them.
    ''' </summary>
    Protected _ReemplazaSUC As Boolean
    Protected _ReemplazaDEP As Boolean
    Protected _ReemplazaPUE As Boolean

    Protected _rfc As String
    ''' <summary>
    ''' The payroll-type key. Its text description lives in _DescTipoNomina and has to be assigned
    ''' separately.
    ''' </summary>
    Protected _CLAVE_NOMINA As String
    Protected _CLAVE_TURNO As String
    Protected _tipo_pago As String
    Protected _ptu As String

    Protected _extra1 As String
    Protected _extra2 As String
    Protected _extra3 As String

    ''' <summary>
    ''' Two independent strings. Nothing checks that they differ, so the same value can sit in both.
    ''' </summary>
    Protected _descanso1 As String
    Protected _descanso2 As String

    Protected _cuota_sindical As Boolean
    Protected _control_interno As String
    ''' <summary>
    ''' Bank account, bank key, card number and CLABE are all Strings, so leading zeros such as
    ''' "0123" are kept, unlike the Double used for the postal code.
    ''' </summary>
    Protected _cta_bancaria As String
    Protected _comisiones As String

    Protected _tipo_trabajador As String
    Protected _clave_banco As String
    Protected _numero_tarjeta As String

    Protected _DescTipoNomina As String
    Protected _CLABE As String

    ''' <summary>
    ''' An Integer code that reads 0 until assigned. No set of allowed values is checked here.
    ''' </summary>
    Protected _Regimen As Integer

    ''' <summary>
    ''' The current shift is a separate string from _CLAVE_TURNO. Assigning ClaveTurno does not
    ''' update TurnoActual, and the reverse is also true.
    ''' </summary>
    Protected _TurnoActual As String

    ''' <summary>
    ''' The address parts are independent strings. Assigning Estado does not change _EstadoNivel,
    ''' and changing Colonia does not touch _cp.
    ''' </summary>
    Protected _calle As String
    Protected _numero As String
    Protected _colonia As String
    Protected _poblacion As String
    Protected _estado As String
    Protected _localidad As String
    Protected _cp As Double
    Protected _telefono1 As String
    Protected _telefono2 As String
    Protected _telefono3 As String
    Protected _sexo As String
    Protected _escolaridad As String
    Protected _carrera As String
    Protected _nota As String
    Protected _lugar_nacimiento As String
    ''' <summary>
    ''' An unset birth date reads as Date.MinValue. An age computed from it comes out at roughly two
    ''' thousand years instead of failing.
    ''' </summary>
    Protected _fecha_nacimiento As Date
    Protected _padre As String
    Protected _madre As String
    Protected _estado_civil As String

    ''' <summary>
    ''' _cveinstituto is text and _EstadoNivel is an Integer. Neither is tied to the _estado string.
    ''' </summary>
    Protected _cveinstituto As String
    Protected _EstadoNivel As Integer

    Protected _afiliacion As String
    Protected _curp As String
    Protected _afore As String
    Protected _unidad_medica As String
    Protected _aportacion_voluntaria As Double
    Protected _tipo_contratacion As String
    Protected _semana_reducida As String
    Protected _tipo_jornada As String
    Protected _folio_credito As String
    ''' <summary>
    ''' The housing-credit dates, percentages, type and movement fields are stored one by one. No
    ''' order between the grant date and the start date is enforced, and an unset date reads as
    ''' Date.MinValue.
    ''' </summary>
    Protected _fecha_otorga_info As Date
    Protected _fecha_inicio_credito As Date
    Protected _porciento_credito_info As Double
    Protected _porciento_credito_bim As Double
    ''' <summary>
    ''' An Integer code with no list of accepted values here, so 0, negative numbers and any other
    ''' whole number are stored alike.
    ''' </summary>
    Protected _tipo_credito_info As Integer
    Protected _aplica_infonavit As Boolean
    Protected _dias_tope_infonavit As Integer
    Protected _infonavit_proporcional As Boolean
    Protected _dias_calculo_infonavit As Integer
    Protected _dias_confianza_infonavit As Integer
    Protected _tipo_mov_infonavit As Integer
    Protected _fecha_mov_infonavit As Date
    ''' <summary>
    ''' The health-card date and the _vig_tarjeta string are unrelated fields. Neither is updated
    ''' when the other changes.
    ''' </summary>
    Protected _tarjeta_salud As Date
    Protected _vig_tarjeta As String
    Protected _nacionalidad As String
    Protected _induccion As String
    Protected _locker As String
    Protected _referencia As String
    ''' <summary>
    ''' Defaults to False, so CalcularNomina reads False on any record where it was never assigned.
    ''' </summary>
    Protected _calcular_nomina As Boolean
    ''' <summary>
    ''' An unset expiry reads as Date.MinValue, which is earlier than any real date. A test of the
    ''' form "date &lt; Date.Today" is therefore True for a record that never had the date set.
    ''' </summary>
    Protected _vencimiento_fm2 As Date
    Protected _vencimiento_fm3 As Date

    Protected _llamar_accidente As String
    Protected _telefono_accidente As String
    Protected _tipo_sangre As String
    ''' <summary>
    ''' A Double with no range check. 0, negative and very large values are all stored.
    ''' </summary>
    Protected _puntuacion As Double
    Protected _beneficiario1 As String
    Protected _porcentaje1 As Double
    Protected _beneficiario2 As String
    Protected _porcentaje2 As Double
    Protected _beneficiario3 As String
    Protected _porcentaje3 As Double
    Protected _beneficiario4 As String
    Protected _porcentaje4 As Double

    Protected _desplazado As Integer
    Protected _omitecalculo As Integer

    Protected _correo_electronico As String

    ''' <summary>
    ''' The pension fields are independent. The Integer codes accept any whole number, the amount is
    ''' a Double, and no order is enforced between the start date and the grant date.
    ''' </summary>
    Protected _esPagadora As Boolean
    Protected _oficio_pension As Integer
    Protected _inicio_pension As Date
    Protected _valor_pension As Double
    Protected _otorga_pension As Date
    Protected _tipo_pension As Integer
    Protected _tratamiento_pension As Integer

    Protected _fecha_inicioContrato As Date
    Protected _fecha_finContrato As Date
    Protected _duracionContrato As Integer
    Protected _tipo_contrato As String

    ''' <summary>
    ''' The spouse's age is an Integer stored apart from _fecha_conyugue. It is not recalculated
    ''' when the date changes, so the two can disagree.
    ''' </summary>
    Protected _nombre_conyugue As String
    Protected _fecha_conyugue As Date
    Protected _edad_conyugue As Integer
    Protected _edad_minima As Integer
    Protected _edad_maxima As Integer

    Protected _casa As String
    Protected _aficiones As String

    Protected _fecha_baja As Date
    ''' <summary>
    ''' _fecha_imss is independent of _fecha_alta and _fecha_baja. Setting any of them does not set
    ''' the others.
    ''' </summary>
    Protected _fecha_imss As Date
    Protected _motivo_baja As String
    Protected _clasificacion_baja As String

    ''' <summary>
    ''' The note date and description are separate from _nota. Writing one of the three leaves the
    ''' others untouched.
    ''' </summary>
    Protected _fecha_nota As Date
    Protected _descripcion_nota As String
    ''' <summary>
    ''' The reason and key for a position change are plain fields. The ClavePuesto setter does not
    ''' fill them; only their own properties do.
    ''' </summary>
    Protected _cambio_puesto As String
    Protected _cve_cambio_puesto As String

    ''' <summary>
    ''' The attendance and pay flags all start False. _rel_clave_supervisor is a free string, and
    ''' nothing checks that it differs from the worker's own key.
    ''' </summary>
    Protected _rel_permitir_checar As Boolean
    Protected _rel_requiere_checar As Boolean
    Protected _rel_horas_extras As Boolean
    Protected _rel_horario_flexible As Boolean
    Protected _rel_prima_dominical As Boolean
    Protected _rel_festivos_trabajados As Boolean
    Protected _rel_clave_supervisor As String

    ''' <summary>
    ''' The benefit amounts are Doubles and are independent of _antiguedad, so a change in seniority
    ''' does not recompute them.
    ''' </summary>
    Protected _prestacion_vacaciones As Double
    Protected _prestacion_prima As Double
    Protected _prestacion_aguinaldo As Double
    Protected _prestacion_fondoAhorro As Double
    Protected _prestacion_vales As Double
    ''' <summary>
    ''' _antiguedad is a Double, separate from the Integer _antfactor and from _fecha_antiguedad.
    ''' None of the three is derived from another.
    ''' </summary>
    Protected _antiguedad As Double

    ''' <summary>
    ''' The document fields are Integers rather than Booleans, so each can hold any whole number.
    ''' Each _doc_sino* field sits beside its _doc_* counterpart as a separate value, and nothing
    ''' here keeps a pair consistent.
    ''' </summary>
    Protected _doc_acta As Integer
    Protected _doc_comprobante As Integer
    Protected _doc_credencial As Integer
    Protected _doc_constancia As Integer
    Protected _doc_imss As Integer
    Protected _doc_fotos As Integer
    Protected _doc_curp As Integer
    Protected _doc_rfc As Integer
    Protected _doc_tarjeta As Integer
    Protected _doc_sinotarjeta As Integer
    Protected _doc_croc As Integer
    Protected _doc_sinocroc As Integer
    Protected _doc_antecedentes As Integer
    Protected _doc_sinoantecedentes As Integer
    Protected _doc_cartilla As Integer
    Protected _doc_sinocartilla As Integer
    Protected _doc_licencia As Integer
    Protected _doc_sinolicencia As Integer
    Protected _doc_retencion As Integer
    Protected _doc_laborales As Integer
    Protected _doc_nogravidez As Integer
    Protected _doc_sinonogravidez As Integer
    Protected _doc_induccion As Integer
    Protected _doc_poliza As Integer

    ''' <summary>
    ''' The _img_ fields are a separate set from the _doc_ fields. Setting one for a document does
    ''' not change the other.
    ''' </summary>
    Protected _img_Acta As Integer
    Protected _img_Comprobante_dom As Integer
    Protected _img_Cred_elector As Integer
    Protected _img_Cons_estudios As Integer
    Protected _img_Imss As Integer
    Protected _img_Curp As Integer
    Protected _img_Rfc As Integer
    Protected _img_fotos As Integer
    Protected _img_Retencion As Integer
    Protected _img_Laborales As Integer
    Protected _img_Induccion As Integer
    Protected _img_Poliza As Integer
    Protected _img_Tarjeta_salud As Integer
    Protected _img_Croc As Integer
    Protected _img_Antecedentes As Integer
    Protected _img_Cartilla As Integer
    Protected _img_Licencia_manejo As Integer
    Protected _img_Nogravidez As Integer

    ''' <summary>
    ''' The voucher settings are independent numbers. _Vales_Valor is a Double and the other three
    ''' are Integers with no checked range.
    ''' </summary>
    Protected _Vales_Frecuencia As Integer
    Protected _Vales_Mes As Integer
    Protected _Vales_Tipo As Integer
    Protected _Vales_Valor As Double
    ''' <summary>
    ''' _RespetaAntiguedad and _AplicaPagoSubs are Protected Booleans that start False.
    ''' _Aplica_Cobro_Subs, further down, is a different, Private field.
    ''' </summary>
    Protected _RespetaAntiguedad As Boolean
    Protected _AplicaPagoSubs As Boolean

    ''' <summary>
    ''' A Property declared without an access modifier in a class is Public in Visual Basic. This
    ''' one and the others declared the same way up to ConservaSaldo are part of the public surface
    ''' like the rest.
    ''' </summary>
    Property Puesto_Proy_Importe() As Double
        Get
            Return _Puesto_Proy_Importe
        End Get
        Set(ByVal value As Double)
            _Puesto_Proy_Importe = value
        End Set
    End Property
    Property Puesto_Tope_Sm() As Double
        Get
            Return _Puesto_Tope_SM
        End Get
        Set(ByVal value As Double)
            _Puesto_Tope_SM = value
        End Set
    End Property
    ''' <summary>
    ''' Not tied to FechaAntiguedad or Antiguedad. Setting the flag changes neither value.
    ''' </summary>
    Public Property RespetaAntiguedad() As Boolean
        Get
            Return _RespetaAntiguedad
        End Get
        Set(ByVal value As Boolean)
            _RespetaAntiguedad = value
        End Set
    End Property
    ''' <summary>
    ''' Setting this flag does not change ClaveSucursal or _old_sucursal. ReemplazaDEP and
    ''' ReemplazaPUE behave the same way for department and position.
    ''' </summary>
    Property ReemplazaSUC() As Boolean
        Get
            Return _ReemplazaSUC
        End Get
        Set(ByVal value As Boolean)
            _ReemplazaSUC = value
        End Set
    End Property
    Property ReemplazaDEP() As Boolean
        Get
            Return _ReemplazaDEP
        End Get
        Set(ByVal value As Boolean)
            _ReemplazaDEP = value
        End Set
    End Property
    Property ReemplazaPUE() As Boolean
        Get
            Return _ReemplazaPUE
        End Get
        Set(ByVal value As Boolean)
            _ReemplazaPUE = value
        End Set
    End Property
    Property Req_Personal() As String
        Get
            Return _req_personal
        End Get
        Set(ByVal value As String)
            _req_personal = value
        End Set
    End Property
    ''' <summary>
    ''' A value distinct from FactorIntegracion. Neither property reads or writes the other's field.
    ''' </summary>
    Property FACTOR_SD() As Double
        Get
            Return _FACTOR_SD
        End Get
        Set(ByVal value As Double)
            _FACTOR_SD = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning this does not change SueldoDiario, and the SueldoDiario setter does not write it.
    ''' </summary>
    Public Property vig_sueldo_diario() As Double
        Get
            Return _vig_sueldo_diario
        End Get
        Set(ByVal value As Double)
            _vig_sueldo_diario = value
        End Set
    End Property
    Public Property vig_sueldo_integrado() As Double
        Get
            Return _vig_sueldo_integrado
        End Get
        Set(ByVal value As Double)
            _vig_sueldo_integrado = value
        End Set
    End Property

    ''' <summary>
    ''' The averaged amount is stored as given and is never computed from vig_sueldo_diario.
    ''' </summary>
    Public Property vig_sueldo_diario_Prom() As Double
        Get
            Return _vig_sueldo_diario_Prom
        End Get
        Set(ByVal value As Double)
            _vig_sueldo_diario_Prom = value
        End Set
    End Property
    Public Property vig_sueldo_integrado_Prom() As Double
        Get
            Return _vig_sueldo_integrado_Prom
        End Get
        Set(ByVal value As Double)
            _vig_sueldo_integrado_Prom = value
        End Set
    End Property

    ''' <summary>
    ''' Independent of the other vig_ values. With vig_sueldo_diario at 200 this still reads 0 until
    ''' it is assigned.
    ''' </summary>
    Public Property vig_septimo_dia() As Double
        Get
            Return _vig_septimo_dia
        End Get
        Set(ByVal value As Double)
            _vig_septimo_dia = value
        End Set
    End Property

    ''' <summary>
    ''' Declared among the properties rather than with the other fields. It is still Protected and
    ''' starts False.
    ''' </summary>
    Protected _ConservaSaldo As Boolean
    Property ConservaSaldo() As Boolean
        Get
            Return _ConservaSaldo
        End Get
        Set(ByVal value As Boolean)
            _ConservaSaldo = value
        End Set
    End Property

    ''' <summary>
    ''' Declared Private, unlike the Protected fields above. Only code in this partial class can
    ''' reach them; a derived class cannot.
    ''' </summary>
    Private _DVIG_anterior As Double
    Private _DIAS_anterior As Double
    Private _DVAC_anterior As Double
    Private _DPEND_anterior As Double
    Private _PGR1_anterior As Double
    Private _IMP1_anterior As Double
    Private _SUBS_anterior As Double
    Private _SUBN_anterior As Double
    Private _CRED_anterior As Double
    Private _ISR_anterior As Double
    Private _AJUS_anterior As Double
    ''' <summary>
    ''' A second set of the same Private fields with an added 2. Nothing here copies values between
    ''' the two sets.
    ''' </summary>
    Private _DVIG_anterior2 As Double
    Private _DIAS_anterior2 As Double
    Private _DVAC_anterior2 As Double
    Private _DPEND_anterior2 As Double
    Private _PGR1_anterior2 As Double
    Private _IMP1_anterior2 As Double
    Private _SUBS_anterior2 As Double
    Private _SUBN_anterior2 As Double
    Private _CRED_anterior2 As Double
    Private _ISR_anterior2 As Double
    Private _AJUS_anterior2 As Double

    ''' <summary>
    ''' The day counts are Doubles, so half days such as 2.5 can be held. They are not derived from
    ''' any date in this class.
    ''' </summary>
    Private _dias_trabajados As Double
    Private _dias_vacaciones As Double
    Private _dias_ausentismo As Double
    Private _dias_descanso As Double
    Private _dias_descanso_vaca As Double
    Private _dias_permiso As Double
    Private _dias_incapacidad As Double
    Private _dias_AntiguedadVig As Double

    Private idperiodo As Integer
    Private Ultimo_Movimiento_ As String
    ''' <summary>
    ''' These Dates read as Date.MinValue until something in this class assigns them. Only code in
    ''' this class can reach them.
    ''' </summary>
    Private FechaUltimoMov_ As Date
    Private FechaUltimoMovBaja_ As Date
    Private TipoIncapacidad_ As String
    ''' <summary>
    ''' Private Integers that start at 0 and have no range check.
    ''' </summary>
    Private _f_agui As Integer
    Private _f_vaca As Integer
    Private _f_pvaca As Integer
    ''' <summary>
    ''' Strings, unlike the Boolean _Aplica_Dev_ISR and _Aplica_Cobro_Subs, so they hold any text
    ''' and read Nothing until assigned.
    ''' </summary>
    Private _Aplica_PsFiscal As String
    Private _Aplica_Uma As String
    Private _Aplica_Dev_ISR As Boolean
    Private _Aplica_Cobro_Subs As Boolean

    ''' <summary>
    ''' Reads 0 on a record that was never given an Id, so a stored 0 cannot be told apart from "not
    ''' set".
    ''' </summary>
    Public Property Id() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal value As Integer)
            _ID = value
        End Set
    End Property
    Public Property AntFactor() As Integer
        Get
            Return _antfactor
        End Get
        Set(ByVal value As Integer)
            _antfactor = value
        End Set
    End Property
    ''' <summary>
    ''' Backed by _CLAVE_TRABAJADOR. It is a string and is separate from the integer Id; changing
    ''' one does not change the other.
    ''' </summary>
    Public Property Clave() As String
        Get
            Return _CLAVE_TRABAJADOR
        End Get
        Set(ByVal value As String)
            ' Nothing and "" are both accepted, and Clave returns exactly what was stored.
            _CLAVE_TRABAJADOR = value
        End Set
    End Property
    Public Property Nombre() As String
        Get
            Return _nombre
        End Get
        Set(ByVal value As String)
            _nombre = value
        End Set
    End Property
    Public Property Paterno() As String
        Get
            Return _paterno
        End Get
        Set(ByVal value As String)
            _paterno = value
        End Set
    End Property
    Public Property Materno() As String
        Get
            Return _materno
        End Get
        Set(ByVal value As String)
            _materno = value
        End Set
    End Property
    ''' <summary>
    ''' FechaAlta, FechaIngreso and FechaAntiguedad are three independent fields. No order between
    ''' them is enforced here, and setting one does not fill the others.
    ''' </summary>
    Public Property FechaAlta() As Date
        Get
            Return _fecha_alta
        End Get
        Set(ByVal value As Date)
            _fecha_alta = value
        End Set
    End Property
    Public Property FechaIngreso() As Date
        Get
            Return _fecha_ingreso
        End Get
        Set(ByVal value As Date)
            _fecha_ingreso = value
        End Set
    End Property
    Public Property FechaAntiguedad() As Date
        Get
            Return _fecha_antiguedad
        End Get
        Set(ByVal value As Date)
            _fecha_antiguedad = value
        End Set
    End Property
    Public Property Fotografia() As String
        Get
            Return _foto
        End Get
        Set(ByVal value As String)
            _foto = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by the Private idperiodo rather than a Protected field, so a derived class reaches
    ''' the period only through this property.
    ''' </summary>
    Public Property Periodo() As Integer
        Get
            Return idperiodo
        End Get
        Set(ByVal value As Integer)
            ' No range is checked, so 0 and negative numbers are stored. The value reads 0 until
            ' assigned.
            idperiodo = value
        End Set
    End Property
    ''' <summary>
    ''' Before the new key is stored, the current one is copied into _old_compania, so only one step
    ''' of history is kept. Example: assign "A", then "B", then "C". _old_compania ends as "B" and
    ''' "A" is gone. Assigning the key the object already holds makes old and current equal. On a
    ''' fresh object the first assignment leaves _old_compania as Nothing.
    ''' </summary>
    Public Property ClaveCompania() As String
        Get
            Return _CLAVE_COMPANIA
        End Get
        Set(ByVal value As String)
            ' The current key has to be copied before it is overwritten. With these two lines
            ' swapped, _old_compania would always equal the new key and no move could be detected.
            _old_compania = _CLAVE_COMPANIA
            _CLAVE_COMPANIA = value
        End Set
    End Property
    ''' <summary>
    ''' Same one-step history as ClaveCompania, kept in _old_sucursal. ReemplazaSUC is not changed
    ''' by this setter; the flag and the key are set independently.
    ''' </summary>
    Public Property ClaveSucursal() As String
        Get
            Return _CLAVE_SUCURSAL
        End Get
        Set(ByVal value As String)
            ' The same copy-before-overwrite order as in ClaveCompania. The previous branch lands
            ' in _old_sucursal before the new key replaces it.
            _old_sucursal = _CLAVE_SUCURSAL
            _CLAVE_SUCURSAL = value
        End Set
    End Property
    ''' <summary>
    ''' Same one-step history as ClaveCompania, kept in _old_depto. ReemplazaDEP is not changed by
    ''' this setter.
    ''' </summary>
    Public Property ClaveDepartamento() As String
        Get
            Return _CLAVE_DEPTO
        End Get
        Set(ByVal value As String)
            ' The previous department key moves into _old_depto before the new one is stored.
            _old_depto = _CLAVE_DEPTO
            _CLAVE_DEPTO = value
        End Set
    End Property
    ''' <summary>
    ''' Same one-step history as ClaveCompania, kept in _old_puesto. ReemplazaPUE is not changed by
    ''' this setter.
    ''' </summary>
    Public Property ClavePuesto() As String
        Get
            Return _CLAVE_PUESTO
        End Get
        Set(ByVal value As String)
            ' The previous position key moves into _old_puesto. CausaCambioPuesto and
            ' cve_cambio_puesto are not filled by this assignment.
            _old_puesto = _CLAVE_PUESTO
            _CLAVE_PUESTO = value
        End Set
    End Property
    ''' <summary>
    ''' Unlike company, branch, department and position, the cost-centre key keeps no previous
    ''' value; assigning it simply replaces the old one.
    ''' </summary>
    Public Property ClaveCentroDeCosto() As String
        Get
            Return _CLAVE_CENTRO
        End Get
        Set(ByVal value As String)
            _CLAVE_CENTRO = value
        End Set
    End Property

    Public Property SueldoDiario() As Double
        Get
            Return _sueldo_diario
        End Get
        Set(ByVal value As Double)
            _sueldo_diario = value
        End Set
    End Property
    Public Property SueldoIntegrado() As Double
        Get
            Return _sueldo_integrado
        End Get
        Set(ByVal value As Double)
            ' No rounding to cents happens here. Whatever precision the caller passes, such as
            ' 524.6500001, is read back unchanged.
            _sueldo_integrado = value
        End Set
    End Property
    Public Property SueldoVariable() As Double
        Get
            Return _sueldo_variable
        End Get
        Set(ByVal value As Double)
            _sueldo_variable = value
        End Set
    End Property
    Public Property SueldoInfonavit() As Double
        Get
            Return _sueldo_infonavit
        End Get
        Set(ByVal value As Double)
            _sueldo_infonavit = value
        End Set
    End Property
    Public Property SueldoMensual() As Double
        Get
            Return _sueldo_mensual
        End Get
        Set(ByVal value As Double)
            _sueldo_mensual = value
        End Set
    End Property
    Public Property CuotaSindPuesto() As Double
        Get
            Return _cuotasindpuesto
        End Get
        Set(ByVal value As Double)
            _cuotasindpuesto = value
        End Set
    End Property
    ''' <summary>
    ''' TipoFactor and CategoriaFactor are strings with no tie to FactorIntegracion. Changing either
    ''' does not recompute the factor or the integrated salary.
    ''' </summary>
    Public Property TipoFactor() As String
        Get
            Return _tipo_factor
        End Get
        Set(ByVal value As String)
            _tipo_factor = value
        End Set
    End Property
    Public Property CategoriaFactor() As String
        Get
            Return _categoria_factor
        End Get
        Set(ByVal value As String)
            _categoria_factor = value
        End Set
    End Property
    ''' <summary>
    ''' Stored as given. SueldoIntegrado is not recomputed when this or SueldoDiario changes, so the
    ''' three values agree only if the caller keeps them in step. Example: a daily salary of 500
    ''' with a factor of 1.0493 corresponds to 524.65 only after the caller stores that product.
    ''' </summary>
    Public Property FactorIntegracion() As Double
        Get
            Return _factor_integracion
        End Get
        Set(ByVal value As Double)
            _factor_integracion = value
        End Set
    End Property
    ''' <summary>
    ''' Independent of FechaBaja and the other termination fields; it changes only when assigned
    ''' directly.
    ''' </summary>
    Public Property Activo() As Boolean
        Get
            Return _activo
        End Get
        Set(ByVal value As Boolean)
            _activo = value
        End Set
    End Property
    Public Property Tiene_Notas() As Boolean
        Get
            Return _tiene_notas
        End Get
        Set(ByVal value As Boolean)
            _tiene_notas = value
        End Set
    End Property
    Public Property AltaEnPeriodo() As Boolean
        Get
            Return _altaenperiodo
        End Get
        Set(ByVal value As Boolean)
            ' Independent of Periodo and FechaAlta. Changing the period does not reset this flag.
            _altaenperiodo = value
        End Set
    End Property
    Public Property Regimen() As Integer
        Get
            Return _Regimen
        End Get
        Set(ByVal value As Integer)
            _Regimen = value
        End Set
    End Property

    Public Property DescTipoNomina() As String
        Get
            Return _DescTipoNomina
        End Get
        Set(ByVal value As String)
            _DescTipoNomina = value
        End Set
    End Property
    Public Property Numero_Tarjeta() As String
        Get
            Return _numero_tarjeta
        End Get
        Set(ByVal value As String)
            ' A String, so a card number keeps any leading zeros and grouping the caller includes.
            _numero_tarjeta = value
        End Set
    End Property
    Public Property RFC() As String
        Get
            Return _rfc
        End Get
        Set(ByVal value As String)
            ' Stored with whatever case and spacing the caller gives. Nothing here trims or
            ' upper-cases it.
            _rfc = value
        End Set
    End Property
    Public Property Clave_Banco() As String
        Get
            Return _clave_banco
        End Get
        Set(ByVal value As String)
            _clave_banco = value
        End Set
    End Property
    ''' <summary>
    ''' Backed by _CLAVE_NOMINA. DescTipoNomina is held separately and is not updated when this key
    ''' changes.
    ''' </summary>
    Public Property ClaveTipoNomina() As String
        Get
            Return _CLAVE_NOMINA
        End Get
        Set(ByVal value As String)
            _CLAVE_NOMINA = value
        End Set
    End Property
    Public Property ClaveTurno() As String
        Get
            Return _CLAVE_TURNO
        End Get
        Set(ByVal value As String)
            ' Separate from TurnoActual. Assigning a new shift key does not change the
            ' current-shift text.
            _CLAVE_TURNO = value
        End Set
    End Property
    Public Property TipoPago() As String
        Get
            Return _tipo_pago
        End Get
        Set(ByVal value As String)
            _tipo_pago = value
        End Set
    End Property
    Public Property PTU() As String
        Get
            Return _ptu
        End Get
        Set(ByVal value As String)
            _ptu = value
        End Set
    End Property


    Public Property CuotaSindical() As Boolean
        Get
            Return _cuota_sindical
        End Get
        Set(ByVal value As Boolean)
            ' The Boolean flag only. The amount in CuotaSindPuesto is a separate field and stays
            ' as it is when this changes.
            _cuota_sindical = value
        End Set
    End Property
    Public Property ControlInterno() As String
        Get
            Return _control_interno
        End Get
        Set(ByVal value As String)
            _control_interno = value
        End Set
    End Property
    Public Property CuentaBancaria() As String
        Get
            Return _cta_bancaria
        End Get
        Set(ByVal value As String)
            _cta_bancaria = value
        End Set
    End Property
    Public Property Comisiones() As String
        Get
            Return _comisiones
        End Get
        Set(ByVal value As String)
            _comisiones = value
        End Set
    End Property
    Public Property Descanso1() As String
        Get
            Return _descanso1
        End Get
        Set(ByVal value As String)
            ' Descanso1 and Descanso2 can be set to the same value; nothing compares them.
            _descanso1 = value
        End Set
    End Property
    Public Property Descanso2() As String
        Get
            Return _descanso2
        End Get
        Set(ByVal value As String)
            _descanso2 = value
        End Set
    End Property
    Public Property Extra1() As String
        Get
            Return _extra1
        End Get
        Set(ByVal value As String)
            _extra1 = value
        End Set
    End Property
    Public Property Extra2() As String
        Get
            Return _extra2
        End Get
        Set(ByVal value As String)
            _extra2 = value
        End Set
    End Property

    Public Property Extra3() As String
        Get
            Return _extra3
        End Get
        Set(ByVal value As String)
            _extra3 = value
        End Set
    End Property

    Public Property TipoTrabajador() As String
        Get
            Return _tipo_trabajador
        End Get
        Set(ByVal value As String)
            _tipo_trabajador = value
        End Set
    End Property
    Public Property CLABE() As String
        Get
            Return _CLABE
        End Get
        Set(ByVal value As String)
            ' Kept as text, so an 18-character interbank key keeps leading zeros that a numeric
            ' type would lose.
            _CLABE = value
        End Set
    End Property
    Public Property TurnoActual() As String
        Get
            Return _TurnoActual
        End Get
        Set(ByVal value As String)
            _TurnoActual = value
        End Set
    End Property

    Public Property AplicaPagoSubs() As Boolean
        Get
            Return _AplicaPagoSubs
        End Get
        Set(ByVal value As Boolean)
            ' A different field from Aplica_Cobro_Subs. This one is Protected and the other is
            ' Private, and setting one leaves the other unchanged.
            _AplicaPagoSubs = value
        End Set
    End Property

    Public Property TipoJornada() As String
        Get
            Return _tipo_jornada
        End Get
        Set(ByVal value As String)
            _tipo_jornada = value
        End Set
    End Property
    Public Property Afiliacion() As String
        Get
            Return _afiliacion
        End Get
        Set(ByVal value As String)
            ' Afiliacion, Curp and Afore are stored as text with no length or pattern check.
            _afiliacion = value
        End Set
    End Property
    Public Property Curp() As String
        Get
            Return _curp
        End Get
        Set(ByVal value As String)
            _curp = value
        End Set
    End Property
    Public Property Afore() As String
        Get
            Return _afore
        End Get
        Set(ByVal value As String)
            _afore = value
        End Set
    End Property
    Public Property UnidadMedica() As String
        Get
            Return _unidad_medica
        End Get
        Set(ByVal value As String)
            _unidad_medica = value
        End Set
    End Property
    Public Property AportacionVoluntaria() As Double
        Get
            Return _aportacion_voluntaria
        End Get
        Set(ByVal value As Double)
            ' A Double, so fractional amounts are kept. Nothing limits it to positive values.
            _aportacion_voluntaria = value
        End Set
    End Property
    Public Property SemanaReducida() As String
        Get
            Return _semana_reducida
        End Get
        Set(ByVal value As String)
            _semana_reducida = value
        End Set
    End Property

    Public Property TipoContratacion() As String
        Get
            Return _tipo_contratacion
        End Get
        Set(ByVal value As String)
            ' TipoContratacion and TipoContrato are backed by two different fields,
            ' _tipo_contratacion and _tipo_contrato, so setting one does not set the other.
            _tipo_contratacion = value
        End Set
    End Property

    Public Property Rel_permitir_checar() As Boolean
        Get
            Return _rel_permitir_checar
        End Get
        Set(ByVal value As Boolean)
            _rel_permitir_checar = value
        End Set
    End Property
    Public Property Rel_requiere_checar() As Boolean
        Get
            Return _rel_requiere_checar
        End Get
        Set(ByVal value As Boolean)
            _rel_requiere_checar = value
        End Set
    End Property
    Public Property Rel_horas_extras() As Boolean
        Get
            Return _rel_horas_extras
        End Get
        Set(ByVal value As Boolean)
            _rel_horas_extras = value
        End Set
    End Property
    Public Property Rel_horario_flexible() As Boolean
        Get
            Return _rel_horario_flexible
        End Get
        Set(ByVal value As Boolean)
            _rel_horario_flexible = value
        End Set
    End Property
    Public Property Rel_prima_dominical() As Boolean
        Get
            Return _rel_prima_dominical
        End Get
        Set(ByVal value As Boolean)
            _rel_prima_dominical = value
        End Set
    End Property
    Public Property Rel_festivos_trabajados() As Boolean
        Get
            Return _rel_festivos_trabajados
        End Get
        Set(ByVal value As Boolean)
            _rel_festivos_trabajados = value
        End Set
    End Property
    Public Property Rel_clave_supervisor() As String
        Get
            Return _rel_clave_supervisor
        End Get
        Set(ByVal value As String)
            _rel_clave_supervisor = value
        End Set
    End Property

    Public Property EstadoNivel() As Integer
        Get
            Return _EstadoNivel
        End Get
        Set(ByVal value As Integer)
            ' An Integer independent of the Estado string. Setting either leaves the other as it
            ' was.
            _EstadoNivel = value
        End Set
    End Property

    Public Property Cveinstituto() As String
        Get
            Return _cveinstituto
        End Get
        Set(ByVal value As String)
            _cveinstituto = value
        End Set
    End Property
    Public Property Calle() As String
        Get
            Return _calle
        End Get
        Set(ByVal value As String)
            ' Each address part is replaced on its own. Assigning a new Calle keeps the previous
            ' Numero and Colonia.
            _calle = value
        End Set
    End Property
    Public Property Numero() As String
        Get
            Return _numero
        End Get
        Set(ByVal value As String)
            _numero = value
        End Set
    End Property
    Public Property Colonia() As String
        Get
            Return _colonia
        End Get
        Set(ByVal value As String)
            _colonia = value
        End Set
    End Property
    Public Property Estado() As String
        Get
            Return _estado
        End Get
        Set(ByVal value As String)
            _estado = value
        End Set
    End Property
    Public Property Poblacion() As String
        Get
            Return _poblacion
        End Get
        Set(ByVal value As String)
            _poblacion = value
        End Set
    End Property
    Public Property Localidad() As String
        Get
            Return _localidad
        End Get
        Set(ByVal value As String)
            _localidad = value
        End Set
    End Property
    ''' <summary>
    ''' Held as a Double, so a postal code's leading zeros are not kept. "01000" is stored as 1000
    ''' and needs padding back to five digits wherever it is shown or written out as text.
    ''' </summary>
    Public Property CP() As Double
        Get
            Return _cp
        End Get
        Set(ByVal value As Double)
            _cp = value
        End Set
    End Property
    Public Property Telefono1() As String
        Get
            Return _telefono1
        End Get
        Set(ByVal value As String)
            ' The phone numbers are Strings, so leading zeros, spaces and dashes are kept as
            ' typed.
            _telefono1 = value
        End Set
    End Property
    Public Property Telefono2() As String
        Get
            Return _telefono2
        End Get
        Set(ByVal value As String)
            _telefono2 = value
        End Set
    End Property
    Public Property Telefono3() As String
        Get
            Return _telefono3
        End Get
        Set(ByVal value As String)
            _telefono3 = value
        End Set
    End Property
    Public Property Sexo() As String
        Get
            Return _sexo
        End Get
        Set(ByVal value As String)
            _sexo = value
        End Set
    End Property
    Public Property Escolaridad() As String
        Get
            Return _escolaridad
        End Get
        Set(ByVal value As String)
            _escolaridad = value
        End Set
    End Property
    Public Property Carrera() As String
        Get
            Return _carrera
        End Get
        Set(ByVal value As String)
            _carrera = value
        End Set
    End Property
    Public Property Nota() As String
        Get
            Return _nota
        End Get
        Set(ByVal value As String)
            _nota = value
        End Set
    End Property
    Public Property LugarNacimiento() As String
        Get
            Return _lugar_nacimiento
        End Get
        Set(ByVal value As String)
            _lugar_nacimiento = value
        End Set
    End Property
    Public Property FechaNacimiento() As Date
        Get
            Return _fecha_nacimiento
        End Get
        Set(ByVal value As Date)
            ' Reads as Date.MinValue until set, so an age derived from it is meaningless on a
            ' record that never had the date assigned.
            _fecha_nacimiento = value
        End Set
    End Property
    Public Property Padre() As String
        Get
            Return _padre
        End Get
        Set(ByVal value As String)
            _padre = value
        End Set
    End Property
    Public Property Madre() As String
        Get
            Return _madre
        End Get
        Set(ByVal value As String)
            _madre = value
        End Set
    End Property
    Public Property EstadoCivil() As String
        Get
            Return _estado_civil
        End Get
        Set(ByVal value As String)
            _estado_civil = value
        End Set
    End Property
    Public Property FolioCredito() As String
        Get
            Return _folio_credito
        End Get
        Set(ByVal value As String)
            ' The folio is text and is not tied to TipoCredito or AplicaInfonavit.
            _folio_credito = value
        End Set
    End Property
    ''' <summary>
    ''' Backed by _fecha_otorga_info.
    ''' </summary>
    Public Property FechaOtorgamiento() As Date
        Get
            Return _fecha_otorga_info
        End Get
        Set(ByVal value As Date)
            ' No order against FechaIniciaCredito is enforced, so a grant date later than the
            ' start date is stored as is.
            _fecha_otorga_info = value
        End Set
    End Property
    Public Property FechaIniciaCredito() As Date
        Get
            Return _fecha_inicio_credito
        End Get
        Set(ByVal value As Date)
            _fecha_inicio_credito = value
        End Set
    End Property
    ''' <summary>
    ''' Backed by _porciento_credito_info, so the field and the property go by different names for
    ''' the same value.
    ''' </summary>
    Public Property ValorCredito() As Double
        Get
            Return _porciento_credito_info
        End Get
        Set(ByVal value As Double)
            ' Any Double is accepted, so 25 and 0.25 are both stored unchanged. A caller and a
            ' reader have to agree on the scale.
            _porciento_credito_info = value
        End Set
    End Property
    ''' <summary>
    ''' Backed by _porciento_credito_bim.
    ''' </summary>
    Public Property ValorBimestral() As Double
        Get
            Return _porciento_credito_bim
        End Get
        Set(ByVal value As Double)
            _porciento_credito_bim = value
        End Set
    End Property
    Public Property TipoCredito() As Integer
        Get
            Return _tipo_credito_info
        End Get
        Set(ByVal value As Integer)
            ' Any Integer is accepted as the credit type. Changing it does not touch ValorCredito
            ' or ValorBimestral.
            _tipo_credito_info = value
        End Set
    End Property
    ''' <summary>
    ''' Stored as given. No relation to DiasCalculoInfonavit or DiasConfianzaInfonavit is enforced
    ''' here.
    ''' </summary>
    Public Property DiasTopeInfonavit() As Integer
        Get
            Return _dias_tope_infonavit
        End Get
        Set(ByVal value As Integer)
            _dias_tope_infonavit = value
        End Set
    End Property
    Public Property DiasCalculoInfonavit() As Integer
        Get
            Return _dias_calculo_infonavit
        End Get
        Set(ByVal value As Integer)
            _dias_calculo_infonavit = value
        End Set
    End Property
    Public Property DiasConfianzaInfonavit() As Integer
        Get
            Return _dias_confianza_infonavit
        End Get
        Set(ByVal value As Integer)
            _dias_confianza_infonavit = value
        End Set
    End Property
    ''' <summary>
    ''' Independent of TipoCredito, FolioCredito and the credit values. Setting this flag does not
    ''' clear or require any of them.
    ''' </summary>
    Public Property AplicaInfonavit() As Boolean
        Get
            Return _aplica_infonavit
        End Get
        Set(ByVal value As Boolean)
            _aplica_infonavit = value
        End Set
    End Property
    Public Property InfonavitProporcional() As Boolean
        Get
            Return _infonavit_proporcional
        End Get
        Set(ByVal value As Boolean)
            ' Independent of AplicaInfonavit. This can be True while AplicaInfonavit is False.
            _infonavit_proporcional = value
        End Set
    End Property
    Public Property Tipo_mov_infonavit() As Integer
        Get
            Return _tipo_mov_infonavit
        End Get
        Set(ByVal value As Integer)
            ' The movement type and Fecha_mov_infonavit are set separately. Assigning a type does
            ' not stamp a date.
            _tipo_mov_infonavit = value
        End Set
    End Property
    Public Property Fecha_mov_infonavit() As Date
        Get
            Return _fecha_mov_infonavit
        End Get
        Set(ByVal value As Date)
            _fecha_mov_infonavit = value
        End Set
    End Property
    Public Property TarjetaSalud() As Date
        Get
            Return _tarjeta_salud
        End Get
        Set(ByVal value As Date)
            ' A Date, while vig_tarjeta is a String. Neither is derived from the other.
            _tarjeta_salud = value
        End Set
    End Property

    Public Property CorreoElectronico() As String
        Get
            Return _correo_electronico
        End Get
        Set(ByVal value As String)
            _correo_electronico = value
        End Set
    End Property

    Public Property vig_tarjeta() As String
        Get
            Return _vig_tarjeta
        End Get
        Set(ByVal value As String)
            _vig_tarjeta = value
        End Set
    End Property
    Public Property Nacionalidad() As String
        Get
            Return _nacionalidad
        End Get
        Set(ByVal value As String)
            _nacionalidad = value
        End Set
    End Property
    Public Property Induccion() As String
        Get
            Return _induccion
        End Get
        Set(ByVal value As String)
            _induccion = value
        End Set
    End Property
    Public Property Locker() As String
        Get
            Return _locker
        End Get
        Set(ByVal value As String)
            _locker = value
        End Set
    End Property
    Public Property Referencia() As String
        Get
            Return _referencia
        End Get
        Set(ByVal value As String)
            _referencia = value
        End Set
    End Property
    Public Property CalcularNomina() As Boolean
        Get
            Return _calcular_nomina
        End Get
        Set(ByVal value As Boolean)
            ' Starts False. Nothing here links it to Activo or OmiteCalculo.
            _calcular_nomina = value
        End Set
    End Property
    Public Property VencimientoFM3() As Date
        Get
            Return _vencimiento_fm3
        End Get
        Set(ByVal value As Date)
            ' An unset expiry reads as Date.MinValue and so compares as earlier than any real
            ' date.
            _vencimiento_fm3 = value
        End Set
    End Property
    Public Property LlamarAccidente() As String
        Get
            Return _llamar_accidente
        End Get
        Set(ByVal value As String)
            _llamar_accidente = value
        End Set
    End Property
    Public Property TelefonoAccidente() As String
        Get
            Return _telefono_accidente
        End Get
        Set(ByVal value As String)
            ' The emergency contact name and phone are separate strings. One can be set without
            ' the other.
            _telefono_accidente = value
        End Set
    End Property
    Public Property TipoSangre() As String
        Get
            Return _tipo_sangre
        End Get
        Set(ByVal value As String)
            _tipo_sangre = value
        End Set
    End Property

    Public Property Puntuacion() As Double
        Get
            Return _puntuacion
        End Get
        Set(ByVal value As Double)
            _puntuacion = value
        End Set
    End Property
    ''' <summary>
    ''' The four beneficiary and percentage pairs are stored exactly as given. Nothing here limits a
    ''' percentage to a range, requires the four to total 100, or ties a percentage to a non-empty
    ''' name.
    ''' </summary>
    Public Property Beneficiario1() As String
        Get
            Return _beneficiario1
        End Get
        Set(ByVal value As String)
            _beneficiario1 = value
        End Set
    End Property
    Public Property Porcentaje1() As Double
        Get
            Return _porcentaje1
        End Get
        Set(ByVal value As Double)
            _porcentaje1 = value
        End Set
    End Property
    Public Property Beneficiario2() As String
        Get
            Return _beneficiario2
        End Get
        Set(ByVal value As String)
            _beneficiario2 = value
        End Set
    End Property
    Public Property Porcentaje2() As Double
        Get
            Return _porcentaje2
        End Get
        Set(ByVal value As Double)
            _porcentaje2 = value
        End Set
    End Property
    Public Property Beneficiario3() As String
        Get
            Return _beneficiario3
        End Get
        Set(ByVal value As String)
            _beneficiario3 = value
        End Set
    End Property
    Public Property Porcentaje3() As Double
        Get
            Return _porcentaje3
        End Get
        Set(ByVal value As Double)
            _porcentaje3 = value
        End Set
    End Property
    Public Property Beneficiario4() As String
        Get
            Return _beneficiario4
        End Get
        Set(ByVal value As String)
            _beneficiario4 = value
        End Set
    End Property
    Public Property Porcentaje4() As Double
        Get
            Return _porcentaje4
        End Get
        Set(ByVal value As Double)
            _porcentaje4 = value
        End Set
    End Property

    Public Property VencimientoFM2() As Date
        Get
            Return _vencimiento_fm2
        End Get
        Set(ByVal value As Date)
            ' Like VencimientoFM3, an unset value compares as earlier than any real date.
            _vencimiento_fm2 = value
        End Set
    End Property
    ''' <summary>
    ''' Held as an Integer rather than a Boolean, so any value can be stored, not just 0 and 1.
    ''' OmiteCalculo is held the same way.
    ''' </summary>
    Public Property Desplazado() As Integer
        Get
            Return _desplazado
        End Get
        Set(ByVal value As Integer)
            _desplazado = value
        End Set
    End Property
    Public Property OmiteCalculo() As Integer
        Get
            Return _omitecalculo
        End Get
        Set(ByVal value As Integer)
            _omitecalculo = value
        End Set
    End Property
    Public Property EsPagadora() As Boolean
        Get
            Return _esPagadora
        End Get
        Set(ByVal value As Boolean)
            ' Starts False and is not tied to any of the pension fields.
            _esPagadora = value
        End Set
    End Property
    Public Property OficioPension() As Integer
        Get
            Return _oficio_pension
        End Get
        Set(ByVal value As Integer)
            ' An Integer, so a document number with leading zeros loses them when stored here.
            _oficio_pension = value
        End Set
    End Property
    Public Property FechaInicioPension() As Date
        Get
            Return _inicio_pension
        End Get
        Set(ByVal value As Date)
            _inicio_pension = value
        End Set
    End Property
    Public Property ValorPension() As Double
        Get
            Return _valor_pension
        End Get
        Set(ByVal value As Double)
            ' A Double accepted as given. Whether it is read as an amount or a rate depends on
            ' TipoPension and TratamientoPension, which are stored separately.
            _valor_pension = value
        End Set
    End Property
    Public Property FechaOtorgaPension() As Date
        Get
            Return _otorga_pension
        End Get
        Set(ByVal value As Date)
            _otorga_pension = value
        End Set
    End Property
    Public Property TipoPension() As Integer
        Get
            Return _tipo_pension
        End Get
        Set(ByVal value As Integer)
            ' TipoPension and TratamientoPension accept any Integer. Neither is checked against
            ' the other.
            _tipo_pension = value
        End Set
    End Property
    Public Property TratamientoPension() As Integer
        Get
            Return _tratamiento_pension
        End Get
        Set(ByVal value As Integer)
            _tratamiento_pension = value
        End Set
    End Property

    ''' <summary>
    ''' No order between FechaInicioContrato and FechaFinContrato is enforced. Setting either date
    ''' does not update _duracionContrato.
    ''' </summary>
    Public Property FechaInicioContrato() As Date
        Get
            Return _fecha_inicioContrato
        End Get
        Set(ByVal value As Date)
            _fecha_inicioContrato = value
        End Set
    End Property
    Public Property FechaFinContrato() As Date
        Get
            Return _fecha_finContrato
        End Get
        Set(ByVal value As Date)
            _fecha_finContrato = value
        End Set
    End Property
    Public Property TipoContrato() As String
        Get
            Return _tipo_contrato
        End Get
        Set(ByVal value As String)
            ' A different field from TipoContratacion; see _tipo_contrato and _tipo_contratacion.
            _tipo_contrato = value
        End Set
    End Property
    Public Property NombreConyugue() As String
        Get
            Return _nombre_conyugue
        End Get
        Set(ByVal value As String)
            ' Independent of FechaNacimientoConyugue and of the stored spouse age.
            _nombre_conyugue = value
        End Set
    End Property
    ''' <summary>
    ''' Backed by _fecha_conyugue. Left unset, it reads as Date.MinValue rather than as an empty
    ''' date.
    ''' </summary>
    Public Property FechaNacimientoConyugue() As Date
        Get
            Return _fecha_conyugue
        End Get
        Set(ByVal value As Date)
            _fecha_conyugue = value
        End Set
    End Property
    ''' <summary>
    ''' HijoEdadMinima and HijoEdadMaxima are stored separately. Nothing here requires the minimum
    ''' to be at or below the maximum.
    ''' </summary>
    Public Property HijoEdadMinima() As Integer
        Get
            Return _edad_minima
        End Get
        Set(ByVal value As Integer)
            _edad_minima = value
        End Set
    End Property
    Public Property HijoEdadMaxima() As Integer
        Get
            Return _edad_maxima
        End Get
        Set(ByVal value As Integer)
            _edad_maxima = value
        End Set
    End Property
    Public Property Casa() As String
        Get
            Return _casa
        End Get
        Set(ByVal value As String)
            _casa = value
        End Set
    End Property
    Public Property Aficiones() As String
        Get
            Return _aficiones
        End Get
        Set(ByVal value As String)
            _aficiones = value
        End Set
    End Property
    ''' <summary>
    ''' Setting a termination date does not change Activo, MotivoBaja or ClasificacionBaja; each is
    ''' assigned on its own.
    ''' </summary>
    Public Property FechaBaja() As Date
        Get
            Return _fecha_baja
        End Get
        Set(ByVal value As Date)
            _fecha_baja = value
        End Set
    End Property
    Public Property FechaImss() As Date
        Get
            Return _fecha_imss
        End Get
        Set(ByVal value As Date)
            ' Independent of FechaAlta and FechaBaja. Setting it does not mark the record as
            ' registered or terminated in any other field.
            _fecha_imss = value
        End Set
    End Property
    Public Property MotivoBaja() As String
        Get
            Return _motivo_baja
        End Get
        Set(ByVal value As String)
            _motivo_baja = value
        End Set
    End Property
    Public Property ClasificacionBaja() As String
        Get
            Return _clasificacion_baja
        End Get
        Set(ByVal value As String)
            _clasificacion_baja = value
        End Set
    End Property
    Public Property FechaNota() As Date
        Get
            Return _fecha_nota
        End Get
        Set(ByVal value As Date)
            ' Setting the note date does not set Tiene_Notas, Nota or Descripcion_Nota.
            _fecha_nota = value
        End Set
    End Property
    Public Property Descripcion_Nota() As String
        Get
            Return _descripcion_nota
        End Get
        Set(ByVal value As String)
            _descripcion_nota = value
        End Set
    End Property
    Public Property CausaCambioPuesto() As String
        Get
            Return _cambio_puesto
        End Get
        Set(ByVal value As String)
            ' Free text that ClavePuesto does not fill. It keeps its last value across later
            ' position changes until it is reassigned.
            _cambio_puesto = value
        End Set
    End Property
    Public Property cve_cambio_puesto() As String
        Get
            Return _cve_cambio_puesto
        End Get
        Set(ByVal value As String)
            _cve_cambio_puesto = value
        End Set
    End Property

    Public Property PrestacionVacaciones() As Double
        Get
            Return _prestacion_vacaciones
        End Get
        Set(ByVal value As Double)
            ' The benefit amounts are stored as given and are not recomputed when Antiguedad or
            ' SueldoDiario changes.
            _prestacion_vacaciones = value
        End Set
    End Property
    Public Property PrestacionAguinaldo() As Double
        Get
            Return _prestacion_aguinaldo
        End Get
        Set(ByVal value As Double)
            _prestacion_aguinaldo = value
        End Set
    End Property
    ''' <summary>
    ''' Backed by _prestacion_prima.
    ''' </summary>
    Public Property PrestacionPrimaVacacional() As Double
        Get
            Return _prestacion_prima
        End Get
        Set(ByVal value As Double)
            _prestacion_prima = value
        End Set
    End Property
    Public Property PrestacionFondoAhorro() As Double
        Get
            Return _prestacion_fondoAhorro
        End Get
        Set(ByVal value As Double)
            _prestacion_fondoAhorro = value
        End Set
    End Property
    Public Property PrestacionVales() As Double
        Get
            Return _prestacion_vales
        End Get
        Set(ByVal value As Double)
            _prestacion_vales = value
        End Set
    End Property
    Public Property Antiguedad() As Double
        Get
            Return _antiguedad
        End Get
        Set(ByVal value As Double)
            ' A Double, so fractional years such as 2.5 can be held. It is not derived from
            ' FechaAntiguedad.
            _antiguedad = value
        End Set
    End Property
    Public Property Aplica_Cobro_Subs() As Boolean
        Get
            Return _Aplica_Cobro_Subs
        End Get
        Set(ByVal value As Boolean)
            ' Backed by a Private field, so a derived class reaches it only through this property.
            _Aplica_Cobro_Subs = value
        End Set
    End Property
    Public Property Aplica_Dev_ISR() As Boolean
        Get
            Return _Aplica_Dev_ISR
        End Get
        Set(ByVal value As Boolean)
            ' Also backed by a Private field. It is independent of Aplica_Cobro_Subs and
            ' AplicaPagoSubs.
            _Aplica_Dev_ISR = value
        End Set
    End Property

    Public Property Vales_Valor() As Double
        Get
            Return _Vales_Valor
        End Get
        Set(ByVal value As Double)
            ' A Double accepted as given, not tied to Vales_Tipo or PrestacionVales.
            _Vales_Valor = value
        End Set
    End Property
    Public Property Vales_Tipo() As Integer
        Get
            Return _Vales_Tipo
        End Get
        Set(ByVal value As Integer)
            ' Any Integer is accepted, and changing it does not recompute Vales_Valor.
            _Vales_Tipo = value
        End Set
    End Property

End Class
End Namespace
