' Computes the termination-settlement payroll concepts for one worker by writing Total, Exento and
' Gravado values into a shared CLS_COLLECTION_CONCEPTOS keyed by concept code.
' ProcesarCalculoFiniquito drives the calculation in a fixed order. First it fills the day
' counters (absences, incapacity, vigent and payroll days). Then it runs the perception routines,
' the perception totals, the deductions including income tax, the provisions and the final totals,
' mixing the settlement variants defined here with routines inherited from CLS_CRYSTAL_SFN. The
' routines share state only through the concept collection, so one routine's output is another's
' input: PGR1 collects taxable parts, EX10 and EX17 narrow the overtime cap, 20A seeds the days of
' 21, and 45 feeds 49 and 53. Each routine here catches its own exceptions and reports them in a
' message box, leaving whatever it had already written in place.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.SqlClient
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.CALCULO.FINIQUITOS
Imports LORVAVEX.ZALBENO.CALCULO.CONCEPTO.NOM
Imports LORVAVEX.ZALBENO.COM.TRABAJADORES
Imports LORVAVEX.ZALBENO.COM.CONFIGURACION
Imports LORVAVEX.ZALBENO.MOD_TABLAS
Imports LORVAVEX.ZALBENO.ADO
Imports LORVAVEX.ZALBENO.TSQL


Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
''' <summary>
''' Adds settlement variants to CLS_CRYSTAL_SFN. Every routine takes the worker, the period and the
''' concept collection, and many also take annual accumulations (mANUALES), balances (mSALDOS) or
''' the settlement record (mFINIQUITO). A captured concept (Capturado = True) generally takes its
''' amount from the Cap1, Cap2 or Cap3 values entered by the user. Otherwise the routine derives the
''' amount from salary, days and the global parameters in gPARAMS02.
''' </summary>
Public Class CLS_CRYSTAL_SFN_fin
    Inherits CLS_CRYSTAL_SFN
    Private OPERACION As String
#Region "FINIQUITOS"
    '
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        'Calcula las horas extras 
        Try
            ' Splits overtime and related concepts into exempt and taxable parts under one shared
            ' cap. Concept 10 holds double hours and 11 triple hours; 17 and 18 have exempt parts
            ' that are tested against the cap together with EX10 and EX17. The EX concepts hold
            ' the exempt amounts, Exento and Gravado on each concept hold the split, and each
            ' taxable part is added to PGR1. CapHrsDobles is 1 when concept 10's Cap1 is below 9
            ' and 2 otherwise, which doubles the cap.
            Dim CapHrsDobles As Integer
            '
            Dim COLCON As CLS_COLLECTION_CONCEPTOS
            Dim mtrab As CLS_TRABAJADOR
            Dim mperi As CLS_PERIODO
            Dim mconc As CLS_CONCEPTO
            Dim mconc2 As CLS_CONCEPTO
            '
            Dim factor As Double
            Dim t_tope As Double
            '
            COLCON = mCONCEPTOS
            mtrab = mTRABAJADOR
            mperi = mPERIODO
            '
            COLCON.Item("10").Total = 0
            ' Only 10, 11 and EX10 are cleared up front; 17 and 18 keep their prior Total unless
            ' their own Cap values set a new one. EX10 must start at zero because the caps for 17
            ' and 18 subtract it even when concept 10 was not captured.
            COLCON.Item("11").Total = 0
            COLCON.Item("EX10").Total = 0
            '
            CapHrsDobles = IIf(COLCON.Item("10").Cap1 < 9, 1, 2)
            '
            'HORAS DOBLES
            If COLCON.Item("10").Capturado = True Then
                'Si CAP1 <> 0 Y CAP2 = 0 EL TOTAL SE CALCULA EN BASE A CAP1
                If COLCON.Item("10").Cap1 <> 0 And COLCON.Item("10").Cap2 = 0 Then
                    ' Cap1 is a count of hours paid at double rate on an eight-hour day: a daily
                    ' wage of 400 and 3 hours give 400 / 8 * 2 * 3 = 300. When Cap1 and Cap2 are
                    ' both nonzero, or both zero, neither branch applies and Total stays at the
                    ' zero set above.
                    COLCON.Item("10").Total = mtrab.SueldoDiario / 8 * 2 * COLCON.Item("10").Cap1
                End If
                'Si CAP1 = 0 Y CAP2 <> 0 EL TOTAL ES IGUAL A CAP2
                If COLCON.Item("10").Cap1 = 0 And COLCON.Item("10").Cap2 <> 0 Then
                    ' Cap2 on its own is taken as the amount itself, with no conversion from
                    ' hours.
                    COLCON.Item("10").Total = COLCON.Item("10").Cap2
                End If
                '
                factor = IIf(COLCON.Item("10").Exento_UMA = True, LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                ' The cap is five daily units of the chosen base, doubled through CapHrsDobles.
                ' With a base of 100, a Cap1 of 6 hours gives a cap of 500 and a Cap1 of 10 gives
                ' 1000. The base is UMA_Diario when the concept's Exento_UMA flag is set,
                ' otherwise SalarioMinimoDf.
                t_tope = factor * 5 * CapHrsDobles
                '
                If mtrab.SueldoDiario <= LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf Then
                    ' A worker earning at or below SalarioMinimoDf gets the whole amount exempt,
                    ' so Gravado becomes zero and nothing is added to PGR1.
                    COLCON.Item("EX10").Total = (COLCON.Item("10").Total)
                    COLCON.Item("10").Exento = COLCON.Item("10").Total
                    COLCON.Item("10").Gravado = COLCON.Item("10").Total - COLCON.Item("10").Exento
                Else
                    ' Above that wage, half the amount is exempt as long as that half fits under
                    ' the cap. Example: a Total of 300 and a cap of 500 give 150 exempt and 150
                    ' taxable, and the taxable 150 goes to PGR1.
                    If COLCON.Item("10").Total / 2 <= t_tope Then
                        COLCON.Item("EX10").Total = COLCON.Item("10").Total / 2
                        ' PGR1 is accumulated with += rather than assigned, so the taxable parts
                        ' of the routines that run before the PGR1 totalling step add up. Running
                        ' this method twice in one calculation would add its parts twice.
                        COLCON.Item("PGR1").Total += COLCON.Item("10").Total / 2

                        COLCON.Item("10").Exento = COLCON.Item("10").Total / 2
                        COLCON.Item("10").Gravado = COLCON.Item("10").Total - COLCON.Item("10").Exento
                    Else
                        ' When half the amount exceeds the cap, the exempt part is the cap itself
                        ' and the rest is taxable. Example: a Total of 1400 and a cap of 500 give
                        ' 700 > 500, so 500 is exempt and 900 goes to PGR1.
                        COLCON.Item("EX10").Total = t_tope
                        COLCON.Item("PGR1").Total += COLCON.Item("10").Total - t_tope

                        COLCON.Item("10").Exento = t_tope
                        COLCON.Item("10").Gravado = COLCON.Item("10").Total - COLCON.Item("10").Exento
                    End If
                End If
            End If
            'HORAS TRIPLES
            If COLCON.Item("11").Capturado = True Then
                ' Triple hours use the same hourly rate times three and are fully taxable. A daily
                ' wage of 400 and 2 hours give 400 / 8 * 3 * 2 = 300, all of it added to PGR1.
                COLCON.Item("11").Total = mtrab.SueldoDiario / 8 * 3 * COLCON.Item("11").Cap1
                '
                COLCON.Item("PGR1").Total += COLCON.Item("11").Total

                COLCON.Item("11").Exento = 0
                COLCON.Item("11").Gravado = COLCON.Item("11").Total - COLCON.Item("11").Exento
            End If

            '12 CAPTURADO
            '13 CAPTURADO
            '
            If COLCON.Item("17").Capturado = True Then
                ' Unlike concept 10, Cap1 here multiplies the full daily wage, so it counts days
                ' rather than hours: a Cap1 of 1 at a daily wage of 400 gives 400 * 2 * 1 = 800.
                ' Cap2 on its own is taken as the amount.
                If COLCON.Item("17").Cap1 <> 0 And COLCON.Item("17").Cap2 = 0 Then _
                                         COLCON.Item("17").Total = mtrab.SueldoDiario * 2 * COLCON.Item("17").Cap1
                If COLCON.Item("17").Cap1 = 0 And COLCON.Item("17").Cap2 <> 0 Then _
                                         COLCON.Item("17").Total = COLCON.Item("17").Cap2

                '
                factor = IIf(COLCON.Item("17").Exento_UMA = True, LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                ' The cap is recomputed with this concept's own Exento_UMA flag, but CapHrsDobles
                ' still comes from concept 10's Cap1.
                t_tope = factor * 5 * CapHrsDobles
                '
                If mtrab.SueldoDiario <= LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf Then
                    COLCON.Item("EX17").Total = COLCON.Item("17").Total
                    COLCON.Item("17").Exento = COLCON.Item("17").Total
                    COLCON.Item("17").Gravado = COLCON.Item("17").Total - COLCON.Item("17").Exento
                Else
                    ' The cap is shared: the half of 17 that could be exempt is tested together
                    ' with the exempt part already granted to concept 10. Example: a cap of 500,
                    ' EX10 of 150 and a Total of 800 give 400 + 150 = 550 > 500, so the else
                    ' branch runs.
                    If COLCON.Item("17").Total / 2 + COLCON.Item("EX10").Total <= t_tope Then
                        COLCON.Item("EX17").Total = COLCON.Item("17").Total / 2
                        COLCON.Item("PGR1").Total += COLCON.Item("17").Total / 2

                        COLCON.Item("17").Exento = COLCON.Item("17").Total / 2
                        COLCON.Item("17").Gravado = COLCON.Item("17").Total - COLCON.Item("17").Exento
                    Else
                        ' Continuing the example, EX17 = 500 - 150 = 350 and the taxable part is
                        ' 800 - 350 = 450. If EX10 alone already exceeds the cap, EX17 comes out
                        ' negative.
                        COLCON.Item("EX17").Total = t_tope - COLCON.Item("EX10").Total
                        COLCON.Item("PGR1").Total += COLCON.Item("17").Total - COLCON.Item("EX17").Total

                        COLCON.Item("17").Exento = t_tope - COLCON.Item("EX10").Total
                        COLCON.Item("17").Gravado = COLCON.Item("17").Total - COLCON.Item("17").Exento
                    End If
                End If
            End If
            '
            If COLCON.Item("18").Capturado = True Then
                ' Concept 18 repeats the rule of concept 17. Cap1 counts days at twice the daily
                ' wage, Cap2 is an amount, and a pair of Cap values matching neither case leaves
                ' Total as it was.
                If COLCON.Item("18").Cap1 <> 0 And COLCON.Item("18").Cap2 = 0 Then _
                                        COLCON.Item("18").Total = mtrab.SueldoDiario * 2 * COLCON.Item("18").Cap1
                If COLCON.Item("18").Cap1 = 0 And COLCON.Item("18").Cap2 <> 0 Then _
                                        COLCON.Item("18").Total = COLCON.Item("18").Cap2

                '
                factor = IIf(COLCON.Item("18").Exento_UMA = True, LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                t_tope = factor * 5 * CapHrsDobles
                '
                If mtrab.SueldoDiario <= LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf Then
                    COLCON.Item("EX18").Total = COLCON.Item("18").Total
                    COLCON.Item("18").Exento = COLCON.Item("18").Total
                    COLCON.Item("18").Gravado = COLCON.Item("18").Total - COLCON.Item("18").Exento
                Else
                    ' The cap test for 18 adds both EX10 and EX17, so all three concepts draw on
                    ' the same cap.
                    If COLCON.Item("18").Total / 2 + COLCON.Item("EX10").Total + COLCON.Item("EX17").Total <= t_tope Then
                        COLCON.Item("EX18").Total = COLCON.Item("18").Total / 2
                        COLCON.Item("PGR1").Total += COLCON.Item("18").Total / 2

                        COLCON.Item("18").Exento = COLCON.Item("18").Total / 2
                        COLCON.Item("18").Gravado = COLCON.Item("18").Total - COLCON.Item("18").Exento
                    Else
                        ' Example: a cap of 500, EX10 of 150, EX17 of 200 and a Total of 400 give
                        ' 200 + 350 = 550 > 500. EX18 is then 500 - 150 - 200 = 150, and the
                        ' taxable 250 goes to PGR1.
                        COLCON.Item("EX18").Total = t_tope - COLCON.Item("EX10").Total - COLCON.Item("EX17").Total
                        COLCON.Item("PGR1").Total += COLCON.Item("18").Total - COLCON.Item("EX18").Total

                        COLCON.Item("18").Exento = t_tope - COLCON.Item("EX10").Total - COLCON.Item("EX17").Total
                        COLCON.Item("18").Gravado = COLCON.Item("18").Total - COLCON.Item("18").Exento
                    End If
                End If
            End If
            '19 CAPTURADO

        Catch mi_error As Exception
            ' The error is shown in a message box and swallowed. Concepts already written before
            ' the failure keep their new values, and the caller goes on to its next step.
            MessageBox.Show("HORAS_EXTRAS_() : " & mi_error.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the Sunday premium (concept 19) from a count of Sundays. Cap2 is used directly,
    ''' while Cap1 is first checked against the exclusion lists and the worker's rest days. The
    ''' premium is SueldoDiario times gPARAMS02.PrimaDominical per Sunday. Each Sunday may be exempt
    ''' up to one daily unit of UMA_Diario or SalarioMinimoDf, and the excess goes to PGR1. When
    ''' Cap1, Cap2 and Capturado are all empty, the method jumps to p_19_FIN and writes nothing.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim t_tope As Double
        '
        Dim COLCON As CLS_COLLECTION_CONCEPTOS
        Dim mtrab As CLS_TRABAJADORc
        Dim mperi As CLS_PERIODO
        Dim mconc As CLS_CONCEPTO
        Dim mconc2 As CLS_CONCEPTO
        Try
            mtrab = mTRABAJADOR
            mperi = mPERIODO
            COLCON = mCONCEPTOS
            '
            If COLCON.Item("19").Cap1 = 0 And COLCON.Item("19").Cap2 = 0 And COLCON.Item("19").Capturado = False _
             Then GoTo p_19_FIN
            '
            If COLCON.Item("19").Cap2 <> 0 Then
                ' Example with a daily wage of 400, a PrimaDominical of 0.25 and 2 Sundays in
                ' Cap2: Total = 2 * 400 * 0.25 = 200. The Cap2 path skips the worker-type,
                ' department, position and rest-day checks that the Cap1 path applies.
                COLCON.Item("19").Total = COLCON.Item("19").Cap2 * mtrab.SueldoDiario * LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.PrimaDominical
                t_tope = IIf(COLCON.Item("19").Exento_UMA = True, LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                ' The comparison is strict, so a total equal to the cap is fully exempt. With a
                ' base of 80, 2 Sundays allow 160 exempt, and the 40 above that go to PGR1.
                If COLCON.Item("19").Total > t_tope * COLCON.Item("19").Cap2 Then
                    COLCON.Item("EX19").Total = t_tope * COLCON.Item("19").Cap2
                    COLCON.Item("PGR1").Total += (COLCON.Item("19").Total - t_tope * COLCON.Item("19").Cap2)

                    COLCON.Item("19").Exento = t_tope * COLCON.Item("19").Cap2
                    COLCON.Item("19").Gravado = COLCON.Item("19").Total - COLCON.Item("19").Exento
                Else
                    COLCON.Item("EX19").Total = COLCON.Item("19").Total
                    COLCON.Item("19").Exento = COLCON.Item("19").Total
                    COLCON.Item("19").Gravado = COLCON.Item("19").Total - COLCON.Item("19").Exento
                End If

            ElseIf COLCON.Item("19").Cap1 <> 0 Then
                ' Only a whole entry of the parameter list matches, and a blank code none. An
                ' excluded worker gets Capturado = False, and Total is not cleared here.
                If (mtrab.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & mtrab.TipoTrabajador.Trim & ",") <> 0) Then
                    COLCON.Item("19").Capturado = False
                    GoTo p_19_FIN
                End If
                If (mtrab.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & mtrab.ClaveDepartamento.Trim & ",") <> 0) Then
                    COLCON.Item("19").Capturado = False
                    GoTo p_19_FIN
                End If
                If (mtrab.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & mtrab.ClavePuesto.Trim & ",") <> 0) Then
                    COLCON.Item("19").Capturado = False
                    GoTo p_19_FIN
                End If

                ' A worker whose first or second rest day reads exactly "DOMINGO" after trimming
                ' gets no Cap1 premium. Capturado is cleared so later routines see the concept as
                ' not captured.
                If (mtrab.Descanso1.Trim = "DOMINGO" Or mtrab.Descanso2.Trim = "DOMINGO") Then
                    COLCON.Item("19").Capturado = False
                    GoTo p_19_FIN
                End If
                ''

                COLCON.Item("19").Total = COLCON.Item("19").Cap1 * mtrab.SueldoDiario * LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.PrimaDominical
                ' The Cap1 path uses the same per-Sunday cap as the Cap2 path, scaled by Cap1
                ' instead of Cap2.
                t_tope = IIf(COLCON.Item("19").Exento_UMA = True, LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                If COLCON.Item("19").Total > t_tope * COLCON.Item("19").Cap1 Then
                    COLCON.Item("EX19").Total = t_tope * COLCON.Item("19").Cap1
                    COLCON.Item("PGR1").Total += (COLCON.Item("19").Total - t_tope * COLCON.Item("19").Cap1)

                    COLCON.Item("19").Exento = t_tope * COLCON.Item("19").Cap1
                    COLCON.Item("19").Gravado = COLCON.Item("19").Total - COLCON.Item("19").Exento
                Else
                    COLCON.Item("EX19").Total = COLCON.Item("19").Total
                    COLCON.Item("19").Exento = COLCON.Item("19").Total
                    COLCON.Item("19").Gravado = COLCON.Item("19").Total - COLCON.Item("19").Exento
                End If
            End If
        Catch mi_error As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & mi_error.Message)
        End Try
' Every early exit jumps here, past the Catch, so a skipped worker keeps whatever 19 and EX19 held
' before the call.
p_19_FIN:
    End Function

    ''' <summary>
    ''' Computes proportional vacation pay (20A) and seeds the vacation day count used by DVAC and
    ''' by prima vacacional (21). A captured 20A takes Cap1 days times SueldoDiario, or the Cap2
    ''' amount. Otherwise, settlements other than "F09" accrue days from the last anniversary, and
    ''' "F09" reads days from a factor table by completed years. The captured path and the non-"F09"
    ''' path add the whole amount to PGR1 as taxable; the "F09" path sets Exento and Gravado but
    ''' leaves PGR1 unchanged.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim COLCON As CLS_COLLECTION_CONCEPTOS
        Dim mtrab As CLS_TRABAJADORc = mTRABAJADOR
        Dim mperi As CLS_PERIODO
        Dim mconc As CLS_CONCEPTO
        Try
            COLCON = mCONCEPTOS
            'VACACIONES PROPORCIONALES ****************************************************************************************
            If COLCON.Item("20A").Capturado = True Then
                ' Cap1 is a number of days; a zero Cap1 makes Cap2 the amount, even when Cap2 is
                ' also zero.
                If COLCON.Item("20A").Cap1 <> 0 Then
                    COLCON.Item("20A").Total = COLCON.Item("20A").Cap1 * mtrab.SueldoDiario
                Else
                    COLCON.Item("20A").Total = COLCON.Item("20A").Cap2
                End If
                '
                COLCON.Item("PGR1").Total += COLCON.Item("20A").Total

                COLCON.Item("20A").Exento = 0
                COLCON.Item("20A").Gravado = COLCON.Item("20A").Total - COLCON.Item("20A").Exento
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    Dim DiasVacaciones As Double
                    Dim diasTrabajados As Integer
                    Dim DiasAcumulados As Double
                    Dim CapDiasVac As Double
                    Dim DiasVacAcumulados As Double
                    Dim TPrestacion As Double
                    Dim DProporcion As Double
                    Dim Anivers As Date
                    Dim DiasVacPagados As Double
                    Dim DiasVacPagPrima As Double
                    '
                    mCONCEPTOS.Item("21").Cap1 = 0
                    ' Clearing 21 here lets the block at the end of the method copy the computed
                    ' days into 21 and mark it captured.
                    mCONCEPTOS.Item("21").Capturado = False  'UNA SOLUCION TEMPORAL *********************
                    DiasVacPagados = 0
                    DiasVacPagPrima = 0
                    '
                    Anivers = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < Anivers Then
                        Anivers = DateAdd(DateInterval.Year, -1, Anivers)
                    End If
                    ' The count includes both ends: an anniversary and a termination 99 days apart
                    ' give 100 days.
                    diasTrabajados = DateDiff(DateInterval.Day, Anivers, mFINIQUITO.FechaBaja) + 1
                    TPrestacion = (mtrab.PrestacionVacaciones / 365)
                    DProporcion = diasTrabajados
                    DiasVacAcumulados = DiasVacPagados
                    ' Days accrue linearly over a 365-day year, starting from a paid balance of
                    ' zero. Example: a PrestacionVacaciones of 12 and 100 days give 12 / 365 * 100
                    ' ≈ 3.29 days, which at a daily wage of 400 is about 1315.07.
                    DiasVacAcumulados += (TPrestacion * DProporcion)
                    DiasVacaciones = DiasVacAcumulados * mtrab.SueldoDiario
                    DiasVacPagPrima = ((DiasVacaciones + COLCON.Item("20A").Total) * (mtrab.PrestacionPrimaVacacional / 100))
                    '
                    COLCON.Item("20A").Cap1 = DiasVacAcumulados
                    COLCON.Item("20A").Total = DiasVacaciones
                    '
                    COLCON.Item("PGR1").Total += DiasVacaciones

                    COLCON.Item("20A").Exento = 0
                    COLCON.Item("20A").Gravado = COLCON.Item("20A").Total - COLCON.Item("20A").Exento
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    Dim mANIOSLABORADOS As Integer
                    Dim DiasVacaciones As Double
                    Dim diasTrabajados As Double
                    Dim DiasAcumulados As Double
                    Dim CapDiasVac As Double
                    Dim DiasVacAcumulados As Double
                    Dim TPrestacion As Double
                    Dim DProporcion As Double
                    Dim Anivers As Date
                    Dim DiasVacPagados As Double
                    Dim DiasVacPagPrima As Double

                    '
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False  'UNA SOLUCION TEMPORAL *********************
                    '
                    mANIOSLABORADOS = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    mANIOSLABORADOS = mANIOSLABORADOS \ 365
                    mANIOSLABORADOS = Convert.ToInt32(Decimal.Truncate(mANIOSLABORADOS))
                    mANIOSLABORADOS = IIf(mANIOSLABORADOS <= 0, 1, mANIOSLABORADOS)
                    DiasVacaciones = 0
                    ' FactoresDiferentes is queried with the company key, the fixed codes "SAE"
                    ' and "SA" and the year count. The first row's VACACIONES_DIF is taken as
                    ' days; a DBNull gives zero and a Nothing table leaves zero. A table with no
                    ' rows makes Rows(0) throw into the Catch.
                    Dim tabla As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mANIOSLABORADOS)
                    If (Not tabla Is Nothing) Then
                        Dim fila As DataRow = tabla.Rows(0)
                        DiasVacaciones = IIf(Not IsDBNull(fila("VACACIONES_DIF")), fila("VACACIONES_DIF"), 0)
                    End If
                    COLCON.Item("20A").Cap1 = DiasVacaciones
                    ' Example: 6 days from the table at a daily wage of 400 give a Total of 2400,
                    ' fully taxable.
                    COLCON.Item("20A").Total = DiasVacaciones * mtrab.SueldoDiario
                    '
                    COLCON.Item("20A").Exento = 0
                    COLCON.Item("20A").Gravado = COLCON.Item("20A").Total - COLCON.Item("20A").Exento
                End If
            End If
            '
            COLCON.Item("DVAC").Total = COLCON.Item("20A").Cap1
            ' The vacation days are copied into 21 and Capturado is set only when 21 has no Cap3
            ' value, no capture and no days in Cap1. Setting Capturado sends
            ' p_21_PRIMA_VACACIONAL_FIN_ to its captured routine, so p_20A must run before p_21,
            ' as it does in ProcesarCalculoFiniquito.
            If COLCON.Item("21").Cap3 = 0 And COLCON.Item("21").Capturado = False Then
                If COLCON.Item("21").Cap1 = 0 And COLCON.Item("21").Capturado = False Then
                    COLCON.Item("21").Cap1 = COLCON.Item("20A").Cap1
                    COLCON.Item("21").Capturado = True
                End If
            End If

        Catch mi_error As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & mi_error.Message)
        End Try
