' Computes payroll concepts for one worker in one period by writing to entries of the mCONCEPTOS
' collection, keyed by concept code. Each routine sets an entry's Total, splits it into Exento and
' Gravado, and adds the result into shared aggregate entries: PGR1 for most taxable amounts, PGR2
' for 08A, and EXEN for the overtime exemptions. The overtime routine first groups time records by
' week. It then sends each week's double hours, triple hours, holidays, rest days and fixed hours
' to private helpers, and each helper returns an array of amount, exempt, taxable and running
' exempt total. Because the aggregates only grow, each routine must run once per calculation, and
' 08A must run after concept 31 has its Total. Exceptions are shown in a message box instead of
' being passed to the caller.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MODULO_CALCULO.LEGACY

Partial Public Class CLS_CRYSTAL_SHAM
    Implements I_FORMULARIO

    ''' <summary>
    ''' Pending days for a worker who started or re-entered in the previous period and was paid
    ''' nothing in it. The day count goes into DPEND, and concept 05 carries the same count in Cap1
    ''' and the days times SueldoDiario in Total.
    ''' </summary>
    Function p_05_DiasPendientes( _
               ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
           )
        Try
            With mCONCEPTOS
                ' DPEND starts at zero so that a capture of 0, or a worker who fails the automatic
                ' test, leaves no pending days.
                .Item("DPEND").Total = 0
                ' A captured value wins over the automatic calculation. A capture whose Cap1 is 0
                ' makes no change to concept 05.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' The automatic path runs only when the previous-period perception is zero and
                    ' the last movement is "A" or "R". That movement date must also fall inside
                    ' the previous period's start and end dates, both ends included.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DayOfYear counts whole days between the two dates. For example, a
                            ' movement on the 10th and a period starting on the 16th give 6 days,
                            ' which is 1800 at a SueldoDiario of 300.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            ' A movement dated after the current period start would give a
                            ' negative count, so it is clamped to zero days.
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If
                ' Concept 05's Total is never reset in this routine. When neither branch assigns
                ' it, whatever value it already holds is what gets added to PGR1.
                .Item("PGR1").Total += .Item("05").Total
                ' Pending days are treated as fully taxable: Exento is 0 and Gravado equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Infonavit refund. A captured Cap1 becomes the Total, and otherwise the existing Total is
    ''' kept.
    ''' </summary>
    Function p_06_RembolsoInfonavit( _
                   ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                )
        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then .Item("06").Total = .Item("06").Cap1
                ' The whole amount is exempt and nothing is added to PGR1. This is the one routine
                ' here whose amount stays out of the taxable aggregate.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Compensation 07: it takes the captured amount if there is one, adds it to PGR1 and makes it
    ''' fully taxable.
    ''' </summary>
    Function p_07_CompensacionRET( _
                 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
              )
        Try
            With mCONCEPTOS
                ' Without a capture, Total is not reset, so the value it already holds is carried
                ' into PGR1.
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
    ''' Compensation 08 follows the same rule as 07: a capture overrides the Total, the Total goes
    ''' to PGR1, and all of it is taxable.
    ''' </summary>
    Function p_08_CompensacionEXT( _
                 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
              )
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
    ''' Contractual compensation 08A. It tops concept 31 up to 16 times the zone minimum wage, and
    ''' the result goes to PGR2 instead of PGR1.
    ''' </summary>
    Function p_08A_CompensacionCCT( _
                       ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                    )
        Try
            With mCONCEPTOS

                Dim SalarioQuincena As Double
                Dim SalarioSemanal As Double
                Dim compensacion As Double

                ' The reset ensures that the automatic path adds nothing when concept 31 is zero.
                .Item("08A").Total = 0
                mTRABAJADOR.LoadKardexBasico()

                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' The parameter is the zone minimum wage. Multiplying it by 16 gives the
                    ' target, so a minimum of 200 yields a target of 3200.
                    SalarioSemanal = gPARAMS02.SalarioMinimoZona
                    SalarioQuincena = SalarioSemanal * 16
                    If .Item("31").Total <> 0 Then
                        ' With concept 31 at 2800 and a target of 3200, the result is 400. No
                        ' floor is applied, so a concept 31 above the target gives a negative
                        ' amount.
                        .Item("08A").Total = SalarioQuincena - .Item("31").Total
                    End If
                End If
                ' 08A is the only concept in this file that accumulates into PGR2.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overtime. The time records are regrouped by week, and the weekly hours are then split into
    ''' double and triple hours against a weekly cap. Each week starts a fresh exemption allowance,
    ''' which concepts 10, 17 and 18 draw down in that order. Concept 10C adds its exempt part to
    ''' EX10 separately from that allowance.
    ''' </summary>
    Overridable Function p_10_HORAS_EXTRAS_( _
                 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION _
           )
        ' With no time records the routine leaves every concept untouched, including EXEN.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With mPERIODO
                With mTRABAJADOR
                    Dim j As Integer
                    With mCONCEPTOS
                        'persistencia  en la semana, el concepto ya fue tomado en cuenta
                        Dim mSemanaAnt As Integer
                        Dim mSemanaMax As Integer
                        Dim mExento As Double
                        Dim SumaHrExtraDoble As Double
                        Dim Exentos As Double
                        Dim mHrs2 As CLS_TIEMPoEXTRA
                        Dim mHrs As CLS_TIEMPoEXTRA
                        Dim mSemanas As CLS_TIEMPoEXTRA_COLLECTION
                        Dim mHorasExtraDoble As Double()
                        Dim mFestivo As Double()
                        Dim mHorasTriples As Double()
                        Dim mDescanso As Double()
                        Dim mHrsFijas As Double()


                        ' Only the Totals of 10, EX10 and 11 are reset. The Cap1 fields and the
                        ' entries 17, 18, 10C, EX17 and EX18 are all updated with +=, so they
                        ' build on whatever values they already hold.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0

                        SumaHrExtraDoble = 0


                        ' The first pass builds one summary object per week and keys it by the
                        ' week number as text. Records of the same week must be adjacent, because
                        ' only the previous record's week is compared.
                        mSemanas = New CLS_TIEMPoEXTRA_COLLECTION()
                        j = 0
                        For Each mHrs In mCONCEPTOSHrs
                            j = j + 1
                            ' A change of week starts a new summary object. The same week as the
                            ' previous record fetches the summary already stored under that key.
                            If mHrs.Semana <> mSemanaAnt Then
                                mHrs2 = New CLS_TIEMPoEXTRA
                                mHrs2.ClaveConcepto = mHrs.Semana.ToString
                            Else
                                mHrs2 = mSemanas(mHrs.Semana.ToString)
                            End If

                            ' Each hour and day field of the record is summed into the week's
                            ' summary.
                            With mHrs2
                                .DescansoActuales += mHrs.DescansoActuales
                                .DescansoAnteriores += mHrs.DescansoAnteriores
                                .DescansoTotal += mHrs.DescansoTotal

                                .FestivoActual += mHrs.FestivoActual
                                .FestivoAnteriores += mHrs.FestivoAnteriores
                                .FestivoTotal += mHrs.FestivoTotal

                                .HorasExtraActuales += mHrs.HorasExtraActuales
                                .HorasExtraAnteriores += mHrs.HorasExtraAnteriores
                                .HorasExtraTotales += mHrs.HorasExtraTotales
                                .HorasExtra_fijas += mHrs.HorasExtra_fijas

                                mHrs2.ClavePeriodo = mHrs.ClavePeriodo
                                mHrs2.Semana = mHrs.Semana

                                ' Add is called for every record, including records that belong to
                                ' a week already stored.
                                mSemanas.Add(mHrs2)
                            End With
                            ' j ends as the number of raw records. This count is passed on to the
                            ' helpers later as PriAcumDob.
                            mSemanaAnt = mHrs.Semana
                        Next

                        mSemanaAnt = 0
                        Dim SueldoMinimo As Double
                        ' The minimum wage comes from MOD_FUNCIONES for this worker and period. It
                        ' is the base for every exemption cap in this routine.
                        SueldoMinimo = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        Dim FactorExentos As Integer
                        Dim TopeDobles As Integer
                        Dim TopeDoblesSemana As Double
                        Dim ExentosFd As Double
                        Dim PriAcumDob As Double

                        ' The second pass walks the weekly summaries in order.
                        For Each mHrs In mSemanas

                            ' A period category beginning with "Q" gets 10 minimum wages of
                            ' exemption per week, and any other category gets 5. With a minimum of
                            ' 200 the allowance is 2000 or 1000, and it is refreshed on every
                            ' iteration.
                            FactorExentos = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            ExentosFd = SueldoMinimo * FactorExentos

                            ' The running exempt total that is passed to the helpers starts again
                            ' at zero whenever the week number changes.
                            If mHrs.Semana <> mSemanaAnt Then
                                SumaHrExtraDoble = 0
                            End If

                            ' PriAcumDob takes j, the count of raw records, rather than a per-week
                            ' value. SUB_DESCANSO_ uses it as a multiplier.
                            PriAcumDob = j
                            ' The cap on double hours is 18 for a "Q" category and 9 for any
                            ' other.
                            TopeDobles = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            TopeDoblesSemana = TopeDobles

                            ' The hours up to the cap count as doubles and the excess counts as
                            ' triples. With 12 hours and a cap of 9, that is 9 double hours and 3
                            ' triple hours.
                            mHrs.HorasExtraDobles += IIf(mHrs.HorasExtraActuales >= TopeDoblesSemana, TopeDoblesSemana, mHrs.HorasExtraActuales)
                            mHrs.HorasExtraTriples += IIf(mHrs.HorasExtraActuales >= TopeDoblesSemana, mHrs.HorasExtraActuales - TopeDoblesSemana, 0)
                            If Not mHrs2.IsSemanaTrunca Then
                                '----------------------------------------------------------------------------------
                                'CONCEPTO 10 Y EX10 : HORAS EXTRAS DOBLES
                                '----------------------------------------------------------------------------------
                                mHorasExtraDoble = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO,
                                                                              mHrs.HorasExtraDobles,
                                                                              0,
                                                                              PriAcumDob,
                                                                              SumaHrExtraDoble)
                                ' The Cap1 fields accumulate hours, while Total accumulates the
                                ' money that the helper returns in index 0.
                                .Item("10").Cap1 += mHrs.HorasExtraDobles
                                .Item("10").Total += mHorasExtraDoble(0)
                                SumaHrExtraDoble += mHorasExtraDoble(3)

                                Exentos = mHorasExtraDoble(1)
                                ' When the helper's exempt part reaches the remaining allowance,
                                ' only the allowance is exempted and the allowance is used up. On
                                ' this branch PGR1 receives nothing from concept 10.
                                If Exentos >= ExentosFd Then
                                    .Item("EX10").Total += ExentosFd
                                    .Item("10").Exento += ExentosFd
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    ExentosFd = 0
                                Else
                                    ' Below the allowance, the helper's exempt part is kept, its
                                    ' taxable part goes to PGR1, and the allowance shrinks by the
                                    ' exempt amount but never below zero.
                                    .Item("EX10").Total += mHorasExtraDoble(1)
                                    .Item("PGR1").Total += mHorasExtraDoble(2)
                                    .Item("10").Exento += mHorasExtraDoble(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    ExentosFd -= mHorasExtraDoble(1)
                                    ExentosFd = IIf(ExentosFd <= 0, 0, ExentosFd)
                                End If

                                '----------------------------------------------------------------------------------
                                'CALCULO DE HORAS EXTRAS TIPO TRIPLE
                                '----------------------------------------------------------------------------------
                                mHorasTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHrs.HorasExtraTriples)
                                ' Triple hours have no exempt part. Their whole amount is added to
                                ' PGR1 and concept 11 is fully taxable.
                                .Item("11").Cap1 += mHrs.HorasExtraTriples
                                .Item("11").Total += mHorasTriples(0)
                                .Item("PGR1").Total += mHorasTriples(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                '----------------------------------------------------------------------------------
                                'CONCEPTO 17 Y EX17
                                '----------------------------------------------------------------------------------
                                mFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHrs.FestivoActual, 0, PriAcumDob, SumaHrExtraDoble)
                                ' Holiday days use the allowance that concept 10 left over for
                                ' this week.
                                .Item("17").Cap1 += mHrs.FestivoActual
                                .Item("17").Total += mFestivo(0)
                                SumaHrExtraDoble += mFestivo(3)
                                Exentos = mFestivo(1)

                                ' If the allowance is already spent but concept 17 has an amount,
                                ' a fixed 0.01 is still recorded as exempt, so that the concept
                                ' carries a nonzero exemption.
                                If Exentos >= ExentosFd Then
                                    If ExentosFd > 0 Then
                                        .Item("EX17").Total += ExentosFd
                                        .Item("17").Exento += ExentosFd
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        ExentosFd = 0
                                    Else
                                        If .Item("17").Total <> 0 Then
                                            .Item("EX17").Total += 0.01
                                            .Item("17").Exento += 0.01
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            ExentosFd = 0
                                        End If
                                    End If
                                Else
                                    ' A nonzero exempt part below the allowance is taken whole,
                                    ' and the allowance is reduced by the same amount.
                                    If Exentos <> 0 Then
                                        .Item("EX17").Total += Exentos
                                        .Item("17").Exento += Exentos
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        ExentosFd -= Exentos
                                        ExentosFd = IIf(ExentosFd <= 0, 0, ExentosFd)
                                    Else
                                        If .Item("17").Total <> 0 And Exentos > 0 Then
                                            .Item("EX17").Total += 0.01
                                            .Item("17").Exento += 0.01
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            ExentosFd = 0
                                        End If
                                    End If
                                End If

                                '----------------------------------------------------------------------------------
                                'CONCEPTO 18 Y EX18
                                '----------------------------------------------------------------------------------
                                mDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mHrs.DescansoActuales, 0, PriAcumDob, SumaHrExtraDoble)
                                ' Rest days take whatever allowance remains after concepts 10 and
                                ' 17.
                                .Item("18").Cap1 += mHrs.DescansoActuales
                                .Item("18").Total += mDescanso(0)
                                SumaHrExtraDoble += mDescanso(3)
                                Exentos = mDescanso(1)

                                ' The split mirrors concept 10. The capped branch exempts only the
                                ' remaining allowance and adds nothing to PGR1, while the other
                                ' branch adds the taxable part to PGR1.
                                If Exentos >= ExentosFd Then
                                    .Item("EX18").Total += ExentosFd
                                    .Item("18").Exento += ExentosFd
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    ExentosFd = 0
                                Else
                                    .Item("EX18").Total += mDescanso(1)
                                    .Item("PGR1").Total += mDescanso(2)
                                    .Item("18").Exento += mDescanso(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    ExentosFd -= mDescanso(1)
                                    ExentosFd = IIf(ExentosFd <= 0, 0, ExentosFd)
                                End If

                                ' Fixed overtime does not use the weekly allowance. The helper
                                ' applies its own cap of five minimum wages.
                                mHrsFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO,
                                                                      mHrs.HorasExtra_fijas,
                                                                      0,
                                                                      PriAcumDob,
                                                                      SumaHrExtraDoble)

                                .Item("10C").Cap1 += mHrs.HorasExtra_fijas
                                .Item("10C").Total += mHrsFijas(0)
                                ' The exempt part of fixed overtime is added to EX10, so EX10
                                ' covers both concept 10 and concept 10C.
                                .Item("EX10").Total += mHrsFijas(1)
                                .Item("PGR1").Total += mHrsFijas(2)
                                .Item("10C").Exento += mHrsFijas(1)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                SumaHrExtraDoble += mHrsFijas(3)

                                mSemanaAnt = mHrs.Semana
                            End If
                        Next

                        ' EXEN receives the three exemption subtotals once, after all weeks have
                        ' been processed.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total
                    End With
                End With
            End With
        Catch ex As Exception
            ' If the routine fails partway, the concepts keep the partial sums written so far.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Triple-hour pay is 3 times the hourly rate, where the hourly rate is SueldoDiario divided by
    ''' 8. The returned array has the amount in index 0 and the same amount as taxable in index 2.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_( _
                                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal Horas As Double _
                             ) As Double()
        ' The array has four slots. Slots 1 and 3 stay zero, and zero hours return all zeros.
        Dim mRes(3) As Double

        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    ' With a SueldoDiario of 400 and 3 hours: 400 / 8 = 50, 50 * 3 = 150, and 150
                    ' * 3 = 450.
                    mRes(0) = .SueldoDiario / 8 * 3 * Horas
                    mRes(2) = mRes(0)
                    mRes(2) = mRes(0)
                End If
            End With
            Return mRes
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double-hour pay with its exempt split. The returned array holds the amount in index 0, the
    ''' exempt part in 1, the taxable part in 2, and the running exempt total, including AcumEx and
    ''' capped, in 3.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_( _
                                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal Horas As Double, _
                                ByVal MontoAnterior As Double, _
                                ByVal nExentos As Integer, _
                                ByVal AcumEx As Double _
                             ) As Double()
        ' Zero or negative hours return an array of zeros.
        Dim mRes(4) As Double
        Dim ExentosMensual As Double
        Dim ExentosDiario As Double
        Dim ExentosCalculados As Double

        Try
            With mPERIODO
                With mTRABAJADOR
                    If Horas > 0 Then
                        ' The cap is the minimum wage times 10 for a "Q" category and times 5
                        ' otherwise. With a minimum of 200 on a non-"Q" period, the cap is 1000.
                        ExentosMensual = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ExentosDiario = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        ExentosCalculados = ExentosMensual * ExentosDiario
                        'CALCULO LAS HORAS DOBLES EN EL PERIODO
                        mRes(0) = .SueldoDiario / 8 * 2 * Horas
                        ' A worker earning no more than the minimum wage has the whole amount
                        ' exempt and nothing taxable.
                        If .SueldoDiario <= ExentosMensual Then
                            mRes(1) = mRes(0)
                            mRes(3) = mRes(0)
                        Else
                            ' Otherwise half the amount is exempt, up to the cap. At 400 a day and
                            ' 9 hours the amount is 900, so 450 is exempt and 450 is taxable.
                            If mRes(0) / 2 <= ExentosCalculados Then
                                mRes(1) = mRes(0) / 2
                                mRes(2) = mRes(0) / 2
                                mRes(3) = mRes(0) / 2
                            Else
                                mRes(1) = ExentosCalculados
                                mRes(2) = mRes(0) - ExentosCalculados
                                mRes(3) = ExentosCalculados
                            End If
                        End If

                        ' If AcumEx plus this exempt part would pass the cap, the exempt part is
                        ' cut to the cap minus AcumEx, with a floor of zero, and index 3 becomes
                        ' the cap. Index 2 is not adjusted by this cut.
                        If AcumEx + mRes(3) > ExentosCalculados Then
                            mRes(1) = ExentosCalculados - AcumEx
                            If mRes(1) < 0 Then mRes(1) = 0
                            mRes(3) = ExentosCalculados
                        Else
                            mRes(3) = AcumEx + mRes(3)
                        End If
                    End If
                End With
            End With

            Return mRes
        Catch ex As Exception
            ' After an exception the function shows the message and returns Nothing. The caller's
            ' indexing of the result then fails inside the caller's own handler.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed overtime uses the same split as double hours. The differences are an hourly rate of
    ''' SueldoDiario divided by 7 and a cap of five minimum wages in every category.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_( _
                                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal Horas As Double, _
                                ByVal MontoAnterior As Double, _
                                ByVal nExentos As Integer, _
                                ByVal AcumEx As Double _
                             ) As Double()
        Dim mRes(4) As Double
        Dim ExentosMensual As Double
        Dim ExentosSemanal As Double

        Try
            With mPERIODO
                With mTRABAJADOR
                    If Horas > 0 Then
                        ExentosMensual = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' The cap does not depend on the period category. A minimum of 200 always
                        ' gives a cap of 1000.
                        ExentosSemanal = ExentosMensual * 5

                        ' With a SueldoDiario of 350 and 4 hours: 350 / 7 = 50, 50 * 2 = 100, and
                        ' 100 * 4 = 400.
                        mRes(0) = .SueldoDiario / 7 * 2 * Horas
                        If .SueldoDiario <= ExentosMensual Then
                            mRes(1) = mRes(0)
                            mRes(3) = mRes(0)
                        Else
                            If mRes(0) / 2 <= ExentosSemanal Then
                                mRes(1) = mRes(0) / 2
                                mRes(2) = mRes(0) / 2
                                mRes(3) = mRes(0) / 2
                            Else
                                mRes(1) = ExentosSemanal
                                mRes(2) = mRes(0) - ExentosSemanal
                                mRes(3) = ExentosSemanal
                            End If
                        End If

                        ' The same clamp against AcumEx applies as for double hours, but the limit
                        ' here is the five-minimum-wage cap.
                        If AcumEx + mRes(3) > ExentosSemanal Then
                            mRes(1) = ExentosSemanal - AcumEx
                            If mRes(1) < 0 Then mRes(1) = 0
                            mRes(3) = ExentosSemanal
                        Else
                            mRes(3) = AcumEx + mRes(3)
                        End If
                    End If
                End With
            End With
            Return mRes
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest-day pay is double SueldoDiario per day. It is split into exempt and taxable parts
    ''' against a cap of five minimum wages times nExentos.
    ''' </summary>
    Private Function SUB_DESCANSO_( _
                       ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal Dias As Double, _
                       ByVal MontoAnterior As Double, _
                       ByVal nExentos As Double, _
                       ByVal AcumEx As Double _
                    ) As Double()
        Dim mRes(4) As Double
        Dim ExentosMensual As Double
        Dim ExentosSemanal As Double

        Try
            With mPERIODO
                With mTRABAJADOR
                    If Dias > 0 Then
                        ExentosMensual = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' The caller passes the raw record count as nExentos. With a minimum of
                        ' 200 and 3 records, the cap is 200 * 5 * 3 = 3000.
                        ExentosSemanal = ExentosMensual * 5 * nExentos
                        'minimo zona media * 5 * nExentos

                        mRes(0) = .SueldoDiario * 2 * Dias
                        ' At or below the minimum wage the whole amount is exempt. Otherwise half
                        ' is exempt, up to the cap.
                        If .SueldoDiario <= ExentosMensual Then
                            mRes(1) = mRes(0)
                            mRes(3) = mRes(0)
                        Else
                            If mRes(0) / 2 <= ExentosSemanal Then
                                mRes(1) = mRes(0) / 2
                                mRes(2) = mRes(0) / 2
                                mRes(3) = mRes(0) / 2
                            Else
                                mRes(1) = ExentosSemanal
                                mRes(2) = mRes(0) - ExentosSemanal
                                mRes(3) = ExentosSemanal
                            End If
                        End If

                        ' The cumulative clamp works as in the other helpers: index 3 returns
                        ' AcumEx plus this exempt part, limited to the cap.
                        If AcumEx + mRes(3) > ExentosSemanal Then
                            mRes(1) = ExentosSemanal - AcumEx
                            If mRes(1) < 0 Then mRes(1) = 0
                            mRes(3) = ExentosSemanal
                        Else
                            mRes(3) = AcumEx + mRes(3)
                        End If
                    End If
                End With
            End With
            Return mRes
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holiday pay is double SueldoDiario per day. The exemption cap scales with the number of
    ''' days, and any started day counts as a whole day.
    ''' </summary>
    Private Function SUB_FESTIVO_( _
                     ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal Dias As Double, _
                     ByVal MontoAnterior As Double, _
                     ByVal nExentos As Double, _
                     ByVal AcumEx As Double _
                  ) As Double()
        Dim mRes(4) As Double
        Dim ExentosMensual As Double
        Dim ExentosSemanal As Double

        Try
            With mPERIODO
                With mTRABAJADOR
                    If Dias > 0 Then
                        ExentosMensual = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' nExentos is overwritten with the day count rounded up, so 1.5 days gives
                        ' 2 and 2 days stays 2. The value the caller passed in is not used.
                        nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                        ' With a minimum of 200 and 1.5 days, the cap is 200 * 5 * 2 = 2000.
                        ExentosSemanal = ExentosMensual * 5 * nExentos
                        'minimo zona media * 5 * nExentos

                        mRes(0) = .SueldoDiario * 2 * Dias
                        If .SueldoDiario <= ExentosMensual Then
                            mRes(1) = mRes(0)
                            mRes(3) = mRes(0)
                        Else
                            If mRes(0) / 2 <= ExentosSemanal Then
                                mRes(1) = mRes(0) / 2
                                mRes(2) = mRes(0) / 2
                                mRes(3) = mRes(0) / 2
                            Else
                                mRes(1) = ExentosSemanal
                                mRes(2) = mRes(0) - ExentosSemanal
                                mRes(3) = ExentosSemanal
                            End If
                        End If

                        If AcumEx + mRes(3) > ExentosSemanal Then
                            mRes(1) = ExentosSemanal - AcumEx
                            If mRes(1) < 0 Then mRes(1) = 0
                            mRes(3) = ExentosSemanal
                        Else
                            mRes(3) = AcumEx + mRes(3)
                        End If
                    End If
                End With
            End With
            Return mRes
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double hours 10A: a captured Cap1 replaces the Total, the Total is added to PGR1, and none
    ''' of it is exempt.
    ''' </summary>
    Function p_10A_HorasDobles( _
                         ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                      )

        Try
            With mCONCEPTOS

                ' Without a capture, the Total already on the entry is kept and is still added to
                ' PGR1.
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If

                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try


    End Function

End Class
