' Keeps a large set of unrelated values in private fields, most of them read and written through
' public properties whose getter returns the field and whose setter overwrites it with whatever is
' passed. Data enters only through setters and leaves only through getters, and no member reads,
' derives or checks another, so the order in which properties are assigned never changes what ends
' up stored. The class adds these members on top of the inherited CLS_CATALOGOS type. The Imports
' supplies the namespace of the DataHelper type that the da field is declared with.
Imports LORVAVEX.PROCNASA.DataAccess

Namespace ESPIRIT.REPRH
Partial Public Class CLS_CATALOGOS
    ' Los formularios de REPRH nombran aquí también los catálogos de 014 (…Pfl, GetCatalogoMeses, ...).
    Inherits Global.LORVAVEX.ESPIRIT.CLS_CATALOGOS

    ''' <summary>
    ''' Every property here is a plain get and set over its own private field, with no validation,
    ''' conversion or side effect. A read returns exactly the last value assigned, or the type
    ''' default if nothing was assigned. Screens and reports pass data by setting only the members
    ''' they need on one instance, so any other member still holds its default rather than a loaded
    ''' value. Strings in .NET are immutable, so a caller that changes its own variable after
    ''' assigning it does not change what is stored here.
    ''' </summary>
    Private _linea As Integer
    ''' <summary>
    ''' String fields start as Nothing, not as an empty string. VB's = and &amp; treat Nothing as
    ''' empty, so concatenation and equality tests pass, but calling Trim, Length or Substring on an
    ''' unassigned property throws NullReferenceException. String.IsNullOrEmpty covers both cases.
    ''' </summary>
    Private _CveEmpresa As String
    Private _CveEmpresaOri As String
    Private _CveEmpresaDes As String
    ''' <summary>
    ''' The Des fields sit beside their Cve keys but are separate fields. Assigning CveEmpresa never
    ''' looks up, clears or refreshes DesEmpresa, so after a key changes its description still holds
    ''' whatever was set for the earlier key until a caller overwrites it.
    ''' </summary>
    Private _DesEmpresa As String
    Private _CveRegPatronal As String
    Private _DesRegPatronal As String
    ''' <summary>
    ''' _CveSucursal and _filtroSucursal are separate fields. A screen that sets only the filter
    ''' leaves CveSucursal at Nothing, and the reverse holds as well.
    ''' </summary>
    Private _CveSucursal As String
    Private _DesSucursal As String
    ''' <summary>
    ''' The description for this key lives in _DesCCosto, whose name is shortened, so a search for
    ''' the full word CentroCosto finds the key but not its description.
    ''' </summary>
    Private _CveCentroCosto As String
    Private _DesCCosto As String
    Private _CveDepartamento As String
    Private _DesDepto As String
    ''' <summary>
    ''' _CveFactor, _DesFactor, _CatFactor, _Factor and _TipoFactor are five fields with no link in
    ''' this class. Setting any one of them leaves the other four unchanged.
    ''' </summary>
    Private _CveFactor As String
    Private _DesFactor As String
    Private _CatFactor As String
    Private _CvePuesto As String
    Private _DesPuesto As String
    Private _CveAusentismo As String
    Private _CvePerfil As String
    ''' <summary>
    ''' This field is exposed through the property spelled cvegrupo. Because VB resolves names
    ''' without regard to case, a new field declared as _cvegrupo would collide with this one
    ''' instead of adding a second value.
    ''' </summary>
    Private _CveGrupo As String
    ''' <summary>
    ''' Keys are stored without trimming. Under the default binary comparison, " A1" with a leading
    ''' space and "A1" are different values, even though both look alike on screen.
    ''' </summary>
    Private _CveConcepto As String
    Private _CveDivision As String
    Private _DesPerfil As String
    ''' <summary>
    ''' Amount-like values such as SueldoBase, importe, saldo, cuota, intereses, abono and tope_sm
    ''' are Strings. The setter accepts any text, including Nothing, empty or non-numeric input such
    ''' as "1,500.00" or "abc". Nothing in this class parses them, so a conversion like CDbl on the
    ''' reading side can throw InvalidCastException on such text.
    ''' </summary>
    Private _SueldoBase As String
    Private _abono As String
    ''' <summary>
    ''' cheque is a String, so a value such as "000123" keeps its leading zeros. CInt("000123")
    ''' gives 123, and turning that back into text gives "123", which no longer equals the original
    ''' under =.
    ''' </summary>
    Private _cheque As String
    Private _Descripcion As String
    Private _Categoria As String
    ''' <summary>
    ''' Aguinaldo, Vacaciones and Pvaca are three Strings with no link between them. None of them is
    ''' derived from Anio, SueldoBase or any date here, so each must be set on its own.
    ''' </summary>
    Private _Aguinaldo As String
    Private _Vacaciones As String
    Private _Pvaca As String
    ''' <summary>
    ''' Plazas is a String with no tie to CupoMin or CupoMax. Val("") returns 0 while CInt("")
    ''' throws InvalidCastException, so the conversion chosen on the reading side decides what an
    ''' empty value means.
    ''' </summary>
    Private _Plazas As String
    ''' <summary>
    ''' Extra1 and Extra2 have no meaning attached to them in this class. Each is set and read alone
    ''' and stays Nothing when a caller does not assign it.
    ''' </summary>
    Private _Extra1 As String
    Private _Extra2 As String
    Private _Factor As String
    ''' <summary>
    ''' Anio, ejercicio, anio_inicio and anio_fin are four independent Strings. Anio is never copied
    ''' into the others, and any consistency check between them falls to the caller.
    ''' </summary>
    Private _Anio As String
    ''' <summary>
    ''' Rfc and Rfc_Empresa are backed by different fields (_Rfc and _rfc_empresa). Setting one
    ''' leaves the other unchanged, and each reads Nothing until it is assigned.
    ''' </summary>
    Private _Rfc As String
    Private _Calle As String
    Private _Numero As String
    Private _Colonia As String
    Private _Poblacion As String
    Private _Municipio As String
    Private _Estado As String
    Private _Cp As String
    Private _Telefono1 As String
    Private _Telefono2 As String
    Private _Telefono3 As String
    Private _Representante As String
    Private _Ocupacion As String
    ''' <summary>
    ''' CveBanco and Cuenta are separate fields. Setting a new bank key does not clear an account
    ''' value left over from an earlier use of the same instance.
    ''' </summary>
    Private _CveBanco As String
    ''' <summary>
    ''' Operacion accepts any text, and no list of allowed values is enforced. A misspelled value is
    ''' stored and returned unchanged, and any later comparison against the expected text then
    ''' fails.
    ''' </summary>
    Private _Operacion As String
    ''' <summary>
    ''' Actividad, Actividad1 and Actividad2 are three separate Strings, so filling Actividad1 or
    ''' Actividad2 leaves Actividad at Nothing.
    ''' </summary>
    Private _Actividad As String
    Private _Guia As String
    Private _Zona As String
    Private _Clase As String
    ''' <summary>
    ''' _Riesgo and _cve_riesgo are different fields reached through Riesgo and cve_riesgo. A value
    ''' set through one property is never seen through the other.
    ''' </summary>
    Private _Riesgo As String
    ''' <summary>
    ''' NomComercial and DesEmpresa are stored apart. Nothing copies one into the other when a
    ''' caller supplies only one of them.
    ''' </summary>
    Private _NomComercial As String
    Private _Gerente As String
    Private _Representante2 As String
    Private _Ocupacion2 As String
    Private _Cuenta As String
    ''' <summary>
    ''' SubCveEmpresa is independent of CveEmpresa. It is not built from CveEmpresa and can be set
    ''' while CveEmpresa is still Nothing.
    ''' </summary>
    Private _SubCveEmpresa As String
    Private _Actividad1 As String
    Private _Actividad2 As String
    Private _TipoFactor As String
    ''' <summary>
    ''' bisiesto and diasbim are stored exactly as assigned. Nothing in this class derives them from
    ''' Anio or from any date field, so they can disagree with the year they accompany.
    ''' </summary>
    Private _bisiesto As String
    Private _diasbim As String
    ''' <summary>
    ''' incbajas, Aplica_Sepd, Aplica_Subs, Aplica_RespAnt, gen_idse and Omite_Empresa are Strings,
    ''' not Booleans. "S", "s", "1" and "True" are all distinct stored values, and under the default
    ''' binary comparison "S" = "s" is False.
    ''' </summary>
    Private _incbajas As String
    Private _aplica_sepd As String
    Private _aplica_subs As String
    ''' <summary>
    ''' _variable and _s_variable are different fields behind variable and s_variable. Assigning one
    ''' does not touch the other.
    ''' </summary>
    Private _variable As String
    ''' <summary>
    ''' importe is a String while ImporteTotal is a Double, and the two are not kept in step.
    ''' Comparing them needs an explicit numeric conversion of importe first.
    ''' </summary>
    Private _importe As String
    Private _intereses As String
    ''' <summary>
    ''' saldo is not recomputed from importe, intereses, cuota or abono. A caller that changes any
    ''' of those must update saldo itself if the values are meant to agree.
    ''' </summary>
    Private _saldo As String
    Private _cuota As String
    ''' <summary>
    ''' Kept as a String because long digit runs do not fit Integer, whose maximum 2147483647 has
    ''' ten digits. CInt on a 16-digit value throws OverflowException, and any leading zero would
    ''' also be lost.
    ''' </summary>
    Private _numero_tarjeta As String
    ''' <summary>
    ''' correo is stored without any format check, so text with no @ or with surrounding spaces is
    ''' accepted and returned exactly as given.
    ''' </summary>
    Private _correo As String
    Private _gen_idse As String
    Private _omite_empresa As String
    Private _modo As String
    Private _aplica_respant As String
    Private _tope_sm As String

    ''' <summary>
    ''' CveCurso is independent of filtroCurso. Setting a course key does not set the filter, and
    ''' clearing the filter does not clear the key.
    ''' </summary>
    Private _CveCurso As String
    Private _NomCurso As String
    Private _TipoCurso As String
    ''' <summary>
    ''' Obligatorio is a String. CBool accepts "True", "False" and numeric text, but throws
    ''' InvalidCastException on a value such as "S", so callers must compare the text itself.
    ''' </summary>
    Private _Obligatorio As String
    Private _Requisitos As String
    ''' <summary>
    ''' Course costs, ImporteTotal, Costo_Gastos and Comman are Double, so arithmetic on them is
    ''' binary floating point. For example, 0.1 + 0.2 gives 0.30000000000000004, so a computed total
    ''' compared with = against a decimal literal can come out False.
    ''' </summary>
    Private _ValorCurricular As Double
    ''' <summary>
    ''' CupoMin and CupoMax are stored independently, and both read 0 until assigned. Nothing here
    ''' keeps CupoMin at or below CupoMax, so a pair such as 30 and 10 is accepted as given.
    ''' </summary>
    Private _CupoMin As Integer
    Private _CupoMax As Integer
    Private _Observaciones As String
    Private _Dirigido As String
    ''' <summary>
    ''' CostoInstructor, CostoRecursos, CostoXPersona and Costo_Gastos are set independently.
    ''' Changing one never adjusts another or ImporteTotal.
    ''' </summary>
    Private _CostoInstructor As Double
    Private _CostoRecursos As Double
    ''' <summary>
    ''' CostoXPersona is not computed from the other costs and a cupo. For instructor 1000 and
    ''' resources 500 over 10 people, a caller would have to store 150 itself. Dividing a Double by
    ''' an unset CupoMax of 0 gives Infinity rather than an exception.
    ''' </summary>
    Private _CostoXPersona As Double
    ''' <summary>
    ''' Temario has no length limit here, so any length limit has to be applied where the text is
    ''' used, not on assignment.
    ''' </summary>
    Private _Temario As String
    ''' <summary>
    ''' The three CveSTPS fields are separate codes. Setting the tematica key does not fill
    ''' modalidad or objetivo.
    ''' </summary>
    Private _CveSTPSTematica As String
    Private _CveSTPSModalidad As String
    Private _CveSTPSObjetivo As String
    ''' <summary>
    ''' NumHoras is a String while ValorCurricular is a Double, and no conversion links the two.
    ''' </summary>
    Private _NumHoras As String

    ''' <summary>
    ''' _CveTrab is distinct from _cveemp and from _CveEmpresa. Each key is held in its own field.
    ''' </summary>
    Private _CveTrab As String
    Private _nombre As String
    Private _a_paterno As String
    Private _a_materno As String
    ''' <summary>
    ''' Date fields such as this one are value types and cannot hold Nothing. Assigning Nothing
    ''' stores Date.MinValue (1 January 0001, 00:00), and that is also what an unassigned date reads
    ''' as. An unset date and an explicit 0001-01-01 therefore look the same, and "If d = Nothing"
    ''' is True for both.
    ''' </summary>
    Private _alta_reingreso As Date
    ''' <summary>
    ''' _activo and _filtroActivo are separate. An employee value set through activo does not act as
    ''' a filter, and a filter value does not mark any record.
    ''' </summary>
    Private _activo As String
    ''' <summary>
    ''' s_diario, s_variable, s_integrado and s_infonavit are separate Strings. No relation between
    ''' them is computed or enforced here, and each can be set without the others.
    ''' </summary>
    Private _s_diario As String
    Private _s_variable As String
    Private _s_integrado As String
    Private _s_infonavit As String
    ''' <summary>
    ''' alta_original, alta_reingreso and ultima_baja are independent dates, and their order is not
    ''' checked. An employee object whose ultima_baja was never set reads Date.MinValue for it, not
    ''' Nothing.
    ''' </summary>
    Private _alta_original As Date
    Private _ultima_baja As Date
    ''' <summary>
    ''' sexo, edo_civil and escolaridad are free Strings with no allowed set and no case folding, so
    ''' "m" and "M" are stored and compared as different values.
    ''' </summary>
    Private _sexo As String
    Private _edo_civil As String
    Private _escolaridad As String
    Private _f_nacimiento As Date
    Private _l_nacimiento As String
    Private _nom_padre As String
    Private _nom_madre As String
    Private _nacionalidad As String
    Private _carrera As String
    Private _localidad As String
    ''' <summary>
    ''' descanso1 and descanso2 are independent. Nothing stops them from holding the same value, and
    ''' descanso2 can be set while descanso1 is still Nothing.
    ''' </summary>
    Private _descanso1 As String
    Private _descanso2 As String
    ''' <summary>
    ''' tipo_nomina, DesNomina, CatNomina and filtroNomina are four separate fields. Setting the
    ''' payroll type fills neither the description, the catalog value nor the filter.
    ''' </summary>
    Private _tipo_nomina As String
    Private _DesNomina As String
    Private _CatNomina As String
    Private _turno As String
    Private _DesTurno As String
    Private _forma_pago As String
    ''' <summary>
    ''' derecho_ptu is a String. Any yes or no meaning is decided by the code that reads it, and any
    ''' text is accepted.
    ''' </summary>
    Private _derecho_ptu As String
    Private _afiliacion As String
    Private _curp As String
    Private _tipo_contrato As String
    Private _semana_reducida As String
    ''' <summary>
    ''' num_credito is a String, so leading zeros and separators in the value survive unchanged.
    ''' </summary>
    Private _num_credito As String
    ''' <summary>
    ''' fec_inicio_credito and fec_otorgamiento are unrelated Dates. Their order is not checked, and
    ''' each reads Date.MinValue until assigned.
    ''' </summary>
    Private _fec_inicio_credito As Date
    Private _fec_otorgamiento As Date
    Private _tipo_credito As String
    Private _descuento As String
    Private _tipo_mov_infonavit As String
    Private _unidad_medica As String
    Private _llamar_a As String
    ''' <summary>
    ''' telefono_a keeps whatever spacing, dashes or parentheses the caller passed. Two numbers
    ''' written differently therefore compare unequal.
    ''' </summary>
    Private _telefono_a As String
    Private _tipo_sangre As String

    ''' <summary>
    ''' movimiento and clasi_mov are stored apart, so a classification can be left over from an
    ''' earlier movimiento on a reused instance.
    ''' </summary>
    Private _movimiento As String
    Private _clasi_mov As String
    ''' <summary>
    ''' tipo_baja and clasi_baja are independent of each other and of the Fecha_Baja and ultima_baja
    ''' dates. Setting a type never sets a date.
    ''' </summary>
    Private _tipo_baja As String
    Private _clasi_baja As String

    ''' <summary>
    ''' p_actual and periodo are separate Strings. Neither is derived from the other or from the
    ''' fecha_inicio and fecha_final dates.
    ''' </summary>
    Private _p_actual As String
    Private _periodo As String
    ''' <summary>
    ''' Period dates come in separate pairs: fecha_inicio/fecha_final, corte_inicio/corte_final and
    ''' fechai/fechaf. No pair is checked for start before end. Setting one pair never fills
    ''' another, so fechai/fechaf stay Date.MinValue even when fecha_inicio/fecha_final are set.
    ''' </summary>
    Private _fecha_inicio As Date
    Private _fecha_final As Date
    ''' <summary>
    ''' fecha_pago is not checked to fall inside or after the fecha_inicio to fecha_final range. It
    ''' reads Date.MinValue if never set.
    ''' </summary>
    Private _fecha_pago As Date
    Private _corte_inicio As Date
    Private _corte_final As Date
    Private _dias As String
    ''' <summary>
    ''' secuencia is text, so "2" and "02" differ under =, yet both become 2 after CInt. Callers
    ''' must convert before comparing or ordering.
    ''' </summary>
    Private _secuencia As String
    ''' <summary>
    ''' periodo_mes and mes_acumula are independent Strings, and neither is derived from mes_inicio,
    ''' mes_fin or any date.
    ''' </summary>
    Private _periodo_mes As String
    ''' <summary>
    ''' Year, bimester and month bounds are Strings, and no range is checked. A mes_fin of "13", a
    ''' bim_inicio of "7" or an anio_fin earlier than anio_inicio is stored as is. A string
    ''' comparison such as "10" &lt; "9" is True, so these values must be converted to numbers
    ''' before they are ordered.
    ''' </summary>
    Private _anio_inicio As String
    Private _anio_fin As String
    Private _bim_inicio As String
    Private _bim_fin As String
    Private _mes_inicio As String
    Private _mes_fin As String
    ''' <summary>
    ''' tipo_periodo accepts any text. Nothing here maps it to dias or to a span of dates.
    ''' </summary>
    Private _tipo_periodo As String
    Private _mes_acumula As String
    Private _ejercicio As String
    ''' <summary>
    ''' tipo_inca, cve_riesgo and cve_clasi are separate Strings, and no combination of them is
    ''' checked for consistency.
    ''' </summary>
    Private _tipo_inca As String
    Private _cve_riesgo As String
    Private _cve_clasi As String
    ''' <summary>
    ''' control, nota and formulario are plain Strings carried as given. None of them changes how
    ''' any other member behaves.
    ''' </summary>
    Private _control As String
    Private _nota As String
    Private _formulario As String
    ''' <summary>
    ''' The twelve month values are independent Strings, exposed through the lowercase properties
    ''' enero to diciembre. Each month must be assigned on its own; any month left unset reads as
    ''' Nothing, and nothing here adds them up into a total.
    ''' </summary>
    Private _enero As String
    Private _febrero As String
    Private _marzo As String
    Private _abril As String
    Private _mayo As String
    Private _junio As String
    Private _julio As String
    Private _agosto As String
    Private _septiembre As String
    Private _octubre As String
    Private _noviembre As String
    Private _diciembre As String
    ''' <summary>
    ''' AfectaMovs is a String, not a Boolean, so its meaning is decided entirely by the code that
    ''' reads it.
    ''' </summary>
    Private _AfectaMovs As String
    Private _CveLogin As String
    Private _RegFonacot As String
    Private _RegInfonavit As String
    Private _RegSiem As String
    Private _RegEstatal As String
    Private _cveemp As String
    ''' <summary>
    ''' The filtro members are passed through untouched. An unset filter is Nothing, while a filter
    ''' cleared by a screen may be "". Both compare equal under VB's =, but they differ under
    ''' String.Equals or Is Nothing.
    ''' </summary>
    Private _filtroNomina As String
    Private _fechai As Date
    Private _fechaf As Date
    Private _fecha_ant As Date
    Private _filtroActivo As String
    Private _filtroSucursal As String
    Private _filtroTipoTrab As String
    Private _filtroAgrupado As String
    Private _filtroAprobado As String
    Private _filtroCurso As String
    Private _ReclasificarTrab As String

    ''' <summary>
    ''' Fecha_Ingreso, Fecha_Baja and Fecha_Aplicacion are kept apart from alta_original,
    ''' alta_reingreso and ultima_baja. Setting one group does not fill the other.
    ''' </summary>
    Private _fecha_ingreso As Date
    Private _fecha_baja As Date
    Private _fecha_aplicacion As Date
    ''' <summary>
    ''' clave_finiquito and clave_causa are independent of tipo_baja, clasi_baja and Fecha_Baja.
    ''' Setting them fills none of those.
    ''' </summary>
    Private _clave_finiquito As String
    Private _clave_causa As String

    ''' <summary>
    ''' Cap1, Cap2 and Cap3 are three Strings held side by side. None of them is derived from
    ''' another or from Total.
    ''' </summary>
    Private _cap1 As String
    Private _cap2 As String
    Private _cap3 As String
    Private _total As String
    Private _exento As String


    ''' <summary>
    ''' The four Hr_ times are Strings, with no format, no parsing and no check that entrada,
    ''' salcom, entcom and salida follow one another in time.
    ''' </summary>
    Private _hr_entrada As String
    Private _hr_salcom As String
    Private _hr_entcom As String
    Private _hr_salida As String

    ''' <summary>
    ''' CategoriaT is an Integer and defaults to 0, while Categoria is a separate String that
    ''' defaults to Nothing. Changing one does not change the other.
    ''' </summary>
    Private _categoriaT As Integer
    Private _ImporteTotal As Double
    ''' <summary>
    ''' clave_instructor and tipo_instructor are stored apart. The key is accepted whatever the type
    ''' says, and the reverse holds too.
    ''' </summary>
    Private _clave_instructor As String
    Private _tipo_instructor As String
    ''' <summary>
    ''' lugar is free text with no length or format rule.
    ''' </summary>
    Private _lugar As String
    Private _costo_gastos As Double

    ''' <summary>
    ''' ReciboNet, AuditaNet and Guardata are Integers and read 0 until assigned. A caller therefore
    ''' cannot tell "not set" from an explicit 0.
    ''' </summary>
    Private _ReciboNet As Integer
    Private _AuditaNet As Integer
    Private _Guardata As Integer
    Private _Comman As Double
    ''' <summary>
    ''' Tipo_Carga accepts any text, and nothing in this class branches on its value.
    ''' </summary>
    Private _Tipo_Carga As String
    Private _rfc_empresa As String

    ''' <summary>
    ''' Declared with the imported DataHelper type. As a reference field it holds Nothing until
    ''' something assigns it.
    ''' </summary>
    Private da As DataHelper

    Public Property Rfc_Empresa As String
        Get
            Return _rfc_empresa
        End Get
        Set(ByVal value As String)
            _rfc_empresa = value
        End Set
    End Property

    ''' <summary>
    ''' The setter does not require CveRegPatronal to be set first, so the key and its description
    ''' can be assigned in either order, or one without the other.
    ''' </summary>
    Public Property DesRegPatronal As String
        Get
            Return _DesRegPatronal
        End Get
        Set(ByVal value As String)
            _DesRegPatronal = value
        End Set
    End Property

    Public Property DesEmpresa As String
        Get
            Return _DesEmpresa
        End Get
        Set(ByVal value As String)
            _DesEmpresa = value
        End Set
    End Property

    Public Property DesSucursal As String
        Get
            Return _DesSucursal
        End Get
        Set(ByVal value As String)
            _DesSucursal = value
        End Set
    End Property

    Public Property DesCCosto As String
        Get
            Return _DesCCosto
        End Get
        Set(ByVal value As String)
            _DesCCosto = value
        End Set
    End Property

    Public Property DesDepto As String
        Get
            Return _DesDepto
        End Get
        Set(ByVal value As String)
            _DesDepto = value
        End Set
    End Property

    Public Property DesFactor As String
        Get
            Return _DesFactor
        End Get
        Set(ByVal value As String)
            _DesFactor = value
        End Set
    End Property

    Public Property CatFactor As String
        Get
            Return _CatFactor
        End Get
        Set(ByVal value As String)
            _CatFactor = value
        End Set
    End Property

    Public Property DesPuesto As String
        Get
            Return _DesPuesto
        End Get
        Set(ByVal value As String)
            _DesPuesto = value
        End Set
    End Property

    Public Property DesNomina As String
        Get
            Return _DesNomina
        End Get
        Set(ByVal value As String)
            _DesNomina = value
        End Set
    End Property

    Public Property CatNomina As String
        Get
            Return _CatNomina
        End Get
        Set(ByVal value As String)
            _CatNomina = value
        End Set
    End Property

    Public Property DesTurno As String
        Get
            Return _DesTurno
        End Get
        Set(ByVal value As String)
            _DesTurno = value
        End Set
    End Property

    ''' <summary>
    ''' Comman is a Double and accepts Double.NaN. NaN = NaN is False, so an equality test against a
    ''' stored NaN never succeeds; Double.IsNaN detects it.
    ''' </summary>
    Public Property Comman As Double
        Get
            Return _Comman
        End Get
        Set(ByVal value As Double)
            _Comman = value
        End Set
    End Property

    ''' <summary>
    ''' If a Boolean is converted into this Integer, VB maps True to -1 and False to 0. A later test
    ''' for = 1 then fails.
    ''' </summary>
    Public Property Guardata As Integer
        Get
            Return _Guardata
        End Get
        Set(ByVal value As Integer)
            _Guardata = value
        End Set
    End Property

    Public Property AuditaNet As Integer
        Get
            Return _AuditaNet
        End Get
        Set(ByVal value As Integer)
            _AuditaNet = value
        End Set
    End Property

    Public Property ReciboNet As Integer
        Get
            Return _ReciboNet
        End Get
        Set(ByVal value As Integer)
            _ReciboNet = value
        End Set
    End Property


    ''' <summary>
    ''' CategoriaT holds a number. Converting a Categoria of "03" with CInt stores 3 here, and the
    ''' leading zero is lost if the value is copied back.
    ''' </summary>
    Public Property CategoriaT As Integer
        Get
            Return _categoriaT
        End Get
        Set(ByVal value As Integer)
            _categoriaT = value
        End Set
    End Property

    Public Property Aplica_RespAnt As String
        Get
            Return _aplica_respant
        End Get
        Set(ByVal value As String)
            _aplica_respant = value
        End Set
    End Property

    ''' <summary>
    ''' No sign check applies, so a negative value such as -250 is stored and returned as given.
    ''' </summary>
    Public Property Costo_Gastos As Double
        Get
            Return _costo_gastos
        End Get
        Set(ByVal value As Double)
            _costo_gastos = value
        End Set
    End Property

    Public Property Lugar As String
        Get
            Return _lugar
        End Get
        Set(ByVal value As String)
            _lugar = value
        End Set
    End Property

    Public Property Tipo_Instructor As String
        Get
            Return _tipo_instructor
        End Get
        Set(ByVal value As String)
            _tipo_instructor = value
        End Set
    End Property

    Public Property Clave_Instructor As String
        Get
            Return _clave_instructor
        End Get
        Set(ByVal value As String)
            _clave_instructor = value
        End Set
    End Property

    ''' <summary>
    ''' A Set parameter written without ByVal is still passed ByVal in VB, so these setters behave
    ''' exactly like the ones that spell it out.
    ''' </summary>
    Public Property NumHoras As String
        Get
            Return _NumHoras
        End Get
        Set(value As String)
            _NumHoras = value
        End Set
    End Property

    Public Property CveSTPSObjetivo As String
        Get
            Return _CveSTPSObjetivo
        End Get
        Set(value As String)
            _CveSTPSObjetivo = value
        End Set
    End Property

    Public Property CveSTPSModalidad As String
        Get
            Return _CveSTPSModalidad
        End Get
        Set(value As String)
            _CveSTPSModalidad = value
        End Set
    End Property

    Public Property CveSTPSTematica As String
        Get
            Return _CveSTPSTematica
        End Get
        Set(value As String)
            _CveSTPSTematica = value
        End Set
    End Property

    Public Property Temario As String
        Get
            Return _Temario
        End Get
        Set(value As String)
            _Temario = value
        End Set
    End Property

    Public Property Dirigido As String
        Get
            Return _Dirigido
        End Get
        Set(value As String)
            _Dirigido = value
        End Set
    End Property

    Public Property Observaciones As String
        Get
            Return _Observaciones
        End Get
        Set(value As String)
            _Observaciones = value
        End Set
    End Property

    Public Property Requisitos As String
        Get
            Return _Requisitos
        End Get
        Set(value As String)
            _Requisitos = value
        End Set
    End Property

    Public Property Obligatorio As String
        Get
            Return _Obligatorio
        End Get
        Set(value As String)
            _Obligatorio = value
        End Set
    End Property

    Public Property TipoCurso As String
        Get
            Return _TipoCurso
        End Get
        Set(value As String)
            _TipoCurso = value
        End Set
    End Property

    Public Property NomCurso As String
        Get
            Return _NomCurso
        End Get
        Set(value As String)
            _NomCurso = value
        End Set
    End Property

    Public Property CveCurso As String
        Get
            Return _CveCurso
        End Get
        Set(value As String)
            _CveCurso = value
        End Set
    End Property

    ''' <summary>
    ''' CupoMax accepts negative values and Integer.MaxValue alike, because no bound is applied in
    ''' the setter.
    ''' </summary>
    Public Property CupoMax As Integer
        Get
            Return _CupoMax
        End Get
        Set(value As Integer)
            _CupoMax = value
        End Set
    End Property

    ''' <summary>
    ''' Arithmetic on the cupo values is checked: CupoMin + 1 when CupoMin is Integer.MaxValue
    ''' throws OverflowException under VB's default integer overflow checking.
    ''' </summary>
    Public Property CupoMin As Integer
        Get
            Return _CupoMin
        End Get
        Set(value As Integer)
            _CupoMin = value
        End Set
    End Property

    Public Property CostoXPersona As Double
        Get
            Return _CostoXPersona
        End Get
        Set(value As Double)
            _CostoXPersona = value
        End Set
    End Property

    Public Property CostoRecursos As Double
        Get
            Return _CostoRecursos
        End Get
        Set(value As Double)
            _CostoRecursos = value
        End Set
    End Property

    Public Property CostoInstructor As Double
        Get
            Return _CostoInstructor
        End Get
        Set(value As Double)
            _CostoInstructor = value
        End Set
    End Property

    ''' <summary>
    ''' Like the other Double members, ValorCurricular keeps the nearest binary value of a decimal
    ''' input. Text such as "0.1" converted with CDbl becomes a Double very close to, but not
    ''' exactly, one tenth.
    ''' </summary>
    Public Property ValorCurricular As Double
        Get
            Return _ValorCurricular
        End Get
        Set(value As Double)
            _ValorCurricular = value
        End Set
    End Property

    ''' <summary>
    ''' ImporteTotal is stored as assigned. It is not recalculated from CostoInstructor,
    ''' CostoRecursos, CostoXPersona or Costo_Gastos, so it can disagree with them.
    ''' </summary>
    Public Property ImporteTotal As Double
        Get
            Return _ImporteTotal
        End Get
        Set(ByVal value As Double)
            _ImporteTotal = value
        End Set
    End Property

    ''' <summary>
    ''' Times compared as Strings order wrongly: "9:00" &gt; "10:00" is True because "9" sorts after
    ''' "1". Parse into TimeSpan or Date before ordering any of the Hr_ values.
    ''' </summary>
    Public Property Hr_entrada As String
        Get
            Return _hr_entrada
        End Get
        Set(ByVal value As String)
            _hr_entrada = value
        End Set
    End Property

    Public Property Hr_salcom As String
        Get
            Return _hr_salcom
        End Get
        Set(ByVal value As String)
            _hr_salcom = value
        End Set
    End Property

    Public Property Hr_entcom As String
        Get
            Return _hr_entcom
        End Get
        Set(ByVal value As String)
            _hr_entcom = value
        End Set
    End Property

    Public Property Hr_salida As String
        Get
            Return _hr_salida
        End Get
        Set(ByVal value As String)
            _hr_salida = value
        End Set
    End Property

    Public Property Modo As String
        Get
            Return _modo
        End Get
        Set(ByVal value As String)
            _modo = value
        End Set
    End Property

    Public Property Omite_Empresa As String
        Get
            Return _omite_empresa
        End Get
        Set(ByVal value As String)
            _omite_empresa = value
        End Set
    End Property

    Public Property Exento As String
        Get
            Return _exento
        End Get
        Set(ByVal value As String)
            _exento = value
        End Set
    End Property

    ''' <summary>
    ''' Total is not the sum of Cap1, Cap2 and Cap3, and Exento is not subtracted from it. With two
    ''' String operands, "100" + "200" in VB concatenates to "100200", so the values must be
    ''' converted before adding.
    ''' </summary>
    Public Property Total As String
        Get
            Return _total
        End Get
        Set(ByVal value As String)
            _total = value
        End Set
    End Property

    Public Property Cap3 As String
        Get
            Return _cap3
        End Get
        Set(ByVal value As String)
            _cap3 = value
        End Set
    End Property

    Public Property Cap2 As String
        Get
            Return _cap2
        End Get
        Set(ByVal value As String)
            _cap2 = value
        End Set
    End Property

    Public Property Cap1 As String
        Get
            Return _cap1
        End Get
        Set(ByVal value As String)
            _cap1 = value
        End Set
    End Property

    Public Property Clave_Causa As String
        Get
            Return _clave_causa
        End Get
        Set(ByVal value As String)
            _clave_causa = value
        End Set
    End Property

    Public Property Clave_Finiquito As String
        Get
            Return _clave_finiquito
        End Get
        Set(ByVal value As String)
            _clave_finiquito = value
        End Set
    End Property

    ''' <summary>
    ''' A Date set from Now keeps the time of day. A value taken at 14:30 is later than the same
    ''' day's Today, so an = test against Today is False.
    ''' </summary>
    Public Property Fecha_Aplicacion As Date
        Get
            Return _fecha_aplicacion
        End Get
        Set(ByVal value As Date)
            _fecha_aplicacion = value
        End Set
    End Property

    ''' <summary>
    ''' Fecha_Baja is not checked against Fecha_Ingreso, so a Fecha_Baja earlier than Fecha_Ingreso
    ''' is stored as given.
    ''' </summary>
    Public Property Fecha_Baja As Date
        Get
            Return _fecha_baja
        End Get
        Set(ByVal value As Date)
            _fecha_baja = value
        End Set
    End Property

    Public Property Fecha_Ingreso As Date
        Get
            Return _fecha_ingreso
        End Get
        Set(ByVal value As Date)
            _fecha_ingreso = value
        End Set
    End Property

    Public Property AfectaMovs As String
        Get
            Return _AfectaMovs
        End Get
        Set(ByVal value As String)
            _AfectaMovs = value
        End Set
    End Property

    ''' <summary>
    ''' To total the months, Val returns 0 for Nothing and for "", whereas CDbl("") throws
    ''' InvalidCastException. The chosen conversion decides whether a blank month counts as zero or
    ''' fails.
    ''' </summary>
    Public Property enero As String
        Get
            Return _enero
        End Get
        Set(ByVal value As String)
            _enero = value
        End Set
    End Property

    Public Property febrero As String
        Get
            Return _febrero
        End Get
        Set(ByVal value As String)
            _febrero = value
        End Set
    End Property

    Public Property marzo As String
        Get
            Return _marzo
        End Get
        Set(ByVal value As String)
            _marzo = value
        End Set
    End Property

    Public Property abril As String
        Get
            Return _abril
        End Get
        Set(ByVal value As String)
            _abril = value
        End Set
    End Property

    Public Property mayo As String
        Get
            Return _mayo
        End Get
        Set(ByVal value As String)
            _mayo = value
        End Set
    End Property

    Public Property junio As String
        Get
            Return _junio
        End Get
        Set(ByVal value As String)
            _junio = value
        End Set
    End Property

    Public Property julio As String
        Get
            Return _julio
        End Get
        Set(ByVal value As String)
            _julio = value
        End Set
    End Property

    Public Property agosto As String
        Get
            Return _agosto
        End Get
        Set(ByVal value As String)
            _agosto = value
        End Set
    End Property

    Public Property septiembre As String
        Get
            Return _septiembre
        End Get
        Set(ByVal value As String)
            _septiembre = value
        End Set
    End Property

    Public Property octubre As String
        Get
            Return _octubre
        End Get
        Set(ByVal value As String)
            _octubre = value
        End Set
    End Property

    Public Property noviembre As String
        Get
            Return _noviembre
        End Get
        Set(ByVal value As String)
            _noviembre = value
        End Set
    End Property

    Public Property diciembre As String
        Get
            Return _diciembre
        End Get
        Set(ByVal value As String)
            _diciembre = value
        End Set
    End Property

    Public Property cheque As String
        Get
            Return _cheque
        End Get
        Set(ByVal value As String)
            _cheque = value
        End Set
    End Property

    Public Property CveConcepto As String
        Get
            Return _CveConcepto
        End Get
        Set(ByVal value As String)
            _CveConcepto = value
        End Set
    End Property

    Public Property CveDivision As String
        Get
            Return _CveDivision
        End Get
        Set(ByVal value As String)
            _CveDivision = value
        End Set
    End Property

    ''' <summary>
    ''' linea is an Integer and reads 0 until assigned. Assigning a String such as "3" to it goes
    ''' through VB's implicit conversion, and that conversion throws InvalidCastException for
    ''' non-numeric text.
    ''' </summary>
    Public Property linea As Integer
        Get
            Return _linea
        End Get
        Set(ByVal value As Integer)
            _linea = value
        End Set
    End Property

    Public Property gen_idse As String
        Get
            Return _gen_idse
        End Get
        Set(ByVal value As String)
            _gen_idse = value
        End Set
    End Property

    Public Property correo As String
        Get
            Return _correo
        End Get
        Set(ByVal value As String)
            _correo = value
        End Set
    End Property

    Public Property numero_tarjeta As String
        Get
            Return _numero_tarjeta
        End Get
        Set(ByVal value As String)
            _numero_tarjeta = value
        End Set
    End Property

    Public Property cuota As String
        Get
            Return _cuota
        End Get
        Set(ByVal value As String)
            _cuota = value
        End Set
    End Property

    ''' <summary>
    ''' Val stops at the first character it cannot read, so Val("1,500.00") returns 1, not 1500.
    ''' Amount text with thousands separators needs a culture-aware parse instead.
    ''' </summary>
    Public Property importe As String
        Get
            Return _importe
        End Get
        Set(ByVal value As String)
            _importe = value
        End Set
    End Property

    Public Property tope_sm As String
        Get
            Return _tope_sm
        End Get
        Set(ByVal value As String)
            _tope_sm = value
        End Set
    End Property


    Public Property intereses As String
        Get
            Return _intereses
        End Get
        Set(ByVal value As String)
            _intereses = value
        End Set
    End Property

    Public Property saldo As String
        Get
            Return _saldo
        End Get
        Set(ByVal value As String)
            _saldo = value
        End Set
    End Property

    Public Property variable As String
        Get
            Return _variable
        End Get
        Set(ByVal value As String)
            _variable = value
        End Set
    End Property

    Public Property incbajas As String
        Get
            Return _incbajas
        End Get
        Set(ByVal value As String)
            _incbajas = value
        End Set
    End Property

    Public Property Aplica_Sepd As String
        Get
            Return _aplica_sepd
        End Get
        Set(ByVal value As String)
            _aplica_sepd = value
        End Set
    End Property

    Public Property Aplica_Subs As String
        Get
            Return _aplica_subs
        End Get
        Set(ByVal value As String)
            _aplica_subs = value
        End Set
    End Property

    ''' <summary>
    ''' Converting diasbim rounds halves to even: CInt("60.5") gives 60 and CInt("61.5") gives 62.
    ''' </summary>
    Public Property diasbim As String
        Get
            Return _diasbim
        End Get
        Set(ByVal value As String)
            _diasbim = value
        End Set
    End Property

    Public Property bisiesto As String
        Get
            Return _bisiesto
        End Get
        Set(ByVal value As String)
            _bisiesto = value
        End Set
    End Property

    Public Property filtroCurso As String
        Get
            Return _filtroCurso
        End Get
        Set(ByVal value As String)
            _filtroCurso = value
        End Set
    End Property

    Public Property filtroAprobado As String
        Get
            Return _filtroAprobado
        End Get
        Set(ByVal value As String)
            _filtroAprobado = value
        End Set
    End Property

    ''' <summary>
    ''' fecha_ant is an independent date. It is not derived from alta_original or alta_reingreso,
    ''' and it reads Date.MinValue until assigned.
    ''' </summary>
    Public Property fecha_ant As Date
        Get
            Return _fecha_ant
        End Get
        Set(ByVal value As Date)
            _fecha_ant = value
        End Set
    End Property

    ''' <summary>
    ''' fechai is not required to be before fechaf. A day-by-day walk from fechai to fechaf runs
    ''' zero times when fechaf is earlier or still Date.MinValue.
    ''' </summary>
    Public Property fechai As Date
        Get
            Return _fechai
        End Get
        Set(ByVal value As Date)
            _fechai = value
        End Set
    End Property

    Public Property fechaf As Date
        Get
            Return _fechaf
        End Get
        Set(ByVal value As Date)
            _fechaf = value
        End Set
    End Property


    ''' <summary>
    ''' cveemp is not CveEmpresa. VB ignores case, but the underscore-free name here is a different
    ''' identifier from CveEmpresa, so the two hold separate values.
    ''' </summary>
    Public Property cveemp As String
        Get
            Return _cveemp
        End Get
        Set(ByVal value As String)
            _cveemp = value
        End Set
    End Property

    ''' <summary>
    ''' The property is spelled cvegrupo but reads and writes _CveGrupo. VB names are
    ''' case-insensitive, so callers may also write CveGrupo. For the same reason, a new member
    ''' called CveGrupo in this class would clash with this property.
    ''' </summary>
    Public Property cvegrupo As String
        Get
            Return _CveGrupo
        End Get
        Set(ByVal value As String)
            _CveGrupo = value
        End Set
    End Property

    Public Property filtroNomina As String
        Get
            Return _filtroNomina
        End Get
        Set(ByVal value As String)
            _filtroNomina = value
        End Set
    End Property


    Public Property filtroActivo As String
        Get
            Return _filtroActivo
        End Get
        Set(ByVal value As String)
            _filtroActivo = value
        End Set
    End Property

    Public Property filtroSucursal As String
        Get
            Return _filtroSucursal
        End Get
        Set(ByVal value As String)
            _filtroSucursal = value
        End Set
    End Property

    Public Property filtroTipoTrab As String
        Get
            Return _filtroTipoTrab
        End Get
        Set(ByVal value As String)
            _filtroTipoTrab = value
        End Set
    End Property

    Public Property filtroAgrupado As String
        Get
            Return _filtroAgrupado
        End Get
        Set(ByVal value As String)
            _filtroAgrupado = value
        End Set
    End Property

    Public Property formulario As String
        Get
            Return _formulario
        End Get
        Set(ByVal value As String)
            _formulario = value
        End Set
    End Property

    Public Property nota As String
        Get
            Return _nota
        End Get
        Set(ByVal value As String)
            _nota = value
        End Set
    End Property

    Public Property control As String
        Get
            Return _control
        End Get
        Set(ByVal value As String)
            _control = value
        End Set
    End Property

    Public Property cve_clasi As String
        Get
            Return _cve_clasi
        End Get
        Set(ByVal value As String)
            _cve_clasi = value
        End Set
    End Property

    Public Property cve_riesgo As String
        Get
            Return _cve_riesgo
        End Get
        Set(ByVal value As String)
            _cve_riesgo = value
        End Set
    End Property

    Public Property tipo_inca As String
        Get
            Return _tipo_inca
        End Get
        Set(ByVal value As String)
            _tipo_inca = value
        End Set
    End Property

    ''' <summary>
    ''' Properties declared with empty parentheses, such as this one, behave the same as those
    ''' declared without them. Adding or removing the () makes no difference to callers or to data
    ''' binding.
    ''' </summary>
    Public Property CveAusentismo() As String
        Get
            Return _CveAusentismo
        End Get
        Set(ByVal Value As String)
            _CveAusentismo = Value
        End Set
    End Property

    Public Property ejercicio() As String
        Get
            Return _ejercicio
        End Get
        Set(ByVal Value As String)
            _ejercicio = Value
        End Set
    End Property

    Public Property p_actual() As String
        Get
            Return _p_actual
        End Get
        Set(ByVal Value As String)
            _p_actual = Value
        End Set
    End Property

    Public Property periodo() As String
        Get
            Return _periodo
        End Get
        Set(ByVal Value As String)
            _periodo = Value
        End Set
    End Property

    ''' <summary>
    ''' Date.MinValue sorts before every real date, so while fecha_inicio is unset a test such as
    ''' fecha_pago &gt;= fecha_inicio is True for any assigned fecha_pago.
    ''' </summary>
    Public Property fecha_inicio() As Date
        Get
            Return _fecha_inicio
        End Get
        Set(ByVal Value As Date)
            _fecha_inicio = Value
        End Set
    End Property


    Public Property fecha_pago() As Date
        Get
            Return _fecha_pago
        End Get
        Set(ByVal Value As Date)
            _fecha_pago = Value
        End Set
    End Property

    ''' <summary>
    ''' Left unset, fecha_final is Date.MinValue, so fecha_final - fecha_inicio is a negative
    ''' TimeSpan as soon as fecha_inicio holds a real date.
    ''' </summary>
    Public Property fecha_final() As Date
        Get
            Return _fecha_final
        End Get
        Set(ByVal Value As Date)
            _fecha_final = Value
        End Set
    End Property

    Public Property corte_inicio() As Date
        Get
            Return _corte_inicio
        End Get
        Set(ByVal Value As Date)
            _corte_inicio = Value
        End Set
    End Property

    Public Property corte_final() As Date
        Get
            Return _corte_final
        End Get
        Set(ByVal Value As Date)
            _corte_final = Value
        End Set
    End Property

    ''' <summary>
    ''' dias is not derived from the dates. For fecha_inicio on the 1st and fecha_final on the 15th
    ''' of one month, (fecha_final - fecha_inicio).Days is 14, and an inclusive count would be 15.
    ''' </summary>
    Public Property dias() As String
        Get
            Return _dias
        End Get
        Set(ByVal Value As String)
            _dias = Value
        End Set
    End Property

    Public Property secuencia() As String
        Get
            Return _secuencia
        End Get
        Set(ByVal Value As String)
            _secuencia = Value
        End Set
    End Property

    Public Property periodo_mes() As String
        Get
            Return _periodo_mes
        End Get
        Set(ByVal Value As String)
            _periodo_mes = Value
        End Set
    End Property

    Public Property anio_inicio As String
        Get
            Return _anio_inicio
        End Get
        Set(ByVal Value As String)
            _anio_inicio = Value
        End Set
    End Property

    Public Property anio_fin() As String
        Get
            Return _anio_fin
        End Get
        Set(ByVal Value As String)
            _anio_fin = Value
        End Set
    End Property


    Public Property bim_inicio As String
        Get
            Return _bim_inicio
        End Get
        Set(ByVal value As String)
            _bim_inicio = value
        End Set
    End Property

    Public Property bim_fin As String
        Get
            Return _bim_fin
        End Get
        Set(ByVal value As String)
            _bim_fin = value
        End Set
    End Property

    ''' <summary>
    ''' Month bounds are text, so "01" and "1" differ under = but both give 1 after CInt. Callers
    ''' must normalise before comparing.
    ''' </summary>
    Public Property mes_inicio() As String
        Get
            Return _mes_inicio
        End Get
        Set(ByVal Value As String)
            _mes_inicio = Value
        End Set
    End Property

    Public Property mes_fin() As String
        Get
            Return _mes_fin
        End Get
        Set(ByVal Value As String)
            _mes_fin = Value
        End Set
    End Property

    Public Property tipo_periodo() As String
        Get
            Return _tipo_periodo
        End Get
        Set(ByVal Value As String)
            _tipo_periodo = Value
        End Set
    End Property

    Public Property mes_acumula() As String
        Get
            Return _mes_acumula
        End Get
        Set(ByVal Value As String)
            _mes_acumula = Value
        End Set
    End Property

    Public Property clasi_baja() As String
        Get
            Return _clasi_baja
        End Get
        Set(ByVal Value As String)
            _clasi_baja = Value
        End Set
    End Property

    Public Property tipo_baja() As String
        Get
            Return _tipo_baja
        End Get
        Set(ByVal Value As String)
            _tipo_baja = Value
        End Set
    End Property

    Public Property clasi_mov() As String
        Get
            Return _clasi_mov
        End Get
        Set(ByVal Value As String)
            _clasi_mov = Value
        End Set
    End Property

    Public Property movimiento() As String
        Get
            Return _movimiento
        End Get
        Set(ByVal Value As String)
            _movimiento = Value
        End Set
    End Property

    Public Property CveTrab() As String
        Get
            Return _CveTrab
        End Get
        Set(ByVal Value As String)
            _CveTrab = Value
        End Set
    End Property

    ''' <summary>
    ''' No full name is composed here. Concatenating nombre "A" with an unset a_materno gives "A "
    ''' with a trailing space, because &amp; treats Nothing as empty.
    ''' </summary>
    Public Property nombre() As String
        Get
            Return _nombre
        End Get
        Set(ByVal Value As String)
            _nombre = Value
        End Set
    End Property

    Public Property a_paterno() As String
        Get
            Return _a_paterno
        End Get
        Set(ByVal Value As String)
            _a_paterno = Value
        End Set
    End Property

    Public Property a_materno() As String
        Get
            Return _a_materno
        End Get
        Set(ByVal Value As String)
            _a_materno = Value
        End Set
    End Property

    ''' <summary>
    ''' alta_reingreso returns Date.MinValue when no re-entry date was assigned. A report that
    ''' prints it unfiltered shows 01/01/0001 under most culture formats.
    ''' </summary>
    Public Property alta_reingreso() As Date
        Get
            Return _alta_reingreso
        End Get
        Set(ByVal Value As Date)
            _alta_reingreso = Value
        End Set
    End Property

    Public Property activo() As String
        Get
            Return _activo
        End Get
        Set(ByVal Value As String)
            _activo = Value
        End Set
    End Property

    Public Property s_diario() As String
        Get
            Return _s_diario
        End Get
        Set(ByVal Value As String)
            _s_diario = Value
        End Set
    End Property

    Public Property s_variable() As String
        Get
            Return _s_variable
        End Get
        Set(ByVal Value As String)
            _s_variable = Value
        End Set
    End Property

    Public Property s_integrado() As String
        Get
            Return _s_integrado
        End Get
        Set(ByVal Value As String)
            _s_integrado = Value
        End Set
    End Property

    Public Property s_infonavit() As String
        Get
            Return _s_infonavit
        End Get
        Set(ByVal Value As String)
            _s_infonavit = Value
        End Set
    End Property

    Public Property alta_original() As Date
        Get
            Return _alta_original
        End Get
        Set(ByVal Value As Date)
            _alta_original = Value
        End Set
    End Property

    Public Property ultima_baja() As Date
        Get
            Return _ultima_baja
        End Get
        Set(ByVal Value As Date)
            _ultima_baja = Value
        End Set
    End Property


    Public Property sexo() As String
        Get
            Return _sexo
        End Get
        Set(ByVal Value As String)
            _sexo = Value
        End Set
    End Property

    Public Property edo_civil() As String
        Get
            Return _edo_civil
        End Get
        Set(ByVal Value As String)
            _edo_civil = Value
        End Set
    End Property

    Public Property escolaridad() As String
        Get
            Return _escolaridad
        End Get
        Set(ByVal Value As String)
            _escolaridad = Value
        End Set
    End Property

    ''' <summary>
    ''' No age is computed. A simple year difference overstates it: for a birth on the last day of a
    ''' year, one day into the next year the years differ by 1 while the completed years are 0.
    ''' </summary>
    Public Property f_nacimiento() As Date
        Get
            Return _f_nacimiento
        End Get
        Set(ByVal Value As Date)
            _f_nacimiento = Value
        End Set
    End Property

    Public Property l_nacimiento() As String
        Get
            Return _l_nacimiento
        End Get
        Set(ByVal Value As String)
            _l_nacimiento = Value
        End Set
    End Property

    Public Property nom_padre() As String
        Get
            Return _nom_padre
        End Get
        Set(ByVal Value As String)
            _nom_padre = Value
        End Set
    End Property

    Public Property nom_madre() As String
        Get
            Return _nom_madre
        End Get
        Set(ByVal Value As String)
            _nom_madre = Value
        End Set
    End Property

    Public Property nacionalidad() As String
        Get
            Return _nacionalidad
        End Get
        Set(ByVal Value As String)
            _nacionalidad = Value
        End Set
    End Property

    Public Property carrera() As String
        Get
            Return _carrera
        End Get
        Set(ByVal Value As String)
            _carrera = Value
        End Set
    End Property

    Public Property localidad() As String
        Get
            Return _localidad
        End Get
        Set(ByVal Value As String)
            _localidad = Value
        End Set
    End Property

    Public Property descanso1() As String
        Get
            Return _descanso1
        End Get
        Set(ByVal Value As String)
            _descanso1 = Value
        End Set
    End Property


    Public Property turno() As String
        Get
            Return _turno
        End Get
        Set(ByVal Value As String)
            _turno = Value
        End Set
    End Property


    Public Property forma_pago() As String
        Get
            Return _forma_pago
        End Get
        Set(ByVal Value As String)
            _forma_pago = Value
        End Set
    End Property

    Public Property derecho_ptu() As String
        Get
            Return _derecho_ptu
        End Get
        Set(ByVal Value As String)
            _derecho_ptu = Value
        End Set
    End Property
    ''' <summary>
    ''' Kept as text. A digit string longer than ten digits overflows Integer under CInt, and
    ''' leading zeros would be dropped by any numeric conversion.
    ''' </summary>
    Public Property afiliacion() As String
        Get
            Return _afiliacion
        End Get
        Set(ByVal Value As String)
            _afiliacion = Value
        End Set
    End Property

    ''' <summary>
    ''' curp is not upper-cased or trimmed, so lower-case or padded input reads back exactly as
    ''' typed and fails an = test against the upper-case form.
    ''' </summary>
    Public Property curp() As String
        Get
            Return _curp
        End Get
        Set(ByVal Value As String)
            _curp = Value
        End Set
    End Property

    Public Property tipo_contrato() As String
        Get
            Return _tipo_contrato
        End Get
        Set(ByVal Value As String)
            _tipo_contrato = Value
        End Set
    End Property

    Public Property semana_reducida() As String
        Get
            Return _semana_reducida
        End Get
        Set(ByVal Value As String)
            _semana_reducida = Value
        End Set
    End Property

    Public Property num_credito() As String
        Get
            Return _num_credito
        End Get
        Set(ByVal Value As String)
            _num_credito = Value
        End Set
    End Property

    Public Property fec_inicio_credito() As Date
        Get
            Return _fec_inicio_credito
        End Get
        Set(ByVal Value As Date)
            _fec_inicio_credito = Value
        End Set
    End Property

    Public Property fec_otorgamiento() As Date
        Get
            Return _fec_otorgamiento
        End Get
        Set(ByVal Value As Date)
            _fec_otorgamiento = Value
        End Set
    End Property

    Public Property tipo_credito() As String
        Get
            Return _tipo_credito
        End Get
        Set(ByVal Value As String)
            _tipo_credito = Value
        End Set
    End Property

    ''' <summary>
    ''' descuento is a String whatever tipo_credito holds. No tipo_credito value changes how
    ''' descuento is stored or read.
    ''' </summary>
    Public Property descuento() As String
        Get
            Return _descuento
        End Get
        Set(ByVal Value As String)
            _descuento = Value
        End Set
    End Property

    Public Property tipo_mov_infonavit() As String
        Get
            Return _tipo_mov_infonavit
        End Get
        Set(ByVal Value As String)
            _tipo_mov_infonavit = Value
        End Set
    End Property

    Public Property unidad_medica() As String
        Get
            Return _unidad_medica
        End Get
        Set(ByVal Value As String)
            _unidad_medica = Value
        End Set
    End Property

    Public Property llamar_a() As String
        Get
            Return _llamar_a
        End Get
        Set(ByVal Value As String)
            _llamar_a = Value
        End Set
    End Property

    Public Property telefono_a() As String
        Get
            Return _telefono_a
        End Get
        Set(ByVal Value As String)
            _telefono_a = Value
        End Set
    End Property

    Public Property tipo_sangre() As String
        Get
            Return _tipo_sangre
        End Get
        Set(ByVal Value As String)
            _tipo_sangre = Value
        End Set
    End Property

    Public Property descanso2() As String
        Get
            Return _descanso2
        End Get
        Set(ByVal Value As String)
            _descanso2 = Value
        End Set
    End Property

    Public Property tipo_nomina() As String
        Get
            Return _tipo_nomina
        End Get
        Set(ByVal Value As String)
            _tipo_nomina = Value
        End Set
    End Property

    ''' <summary>
    ''' Factor keeps the exact text it was given. The loss of exactness happens only when a reader
    ''' converts it to Double, so compare converted factors within a tolerance rather than with =.
    ''' </summary>
    Public Property Factor As String
        Get
            Return _Factor
        End Get
        Set(ByVal Value As String)
            _Factor = Value
        End Set
    End Property

    Public Property Extra2 As String
        Get
            Return _Extra2
        End Get
        Set(ByVal Value As String)
            _Extra2 = Value
        End Set
    End Property

    Public Property Extra1 As String
        Get
            Return _Extra1
        End Get
        Set(ByVal Value As String)
            _Extra1 = Value
        End Set
    End Property

    Public Property Pvaca As String
        Get
            Return _Pvaca
        End Get
        Set(ByVal Value As String)
            _Pvaca = Value
        End Set
    End Property

    Public Property Vacaciones As String
        Get
            Return _Vacaciones
        End Get
        Set(ByVal Value As String)
            _Vacaciones = Value
        End Set
    End Property

    Public Property Aguinaldo As String
        Get
            Return _Aguinaldo
        End Get
        Set(ByVal Value As String)
            _Aguinaldo = Value
        End Set
    End Property

    Public Property Anio As String
        Get
            Return _Anio
        End Get
        Set(ByVal Value As String)
            _Anio = Value
        End Set
    End Property

    Public Property Categoria As String
        Get
            Return _Categoria
        End Get
        Set(ByVal Value As String)
            _Categoria = Value
        End Set
    End Property

    Public Property CveFactor As String
        Get
            Return _CveFactor
        End Get
        Set(ByVal Value As String)
            _CveFactor = Value
        End Set
    End Property

    Public Property SubCveEmpresa As String
        Get
            Return _SubCveEmpresa
        End Get
        Set(ByVal Value As String)
            _SubCveEmpresa = Value
        End Set
    End Property

    Public Property Operacion As String
        Get
            Return _Operacion
        End Get
        Set(ByVal Value As String)
            _Operacion = Value
        End Set
    End Property

    ''' <summary>
    ''' Tipo_Carga is passed through unchanged, so an empty string and Nothing remain distinct
    ''' values for any reader that checks with Is Nothing.
    ''' </summary>
    Public Property Tipo_Carga As String
        Get
            Return _Tipo_Carga
        End Get
        Set(ByVal Value As String)
            _Tipo_Carga = Value
        End Set
    End Property

    Public Property CveBanco As String
        Get
            Return _CveBanco
        End Get
        Set(ByVal Value As String)
            _CveBanco = Value
        End Set
    End Property


    ''' <summary>
    ''' CveLogin is stored without trimming or case folding. "user" and "USER" are different values
    ''' under the default binary comparison.
    ''' </summary>
    Public Property CveLogin As String
        Get
            Return _CveLogin
        End Get
        Set(ByVal Value As String)
            _CveLogin = Value
        End Set
    End Property

    Public Property CvePerfil As String
        Get
            Return _CvePerfil
        End Get
        Set(ByVal Value As String)
            _CvePerfil = Value
        End Set
    End Property

    Public Property DesPerfil As String
        Get
            Return _DesPerfil
        End Get
        Set(ByVal Value As String)
            _DesPerfil = Value
        End Set
    End Property

    Public Property Actividad1 As String
        Get
            Return _Actividad1
        End Get
        Set(ByVal Value As String)
            _Actividad1 = Value
        End Set
    End Property

    Public Property Actividad2 As String
        Get
            Return _Actividad2
        End Get
        Set(ByVal Value As String)
            _Actividad2 = Value
        End Set
    End Property

    Public Property Plazas As String
        Get
            Return _Plazas
        End Get
        Set(ByVal Value As String)
            _Plazas = Value
        End Set
    End Property

    Public Property Cuenta As String
        Get
            Return _Cuenta
        End Get
        Set(ByVal Value As String)
            _Cuenta = Value
        End Set
    End Property

    Public Property SueldoBase As String
        Get
            Return _SueldoBase
        End Get
        Set(ByVal Value As String)
            _SueldoBase = Value
        End Set
    End Property

    Public Property abono As String
        Get
            Return _abono
        End Get
        Set(ByVal Value As String)
            _abono = Value
        End Set
    End Property

    Public Property Gerente As String
        Get
            Return _Gerente
        End Get
        Set(ByVal Value As String)
            _Gerente = Value
        End Set
    End Property

    Public Property NomComercial As String
        Get
            Return _NomComercial
        End Get
        Set(ByVal Value As String)
            _NomComercial = Value
        End Set
    End Property

    ''' <summary>
    ''' Numero is a String, so values such as "12-B" or "S/N" are kept exactly as entered.
    ''' </summary>
    Public Property Numero As String
        Get
            Return _Numero
        End Get
        Set(ByVal Value As String)
            _Numero = Value
        End Set
    End Property

    Public Property Riesgo As String
        Get
            Return _Riesgo
        End Get
        Set(ByVal Value As String)
            _Riesgo = Value
        End Set
    End Property

    Public Property Guia As String
        Get
            Return _Guia
        End Get
        Set(ByVal Value As String)
            _Guia = Value
        End Set
    End Property

    Public Property Clase As String
        Get
            Return _Clase
        End Get
        Set(ByVal Value As String)
            _Clase = Value
        End Set
    End Property

    Public Property Zona As String
        Get
            Return _Zona
        End Get
        Set(ByVal Value As String)
            _Zona = Value
        End Set
    End Property

    Public Property Actividad As String
        Get
            Return _Actividad
        End Get
        Set(ByVal Value As String)
            _Actividad = Value
        End Set
    End Property

    Public Property TipoFactor As String
        Get
            Return _TipoFactor
        End Get
        Set(ByVal Value As String)
            _TipoFactor = Value
        End Set
    End Property

    Public Property CveCentroCosto As String
        Get
            Return _CveCentroCosto
        End Get
        Set(ByVal Value As String)
            _CveCentroCosto = Value
        End Set
    End Property

    ''' <summary>
    ''' Reusing one instance for a second company leaves every other member holding the first
    ''' company's values. Only the members a caller reassigns change.
    ''' </summary>
    Public Property CveEmpresa As String
        Get
            Return _CveEmpresa
        End Get
        Set(ByVal Value As String)
            _CveEmpresa = Value
        End Set
    End Property

    ''' <summary>
    ''' CveEmpresaOri and CveEmpresaDes are independent of each other and of CveEmpresa. Nothing
    ''' stops the source and destination values from being equal or from both being Nothing.
    ''' </summary>
    Public Property CveEmpresaOri As String
        Get
            Return _CveEmpresaOri
        End Get
        Set(ByVal Value As String)
            _CveEmpresaOri = Value
        End Set
    End Property

    Public Property CveEmpresaDes As String
        Get
            Return _CveEmpresaDes
        End Get
        Set(ByVal Value As String)
            _CveEmpresaDes = Value
        End Set
    End Property


    ''' <summary>
    ''' ReclasificarTrab is a String and is not interpreted here. Any value, including Nothing, is
    ''' stored and returned unchanged.
    ''' </summary>
    Public Property ReclasificarTrab As String
        Get
            Return _ReclasificarTrab
        End Get
        Set(ByVal Value As String)
            _ReclasificarTrab = Value
        End Set
    End Property

    Public Property CveSucursal As String
        Get
            Return _CveSucursal
        End Get
        Set(ByVal Value As String)
            _CveSucursal = Value
        End Set
    End Property

    Public Property CvePuesto As String
        Get
            Return _CvePuesto
        End Get
        Set(ByVal Value As String)
            _CvePuesto = Value
        End Set
    End Property

    Public Property CveDepartamento As String
        Get
            Return _CveDepartamento
        End Get
        Set(ByVal Value As String)
            _CveDepartamento = Value
        End Set
    End Property

    Public Property CveRegPatronal As String
        Get
            Return _CveRegPatronal
        End Get
        Set(ByVal Value As String)
            _CveRegPatronal = Value
        End Set
    End Property

    ''' <summary>
    ''' Descripcion is a single String that belongs to no particular key. A screen that sets it for
    ''' one catalog and then reads it for another gets the first value back.
    ''' </summary>
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(ByVal Value As String)
            _Descripcion = Value
        End Set
    End Property

    ''' <summary>
    ''' Rfc is stored with no length, case or pattern check, so lower-case or padded input reads
    ''' back exactly as it was set.
    ''' </summary>
    Public Property Rfc As String
        Get
            Return _Rfc
        End Get
        Set(ByVal Value As String)
            _Rfc = Value
        End Set
    End Property

End Class
End Namespace