p_20A_FIN:
    End Function

    ''' <summary>
    ''' Pays the worker's outstanding vacation balance (20B) as days times SueldoDiario, fully
    ''' taxable. A captured 20B takes its days from Cap1. Otherwise, when the settlement's PagaVac
    ''' is "SI", the first matching row of the global gdtVACACIONESSALDOS table supplies SALDO,
    ''' PRESTACION and DURACION. Without a capture, a "SI" flag or a matching row, every value ends
    ''' at zero.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim COLCON As CLS_COLLECTION_CONCEPTOS
        Dim mtrab As CLS_TRABAJADORc
        Dim mperi As CLS_PERIODO
        Dim mfiniq As CLS_FINIQUITO
        Dim mconc As CLS_CONCEPTO

        Try
            COLCON = mCONCEPTOS
            mtrab = mTRABAJADOR
            mperi = mPERIODO
            mfiniq = mFINIQUITO
            '
            Dim SalDias As Integer = 0
            Dim SalDVac As Integer = 0
            Dim SDurVac As Integer = 0
            Dim fila As DataRow()
            If COLCON.Item("20B").Capturado = True Then
                ' Only Cap1 is read from the capture. Cap2 and Cap3 are overwritten with zero
                ' below, because SalDVac and SDurVac stay at zero on this path.
                SalDias = COLCON.Item("20B").Cap1
            Else
                If mfiniq.PagaVac = "SI" Then
                    fila = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mfiniq.ClaveTrabajador & "'")
                    If fila.Length > 0 Then
                        'async: 7145
                        'Me guio del saldo del cierre del mes anterior de la fecha del periodo
                        SalDias = CInt(fila(0)("SALDO"))
                        SalDVac = CInt(fila(0)("PRESTACION"))
                        SDurVac = CInt(fila(0)("DURACION"))
                        COLCON.Item("20B").Cap1 = SalDias
                        COLCON.Item("20B").Cap2 = SalDVac
                        COLCON.Item("20B").Cap3 = SDurVac
                        'fin async 7145
                    End If
                End If
            End If
            '
            COLCON.Item("20B").Cap1 = SalDias
            COLCON.Item("20B").Cap2 = SalDVac
            COLCON.Item("20B").Cap3 = SDurVac
            ' Example: 5 days at a daily wage of 400 give 2000. Unlike 20A, this amount is not
            ' added to PGR1 here.
            COLCON.Item("20B").Total = SalDias * mtrab.SueldoDiario
            COLCON.Item("20B").Exento = 0
            COLCON.Item("20B").Gravado = COLCON.Item("20B").Total

        Catch mi_error As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & mi_error.Message)
        End Try
