' Computes payroll concepts for one worker and one period by reading and writing entries of a
' concept collection keyed by code strings. Each entry carries captured input (Capturado, Cap1)
' and computed Total, Exento and Gravado amounts. Most routines follow one pattern: a captured
' value overrides the calculation, otherwise an amount is derived from the worker's daily salary
' or from the global gPARAMS02 values, and the amount is then split into exempt and taxable parts.
' Several routines add into shared accumulators (PGR1, PGR2, EXEN), and 08A reads concept 31's
' Total, so concept 31 has to be computed first. The overtime routine merges time-extra records by
' week, prices each week through private helpers that return fixed-size arrays, and charges exempt
' amounts against one weekly cap shared by concepts 10, 17, 18 and 10C.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports MinetraLogic
Imports LORVAVEX.ESPIRIT.CLASES
Imports LORVAVEX.ESPIRIT.CONCEPTOS
Imports LORVAVEX.ESPIRIT.CALCULO


Partial Public Class CLS_CRYSTAL_NAR_033
    Implements I_FORMULARIO
    ''''''DIAS PENDIENTES DEL PERIODO ANTERIOR


    Public Function p_05_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, Operacion As String)
        Try
            With mCONCEPTOS
                ' Both totals are reset first so that a path that computes nothing leaves zero
                ' instead of a value from an earlier run.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                ' Priority order: captured DPEND days win over a captured 05 amount, which wins
                ' over the automatic calculation; the automatic path runs only when Operacion is
                ' "N".
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        ' The day count is copied into 05's Cap1 so the amount line also carries
                        ' the days; for example 3 days times a SueldoDiario of 250 gives a 05
                        ' Total of 750.
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 <> 0 Then
                        ' A captured 05 value is already an amount, so it goes to Total without
                        ' being multiplied by the salary; a zero capture leaves Total at 0.
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else
                    If Operacion.Trim = "N" Then
                        ' Automatic days are computed only when the previous period had no
                        ' earnings and the last movement is "A" or "R"; VB's And/Or evaluate both
                        ' sides, so every operand is read even when the outcome is already
                        ' decided.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            ' Both bounds are inclusive, so a movement on the first or the last
                            ' day of the previous period still counts.
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' DateDiff with DayOfYear counts calendar days from the movement
                                ' date to the start of the current period, and the week arguments
                                ' do not change that count; a movement on the 10th with a period
                                ' starting on the 16th gives 6.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                                ' Guard so that a movement date after the period start never
                                ' produces negative days or a negative amount.
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        Else
                            ' This branch is reached whenever the previous condition fails,
                            ' including a nonzero PercPeriodoAnt, so the zero-earnings test is
                            ' repeated; here the last movement must be blank and the hire date is
                            ' used instead.
                            If mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                                If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                    ' Same day count as above, measured from the hire date to the
                                    ' start of the current period.
                                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                                    If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If
                            End If
                        End If
                    End If
                End If
                ' Runs on every path, including captured values: concept 05 is always fully
                ' taxable, so Gravado equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function


    ''''''REEMBOLSO DE INFONAVIT
    Public Function p_06_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' When not captured, Total is not reset and keeps whatever value the collection
                ' already held.
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                ' The whole amount is exempt and nothing is taxable.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function


    ''''COMPENSACION RESERVA ESPECIAL DE TRANSPARENCIA
    ''''''NO APLICA
    Public Function p_07_CompensacionRET(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                ' The amount is added to the PGR1 accumulator whether or not it was captured, so
                ' calling this twice in one calculation adds it twice.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("07").Total
                ' Fully taxable: Exento 0, Gravado equals Total.
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function


    ''''''COMPENSACION DE EXTINCION
    Public Function p_08_CompensacionEXT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                ' Same accumulation into PGR1 as concept 07; a repeated call adds the amount
                ' again.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function


    ''COMPENSACION DE CONTRATACION COLECTIVA DE TRABAJO

    Public Function p_08A_CompensacionCCT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Reset so that, when 31 is zero and nothing was captured, 08A ends at zero.
                .Item("08A").Total = 0

                With mTRABAJADOR
                    ' Worker kardex data is loaded before the amount is decided.
                    .LoadKardexBasico()
                End With

                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    Dim VRegUMA As Double
                    Dim VDiasTabla As Double
                    ' The daily base is the UMA when the concept's AplicaUma is exactly "SI",
                    ' otherwise the minimum wage.
                    VRegUMA = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Table amount is 16 times the daily base; a base of 100 gives 1600.
                    VDiasTabla = VRegUMA * 16
                    ' Computed only when 31 is nonzero, as the table amount minus 31's Total; with
                    ' 31 at 1000 the result is 600, and with 31 at 2000 it is -400, because no
                    ' clamp is applied.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = VDiasTabla - .Item("31").Total
                    End If
                End If

                ' The result, captured or computed, is added to the PGR2 accumulator.
                .Item("PGR2").Total = .Item("PGR2").Total + .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

#Region "10 Horas extras"

    ''Procedimientos de acuerdo al analisis del 
    ''Articulo 61
    ''La duración de la jornada máxima de trabajo diurna será de ocho horas y la nocturna de siete horas.


    ''Articulo 65 Cuando las necesidades del trabajo lo permitan, podrán repartirse las horas de trabajo en la forma que se estipule en los contratos individuales o en los colectivos; pero a la semana por las 48 que permite esta ley.
    ''Articulo 66 La prolongación del tiempo extraordinario y el de la jornada extraordinaria que se realice los días de descanso obligatorio no excederá de nueve horas a la semana.
    ''Articulo 68 No deberán exceder de tres horas diarias, ni de tres veces en una semana
    ''Articulo 67 Las horas extraordinarias de trabajo, se pagarán con un ciento por ciento más del salario fijado para las horas de la jornada.
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no time-extra collection the function returns before any reset, so concepts 10,
        ' EX10 and 11 keep their previous totals.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim horasP() As Double
                        Dim horasP1() As Double
                        Dim horasP2() As Double
                        Dim horasP3() As Double
                        Dim horasP4() As Double

                        Dim cantidadVDesc As Double
                        Dim i As Integer
                        Dim Exentos As Integer
                        Dim AcumEx As Double
                        Dim ConceptoHrsExtra As CLS_TIEMPoEXTRA
                        Dim ConceptoHrsExtraF As CLS_TIEMPoEXTRA

                        ' Only these three totals are reset; the Cap1 values and the totals of 17,
                        ' 18 and 10C are added to with += below, so they must start from a clean
                        ' state before this runs.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0


                        AcumEx = 0
                        Dim ConceptosHRSSemana As New CLS_TIEMPoEXTRA_COLLECTION
                        Dim SemAnterior As Integer
                        SemAnterior = 0
                        i = 0

                        ' Merge pass: consecutive records with the same Semana are summed into one
                        ' record keyed by the week number as text. It relies on the input being
                        ' grouped by week, because a week that reappears after another one starts
                        ' a fresh record. i ends as the total number of input records.
                        For Each ConceptoHrsExtra In mCONCEPTOSHrs
                            i = i + 1
                            ' A new week starts a new accumulator whose ClaveConcepto is the week
                            ' number as text, the key used for the lookup in the Else branch.
                            If ConceptoHrsExtra.Semana <> SemAnterior Then
                                ConceptoHrsExtraF = New CLS_TIEMPoEXTRA
                                '''Semana		Concepto			descripcion
                                '''1				001				Descanso laborado
                                '''2				002				Horas extra dobles
                                '''3				003				Horas extra triples
                                ConceptoHrsExtraF.ClaveConcepto = ConceptoHrsExtra.Semana.ToString
                            Else
                                ' Same week as the previous record: fetch the accumulator already
                                ' stored under that week key and keep summing into it.
                                ConceptoHrsExtraF = ConceptosHRSSemana(ConceptoHrsExtra.Semana.ToString)
                            End If
                            ConceptoHrsExtraF.DescansoActuales += ConceptoHrsExtra.DescansoActuales
                            ConceptoHrsExtraF.DescansoAnteriores += ConceptoHrsExtra.DescansoAnteriores
                            ConceptoHrsExtraF.DescansoTotal += ConceptoHrsExtra.DescansoTotal
                            ConceptoHrsExtraF.FestivoActual += ConceptoHrsExtra.FestivoActual
                            ConceptoHrsExtraF.FestivoAnteriores += ConceptoHrsExtra.FestivoAnteriores
                            ConceptoHrsExtraF.FestivoTotal += ConceptoHrsExtra.FestivoTotal
                            ConceptoHrsExtraF.HorasExtraActuales += ConceptoHrsExtra.HorasExtraActuales
                            ConceptoHrsExtraF.HorasExtraAnteriores += ConceptoHrsExtra.HorasExtraAnteriores
                            ConceptoHrsExtraF.HorasExtraTotales += ConceptoHrsExtra.HorasExtraTotales
                            ConceptoHrsExtraF.HorasExtra_fijas += ConceptoHrsExtra.HorasExtra_fijas
                            ConceptoHrsExtraF.ClavePeriodo = ConceptoHrsExtra.ClavePeriodo
                            ConceptoHrsExtraF.Semana = ConceptoHrsExtra.Semana
                            ConceptosHRSSemana.Add(ConceptoHrsExtraF)
                            SemAnterior = ConceptoHrsExtra.Semana
                        Next

                        Dim SemAnt As Integer
                        SemAnt = 0

                        Dim TopeExentoHras As Double
                        Dim TopeExentoHrasD As Double

                        ' The exempt base follows concept 10's Exento_UMA flag: the daily UMA when
                        ' set, otherwise the minimum wage.
                        TopeExentoHras = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        For Each ConceptoHrsExtra In ConceptosHRSSemana
                            Dim factorUMA As Integer
                            ' The factor is 10 for categories starting with "Q" and 5 otherwise;
                            ' with a base of 100 the weekly cap is 1000 or 500. It is recomputed
                            ' for each merged week, so every week starts with a full cap.
                            factorUMA = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            TopeExentoHrasD = TopeExentoHras * factorUMA

                            ' AcumEx, the running exempt amount passed to the helpers, restarts
                            ' when the week changes; SemAnt is updated only inside the
                            ' IsSemanaTrunca branch.
                            If ConceptoHrsExtra.Semana <> SemAnt Then
                                AcumEx = 0
                            End If


                            Dim VracumEx As Double
                            ' The total record count from the merge pass is passed to the helpers
                            ' as their nExentos argument.
                            VracumEx = i
                            Dim HrsExentos As Integer
                            ' Hour threshold between double and triple pay: 18 for categories
                            ' starting with "Q", 9 otherwise.
                            HrsExentos = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            Exentos = HrsExentos

                            ' Hours up to the threshold are paid double and the rest triple; 12
                            ' actual hours with a threshold of 9 give 9 double and 3 triple. Both
                            ' fields are added with +=.
                            ConceptoHrsExtra.HorasExtraDobles += IIf(ConceptoHrsExtra.HorasExtraActuales >= Exentos, Exentos, ConceptoHrsExtra.HorasExtraActuales)
                            ConceptoHrsExtra.HorasExtraTriples += IIf(ConceptoHrsExtra.HorasExtraActuales >= Exentos, ConceptoHrsExtra.HorasExtraActuales - Exentos, 0)



                            ' The test reads ConceptoHrsExtraF, the accumulator left from the last
                            ' merge iteration, not the loop variable, so one flag decides for
                            ' every week.
                            If ConceptoHrsExtraF.IsSemanaTrunca = False Then

                                ' Result layout: index 0 is the amount, 1 the exempt part, 2 the
                                ' taxable part, and 3 the running exempt including AcumEx.
                                horasP = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, ConceptoHrsExtra.HorasExtraDobles, 0, VracumEx, AcumEx, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += ConceptoHrsExtra.HorasExtraDobles
                                .Item("10").Total += horasP(0)
                                AcumEx += horasP(3) ''Acumulado Exento
                                ' When the exempt part reaches the remaining cap, only the cap
                                ' counts as exempt and the cap is used up; in this branch nothing
                                ' is added to PGR1.
                                If horasP(1) >= TopeExentoHrasD Then
                                    .Item("EX10").Total += TopeExentoHrasD
                                    .Item("10").Exento += TopeExentoHrasD

                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    TopeExentoHrasD = 0
                                Else
                                    ' Below the cap, the full exempt part is recorded, the taxable
                                    ' part goes to PGR1, and the remaining cap shrinks, floored at
                                    ' zero.
                                    .Item("EX10").Total += horasP(1)
                                    .Item("PGR1").Total += horasP(2)
                                    .Item("10").Exento += horasP(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    TopeExentoHrasD -= horasP(1)
                                    TopeExentoHrasD = IIf(TopeExentoHrasD <= 0, 0, TopeExentoHrasD)
                                End If

                                ' Triple hours are priced separately and are entirely taxable;
                                ' Exento is set to 0 rather than accumulated, and the taxable
                                ' amount is added to PGR1.
                                horasP1 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, ConceptoHrsExtra.HorasExtraTriples)
                                .Item("11").Cap1 += ConceptoHrsExtra.HorasExtraTriples
                                .Item("11").Total += horasP1(0)
                                .Item("PGR1").Total += horasP1(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                ' Holiday work is priced with concept 17's UMA flag; the code
                                ' treats index 1 as the exempt part and index 3 as running exempt,
                                ' as with the doubles helper.
                                horasP2 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, ConceptoHrsExtra.FestivoActual, 0, VracumEx, AcumEx, .Item("17").Exento_UMA)
                                .Item("17").Cap1 += ConceptoHrsExtra.FestivoActual
                                .Item("17").Total += horasP2(0)
                                AcumEx += horasP2(3) ''Acumulado Exento
                                ' Taken when the exempt part meets the cap, or when some cap
                                ' remains and there is holiday pay and holiday hours; if cap
                                ' remains, the whole exempt part is recorded without trimming it
                                ' to the cap, and the cap is then zeroed.
                                If horasP2(1) >= TopeExentoHrasD Or (TopeExentoHrasD > 0 And .Item("17").Total <> 0 And ConceptoHrsExtra.FestivoActual > 0) Then
                                    If TopeExentoHrasD > 0 Then
                                        .Item("EX17").Total += horasP2(1)
                                        .Item("17").Exento += horasP2(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        TopeExentoHrasD = 0
                                    Else
                                        ' With no cap left, no exempt amount is added; only
                                        ' Gravado is recomputed, so the holiday pay counts in full
                                        ' as taxable.
                                        If .Item("17").Total <> 0 And horasP2(1) > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            TopeExentoHrasD = 0
                                        End If
                                    End If
                                Else
                                    ' A nonzero exempt part below the cap is recorded in full and
                                    ' subtracted from the remaining cap.
                                    If horasP2(1) <> 0 Then
                                        .Item("EX17").Total += horasP2(1)
                                        .Item("17").Exento += horasP2(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        TopeExentoHrasD -= horasP2(1)
                                        TopeExentoHrasD = IIf(TopeExentoHrasD <= 0, 0, TopeExentoHrasD)
                                    Else
                                        If .Item("17").Total <> 0 And horasP2(1) > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            TopeExentoHrasD = 0
                                        End If
                                    End If
                                End If


                                ' Rest-day work is priced with concept 18's flag; unlike the
                                ' doubles and holiday steps, the tests below compare index 3
                                ' (running exempt) to the remaining cap.
                                horasP3 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, ConceptoHrsExtra.DescansoActuales, 0, VracumEx, AcumEx, .Item("18").Exento_UMA)
                                .Item("18").Cap1 += ConceptoHrsExtra.DescansoActuales
                                .Item("18").Total += horasP3(0)
                                AcumEx += horasP3(3) ''Acumulado Exento
                                ' When the running exempt reaches the remaining cap, exactly that
                                ' remaining cap is booked as exempt for concept 18 and the cap is
                                ' used up.
                                If horasP3(3) >= TopeExentoHrasD And TopeExentoHrasD > 0 Then
                                    .Item("EX18").Total += TopeExentoHrasD
                                    .Item("18").Exento += TopeExentoHrasD
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    TopeExentoHrasD = 0
                                Else
                                    ' Below the cap, the exempt part from index 1 is booked and
                                    ' taken off the cap, floored at zero.
                                    If horasP3(3) > 0 And TopeExentoHrasD > 0 And horasP3(3) < TopeExentoHrasD Then
                                        .Item("EX18").Total += horasP3(1)
                                        .Item("18").Exento += horasP3(1)
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        TopeExentoHrasD -= horasP3(1)
                                        TopeExentoHrasD = IIf(TopeExentoHrasD <= 0, 0, TopeExentoHrasD)
                                    Else
                                        ' Otherwise only Gravado is recomputed and the cap is
                                        ' zeroed, so later concepts in this week get no exemption.
                                        If .Item("18").Total <> 0 And horasP3(3) >= 0 Then
                                            .Item("EX18").Total += 0
                                            .Item("18").Exento += 0
                                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                            TopeExentoHrasD = 0
                                        End If
                                    End If
                                End If


                                ' Fixed overtime hours use concept 10C's flag; since that helper
                                ' does not include AcumEx in index 3, the running total is
                                ' advanced with index 1 instead.
                                horasP4 = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, ConceptoHrsExtra.HorasExtra_fijas, 0, VracumEx, AcumEx, .Item("10C").Exento_UMA)
                                .Item("10C").Cap1 += ConceptoHrsExtra.HorasExtra_fijas
                                .Item("10C").Total += horasP4(0)
                                AcumEx += horasP4(1) ''Acumulado Exento
                                ' Exempt fixed overtime is booked in the EX10 bucket, the same one
                                ' used for doubles, not in a bucket of its own.
                                If horasP4(1) >= TopeExentoHrasD And TopeExentoHrasD > 0 Then
                                    .Item("EX10").Total += TopeExentoHrasD
                                    .Item("10C").Exento += TopeExentoHrasD
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    TopeExentoHrasD = 0
                                Else
                                    If horasP4(1) > 0 And TopeExentoHrasD > 0 And horasP4(1) < TopeExentoHrasD Then
                                        .Item("EX10").Total += horasP4(1)
                                        .Item("10C").Exento += horasP4(1)
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                        TopeExentoHrasD -= horasP4(1)
                                        TopeExentoHrasD = IIf(TopeExentoHrasD <= 0, 0, TopeExentoHrasD)
                                    Else
                                        If .Item("10C").Total <> 0 And horasP4(1) >= 0 Then
                                            .Item("EX10").Total += 0
                                            .Item("10C").Exento += 0
                                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                            TopeExentoHrasD = 0
                                        End If
                                    End If
                                End If
                                ' Records the processed week so that a different week number on
                                ' the next iteration resets AcumEx.
                                SemAnt = ConceptoHrsExtra.Semana
                            End If
                        Next
                        ' The exempt buckets are added to EXEN once after all weeks; EX17 and EX18
                        ' are not reset in this routine, so values they held before are carried
                        ' into EXEN.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The hourly rate is SueldoDiario / 8, paid three times; a daily 400 and 2 hours gives 50 × 3
    ''' × 2 = 300. The whole amount goes to index 2 (taxable), and indexes 1 and 3 stay zero. On an
    ''' exception the function ends without a return value, so the caller receives Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim sub_resultado() As Double
        With mTRABAJADOR

            ' ReDim with 3 gives indexes 0 to 3, all zero, so zero or negative hours return an
            ' all-zero array.
            ReDim sub_resultado(3)
            Try
                If Horas > 0 Then
                    sub_resultado(0) = ((.SueldoDiario / 8) * 3) * Horas
                    sub_resultado(2) = sub_resultado(0)
                    sub_resultado(2) = sub_resultado(0)
                End If
                Return sub_resultado
            Catch ex As Exception
                MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
            End Try
        End With
    End Function
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal Horas As Double, MontoAnterior As Double,
                                               ByVal nExentos As Integer, AcumEx As Double,
                                               ByVal ExentoUMA As Boolean) As Double()
        Dim sub_resultado() As Double
        With mTRABAJADOR
            With mPERIODO
                Dim t_HR_Ex As Double
                Dim TopeHrsEx As Double
                Dim factorUMA As Double
                ' Five zeroed slots (0 to 4); when Horas is not positive the array is returned all
                ' zero.
                ReDim sub_resultado(4)
                Try
                    '
                    'HORAS EXTRAS NEGOCIAR CONTRATO LEY 
                    'HORAS EXTRAS DOBLES SEMANALES 9 Semanal
                    'Exentos 5 DOBLES
                    'Gravables HASTA 9 
                    'Sentencia N. 5758/96 administrativo fiscal Federal
                    '
                    If Horas > 0 Then
                        ' The daily base is the UMA when the caller's flag is set, otherwise the
                        ' minimum wage.
                        t_HR_Ex = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)                ''SALARIO MINIMO U U M A 
                        ' Same category rule as the caller: 10 for "Q" categories, 5 otherwise, so
                        ' the cap matches the caller's weekly cap.
                        factorUMA = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        TopeHrsEx = t_HR_Ex * factorUMA

                        ' Double pay on an hourly rate of SueldoDiario / 8; a daily 400 and 4
                        ' hours gives 50 × 2 × 4 = 400.
                        sub_resultado(0) = ((mTRABAJADOR.SueldoDiario / 8) * 2) * Horas
                        ' A worker at or below the minimum wage has the whole amount exempt; index
                        ' 2 (taxable) stays zero.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            sub_resultado(1) = sub_resultado(0)
                            sub_resultado(3) = sub_resultado(0)
                        Else
                            ' Otherwise half is exempt up to the cap: an amount of 400 with a cap
                            ' of 500 gives 200 exempt and 200 taxable; an amount of 1400 gives
                            ' half 700, so 500 exempt and 900 taxable.
                            If sub_resultado(0) / 2 <= TopeHrsEx Then
                                sub_resultado(1) = sub_resultado(0) / 2
                                sub_resultado(2) = sub_resultado(0) / 2
                                sub_resultado(3) = sub_resultado(0) / 2
                            Else
                                sub_resultado(1) = TopeHrsEx
                                sub_resultado(2) = sub_resultado(0) - TopeHrsEx
                                sub_resultado(3) = TopeHrsEx
                            End If
                        End If
                        ' Applies the running total: AcumEx 400 plus 200 exceeds a cap of 500, so
                        ' exempt drops to 100 and index 3 becomes 500; index 2 is not recomputed
                        ' after this trim.
                        If AcumEx + sub_resultado(3) > TopeHrsEx Then
                            sub_resultado(1) = TopeHrsEx - AcumEx
                            If sub_resultado(1) < 0 Then sub_resultado(1) = 0
                            sub_resultado(3) = TopeHrsEx
                        Else
                            ' Under the cap, index 3 becomes the running exempt that the caller
                            ' adds to its own total.
                            sub_resultado(3) = AcumEx + sub_resultado(3)
                        End If
                    End If
                    Return sub_resultado
                Catch ex As Exception
                    MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
                End Try
            End With
        End With
    End Function
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal Horas As Double, MontoAnterior As Double,
                                               ByVal nExentos As Integer, AcumEx As Double,
                                               ByVal ExentoUMA As Boolean) As Double()
        Dim sub_resultado() As Double
        With mTRABAJADOR
            With mPERIODO
                Dim t_HR_Ex As Double
                Dim TopeHrsEx As Double
                ReDim sub_resultado(4)
                Try
                    '
                    'HORAS EXTRAS NEGOCIAR CONTRATO LEY 
                    'HORAS EXTRAS DOBLES 10 SEMANALES
                    'Exentos 5 DOBLES
                    'Gravables HASTA 5 
                    'Sentencia N. 5758/96 administrativo fiscal Federal
                    '
                    If Horas > 0 Then
                        ' The daily base follows the caller's UMA flag, as in the doubles helper.
                        t_HR_Ex = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)                ''SALARIO MINIMO U U M A 
                        ' The cap is always 5 times the base, whatever the period category.
                        TopeHrsEx = t_HR_Ex * 5      ''5 HORAS

                        ' Double pay on an hourly rate of SueldoDiario / 7; a daily 350 and 3
                        ' hours gives 50 × 2 × 3 = 300.
                        sub_resultado(0) = ((mTRABAJADOR.SueldoDiario / 7) * 2) * Horas
                        ' At or below the minimum wage the whole amount is exempt; otherwise half
                        ' is exempt up to the cap. No AcumEx adjustment is made, so index 3 only
                        ' reflects this call.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            sub_resultado(1) = sub_resultado(0)
                            sub_resultado(3) = sub_resultado(0)
                        Else
                            If sub_resultado(0) / 2 <= TopeHrsEx Then
                                sub_resultado(1) = sub_resultado(0) / 2
                                sub_resultado(2) = sub_resultado(0) / 2
                                sub_resultado(3) = sub_resultado(0) / 2
                            Else
                                sub_resultado(1) = TopeHrsEx
                                sub_resultado(2) = sub_resultado(0) - TopeHrsEx
                                sub_resultado(3) = TopeHrsEx
                            End If
                        End If
                    End If
                    Return sub_resultado
                Catch ex As Exception
                    MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
                End Try
            End With
        End With
    End Function


#End Region

End Class
