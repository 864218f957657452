' Holds values for the catalogue screens as flat read/write properties, plus shared functions that
' delete, update, look up and check records in a dated UMA catalogue. An instance stores only what
' callers assign. Each property reads or writes one private field, and FactorSD alone changes type
' on the way. The shared functions need no instance and keep no state between calls. Each one
' builds a stored-procedure command, fills a DataTable from it, and on failure shows a message box
' instead of throwing, then returns Nothing or False. No call order is enforced among them:
' BorraCatUMA, ActualizaCatUMA and GetCatUMA work by record id, while ValidaExisteUMA checks by
' date.
Namespace ESPIRIT.CAPTURAS
Partial Public Class CLS_GENERAL

    ''' <summary>
    ''' Plain holder for the fields that the catalogue screens fill in. No property validates or
    ''' converts its value. The shared functions at the end of the class use none of these fields.
    ''' Each of them opens its own connection to the system database, calls a single stored
    ''' procedure and closes the connection again.
    ''' </summary>
    Private _foto As String
    ''' <summary>
    ''' Kept apart from the login that ActualizaCatUMA reads from gUSUARIO. Nothing in this class
    ''' copies one into the other, so setting Usuario does not change which user an update records.
    ''' </summary>
    Private _Usuario As String

    ''' <summary>
    ''' The only Integer in this first block of fields. Any whole number, including 0 or a negative
    ''' one, is stored without a range check.
    ''' </summary>
    Private _NumDigitos As Integer
    ''' <summary>
    ''' Held as text rather than as a Boolean. Any string, empty text or Nothing is accepted, and
    ''' reading it back gives exactly what was written.
    ''' </summary>
    Private _RespetaAsig As String
    ''' <summary>
    ''' The class never reads NumDigitos, CerosIzq and RespetaAsig together, so any use of them as a
    ''' group happens in calling code.
    ''' </summary>
    Private _CerosIzq As String
    ''' <summary>
    ''' Most key fields from here on are Strings, so leading zeros and letters survive as given. Two
    ''' values that differ only by padding or case are kept as different text.
    ''' </summary>
    Private _CveEmpresa As String
    Private _CveRegPatronal As String
    Private _CveSucursal As String
    Private _CveCentroCosto As String
    Private _CveDepartamento As String
    Private _CveDeptoOrigen As String
    Private _CvePuesto As String
    Private _CvePerfil As String
    Private _CveAusentismo As String
    Private _CveMotivo As String
    Private _CveTipoBaja As String
    Private _CveClasificacionBaja As String
    Private _CveLogin As String
    Private _CveMaterial As String
    Private _CveEntidad As String
    Private _CveNivelEsco As String
    Private _CveGradoEsco As String
    Private _CveInstituto As String
    Private _CveGrupo As String
    Private _CveDivision As String
    ''' <summary>
    ''' The property below uses this same spelling, SubCveEmresa, and no other spelling resolves to
    ''' it.
    ''' </summary>
    Private _SubCveEmresa As String
    Private _Descripcion As String
    Private _Actividad As String
    ''' <summary>
    ''' Stored exactly as assigned, with no format, length or case check and no trimming.
    ''' </summary>
    Private _Rfc As String
    Private _Calle As String
    Private _Colonia As String
    Private _Poblacion As String
    Private _Municipio As String
    Private _Estado As String
    ''' <summary>
    ''' Text rather than a number, so leading zeros are kept. For example "01000" stays five
    ''' characters, whereas an Integer field would hold 1000.
    ''' </summary>
    Private _Cp As String
    ''' <summary>
    ''' Telefono1 to Telefono3 are independent and none is filled from another. A caller that leaves
    ''' Telefono1 empty and sets Telefono2 keeps that gap.
    ''' </summary>
    Private _Telefono1 As String
    Private _Telefono2 As String
    Private _Telefono3 As String
    ''' <summary>
    ''' Representante and Ocupacion pair with Representante2 and Ocupacion2 only by name. The class
    ''' does not keep the pairs in step, so clearing one field leaves its partner unchanged.
    ''' </summary>
    Private _Representante As String
    Private _Ocupacion As String
    Private _Representante2 As String
    Private _Ocupacion2 As String
    ''' <summary>
    ''' RegFonacot, RegInfonavit, RegSiem and RegEstatal are four separate strings, and no shared
    ''' format rule is applied to them here.
    ''' </summary>
    Private _RegFonacot As String
    Private _RegInfonavit As String
    Private _RegSiem As String
    Private _RegEstatal As String
    Private _Guia As String
    Private _Zona As String
    Private _Clase As String
    Private _Riesgo As String
    ''' <summary>
    ''' Numero is text, so values such as "12-B", or " 7" with a leading space, are kept as typed.
    ''' </summary>
    Private _Numero As String
    Private _NomComercial As String
    Private _Gerente As String
    Private _Cuenta As String
    Private _TipoFactor As String
    ''' <summary>
    ''' Stored as a String, not a Double. Any arithmetic on it needs a conversion by the caller, and
    ''' text that is not a number is still accepted here.
    ''' </summary>
    Private _SueldoBase As String
    ''' <summary>
    ''' Also a String, so "" and Nothing are both possible and remain distinct values.
    ''' </summary>
    Private _Plazas As String
    Private _Actividad1 As String
    Private _Actividad2 As String
    Private _CveTrabajador As String
    ''' <summary>
    ''' ClaveTurno and TurnoActual are separate fields, and setting one leaves the other as it was.
    ''' </summary>
    Private _ClaveTurno As String
    Private _ClaveJefe As String
    ''' <summary>
    ''' Descanso1 and Descanso2 are plain strings. No rule here stops them holding the same value or
    ''' requires one when the other is set.
    ''' </summary>
    Private _Descanso1 As String
    Private _Descanso2 As String
    ''' <summary>
    ''' Boolean fields start as False and only change when a caller sets them, so an unset flag is
    ''' indistinguishable from one set to False.
    ''' </summary>
    Private _PermitirChecar As Boolean
    ''' <summary>
    ''' PermitirChecar and RequiereChecar are set independently, so RequiereChecar can be True while
    ''' PermitirChecar is False. Any rule linking them lives outside this class.
    ''' </summary>
    Private _RequiereChecar As Boolean
    Private _HorasExtras As Boolean
    Private _HorarioFlexible As Boolean
    Private _PrimaDominical As Boolean
    Private _FestivosTrabajados As Boolean
    ''' <summary>
    ''' Unlike the Boolean flags just above, this field and the next two are Strings. They can hold
    ''' any text and start as Nothing rather than False.
    ''' </summary>
    Private _GoceSueldo As String
    Private _ModSupervisor As String
    Private _AplicaRel As String
    Private _ClaveAnterior As String
    ''' <summary>
    ''' CveBanco, CveBancoBanco and CveBancoFA are three distinct fields, each with its own
    ''' property. A value written to one is never mirrored to the others.
    ''' </summary>
    Private _CveBanco As String
    Private _CveBancoBanco As String
    Private _NombreBanco As String
    ''' <summary>
    ''' Separate from _CveSucursal above. The two share a value only if a caller copies it across.
    ''' </summary>
    Private _CveSucursalBanco As String
    Private _CveOficinaGestora As String
    Private _NumContratoBanco As String
    Private _NumClienteBanco As String
    ''' <summary>
    ''' NumContratoBanco, NumClienteBanco and NumCuentaBanco are text. A digit string longer than
    ''' ten digits, past Integer's 2,147,483,647 limit, is therefore stored intact with its leading
    ''' zeros.
    ''' </summary>
    Private _NumCuentaBanco As String
    Private _CveProdVales As String
    Private _CveProdNomina As String
    Private _SucursalKit As String
    Private _ReferenciaSAT As String
    ''' <summary>
    ''' Numeric fields start at 0, so an unset amount or id reaches any stored procedure as 0 rather
    ''' than as NULL.
    ''' </summary>
    Private _Costo As Double
    ''' <summary>
    ''' No maximum length is enforced here. Any limit applies only outside this class.
    ''' </summary>
    Private _Abreviacion As String
    ''' <summary>
    ''' A Double with no range check, so both 16 and 0.16 are accepted. Which scale a caller uses is
    ''' not fixed by this class.
    ''' </summary>
    Private _Porcentaje As Double
    Private _CuotaSindical As Double
    ''' <summary>
    ''' An Integer. Under this file's implicit conversions, assigning "12" stores 12 and assigning
    ''' "x" throws at the assignment.
    ''' </summary>
    Private _Rubro As Integer
    Private _DarPreferencia As String
    Private _CveFideicomiso As String
    Private _CveConceptos As String
    Private _CtaConcentradora As String
    Private _CtaIva As String
    ''' <summary>
    ''' A binary Double. A value such as 0.16 is held as the nearest binary fraction, so an exact
    ''' equality test against a decimal literal can fail where a small tolerance would not.
    ''' </summary>
    Private _Iva As Double
    ''' <summary>
    ''' CveBancoFA, ContratoFA and SubContratoFA are three independent strings, so SubContratoFA can
    ''' be set while ContratoFA stays Nothing.
    ''' </summary>
    Private _CveBancoFA As String
    Private _ContratoFA As String
    Private _SubContratoFA As String
    ''' <summary>
    ''' ReqAcceso and ReqModificar are Strings rather than Booleans, so they start as Nothing and
    ''' can hold any text.
    ''' </summary>
    Private _ReqAcceso As String
    Private _ReqModificar As String
    Private _NombreCorto As String
    Private _Prefijo As String
    Private _ReplicaCat As String
    ''' <summary>
    ''' The only field whose type differs from its property. It is a String while FactorSD is a
    ''' Double, so the number passes through text conversion using the current culture on each write
    ''' and read.
    ''' </summary>
    Private _FactorSD As String
    Private _TurnoActual As String
    ''' <summary>
    ''' AplicaCC, AplicaDiaSig and AplicaFinSem are independent flags. Nothing here clears the seven
    ''' flags below when AplicaCC is False.
    ''' </summary>
    Private _AplicaCC As Boolean
    Private _AplicaDiaSig As Boolean
    Private _AplicaFinSem As Boolean
    ''' <summary>
    ''' LunCC through DomCC are seven separate flags with no combined value. A caller that needs to
    ''' know whether any is set must check all seven.
    ''' </summary>
    Private _LunCC As Boolean
    Private _MarCC As Boolean
    Private _MieCC As Boolean
    Private _JueCC As Boolean
    Private _VieCC As Boolean
    Private _SabCC As Boolean
    Private _DomCC As Boolean
    ''' <summary>
    ''' HoraInicio and HoraFinal are text with no format or order check. A range such as "18:00" to
    ''' "06:00", or an empty start, is stored as given.
    ''' </summary>
    Private _HoraInicio As String
    Private _HoraFinal As String
    ''' <summary>
    ''' A Boolean, unlike the String flags around it, so it can only be True or False and starts as
    ''' False.
    ''' </summary>
    Private _ClaveAutomatica As Boolean
    ''' <summary>
    ''' AplicaVar through Aplica_Uma below are text fields, each starting as Nothing until a caller
    ''' sets it.
    ''' </summary>
    Private _AplicaVar As String
    Private _AplicaPtu As String
    Private _CveOcupacionSTPS As String
    Private _OrigenRecurso As String
    Private _RegimenFiscal As String
    Private _Aplica_CRP As String
    Private _Aplica_PsFiscal As String
    Private _Aplica_Uma As String
    Private _Serie_Timbrado As String
    ''' <summary>
    ''' Held as a Double, so the property accepts fractional values such as 3.5. Whole numbers stay
    ''' exact only up to 9,007,199,254,740,992 (2^53).
    ''' </summary>
    Private _IdProyRn As Double
    ''' <summary>
    ''' The five Proy_ amounts are independent Doubles. None is computed from another and no total
    ''' is kept.
    ''' </summary>
    Private _Proy_Importe As Double
    Private _Proy_Dias As Double
    Private _Proy_Horas As Double
    Private _Proy_Pdom As Double
    Private _Proy_Cextra As Double
    ''' <summary>
    ''' Separate from _CvePuesto, and the class does not relate the two.
    ''' </summary>
    Private _CvePuestoJerarquico As String
    ''' <summary>
    ''' An Integer, while the other Cve fields are Strings. Under implicit conversion, assigning
    ''' "007" stores 7, so the leading zeros are lost, and letters throw InvalidCastException.
    ''' </summary>
    Private _CveTipo As Integer
    Private _CveSTPS As String
    Private _Segmento As String
    Private _Aplica_Empleados As String
    ''' <summary>
    ''' Vales_Frec, Vales_dias and vales_tipo are Integers. Assigning a Double to one of them rounds
    ''' halves to the nearest even number, so 2.5 becomes 2 and 3.5 becomes 4.
    ''' </summary>
    Private _Vales_Frec As Integer
    Private _Vales_dias As Integer
    Private _vales_tipo As Integer
    Private _vales_importe As Double
    ''' <summary>
    ''' A String, so its state is whatever text callers agree on. It is not a Boolean and starts as
    ''' Nothing.
    ''' </summary>
    Private _Activo As String
    Private _CveCategoriaDepto As String
    Private _AplicaDevISR As String
    Private _AplicaCobroSUBS As String
    Private _CvePantalla As String
    Private _DesPantalla As String
    Private _BlqPantalla As String
    ''' <summary>
    ''' IdReciboNet, IdAuditaNet and IdGuardata are three Integers that no code here relates to each
    ''' other.
    ''' </summary>
    Private _IdReciboNet As Integer
    Private _IdAuditaNet As Integer
    Private _IdGuardata As Integer
    Private _ComMan As Double
    Private _BloqBaja As String
    ''' <summary>
    ''' A Double with no lower or upper bound, so a negative value is accepted and stored as given.
    ''' </summary>
    Private _Tope_SM As Double
    ''' <summary>
    ''' The last field. Its property is declared near the top of the property list, so fields and
    ''' properties are matched by name, not by position.
    ''' </summary>
    Private _CausaIMSS As String

    ''' <summary>
    ''' Sets nothing. String properties start as Nothing, numbers as 0 and flags as False, so every
    ''' value a stored procedure needs has to be assigned by the caller.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Each accessor reads or writes one field directly with no side effect, so properties can be
    ''' set in any order and give the same final state.
    ''' </summary>
    Public Property AplicaCobroSUBS() As String
        Get
            Return Me._AplicaCobroSUBS
        End Get
        Set(ByVal value As String)
            Me._AplicaCobroSUBS = value
        End Set
    End Property

    Public Property CausaIMSS() As String
        Get
            Return Me._CausaIMSS
        End Get
        Set(ByVal value As String)
            Me._CausaIMSS = value
        End Set
    End Property
    Public Property BloqBaja() As String
        Get
            Return Me._BloqBaja
        End Get
        Set(ByVal value As String)
            Me._BloqBaja = value
        End Set
    End Property
    Public Property Tope_SM() As Double
        Get
            Return Me._Tope_SM
        End Get
        Set(ByVal value As Double)
            Me._Tope_SM = value
        End Set
    End Property
    Public Property ComMan() As Double
        Get
            Return Me._ComMan
        End Get
        Set(ByVal value As Double)
            Me._ComMan = value
        End Set
    End Property
    Public Property IdGuardata() As Integer
        Get
            Return Me._IdGuardata
        End Get
        Set(ByVal value As Integer)
            Me._IdGuardata = value
        End Set
    End Property
    Public Property IdAuditaNet() As Integer
        Get
            Return Me._IdAuditaNet
        End Get
        Set(ByVal value As Integer)
            Me._IdAuditaNet = value
        End Set
    End Property
    Public Property IdReciboNet() As Integer
        Get
            Return Me._IdReciboNet
        End Get
        Set(ByVal value As Integer)
            Me._IdReciboNet = value
        End Set
    End Property
    ''' <summary>
    ''' Under this file's implicit conversions, a String such as "5" assigned here becomes 5, while
    ''' "five" throws InvalidCastException at the assignment.
    ''' </summary>
    Public Property NumDigitos() As Integer
        Get
            Return Me._NumDigitos
        End Get
        Set(ByVal value As Integer)
            Me._NumDigitos = value
        End Set
    End Property
    ''' <summary>
    ''' Stored as text next to NumDigitos, but no code in this class reads the two together.
    ''' </summary>
    Public Property CerosIzq() As String
        Get
            Return Me._CerosIzq
        End Get
        Set(ByVal value As String)
            Me._CerosIzq = value
        End Set
    End Property
    Public Property RespetaAsig() As String
        Get
            Return Me._RespetaAsig
        End Get
        Set(ByVal value As String)
            Me._RespetaAsig = value
        End Set
    End Property
    ''' <summary>
    ''' BlqPantalla, DesPantalla and CvePantalla are three strings that this class stores without
    ''' relating them.
    ''' </summary>
    Public Property BlqPantalla() As String
        Get
            Return Me._BlqPantalla
        End Get
        Set(ByVal value As String)
            Me._BlqPantalla = value
        End Set
    End Property
    Public Property DesPantalla() As String
        Get
            Return Me._DesPantalla
        End Get
        Set(ByVal value As String)
            Me._DesPantalla = value
        End Set
    End Property
    Public Property CvePantalla() As String
        Get
            Return Me._CvePantalla
        End Get
        Set(ByVal value As String)
            Me._CvePantalla = value
        End Set
    End Property
    Public Property AplicaDevISR() As String
        Get
            Return Me._AplicaDevISR
        End Get
        Set(ByVal value As String)
            Me._AplicaDevISR = value
        End Set
    End Property
    Public Property CveCategoriaDepto() As String
        Get
            Return Me._CveCategoriaDepto
        End Get
        Set(ByVal value As String)
            Me._CveCategoriaDepto = value
        End Set
    End Property
    Public Property Activo() As String
        Get
            Return Me._Activo
        End Get
        Set(ByVal value As String)
            Me._Activo = value
        End Set
    End Property
    Public Property Vales_Frec() As Integer
        Get
            Return Me._Vales_Frec
        End Get
        Set(ByVal value As Integer)
            Me._Vales_Frec = value
        End Set
    End Property
    Public Property Vales_dias() As Integer
        Get
            Return Me._Vales_dias
        End Get
        Set(ByVal value As Integer)
            Me._Vales_dias = value
        End Set
    End Property
    ''' <summary>
    ''' Visual Basic names are case-insensitive, so Vales_Tipo, VALES_TIPO and vales_tipo all reach
    ''' this property.
    ''' </summary>
    Public Property vales_tipo() As Integer
        Get
            Return Me._vales_tipo
        End Get
        Set(ByVal value As Integer)
            Me._vales_tipo = value
        End Set
    End Property
    ''' <summary>
    ''' A Double, so an amount such as 0.1 is stored as the nearest binary fraction. Summing many of
    ''' them can drift in the last digits.
    ''' </summary>
    Public Property vales_importe() As Double
        Get
            Return Me._vales_importe
        End Get
        Set(ByVal value As Double)
            Me._vales_importe = value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes _Aplica_Empleados, so the property name and the field name differ by an
    ''' underscore.
    ''' </summary>
    Public Property AplicaEmpleados() As String
        Get
            Return Me._Aplica_Empleados
        End Get
        Set(ByVal value As String)
            Me._Aplica_Empleados = value
        End Set
    End Property
    Public Property Segmento() As String
        Get
            Return Me._Segmento
        End Get
        Set(ByVal value As String)
            Me._Segmento = value
        End Set
    End Property
    Public Property CveSTPS() As String
        Get
            Return Me._CveSTPS
        End Get
        Set(ByVal value As String)
            Me._CveSTPS = value
        End Set
    End Property
    Public Property Proy_Cextra() As Double
        Get
            Return Me._Proy_Cextra
        End Get
        Set(ByVal value As Double)
            Me._Proy_Cextra = value
        End Set
    End Property
    Public Property Proy_Pdom() As Double
        Get
            Return Me._Proy_Pdom
        End Get
        Set(ByVal value As Double)
            Me._Proy_Pdom = value
        End Set
    End Property
    Public Property Proy_Horas() As Double
        Get
            Return Me._Proy_Horas
        End Get
        Set(ByVal value As Double)
            Me._Proy_Horas = value
        End Set
    End Property
    Public Property Proy_Dias() As Double
        Get
            Return Me._Proy_Dias
        End Get
        Set(ByVal value As Double)
            Me._Proy_Dias = value
        End Set
    End Property
    Public Property Proy_Importe() As Double
        Get
            Return Me._Proy_Importe
        End Get
        Set(ByVal value As Double)
            Me._Proy_Importe = value
        End Set
    End Property
    Public Property IdProyRn() As Double
        Get
            Return Me._IdProyRn
        End Get
        Set(ByVal value As Double)
            Me._IdProyRn = value
        End Set
    End Property
    Public Property Serie_Timbrado() As String
        Get
            Return Me._Serie_Timbrado
        End Get
        Set(ByVal value As String)
            Me._Serie_Timbrado = value
        End Set
    End Property
    ''' <summary>
    ''' Not read by the UMA functions below, which take all their values as parameters.
    ''' </summary>
    Public Property Aplica_Uma() As String
        Get
            Return Me._Aplica_Uma
        End Get
        Set(ByVal value As String)
            Me._Aplica_Uma = value
        End Set
    End Property
    Public Property Aplica_PsFiscal() As String
        Get
            Return Me._Aplica_PsFiscal
        End Get
        Set(ByVal value As String)
            Me._Aplica_PsFiscal = value
        End Set
    End Property
    Public Property Aplica_CRP() As String
        Get
            Return Me._Aplica_CRP
        End Get
        Set(ByVal value As String)
            Me._Aplica_CRP = value
        End Set
    End Property
    Public Property RegimenFiscal() As String
        Get
            Return Me._RegimenFiscal
        End Get
        Set(ByVal value As String)
            Me._RegimenFiscal = value
        End Set
    End Property
    Public Property OrigenRecurso() As String
        Get
            Return Me._OrigenRecurso
        End Get
        Set(ByVal value As String)
            Me._OrigenRecurso = value
        End Set
    End Property
    Public Property AplicaPtu() As String
        Get
            Return Me._AplicaPtu
        End Get
        Set(ByVal value As String)
            Me._AplicaPtu = value
        End Set
    End Property
    Public Property AplicaVar() As String
        Get
            Return Me._AplicaVar
        End Get
        Set(ByVal value As String)
            Me._AplicaVar = value
        End Set
    End Property
    ''' <summary>
    ''' Under implicit conversion, the String "True" or "False" converts when assigned here, but
    ''' other text such as "S" throws InvalidCastException. A number is True for any non-zero value,
    ''' so 0 gives False and 2 gives True.
    ''' </summary>
    Public Property ClaveAutomatica() As Boolean
        Get
            Return Me._ClaveAutomatica
        End Get
        Set(ByVal value As Boolean)
            Me._ClaveAutomatica = value
        End Set
    End Property
    Public Property AplicaCC() As Boolean
        Get
            Return Me._AplicaCC
        End Get
        Set(ByVal value As Boolean)
            Me._AplicaCC = value
        End Set
    End Property
    Public Property AplicaDiaSig() As Boolean
        Get
            Return Me._AplicaDiaSig
        End Get
        Set(ByVal value As Boolean)
            Me._AplicaDiaSig = value
        End Set
    End Property
    Public Property AplicaFinSem() As Boolean
        Get
            Return Me._AplicaFinSem
        End Get
        Set(ByVal value As Boolean)
            Me._AplicaFinSem = value
        End Set
    End Property
    Public Property LunCC() As Boolean
        Get
            Return Me._LunCC
        End Get
        Set(ByVal value As Boolean)
            Me._LunCC = value
        End Set
    End Property
    Public Property MarCC() As Boolean
        Get
            Return Me._MarCC
        End Get
        Set(ByVal value As Boolean)
            Me._MarCC = value
        End Set
    End Property
    Public Property MieCC() As Boolean
        Get
            Return Me._MieCC
        End Get
        Set(ByVal value As Boolean)
            Me._MieCC = value
        End Set
    End Property
    Public Property JueCC() As Boolean
        Get
            Return Me._JueCC
        End Get
        Set(ByVal value As Boolean)
            Me._JueCC = value
        End Set
    End Property
    Public Property VieCC() As Boolean
        Get
            Return Me._VieCC
        End Get
        Set(ByVal value As Boolean)
            Me._VieCC = value
        End Set
    End Property
    Public Property SabCC() As Boolean
        Get
            Return Me._SabCC
        End Get
        Set(ByVal value As Boolean)
            Me._SabCC = value
        End Set
    End Property
    Public Property DomCC() As Boolean
        Get
            Return Me._DomCC
        End Get
        Set(ByVal value As Boolean)
            Me._DomCC = value
        End Set
    End Property
    ''' <summary>
    ''' Returned exactly as stored. No time parsing happens on read, so callers that convert it must
    ''' handle empty or malformed text themselves.
    ''' </summary>
    Public Property HoraInicio() As String
        Get
            Return Me._HoraInicio
        End Get
        Set(ByVal value As String)
            Me._HoraInicio = value
        End Set
    End Property
    ''' <summary>
    ''' An end equal to or earlier than HoraInicio is accepted, because no comparison is made on
    ''' write.
    ''' </summary>
    Public Property HoraFinal() As String
        Get
            Return Me._HoraFinal
        End Get
        Set(ByVal value As String)
            Me._HoraFinal = value
        End Set
    End Property
    ''' <summary>
    ''' Kept apart from CveDepartamento, and reading one never yields the other.
    ''' </summary>
    Public Property CveDeptoOrigen() As String
        Get
            Return Me._CveDeptoOrigen
        End Get
        Set(ByVal value As String)
            Me._CveDeptoOrigen = value
        End Set
    End Property
    Public Property CveOcupacionSTPS() As String
        Get
            Return Me._CveOcupacionSTPS
        End Get
        Set(ByVal value As String)
            Me._CveOcupacionSTPS = value
        End Set
    End Property
    Public Property TurnoActual() As String
        Get
            Return Me._TurnoActual
        End Get
        Set(ByVal value As String)
            Me._TurnoActual = value
        End Set
    End Property
    ''' <summary>
    ''' The backing field is a String, so each read and write converts between text and Double.
    ''' </summary>
    Public Property FactorSD() As Double
        Get
            ' Parses the stored text on every read. After FactorSD = 1.25 under a culture that
            ' uses a period, the field holds "1.25" and this read gives 1.25 back.
            Return Me._FactorSD
        End Get
        Set(ByVal value As Double)
            ' The formatting happens at the write, so the text depends on the culture at that
            ' moment. Under a culture that uses a decimal comma, 1.25 is stored as "1,25".
            Me._FactorSD = value
        End Set
    End Property
    Public Property ReplicaCat() As String
        Get
            Return Me._ReplicaCat
        End Get
        Set(ByVal value As String)
            Me._ReplicaCat = value
        End Set
    End Property
    Public Property Prefijo() As String
        Get
            Return Me._Prefijo
        End Get
        Set(ByVal value As String)
            Me._Prefijo = value
        End Set
    End Property
    Public Property NombreCorto() As String
        Get
            Return Me._NombreCorto
        End Get
        Set(ByVal value As String)
            Me._NombreCorto = value
        End Set
    End Property
    Public Property ReqModificar() As String
        Get
            Return Me._ReqModificar
        End Get
        Set(ByVal value As String)
            Me._ReqModificar = value
        End Set
    End Property
    Public Property ReqAcceso() As String
        Get
            Return Me._ReqAcceso
        End Get
        Set(ByVal value As String)
            Me._ReqAcceso = value
        End Set
    End Property
    Public Property SubContratoFA() As String
        Get
            Return Me._SubContratoFA
        End Get
        Set(ByVal value As String)
            Me._SubContratoFA = value
        End Set
    End Property
    Public Property ContratoFA() As String
        Get
            Return Me._ContratoFA
        End Get
        Set(ByVal value As String)
            Me._ContratoFA = value
        End Set
    End Property
    Public Property CveBancoFA() As String
        Get
            Return Me._CveBancoFA
        End Get
        Set(ByVal value As String)
            Me._CveBancoFA = value
        End Set
    End Property
    Public Property Iva() As Double
        Get
            Return Me._Iva
        End Get
        Set(ByVal value As Double)
            Me._Iva = value
        End Set
    End Property
    Public Property CtaIva() As String
        Get
            Return Me._CtaIva
        End Get
        Set(ByVal value As String)
            Me._CtaIva = value
        End Set
    End Property
    Public Property CtaConcentradora() As String
        Get
            Return Me._CtaConcentradora
        End Get
        Set(ByVal value As String)
            Me._CtaConcentradora = value
        End Set
    End Property
    Public Property CveConceptos() As String
        Get
            Return Me._CveConceptos
        End Get
        Set(ByVal value As String)
            Me._CveConceptos = value
        End Set
    End Property
    Public Property DarPreferencia() As String
        Get
            Return Me._DarPreferencia
        End Get
        Set(ByVal value As String)
            Me._DarPreferencia = value
        End Set
    End Property
    Public Property ReferenciaSAT() As String
        Get
            Return Me._ReferenciaSAT
        End Get
        Set(ByVal value As String)
            Me._ReferenciaSAT = value
        End Set
    End Property
    Public Property CveDivision() As String
        Get
            Return Me._CveDivision
        End Get
        Set(ByVal value As String)
            Me._CveDivision = value
        End Set
    End Property
    ''' <summary>
    ''' A Double, so a negative amount is accepted and stored as given.
    ''' </summary>
    Public Property CuotaSindical() As Double
        Get
            Return Me._CuotaSindical
        End Get
        Set(ByVal value As Double)
            Me._CuotaSindical = value
        End Set
    End Property
    Public Property CveGrupo() As String
        Get
            Return Me._CveGrupo
        End Get
        Set(ByVal value As String)
            Me._CveGrupo = value
        End Set
    End Property
    Public Property SucursalKit() As String
        Get
            Return Me._SucursalKit
        End Get
        Set(ByVal value As String)
            Me._SucursalKit = value
        End Set
    End Property
    Public Property CveProdNomina() As String
        Get
            Return Me._CveProdNomina
        End Get
        Set(ByVal value As String)
            Me._CveProdNomina = value
        End Set
    End Property
    Public Property CveProdVales() As String
        Get
            Return Me._CveProdVales
        End Get
        Set(ByVal value As String)
            Me._CveProdVales = value
        End Set
    End Property
    Public Property CveOficinaGestora() As String
        Get
            Return Me._CveOficinaGestora
        End Get
        Set(ByVal value As String)
            Me._CveOficinaGestora = value
        End Set
    End Property
    Public Property CveInstituto() As String
        Get
            Return Me._CveInstituto
        End Get
        Set(ByVal value As String)
            Me._CveInstituto = value
        End Set
    End Property
    Public Property CveTipo() As Integer
        Get
            Return Me._CveTipo
        End Get
        Set(ByVal value As Integer)
            Me._CveTipo = value
        End Set
    End Property
    Public Property CveGradoEsco() As String
        Get
            Return Me._CveGradoEsco
        End Get
        Set(ByVal value As String)
            Me._CveGradoEsco = value
        End Set
    End Property
    Public Property CveNivelEsco() As String
        Get
            Return Me._CveNivelEsco
        End Get
        Set(ByVal value As String)
            Me._CveNivelEsco = value
        End Set
    End Property
    Public Property Porcentaje() As Double
        Get
            Return Me._Porcentaje
        End Get
        Set(ByVal value As Double)
            Me._Porcentaje = value
        End Set
    End Property
    Public Property Abreviacion() As String
        Get
            Return Me._Abreviacion
        End Get
        Set(ByVal value As String)
            Me._Abreviacion = value
        End Set
    End Property
    Public Property CveEntidad() As String
        Get
            Return Me._CveEntidad
        End Get
        Set(ByVal value As String)
            Me._CveEntidad = value
        End Set
    End Property
    Public Property SubCveEmresa() As String
        Get
            Return Me._SubCveEmresa
        End Get
        Set(ByVal value As String)
            Me._SubCveEmresa = value
        End Set
    End Property
    Public Property Rubro() As Integer
        Get
            Return Me._Rubro
        End Get
        Set(ByVal value As Integer)
            Me._Rubro = value
        End Set
    End Property
    ''' <summary>
    ''' A value such as 19.99 is held as the nearest Double, and any rounding is left to the caller.
    ''' </summary>
    Public Property Costo() As Double
        Get
            Return Me._Costo
        End Get
        Set(ByVal value As Double)
            Me._Costo = value
        End Set
    End Property
    Public Property CveClasificacionBaja() As String
        Get
            Return Me._CveClasificacionBaja
        End Get
        Set(ByVal value As String)
            Me._CveClasificacionBaja = value
        End Set
    End Property
    Public Property NumCuentaBanco() As String
        Get
            Return Me._NumCuentaBanco
        End Get
        Set(ByVal value As String)
            Me._NumCuentaBanco = value
        End Set
    End Property
    Public Property NumClienteBanco() As String
        Get
            Return Me._NumClienteBanco
        End Get
        Set(ByVal value As String)
            Me._NumClienteBanco = value
        End Set
    End Property
    Public Property NumContratoBanco() As String
        Get
            Return Me._NumContratoBanco
        End Get
        Set(ByVal value As String)
            Me._NumContratoBanco = value
        End Set
    End Property
    Public Property CveSucursalBanco() As String
        Get
            Return Me._CveSucursalBanco
        End Get
        Set(ByVal value As String)
            Me._CveSucursalBanco = value
        End Set
    End Property
    Public Property CveBancoBanco() As String
        Get
            Return Me._CveBancoBanco
        End Get
        Set(ByVal value As String)
            Me._CveBancoBanco = value
        End Set
    End Property
    Public Property CveMaterial() As String
        Get
            Return Me._CveMaterial
        End Get
        Set(ByVal value As String)
            Me._CveMaterial = value
        End Set
    End Property
    Public Property CveBanco() As String
        Get
            Return Me._CveBanco
        End Get
        Set(ByVal value As String)
            Me._CveBanco = value
        End Set
    End Property
    Public Property NombreBanco() As String
        Get
            Return Me._NombreBanco
        End Get
        Set(ByVal value As String)
            Me._NombreBanco = value
        End Set
    End Property
    Public Property CveTipoBaja() As String
        Get
            Return Me._CveTipoBaja
        End Get
        Set(ByVal value As String)
            Me._CveTipoBaja = value
        End Set
    End Property
    Public Property CveMotivo() As String
        Get
            Return Me._CveMotivo
        End Get
        Set(ByVal value As String)
            Me._CveMotivo = value
        End Set
    End Property
    Public Property ClaveAnterior() As String
        Get
            Return Me._ClaveAnterior
        End Get
        Set(ByVal value As String)
            Me._ClaveAnterior = value
        End Set
    End Property
    Public Property AplicaRel() As String
        Get
            Return Me._AplicaRel
        End Get
        Set(ByVal value As String)
            Me._AplicaRel = value
        End Set
    End Property
    Public Property ModSupervisor() As String
        Get
            Return Me._ModSupervisor
        End Get
        Set(ByVal value As String)
            Me._ModSupervisor = value
        End Set
    End Property
    Public Property GoceSueldo() As String
        Get
            Return Me._GoceSueldo
        End Get
        Set(ByVal value As String)
            Me._GoceSueldo = value
        End Set
    End Property
    Public Property CveAusentismo() As String
        Get
            Return Me._CveAusentismo
        End Get
        Set(ByVal value As String)
            Me._CveAusentismo = value
        End Set
    End Property
    Public Property CveTrabajador() As String
        Get
            Return Me._CveTrabajador
        End Get
        Set(ByVal value As String)
            Me._CveTrabajador = value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes _foto, so a search for the property name will not find the field.
    ''' </summary>
    Public Property Fotografia() As String
        Get
            Return Me._foto
        End Get
        Set(ByVal value As String)
            Me._foto = value
        End Set
    End Property
    ''' <summary>
    ''' Set independently of gUSUARIO.Login, which ActualizaCatUMA reads. This property plays no
    ''' part in that call.
    ''' </summary>
    Public Property CveLogin() As String
        Get
            Return Me._CveLogin
        End Get
        Set(ByVal value As String)
            Me._CveLogin = value
        End Set
    End Property
    Public Property CvePerfil() As String
        Get
            Return Me._CvePerfil
        End Get
        Set(ByVal value As String)
            Me._CvePerfil = value
        End Set
    End Property
    Public Property Actividad1() As String
        Get
            Return Me._Actividad1
        End Get
        Set(ByVal value As String)
            Me._Actividad1 = value
        End Set
    End Property
    Public Property Actividad2() As String
        Get
            Return Me._Actividad2
        End Get
        Set(ByVal value As String)
            Me._Actividad2 = value
        End Set
    End Property
    Public Property Plazas() As String
        Get
            Return Me._Plazas
        End Get
        Set(ByVal value As String)
            Me._Plazas = value
        End Set
    End Property
    Public Property Cuenta() As String
        Get
            Return Me._Cuenta
        End Get
        Set(ByVal value As String)
            Me._Cuenta = value
        End Set
    End Property
    Public Property SueldoBase() As String
        Get
            Return Me._SueldoBase
        End Get
        Set(ByVal value As String)
            Me._SueldoBase = value
        End Set
    End Property
    Public Property Gerente() As String
        Get
            Return Me._Gerente
        End Get
        Set(ByVal value As String)
            Me._Gerente = value
        End Set
    End Property
    Public Property NomComercial() As String
        Get
            Return Me._NomComercial
        End Get
        Set(ByVal value As String)
            Me._NomComercial = value
        End Set
    End Property
    Public Property Numero() As String
        Get
            Return Me._Numero
        End Get
        Set(ByVal value As String)
            Me._Numero = value
        End Set
    End Property
    Public Property Usuario() As String
        Get
            Return Me._Usuario
        End Get
        Set(ByVal value As String)
            Me._Usuario = value
        End Set
    End Property
    Public Property Riesgo() As String
        Get
            Return Me._Riesgo
        End Get
        Set(ByVal value As String)
            Me._Riesgo = value
        End Set
    End Property
    Public Property Guia() As String
        Get
            Return Me._Guia
        End Get
        Set(ByVal value As String)
            Me._Guia = value
        End Set
    End Property
    Public Property Clase() As String
        Get
            Return Me._Clase
        End Get
        Set(ByVal value As String)
            Me._Clase = value
        End Set
    End Property
    Public Property Zona() As String
        Get
            Return Me._Zona
        End Get
        Set(ByVal value As String)
            Me._Zona = value
        End Set
    End Property
    Public Property Actividad() As String
        Get
            Return Me._Actividad
        End Get
        Set(ByVal value As String)
            Me._Actividad = value
        End Set
    End Property
    Public Property TipoFactor() As String
        Get
            Return Me._TipoFactor
        End Get
        Set(ByVal value As String)
            Me._TipoFactor = value
        End Set
    End Property
    Public Property CveCentroCosto() As String
        Get
            Return Me._CveCentroCosto
        End Get
        Set(ByVal value As String)
            Me._CveCentroCosto = value
        End Set
    End Property
    Public Property CveEmpresa() As String
        Get
            Return Me._CveEmpresa
        End Get
        Set(ByVal value As String)
            Me._CveEmpresa = value
        End Set
    End Property
    Public Property CveFideicomiso() As String
        Get
            Return Me._CveFideicomiso
        End Get
        Set(ByVal value As String)
            Me._CveFideicomiso = value
        End Set
    End Property
    Public Property CveSucursal() As String
        Get
            Return Me._CveSucursal
        End Get
        Set(ByVal value As String)
            Me._CveSucursal = value
        End Set
    End Property
    Public Property CvePuesto() As String
        Get
            Return Me._CvePuesto
        End Get
        Set(ByVal value As String)
            Me._CvePuesto = value
        End Set
    End Property
    Public Property CveDepartamento() As String
        Get
            Return Me._CveDepartamento
        End Get
        Set(ByVal value As String)
            Me._CveDepartamento = value
        End Set
    End Property
    Public Property CveRegPatronal() As String
        Get
            Return Me._CveRegPatronal
        End Get
        Set(ByVal value As String)
            Me._CveRegPatronal = value
        End Set
    End Property
    Public Property Descripcion() As String
        Get
            Return Me._Descripcion
        End Get
        Set(ByVal value As String)
            Me._Descripcion = value
        End Set
    End Property
    Public Property Rfc() As String
        Get
            Return Me._Rfc
        End Get
        Set(ByVal value As String)
            Me._Rfc = value
        End Set
    End Property
    Public Property Calle() As String
        Get
            Return Me._Calle
        End Get
        Set(ByVal value As String)
            Me._Calle = value
        End Set
    End Property
    Public Property Colonia() As String
        Get
            Return Me._Colonia
        End Get
        Set(ByVal value As String)
            Me._Colonia = value
        End Set
    End Property
    Public Property Poblacion() As String
        Get
            Return Me._Poblacion
        End Get
        Set(ByVal value As String)
            Me._Poblacion = value
        End Set
    End Property
    Public Property Municipio() As String
        Get
            Return Me._Municipio
        End Get
        Set(ByVal value As String)
            Me._Municipio = value
        End Set
    End Property
    Public Property Estado() As String
        Get
            Return Me._Estado
        End Get
        Set(ByVal value As String)
            Me._Estado = value
        End Set
    End Property
    Public Property Cp() As String
        Get
            Return Me._Cp
        End Get
        Set(ByVal value As String)
            Me._Cp = value
        End Set
    End Property
    Public Property Telefono1() As String
        Get
            Return Me._Telefono1
        End Get
        Set(ByVal value As String)
            Me._Telefono1 = value
        End Set
    End Property
    Public Property Telefono2() As String
        Get
            Return Me._Telefono2
        End Get
        Set(ByVal value As String)
            Me._Telefono2 = value
        End Set
    End Property
    Public Property Telefono3() As String
        Get
            Return Me._Telefono3
        End Get
        Set(ByVal value As String)
            Me._Telefono3 = value
        End Set
    End Property
    Public Property Representante() As String
        Get
            Return Me._Representante
        End Get
        Set(ByVal value As String)
            Me._Representante = value
        End Set
    End Property
    Public Property Ocupacion() As String
        Get
            Return Me._Ocupacion
        End Get
        Set(ByVal value As String)
            Me._Ocupacion = value
        End Set
    End Property
    Public Property Representante2() As String
        Get
            Return Me._Representante2
        End Get
        Set(ByVal value As String)
            Me._Representante2 = value
        End Set
    End Property
    Public Property Ocupacion2() As String
        Get
            Return Me._Ocupacion2
        End Get
        Set(ByVal value As String)
            Me._Ocupacion2 = value
        End Set
    End Property
    Public Property RegFonacot() As String
        Get
            Return Me._RegFonacot
        End Get
        Set(ByVal value As String)
            Me._RegFonacot = value
        End Set
    End Property
    Public Property RegInfonavit() As String
        Get
            Return Me._RegInfonavit
        End Get
        Set(ByVal value As String)
            Me._RegInfonavit = value
        End Set
    End Property
    Public Property RegSiem() As String
        Get
            Return Me._RegSiem
        End Get
        Set(ByVal value As String)
            Me._RegSiem = value
        End Set
    End Property
    Public Property RegEstatal() As String
        Get
            Return Me._RegEstatal
        End Get
        Set(ByVal value As String)
            Me._RegEstatal = value
        End Set
    End Property
    Public Property ClaveTurno() As String
        Get
            Return Me._ClaveTurno
        End Get
        Set(ByVal value As String)
            Me._ClaveTurno = value
        End Set
    End Property
    Public Property ClaveJefe() As String
        Get
            Return Me._ClaveJefe
        End Get
        Set(ByVal value As String)
            Me._ClaveJefe = value
        End Set
    End Property
    Public Property Descanso1() As String
        Get
            Return Me._Descanso1
        End Get
        Set(ByVal value As String)
            Me._Descanso1 = value
        End Set
    End Property
    Public Property Descanso2() As String
        Get
            Return Me._Descanso2
        End Get
        Set(ByVal value As String)
            Me._Descanso2 = value
        End Set
    End Property
    Public Property PermitirChecar() As Boolean
        Get
            Return Me._PermitirChecar
        End Get
        Set(ByVal value As Boolean)
            Me._PermitirChecar = value
        End Set
    End Property
    Public Property RequiereChecar() As Boolean
        Get
            Return Me._RequiereChecar
        End Get
        Set(ByVal value As Boolean)
            Me._RequiereChecar = value
        End Set
    End Property
    Public Property HorasExtras() As Boolean
        Get
            Return Me._HorasExtras
        End Get
        Set(ByVal value As Boolean)
            Me._HorasExtras = value
        End Set
    End Property
    Public Property HorarioFlexible() As Boolean
        Get
            Return Me._HorarioFlexible
        End Get
        Set(ByVal value As Boolean)
            Me._HorarioFlexible = value
        End Set
    End Property
    Public Property PrimaDominical() As Boolean
        Get
            Return Me._PrimaDominical
        End Get
        Set(ByVal value As Boolean)
            Me._PrimaDominical = value
        End Set
    End Property
    Public Property FestivosTrabajados() As Boolean
        Get
            Return Me._FestivosTrabajados
        End Get
        Set(ByVal value As Boolean)
            Me._FestivosTrabajados = value
        End Set
    End Property
    ''' <summary>
    ''' The last property before the shared functions. Those functions are Shared, so they cannot
    ''' read any instance field of this class.
    ''' </summary>
    Public Property CvePuestoJerarquico() As String
        Get
            Return Me._CvePuestoJerarquico
        End Get
        Set(ByVal value As String)
            Me._CvePuestoJerarquico = value
        End Set
    End Property

    '####################salario diario integrado UMA##########################################
    'function borra catalogo UMA
    Public Shared Function BorraCatUMA(ByVal RegID As Integer) As DataTable
        ' Declared without New so each one stays Nothing if an earlier step throws. That is why
        ' Finally checks every object before closing or disposing it.
        Dim Conn As SqlClient.SqlConnection
        Dim Comm As SqlClient.SqlCommand
        Dim Adapter As SqlClient.SqlDataAdapter

        ' Created before Try, so Dt is never Nothing when Finally runs, unlike the three objects
        ' declared above.
        Dim Dt As New DataTable

        ' Every step from opening the connection to filling the table sits in this one Try. A bad
        ' connection string, an unreachable server, a timeout or an error raised by the procedure
        ' all reach the same Catch.
        Try
            ' A new connection is built from the system connection string on every call, so
            ' nothing is shared or held open between calls.
            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            ' CommandTimeout does not cover this call. Opening waits only as long as the
            ' connection string's own connect timeout allows.
            Conn.Open()

            ' If Open throws, this line never runs, Comm stays Nothing and Finally skips disposing
            ' it.
            Comm = New SqlClient.SqlCommand
            ' The command runs on the connection just opened with no client-side transaction
            ' attached, so nothing in this function can roll back what the procedure does.
            Comm.Connection = Conn
            ' CommandTimeout is in seconds, so 30000 lets the procedure run for about 8 hours 20
            ' minutes (30000 / 3600 = 8.33) before the command is abandoned.
            Comm.CommandTimeout = 30000
            ' With StoredProcedure the command text is only the procedure name, and the parameters
            ' below are bound by name, not by position.
            Comm.CommandType = CommandType.StoredProcedure

            '##########################
            Comm.CommandText = "sp_CONS_BorraCatUMA_"
            ' Add(name, value) infers the SQL type from the value, so an Integer goes through as
            ' an Int parameter.
            Comm.Parameters.Add("@REGID", RegID)
            '##########################

            Adapter = New SqlClient.SqlDataAdapter(Comm)
            ' Fill runs the procedure and loads whatever result set it returns. The connection is
            ' already open, so Fill leaves it open and Finally closes it.
            Adapter.Fill(Dt)

            ' The Return sits inside Try, and Finally still runs before the caller receives the
            ' table.
            Return Dt


        Catch ex As Exception
            ' On any failure the error is shown in a message box and the function returns Nothing,
            ' so callers must check the result for Nothing before using it.
            MessageBox.Show("CLS_GENERAL.BorraCatUMA : " + ex.Message)
        Finally
            ' Close comes before Dispose for the connection, and both run on success and on
            ' failure.
            If Conn IsNot Nothing Then Conn.Close()
            ' Disposing the command does not touch the connection, which is why Conn is closed and
            ' disposed on its own lines.
            If Comm IsNot Nothing Then Comm.Dispose()
            Dt.Dispose()
            ' Adapter is Nothing when the failure came before it was created, for example while
            ' opening the connection or adding the parameter.
            If Adapter IsNot Nothing Then Adapter.Dispose()
            ' Calling Dispose on a connection that Close has already shut does not throw, so both
            ' can run on every path.
            If Conn IsNot Nothing Then Conn.Dispose()
        End Try
    End Function

    'function actualizacat UMA
    Public Shared Function ActualizaCatUMA(ByVal RegID As Integer, ByVal Fecha As Date, ByVal Diario As Double, ByVal Mensual As Double, ByVal Anual As Double) As DataTable
        ' Updates one catalogue record through sp_CAP_ActualizaCatUMA_, sending the id, the date,
        ' the three amounts and the current login. Unlike BorraCatUMA, it also reads the global
        ' user, so it fails when no user is set.
        Dim Conn As SqlClient.SqlConnection
        Dim Comm As SqlClient.SqlCommand
        Dim Adapter As SqlClient.SqlDataAdapter

        ' Created with New before Try, as in the other functions, so Finally can call Dispose on
        ' it without a Nothing check.
        Dim Dt As New DataTable

        ' This block also covers the reads of the globals. A Nothing gCONFIG or gUSUARIO raises
        ' NullReferenceException inside it, and the Catch shows that exception.
        Try
            ' Same connection and command setup as BorraCatUMA, with a separate connection for
            ' this call.
            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            ' Built only after the connection has opened, so a connect failure leaves Comm as
            ' Nothing.
            Comm = New SqlClient.SqlCommand
            Comm.Connection = Conn
            ' Same timeout in seconds as the other functions here, about 8 hours 20 minutes.
            Comm.CommandTimeout = 30000
            ' The procedure name and the six parameter names below must match the stored procedure
            ' exactly, because binding is by name.
            Comm.CommandType = CommandType.StoredProcedure

            '##########################
            Comm.CommandText = "sp_CAP_ActualizaCatUMA_"
            ' The record id is passed through unchanged. Which record it selects, and what an
            ' unknown id does, is decided by the procedure.
            Comm.Parameters.Add("@REGID", RegID)
            ' Date drops the time of day, so a value taken at 14:30 is sent as midnight of the
            ' same day. Any time on one date therefore maps to the same date.
            Comm.Parameters.Add("@FECHA", Fecha.Date)
            ' The three amounts are sent exactly as given. None is derived from another here, so
            ' the caller keeps daily, monthly and yearly consistent with each other.
            Comm.Parameters.Add("@IMPORTE_DIARIO", Diario)
            ' Add infers Float from a Double, so a value such as 3000.5 is sent as a
            ' floating-point number with no rounding here.
            Comm.Parameters.Add("@IMPORTE_MENSUAL", Mensual)
            ' Zero or negative amounts are sent as they are, because no range check happens before
            ' the call.
            Comm.Parameters.Add("@IMPORTE_ANUAL", Anual)
            ' Records the current user's login with surrounding spaces removed. If gUSUARIO or its
            ' Login is Nothing the call fails here and ends in the message box below.
            Comm.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            '##########################

            Adapter = New SqlClient.SqlDataAdapter(Comm)
            ' Whatever the procedure returns, whether a confirmation row or nothing, is handed
            ' back to the caller as a table.
            Adapter.Fill(Dt)

            ' If the procedure returns no result set, Fill leaves Dt empty with no columns. An
            ' empty table therefore means success with nothing returned, and only Nothing signals
            ' a failure.
            Return Dt


        Catch ex As Exception
            ' After the message the function returns Nothing, so the caller cannot tell a failed
            ' update from a successful one unless it checks for Nothing.
            MessageBox.Show("CLS_GENERAL.ActualizaCatUMA : " + ex.Message)
        Finally
            ' Finally runs only after the message box in the Catch is dismissed, so on failure the
            ' connection stays open while the message is showing.
            If Conn IsNot Nothing Then Conn.Close()
            If Comm IsNot Nothing Then Comm.Dispose()
            Dt.Dispose()
            If Adapter IsNot Nothing Then Adapter.Dispose()
            If Conn IsNot Nothing Then Conn.Dispose()
        End Try
    End Function


    'function valida existe UMA
    Public Shared Function ValidaExisteUMA(ByVal Fecha As Date) As Boolean
        ' Asks sp_ValidaExisteUMA_ whether a value exists for a date and turns the EXISTE column
        ' of the first row into the answer. It is the only function here that returns a Boolean
        ' rather than a table.
        Dim Conn As SqlClient.SqlConnection
        Dim Comm As SqlClient.SqlCommand
        Dim Adapter As SqlClient.SqlDataAdapter

        ' Used only to read the answer and never returned, so disposing it in Finally takes
        ' nothing away from the caller.
        Dim Dt As New DataTable
        ' Starts False, so a procedure that returns no rows counts as no value existing for the
        ' date.
        Dim _Resultado As Boolean = False

        Try
            ' Uses the same global connection string as the other three functions, so all four
            ' reach the same database.
            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()

            Comm = New SqlClient.SqlCommand
            Comm.Connection = Conn
            ' The limit applies to running the procedure, not to opening the connection above.
            Comm.CommandTimeout = 30000
            Comm.CommandType = CommandType.StoredProcedure

            '##########################
            Comm.CommandText = "sp_ValidaExisteUMA_"
            ' Only the date part is sent, so the check is made per day, whatever time the caller's
            ' value holds.
            Comm.Parameters.Add("@FECHA", Fecha.Date)
            '##########################

            Adapter = New SqlClient.SqlDataAdapter(Comm)
            ' If the procedure returns several result sets, Fill loads only the first into Dt, and
            ' the check reads the first row of that set.
            Adapter.Fill(Dt)

            ' Only the first row is read, and any further rows are ignored.
            If Dt IsNot Nothing AndAlso Dt.Rows.Count > 0 Then
                ' The EXISTE column is converted to Boolean. A missing column or a NULL value
                ' throws and ends in the Catch below.
                _Resultado = Dt.Rows(0).Item("EXISTE")
            End If

            ' The Return is inside Try, so Finally closes the connection before the caller gets
            ' the result.
            Return _Resultado
        Catch ex As Exception
            ' After the message the function returns False, the same answer as when no value
            ' exists for the date. A failed check can therefore let a caller go on as if the date
            ' were free.
            MessageBox.Show("ValidaExisteUMA : " + ex.Message)
        Finally
            ' Same cleanup as the other functions: close first, then dispose whatever was created
            ' before the failure.
            If Conn IsNot Nothing Then Conn.Close()
            If Comm IsNot Nothing Then Comm.Dispose()
            Dt.Dispose()
            If Adapter IsNot Nothing Then Adapter.Dispose()
            If Conn IsNot Nothing Then Conn.Dispose()
        End Try
    End Function

    'function get catalogo UMA  
    Public Shared Function GetCatUMA(ByVal RegID As Integer) As DataTable
        ' Reads catalogue rows for a record id through sp_CAP_GetCatUMA_ and returns them as a
        ' table. It uses the same open, fill and cleanup steps as BorraCatUMA.
        Dim Conn As SqlClient.SqlConnection
        Dim Comm As SqlClient.SqlCommand
        Dim Adapter As SqlClient.SqlDataAdapter

        Dim Dt As New DataTable

        Try
            ' Same connection and command setup as the functions above, with a separate connection
            ' for each call.
            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            ' Opens a new connection on every call, for example once per id when called in a loop.
            ' Connection pooling, while the connection string leaves it enabled, keeps repeated
            ' opens cheap.
            Conn.Open()

            Comm = New SqlClient.SqlCommand
            Comm.Connection = Conn
            ' Same timeout in seconds as the other functions here, about 8 hours 20 minutes.
            Comm.CommandTimeout = 30000
            Comm.CommandType = CommandType.StoredProcedure

            '##########################
            Comm.CommandText = "sp_CAP_GetCatUMA_"
            ' The record id is passed through unchanged, and the procedure decides which rows
            ' match it.
            Comm.Parameters.Add("@REGID", RegID)
            '##########################

            Adapter = New SqlClient.SqlDataAdapter(Comm)
            ' The rows come back exactly as the procedure returns them, with no sorting or
            ' filtering here.
            Adapter.Fill(Dt)

            ' A RegID that matches nothing gives a table with no rows, or with no columns if the
            ' procedure returns no result set at all. Callers should test Rows.Count as well as
            ' checking for Nothing.
            Return Dt


        Catch ex As Exception
            ' On failure the message names the class and function, and the function returns
            ' Nothing, so callers must check for Nothing before binding the result.
            MessageBox.Show("CLS_GENERAL.GetCatUMA : " + ex.Message)
        Finally
            ' Same cleanup as the other functions, in the same order: close the connection, then
            ' dispose the command, table, adapter and connection.
            If Conn IsNot Nothing Then Conn.Close()
            If Comm IsNot Nothing Then Comm.Dispose()
            Dt.Dispose()
            If Adapter IsNot Nothing Then Adapter.Dispose()
            If Conn IsNot Nothing Then Conn.Dispose()
        End Try
    End Function
End Class
End Namespace