p_20B_FIN:

    End Function

    ''' <summary>
    ''' Chooses between the captured and the proportional prima vacacional routines. A captured 21
    ''' or a nonzero Cap3 goes to p_21_PRIMA_VACACIONAL_CAPTURADA_, and anything else goes to
    ''' p_21_PRIMA_VACACIONAL_PROPORCIONAL_. When p_20A seeded the vacation days into 21 it also set
    ''' Capturado, so that case takes the captured routine.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim COLCON As CLS_COLLECTION_CONCEPTOS
        Dim mtrab As CLS_TRABAJADORc
        Dim mperi As CLS_PERIODO
        Dim mconc As CLS_CONCEPTO
        Dim manuales As CLS_COLLECTION_CONCEPTOS
        Try
            COLCON = mCONCEPTOS
            mtrab = mTRABAJADOR
            mperi = mPERIODO
            manuales = mCONCEPTOSANUALES
            '
            If COLCON.Item("21").Capturado = True Or COLCON.Item("21").Cap3 <> 0 Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(mtrab, mperi, COLCON, manuales)
                '
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mtrab, mperi, COLCON, manuales)

            End If
        Catch mi_error As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & mi_error.Message)
        End Try
p_21_PRIMA_VACACIONAL_FIN_:
    End Function

    ''' <summary>
    ''' Computes the proportional year-end bonus (30) and its exempt part. A captured 30 takes Cap1
    ''' or Cap2 as an amount. Otherwise, settlements other than "F09" accrue PrestacionAguinaldo
    ''' days over the days worked this calendar year less certain absences, while "F09" reads
    ''' AGUINALDO_DIF days from the factor table by completed years. The exemption cap is 30 daily
    ''' units less the exempt bonus already accumulated in the year (EX30 in mANUALES). The amount
    ''' is not added to PGR1 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim COLCON As CLS_COLLECTION_CONCEPTOS
        Dim mtrab As CLS_TRABAJADOR
        Dim mperi As CLS_PERIODO
        Dim mconc As CLS_CONCEPTO
        Dim fecha_ing As Date
        Dim diasTrabajados As Integer
        Dim diasAguinaldo As Integer
        Dim TPrestacion As Double
        Dim DProporcion As Double
        Dim AguinaldoProporcion As Double
        Dim t_tope As Double
        Dim mAUSENTISMOS As DataTable

        Dim sqlstr As String
        Dim fila As DataRow()
        Dim cuenta_faltas As Integer
        Try
            COLCON = mCONCEPTOS
            mtrab = mTRABAJADOR
            mperi = mPERIODO
            '
            If COLCON.Item("30").Capturado = True Then
                ' Here Cap1 is an amount, not a day count as it is in other concepts.
                If COLCON.Item("30").Cap1 <> 0 Then
                    COLCON.Item("30").Total = COLCON.Item("30").Cap1
                ElseIf COLCON.Item("30").Cap2 <> 0 Then
                    COLCON.Item("30").Total = COLCON.Item("30").Cap2
                Else
                    COLCON.Item("30").Total = 0
                End If
            Else
                If (mFINIQUITO.ClaveFiniquito.Trim <> "F09") Then
                    ' Counting starts on 1 January of the termination year, or on the hire date
                    ' if that is later.
                    fecha_ing = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                    If mFINIQUITO.FechaIngreso >= fecha_ing Then
                        fecha_ing = mFINIQUITO.FechaIngreso
                    End If
                    'Formar la consulta
                    mAUSENTISMOS = mtrab.GetAusentismos
                    If Not mAUSENTISMOS Is Nothing Then
                        ' DataTable.Select expects dates as #MM/dd/yyyy# literals, whatever the
                        ' machine's culture. Absences of type F, P, X and S inside the window are
                        ' counted one day per row. If the worker has no absence table,
                        ' cuenta_faltas stays at zero.
                        sqlstr = "(fecha_ausentismo>=#" + Format(fecha_ing, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") + "#)" + " AND (tipo_ausentismo IN ('F','P','X','S'))"
                        fila = mAUSENTISMOS.Select(sqlstr)
                        cuenta_faltas = fila.Length
                    End If
                    '
                    diasTrabajados = DateDiff(DateInterval.Day, fecha_ing, mFINIQUITO.FechaBaja) + 1
                    diasTrabajados = diasTrabajados - cuenta_faltas

                    TPrestacion = mtrab.PrestacionAguinaldo / 365
                    DProporcion = diasTrabajados
                    AguinaldoProporcion = TPrestacion * DProporcion * mtrab.SueldoDiario

                    ' Cap1 stores the fractional day count, while Total holds the amount.
                    COLCON.Item("30").Cap1 = TPrestacion * DProporcion
                    COLCON.Item("30").Total = AguinaldoProporcion
                ElseIf (mFINIQUITO.ClaveFiniquito.Trim = "F09") Then
                    Dim mANIOSLABORADOS As Integer
                    Dim dt1 As DataTable
                    Dim dr1 As DataRow

                    'Dias de aguinaldo Proporcional
                    'Dias en el ultimo año laborado
                    mANIOSLABORADOS = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    mANIOSLABORADOS = mANIOSLABORADOS \ 365
                    mANIOSLABORADOS = Convert.ToInt32(Decimal.Truncate(mANIOSLABORADOS))
                    mANIOSLABORADOS = IIf(mANIOSLABORADOS <= 0, 1, mANIOSLABORADOS)
                    '
                    Dim diasTrabajadosTOTAL As Integer
                    'Tomarlos de la tabla T707CalculoFactoresDif, concepto=1, categoria=2, año = {0}, sbc >  {1}
                    diasAguinaldo = 0
                    dt1 = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mANIOSLABORADOS)
                    If (Not dt1 Is Nothing) Then
                        dr1 = dt1.Rows(0)
                        ' diasAguinaldo is an Integer, so a fractional AGUINALDO_DIF is rounded to
                        ' whole days on assignment. A DBNull or a missing table gives zero.
                        diasAguinaldo = IIf(Not IsDBNull(dr1("AGUINALDO_DIF")), dr1("AGUINALDO_DIF"), 0)
                    End If

                    COLCON.Item("30").Cap1 = diasAguinaldo
                    COLCON.Item("30").Total = diasAguinaldo * mtrab.SueldoDiario
                End If
            End If

            ' The cap is 30 daily units of UMA_Diario or SalarioMinimoDf, reduced by the exempt
            ' bonus already accumulated in the year and floored at zero. Example: a base of 100
            ' gives 3000, and with 1000 already exempt, 2000 remain.
            t_tope = IIf(COLCON.Item("30").Exento_UMA = True, LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.UMA_Diario * 30, LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 30)
            t_tope -= mANUALES.Item("EX30").AcumuladoAnual
            t_tope = IIf(t_tope < 0, 0, t_tope)

            ' Continuing the example, a bonus of 2893.15 exceeds 2000, so 2000 is exempt and
            ' 893.15 is taxable. When the remaining cap is zero, only the last branch applies and
            ' the whole bonus is taxable.
            If COLCON.Item("30").Total > t_tope And t_tope > 0 Then
                COLCON.Item("EX30").Total = t_tope
                '
                COLCON.Item("30").Exento = t_tope
                COLCON.Item("30").Gravado = COLCON.Item("30").Total - COLCON.Item("30").Exento
            ElseIf COLCON.Item("30").Total <= t_tope And t_tope > 0 Then
                COLCON.Item("EX30").Total = COLCON.Item("30").Total
                '
                COLCON.Item("30").Exento = COLCON.Item("30").Total
                COLCON.Item("30").Gravado = COLCON.Item("30").Total - COLCON.Item("30").Exento
            ElseIf t_tope = 0 Then
                COLCON.Item("EX30").Total = 0

                COLCON.Item("30").Exento = 0
                COLCON.Item("30").Gravado = COLCON.Item("30").Total - COLCON.Item("30").Exento
            End If
        Catch mi_error As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & mi_error.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the indemnity (32). For settlement types other than "F05", a capture uses Cap1 days
    ''' times SueldoDiario, then Cap2 or Cap3 as amounts. Without a capture, the first nonzero
    ''' settlement field wins: AntiguedadMonto as an amount, IndemnizacionMeses as 30-day months,
    ''' then IndeminizacionDias, then AntiguedadDias. For "F05" the capture is ignored and the same
    ''' fields are priced with Cap3 as the daily rate. The exempt and taxable parts are left to
    ''' c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim Concepto As CLS_CONCEPTO
        Try

            Concepto = mCONCEPTOS.Item("32")
            '
            If Concepto.Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If Concepto.Cap1 <> 0 Then
                    Concepto.Total = Concepto.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf Concepto.Cap2 <> 0 Then
                    Concepto.Total = Concepto.Cap2
                ElseIf Concepto.Cap3 <> 0 Then
                    Concepto.Total = Concepto.Cap3
                Else
                    Concepto.Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Cap1 is worked back into days: an amount of 12000 at a daily wage of 400
                        ' shows 30 days.
                        Concepto.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        Concepto.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months count as 30 days: 3 months at a daily wage of 400 give a Cap1 of
                        ' 90 and a Total of 36000. If every field is zero, neither Cap1 nor Total
                        ' changes.
                        Concepto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        Concepto.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        Concepto.Cap1 = mFINIQUITO.IndeminizacionDias
                        Concepto.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        Concepto.Cap1 = mFINIQUITO.AntiguedadDias
                        Concepto.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' On the "F05" path Cap3 takes the place of the daily wage, so 3 months
                        ' with a Cap3 of 500 give a Cap1 of 90 and a Total of 45000.
                        Concepto.Cap1 = mFINIQUITO.AntiguedadMonto / Concepto.Cap3
                        Concepto.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        Concepto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        Concepto.Total = mFINIQUITO.IndemnizacionMeses * 30 * Concepto.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        Concepto.Cap1 = mFINIQUITO.IndeminizacionDias
                        Concepto.Total = mFINIQUITO.IndeminizacionDias * Concepto.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        Concepto.Cap1 = mFINIQUITO.AntiguedadDias
                        Concepto.Total = mFINIQUITO.AntiguedadDias * Concepto.Cap3
                    End If
                End If
            End If

        Catch mi_error As Exception
            MessageBox.Show("p_32_Indemnizacion : " & mi_error.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the 32A indemnity as a year count times days, fully taxable. A capture supplies the
    ''' years in Cap1 and the amount in Cap2. Otherwise the years are AntiguedadDias / 365, rounded
    ''' up to the next whole year when the fraction is 0.49 or more and kept fractional otherwise.
    ''' For settlement type "F03", or for a worker with 15 or more years of Antiguedad, Cap1 and
    ''' Total are recomputed from that year count, even over a captured value.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim COLCON As CLS_COLLECTION_CONCEPTOS
        Dim factor As Double
        Dim DiasArealizar As Double
        Try
            COLCON = mCONCEPTOS
            '
            factor = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
            '
            If mCONCEPTOS.Item("32A").Capturado = True Then
                DiasArealizar = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                DiasArealizar = mFINIQUITO.AntiguedadDias
                DiasArealizar = DiasArealizar / 365
                ' Example: 1640 days give 4.493 years; the fraction 0.493 reaches 0.49, so 5 years
                ' are used. 1600 days give 4.384 years, which is kept as it is.
                If (DiasArealizar - Convert.ToDouble(Decimal.Truncate(DiasArealizar))) >= 0.49 Then
                    DiasArealizar = Convert.ToDouble(Decimal.Add(Decimal.Truncate(DiasArealizar), 1))
                Else
                    DiasArealizar = mFINIQUITO.AntiguedadDias / 365
                End If
            End If
            '
            If DiasArealizar > 0 Then
                If (mFINIQUITO.ClaveFiniquito = "F03") Then
                    ' Cap1 becomes the year count times the worker's Antiguedad in days
                    ' (Antiguedad * 365), and Total prices those days at SueldoDiario. When both
                    ' conditions hold, the second block writes the same values again.
                    mCONCEPTOS.Item("32A").Cap1 = DiasArealizar * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
                If (mTRABAJADOR.Antiguedad >= 15) Then
                    mCONCEPTOS.Item("32A").Cap1 = DiasArealizar * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If
            ' Exento is always zero here, so the whole Total, captured or computed, is taxable.
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch mi_error As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & mi_error.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 32B takes Cap1 as its amount; otherwise Total is left untouched.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COLCON As CLS_COLLECTION_CONCEPTOS
        Try
            COLCON = mCONCEPTOS
            '
            If COLCON.Item("32B").Capturado = True Then _
                     COLCON.Item("32B").Total = COLCON.Item("32B").Cap1
            '
        Catch mi_error As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & mi_error.Message)
        End Try
p_32B_FIN:
    End Function

    ''' <summary>
    ''' Computes the seniority premium (33) with the daily base capped at twice UMA_Diario or
    ''' SalarioMinimoDf, chosen by the concept's AplicaUma flag. A capture uses Cap1 days at the
    ''' capped base, or Cap2 as an amount. Otherwise the premium is computed only for settlement
    ''' type "F03" or for workers with 15 or more years. It is the capped base times PrimaAntiguedad
    ''' days per year times the years, rounded with the 0.49 threshold. If neither condition holds,
    ''' Total does not change.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim COLCON As CLS_COLLECTION_CONCEPTOS
        Dim mtrab As CLS_TRABAJADORc
        Dim mperi As CLS_PERIODO
        Dim mconc As CLS_CONCEPTO
        Dim factor As Double
        Dim diasArealizar As Double
        Dim Anios As Double

        Try
            COLCON = mCONCEPTOS
            mtrab = mTRABAJADOR
            mperi = mPERIODO
            factor = IIf(COLCON.Item("33").AplicaUma = "SI", LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
            '
            If COLCON.Item("33").Capturado = True Then
                If COLCON.Item("33").Cap1 <> 0 Then
                    ' Example: a base of 100 caps the daily rate at 200, so a worker earning 400
                    ' gets 10 days * 200 = 2000 rather than 4000.
                    If mtrab.SueldoDiario > factor * 2 Then
                        COLCON.Item("33").Total = COLCON.Item("33").Cap1 * (factor * 2)
                    Else
                        COLCON.Item("33").Total = COLCON.Item("33").Cap1 * mtrab.SueldoDiario
                    End If
                ElseIf COLCON.Item("33").Cap2 <> 0 Then
                    COLCON.Item("33").Total = COLCON.Item("33").Cap2
                Else
                    COLCON.Item("33").Total = 0
                End If
            Else
                If (mFINIQUITO.ClaveFiniquito = "F03") Then
                    Anios = mFINIQUITO.Antiguedad
                    ' Unlike p_32A, a fraction below 0.49 is truncated: 7.6 years give 8 and 7.3
                    ' years give 7.
                    If (Anios - Convert.ToDouble(Decimal.Truncate(Anios))) >= 0.49 Then
                        Anios = Convert.ToDouble(Decimal.Add(Decimal.Truncate(Anios), 1))
                    Else
                        Anios = Convert.ToDouble(Decimal.Truncate(Anios))
                    End If
                    If mtrab.SueldoDiario > factor * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Example: a capped rate of 200, a PrimaAntiguedad of 12 and 8 years give
                        ' 200 * 12 * 8 = 19200. Cap1 shows PrimaAntiguedad, not the total days.
                        mCONCEPTOS.Item("33").Total = factor * 2 * mFINIQUITO.PrimaAntiguedad * Anios

                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mtrab.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Anios

                    End If
                End If
                ' This block repeats the "F03" computation for long-serving workers. It tests the
                ' worker's Antiguedad but rounds the settlement's Antiguedad, and when both
                ' conditions hold it writes the same values again.
                If (mtrab.Antiguedad >= 15) Then
                    Anios = mFINIQUITO.Antiguedad
                    If (Anios - Convert.ToDouble(Decimal.Truncate(Anios))) >= 0.49 Then
                        Anios = Convert.ToDouble(Decimal.Add(Decimal.Truncate(Anios), 1))
                    Else
                        Anios = Convert.ToDouble(Decimal.Truncate(Anios))
                    End If
                    If mtrab.SueldoDiario > factor * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = factor * 2 * mFINIQUITO.PrimaAntiguedad * Anios

                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mtrab.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Anios

                    End If
                End If
            End If
        Catch mi_error As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & mi_error.Message)
        End Try
