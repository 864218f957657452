' Computes one worker's payroll concept totals for one period: the day counts (worked, seventh
' day, absence, special permit, rest, incapacity), then the employer provisions for IMSS,
' INFONAVIT, SAR, aguinaldo, vacations and vacation premium, a fixed sports amount and the sum of
' perceptions. Every function reads and writes entries of the shared CONCEPTOS collection, keyed
' by concept code, so the call order matters. Day totals such as DVIG, DNOM, DPEND, DAUS and
' DINCAP must be set before the provisions that read them, and PERC must run after every
' perception is final. Rates come from gPARAMS02 and from the global tables dbPORCIMSS,
' gdtREgPATRONALES and dbTIPOSINTEGRACION. None of the functions assigns a return value, and
' exceptions are shown in a message box, so results pass only through the collection, and writes
' made before a failure stay in place.
Partial Public Class CLS_CRYSTAL_DRANORO
    Implements I_FORMULARIO

#Region "DVIG_DIAS_TRABAJADOR_"
    ''' <summary>
    ''' Sets DVIG, the valid days, from a captured value or from days worked minus vacation-type
    ''' days. It clamps the result at zero. c_SEPD_SeptimoDia reads DVIG afterwards.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Vacaciones As Double = 0
        Dim Faltas As Double = 0
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' A captured DVIG wins outright: Cap1 is copied to Total, and no vacation or absence
            ' day is subtracted.
            If CONCEPTOS("DVIG").Capturado Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
            Else
                ' Vacation-type days are the sum of the DVAC, DIASC and DPXP totals. These are the
                ' only days taken off DiasTrabajados.
                Vacaciones = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total + CONCEPTOS("DPXP").Total
                ' Faltas is not subtracted. It is used only in the fortnight check below to decide
                ' whether the vacation deduction is undone.
                Faltas = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

                ' Example: DiasTrabajados 15 and vacation-type days 3 give DVIG 12.
                CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - Vacaciones

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' The rule applies only when PagoVigencia is "NO" and the period category
                    ' starts with "Q". If the absence sum exceeds days worked, DVIG goes back to
                    ' the full DiasTrabajados. Example: 15 days worked and 16 absence days give
                    ' DVIG 15, not 15 minus vacations.
                    If Mid(PERIODO.Categoria, 1, 1) = "Q" And Faltas > TRABAJADOR.DiasTrabajados Then
                        CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados
                    End If
                End If
                ' Vacation days above days worked would give a negative count, so the floor is 0.
                If CONCEPTOS("DVIG").Total < 0 Then CONCEPTOS("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

#Region "SEPD_SeptimoDia"
    ''' <summary>
    ''' Fills SEPD with one sixth of the day counts and sets DAUS from absence totals or a flat 7.
    ''' c_DAUS_DiasAusentismos later overwrites DAUS.Total whenever it runs, so the DAUS value
    ''' written here lasts only if that function runs earlier or not at all.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Septimo As Object
        Dim DiasControl As Integer = 0
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                Septimo = CONCEPTOS("DNOM").Total / 6
            Else
                Septimo = CONCEPTOS("DVIG").Total / 6
            End If
            ' Cap1 holds DNOM/6 and Total holds DVIG/6, both regardless of PagoVigencia. Example:
            ' DVIG 12 gives a SEPD total of 2, and DNOM 15 gives a Cap1 of 2.5.
            CONCEPTOS("SEPD").Cap1 = CONCEPTOS("DNOM").Total / 6
            CONCEPTOS("SEPD").Total = CONCEPTOS("DVIG").Total / 6

            ' For a period of exactly 7 days, both SEPD values are set to zero.
            If PERIODO.Dias = 7 Then
                CONCEPTOS("SEPD").Cap1 = 0
                CONCEPTOS("SEPD").Total = 0
            End If


            ' When PagoVigencia is "NO", DAUS is the sum of eight absence totals, incapacity
            ' (DINCAP) among them. For any other setting it is a fixed 7.
            If gPARAMS02.PagoVigencia = "NO" Then
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
            Else
                CONCEPTOS("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

#Region "DAUS_DIAS_AUSENTISMO_"
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A nonzero Cap1 or a Capturado flag makes the captured value the total. Otherwise the
            ' worker's DiasAusentismo is used. The provisions below subtract DAUS from paid days.
            If CONCEPTOS("DAUS").Cap1 <> 0 Or CONCEPTOS("DAUS").Capturado Then
                CONCEPTOS("DAUS").Total = CONCEPTOS("DAUS").Cap1
            Else
                CONCEPTOS("DAUS").Total = TRABAJADOR.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
#End Region

#Region "DPE_DiasPermisoEspecial"
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim tablaDatos As DataTable
        Dim RegistroEncontrado() As DataRow
        Dim filtrar As String
        Dim Dias As Integer
        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            ' The worker's absence records come back as a DataTable. When it is Nothing, Dias
            ' stays at its default of 0 and DPE is set to 0.
            tablaDatos = TRABAJADOR.GetAusentismos()
            If Not tablaDatos Is Nothing Then
                ' DataTable.Select date literals use the #MM/dd/yyyy# form. Both period bounds are
                ' inclusive, and only rows whose type is 'PE' match.
                filtrar = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                RegistroEncontrado = tablaDatos.Select(filtrar)
                ' Each matching row counts as one day. Example: three 'PE' rows inside the period
                ' give DPE 3.
                Dias = RegistroEncontrado.Length
            End If

            CONCEPTOS("DPE").Total = Dias
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function
#End Region

#Region "DDESC_DIAS_DESCANSO_"
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADor As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADorc = mTRABAJADor
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The worker's DiasDescanso is copied as is, with no captured-value override like DAUS
            ' and DINCAP have.
            CONCEPTOS("DDESC").Total = TRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DINCAP_DIAS_INCAPACIDAD_"
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADor As CLS_TRABAJADORc,
                ByVal mPERIODO As CLS_PERIODO,
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Same override rule as DAUS: a nonzero Cap1 or a Capturado flag takes precedence over
            ' the worker's DiasIncapacidad. c_PIMSP reads this total to shorten its day counts.
            If CONCEPTOS("DINCAP").Cap1 <> 0 Or CONCEPTOS("DINCAP").Capturado Then
                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
            Else
                CONCEPTOS("DINCAP").Total = mTRABAJADor.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PIMSP_PROVISION_IMSS_"
    ''' <summary>
    ''' Builds the IMSS employer provision as a sum of eight insurance branches, using the most
    ''' recent rate row, the worker's risk premium and the worker's integrated salary
    ''' (SueldoIntegrado). The invalidity-and-life branch also goes to PROIV and the
    ''' retirement-and-old-age branch to PROCV, and both are included in PIMSP. DAUS and DINCAP must
    ''' already be final.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADor As CLS_TRABAJADorc,
                ByVal mPERIODO As CLS_PERIODO,
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim TIPOTRABAJADOR As CLS_TRABAJADorc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim UMA As Double
        Dim LimiteS, Limite3_S As Double
        Dim porcRiesgoT As Double
        Dim ivP As Double
        Dim cvP As Double
        Dim ApINF As Double
        Dim faltas As Integer
        Dim incapacidades As Integer
        Dim RECTABLE() As DataRow
        Dim REGFECHA As DataRow
        Dim DBCFP, DBCPP, DBPDP, DBCRPP, DBIVP, DBGuarderias, DBIVST As Double
        Dim DBTR, DBCV, DBApIN As Double
        Dim PIMSP, DBPIMSP As Double
        Dim Dias_2Mes_Ant_Sueldo As Integer

        'LEER Y ASIGANR VALORES A LAS VARIABLES NECESARIAS PARA EL PROCESO
        Try
            TIPOTRABAJADOR = mTRABAJADor
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' The concept's AplicaUma flag picks the base: the daily UMA when it is "SI",
            ' otherwise the minimum wage from the parameters.
            UMA = IIf(CONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Two thresholds follow from the base: 25 times it caps the salary for invalidity and
            ' retirement, and 3 times it is the floor of the excess-fee branch. Example: a base of
            ' 100 gives 2500 and 300.
            LimiteS = UMA * 25
            Limite3_S = UMA * 3

            Dim numDias As Integer = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))  'permite saber en que dia cae el ultimo dia del mes

            'INICIO PORCIMSS

            Dias_2Mes_Ant_Sueldo = 0

            ' The rows are filtered to FECHA up to now and sorted newest first, so row 0 holds the
            ' rates in force. With no row, every rate stays 0, and only the work-risk branch can
            ' add anything.
            RECTABLE = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If RECTABLE.Length > 0 Then
                REGFECHA = RECTABLE(0)
                DBCFP = CDbl(REGFECHA("cfp"))
                DBCPP = CDbl(REGFECHA("cpp"))
                DBPDP = CDbl(REGFECHA("pdp"))
                DBCRPP = CDbl(REGFECHA("crpp"))
                DBIVP = CDbl(REGFECHA("ivp"))
                DBGuarderias = CDbl(REGFECHA("guard"))
                DBIVST = CDbl(REGFECHA("ivst"))
                ' Only retiro, cvp and APINF are checked for DBNull and default to 0. The first
                ' seven rate columns go straight through CDbl, so each must hold a number.
                DBTR = CDbl(IIf(Not IsDBNull(REGFECHA("retiro")), REGFECHA("retiro"), 0))
                DBCV = CDbl(IIf(Not IsDBNull(REGFECHA("cvp")), REGFECHA("cvp"), 0))
                DBApIN = CDbl(IIf(Not IsDBNull(REGFECHA("APINF")), REGFECHA("APINF"), 0))
            End If
            'FIN PORCIMSS

            '--------------------------------------------------

            faltas = CONCEPTOS("DAUS").Total - CONCEPTOS("DINCAP").Total
            ' Faltas is DAUS minus DINCAP, so incapacity days are not subtracted twice in the
            ' branches that remove both. Both variables are Integer, so fractional totals are
            ' rounded. Example: DAUS 3 and DINCAP 1 give faltas 2 and incapacidades 1.
            incapacidades = CONCEPTOS("DINCAP").Total
            '--------------------------------------------------

            RECTABLE = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & TIPOTRABAJADOR.Clave & "'")
            ' The risk-of-work percentage comes from the first employer-registration row for the
            ' worker's key. With no row it is 0, and the work-risk branch adds nothing.
            If RECTABLE.Length > 0 Then
                REGFECHA = RECTABLE(0)
                porcRiesgoT = CDbl(REGFECHA("RIESGO_TRABAJO"))
            Else
                porcRiesgoT = 0
            End If

            '--------------------------------------------------

            'CUOTA FIJA PATRONAL = UMA * DIAS DEL MES * %CUOTA FIJA PATRONAL
            PIMSP = UMA * ((PERIODO.Dias + Dias_2Mes_Ant_Sueldo) - incapacidades) * (DBCFP / 100)

            'EXCEDENTE DEL LIMITE SUPERIOR
            If TIPOTRABAJADOR.SueldoIntegrado > Limite3_S Then
                ' Only the part of the integrated salary above 3 times the base pays this rate.
                ' Example: salary 500, base 100, 15 days and no incapacity give (500-300) times 15
                ' times cpp percent. At or below the threshold the branch is 0.
                DBPIMSP = (((TIPOTRABAJADOR.SueldoIntegrado - Limite3_S) * ((PERIODO.Dias + Dias_2Mes_Ant_Sueldo) - incapacidades)) * (DBCPP / 100))
            Else
                DBPIMSP = 0
            End If
            ' Dias_2Mes_Ant_Sueldo stays 0 throughout this function, so each day count is
            ' PERIODO.Dias minus the subtracted days.
            PIMSP = PIMSP + DBPIMSP

            'PENSIONADOS Y BENEFICIARIOS=((SUELDO INTEGRADO * DIAS DEL MES)* %PENSIONADOS Y BENEFICIARIOS
            DBPIMSP = (TIPOTRABAJADOR.SueldoIntegrado * ((PERIODO.Dias + Dias_2Mes_Ant_Sueldo) - incapacidades)) * (DBPDP / 100)
            ' The pensioners branch uses the full integrated salary over days minus incapacities.
            ' Faltas are not removed here.
            PIMSP = PIMSP + DBPIMSP

            'SEGURO DINERO=((SUELDO INTEGRADO * DIAS DEL MES)* %SEGURO DINERO
            DBPIMSP = (TIPOTRABAJADOR.SueldoIntegrado * ((PERIODO.Dias + Dias_2Mes_Ant_Sueldo) - incapacidades)) * (DBCRPP / 100)
            ' The cash-benefit branch uses the same base and days as the pensioners branch, with
            ' the crpp rate.
            PIMSP = PIMSP + DBPIMSP

            'RIESGO DE TRABAJO	=((SUELDO INTEGRADO * DIAS DEL MES)* %RIESGO DE TRABAJO
            DBPIMSP = (TIPOTRABAJADOR.SueldoIntegrado * ((PERIODO.Dias + Dias_2Mes_Ant_Sueldo) - (incapacidades + faltas))) * (porcRiesgoT / 100)
            ' From the work-risk branch on, both incapacities and faltas come off the day count.
            ' Example: 15 days, 1 incapacity and 2 faltas leave 12 days.
            PIMSP = PIMSP + DBPIMSP

            'INVALIDOS Y VIDA=((SUELDO INTEGRADO * DIAS DEL MES)* %INVALIDOS Y VIDA
            If TIPOTRABAJADOR.SueldoIntegrado >= LimiteS Then
                ' At or above 25 times the base, the salary is replaced by base times DBIVST. This
                ' cap branch uses PERIODO.Dias directly, without the added-day term.
                ivP = UMA * DBIVST * ((PERIODO.Dias - (incapacidades + faltas))) * (DBIVP / 100)
            Else
                ivP = (TIPOTRABAJADOR.SueldoIntegrado * ((PERIODO.Dias + Dias_2Mes_Ant_Sueldo) - (incapacidades + faltas))) * (DBIVP / 100)
            End If
            ' The invalidity amount is kept in ivP as well as added, because PROIV receives it on
            ' its own below.
            PIMSP = PIMSP + ivP

            'GUARDERIA Y PRESTACIONES SOCIALES=((SUELDO INTEGRADO * DIAS DEL MES)* %GUARDERIA Y PRESTACIONES SOCIALES
            DBPIMSP = (TIPOTRABAJADOR.SueldoIntegrado * ((PERIODO.Dias + Dias_2Mes_Ant_Sueldo) - (incapacidades + faltas))) * (DBGuarderias / 100)
            ' Childcare and social benefits follow the uncapped pattern: the integrated salary
            ' over days minus incapacities and faltas.
            PIMSP = PIMSP + DBPIMSP

            'CESANTIA Y VEJEZ Y APORTACIONES INFONAVIT
            If TIPOTRABAJADOR.SueldoIntegrado >= LimiteS Then
                ' The retirement-and-old-age branch uses the same cap switch as invalidity. Its
                ' amount is kept in cvP for PROCV.
                cvP = UMA * DBIVST * ((PERIODO.Dias + Dias_2Mes_Ant_Sueldo) - (incapacidades + faltas)) * (DBCV / 100)
                ' The INFONAVIT figure counts paid days (DNOM plus DPEND) instead of the period
                ' days minus absences.
                ApINF = UMA * DBIVST * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total + Dias_2Mes_Ant_Sueldo) * (DBApIN / 100)
            Else
                cvP = TIPOTRABAJADOR.SueldoIntegrado * ((PERIODO.Dias + Dias_2Mes_Ant_Sueldo) - (incapacidades + faltas)) * (DBCV / 100)
                ApINF = TIPOTRABAJADOR.SueldoIntegrado * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total + Dias_2Mes_Ant_Sueldo) * (DBApIN / 100)
            End If
            PIMSP = PIMSP + cvP

            ' PROIV and PROCV receive the branch amounts that are already part of the PIMSP total,
            ' so adding them to PIMSP again would count them twice.
            CONCEPTOS("PROIV").Total = ivP

            CONCEPTOS("PROCV").Total = cvP

            CONCEPTOS("PIMSP").Total = PIMSP

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PINFP_PROVISION_INFONAVIT_"
    ''' <summary>
    ''' Sets PINFP to 5 percent of the integrated salary times the paid days of the period.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim faltas As Integer
        Dim PINFP As Double
        Dim Dias_2Mes_Ant_Sueldo As Integer
        Dim DiasDelMes As Integer

        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            DiasDelMes = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            Dias_2Mes_Ant_Sueldo = 0

            ' One extra day is added only when all five conditions hold: a 31-day month, a
            ' category starting with "Q", a month-end period, a worker type starting with "C", and
            ' PagoConfianza enabled. The same test appears in AGUI, PVAC and SAR.
            If DiasDelMes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                Dias_2Mes_Ant_Sueldo = 1
            End If

            ' Here the whole DAUS total is subtracted, incapacity included, unlike the IMSS
            ' branches that split it.
            faltas = CONCEPTOS("DAUS").Total

            ' Example: salary 400, 15 period days plus 1 extra day, and 1 absence give 400 times
            ' 15 times 0.05, which is 300.
            PINFP = TRABAJADOR.SueldoIntegrado * ((PERIODO.Dias + Dias_2Mes_Ant_Sueldo) - (faltas)) * (5 / 100)
            CONCEPTOS("PINFP").Total = PINFP
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PROAG_PROVISION_AGUINALDO_"
    ''' <summary>
    ''' Sets PROAG to the aguinaldo share earned by the paid days, using the days listed for the
    ''' worker's type and seniority.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADor As CLS_TRABAJADorc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim RECTABLE() As DataRow
        Dim Antiguedad As Integer
        Dim DiasAguinaldo As Integer
        Dim ProvAguinaldo As Double
        Try
            CONCEPTOS = mCONCEPTOS
            ' Completed years plus one: a worker hired in December whose period ends the next
            ' January gets 0 + 1 = 1. The lookup needs a row for that exact antiguedad, or the
            ' provision is 0.
            Antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADor.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The worker type matches CLAVE_FACTOR, and the seniority is compared as a quoted
            ' literal in the Select filter.
            RECTABLE = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADor.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")

            If RECTABLE.Length > 0 Then
                DiasAguinaldo = CInt(RECTABLE(0)("dias_aguinaldo"))
                ' The annual aguinaldo days are spread over 365 and multiplied by paid days (DNOM
                ' plus DPEND) and the daily salary. Example: 15 days, 15 paid days and 300 per day
                ' give about 184.93. This version adds no extra day, unlike AGUI.
                ProvAguinaldo = (DiasAguinaldo / 365 * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * mTRABAJADor.SueldoDiario)
            End If

            ' When no table row matches, ProvAguinaldo keeps its default of 0, and that value is
            ' written.
            CONCEPTOS("PROAG").Total = ProvAguinaldo
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "AGUI_PROVISION_AGUINALDO_"
    ''' <summary>
    ''' Same aguinaldo provision as PROAG, stored in AGUI, with the month-end extra day included in
    ''' the paid days.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADor As CLS_TRABAJADorc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADorc
        Dim PERIODO As CLS_PERIODO
        Dim RECTABLE() As DataRow
        Dim Antiguedad As Integer
        Dim DiasAguinaldo As Integer
        Dim ProvAguinaldo As Double
        Dim Dias_2Mes_Ant_Sueldo As Integer
        Dim DiasDelMes As Integer
        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADor
            PERIODO = mPERIODO

            DiasDelMes = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            Dias_2Mes_Ant_Sueldo = 0

            ' Same five-part extra-day rule as the INFONAVIT provision. When it holds, one more
            ' day is paid.
            If DiasDelMes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                Dias_2Mes_Ant_Sueldo = 1
            End If

            Antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADor.FechaIngreso, mPERIODO.FechaFinal) + 1
            RECTABLE = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADor.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")

            If RECTABLE.Length > 0 Then
                DiasAguinaldo = CInt(RECTABLE(0)("dias_aguinaldo"))
                ' Example: 15 aguinaldo days, 15 paid days plus 1 extra, and 300 per day give
                ' 15/365 times 16 times 300, about 197.26.
                ProvAguinaldo = (DiasAguinaldo / 365 * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total + Dias_2Mes_Ant_Sueldo) * mTRABAJADor.SueldoDiario)
            End If

            CONCEPTOS("AGUI").Total = ProvAguinaldo
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PVAC_PROVISION_VACACIONES_"
    ''' <summary>
    ''' Sets PVAC to the vacation days earned by the paid days, using the worker's type and
    ''' seniority, with the month-end extra day.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADor As CLS_TRABAJADorc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADorc
        Dim PERIODO As CLS_PERIODO
        Dim RECTABLE() As DataRow
        Dim Antiguedad As Integer
        Dim DiasVacaciones As Integer
        Dim ProvVacaciones As Double
        Dim Dias_2Mes_Ant_Sueldo As Integer
        Dim DiasDelMes As Integer

        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADor
            PERIODO = mPERIODO

            DiasDelMes = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            Dias_2Mes_Ant_Sueldo = 0

            If DiasDelMes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                Dias_2Mes_Ant_Sueldo = 1
            End If

            Antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADor.FechaIngreso, mPERIODO.FechaFinal) + 1
            RECTABLE = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADor.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")

            If RECTABLE.Length > 0 Then
                ' The vacation-day count comes from the same seniority row that the aguinaldo
                ' provisions read. With no row, the provision stays 0.
                DiasVacaciones = CInt(RECTABLE(0)("dias_vacaciones"))
                ' Vacation days over 365, times paid days plus the extra day, times the daily
                ' salary. Example: 12 days, 16 paid days and 300 per day give about 157.81.
                ProvVacaciones = (DiasVacaciones / 365 * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total + Dias_2Mes_Ant_Sueldo) * mTRABAJADor.SueldoDiario)
            End If

            CONCEPTOS("PVAC").Total = ProvVacaciones
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PROPV_PROVISION_PRIMA_VACACIONES_"
    ''' <summary>
    ''' Sets PROPV, the vacation premium provision: vacation days earned by the paid days, valued at
    ''' the daily salary and scaled by the row's premium percentage.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADor As CLS_TRABAJADorc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim RECTABLE() As DataRow
        Dim Antiguedad As Integer
        Dim DiasVacaciones As Integer
        Dim ProvAguinaldo As Double
        Dim PorProvPV As Double
        Try
            CONCEPTOS = mCONCEPTOS
            Antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADor.FechaIngreso, mPERIODO.FechaFinal) + 1
            RECTABLE = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADor.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")

            If RECTABLE.Length > 0 Then
                DiasVacaciones = CInt(RECTABLE(0)("dias_vacaciones"))
                ' porcentaje_prima is a whole percentage, so it is divided by 100 below.
                PorProvPV = CDbl(RECTABLE(0)("porcentaje_prima"))
                ' Example: 12 vacation days, 15 paid days, 300 per day and 25 percent give 12/365
                ' times 15 times 300 times 0.25, about 36.99. No extra day is added here.
                ProvAguinaldo = (DiasVacaciones / 365 * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * mTRABAJADor.SueldoDiario) * (PorProvPV / 100)
            End If

            CONCEPTOS("PROPV").Total = ProvAguinaldo
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
#End Region


#Region "SAR_PROVISION_SAR_"
    ''' <summary>
    ''' Sets SAR to 2 percent of the integrated salary over the period days, plus the extra day,
    ''' minus the whole DAUS total.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADor As CLS_TRABAJADorc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADorc
        Dim PERIODO As CLS_PERIODO
        Dim RECTABLE() As DataRow
        Dim faltas As Integer
        Dim ProvSar As Double
        Dim Dias_2Mes_Ant_Sueldo As Integer
        Dim DiasDelMes As Integer
        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADor
            PERIODO = mPERIODO

            DiasDelMes = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            Dias_2Mes_Ant_Sueldo = 0

            If DiasDelMes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                Dias_2Mes_Ant_Sueldo = 1
            End If

            faltas = CONCEPTOS("DAUS").Total

            ' Example: salary 400, 16 days and 1 absence give 400 times 15 times 0.02, which is
            ' 120.
            ProvSar = (TRABAJADOR.SueldoIntegrado * ((PERIODO.Dias + Dias_2Mes_Ant_Sueldo) - faltas) * (2 / 100))
            CONCEPTOS("SAR").Total = ProvSar

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "AYDE_Deportes_"
    ''' <summary>
    ''' Assigns a fixed AYDE amount to one narrow group of workers and touches nothing for anyone
    ''' else.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADor As CLS_TRABAJADorc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADorc
        Dim exist As Double
        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADor


            ' All three conditions must hold: the worker is active, the type is exactly "SAB", and
            ' the company and branch keys match. Otherwise AYDE keeps whatever total it already
            ' had, because it is never reset here.
            If TRABAJADOR.Activo Then
                If TRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                    If TRABAJADOR.ClaveCompania.Trim = "003" And TRABAJADOR.ClaveSucursal.Trim = "043" Then
                        CONCEPTOS("AYDE").Total = 210
                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PERC_PERCEPCIONES_"
    ''' <summary>
    ''' Totals the perception concepts into PERC and the adjustment-class perceptions into NOGR. It
    ''' must run after every other perception total is set.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADor As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CONCEPTO As CLS_CONCEPTO
        Try
            ' Both accumulators are zeroed first, so running this again recomputes them instead of
            ' adding on top of earlier sums.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each CONCEPTO In mCONCEPTOS
                ' Only concepts of type "P" with Totaliza set add to PERC.
                If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += CONCEPTO.Total
                End If
                ' Adjustment perceptions add to NOGR whatever their Totaliza flag, so one concept
                ' can count in both PERC and NOGR.
                If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += CONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
