' Holds one worker's personnel and payroll state as properties that read and write private backing
' fields, plus a constructor that sets defaults and a loader that fills the general data from the
' database. The constructor gives the identity and organisation keys, salaries and flags known
' starting values, so the string keys start empty rather than Nothing. LoadKardexBasico looks up
' the worker by _CLAVE_TRABAJADOR, so that key must be set before the call. It copies the first
' returned row into the fields. It then copies company, branch, department, position and both
' salaries into the _old_ fields, so later edits can be compared against what was loaded.
Imports System.Data.SqlClient

Namespace ESPIRIT
    Partial Public Class CLS_TRABAJADOR
        '------------------------------------------------------
        '----------------------------------------------
        '--- 20110407
        '-------------- 20110809
        '-------------- 20111221

        '-- 20130209
        '----------------------------------------------
        '-- 20140709
        '-- 20150414
        '-- 20180423
        '-- 20181213 bajas
        '-------------------------------------
        '-------------------------------------

        '---------------------------------------------

        Public Property Vales_Mes() As Integer
            Get
                ' The getter and setter pass the value straight through with no range check, so a
                ' negative or zero count is stored as given.
                Return _Vales_Mes
            End Get
            Set(ByVal Value As Integer)
                _Vales_Mes = Value
            End Set
        End Property
        Public Property Vales_Frecuencia() As Integer
            Get
                ' Stored independently of Vales_Mes; nothing here relates the two values or checks
                ' one against the other.
                Return _Vales_Frecuencia
            End Get
            Set(ByVal Value As Integer)
                _Vales_Frecuencia = Value
            End Set
        End Property


        Public Property Aplica_Uma() As String
            Get
                ' String flag with no default in the constructor and no column in
                ' LoadKardexBasico, so it keeps whatever was last assigned; the same holds for
                ' Aplica_PsFiscal.
                Return _Aplica_Uma
            End Get
            Set(ByVal Value As String)
                _Aplica_Uma = Value
            End Set
        End Property
        Public Property Aplica_PsFiscal() As String
            Get
                Return _Aplica_PsFiscal
            End Get
            Set(ByVal Value As String)
                _Aplica_PsFiscal = Value
            End Set
        End Property

        Public Property f_pvaca() As Integer
            Get
                ' f_pvaca, f_vaca and f_agui are plain Integer pass-throughs; neither the
                ' constructor nor LoadKardexBasico touches them, so a new object starts them at
                ' the backing field's default.
                Return _f_pvaca
            End Get
            Set(ByVal Value As Integer)
                _f_pvaca = Value
            End Set
        End Property
        Public Property f_vaca() As Integer
            Get
                Return _f_vaca
            End Get
            Set(ByVal Value As Integer)
                _f_vaca = Value
            End Set
        End Property

        Public Property f_agui() As Integer
            Get
                Return _f_agui
            End Get
            Set(ByVal Value As Integer)
                _f_agui = Value
            End Set
        End Property

        Public Property DiasTrabajados() As Integer
            Get
                ' The getter converts the backing field with CInt. If that field holds a
                ' fractional number, CInt rounds to the nearest integer with ties going to the
                ' even one, so 2.5 reads back as 2 and 3.5 as 4. The same conversion applies to
                ' every Dias property below.
                Return CInt(_dias_trabajados)
            End Get
            Set(ByVal Value As Integer)
                _dias_trabajados = Value
            End Set
        End Property
        Public Property Dias_AntiguedadVig() As Integer
            Get
                ' Same CInt read as DiasTrabajados. A value set through this property is always
                ' whole, so it round-trips unchanged.
                Return CInt(_dias_AntiguedadVig)
            End Get
            Set(ByVal Value As Integer)
                _dias_AntiguedadVig = Value
            End Set
        End Property
        Public Property DiasVacaciones() As Integer
            Get
                Return CInt(_dias_vacaciones)
            End Get
            Set(ByVal Value As Integer)
                _dias_vacaciones = Value
            End Set
        End Property
        Public Property DiasDescanso() As Integer
            Get
                Return CInt(_dias_descanso)
            End Get
            Set(ByVal Value As Integer)
                _dias_descanso = Value
            End Set
        End Property
        Public Property DiasIncapacidad() As Integer
            Get
                Return CInt(_dias_incapacidad)
            End Get
            Set(ByVal Value As Integer)
                _dias_incapacidad = Value
            End Set
        End Property
        Public Property DiasAusentismo() As Integer
            Get
                Return CInt(_dias_ausentismo)
            End Get
            Set(ByVal Value As Integer)
                _dias_ausentismo = Value
            End Set
        End Property
        Public Property DiasPermiso() As Integer
            Get
                Return CInt(_dias_permiso)
            End Get
            Set(ByVal Value As Integer)
                _dias_permiso = Value
            End Set
        End Property
        Public Property DiasDescansoVacaciones() As Integer
            Get
                ' Kept apart from DiasDescanso and DiasVacaciones; no code here adds the day
                ' counts together or checks that they stay within a period.
                Return CInt(_dias_descanso_vaca)
            End Get
            Set(ByVal Value As Integer)
                _dias_descanso_vaca = Value
            End Set
        End Property
        ''' <summary>
        ''' Starts False for every new object, because the constructor does not reset it; it only
        ''' becomes True when a caller sets BajaEnPeriodo.
        ''' </summary>
        Private BajaEnPeriodo_ As Boolean = False
        Public Property BajaEnPeriodo() As Boolean
            Get
                Return BajaEnPeriodo_
            End Get
            Set(ByVal Value As Boolean)
                BajaEnPeriodo_ = Value
            End Set
        End Property
        Public Property UltimoMovimiento() As String
            Get
                ' Neither the constructor nor LoadKardexBasico sets the movement fields, so they
                ' read as their field defaults until a caller assigns them.
                Return Ultimo_Movimiento_
            End Get
            Set(ByVal Value As String)
                Ultimo_Movimiento_ = Value
            End Set
        End Property
        Public Property FechaUltimoMov() As Date
            Get
                ' Date is a value type, so an unassigned or Nothing value reads back as the
                ' minimum Date rather than as a missing value; callers must test for that value
                ' themselves.
                Return FechaUltimoMov_
            End Get
            Set(ByVal Value As Date)
                FechaUltimoMov_ = Value
            End Set
        End Property
        Public Property FechaUltimoMovBaja() As Date
            Get
                Return FechaUltimoMovBaja_
            End Get
            Set(ByVal Value As Date)
                FechaUltimoMovBaja_ = Value
            End Set
        End Property
        Public Property DVIG_anterior() As Double
            Get
                ' The _anterior properties form one set of Double values, and the _anterior2
                ' properties below form a parallel set with the same names. Each is a direct
                ' pass-through with no rounding, so amounts keep full Double precision.
                Return _DVIG_anterior
            End Get
            Set(ByVal Value As Double)
                _DVIG_anterior = Value
            End Set
        End Property

        Public Property DIAS_anterior() As Double
            Get
                Return _DIAS_anterior
            End Get
            Set(ByVal Value As Double)
                _DIAS_anterior = Value
            End Set
        End Property
        Public Property DVAC_anterior() As Double
            Get
                Return _DVAC_anterior
            End Get
            Set(ByVal Value As Double)
                _DVAC_anterior = Value
            End Set
        End Property
        Public Property DPEND_anterior() As Double
            Get
                Return _DPEND_anterior
            End Get
            Set(ByVal Value As Double)
                _DPEND_anterior = Value
            End Set
        End Property
        Public Property PGR1_anterior() As Double
            Get
                Return _PGR1_anterior
            End Get
            Set(ByVal Value As Double)
                _PGR1_anterior = Value
            End Set
        End Property
        Public Property IMP1_anterior() As Double
            Get
                Return _IMP1_anterior
            End Get
            Set(ByVal Value As Double)
                _IMP1_anterior = Value
            End Set
        End Property
        Public Property SUBS_anterior() As Double
            Get
                Return _SUBS_anterior
            End Get
            Set(ByVal Value As Double)
                _SUBS_anterior = Value
            End Set
        End Property
        Public Property SUBN_anterior() As Double
            Get
                Return _SUBN_anterior
            End Get
            Set(ByVal Value As Double)
                _SUBN_anterior = Value
            End Set
        End Property
        Public Property CRED_anterior() As Double
            Get
                Return _CRED_anterior
            End Get
            Set(ByVal Value As Double)
                _CRED_anterior = Value
            End Set
        End Property
        Public Property ISR_anterior() As Double
            Get
                Return _ISR_anterior
            End Get
            Set(ByVal Value As Double)
                _ISR_anterior = Value
            End Set
        End Property
        Public Property AJUSTE_anterior() As Double
            Get
                ' The public name and the backing field differ here: AJUSTE_anterior reads and
                ' writes _AJUS_anterior.
                Return _AJUS_anterior
            End Get
            Set(ByVal Value As Double)
                _AJUS_anterior = Value
            End Set
        End Property
        Public Property TipoIncapacidad() As String
            Get
                ' String that no code here initialises, so it can be Nothing on a new object;
                ' compare it with care.
                Return TipoIncapacidad_
            End Get
            Set(ByVal Value As String)
                TipoIncapacidad_ = Value
            End Set
        End Property
        Public Property DVIG_anterior2() As Double
            Get
                ' Second set, parallel to the _anterior values; setting one set never changes the
                ' other.
                Return _DVIG_anterior2
            End Get
            Set(ByVal Value As Double)
                _DVIG_anterior2 = Value
            End Set
        End Property

        Public Property DIAS_anterior2() As Double
            Get
                Return _DIAS_anterior2
            End Get
            Set(ByVal Value As Double)
                _DIAS_anterior2 = Value
            End Set
        End Property
        Public Property DVAC_anterior2() As Double
            Get
                Return _DVAC_anterior2
            End Get
            Set(ByVal Value As Double)
                _DVAC_anterior2 = Value
            End Set
        End Property
        Public Property DPEND_anterior2() As Double
            Get
                Return _DPEND_anterior2
            End Get
            Set(ByVal Value As Double)
                _DPEND_anterior2 = Value
            End Set
        End Property
        Public Property PGR1_anterior2() As Double
            Get
                Return _PGR1_anterior2
            End Get
            Set(ByVal Value As Double)
                _PGR1_anterior2 = Value
            End Set
        End Property
        Public Property IMP1_anterior2() As Double
            Get
                Return _IMP1_anterior2
            End Get
            Set(ByVal Value As Double)
                _IMP1_anterior2 = Value
            End Set
        End Property
        Public Property SUBS_anterior2() As Double
            Get
                Return _SUBS_anterior2
            End Get
            Set(ByVal Value As Double)
                _SUBS_anterior2 = Value
            End Set
        End Property
        Public Property SUBN_anterior2() As Double
            Get
                Return _SUBN_anterior2
            End Get
            Set(ByVal Value As Double)
                _SUBN_anterior2 = Value
            End Set
        End Property
        Public Property CRED_anterior2() As Double
            Get
                Return _CRED_anterior2
            End Get
            Set(ByVal Value As Double)
                _CRED_anterior2 = Value
            End Set
        End Property
        Public Property ISR_anterior2() As Double
            Get
                Return _ISR_anterior2
            End Get
            Set(ByVal Value As Double)
                _ISR_anterior2 = Value
            End Set
        End Property
        Public Property AJUSTE_anterior2() As Double
            Get
                ' Same naming difference as AJUSTE_anterior: this property uses _AJUS_anterior2.
                Return _AJUS_anterior2
            End Get
            Set(ByVal Value As Double)
                _AJUS_anterior2 = Value
            End Set
        End Property
        '-- 20210303
        Public Property DocActa() As Integer
            Get
                ' The Doc properties are Integer pass-throughs. Neither the constructor nor
                ' LoadKardexBasico sets them, so they must be filled by whoever assigns them.
                Return _doc_acta
            End Get
            Set(ByVal Value As Integer)
                _doc_acta = Value
            End Set
        End Property
        Public Property DocComprobante() As Integer
            Get
                Return _doc_comprobante
            End Get
            Set(ByVal Value As Integer)
                _doc_comprobante = Value
            End Set
        End Property
        Public Property DocCredencial() As Integer
            Get
                Return _doc_credencial
            End Get
            Set(ByVal Value As Integer)
                _doc_credencial = Value
            End Set
        End Property
        Public Property DocConstancia() As Integer
            Get
                Return _doc_constancia
            End Get
            Set(ByVal Value As Integer)
                _doc_constancia = Value
            End Set
        End Property
        Public Property DocImss() As Integer
            Get
                Return _doc_imss
            End Get
            Set(ByVal Value As Integer)
                _doc_imss = Value
            End Set
        End Property
        Public Property DocFotos() As Integer
            Get
                Return _doc_fotos
            End Get
            Set(ByVal Value As Integer)
                _doc_fotos = Value
            End Set
        End Property
        Public Property DocCurp() As Integer
            Get
                Return _doc_curp
            End Get
            Set(ByVal Value As Integer)
                _doc_curp = Value
            End Set
        End Property
        Public Property DocRfc() As Integer
            Get
                Return _doc_rfc
            End Get
            Set(ByVal Value As Integer)
                _doc_rfc = Value
            End Set
        End Property
        Public Property DocTarjeta() As Integer
            Get
                Return _doc_tarjeta
            End Get
            Set(ByVal Value As Integer)
                _doc_tarjeta = Value
            End Set
        End Property
        ''' <summary>
        ''' A SINODoc property sits next to several Doc properties and has its own field; setting
        ''' one of the pair never updates the other.
        ''' </summary>
        Public Property SINODocTarjeta() As Integer
            Get
                Return _doc_sinotarjeta
            End Get
            Set(ByVal Value As Integer)
                _doc_sinotarjeta = Value
            End Set
        End Property
        Public Property DocCroc() As Integer
            Get
                Return _doc_croc
            End Get
            Set(ByVal Value As Integer)
                _doc_croc = Value
            End Set
        End Property
        Public Property SINODocCroc() As Integer
            Get
                Return _doc_sinocroc
            End Get
            Set(ByVal Value As Integer)
                _doc_sinocroc = Value
            End Set
        End Property
        Public Property DocAntecedentes() As Integer
            Get
                Return _doc_antecedentes
            End Get
            Set(ByVal Value As Integer)
                _doc_antecedentes = Value
            End Set
        End Property
        Public Property SINODocAntecedentes() As Integer
            Get
                Return _doc_sinoantecedentes
            End Get
            Set(ByVal Value As Integer)
                _doc_sinoantecedentes = Value
            End Set
        End Property
        Public Property DocCartilla() As Integer
            Get
                Return _doc_cartilla
            End Get
            Set(ByVal Value As Integer)
                _doc_cartilla = Value
            End Set
        End Property
        Public Property SINODocCartilla() As Integer
            Get
                Return _doc_sinocartilla
            End Get
            Set(ByVal Value As Integer)
                _doc_sinocartilla = Value
            End Set
        End Property
        Public Property DocLicencia() As Integer
            Get
                Return _doc_licencia
            End Get
            Set(ByVal Value As Integer)
                _doc_licencia = Value
            End Set
        End Property
        Public Property SINODocLicencia() As Integer
            Get
                Return _doc_sinolicencia
            End Get
            Set(ByVal Value As Integer)
                _doc_sinolicencia = Value
            End Set
        End Property
        Public Property DocRetencion() As Integer
            Get
                Return _doc_retencion
            End Get
            Set(ByVal Value As Integer)
                _doc_retencion = Value
            End Set
        End Property
        Public Property DocLaborales() As Integer
            Get
                Return _doc_laborales
            End Get
            Set(ByVal Value As Integer)
                _doc_laborales = Value
            End Set
        End Property
        Public Property DocNogravidez() As Integer
            Get
                Return _doc_nogravidez
            End Get
            Set(ByVal Value As Integer)
                _doc_nogravidez = Value
            End Set
        End Property
        Public Property SINONogravidez() As Integer
            Get
                Return _doc_sinonogravidez
            End Get
            Set(ByVal Value As Integer)
                _doc_sinonogravidez = Value
            End Set
        End Property
        Public Property DocInduccion() As Integer
            Get
                Return _doc_induccion
            End Get
            Set(ByVal Value As Integer)
                _doc_induccion = Value
            End Set
        End Property
        Public Property DocPoliza() As Integer
            Get
                Return _doc_poliza
            End Get
            Set(ByVal Value As Integer)
                _doc_poliza = Value
            End Set
        End Property
        ''' <summary>
        ''' The img properties are Integers parallel to the Doc ones but stored in separate fields,
        ''' so a Doc value and its img counterpart can disagree.
        ''' </summary>
        Public Property img_Acta() As Integer
            Get
                Return _img_Acta
            End Get
            Set(ByVal Value As Integer)
                _img_Acta = Value
            End Set
        End Property
        Public Property img_Comprobante_dom() As Integer
            Get
                Return _img_Comprobante_dom
            End Get
            Set(ByVal Value As Integer)
                _img_Comprobante_dom = Value
            End Set
        End Property
        Public Property img_Cred_elector() As Integer
            Get
                Return _img_Cred_elector
            End Get
            Set(ByVal Value As Integer)
                _img_Cred_elector = Value
            End Set
        End Property
        Public Property img_Cons_estudios() As Integer
            Get
                Return _img_Cons_estudios
            End Get
            Set(ByVal Value As Integer)
                _img_Cons_estudios = Value
            End Set
        End Property
        Public Property img_Imss() As Integer
            Get
                Return _img_Imss
            End Get
            Set(ByVal Value As Integer)
                _img_Imss = Value
            End Set
        End Property
        Public Property img_Curp() As Integer
            Get
                Return _img_Curp
            End Get
            Set(ByVal Value As Integer)
                _img_Curp = Value
            End Set
        End Property
        Public Property img_Rfc() As Integer
            Get
                Return _img_Rfc
            End Get
            Set(ByVal Value As Integer)
                _img_Rfc = Value
            End Set
        End Property
        Public Property img_fotos() As Integer
            Get
                Return _img_fotos
            End Get
            Set(ByVal Value As Integer)
                _img_fotos = Value
            End Set
        End Property
        Public Property img_Retencion() As Integer
            Get
                Return _img_Retencion
            End Get
            Set(ByVal Value As Integer)
                _img_Retencion = Value
            End Set
        End Property
        Public Property img_Laborales() As Integer
            Get
                Return _img_Laborales
            End Get
            Set(ByVal Value As Integer)
                _img_Laborales = Value
            End Set
        End Property
        Public Property img_Induccion() As Integer
            Get
                Return _img_Induccion
            End Get
            Set(ByVal Value As Integer)
                _img_Induccion = Value
            End Set
        End Property
        Public Property img_Poliza() As Integer
            Get
                Return _img_Poliza
            End Get
            Set(ByVal Value As Integer)
                _img_Poliza = Value
            End Set
        End Property
        Public Property img_Tarjeta_salud() As Integer
            Get
                Return _img_Tarjeta_salud
            End Get
            Set(ByVal Value As Integer)
                _img_Tarjeta_salud = Value
            End Set
        End Property
        Public Property img_Croc() As Integer
            Get
                Return _img_Croc
            End Get
            Set(ByVal Value As Integer)
                _img_Croc = Value
            End Set
        End Property
        Public Property img_Antecedentes() As Integer
            Get
                Return _img_Antecedentes
            End Get
            Set(ByVal Value As Integer)
                _img_Antecedentes = Value
            End Set
        End Property
        Public Property img_Cartilla() As Integer
            Get
                Return _img_Cartilla
            End Get
            Set(ByVal Value As Integer)
                _img_Cartilla = Value
            End Set
        End Property
        Public Property img_Licencia_manejo() As Integer
            Get
                Return _img_Licencia_manejo
            End Get
            Set(ByVal Value As Integer)
                _img_Licencia_manejo = Value
            End Set
        End Property
        Public Property img_Nogravidez() As Integer
            Get
                Return _img_Nogravidez
            End Get
            Set(ByVal Value As Integer)
                _img_Nogravidez = Value
            End Set
        End Property

        ''' <summary>
        ''' Sets defaults so a new worker object is usable before any load. Not every field is reset
        ''' here: _sueldo_mensual, _fecha_baja, _antfactor and _req_personal keep their field
        ''' defaults until LoadKardexBasico assigns them.
        ''' </summary>
        Sub New()
            _ID = 0
            _CLAVE_TRABAJADOR = ""
            _nombre = ""
            _paterno = ""
            _materno = ""
            ' Assigning Nothing stores the type's default value; if the field is a Date, that is
            ' the minimum Date.
            _fecha_alta = Nothing
            _fecha_ingreso = Nothing
            _foto = ""
            '----------------------------------------------
            _CLAVE_COMPANIA = ""
            _CLAVE_SUCURSAL = ""
            _CLAVE_DEPTO = ""
            _CLAVE_PUESTO = ""
            _CLAVE_CENTRO = ""
            _sueldo_diario = 0
            _sueldo_integrado = 0
            _sueldo_variable = 0
            _sueldo_infonavit = 0
            '-------------- 20110809
            _tipo_factor = ""
            _factor_integracion = 0
            '------- 20111221
            _activo = True
            _cambio_puesto = ""
            _clasificacion_baja = ""
            '-- 20130209
            _ReemplazaDEP = False
            _ReemplazaSUC = False
            _ReemplazaPUE = False
            _tarjeta_salud = Nothing
            _nacionalidad = ""
            ' Induction starts as the text "NO" instead of empty, matching the "NO" fallback
            ' LoadKardexBasico uses for REQUISICION.
            _induccion = "NO"
            _locker = ""
            _referencia = ""
            '-- 20180423
            _calcular_nomina = True
            _vencimiento_fm3 = Nothing
            _llamar_accidente = ""
            _telefono_accidente = ""

            '-- 20140225
            _old_compania = ""
            _old_sucursal = ""
            _old_puesto = ""
            _old_depto = ""
            _old_salario_diario = 0
            _old_salario_integrado = 0
        End Sub
        'funciones generales 
        '---------CARGA ELEMENTO-----------------------------------
        Public Sub LoadKardexBasico()
            ' Used only as the prefix of the error message, so the user can tell which routine
            ' failed.
            Const _rutina As String = "LoadKardexBasico"
            Dim _cnx As SqlClient.SqlConnection
            Dim _cmd As SqlClient.SqlCommand
            Dim _adp As SqlClient.SqlDataAdapter
            '20160915
            Dim _dtEMP As New DataTable
            ' Every failure inside the block is caught below and shown in a message box, never
            ' rethrown, so the caller cannot tell from the call whether the load worked.
            Try
                ' Opens its own connection on each call and closes it in Finally, so no connection
                ' is shared between calls or held by the object.
                _cnx = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _cnx.Open()
                _cmd = New SqlClient.SqlCommand
                With _cmd
                    .Connection = _cnx
                    ' CommandTimeout is measured in seconds, so 30000 lets the procedure run about
                    ' 8 hours 20 minutes before the client gives up.
                    .CommandTimeout = 30000
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_GRL_GetTrabajadorDatosGeneral_"
                    ' CObj makes the call bind to the overload that takes a name and a value, not
                    ' the one that takes a name and a SqlDbType. The parameter's SQL type is then
                    ' inferred from the string. If _CLAVE_TRABAJADOR is Nothing, the lookup gets
                    ' no usable key.
                    .Parameters.Add("@CLAVE_TRABAJADOR", CObj(_CLAVE_TRABAJADOR))
                End With
                _adp = New SqlClient.SqlDataAdapter(_cmd)
                ' The connection is already open, so Fill leaves it open, and cleanup stays in
                ' Finally.
                _adp.Fill(_dtEMP)

                If _dtEMP IsNot Nothing Then
                    ' With zero rows, every field keeps its earlier value (the constructor
                    ' defaults on a fresh object), yet the snapshot below still runs, so old and
                    ' current values stay equal.
                    If _dtEMP.Rows.Count > 0 Then
                        ' Only the first row is read; any further rows are ignored, so the
                        ' procedure is expected to return one row per worker.
                        With _dtEMP.Rows(0)
                            ' Each field uses the same pattern: a DBNull column becomes "" for
                            ' text, 0 for numbers or Nothing for dates. IIf evaluates both
                            ' branches, which is harmless here because both are plain column
                            ' reads.
                            _nombre = IIf(Not IsDBNull(.Item("nombre")), .Item("nombre"), "")
                            _paterno = IIf(Not IsDBNull(.Item("paterno")), .Item("paterno"), "")
                            _materno = IIf(Not IsDBNull(.Item("materno")), .Item("materno"), "")
                            '----------------------------------------------
                            _CLAVE_COMPANIA = IIf(Not IsDBNull(.Item("CLAVE_COMPANIA")), .Item("CLAVE_COMPANIA"), "")
                            _CLAVE_SUCURSAL = IIf(Not IsDBNull(.Item("CLAVE_SUCURSAL")), .Item("CLAVE_SUCURSAL"), "")
                            _CLAVE_DEPTO = IIf(Not IsDBNull(.Item("CLAVE_DEPTO")), .Item("CLAVE_DEPTO"), "")
                            _CLAVE_PUESTO = IIf(Not IsDBNull(.Item("CLAVE_PUESTO")), .Item("CLAVE_PUESTO"), "")
                            _CLAVE_CENTRO = IIf(Not IsDBNull(.Item("CLAVE_CENTRO")), .Item("CLAVE_CENTRO"), "")
                            _sueldo_diario = IIf(Not IsDBNull(.Item("sueldo_diario")), .Item("sueldo_diario"), 0)
                            _sueldo_integrado = IIf(Not IsDBNull(.Item("sueldo_integrado")), .Item("sueldo_integrado"), 0)
                            _sueldo_variable = IIf(Not IsDBNull(.Item("sueldo_variable")), .Item("sueldo_variable"), 0)
                            _sueldo_infonavit = IIf(Not IsDBNull(.Item("sueldo_infonavit")), .Item("sueldo_infonavit"), 0)
                            _sueldo_mensual = IIf(Not IsDBNull(.Item("sueldo_mensual")), .Item("sueldo_mensual"), 0)
                            _fecha_alta = IIf(Not IsDBNull(.Item("fecha_alta")), .Item("fecha_alta"), Nothing)
                            _fecha_ingreso = IIf(Not IsDBNull(.Item("fecha_ingreso")), .Item("fecha_ingreso"), Nothing)
                            _fecha_baja = IIf(Not IsDBNull(.Item("fecha_baja")), .Item("fecha_baja"), Nothing)
                            '-------------- 20110809
                            _tipo_factor = IIf(Not IsDBNull(.Item("tipo_factor")), .Item("tipo_factor"), "")
                            ' The column and field names differ: the value comes from "factor" and
                            ' is stored in _factor_integracion, the same way "antiguedad" feeds
                            ' _antfactor on the next line.
                            _factor_integracion = IIf(Not IsDBNull(.Item("factor")), .Item("factor"), 0)
                            _antfactor = IIf(Not IsDBNull(.Item("antiguedad")), .Item("antiguedad"), 0)
                            ' A missing REQUISICION value defaults to "NO", not "", so callers
                            ' comparing against "NO" treat null and explicit "NO" the same.
                            _req_personal = IIf(Not IsDBNull(.Item("REQUISICION")), .Item("REQUISICION"), "NO")
                            '-------------------------------------------------------------
                            If Not IsDBNull(.Item("vigente")) Then
                                ' The match ignores case and surrounding spaces: " si " gives
                                ' True, while "NO", "S" or any other text gives False.
                                _activo = IIf(UCase(Trim(.Item("vigente"))) = "SI", True, False)
                            End If
                        End With
                    End If
                End If
                '-------- 20150228 para detectar cambios
                _old_compania = _CLAVE_COMPANIA
                ' The snapshot is taken only when no exception occurred earlier in the Try block.
                ' After a failed load, the _old_ fields keep their previous values.
                _old_sucursal = _CLAVE_SUCURSAL
                _old_depto = _CLAVE_DEPTO
                _old_puesto = _CLAVE_PUESTO
                _old_salario_diario = _sueldo_diario
                _old_salario_integrado = _sueldo_integrado
            Catch ex As Exception
                MessageBox.Show(_rutina & " : " & ex.Message)
            Finally
                ' _cnx is Nothing if the connection could not be created, so each cleanup step
                ' checks for Nothing before closing or disposing.
                If _cnx IsNot Nothing Then _cnx.Close()
                ' Disposing the table is fine at this point, because every value has already been
                ' copied into fields on this object.
                _dtEMP.Dispose()
                If _adp IsNot Nothing Then _adp.Dispose()
                If _cmd IsNot Nothing Then _cmd.Dispose()
                If _cnx IsNot Nothing Then _cnx.Dispose()
            End Try
        End Sub
    End Class 'trabajador
End Namespace