p_33_FIN:
    End Function

    ''' <summary>
    ''' Finalises the settlement punctuality bonus (40B). A capture takes Cap1 as the amount;
    ''' otherwise whatever Total already holds is kept. Either way the amount is added to PGR1 and
    ''' marked fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ''
        '' PREMIO PUNTUALIDAD
        ''
        Dim COLCON As CLS_COLLECTION_CONCEPTOS
        Dim mtrab As CLS_TRABAJADORc
        Dim mperi As CLS_PERIODO
        Dim mconc As CLS_CONCEPTO
        Dim sqlSTR As String
        Dim fila As DataRow()
        Dim tope_acumulado As Double
        Dim tope_maximo As Double
        Dim t_tope As Double
        '
        Try
            COLCON = mCONCEPTOS
            mtrab = mTRABAJADOR
            '
            If COLCON.Item("40B").Capturado = True Then
                COLCON.Item("40B").Total = COLCON.Item("40B").Cap1
            End If
            ' The addition to PGR1 happens even without a capture, so a Total left by an earlier
            ' routine is counted as taxable here.
            COLCON.Item("PGR1").Total += COLCON.Item("40B").Total
            COLCON.Item("40B").Exento = 0
            COLCON.Item("40B").Gravado = COLCON.Item("40B").Total - COLCON.Item("40B").Exento
        Catch mi_error As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & mi_error.Message)
        End Try
