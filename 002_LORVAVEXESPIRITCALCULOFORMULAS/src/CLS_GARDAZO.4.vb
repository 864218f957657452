' Holds the payroll calculations for deduction concepts 52 through 56B, working on a shared
' concept collection keyed by code such as "52", "DVAC" or "56". None of the functions sets a
' return value, so each one passes its result on by writing the Total, and sometimes the Saldo, of
' concepts in that collection. Later functions read totals that earlier ones wrote: d_55 reads the
' totals of "51", "51A", "51B" and "52", and d_56B reads the total of "56". A caller must
' therefore run them in dependency order. When a concept is marked Capturado, a manually entered
' Cap value usually replaces the formula. Every function catches its own exceptions and shows them
' in a message box, so a failure does not stop the caller.
Partial Public Class CLS_GARDAZO
    'Implements I_FORMULARIO

    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Writes to the Total of concept "52". A captured value takes precedence. Otherwise the
        ' rates come from the dbPORCIMSS table and are applied to integrated salary, days and the
        ' daily UMA, either in one pass or in two passes when the worker has a movement in the
        ' period.
        Try
            Dim C_CONCEPTO As CLS_CONCEPTO
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pPERIODO As CLS_PERIODO
            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim SDI As Double
            Dim pFECHA As String

            Dim SDO_DIAS As Double
            Dim Aguinaldo_Dias_15 As Double

            Dim Cuota_Diaria As Double
            Dim Excedente_Patronal As Double
            Dim Prestaciones_Dinero_Patronal As Double
            Dim Gastos_Medicos_Patronal As Double
            Dim RiesgoTrabajo_Patronal As Double
            Dim InvalidezVida_Patronal As Double
            Dim Guarderias_Patronal As Double

            Dim CALCULO_Excedente_Patronal As Double
            Dim CALCULO_Prestaciones_Dinero_Patronal As Double
            Dim CALCULO_Gastos_Medicos_Patronal As Double
            Dim CALCULO_RiesgoTrabajo_Patronal As Double
            Dim CALCULO_Guarderias_Patronal As Double

            Dim ROW_PORCIMSS() As DataRow
            Dim ROW_PorcentajeIMSS As DataRow

            Dim Total_Patronal As Double
            Dim Total_Obrero As Double

            Dim DIAS_TRABAJADOS As Double
            Dim DIAS_ACTUALES As Double
            Dim SDO As Double
            Dim SDI_ANTERIOR As Double
            Dim UMA_Diario As Double
            Dim UMA_Referencia As Double

            Dim Dias_Faltas As Integer

            Dim entidad As Integer
            Dim Vacaciones_Dias As Integer
            Dim Incapacidad_Dias As Integer
            Dim Ausentismo_Dias As Integer
            Dim Security_D As Integer

            Dim TOPE_IVST As Integer = 0
            Dim TS As Integer = 0

            C_CONCEPTO = mCONCEPTOS("52")
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO
            pTRABAJADOR = mTRABAJADOR

            ' The daily UMA from the global parameters is the unit for the three-times threshold
            ' in the excedente term and for both caps (TOPE_IVST and TS) below.
            UMA_Diario = gPARAMS02.UMA_Diario
            UMA_Referencia = gPARAMS02.UMA_Diario

            'FA(codeval)
            'INICIO

            'DIAS PAGADOS DENTRO DEL RANGO DE NOMINA
            Security_D = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total + mCONCEPTOS("DPXP").Total
            ' Day counts come from the DVIG, DICG, DPXP, DVAC, DINCAP, DIASM, DIAST and DAUS
            ' concepts. They are held in Integer variables, so any fractional total is rounded to
            ' a whole day before it takes part in the multiplications below.
            Vacaciones_Dias = mCONCEPTOS("DVAC").Total
            Incapacidad_Dias = mCONCEPTOS("DINCAP").Total
            Ausentismo_Dias = mCONCEPTOS("DIASM").Total
            Dias_Faltas = mCONCEPTOS("DIAST").Total
            entidad = mCONCEPTOS("DAUS").Total

            '--->QUINCENA
            If pCONCEPTOS("50").Capturado = True Then
                ' When concept 50 is captured, the day count is the worker's DiasTrabajados minus
                ' the DVAC and DPXP totals. Otherwise it is DVIG plus DICG, minus the worker's
                ' incapacity and absence days, plus DPXP.
                SDO_DIAS = pTRABAJADOR.DiasTrabajados - pCONCEPTOS("DVAC").Total - mCONCEPTOS("DPXP").Total
            Else
                SDO_DIAS = ((mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total) - mTRABAJADOR.DiasIncapacidad - mTRABAJADOR.DiasAusentismo) + mCONCEPTOS("DPXP").Total
            End If


            ' Manual entry rule shared by several concepts here: the first nonzero of Cap1, Cap2
            ' and Cap3 becomes the Total, and all three at zero gives 0.
            If C_CONCEPTO.Capturado = True Then

                If C_CONCEPTO.Cap1 <> 0 Then
                    C_CONCEPTO.Total = C_CONCEPTO.Cap1

                ElseIf C_CONCEPTO.Cap2 <> 0 Then
                    C_CONCEPTO.Total = C_CONCEPTO.Cap2

                ElseIf C_CONCEPTO.Cap3 <> 0 Then
                    C_CONCEPTO.Total = C_CONCEPTO.Cap3
                Else
                    C_CONCEPTO.Total = 0
                End If

                'FA(CAPTURADO)


            Else

                ' With a movement between the period's start and end dates, the charge is split
                ' into two parts. The first part uses the previous integrated salary, the second
                ' uses the current one, and the two totals are added.
                If pTRABAJADOR.MovimientoEnPeriodoActual(pTRABAJADOR, pPERIODO.FechaInicial, pPERIODO.FechaFinal) = True Then
                    'prioridad 1 
                    DIAS_TRABAJADOS = SDO_DIAS - pTRABAJADOR.DiasMovimiento
                    DIAS_ACTUALES = pTRABAJADOR.DiasMovimiento


                    Aguinaldo_Dias_15 = ((pCONCEPTOS("DVAC").Total * pCONCEPTOS("21").Total) + pCONCEPTOS("30").Total) / 365

                    '---->>>>CALCULO 1
                    SDO = (pCONCEPTOS("10").Total + pCONCEPTOS("19").Total + pCONCEPTOS("18").Total + pCONCEPTOS("17").Total + pCONCEPTOS("45").Total) / pTRABAJADOR.DiasTrabajados

                    ' The rate-table query that follows writes the period start as MM/dd/yyyy in
                    ' invariant culture between # marks, because DataTable filter expressions read
                    ' date literals in that form whatever the machine's regional settings are.
                    SDI_ANTERIOR = pTRABAJADOR.SalarioIntegradoAnterior

                    'APLICAR EN TABLA COMPENSACIONES 
                    ROW_PORCIMSS = dbPORCIMSS.Select("FECHA<=#" & pPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                    ' Takes the newest rate row dated on or before the period's start date.
                    ' When no row matches, every rate and cap stays at zero for this part.
                    If ROW_PORCIMSS.Length > 0 Then
                        ROW_PorcentajeIMSS = ROW_PORCIMSS(0)

                        ' A DBNull rate column becomes 0. IIf evaluates both branches, which does
                        ' no harm here because reading a DBNull column does not throw.
                        Excedente_Patronal = IIf(IsDBNull(ROW_PorcentajeIMSS("cpt")) = False, ROW_PorcentajeIMSS("cpt"), 0)
                        RiesgoTrabajo_Patronal = IIf(IsDBNull(ROW_PorcentajeIMSS("pdt")) = False, ROW_PorcentajeIMSS("pdt"), 0)

                        Gastos_Medicos_Patronal = IIf(IsDBNull(ROW_PorcentajeIMSS("crpt")) = False, ROW_PorcentajeIMSS("crpt"), 0)
                        InvalidezVida_Patronal = IIf(IsDBNull(ROW_PorcentajeIMSS("ivt")) = False, ROW_PorcentajeIMSS("ivt"), 0)
                        Guarderias_Patronal = IIf(IsDBNull(ROW_PorcentajeIMSS("cvt")) = False, ROW_PorcentajeIMSS("cvt"), 0)

                        ' TS and TOPE_IVST are Integer, so the implicit conversion rounds a
                        ' fractional multiple from the table to a whole number; VB rounds halves
                        ' to the even neighbour.
                        TS = IIf(IsDBNull(ROW_PorcentajeIMSS("cvst")) = False, ROW_PorcentajeIMSS("cvst"), 0)
                        TOPE_IVST = IIf(IsDBNull(ROW_PorcentajeIMSS("ivst")) = False, ROW_PorcentajeIMSS("ivst"), 0)
                    End If

                    'SECTION. CÁLCULO PATRONAL
                    'SECTION. 13 -> CALC_ExcedenteGPO1_Patronal
                    'SECTION. 14 -> CALC_PRESTACIONES_EN_DINERO_Patronal
                    'SECTION. 15 -> CALC_GASTOS_MEDICOS_PENSIONADOS_Patronal
                    'SECTION. 16 -> RIESGO_TRABAJO_Patronal
                    'SECTION. 17 -> INVADILEZ_Y_VIDA_Patronal
                    'SECTION. 18 -> VERIFICAR_SMDF
                    '-------------------------------------------------------------------------------------------------- ->

                    CALCULO_Excedente_Patronal = ((SDI_ANTERIOR - (UMA_Diario * 3)) * (Excedente_Patronal / 100)) * (Security_D + Vacaciones_Dias + entidad)
                    ' Excedente term: the part of the salary above three daily UMAs, times the
                    ' rate as a percentage, times the days. Example: SDI 500, UMA 100, rate 1.1
                    ' gives (500-300)*0.011 = 2.2 per day, and 15 days gives 33. A salary below
                    ' three UMAs would turn negative, so it is clamped to 0.
                    If CALCULO_Excedente_Patronal < 0 Then
                        CALCULO_Excedente_Patronal = 0
                    End If

                    ' These two terms apply their percentage to the whole previous salary, with no
                    ' threshold and no cap. In this first part the day count also includes the
                    ' DAUS days held in entidad.
                    CALCULO_Prestaciones_Dinero_Patronal = (SDI_ANTERIOR * (RiesgoTrabajo_Patronal / 100)) * (Security_D + Vacaciones_Dias + entidad)
                    CALCULO_Gastos_Medicos_Patronal = (SDI_ANTERIOR * (Gastos_Medicos_Patronal / 100)) * (Security_D + Vacaciones_Dias + entidad)

                    ' Capped term: when the salary reaches TOPE_IVST UMAs, the cap replaces the
                    ' salary as the base. Example: TOPE_IVST 25 and UMA 100 give a 2500 cap, so an
                    ' SDI of 3000 is charged on 2500. If TOPE_IVST is 0 (no table row or a null
                    ' column), any non-negative salary meets the test and the term becomes 0. In
                    ' this first part the day count leaves out entidad.
                    If pTRABAJADOR.SalarioIntegradoAnterior >= TOPE_IVST * UMA_Diario Then
                        CALCULO_RiesgoTrabajo_Patronal = (UMA_Diario * TOPE_IVST * (InvalidezVida_Patronal / 100)) * (Security_D + Vacaciones_Dias)
                    Else
                        CALCULO_RiesgoTrabajo_Patronal = (pTRABAJADOR.SalarioIntegradoAnterior * (InvalidezVida_Patronal / 100)) * (Security_D + Vacaciones_Dias)
                    End If

                    ' Same capping as above, using TS as the multiple of UMA and the rate from
                    ' column cvt.
                    If pTRABAJADOR.SalarioIntegradoAnterior >= TS * UMA_Diario Then
                        CALCULO_Guarderias_Patronal = (UMA_Diario * TS * (Guarderias_Patronal / 100)) * (Security_D + Vacaciones_Dias)
                    Else
                        CALCULO_Guarderias_Patronal = (pTRABAJADOR.SalarioIntegradoAnterior * (Guarderias_Patronal / 100)) * (Security_D + Vacaciones_Dias)
                    End If

                    If CALCULO_Excedente_Patronal < 0 Then
                        CALCULO_Excedente_Patronal = 0
                    End If

                    ' Sum of the five first-part terms, based on the previous integrated salary.
                    Total_Patronal = CALCULO_Excedente_Patronal + CALCULO_Prestaciones_Dinero_Patronal + CALCULO_Gastos_Medicos_Patronal + CALCULO_RiesgoTrabajo_Patronal + CALCULO_Guarderias_Patronal


                    '**REGISTRAR_MENSUAL***ACTUAL****

                    Aguinaldo_Dias_15 = ((pCONCEPTOS("DVAC").Total * pCONCEPTOS("21").Total) + pCONCEPTOS("30").Total) / 365

                    '---->>>>CALCULO 2
                    SDO = (pCONCEPTOS("10").Total + pCONCEPTOS("19").Total + pCONCEPTOS("18").Total + pCONCEPTOS("17").Total + pCONCEPTOS("45").Total) / pTRABAJADOR.DiasTrabajados

                    ' The second part uses the worker's current SueldoIntegrado. Its day count
                    ' adds incapacity, absence and DIAST days to the first part's vigente and
                    ' vacation days.
                    SDI = pTRABAJADOR.SueldoIntegrado


                    'APLICAR EN TABLA COMPENSACIONES 
                    ROW_PORCIMSS = dbPORCIMSS.Select("FECHA<=#" & pPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                    ' Same query and same start date as before, so this reloads the same row and
                    ' the same rates.
                    If ROW_PORCIMSS.Length > 0 Then
                        ROW_PorcentajeIMSS = ROW_PORCIMSS(0)

                        Excedente_Patronal = IIf(IsDBNull(ROW_PorcentajeIMSS("cpt")) = False, ROW_PorcentajeIMSS("cpt"), 0)
                        RiesgoTrabajo_Patronal = IIf(IsDBNull(ROW_PorcentajeIMSS("pdt")) = False, ROW_PorcentajeIMSS("pdt"), 0)

                        Gastos_Medicos_Patronal = IIf(IsDBNull(ROW_PorcentajeIMSS("crpt")) = False, ROW_PorcentajeIMSS("crpt"), 0)
                        InvalidezVida_Patronal = IIf(IsDBNull(ROW_PorcentajeIMSS("ivt")) = False, ROW_PorcentajeIMSS("ivt"), 0)
                        Guarderias_Patronal = IIf(IsDBNull(ROW_PorcentajeIMSS("cvt")) = False, ROW_PorcentajeIMSS("cvt"), 0)

                        TS = IIf(IsDBNull(ROW_PorcentajeIMSS("cvst")) = False, ROW_PorcentajeIMSS("cvst"), 0)
                        TOPE_IVST = IIf(IsDBNull(ROW_PorcentajeIMSS("ivst")) = False, ROW_PorcentajeIMSS("ivst"), 0)
                    End If

                    'SECTION. CÁLCULO PATRONAL
                    'SECTION. 13 -> CALC_ExcedenteGPO1_Patronal
                    'SECTION. 14 -> CALC_PRESTACIONES_EN_DINERO_Patronal
                    'SECTION. 15 -> CALC_GASTOS_MEDICOS_PENSIONADOS_Patronal
                    'SECTION. 16 -> RIESGO_TRABAJO_Patronal
                    'SECTION. 17 -> INVADILEZ_Y_VIDA_Patronal
                    'SECTION. 18 -> VERIFICAR_SMDF
                    '-------------------------------------------------------------------------------------------------- ->

                    CALCULO_Excedente_Patronal = ((SDI - (UMA_Diario * 3)) * (Excedente_Patronal / 100)) * (Security_D + Vacaciones_Dias + Incapacidad_Dias + Ausentismo_Dias + Dias_Faltas)
                    ' For the excedente, cash-benefit and medical terms, the day count here is
                    ' DVIG+DICG+DPXP, DVAC, DINCAP, DIASM and DIAST, without DAUS. The two capped
                    ' terms below add DAUS as well.
                    If CALCULO_Excedente_Patronal < 0 Then
                        CALCULO_Excedente_Patronal = 0
                    End If

                    CALCULO_Prestaciones_Dinero_Patronal = (SDI * (RiesgoTrabajo_Patronal / 100)) * (Security_D + Vacaciones_Dias + Incapacidad_Dias + Ausentismo_Dias + Dias_Faltas)
                    CALCULO_Gastos_Medicos_Patronal = (SDI * (Gastos_Medicos_Patronal / 100)) * (Security_D + Vacaciones_Dias + Incapacidad_Dias + Ausentismo_Dias + Dias_Faltas)

                    ' The capped terms compare the current SueldoIntegrado against TOPE_IVST and
                    ' TS UMAs, exactly as in the first part.
                    If pTRABAJADOR.SueldoIntegrado >= TOPE_IVST * UMA_Diario Then
                        CALCULO_RiesgoTrabajo_Patronal = (UMA_Diario * TOPE_IVST * (InvalidezVida_Patronal / 100)) * (Security_D + Vacaciones_Dias + Incapacidad_Dias + Ausentismo_Dias + Dias_Faltas + entidad)
                    Else
                        CALCULO_RiesgoTrabajo_Patronal = (pTRABAJADOR.SueldoIntegrado * (InvalidezVida_Patronal / 100)) * (Security_D + Vacaciones_Dias + Incapacidad_Dias + Ausentismo_Dias + Dias_Faltas + entidad)
                    End If

                    If pTRABAJADOR.SueldoIntegrado >= TS * UMA_Diario Then
                        CALCULO_Guarderias_Patronal = (UMA_Diario * TS * (Guarderias_Patronal / 100)) * (Security_D + Vacaciones_Dias + Incapacidad_Dias + Ausentismo_Dias + Dias_Faltas + entidad)
                    Else
                        CALCULO_Guarderias_Patronal = (pTRABAJADOR.SueldoIntegrado * (Guarderias_Patronal / 100)) * (Security_D + Vacaciones_Dias + Incapacidad_Dias + Ausentismo_Dias + Dias_Faltas + entidad)
                    End If

                    If CALCULO_Excedente_Patronal < 0 Then
                        CALCULO_Excedente_Patronal = 0
                    End If

                    ' Computed with the same rates as the first part. It differs only in the
                    ' salary used and the days counted.
                    Total_Obrero = CALCULO_Excedente_Patronal + CALCULO_Prestaciones_Dinero_Patronal + CALCULO_Gastos_Medicos_Patronal + CALCULO_RiesgoTrabajo_Patronal + CALCULO_Guarderias_Patronal


                    'FA(codeval)
                    pCONCEPTOS("52A").Total = 0

                    ' Concept 52A has just been set to 0 in this branch, and the combined two-part
                    ' charge becomes the Total.
                    C_CONCEPTO.Total = Total_Patronal + Total_Obrero


                Else

                    ' With no movement in the period, a single pass uses the current
                    ' SueldoIntegrado and the wider day counts described for the second part
                    ' above.
                    Aguinaldo_Dias_15 = ((pCONCEPTOS("DVAC").Total * pCONCEPTOS("21").Total) + pCONCEPTOS("30").Total) / 365

                    '---->>>>CALCULO 3
                    SDO = (pCONCEPTOS("10").Total + pCONCEPTOS("19").Total + pCONCEPTOS("18").Total + pCONCEPTOS("17").Total + pCONCEPTOS("45").Total) / pTRABAJADOR.DiasTrabajados

                    SDI = pTRABAJADOR.SueldoIntegrado


                    'APLICAR EN TABLA COMPENSACIONES 
                    ROW_PORCIMSS = dbPORCIMSS.Select("FECHA<=#" & pPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                    ' As in the other passes, a missing rate row leaves every rate and cap at
                    ' zero, so every term comes out as 0.
                    If ROW_PORCIMSS.Length > 0 Then
                        ROW_PorcentajeIMSS = ROW_PORCIMSS(0)

                        Excedente_Patronal = IIf(IsDBNull(ROW_PorcentajeIMSS("cpt")) = False, ROW_PorcentajeIMSS("cpt"), 0)
                        RiesgoTrabajo_Patronal = IIf(IsDBNull(ROW_PorcentajeIMSS("pdt")) = False, ROW_PorcentajeIMSS("pdt"), 0)

                        Gastos_Medicos_Patronal = IIf(IsDBNull(ROW_PorcentajeIMSS("crpt")) = False, ROW_PorcentajeIMSS("crpt"), 0)
                        InvalidezVida_Patronal = IIf(IsDBNull(ROW_PorcentajeIMSS("ivt")) = False, ROW_PorcentajeIMSS("ivt"), 0)
                        Guarderias_Patronal = IIf(IsDBNull(ROW_PorcentajeIMSS("cvt")) = False, ROW_PorcentajeIMSS("cvt"), 0)

                        TS = IIf(IsDBNull(ROW_PorcentajeIMSS("cvst")) = False, ROW_PorcentajeIMSS("cvst"), 0)
                        TOPE_IVST = IIf(IsDBNull(ROW_PorcentajeIMSS("ivst")) = False, ROW_PorcentajeIMSS("ivst"), 0)
                    End If

                    'SECTION. CÁLCULO PATRONAL
                    'SECTION. 13 -> CALC_ExcedenteGPO1_Patronal
                    'SECTION. 14 -> CALC_PRESTACIONES_EN_DINERO_Patronal
                    'SECTION. 15 -> CALC_GASTOS_MEDICOS_PENSIONADOS_Patronal
                    'SECTION. 16 -> RIESGO_TRABAJO_Patronal
                    'SECTION. 17 -> INVADILEZ_Y_VIDA_Patronal
                    'SECTION. 18 -> VERIFICAR_SMDF
                    '-------------------------------------------------------------------------------------------------- ->

                    CALCULO_Excedente_Patronal = ((SDI - (UMA_Diario * 3)) * (Excedente_Patronal / 100)) * (Security_D + Vacaciones_Dias + Incapacidad_Dias + Ausentismo_Dias + Dias_Faltas)
                    If CALCULO_Excedente_Patronal < 0 Then
                        CALCULO_Excedente_Patronal = 0
                    End If

                    CALCULO_Prestaciones_Dinero_Patronal = (SDI * (RiesgoTrabajo_Patronal / 100)) * (Security_D + Vacaciones_Dias + Incapacidad_Dias + Ausentismo_Dias + Dias_Faltas)
                    CALCULO_Gastos_Medicos_Patronal = (SDI * (Gastos_Medicos_Patronal / 100)) * (Security_D + Vacaciones_Dias + Incapacidad_Dias + Ausentismo_Dias + Dias_Faltas)

                    If pTRABAJADOR.SueldoIntegrado >= TOPE_IVST * UMA_Diario Then
                        CALCULO_RiesgoTrabajo_Patronal = (UMA_Diario * TOPE_IVST * (InvalidezVida_Patronal / 100)) * (Security_D + Vacaciones_Dias + Incapacidad_Dias + Ausentismo_Dias + Dias_Faltas + entidad)
                    Else
                        CALCULO_RiesgoTrabajo_Patronal = (pTRABAJADOR.SueldoIntegrado * (InvalidezVida_Patronal / 100)) * (Security_D + Vacaciones_Dias + Incapacidad_Dias + Ausentismo_Dias + Dias_Faltas + entidad)
                    End If

                    If pTRABAJADOR.SueldoIntegrado >= TS * UMA_Diario Then
                        CALCULO_Guarderias_Patronal = (UMA_Diario * TS * (Guarderias_Patronal / 100)) * (Security_D + Vacaciones_Dias + Incapacidad_Dias + Ausentismo_Dias + Dias_Faltas + entidad)
                    Else
                        CALCULO_Guarderias_Patronal = (pTRABAJADOR.SueldoIntegrado * (Guarderias_Patronal / 100)) * (Security_D + Vacaciones_Dias + Incapacidad_Dias + Ausentismo_Dias + Dias_Faltas + entidad)
                    End If

                    If CALCULO_Excedente_Patronal < 0 Then
                        CALCULO_Excedente_Patronal = 0
                    End If

                    ' The total is the five terms added together. The minimum-wage check below can
                    ' still set it to 0.
                    C_CONCEPTO.Total = CALCULO_Excedente_Patronal + CALCULO_Prestaciones_Dinero_Patronal + CALCULO_Gastos_Medicos_Patronal + CALCULO_RiesgoTrabajo_Patronal + CALCULO_Guarderias_Patronal

                End If

                ' This check applies only to computed values, not to captured ones. A daily salary
                ' at or below the minimum wage parameter sets the IMSS total to 0 in both the
                ' movement and the no-movement case.
                If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    C_CONCEPTO.Total = 0
                End If

            End If

            'FIN
        Catch ex As Exception
            ' The exception is shown and not rethrown. The Total keeps whatever was last written
            ' before the failure, and the caller goes on to the next concept.
            Windows.Forms.MessageBox.Show("d_52_Imss : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 53 takes the first nonzero Cap when captured. Otherwise it becomes 1 whenever
    ''' concept 45 has a positive total. When neither applies, the Total is not touched and keeps
    ''' any earlier value.
    ''' </summary>
    Function d_53_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C_CONCEPTO As CLS_CONCEPTO
        Try
            C_CONCEPTO = mCONCEPTOS("53")

            If C_CONCEPTO.Capturado = True Then
                If C_CONCEPTO.Cap1 <> 0 Then
                    C_CONCEPTO.Total = C_CONCEPTO.Cap1

                ElseIf C_CONCEPTO.Cap2 <> 0 Then
                    C_CONCEPTO.Total = C_CONCEPTO.Cap2

                ElseIf C_CONCEPTO.Cap3 <> 0 Then
                    C_CONCEPTO.Total = C_CONCEPTO.Cap3
                Else
                    C_CONCEPTO.Total = 0
                End If

                'FA(CAPTURADO)

            ElseIf mCONCEPTOS("45").Total > 0 Then
                ' The value is a flag of 1, not an amount derived from concept 45.
                C_CONCEPTO.Total = 1
            End If



        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_53_ValesDespensa : " & ex.Message)
        End Try

    End Function

    'SECTION: 18 ->
    'SECTION: Fondo de Ahorro

    '---> FONDO DE AHORRO
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Savings fund concepts 54 and 54A always receive the same amount: either the captured
        ' Cap1 or the total of concept 42.
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            pCONCEPTOS = mCONCEPTOS

            'ACUMULADOR PARA FORMULAS
            With pCONCEPTOS
                If .Item("54").Capturado = True Then

                    ' A captured Cap1 of 0 leaves both totals untouched. Captured amounts are not
                    ' added to Saldo.
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If

                    'FA(CAPTURADO)
                Else
                    ' Without capture, both concepts mirror concept 42, so concept 42 must be
                    ' calculated before this runs.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total

                    ' Saldo accumulates on each call, so calling this twice for the same period
                    ' adds the total twice.
                    .Item("54").Saldo = .Item("54").Saldo + .Item("54").Total
                    .Item("54A").Saldo = .Item("54A").Saldo + .Item("54A").Total
                End If
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 54B changes only when it is captured, taking Cap1 or 0. When it is not captured, its
    ''' Total is left as it was.
    ''' </summary>
    Function d_54B_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("54B").Capturado = True Then

                    If .Item("54B").Cap1 <> 0 Then
                        .Item("54B").Total = .Item("54B").Cap1

                        'FA(CAPTURADO)
                    Else
                        .Item("54B").Total = 0
                    End If


                End If

            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 54D is the captured Cap1, even when that is 0, and 0 when not captured.
    ''' </summary>
    Function d_54D_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("54D").Capturado = True Then

                    .Item("54D").Total = .Item("54D").Cap1
                    'FA(CAPTURADO)
                Else
                    .Item("54D").Total = 0
                End If

            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_54D_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same rule as 54D, applied to concept 54E.
    ''' </summary>
    Function d_54E_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("54E").Capturado = True Then

                    .Item("54E").Total = .Item("54E").Cap1
                    'FA(CAPTURADO)
                Else
                    .Item("54E").Total = 0
                End If

            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_54E_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    'SECTION: 21 ->
    'SECTION: Pensión alimenticia

    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 55 takes Cap1 when captured. Otherwise an external calculation receives company,
        ' worker, payroll type and period keys together with several concept totals.
        Try
            Dim p As CLS_TRABAJADORc = mTRABAJADOR
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pPERIODO As CLS_PERIODO = mPERIODO
            Dim Percepciones As Double

            With p
                If pCONCEPTOS("55").Capturado = True Then
                    pCONCEPTOS("55").Total = pCONCEPTOS("55").Cap1
                Else
                    ' The worker's kardex is loaded before CalculaPensionAlimenticia is called.
                    ' Its totals come from concepts 51, 51A, 51B, 52 and PERC, so all of those
                    ' must be computed before this function.
                    p.LoadKardexBasico()

                    ' The total of 51 and 51B is passed as one combined perceptions figure. The
                    ' last five arguments are fixed at 0.
                    Percepciones = pCONCEPTOS("51").Total + pCONCEPTOS("51B").Total

                    pCONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(p.ClaveCompania, p.Clave, pPERIODO.TipoNomina, pPERIODO.Clave, pCONCEPTOS("PERC").Total,
                                                                        Percepciones, pCONCEPTOS("51A").Total, pCONCEPTOS("52").Total, 0, 0, 0, 0, 0)

                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    'SECTION: 22 ->
    'SECTION: Infonavit
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 56 is either the captured Cap1 or an Infonavit credit discount. That discount
        ' depends on the worker's TipoCredito, ValorCredito and a day count built from day
        ' concepts.
        Try
            Dim AGREGAR_DIA_30 As Integer

            Dim MOVIMIENTO_MES As Boolean = False
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim PERIODO As Integer
            Dim DIAS_MES As Integer
            Dim DIAS_FALTAS As Integer
            Dim DIAS_ATRASOS As Integer
            Dim DIAS_T As Integer

            Dim Security_D As Integer
            Dim Vacaciones_Dias As Integer
            Dim Incapacidad_Dias As Integer
            Dim Ausentismo_Dias As Integer
            Dim Faltas_ As Integer

            Dim DIAS_PERIODO As Double
            Dim ValorDiaNomina As Double

            Dim pPERIODO As CLS_PERIODO

            Dim pTRABAJADOR As CLS_TRABAJADORc

            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO

            'CORRESPONDE [TIPO 3 (VSMDF)]
            Security_D = mCONCEPTOS("DVIG").Total
            ' The local names do not follow their sources, for example Faltas_ reads DAUS and
            ' DIAS_FALTAS reads DINCAP. Only their sum in PERIODO is used.
            Vacaciones_Dias = mCONCEPTOS("DVAC").Total

            Faltas_ = mCONCEPTOS("DAUS").Total
            Incapacidad_Dias = mCONCEPTOS("DICG").Total
            Ausentismo_Dias = mCONCEPTOS("DPEND").Total

            DIAS_FALTAS = mCONCEPTOS("DINCAP").Total
            DIAS_ATRASOS = mCONCEPTOS("DIASM").Total
            DIAS_T = mCONCEPTOS("DIAST").Total

            ' PERIODO adds up eight day concepts: DVIG, DVAC, DPEND, DICG, DAUS, DINCAP, DIASM and
            ' DIAST.
            PERIODO = Security_D + Vacaciones_Dias + Ausentismo_Dias + Incapacidad_Dias + Faltas_ + DIAS_FALTAS + DIAS_ATRASOS + DIAS_T

            ' The number of days in the month of the period start is the divisor for the type 2
            ' proration.
            DIAS_MES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            AGREGAR_DIA_30 = 0

            ' One extra day is added only when all five conditions hold: a 31-day month,
            ' TipoNomina 2, the last period of the month, a TipoTrabajador whose trimmed value
            ' starts with "C", and PagoConfianza enabled. VB's And evaluates every operand even
            ' after one is false.
            If DIAS_MES = 31 And mPERIODO.TipoNomina = 2 And mPERIODO.IsMesFin = True And Mid(pTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                AGREGAR_DIA_30 = 1
            End If

            PERIODO = PERIODO + AGREGAR_DIA_30

            '------------------------------------------------------------------------------
            'VERIFICAR SI HAY UN MOVIMIENTO EN ESTE PERIODO (PRIORIDAD)-> A:ALTA - R:REINGRESO
            'VERIFICAR QUAL ES SU FECHA DE INICIO PARA REALIZAR LA OPERACIÓN 
            If pCONCEPTOS("56").Capturado = True Then
                ' A captured Cap1 of 0 gives a total of 0. No formula is used as a fallback.
                If pCONCEPTOS("56").Cap1 <> 0 Then
                    pCONCEPTOS("56").Total = pCONCEPTOS("56").Cap1

                Else
                    pCONCEPTOS("56").Total = 0
                End If
                'FA(CAPTURADO)

            Else

                If (pTRABAJADOR.UltimoMovimiento = "A" Or pTRABAJADOR.UltimoMovimiento = "R") And (pTRABAJADOR.FechaUltimoMov >= pPERIODO.FechaInicial And pTRABAJADOR.FechaUltimoMov <= pPERIODO.FechaFinal) Then
                    MOVIMIENTO_MES = True

                End If

                DIAS_PERIODO = pTRABAJADOR.DiasTrabajados - pCONCEPTOS("DVAC").Total

                ' A day count of 0, or a TipoCredito other than 1, 2, 3 or 4, leaves the concept
                ' 56 Total untouched.
                If PERIODO <> 0 Then
                    If pTRABAJADOR.TipoCredito = 1 Or pTRABAJADOR.TipoCredito = 4 Then

                        ' Types 1 and 4 take ValorCredito as a percentage of salary times days.
                        ' Example: 20 * (400 * 15) / 100 = 1200.
                        pCONCEPTOS("56").Total = pTRABAJADOR.ValorCredito * (pTRABAJADOR.SueldoIntegrado * PERIODO) / 100

                    ElseIf pTRABAJADOR.TipoCredito = 2 Then

                        ' Type 2 spreads a monthly ValorCredito over the days of the month.
                        ' Example: 3100 / 31 * 15 = 1500.
                        pCONCEPTOS("56").Total = (pTRABAJADOR.ValorCredito / DIAS_MES) * PERIODO

                    ElseIf pTRABAJADOR.TipoCredito = 3 Then

                        ValorDiaNomina = IIf(pTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Type 3 multiplies the daily base (UMA when Aplica_Uma is "SI", otherwise
                        ' the minimum wage) by ValorCredito, divides by the days in the month,
                        ' then multiplies by the days, evaluating left to right. Example: 100 * 30
                        ' / 30 * 15 = 1500.
                        pCONCEPTOS("56").Total = (ValorDiaNomina * pTRABAJADOR.ValorCredito) / Date.DaysInMonth(pPERIODO.FechaInicial.Year, pPERIODO.FechaInicial.Month) * PERIODO

                    End If

                End If
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_56_CreditoInfonavit : " & ex.Message)
        End Try
    End Function

    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            pCONCEPTOS = mCONCEPTOS

            ' The first nonzero Cap becomes the concept 56A Total. No Capturado check is made, and
            ' when all Caps are zero the Total keeps its earlier value.
            If pCONCEPTOS("56A").Cap1 <> 0 Then
                pCONCEPTOS("56A").Total = pCONCEPTOS("56A").Cap1

            ElseIf pCONCEPTOS("56A").Cap2 <> 0 Then
                pCONCEPTOS("56A").Total = pCONCEPTOS("56A").Cap2

            ElseIf pCONCEPTOS("56A").Cap3 <> 0 Then
                pCONCEPTOS("56A").Total = pCONCEPTOS("56A").Cap3

            End If


            'FA(CAPTURADO)
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try

    End Function

    'SECTION: 24 -> SEGURO O MANTENIMIENTO VIVIENDA
    Function d_56B_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' The housing insurance concept 56B is charged only when the credit concept 56 has a
        ' nonzero total, so d_56 must run first. The premium is charged once per bimester, using
        ' what the annual collection shows was already charged.
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pPERIODO As CLS_PERIODO
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim pANUALES As CLS_COLLECTION_CONCEPTOS

        Try
            pTRABAJADOR = mTRABAJADOR
            pPERIODO = mPERIODO
            pCONCEPTOS = mCONCEPTOS
            pANUALES = mANUALES

            ' A concept 56 total of 0 forces 56B to 0, whether or not 56B is captured.
            If pCONCEPTOS("56").Total <> 0 Then

                If pCONCEPTOS("56B").Capturado = True Then

                    If pCONCEPTOS("56B").Cap1 <> 0 Then
                        pCONCEPTOS("56B").Total = pCONCEPTOS("56B").Cap1

                    ElseIf pCONCEPTOS("56B").Cap2 <> 0 Then
                        pCONCEPTOS("56B").Total = pCONCEPTOS("56B").Cap2

                    ElseIf pCONCEPTOS("56B").Cap3 <> 0 Then
                        pCONCEPTOS("56B").Total = pCONCEPTOS("56B").Cap3

                    Else
                        ' Reached only when all three Caps are zero, so this assigns 0.
                        pCONCEPTOS("56B").Total = pCONCEPTOS("56B").Cap1
                    End If


                Else
                    ' The first period of a bimester charges the full PolizaSeguroInfonavit
                    ' premium.
                    If pPERIODO.IsBimestreInicio = True Then
                        pCONCEPTOS("56B").Total = gPARAMS02.PolizaSeguroInfonavit
                    Else
                        If pANUALES("56B").AcumuladoBimestral = 0 Then
                            ' mCONCEPTOS and pCONCEPTOS refer to the same collection, so writing
                            ' through either one updates the same 56B concept.
                            mCONCEPTOS("56B").Total = gPARAMS02.PolizaSeguroInfonavit

                        ElseIf pANUALES("56B").AcumuladoBimestral >= gPARAMS02.PolizaSeguroInfonavit Then
                            mCONCEPTOS("56B").Total = 0

                        Else
                            ' Later periods charge only the rest of the premium. Example: premium
                            ' 15 with 10 already accumulated charges 5. An accumulation at or
                            ' above the premium charges 0.
                            mCONCEPTOS("56B").Total = gPARAMS02.PolizaSeguroInfonavit - pANUALES("56B").AcumuladoBimestral
                        End If

                    End If

                End If

            Else
                pCONCEPTOS("56B").Total = 0

            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_56B_MANTENIMIENTO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

End Class
