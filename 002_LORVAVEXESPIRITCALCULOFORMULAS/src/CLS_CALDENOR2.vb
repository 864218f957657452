' Computes payroll concept figures for one worker in a shared concept collection keyed by code
' strings, each procedure setting Total, Exento and Gravado for its own code and adding into
' shared running items such as PGR1, PGR2 and EXEN. Values come from captured entries (Capturado,
' Cap1), worker and period data, and the global gPARAMS02 for UMA_Diario and the minimum wage. The
' overtime procedure groups per-week entries, splits hours into double and triple rates, and calls
' private helpers that return Double arrays of pay, exempt and taxed parts. A weekly exempt budget
' is spent in a fixed order across codes 10, 17, 18 and 10C. Every procedure catches its own
' exceptions, shows them in a message box and returns, leaving whatever was already written.
Imports Espirit.Constantes
Imports Espirit.Visualizacion
Imports Procesos
Imports System.Windows.Forms

Partial Public Class CLS_CALDENOR2
    Implements I_FORMULARIO

#Region "ESPECIALES"

#Region "Percepciones"

    ''' <summary>
    ''' Sets pending days (DPEND) and their pay (05). A captured DPEND wins over a captured 05, and
    ''' only when neither is captured and Operacion is "N" are the days derived from the worker's
    ''' dates. Nothing is returned; results live in mCONCEPTOS.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                              ByVal Operacion As String) 'Implements I_FORMULARIO.p_05_DiasPendientes
        Try
            With mCONCEPTOS
                ' Both totals are zeroed first, so a captured entry whose Cap1 is 0 leaves them at
                ' 0 rather than keeping a previous value.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0


                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        ' Captured days are priced at the daily wage: 3 days at SueldoDiario 400
                        ' gives a 05 total of 1200.
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        '...\\ en teoria Total sera igual a Capturado , un nuevo calculo podria ser afectado si se modifica este registro por eso la sig linea
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf .Item("05").Capturado Then
                    ' A captured 05 is taken as an amount, not as days, so it is not multiplied by
                    ' the wage.
                    If .Item("05").Cap1 <> 0 Then .Item("05").Total = .Item("05").Cap1
                Else
                    'SOLO SE PONE SI NO ESTA CAPTURADO 05 POR PRIMERA VEZ
                    'DURANTE LA REVISION ESTOS DIAS SON NOMINA ANTERIOR
                    If Operacion.Trim = "N" Then
                        ' Applies only when the worker had no perceptions in the previous period
                        ' and the last movement is "A" or "R". That movement date must also fall
                        ' inside the previous period.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' DateDiff with DayOfYear counts whole days, so a movement on the
                                ' 10th and a period starting on the 16th gives 6 days.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                ' A movement dated after the period start would give a negative
                                ' count, which is floored to 0.
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                            ' Same rule for a worker with no recorded movement, measured from the
                            ' hire date instead.
                            If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If
                End If

                ' The 05 pay is treated as fully taxable.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            ' The error is shown and swallowed; totals already written in this call stay as they
            ' are.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reimbursement 06 is fully exempt. When not captured, its existing Total is kept as is and
    ''' only the split is rewritten.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_06_RembolsoInfonavit
        Try
            With mCONCEPTOS
                ' Without a capture there is no reset, so Total keeps whatever value the
                ' collection already held.
                If .Item("06").Capturado Then .Item("06").Total = .Item("06").Cap1
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Compensaciones"
    ''' <summary>
    ''' Compensation 07 takes the captured amount, adds it to the running PGR1 sum and is fully
    ''' taxable. An uncaptured 07 keeps its existing Total.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_07_CompensacionRET
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then .Item("07").Total = .Item("07").Cap1
                ' PGR1 is added to rather than assigned, and 08, 10 and 11 also add to it, so each
                ' of these procedures must run once per calculation.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as 07 for code 08: the captured amount overrides Total, it is added to PGR1 and
    ''' it is fully taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_08_CompensacionEXT
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then .Item("08").Total = .Item("08").Cap1
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Compensation 08A tops item 31 up to 16 times the daily UMA_Diario (or minimum wage), for
    ''' active workers whose CategoriaFactor is "S". A captured value replaces this rule. The result
    ''' is added to PGR2 and is fully taxable.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_08A_CompensacionCCT
        Try
            With mCONCEPTOS
                ' mTRAB refers to the same worker object, so anything LoadKardexBasico sets is
                ' visible to the caller too.
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                .Item("08A").Total = 0
                ' Loaded before Activo and CategoriaFactor are read below.
                mTRAB.LoadKardexBasico()

                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' Inactive workers, or other categories, keep the 0 set above.
                    If mTRAB.Activo And (mTRAB.CategoriaFactor = "S") Then
                        Dim nUMA As Double
                        ' AplicaUma must be exactly "SI" to use UMA_Diario; any other text falls
                        ' back to the minimum wage.
                        nUMA = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim Importe16Megas As Double = nUMA * 16

                        ' Item 31's Total is read as the collection already holds it, so it must
                        ' be computed before this procedure runs.
                        If .Item("31").Total <> 0 Then
                            ' Example: unit 100 → 1600; item 31 at 1200 gives 400. An item 31
                            ' total of zero leaves 08A at 0, and one above 1600 gives 0.
                            .Item("08A").Total = Importe16Megas - .Item("31").Total
                            If .Item("08A").Total < 0 Then .Item("08A").Total = 0
                        End If
                    End If
                End If

                ' Added to PGR2, not PGR1 like the other compensations.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Horas extras"
    ''' <summary>
    ''' Computes overtime pay and its exempt part for codes 10 (double), 11 (triple), 17, 18 and
    ''' 10C. It first merges the raw entries into one record per week. It then spends a per-week
    ''' exempt budget in order on doubles, 17, 18 and finally 10C, and adds EX10, EX17 and EX18 into
    ''' EXEN.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_10_HORAS_EXTRAS_

        Dim HorasDbls As CLS_TIEMPoEXTRA
        Dim wHrs As CLS_TIEMPoEXTRA_COLLECTION
        Dim Hrs01, Hrs02 As Double
        Dim Hrs03 As Integer
        Dim wHrsDobles_P() As Double
        Dim wHrsTriples_01() As Double
        Dim wHrsTriples_02() As Double
        Dim wFestivos() As Double
        Dim wDescanso() As Double
        Dim wHorasFijas_P() As Double
        Dim MontoAcum02 As Double
        Dim jhEx10, jhEx12, jhEx17, jhEx18 As Integer
        Dim vHorasTrp01 As Double
        Dim vHorasTrp02 As Double
        Dim xAcumEx As Double
        Dim nSemana As Integer
        Dim xSem As Double
        Dim xTotalSem01 As Double
        Dim nSem As Integer
        Dim vUMA As Double
        Dim vDias As Integer
        Dim wTriplesSem As Double

        ' With no hours collection, nothing is reset or written.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try
            With mPERIODO

                With mTRABAJADOR
                    With mCONCEPTOS
                        ' Only these three totals are zeroed; Cap1, Exento and the 17, 18, 10C and
                        ' EX figures below are added to with +=, building on what the collection
                        ' holds.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0

                        xSem = 0
                        wHrs = New CLS_TIEMPoEXTRA_COLLECTION
                        Dim ixSem As Integer = 0
                        ' Consecutive entries with the same Semana are summed into one record
                        ' keyed by the week number as text. The input must be ordered by week,
                        ' because a week that reappears after another starts a new record.
                        For Each Sem As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                            ixSem += 1
                            ' nSem starts at 0, so the first entry always starts a new record
                            ' unless its Semana is 0.
                            If Sem.Semana <> nSem Then
                                HorasDbls = New CLS_TIEMPoEXTRA
                                HorasDbls.ClaveConcepto = Sem.Semana.ToString
                            Else
                                HorasDbls = wHrs.Item(Sem.Semana.ToString)
                            End If

                            HorasDbls.DescansoActuales += Sem.DescansoActuales
                            HorasDbls.DescansoAnteriores += Sem.DescansoAnteriores
                            HorasDbls.DescansoTotal += Sem.DescansoTotal

                            HorasDbls.FestivoActual += Sem.FestivoActual
                            HorasDbls.FestivoAnteriores += Sem.FestivoAnteriores
                            HorasDbls.FestivoTotal += Sem.FestivoTotal

                            HorasDbls.HorasExtraActuales += Sem.HorasExtraActuales
                            HorasDbls.HorasExtraAnteriores += Sem.HorasExtraAnteriores
                            HorasDbls.HorasExtraTotales += Sem.HorasExtraTotales
                            HorasDbls.HorasExtra_fijas += Sem.HorasExtra_fijas
                            HorasDbls.ClavePeriodo = Sem.ClavePeriodo
                            HorasDbls.Semana = Sem.Semana

                            ' The record is added on every pass, including passes that only
                            ' updated an existing record.
                            wHrs.Add(HorasDbls)
                            nSem = Sem.Semana
                        Next Sem
                        ' Reset so the next loop compares weeks afresh for the xSem accumulator.
                        nSem = 0
                        ' The exemption unit for the weekly budget comes from code 10's Exento_UMA
                        ' flag.
                        vUMA = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        For Each Sem As CLS_TIEMPoEXTRA In wHrs
                            '...\\ QUINCENAL 10 ; SEMANAL 5 DIAS
                            vDias = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            ' Weekly exempt budget, restored for every merged week. With a unit of
                            ' 100 and 5 days, each week can exempt at most 500 across all codes
                            ' below.
                            wTriplesSem = vUMA * vDias

                            ' xSem carries the exempt amount accumulated within one week and is
                            ' cleared when the week changes.
                            If Sem.Semana <> nSem Then xSem = 0
                            ' xTotalSem01 is the count of raw entries from the first loop, not the
                            ' number of merged weeks.
                            xTotalSem01 = ixSem
                            '...\\ QUINCENAL 18 ; SEMANAL 9 DIAS
                            Hrs03 = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            jhEx10 = Hrs03
                            ' Hours up to the threshold (18 for "Q", 9 otherwise) are paid double
                            ' and the rest triple: 12 weekly hours give 9 double and 3 triple.
                            Sem.HorasExtraDobles += IIf(Sem.HorasExtraActuales >= jhEx10, jhEx10, Sem.HorasExtraActuales)
                            Sem.HorasExtraTriples += IIf(Sem.HorasExtraActuales >= jhEx10, Sem.HorasExtraActuales - jhEx10, 0)

                            If Not HorasDbls.IsSemanaTrunca Then
                                ' The helper returns pay (0), exempt (1), taxed (2) and the exempt
                                ' accumulated against its cap (3).
                                wHrsDobles_P = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Sem.HorasExtraDobles, 0, CInt(xTotalSem01), xSem, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += Sem.HorasExtraDobles
                                .Item("10").Total += wHrsDobles_P(0)
                                xSem += wHrsDobles_P(3)
                                MontoAcum02 = wHrsDobles_P(1)
                                ' When the double-hour exemption reaches the remaining budget,
                                ' only the budget is exempted and the budget drops to 0. The taxed
                                ' part goes into Gravado but is not added to PGR1 in this branch.
                                If MontoAcum02 >= wTriplesSem Then
                                    .Item("EX10").Total += wTriplesSem
                                    .Item("10").Exento += wTriplesSem
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    wTriplesSem = 0
                                Else
                                    ' Below the budget, the helper's exempt part is exempted, its
                                    ' taxed part is added to PGR1, and the budget shrinks by the
                                    ' exempt amount, never below 0.
                                    .Item("EX10").Total += wHrsDobles_P(1)
                                    .Item("PGR1").Total += wHrsDobles_P(2)
                                    .Item("10").Exento += wHrsDobles_P(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    wTriplesSem -= wHrsDobles_P(1)
                                    wTriplesSem = IIf(wTriplesSem <= 0, 0, wTriplesSem)
                                End If

                                ' Triple hours have no exemption; their whole pay goes to 11's
                                ' taxable figure and to PGR1.
                                wHrsTriples_01 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Sem.HorasExtraTriples)
                                .Item("11").Cap1 += Sem.HorasExtraTriples
                                .Item("11").Total += wHrsTriples_01(0)
                                .Item("PGR1").Total += wHrsTriples_01(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                ' Holiday pay (17) is computed by SUB_FESTIVO_, whose element 1 is
                                ' used as the amount to exempt.
                                wFestivos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Sem.FestivoActual, 0, xTotalSem01, xSem, .Item("17").Exento_UMA)
                                .Item("17").Cap1 += Sem.FestivoActual
                                .Item("17").Total += wFestivos(0)
                                xSem += wFestivos(3)

                                MontoAcum02 = wFestivos(1)
                                'SE AGREGO '...\\ "AND Sem.FestivoActual > 0"
                                If MontoAcum02 >= wTriplesSem Or (wTriplesSem > 0 And .Item("17").Total <> 0 And Sem.FestivoActual > 0) Then
                                    If wTriplesSem > 0 Then
                                        ' Exempts at most the remaining budget: holiday pay of 300
                                        ' with 200 left exempts 200 and leaves a budget of 0.
                                        If MontoAcum02 > wTriplesSem Then MontoAcum02 = wTriplesSem
                                        .Item("EX17").Total += MontoAcum02
                                        .Item("17").Exento += MontoAcum02
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        wTriplesSem -= MontoAcum02
                                    Else
                                        If .Item("17").Total <> 0 And MontoAcum02 > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            wTriplesSem = 0
                                        End If
                                    End If
                                Else
                                    ' With the budget already spent, any nonzero holiday amount is
                                    ' still exempted here and the budget is floored at 0.
                                    If MontoAcum02 <> 0 Then
                                        .Item("EX17").Total += MontoAcum02
                                        .Item("17").Exento += MontoAcum02
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        wTriplesSem -= MontoAcum02
                                        wTriplesSem = IIf(wTriplesSem <= 0, 0, wTriplesSem)
                                    Else
                                        If .Item("17").Total <> 0 And MontoAcum02 > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            wTriplesSem = 0
                                        End If
                                    End If
                                End If

                                ' Rest-day pay (18) from SUB_DESCANSO_ spends what remains of the
                                ' budget after doubles and holidays. Here the comparison uses
                                ' element 3, while the amount exempted below is element 1.
                                wDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Sem.DescansoActuales, 0, xTotalSem01, xSem, .Item("18").Exento_UMA)
                                .Item("18").Cap1 += Sem.DescansoActuales
                                .Item("18").Total += wDescanso(0)
                                xSem += wDescanso(3)

                                MontoAcum02 = wDescanso(3)
                                ' When element 3 covers the remaining budget, the whole remaining
                                ' budget is exempted for 18 and the budget ends at 0.
                                If MontoAcum02 >= wTriplesSem And wTriplesSem > 0 Then
                                    .Item("EX18").Total += wTriplesSem
                                    .Item("18").Exento += wTriplesSem
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    wTriplesSem = 0
                                Else
                                    ' Only a positive element 3 below a positive budget exempts
                                    ' element 1. Any other case with a nonzero 18 total just
                                    ' recomputes Gravado and clears the budget.
                                    If MontoAcum02 > 0 And wTriplesSem > 0 And MontoAcum02 < wTriplesSem Then
                                        .Item("EX18").Total += wDescanso(1)
                                        .Item("18").Exento += wDescanso(1)
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        wTriplesSem -= wDescanso(1)
                                        wTriplesSem = IIf(wTriplesSem <= 0, 0, wTriplesSem)
                                    Else
                                        If .Item("18").Total <> 0 And MontoAcum02 >= 0 Then
                                            .Item("EX18").Total += 0
                                            .Item("18").Exento += 0
                                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                            wTriplesSem = 0
                                        End If
                                    End If
                                End If

                            End If

                            ' Fixed overtime (10C) sits outside the IsSemanaTrunca check, so it is
                            ' computed for every merged week. Its exempt part counts into EX10.
                            wHorasFijas_P = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, Sem.HorasExtra_fijas, 0, CInt(xTotalSem01), xSem, .Item("10C").Exento_UMA)
                            .Item("10C").Cap1 += Sem.HorasExtra_fijas
                            .Item("10C").Total += wHorasFijas_P(0)
                            xSem += wHorasFijas_P(1)

                            '...\\ para 10C
                            MontoAcum02 = wHorasFijas_P(1)
                            ' Same three-way rule as for 18, using the fixed-hour helper's exempt
                            ' amount in element 1.
                            If MontoAcum02 >= wTriplesSem And wTriplesSem > 0 Then
                                .Item("EX10").Total += wTriplesSem
                                .Item("10C").Exento += wTriplesSem
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                wTriplesSem = 0
                            Else
                                If MontoAcum02 > 0 And wTriplesSem > 0 And MontoAcum02 < wTriplesSem Then
                                    .Item("EX10").Total += wHorasFijas_P(1)
                                    .Item("10C").Exento += wHorasFijas_P(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    wTriplesSem -= wHorasFijas_P(1)
                                    wTriplesSem = IIf(wTriplesSem <= 0, 0, wTriplesSem)
                                Else
                                    If .Item("10C").Total <> 0 And MontoAcum02 >= 0 Then
                                        .Item("EX10").Total += 0
                                        .Item("10C").Exento += 0
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                        wTriplesSem = 0
                                    End If
                                End If
                            End If
                            nSem = Sem.Semana
                        Next Sem

                        ' Exempt totals are added to EXEN here, so running this procedure twice
                        ' counts them twice.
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
    ''' Triple-rate pay: hourly rate is SueldoDiario divided by 8, times 3. Element 0 is the pay and
    ''' element 2 repeats it as the taxable part; elements 1 and 3 stay 0, and any non-positive
    ''' hours give all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim wDatosss(3) As Double ' * _ 07 * Semana : Semana(MontoDiario, Cap2, MontoPer, MontoDiario, Cap2)

        Try
            With mTRABAJADOR
                'MODIFICADO 28 SEP 2011 --- mayor a cero
                If Horas > 0 Then
                    ' SueldoDiario 400 and 2 hours give 400/8 = 50, times 3 = 150, times 2 = 300.
                    wDatosss(0) = (((.SueldoDiario / 8) * 3) * Horas)
                    wDatosss(2) = wDatosss(0)
                    wDatosss(2) = wDatosss(0)
                End If
            End With
            ' On an exception the message is shown and the function returns Nothing, so indexing
            ' its result in the caller raises an error there.
            Return wDatosss
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double-rate pay with its exempt split. It returns pay (0), exempt (1), taxed (2) and the
    ''' exempt amount accumulated against the period cap (3). The cap is UMA_Diario or the minimum
    ''' wage times 10 for "Q" periods, times 5 otherwise.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim wDatosss(4) As Double ' * _ 07 * Semana : Semana(MontoDiario, Cap2, MontoPer, MontoDiario, Cap2)
        Dim vUMA As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    'MODIFICADO 28 SEP 2011 --- mayor a cero
                    If Horas > 0 Then
                        vUMA = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Same period rule as the caller's weekly budget, so both caps agree for a
                        ' given category.
                        Dim RangoUMA As Double = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)
                        Dim Importe10Megas As Double = vUMA * RangoUMA

                        ' SueldoDiario 800 and 9 hours give 800/8 × 2 × 9 = 1800.
                        wDatosss(0) = (((mTRABAJADOR.SueldoDiario / 8) * 2) * Horas)
                        ' At or below the minimum wage the whole pay is exempt and element 2 stays
                        ' 0.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            wDatosss(1) = wDatosss(0)
                            wDatosss(3) = wDatosss(0)
                        Else
                            ' Otherwise half the pay is exempt up to the cap. With a cap of 500,
                            ' pay 1800 gives half 900, so 500 is exempt and 1300 taxed.
                            If wDatosss(0) / 2 <= Importe10Megas Then
                                wDatosss(1) = wDatosss(0) / 2
                                wDatosss(2) = wDatosss(0) / 2
                                wDatosss(3) = wDatosss(0) / 2
                            Else
                                wDatosss(1) = Importe10Megas
                                wDatosss(2) = wDatosss(0) - Importe10Megas
                                wDatosss(3) = Importe10Megas
                            End If
                        End If

                        ' Applies AcumEx against the cap. With AcumEx 200 and 500 more, 700
                        ' exceeds 500, so exempt becomes 300 and element 3 becomes 500. Element 2
                        ' is not changed by this step.
                        If AcumEx + wDatosss(3) > Importe10Megas Then
                            wDatosss(1) = Importe10Megas - AcumEx
                            If wDatosss(1) < 0 Then wDatosss(1) = 0
                            wDatosss(3) = Importe10Megas
                        Else
                            wDatosss(3) = AcumEx + wDatosss(3)
                        End If
                    End If
                End With
            End With
            ' Any non-positive hours return five zeros.
            Return wDatosss
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed overtime (10C) pay with the same exempt split as doubles, but priced on SueldoDiario
    ''' divided by 7. The cap is always 5 units whatever the period category, and AcumEx does not
    ''' limit it.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim wDatosss(4) As Double ' * _ 07 * Semana : Semana(MontoDiario, Cap2, MontoPer, MontoDiario, Cap2)
        Dim vUMA As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    'MODIFICADO 28 SEP 2011 --- mayor a cero
                    If Horas > 0 Then
                        vUMA = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' Fixed at 5 units, so a "Q" period gets the same cap here as a weekly
                        ' one.
                        Dim Importe10Megas As Double = vUMA * 5

                        ' SueldoDiario 700 and 3 hours give 700/7 × 2 × 3 = 600. Above the minimum
                        ' wage, half (300) is under a 500 cap, so 300 is exempt and 300 taxed.
                        wDatosss(0) = (((mTRABAJADOR.SueldoDiario / 7) * 2) * Horas)
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            wDatosss(1) = wDatosss(0)
                            wDatosss(3) = wDatosss(0)
                        Else
                            If wDatosss(0) / 2 <= Importe10Megas Then
                                wDatosss(1) = wDatosss(0) / 2
                                wDatosss(2) = wDatosss(0) / 2
                                wDatosss(3) = wDatosss(0) / 2
                            Else
                                wDatosss(1) = Importe10Megas
                                wDatosss(2) = wDatosss(0) - Importe10Megas
                                wDatosss(3) = Importe10Megas
                            End If
                        End If
                    End If
                End With
            End With
            Return wDatosss
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class