p_40B_FIN:
    End Function

    ''' <summary>
    ''' The settlement attendance bonus (41A) prefers the Cap2 amount over Cap1, and a captured
    ''' amount is copied to 53E. The Total, captured or not, is added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim COLCON As CLS_COLLECTION_CONCEPTOS
        Dim mtrab As CLS_TRABAJADORc
        Dim mperi As CLS_PERIODO
        Dim mconc As CLS_CONCEPTO
        Try
            COLCON = mCONCEPTOS
            mtrab = mTRABAJADOR
            '
            If COLCON.Item("41A").Capturado = True Then
                If COLCON.Item("41A").Cap2 <> 0 Then
                    COLCON.Item("41A").Total = COLCON.Item("41A").Cap2
                Else
                    COLCON.Item("41A").Total = COLCON.Item("41A").Cap1
                End If
                COLCON.Item("53E").Total = COLCON.Item("41A").Total
            End If
            '
            COLCON.Item("PGR1").Total += COLCON.Item("41A").Total
            COLCON.Item("41A").Exento = 0
            COLCON.Item("41A").Gravado = COLCON.Item("41A").Total - COLCON.Item("41A").Exento

        Catch mi_error As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & mi_error.Message)
        End Try
p_41A_FIN:
    End Function

    ''' <summary>
    ''' The 41C attendance bonus is Cap1 days times SueldoDiario. A captured value is mirrored into
    ''' 40B with zero exempt, but 40B is not added to PGR1 here, while 41C itself is.
    ''' ProcesarCalculoFiniquito runs this after p_40B, so the mirrored 40B value is not part of the
    ''' PGR1 addition made there.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ''
        '' Premio asistencia
        ''
        Dim COLCON As CLS_COLLECTION_CONCEPTOS
        Dim mtrab As CLS_TRABAJADORc
        Dim mperi As CLS_PERIODO
        Dim mconc As CLS_CONCEPTO
        '        
        Try
            COLCON = mCONCEPTOS
            mtrab = mTRABAJADOR
            '
            If COLCON.Item("41C").Capturado = True Then
                COLCON.Item("41C").Total = COLCON.Item("41C").Cap1 * mtrab.SueldoDiario
                COLCON.Item("40B").Total = COLCON.Item("41C").Total
                COLCON.Item("40B").Exento = 0
                COLCON.Item("40B").Gravado = COLCON.Item("40B").Total - COLCON.Item("40B").Exento

            End If
            COLCON.Item("PGR1").Total += COLCON.Item("41C").Total
            COLCON.Item("41C").Exento = 0
            COLCON.Item("41C").Gravado = COLCON.Item("41C").Total - COLCON.Item("41C").Exento
        Catch mi_error As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & mi_error.Message)
        End Try
