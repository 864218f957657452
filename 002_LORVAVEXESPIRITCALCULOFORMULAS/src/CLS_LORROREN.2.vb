' Computes payroll concepts for one worker and period. Each method reads its inputs and writes
' totals into the shared concept collection, which is keyed by codes such as "05", "10" or "PGR1".
' The simple methods take a captured amount from Cap1 when Capturado is set, add the total to an
' accumulator concept (PGR1 or PGR2) and split it into Exento and Gravado. p_10_HORAS_EXTRAS_
' first folds the extra-time rows into one row per week. It then calls the private SUB_ helpers
' for each week, each returning amount, exempt part, taxable part and running exempt total, and
' caps the exempt parts against a weekly budget built from the minimum wage. Totals are
' accumulated with +=, so running a method twice adds its amount to the accumulator twice, and
' each method reports its own exceptions with a message box instead of rethrowing.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_LORROREN
    Implements I_FORMULARIO
    ''' <summary>
    ''' Works out the pending-day count in DPEND and pays it as concept 05 at the worker's daily
    ''' wage. The count comes either from a captured value or, for a worker with nothing paid in the
    ''' previous period and a last movement of "A" or "R" inside it, from the days between that
    ''' movement and the start of the current period.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            'DIAS PENDIENTES

            With mCONCEPTOS

                ' DPEND is reset so a stale count never survives; concept 05 is only written
                ' inside the branches below, so when neither applies its Total keeps whatever it
                ' already held.
                .Item("DPEND").Total = 0

                If .Item("DPEND").Capturado Then
                    ' A captured count of zero is treated as no value: DPEND stays 0, concept 05
                    ' is left untouched and the automatic calculation is not tried either.
                    If Not .Item("DPEND").Cap1 = 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' VB And/Or evaluate both sides, and every condition must hold: PercPeriodoAnt
                    ' is 0, the last movement is "A" or "R", and its date lies within the previous
                    ' period's start and end dates.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff with DayOfYear counts calendar days from the movement date
                            ' to the current period start. Example: movement on the 10th and
                            ' period starting on the 16th of the same month give 6 days, and with
                            ' SueldoDiario 300 concept 05 becomes 1800.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                            ' A movement date after the period start would give a negative count;
                            ' it is floored to 0 so no negative days are paid.
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If

                ' The 05 amount is added to PGR1 whichever branch ran, including when none did.
                .Item("PGR1").Total += .Item("05").Total


                ' Concept 05 is treated as fully taxable: the whole Total goes to Gravado.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies a captured amount into concept 06 and treats all of it as exempt; unlike concepts 05,
    ''' 07 and 08 it is not added to PGR1. Without a capture, Total keeps the value it already has.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS

                If .Item("06").Capturado Then .Item("06").Total = .Item("06").Cap1

                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With


        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 07 takes its captured amount, is added to PGR1 and is fully taxable. When not
    ''' captured, its existing Total is used unchanged.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS

                If .Item("07").Capturado Then .Item("07").Total = .Item("07").Cap1

                .Item("PGR1").Total += .Item("07").Total

                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as concept 07 applied to concept 08: captured amount if any, added to PGR1, all
    ''' of it taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            'COMPENSACION EXT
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
    ''' Computes concept 08A as the gap between a monthly figure built from the zone minimum wage
    ''' and the total of concept 31, unless an amount was captured; the result accumulates into PGR2
    ''' rather than PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mSALARIO_DIARIO As Double
        Dim mSALARIO_MENSUAL As Double
        Dim mSALARIO_SEMANAL As Double
        Try
            Dim colConceptos = mCONCEPTOS
            Dim oTrab = mTRABAJADOR

            ' Reset first so the uncaptured path yields 0 when concept 31 has no total.
            colConceptos("08A").Total = 0 'Compensación CCT
            oTrab.LoadKardexBasico()

            'calcula salarios 
            With colConceptos
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' The monthly figure is 16 times the daily minimum. Example: a minimum of 200
                    ' gives 3200; with concept 31 at 3000, 08A becomes 200. The difference is not
                    ' clamped, so a concept 31 total above the figure gives a negative 08A.
                    mSALARIO_DIARIO = gPARAMS02.SalarioMinimoZona
                    mSALARIO_MENSUAL = mSALARIO_DIARIO * 16
                    ' Concept 31 must already hold its total for the period when this runs; while
                    ' it is 0 the compensation stays 0.
                    If Not .Item("31").Total = 0 Then
                        .Item("08A").Total = mSALARIO_MENSUAL - .Item("31").Total
                    End If

                End If

                .Item("PGR2").Total += .Item("08A").Total

                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays the worker's extra time week by week: double and triple hours (10, 11), holiday work
    ''' (17), rest-day work (18) and fixed hours (10C), adding the exempt parts to EX10, EX17 and
    ''' EX18 and finally to EXEN. Returns at once when no extra-time collection is given.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try
            Dim oPer = mPERIODO

            With mCONCEPTOS

                Dim oTrab = mTRABAJADOR
                ' Only the 10, EX10 and 11 totals are reset; 10C, 17, 18, EX17 and EX18 totals and
                ' every Cap1 and Exento are added to with +=, so they carry whatever they held
                ' when the method starts.
                .Item("10").Total = 0
                .Item("EX10").Total = 0

                .Item("11").Total = 0
                Dim mSemana As Integer


                Dim old_mTotExe As Double = 0
                Dim mHorasTrab As Double
                Dim mExentos As Double

                Dim mNextConcepto As CLS_TIEMPoEXTRA
                Dim mHorasExtraDobles As Integer

                'Concentrando las horas por semana
                Dim mHoras_Col As New CLS_TIEMPoEXTRA_COLLECTION
                ' Rows are merged only when they follow a row of the same week, so the input must
                ' be sorted by week.
                For Each Concepto As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    ' mSemana holds the previous row's week. A changed week opens a new object
                    ' keyed by the week number as a string; an unchanged week fetches the object
                    ' already in mHoras_Col by that key and the row's values are added to it.
                    If Not Concepto.Semana = mSemana Then
                        mNextConcepto = New CLS_TIEMPoEXTRA
                        mNextConcepto.ClaveConcepto = Concepto.Semana.ToString
                    Else
                        mNextConcepto = mHoras_Col.Item(Concepto.Semana.ToString)
                    End If
                    With mNextConcepto
                        .DescansoActuales += Concepto.DescansoActuales
                        .DescansoAnteriores += Concepto.DescansoAnteriores()
                        .DescansoTotal += Concepto.DescansoTotal()
                        .FestivoActual += Concepto.FestivoActual()
                        .FestivoAnteriores += Concepto.FestivoAnteriores()
                        .FestivoTotal += Concepto.FestivoTotal()
                        .HorasExtraActuales += Concepto.HorasExtraActuales()
                        .HorasExtraAnteriores += Concepto.HorasExtraAnteriores()
                        .HorasExtraTotales += Concepto.HorasExtraTotales()
                        .HorasExtra_fijas += Concepto.HorasExtra_fijas()
                    End With
                    ' ClavePeriodo and Semana are taken from the latest row folded into the week.
                    mNextConcepto.ClavePeriodo = Concepto.ClavePeriodo()
                    mNextConcepto.Semana = Concepto.Semana
                    mHoras_Col.Add(mNextConcepto)
                    mSemana = Concepto.Semana
                Next

                Dim SalMin As Double
                Dim PISals As Integer

                mSemana = 0
                Dim nAcumSalMin As Double
                nAcumSalMin = GetSalarioMinimo_(oTrab, oPer)

                For Each Concepto As CLS_TIEMPoEXTRA In mHoras_Col
                    ' The minimum wage is looked up once before the loop; each week gets a fresh
                    ' exempt budget SalMin of that wage times 10 for categories starting with "Q",
                    ' else times 5. Example: minimum 200 and a non-Q category give a weekly budget
                    ' of 1000.
                    PISals = IIf(Mid(oPer.Categoria, 1, 1) = "Q", 10, 5)
                    SalMin = nAcumSalMin * PISals
                    ' old_mTotExe, the running exempt total passed to the helpers as AcumEx,
                    ' restarts when the week changes; mSemana is only updated inside the paid
                    ' branch.
                    If Not Concepto.Semana = mSemana Then old_mTotExe = 0
                    ' The week's rest days, rounded up to whole days, go to the helpers as
                    ' nExentos. Only SUB_DESCANSO_ uses it, as a multiplier of its limit.
                    ' SUB_FESTIVO_ replaces it with the day count.
                    Dim mPGR1 As Double = Math.Ceiling(Concepto.DescansoActuales)
                    ' The first 18 (Q categories) or 9 actual hours of the week are paid as
                    ' double, the rest as triple. Example: 12 hours in a non-Q category give 9
                    ' double and 3 triple hours; the += adds to whatever the week object already
                    ' held.
                    Dim mPorcentajeHorasEXtDob As Integer = IIf(Mid(oPer.Categoria, 1, 1) = "Q", 18, 9)
                    Dim nHorasDobles As Integer = mPorcentajeHorasEXtDob
                    With Concepto
                        .HorasExtraDobles += IIf(Concepto.HorasExtraActuales >= nHorasDobles, nHorasDobles, Concepto.HorasExtraActuales)
                        .HorasExtraTriples += IIf(Concepto.HorasExtraActuales >= nHorasDobles, Concepto.HorasExtraActuales - nHorasDobles, 0)
                    End With

                    ' The test reads mNextConcepto, which after the grouping loop is the last week
                    ' object built, so the same answer applies to every week in this loop.
                    If Not mNextConcepto.IsSemanaTrunca Then

                        'Pagando horas extras
                        Dim Campos() As Double

                        ' Campos holds the amount (0), exempt part (1), taxable part (2) and
                        ' running exempt total (3); MontoAnterior goes in as 0 and the rounded-up
                        ' rest days as nExentos.
                        Campos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Concepto.HorasExtraDobles, 0, mPGR1, old_mTotExe)
                        .Item("10").Cap1 += Concepto.HorasExtraDobles
                        .Item("10").Total += Campos(0)
                        old_mTotExe += Campos(3)
                        mExentos = Campos(1)
                        ' When the helper's exempt part reaches the remaining budget, only the
                        ' budget is exempted and the budget is spent, and in this branch Campos(2)
                        ' is not added to PGR1. Otherwise the exempt part is taken in full, the
                        ' taxable part goes to PGR1 and the budget shrinks, floored at 0.
                        If mExentos >= SalMin Then
                            .Item("EX10").Total += SalMin
                            .Item("10").Exento += SalMin
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            SalMin = 0
                        Else
                            .Item("EX10").Total += Campos(1)
                            .Item("PGR1").Total += Campos(2)
                            .Item("10").Exento += Campos(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            SalMin -= Campos(1)
                            SalMin = IIf(SalMin <= 0, 0, SalMin)
                        End If

                        'HORAS EXT. TRIPLES.
                        Dim nCampos() As Double

                        ' Triple hours get no exempt part and touch neither SalMin nor
                        ' old_mTotExe; their whole amount goes to PGR1, and Exento is set, not
                        ' added, to 0 with Gravado recomputed from the running Total each week.
                        nCampos = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Concepto.HorasExtraTriples)
                        .Item("11").Cap1 += Concepto.HorasExtraTriples
                        .Item("11").Total += nCampos(0)
                        .Item("PGR1").Total += nCampos(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                        'Pagando festivo
                        Campos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Concepto.FestivoActual, 0, mPGR1, old_mTotExe)
                        ' Holiday pay draws on the same weekly budget; its taxable part Campos(2)
                        ' is not added to PGR1 in any branch.
                        .Item("17").Cap1 += Concepto.FestivoActual
                        .Item("17").Total += Campos(0)
                        old_mTotExe += Campos(3)
                        mExentos = Campos(1)
                        If mExentos >= SalMin Then
                            ' When the budget is already spent but the holiday has a nonzero total
                            ' and a positive exempt part, a token 0.01 is recorded as exempt
                            ' rather than nothing.
                            If SalMin > 0 Then
                                .Item("EX17").Total += SalMin
                                .Item("17").Exento += SalMin
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                SalMin = 0
                            Else
                                If Not .Item("17").Total = 0 And mExentos > 0 Then
                                    .Item("EX17").Total += 0.01
                                    .Item("17").Exento += 0.01
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    SalMin = 0
                                End If
                            End If
                        Else
                            ' A nonzero exempt part below the remaining budget is exempted in full
                            ' and taken off the budget.
                            If Not mExentos = 0 Then
                                .Item("EX17").Total += mExentos
                                .Item("17").Exento += mExentos
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                SalMin -= mExentos
                                SalMin = IIf(SalMin <= 0, 0, SalMin)
                            Else
                                If Not .Item("17").Total = 0 And mExentos > 0 Then
                                    .Item("EX17").Total += 0.01
                                    .Item("17").Exento += 0.01
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    SalMin = 0
                                End If
                            End If
                        End If

                        'Pagando descanso
                        Campos = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Concepto.DescansoActuales, 0, mPGR1, old_mTotExe)
                        ' Rest-day pay follows the same budget rule as double hours, its taxable
                        ' part going to PGR1 only when the exempt part fits the remaining budget.
                        .Item("18").Cap1 += Concepto.DescansoActuales
                        .Item("18").Total += Campos(0)
                        old_mTotExe += Campos(3)
                        mExentos = Campos(1)
                        If mExentos >= SalMin Then
                            .Item("EX18").Total += SalMin
                            .Item("18").Exento += SalMin
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            SalMin = 0
                        Else
                            .Item("EX18").Total += Campos(1)
                            .Item("PGR1").Total += Campos(2)
                            .Item("18").Exento += Campos(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            SalMin -= Campos(1)
                            SalMin = IIf(SalMin <= 0, 0, SalMin)
                        End If

                        'Pgar Horas 5th/5
                        Campos = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, Concepto.HorasExtra_fijas, 0, mPGR1, old_mTotExe)
                        ' Fixed hours are not checked against SalMin: their exempt part goes
                        ' straight to EX10 and the 10C Exento, and their taxable part to PGR1.
                        .Item("10C").Cap1 += Concepto.HorasExtra_fijas
                        .Item("10C").Total += Campos(0)
                        .Item("EX10").Total += Campos(1)
                        .Item("PGR1").Total += Campos(2)
                        .Item("10C").Exento += Campos(1)
                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                        old_mTotExe += Campos(3)
                        ' Records the last paid week so the next different week restarts
                        ' old_mTotExe.
                        mSemana = Concepto.Semana

                    End If

                Next

                ' EXEN receives the three EX totals as they stand after the loop, and EX17 and
                ' EX18 include anything they held before this method ran.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With


        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices triple hours at the daily wage over an 8-hour day times 3 per hour, all of it
    ''' taxable: index 2 repeats index 0 and index 1 stays 0. Example: SueldoDiario 400 and 3 hours
    ''' give 400/8×3×3 = 450. Zero or negative hours return an all-zero array; on an exception a
    ''' message is shown and Nothing is returned.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim nCampos(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    nCampos(0) = .SueldoDiario / 8 * 3 * Horas

                    nCampos(2) = nCampos(0)
                    nCampos(2) = nCampos(0)
                End If

                Return nCampos
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Prices double hours at the daily wage over 8 times 2 per hour and splits the amount against
    ''' a ceiling of the minimum wage times 10 (Q categories) or 5. A worker earning at most the
    ''' minimum wage has the whole amount exempt; otherwise half is exempt up to the ceiling and the
    ''' rest taxable. MontoAnterior and nExentos are not read.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Try
            Dim nCampos(4) As Double

            With mTRABAJADOR

                Dim mPagoDoblePIs As Double
                Dim mPIsActual As Double
                Dim mPImaximo As Double

                If Horas > 0 Then
                    mPIsActual = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    mPagoDoblePIs = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                    mPImaximo = mPIsActual * mPagoDoblePIs


                    ' Example: SueldoDiario 400, minimum 200, non-Q category: ceiling 1000; 9
                    ' hours give 400/8×2×9 = 900, of which 450 is exempt and 450 taxable.
                    nCampos(0) = .SueldoDiario / 8 * 2 * Horas
                    If .SueldoDiario <= mPIsActual Then
                        nCampos(1) = nCampos(0)
                        nCampos(3) = nCampos(0)
                    Else
                        If nCampos(0) / 2 <= mPImaximo Then
                            nCampos(1) = nCampos(0) / 2
                            nCampos(2) = nCampos(0) / 2
                            nCampos(3) = nCampos(0) / 2
                        Else
                            nCampos(1) = mPImaximo
                            nCampos(2) = nCampos(0) - mPImaximo
                            nCampos(3) = mPImaximo
                        End If
                    End If
                    ' AcumEx limits the exempt part: with AcumEx 700 and 450 new, 1150 exceeds
                    ' 1000, so only 300 is exempt and Campos(3) becomes the ceiling while
                    ' Campos(2) stays as computed. Otherwise Campos(3) becomes AcumEx plus the new
                    ' exempt part.
                    If AcumEx + nCampos(3) > mPImaximo Then
                        nCampos(1) = mPImaximo - AcumEx
                        If nCampos(1) < 0 Then nCampos(1) = 0
                        nCampos(3) = mPImaximo
                    Else
                        nCampos(3) = AcumEx + nCampos(3)
                    End If
                End If

                Return nCampos
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Same split as double hours, but the hourly rate divides the daily wage by 7 and the ceiling
    ''' is always five minimum wages whatever the period category. Example: SueldoDiario 350 and 2
    ''' hours give 350/7×2×2 = 200.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim mPIsActual As Double
        Dim mPImaximo As Double
        Try
            Dim nCampos(4) As Double
            With mTRABAJADOR

                If Horas > 0 Then
                    mPIsActual = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    mPImaximo = mPIsActual * 5

                    nCampos(0) = .SueldoDiario / 7 * 2 * Horas

                    If .SueldoDiario <= mPIsActual Then
                        nCampos(1) = nCampos(0)
                        nCampos(3) = nCampos(0)
                    Else
                        If nCampos(0) / 2 <= mPImaximo Then
                            nCampos(1) = nCampos(0) / 2
                            nCampos(2) = nCampos(0) / 2
                            nCampos(3) = nCampos(0) / 2
                        Else
                            nCampos(1) = mPImaximo
                            nCampos(2) = nCampos(0) - mPImaximo
                            nCampos(3) = mPImaximo
                        End If
                    End If
                    If AcumEx + nCampos(3) > mPImaximo Then
                        nCampos(1) = mPImaximo - AcumEx
                        If nCampos(1) < 0 Then nCampos(1) = 0
                        nCampos(3) = mPImaximo
                    Else
                        nCampos(3) = AcumEx + nCampos(3)
                    End If
                End If

                Return nCampos
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Prices rest-day work at twice the daily wage per day, with a ceiling of five minimum wages
    ''' per unit of nExentos, which the caller passes as the week's rest days rounded up. With
    ''' nExentos 0 the ceiling is 0 and, for wages above the minimum, nothing is exempt.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim mPIsActual As Double
        Dim mPImaximo As Double
        Try
            Dim nCampos(4) As Double
            With mTRABAJADOR

                If Dias > 0 Then
                    mPIsActual = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    mPImaximo = mPIsActual * 5 * nExentos

                    ' Example: SueldoDiario 400, minimum 200, 1 day and nExentos 1: amount 800,
                    ' ceiling 1000, so 400 is exempt and 400 taxable.
                    nCampos(0) = .SueldoDiario * 2 * Dias

                    If .SueldoDiario <= mPIsActual Then
                        nCampos(1) = nCampos(0)
                        nCampos(3) = nCampos(0)
                    Else
                        If nCampos(0) / 2 <= mPImaximo Then
                            nCampos(1) = nCampos(0) / 2
                            nCampos(2) = nCampos(0) / 2
                            nCampos(3) = nCampos(0) / 2
                        Else
                            nCampos(1) = mPImaximo
                            nCampos(2) = nCampos(0) - mPImaximo
                            nCampos(3) = mPImaximo
                        End If
                    End If
                    If AcumEx + nCampos(3) > mPImaximo Then
                        nCampos(1) = mPImaximo - AcumEx
                        If nCampos(1) < 0 Then nCampos(1) = 0
                        nCampos(3) = mPImaximo
                    Else
                        nCampos(3) = AcumEx + nCampos(3)
                    End If
                End If

                Return nCampos
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Same split for holiday work, but the incoming nExentos is discarded and replaced by the day
    ''' count rounded up, so the ceiling grows with the days worked.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim mPIsActual As Double
        Dim mPImaximo As Double
        Try
            Dim nCampos(4) As Double
            With mTRABAJADOR

                If Dias > 0 Then
                    mPIsActual = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Example: 1.5 days give nExentos 2 and, with minimum 200, a ceiling of 2000;
                    ' at SueldoDiario 400 the amount is 400×2×1.5 = 1200, of which 600 is exempt.
                    nExentos = IIf((Dias - Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    mPImaximo = mPIsActual * 5 * nExentos

                    nCampos(0) = .SueldoDiario * 2 * Dias

                    If .SueldoDiario <= mPIsActual Then
                        nCampos(1) = nCampos(0)
                        nCampos(3) = nCampos(0)
                    Else
                        If nCampos(0) / 2 <= mPImaximo Then
                            nCampos(1) = nCampos(0) / 2
                            nCampos(2) = nCampos(0) / 2
                            nCampos(3) = nCampos(0) / 2
                        Else
                            nCampos(1) = mPImaximo
                            nCampos(2) = nCampos(0) - mPImaximo
                            nCampos(3) = mPImaximo
                        End If
                    End If
                    If AcumEx + nCampos(3) > mPImaximo Then
                        nCampos(1) = mPImaximo - AcumEx
                        If nCampos(1) < 0 Then nCampos(1) = 0
                        nCampos(3) = mPImaximo
                    Else
                        nCampos(3) = AcumEx + nCampos(3)
                    End If
                End If

                Return nCampos
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Concept 10A takes its captured amount if any, is added to PGR1 and is fully taxable; it does
    ''' not pass through the weekly budget used by p_10_HORAS_EXTRAS_.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then .Item("10A").Total = .Item("10A").Cap1
                .Item("PGR1").Total += .Item("10A").Total

                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function
End Class