p_41C_FIN:
    End Function

    ''' <summary>
    ''' Liquidates the worker's savings fund (44) as fully exempt. A capture takes the first nonzero
    ''' of Cap1, Cap2 and Cap3; otherwise the amount is the saldo 54 balance plus the current
    ''' period's concept 42. EX44 is assigned here and p_44A adds to it, so this routine must run
    ''' before p_44A or the company part would be overwritten.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mconc As CLS_CONCEPTO = mCONCEPTOS.Item("44")
            If mconc.Capturado = True Then
                If mconc.Cap1 <> 0 Then
                    mconc.Total = mconc.Cap1
                ElseIf mconc.Cap2 <> 0 Then
                    mconc.Total = mconc.Cap2
                ElseIf mconc.Cap3 <> 0 Then
                    mconc.Total = mconc.Cap3
                Else
                    mconc.Total = 0
                End If
                mconc.Exento = mconc.Total
                mCONCEPTOS.Item("EX44").Total = mconc.Exento
            Else
                If Not mSALDOS.Item("54") Is Nothing Then
                    ' Without saldo 54, Total and Exento are not reset, so concept 42 is added to
                    ' whatever they already held.
                    mconc.Total = mSALDOS.Item("54").Saldo
                    mconc.Exento = mSALDOS.Item("54").Saldo
                End If
                mconc.Total += mCONCEPTOS.Item("42").Total
                mconc.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total = mconc.Exento
            End If
        Catch err As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the same rule to the company part (44A), drawing on saldo 54A. EX44 is increased
    ''' rather than set, so after p_44 and this routine it holds the exempt total of both parts.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '
        Try
            Dim mconc As CLS_CONCEPTO
            mconc = mCONCEPTOS.Item("44A")
            If (mconc.Capturado = True) Then
                If (mconc.Cap1 <> 0) Then
                    mconc.Total = mconc.Cap1
                ElseIf (mconc.Cap2 <> 0) Then
                    mconc.Total = mconc.Cap2
                ElseIf (mconc.Cap3 <> 0) Then
                    mconc.Total = mconc.Cap3
                Else
                    mconc.Total = 0
                End If
                mconc.Exento = mconc.Total
                mCONCEPTOS.Item("EX44").Total += mconc.Exento
            Else
                If (Not mSALDOS.Item("54A") Is Nothing) Then
                    mconc.Total = mSALDOS.Item("54A").Saldo
                    mconc.Exento = mSALDOS.Item("54A").Saldo
                End If
                mconc.Total += mCONCEPTOS.Item("42").Total
                mconc.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total += mconc.Exento
            End If
        Catch err As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes grocery vouchers (45) and mirrors them into 49 with an exempt split. The day count
    ''' is DNOM when nonzero, else DVIG, plus SEPD and DPEND. A capture takes Cap1 as the amount and
    ''' makes it fully exempt. Otherwise the amount is SueldoDiario times days times ValesDespensaSp
    ''' or ValesDespensaCp, exempt up to one daily unit of UMA_Diario or SalarioMinimoDf per day.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '
        'VALES
        'YA MODIFICADO
        '
        Dim mtrab As CLS_TRABAJADORc
        Dim COLCON As CLS_COLLECTION_CONCEPTOS
        Dim mperi As CLS_PERIODO
        Dim manua As CLS_COLLECTION_CONCEPTOS

        '
        Dim DiasTrab As Integer
        '
        Dim t_valor As Double
        Dim factor As Double
        Dim tope_valor As Double
        Dim t_tope As Double
        '
        Dim valor_concepto As Double
        Dim importe As Double
        '
        Dim DiasVig As Integer
        Dim Noms As Integer
        '
        ' Variables para calcular vigentes que están en el mes anterior pero la nomina pertenece al mes actual.
        ' Comparo con mes anterior todo el mes actual, cuando quieres hacerlo por partes es menester que el trabajador checador no tenga WorkFlex
        ' porque lo identifico como empleado de oficina. Seleccionalo como Adminstrativo.
        Dim mesAnt As Double
        Dim mesAct As Double
        'FIN
        '
        Try
            mtrab = mTRABAJADOR
            COLCON = mCONCEPTOS
            '
            mperi = mPERIODO
            manua = mANUALES
            mesAnt = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mtrab.Clave.Trim, mperi.Ejercicio, mperi.MesAcumula)
            mesAct = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mtrab.Clave.Trim, mperi.Ejercicio, mperi.MesAcumula)
            mesAnt += mesAct

            ' If DVIG and DNOM are both zero, DiasTrab stays at zero before SEPD and DPEND are
            ' added. DiasTrab is an Integer, so fractional day totals are rounded on assignment.
            If COLCON.Item("DVIG").Total <> 0 And COLCON.Item("DNOM").Total = 0 Then
                DiasTrab = COLCON.Item("DVIG").Total

            ElseIf COLCON.Item("DVIG").Total = 0 And COLCON.Item("DNOM").Total <> 0 Then
                DiasTrab = COLCON.Item("DNOM").Total
            ElseIf COLCON.Item("DVIG").Total <> 0 And COLCON.Item("DNOM").Total <> 0 Then
                DiasTrab = COLCON.Item("DNOM").Total

            End If
            DiasTrab = DiasTrab + COLCON.Item("SEPD").Total + COLCON.Item("DPEND").Total
            '
            factor = IIf(COLCON.Item("45").Exento_UMA = True, LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
            tope_valor = factor * 30
            ' factor * 30 / 30 reduces to one factor per day: a base of 100 and 15 days give a cap
            ' of 1500.
            t_tope = tope_valor / 30 * DiasTrab

            importe = 0
            COLCON.Item("45").Total = importe
            If COLCON.Item("45").Capturado = True Then
                importe = COLCON.Item("45").Cap1
                COLCON.Item("45").Total = importe
                COLCON.Item("49").Total = COLCON.Item("45").Total
                COLCON.Item("EX49").Total = importe
                COLCON.Item("49").Exento = importe
                COLCON.Item("49").Gravado = COLCON.Item("49").Total - COLCON.Item("49").Exento
            Else
                '
                If Mid(mtrab.TipoTrabajador.Trim, 1, 1) = "S" Then
                    ' Worker types whose trimmed code starts with "S" use ValesDespensaSp; all
                    ' other types use ValesDespensaCp.
                    valor_concepto = LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.ValesDespensaSp
                Else
                    valor_concepto = LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.ValesDespensaCp
                End If
                ' Example: a daily wage of 400, 15 days and a rate of 0.1 give 600, below the 1500
                ' cap, so all of it is exempt in 49. Concept 45 keeps only the Total; the split
                ' lives on 49 and EX49.
                importe = mtrab.SueldoDiario * DiasTrab * valor_concepto
                COLCON.Item("45").Total = importe
                Dim ExcedentePorFali As Double
                ExcedentePorFali = IIf(COLCON.Item("45").Total <= t_tope, COLCON.Item("45").Total, t_tope)
                COLCON.Item("49").Total = COLCON.Item("45").Total
                COLCON.Item("EX49").Total = ExcedentePorFali
                COLCON.Item("49").Exento = ExcedentePorFali
                COLCON.Item("49").Gravado = COLCON.Item("49").Total - COLCON.Item("49").Exento
            End If

        Catch mi_error As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mtrab.Clave.Trim & "): " & mi_error.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the voucher complement (45A), fully taxable and added to PGR1. Total is reset
    ''' first, so a non-captured 45A ends at zero. A captured Cap2 is taken as the amount.
    ''' Otherwise, only for company "005" at month end in sucursal "005" or "012", Cap1 is prorated
    ''' over the adjusted vigent days D_Vig_Ld and then capped at 30 rounded daily units.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ''
        ''
        Dim COLCON As CLS_COLLECTION_CONCEPTOS
        Dim mtrab As CLS_TRABAJADORc
        Dim mperi As CLS_PERIODO
        Dim mconc As CLS_CONCEPTO
        Dim manua As CLS_COLLECTION_CONCEPTOS
        Dim DiasNomDiferencia As Double
        '
        Dim D_Vig_Ld As Double
        '
        Dim DiasMes As Integer
        Dim importe As Double
        Dim Importe_sin_tope As Double
        Dim factor As Double
        Dim t_tope As Double
        Dim t_unidad As Double
        '
        Try
            COLCON = mCONCEPTOS
            mtrab = mTRABAJADOR
            manua = mANUALES
            mperi = mPERIODO
            '
            COLCON.Item("45A").Total = 0
            mtrab.LoadKardexBasico()
            ' DiasMes is the number of calendar days in the month of the period's start date, used
            ' to prorate workers outside category "C".
            DiasMes = DateTime.DaysInMonth(Year(mperi.FechaInicial), Month(mperi.FechaInicial))
            ' D_Vig_Ld adds vigent, vacation, seventh-day and pending days, subtracts absences and
            ' adds DIASO, all from this calculation's concepts. D_Vig_Ac builds the same sum from
            ' the month's accumulations.
            D_Vig_Ld = COLCON.Item("DVIG").Total + COLCON.Item("DVAC").Total + COLCON.Item("SEPD").Total + COLCON.Item("DPEND").Total
            D_Vig_Ld = D_Vig_Ld - COLCON.Item("DAUS").Total
            D_Vig_Ld = D_Vig_Ld + COLCON.Item("DIASO").Total

            Dim D_Vig_Ac As Double = manua.Item("DVIG").AcumuladoMensual + manua.Item("DVAC").AcumuladoMensual + manua.Item("SEPD").AcumuladoMensual + manua.Item("DPEND").AcumuladoMensual
            D_Vig_Ac = D_Vig_Ac - manua.Item("DAUS").AcumuladoMensual
            D_Vig_Ac = D_Vig_Ac + manua.Item("DIASO").AcumuladoMensual
            DiasNomDiferencia = D_Vig_Ld + D_Vig_Ac
            '
            factor = IIf(COLCON.Item("45A").AplicaUma = "SI", LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
            ' The cap is 30 daily units, rounded to a whole amount with Math.Round's default
            ' to-even rule, so a cap of exactly 3004.5 becomes 3004.
            t_tope = factor * 30
            '
            t_tope = Round(t_tope, 0)
            '
            If COLCON.Item("45A").Capturado = True Then
                If COLCON.Item("45A").Cap2 <> 0 Then
                    COLCON.Item("45A").Total = COLCON.Item("45A").Cap2
                Else
                    '###
                    If (mtrab.ClaveCompania.Trim = "005" And mperi.IsMesFin And mtrab.ClaveSucursal.Trim = "005") Then
                        If (mtrab.CategoriaFactor.Trim = "C") Then
                            ' Category "C" workers are prorated over a fixed 30-day month, and
                            ' others over the calendar days of the period's starting month.
                            ' Example: a Cap1 of 900 and 10 days give 300 for "C", and 900 / 31 *
                            ' 10 ≈ 290.32 otherwise in a 31-day month.
                            COLCON.Item("45A").Total = COLCON.Item("45A").Cap1 / 30 * D_Vig_Ld
                        Else
                            COLCON.Item("45A").Total = COLCON.Item("45A").Cap1 / DiasMes * D_Vig_Ld
                        End If
                    End If
                    If (mtrab.ClaveCompania.Trim = "005" And mperi.IsMesFin And mtrab.ClaveSucursal.Trim = "012") Then
                        If (mtrab.CategoriaFactor.Trim = "C") Then
                            COLCON.Item("45A").Total = COLCON.Item("45A").Cap1 / 30 * D_Vig_Ld
                        Else
                            COLCON.Item("45A").Total = COLCON.Item("45A").Cap1 / DiasMes * D_Vig_Ld
                        End If
                    End If
                    '###
                    '
                    If COLCON.Item("45A").Total > t_tope Then
                        ' A Cap2 amount skips this cap and is taken as entered.
                        COLCON.Item("45A").Total = t_tope
                    End If
                    '
                End If
            End If
            '
            COLCON.Item("PGR1").Total += COLCON.Item("45A").Total
            COLCON.Item("45A").Exento = 0
            COLCON.Item("45A").Gravado = COLCON.Item("45A").Total - COLCON.Item("45A").Exento

        Catch mi_error As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & mi_error.Message)
        End Try
p_45A_FIN:

    End Function

    ''' <summary>
    ''' Liquidates the savings bank (49Y). A capture takes the first nonzero Cap value; otherwise
    ''' the balance of saldo 64 is used if present. No exempt or taxable split is set here, and with
    ''' neither a capture nor saldo 64 the Total is left as it was.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mconc As CLS_CONCEPTO
        Dim COLCON As CLS_COLLECTION_CONCEPTOS
        Try
            mconc = mCONCEPTOS.Item("49Y")
            COLCON = mCONCEPTOS
            If mconc.Capturado = True Then
                If mconc.Cap1 <> 0 Then
                    mconc.Total = mconc.Cap1
                ElseIf mconc.Cap2 <> 0 Then
                    mconc.Total = mconc.Cap2
                ElseIf mconc.Cap3 <> 0 Then
                    mconc.Total = mconc.Cap3
                Else
                    mconc.Total = 0
                End If
            Else
                If Not mSALDOS.Item("64") Is Nothing Then
                    mconc.Total = mSALDOS.Item("64").Saldo
                End If
            End If
        Catch mi_error As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & mi_error.Message)
        End Try
p_49Y_FIN:
    End Function

    ''' <summary>
    ''' Savings bank interest (49Z) comes only from a capture; otherwise Total is left as it was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mconc As CLS_CONCEPTO
        Dim COLCON As CLS_COLLECTION_CONCEPTOS
        Try
            mconc = mCONCEPTOS.Item("49Z")
            COLCON = mCONCEPTOS
            If mconc.Capturado = True Then
                If mconc.Cap1 <> 0 Then
                    mconc.Total = mconc.Cap1
                ElseIf mconc.Cap2 <> 0 Then
                    mconc.Total = mconc.Cap2
                ElseIf mconc.Cap3 <> 0 Then
                    mconc.Total = mconc.Cap3
                Else
                    mconc.Total = 0
                End If
            End If
        Catch mi_error As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & mi_error.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the settlement income tax to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC with the
    ''' settlement's AplicaPagoSubs flag. ProcesarCalculoFiniquito calls it after the perception and
    ''' taxable totals.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        'PARA SUELDOS EN FINIQUITOS
        'NO TOMA EL IMPORTE QUE TIENE CAPTURADO EL TRABAJADOR
        'El tratamiento del Sueldo del trabajador después del día 15 es el 
        'Sueldo diferencial
        Try
            '
            'Se modifica para activar el pago subsidio si asi se desea '******************************
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch mi_error As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & mi_error.Message)
        End Try
    End Function

    ''' <summary>
    ''' The voucher deduction (53) is a captured Cap1 or, otherwise, the voucher perception 45
    ''' floored at zero, so p_45_ValesDespensa_FIN must run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim COLCON As CLS_COLLECTION_CONCEPTOS
            COLCON = mCONCEPTOS
            '
            If COLCON.Item("53").Capturado = True Then
                COLCON.Item("53").Total = COLCON.Item("53").Cap1
            Else
                If COLCON.Item("45").Total < 0 Then
                    COLCON.Item("53").Total = 0
                Else
                    COLCON.Item("53").Total = COLCON.Item("45").Total
                End If
            End If
        Catch mi_error As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & mi_error.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the savings fund to the worker (54B). A capture takes the first nonzero Cap value.
    ''' Otherwise, and only when saldo 54 exists, the amount is saldo 54 plus twice the period's
    ''' concept 42, less the 54B already returned this year, plus saldo 54A if present. Example:
    ''' 5000 + 2 * 200 - 300 + 4000 = 9100.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim DevConc As Double = mANUALES.Item("54B").AcumuladoAnual
            '
            Dim mconc As CLS_CONCEPTO = mCONCEPTOS.Item("54B")
            Dim COLCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            '
            If mconc.Capturado = True Then
                If mconc.Cap1 <> 0 Then
                    mconc.Total = mconc.Cap1
                ElseIf mconc.Cap2 <> 0 Then
                    mconc.Total = mconc.Cap2
                ElseIf mconc.Cap3 <> 0 Then
                    mconc.Total = mconc.Cap3
                Else
                    mconc.Total = 0
                End If
            Else
                If Not mSALDOS.Item("54") Is Nothing Then
                    'PARA DEV FONACOT POR CAMBIO DE CONDICIONES DE DESCUENTO******************************
                    mconc.Total = mSALDOS.Item("54").Saldo + COLCON.Item("42").Total * 2 - DevConc
                    If Not mSALDOS.Item("54A") Is Nothing Then mconc.Total += mSALDOS.Item("54A").Saldo
                End If
            End If
        Catch mi_error As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & mi_error.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes union dues (58) after resetting Total to zero. A capture takes Cap1; otherwise
    ''' nothing is charged when DVIG is zero. With vigent days, the flat CuotaSindicalMonto applies
    ''' to category "S" workers with a nonzero amount outside companies "001" to "004", "006", "009"
    ''' and "012", and to any company "005" worker outside sucursal "005". Other category "S"
    ''' workers pay 3% of the daily wage per payroll day in "003", and follow the rule below in
    ''' "009".
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim totIngreso As Double
            Dim totDes As Double
            Dim tempSAR As Double
            Dim factor As Double
            Dim tope As Double
            '
            Dim COLCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mperi As CLS_PERIODO = mPERIODO
            Dim mtrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim manua As CLS_COLLECTION_CONCEPTOS = mANUALES
            '
            factor = IIf(COLCON.Item("58").AplicaUma = "SI", LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
            '


            COLCON.Item("58").Total = 0
            If COLCON.Item("58").Capturado = True Then
                COLCON.Item("58").Total = COLCON.Item("58").Cap1
            Else
                If COLCON.Item("DVIG").Total <> 0 Then
                    If ((mtrab.CategoriaFactor.Trim = "S") And LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.CuotaSindicalMonto <> 0 And _
                        (mtrab.ClaveCompania.Trim <> "001" And mtrab.ClaveCompania.Trim <> "002" And
                        mtrab.ClaveCompania.Trim <> "003" And mtrab.ClaveCompania.Trim <> "004" And
                        mtrab.ClaveCompania.Trim <> "006" And mtrab.ClaveCompania.Trim <> "012" And mtrab.ClaveCompania.Trim <> "009")) Or (mtrab.ClaveCompania.Trim = "005" And mtrab.ClaveSucursal.Trim <> "005") Then
                        COLCON.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        If (mtrab.CategoriaFactor.Trim = "S") Then
                            If mtrab.ClaveCompania.Trim = "003" Then
                                ' Example: a daily wage of 400 and 15 payroll days give 400 * 0.03
                                ' * 15 = 180.
                                COLCON.Item("58").Total = mtrab.SueldoDiario * 0.03 * COLCON.Item("DNOM").Total
                            End If
                            'COMPAÑIA: 009, SUCURSAL 005 MATRIZ
                            '
                            If mtrab.ClaveCompania.Trim = "009" And COLCON.Item("DNOM").Total > 0 Then
                                ' Company "009" is charged twice the amount less the dues (58)
                                ' already charged this month. Example: amount 50 and 30 accumulated
                                ' give 70.
                                COLCON.Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - manua.Item("58").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End If
        Catch error_ As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & error_.Message)
        End Try


    End Function

    ''' <summary>
    ''' Charges life insurance (58A) to category "S" workers of companies "009" and "012" with at
    ''' least one payroll day. A capture takes Cap1; otherwise the charge tops the month up to a
    ''' fixed 69. Example: 20 already charged this month gives 49, while 69 or more leaves Total
    ''' unchanged.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim COLCON As CLS_COLLECTION_CONCEPTOS
            Dim manua As CLS_COLLECTION_CONCEPTOS
            Dim mperi As CLS_PERIODO
            Dim mtrab As CLS_TRABAJADORc
            '
            COLCON = mCONCEPTOS
            manua = mANUALES
            mperi = mPERIODO
            mtrab = mTRABAJADOR
            '
            If mtrab.ClaveCompania.Trim = "009" Or mtrab.ClaveCompania.Trim = "012" Then
                If (mtrab.CategoriaFactor.Trim = "S" And COLCON.Item("DNOM").Total >= 1) Then
                    If COLCON.Item("58A").Capturado = True Then
                        COLCON.Item("58A").Total = COLCON.Item("58A").Cap1
                    Else
                        If manua.Item("58A").AcumuladoMensual < 69 Then
                            COLCON.Item("58A").Total = 69 - manua.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch mi_error As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & mi_error.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same top-up rule to 58B with a fixed monthly amount of 5: 2 already charged this
    ''' month give 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim COLCON As CLS_COLLECTION_CONCEPTOS
            Dim manua As CLS_COLLECTION_CONCEPTOS
            Dim mperi As CLS_PERIODO
            Dim mtrab As CLS_TRABAJADORc
            '
            COLCON = mCONCEPTOS
            manua = mANUALES
            mperi = mPERIODO
            mtrab = mTRABAJADOR
            '
            If mtrab.ClaveCompania.Trim = "009" Or mtrab.ClaveCompania.Trim = "012" Then
                If (mtrab.CategoriaFactor.Trim = "S" And COLCON.Item("DNOM").Total >= 1) Then
                    If COLCON.Item("58B").Capturado = True Then
                        COLCON.Item("58B").Total = COLCON.Item("58B").Cap1
                    Else
                        If manua.Item("58B").AcumuladoMensual < 5 Then
                            COLCON.Item("58B").Total = 5 - manua.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch mi_error As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & mi_error.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges the housing insurance (66) only when concept 56 has a nonzero Total; otherwise Total
    ''' is zeroed. A capture takes the first nonzero Cap value. Without one, the charge tops the
    ''' bimester up to gPARAMS02.PolizaSeguroInfonavit, or is zero once that amount is reached.
    ''' Example: a policy of 15 with 6 already charged gives 9.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ''
        ''
        Try
            '
            Dim mtrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim COLCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim manua As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mperi As CLS_PERIODO = mPERIODO
            '
            If Not COLCON.Item("56").Total = 0 Then
                If COLCON.Item("66").Capturado = True Then
                    If COLCON.Item("66").Cap1 <> 0 Then
                        COLCON.Item("66").Total = COLCON.Item("66").Cap1
                    ElseIf COLCON.Item("66").Cap2 <> 0 Then
                        COLCON.Item("66").Total = COLCON.Item("66").Cap2
                    ElseIf COLCON.Item("66").Cap3 <> 0 Then
                        COLCON.Item("66").Total = COLCON.Item("66").Cap3
                    Else
                        COLCON.Item("66").Total = COLCON.Item("66").Cap1
                    End If
                Else
                    If manua.Item("66").AcumuladoBimestral < LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit Then
                        COLCON.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - manua.Item("66").AcumuladoBimestral
                    Else
                        COLCON.Item("66").Total = 0
                    End If

                End If
            Else
                COLCON.Item("66").Total = 0
            End If
        Catch mi_error As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & mi_error.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured overdraft (99) takes Cap1; otherwise Total is left as it was.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '
        Dim COLCON As CLS_COLLECTION_CONCEPTOS
        Dim mtrab As CLS_TRABAJADORc
        Dim mperi As CLS_PERIODO
        '
        Try
            COLCON = mCONCEPTOS
            mtrab = mTRABAJADOR
            mperi = mPERIODO
            '
            If COLCON.Item("99").Capturado = True Then _
                COLCON.Item("99").Total = COLCON.Item("99").Cap1
            '
        Catch mi_error As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & mi_error.Message)
        End Try
    End Function
    'MODIFICADO PARA CALCULOS
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '
        Dim COLCON As CLS_COLLECTION_CONCEPTOS
        ' Counts incapacity days (DINCAP). A capture takes Cap1. Otherwise, rows of type "I" in
        ' the worker's absence table are counted inside the cut-off window (when
        ' TipoCorteIncapacidades is "A") or the payroll window. Counting starts at FechaUltimoMov
        ' when that date falls inside the window. Without an absence table the count is zero.
        Dim mtrab As CLS_TRABAJADORc
        Dim mperi As CLS_PERIODO
        '
        Dim DiasIncap As Integer
        Dim DiasIncapMaternidad As Integer
        Dim CapDIAS As Integer
        'Finiquitos
        Dim mAUSENTISMOS As DataTable
        Dim sqlstr As String
        Dim fila As DataRow()
        Try
            mtrab = mTRABAJADOR
            COLCON = mCONCEPTOS
            mperi = mPERIODO
            '
            DiasIncap = 0
            DiasIncapMaternidad = 0
            '
            If COLCON.Item("DINCAP").Capturado = True Then
                COLCON.Item("DINCAP").Total = COLCON.Item("DINCAP").Cap1
            Else
                'Buscar los Dias Entre las fechas de periodo en la tabla de ausentismos del trabajador
                Dim fechaini As DateTime
                Dim fechafin As DateTime
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    fechaini = mperi.FechaCorteInicial
                    fechafin = mperi.FechaCorteFinal
                Else
                    fechaini = mperi.FechaInicial
                    fechafin = mperi.FechaFinal
                End If
                'Verifica los dias faltas para finiquitos porque se incluyen faltas por vacaciones
                If (mtrab.FechaUltimoMov >= fechaini And mtrab.FechaUltimoMov <= fechafin) Then fechaini = mtrab.FechaUltimoMov
                mAUSENTISMOS = mtrab.GetAusentismos
                If Not mAUSENTISMOS Is Nothing Then
                    ' Each row counts as one day, and both date bounds are inclusive.
                    sqlstr = "(fecha_ausentismo>=#" + Format(fechaini, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(fechafin, "MM/dd/yyyy") + "#)" + " AND (tipo_ausentismo IN ('I'))"
                    fila = mAUSENTISMOS.Select(sqlstr)
                    DiasIncap = fila.Length
                End If
                COLCON.Item("DINCAP").Total = DiasIncap
            End If

        Catch mi_error As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & mi_error.Message)
        End Try
        '
c_DIASI_DiasIncapacidadEG_FIN:
    End Function
    ''' <summary>
    ''' Counts unjustified absences (DIASF). A capture takes Cap1. Otherwise, only when PagoVigencia
    ''' is "NO", the count is the number of rows for the worker key in the global gdtFALTAS table,
    ''' limited to 6 for payroll type "1". When PagoVigencia has any other value and nothing is
    ''' captured, DIASF is not touched.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '
        Dim COLCON As CLS_COLLECTION_CONCEPTOS
        Dim mtrab As CLS_TRABAJADORc
        Dim mperi As CLS_PERIODO
        Dim DiasFaltas As Integer = 0
        '
        Try
            mtrab = mTRABAJADOR
            COLCON = mCONCEPTOS
            mperi = mPERIODO
            '
            If COLCON.Item("DIASF").Capturado = True Then
                COLCON.Item("DIASF").Total = COLCON.Item("DIASF").Cap1
            Else
                'Buscar los Dias Entre las fechas de periodo en la tabla de ausentismos del trabajador
                'MODIFICADO BUSCANDO EN FALTAS
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim sqlstr As String
                    Dim fila As DataRow()
                    Dim fechaini As DateTime
                    Dim fechafin As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fechaini = mperi.FechaCorteInicial
                        fechafin = mperi.FechaCorteFinal
                    Else
                        fechaini = mperi.FechaInicial
                        fechafin = mperi.FechaFinal
                    End If
                    'Verifica los dias faltas para finiquitos porque se incluyen faltas por vacaciones
                    If (mtrab.FechaUltimoMov >= fechaini And mtrab.FechaUltimoMov <= fechafin) Then fechaini = mtrab.FechaUltimoMov
                    '
                    sqlstr = "(cve146='" + mtrab.Clave.Trim + "')"
                    ' The filter matches on the worker key only, so the count covers every row
                    ' that gdtFALTAS holds for that worker.
                    fila = gdtFALTAS.Select(sqlstr)
                    DiasFaltas = fila.Length
                    'TEMPORAL
                    If mtrab.ClaveTipoNomina.Trim = "1" And DiasFaltas > 6 Then DiasFaltas = 6
                    COLCON.Item("DIASF").Cap1 = DiasFaltas
                    COLCON.Item("DIASF").Total = DiasFaltas
                End If

            End If


        Catch mi_error As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & mi_error.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets vigent days (DVIG) net of vacation days, so DVAC must already be set. A nonzero Cap1 or
    ''' a capture wins. Otherwise, when PagoConfianza is on, a worker type other than "SA" in a
    ''' month-end period of 15 or more days who worked more than 15 days is limited to 15; every
    ''' other case uses DiasTrabajados. Example: 16 days worked and 3 vacation days at month end
    ''' give 15 - 3 = 12. Negative results are clamped to zero.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '
        'VIGENTE
        Dim COLCON As CLS_COLLECTION_CONCEPTOS
        Dim mtrab As CLS_TRABAJADORc
        Dim mperi As CLS_PERIODO
        Dim DiasVig As Integer = 0
        Try
            'SE DEFINE QUE NO CREO ESTABA BIEN MULTIPLICANDO POR EL SUELDO
            mtrab = mTRABAJADOR
            mperi = mPERIODO
            COLCON = mCONCEPTOS
            If COLCON.Item("DVIG").Cap1 <> 0 Or COLCON.Item("DVIG").Capturado = True Then
                COLCON.Item("DVIG").Total = COLCON.Item("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then
                    If mtrab.TipoTrabajador.Trim <> "SA" And mperi.IsMesFin Then
                        If mperi.Dias >= 15 And mtrab.DiasTrabajados > 15 Then
                            COLCON.Item("DVIG").Total = 15 - COLCON.Item("DVAC").Total
                        Else
                            COLCON.Item("DVIG").Total = mtrab.DiasTrabajados - COLCON.Item("DVAC").Total

                        End If
                    Else
                        COLCON.Item("DVIG").Total = mtrab.DiasTrabajados - COLCON.Item("DVAC").Total
                    End If
                Else
                    COLCON.Item("DVIG").Total = mtrab.DiasTrabajados - COLCON.Item("DVAC").Total
                End If

            End If
            If COLCON.Item("DVIG").Total < 0 Then COLCON.Item("DVIG").Total = 0
        Catch mi_error As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mtrab.Clave.Trim & "): " & mi_error.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE inside the cut-off window into DAUS,
    ''' subtracts them from DVIG and clamps DVIG at zero. DVIG is reduced in place, so this must run
    ''' after DVIG is set and only once per calculation: a DVIG of 15 with 3 absences gives 12.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim COLCON As CLS_COLLECTION_CONCEPTOS
        Dim mtrab As CLS_TRABAJADORc
        Dim mperi As CLS_PERIODO
        Try
            mtrab = mTRABAJADOR
            COLCON = mCONCEPTOS

            mperi = mPERIODO
            Dim DiasAus As Integer

            Dim REEJ As Integer
            Dim REEJA As Integer

            REEJ = CInt(mperi.FechaCorteFinal.Month.ToString) - 1
            REEJA = CInt(mperi.FechaCorteFinal.Year.ToString)

            If REEJ <= 0 Then
                REEJ = 12
                REEJA = REEJA - 1
            End If

            Dim DateINICIO_RANGO As Date = "23" & "/" & REEJ & "/" & REEJA
            Dim DateFIN_RANGO As Date = "22" & "/" & mperi.FechaCorteFinal.Month.ToString & "/" & mperi.FechaCorteFinal.Year.ToString
            Dim mAUSENTISMOS As DataTable
            Dim sqlstr As String
            Dim fila As DataRow()
            Dim cuenta_faltas As Integer
            mAUSENTISMOS = mtrab.GetAusentismos
            If Not mAUSENTISMOS Is Nothing Then
                'CONSULTA COMPARANDO POR RANGO DESDE FECHA CORTE INICIAL HASTA LA FECHA CORTE FINAL 
                sqlstr = "(fecha_ausentismo>=#" + Format(mperi.FechaCorteInicial, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(mperi.FechaCorteFinal, "MM/dd/yyyy") + "#)" + " AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"


                fila = mAUSENTISMOS.Select(sqlstr)
                cuenta_faltas = fila.Length
            End If
            COLCON.Item("DAUS").Total = 0
            '
            COLCON.Item("DAUS").Total = cuenta_faltas
            COLCON.Item("DVIG").Total -= COLCON.Item("DAUS").Total
            If COLCON.Item("DVIG").Total < 0 Then COLCON.Item("DVIG").Total = 0
        Catch mi_error As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & mi_error.Message)
        End Try
        '
    End Function

    ''' <summary>
    ''' Rounds the net pay (TOTA = PERC - DEDU) to a whole amount and books the difference as a
    ''' rounding adjustment REDO, which is added to DEDU so that PERC - DEDU matches the rounded
    ''' TOTA. Example: 1234.56 rounds to 1235, REDO is -0.44 and DEDU drops by 0.44. Math.Round
    ''' sends halves to even, so 1234.5 becomes 1234 with a REDO of 0.5.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '
        Try
            Dim COLCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            COLCON.Item("TOTA").Total = COLCON.Item("PERC").Total - COLCON.Item("DEDU").Total
            Dim temp_num As Double
            Dim temp_TOTA As Double
            Dim temp_REDO As Double
            temp_TOTA = COLCON.Item("TOTA").Total
            temp_num = System.Math.Round(temp_TOTA, 0)
            temp_REDO = temp_TOTA - temp_num
            temp_REDO = Math.Round(temp_REDO, 2)
            COLCON.Item("REDO").Total = temp_REDO
            COLCON.Item("TOTA").Total = temp_num
            COLCON.Item("DEDU").Total += COLCON.Item("REDO").Total
        Catch mi_error As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & mi_error.Message)
        End Try
    End Function


    ''' <summary>
    ''' Delegates the exempt and taxable split of the indemnity concepts to
    ''' MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_. ProcesarCalculoFiniquito calls it after p_32, p_32A,
    ''' p_32B and p_33 have set their totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '
        '
        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch mi_error As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & mi_error.Message)
        End Try
        '

    End Function
#End Region

    ''' <summary>
    ''' Runs a full settlement calculation in a fixed order: day counters, perceptions, perception
    ''' totals, deductions including income tax, provisions and final totals. The settlement
    ''' variants from this class are interleaved with inherited routines. Later steps read what
    ''' earlier ones wrote, so reordering the calls changes the results. One Try covers the whole
    ''' sequence: an exception that reaches it stops the remaining steps and is shown in a message
    ''' box.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        '
        Try
            ' The day counters come first because perception routines read DIASF, DINCAP, DAUS,
            ' DVAC, DVIG and DNOM.
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The seventh-day counter runs only for SEMANAL periods whose payroll type is not "6".
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")                     '01
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                      '02
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                    '02A
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                        '02B
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                '02C
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                        '02D
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)               '02E
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                 '02F
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                       '02G
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                     '02H
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                 '02I
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                     '03
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                  '04
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")            '05
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)              '06
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                '07
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                '08
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)               '08A
            '
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            ''
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)       '13
            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                              '14
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                   '15  
            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  '16
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '16A
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '16B
            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)         '17B
            ''
            '19, 19 CAPT.
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 20
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_20A follows p_20_VACACIONES_ and precedes p_21 because it seeds the days of
            ' concept 21 and may mark it captured.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            '
            ' 21, 21 CAPT.
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 22
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)       '22
            ' 23 por uniformes 
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 24
            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)         '25
            ' 
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)      '27B  
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)     '27D
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)     '27E
            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)        '28
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The bonus needs mANUALES for the exempt amount already accumulated in the year.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '
            ' FINIQUITOS ************************************************************************************************************
            'FINIQUITOS -->
            ' 32
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'FINIQUITOS <--
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' The indemnity exemption runs after 32, 32A, 32B and 33 have their totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)         '40 NORMAL
            ' p_40B runs after p_40_PremioPuntualidad and before p_41C, which later writes a value
            ' into 40B.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '40B FINIQUITOS
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)           '41 NORMAL
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)  '41A FINIQUITOS
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)      '41B PREMIO
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '41C FINIQUITOS
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)     '41D            
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)     '41E
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            'Se requiere siempre obtener este dato para el calculo del creditoINFONAVIT
            '
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                 '43
            '
            ' VALES DE DESPENSA***** VALES DE DESPENSA ***** VALES DE DESPENSA *****
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' The voucher complement reads the day counters computed above together with the
            ' month's accumulations in mANUALES.
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS) '49Z FINIQUITOS
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS) '49Y FINIQUITOS
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' The perception totals run after the routines above that add to PGR1.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'DEDUCCIONES *********************************************************************************
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' Income tax runs after the perception and taxable totals, and AplicaPagoSubs comes
            ' from the settlement record.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            ''SE AGREGO PARA APLICAR EL REGLAMENTO ENTRE EL IMSS Y ENTIDADES FEDERATIVAS ******************************************************************************************************************
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")                       '52
            ' The voucher deduction copies concept 45, which p_45_ValesDespensa_FIN set above.
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)                      '53
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                 '55
            ' The credit deduction and the housing insurance run only when DVIG is positive, and
            ' d_66 also needs concept 56 to be nonzero.
            If (mCONCEPTOS.Item("DVIG").Total > 0) Then d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)              '56A
            ' Union dues, life insurance and other union discounts use the settlement variants
            ' defined in this class.
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                                    '58
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                                 '58A
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                        '58B
            ''
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                    '59
            ''ficha: 897565  BANCO DE IDEAS
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ''
            If (mCONCEPTOS.Item("DVIG").Total > 0) Then d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                           '99
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PROVISIONES N/A PERO INCLUYE PROV INFO **************************************************************
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'SUBSIDIO AL EMPLEO
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Deductions are totalled again, right after perceptions, once the deduction and
            ' provision routines above have run, and before the final payment concept.
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '' 2.50%
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch mi_error As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & mi_error.Message)
        End Try
    End Sub
End Class
End Namespace
