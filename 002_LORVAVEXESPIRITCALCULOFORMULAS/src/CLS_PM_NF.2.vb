' Computes pay for overtime hours, holidays worked, rest days worked, fixed overtime, double
' shifts and several captured amounts, writing each result into a concept of mCONCEPTOS and
' splitting it into Exento and Gravado parts. p_10_HORAS_EXTRAS_ first merges overtime records
' week by week. For each week it calls the private helpers, which return a Double array of amount,
' exempt part, taxed part and running exempt total, and it posts those results while drawing down
' a weekly exempt budget. The exempt caps come from gPARAMS02.UMA_Diario or
' gPARAMS02.SalarioMinimoDf, chosen per concept. p_17_FESTIVOTRABAJADO_ and p_10_HORAS_EXTRAS_
' both write concept 17 and EX17, so their call order decides the final values.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_PM_NF
    Implements I_FORMULARIO

    ''' <summary>
    ''' Posts weekly overtime to concepts 10 (double hours), 11 (triple hours), 17, 18 and 10C and
    ''' their EX concepts, then adds EX10, EX17 and EX18 into EXEN.
    ''' </summary>
    Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' With no overtime collection nothing is touched, so concepts 10, EX10 and 11 keep their
        ' previous values.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try

            With mPERIODO
                With mCONCEPTOS

                    Dim CapTot As Double
                    Dim Nex As Integer
                    Dim Aex As Integer
                    Dim mDoble() As Double
                    Dim mTriple() As Double
                    Dim mFestivo() As Double
                    Dim mDescanso() As Double
                    Dim mHrsFijas() As Double

                    Dim MHrsExAnt As CLS_TIEMPoEXTRA
                    Dim MHrsEx As CLS_TIEMPoEXTRA

                    ' Only these three are reset. 17, 18, 10C, EX17, EX18, PGR1 and EXEN are added
                    ' onto whatever they hold on entry, so running this twice in one calculation
                    ' adds to those twice.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    Dim mMontoAnterior As Double = 0
                    ' Holds one merged record per week, keyed by the week number as text through
                    ' ClaveConcepto.
                    Dim mHrsExAcumulado As New CLS_TIEMPoEXTRA_COLLECTION

                    Dim mSemanaAnterior As Integer
                    ' Counts input records, not weeks. After the loop it is passed as CapTot to
                    ' every helper, and only SUB_DESCANSO_ uses it, to scale its cap.
                    Dim mSemanaIndex As Integer = 0
                    For Each MHrsEx In mCONCEPTOSHrs
                        mSemanaIndex = mSemanaIndex + 1

                        ' Records merge only when they directly follow another record of the same
                        ' week, so the input must be ordered by Semana. A new week starts a fresh
                        ' accumulator, and a repeated week looks up the existing entry by its key.
                        If MHrsEx.Semana <> mSemanaAnterior Then
                            MHrsExAnt = New CLS_TIEMPoEXTRA
                            MHrsExAnt.ClaveConcepto = MHrsEx.Semana.ToString
                        Else
                            MHrsExAnt = mHrsExAcumulado.Item(MHrsEx.Semana.ToString)
                        End If
                        With MHrsExAnt
                            .DescansoActuales += MHrsEx.DescansoActuales
                            .DescansoAnteriores += MHrsEx.DescansoAnteriores
                            .DescansoTotal += MHrsEx.DescansoTotal

                            .FestivoActual += MHrsEx.FestivoActual
                            .FestivoAnteriores += MHrsEx.FestivoAnteriores

                            .FestivoTotal += MHrsEx.FestivoTotal

                            .HorasExtraActuales += MHrsEx.HorasExtraActuales
                            .HorasExtraAnteriores += MHrsEx.HorasExtraAnteriores
                            .HorasExtraTotales += MHrsEx.HorasExtraTotales

                            .HorasExtra_fijas += MHrsEx.HorasExtra_fijas

                            ' Period key and week are taken from the last record merged into the
                            ' accumulator.
                            .ClavePeriodo = MHrsEx.ClavePeriodo
                            .Semana = MHrsEx.Semana
                        End With
                        mHrsExAcumulado.Add(MHrsExAnt)

                        mSemanaAnterior = MHrsEx.Semana

                    Next
                    ' Reset so that the first week of the second loop counts as a new week and
                    ' clears mMontoAnterior.
                    mSemanaAnterior = 0

                    Dim varexento As Double

                    ' Daily base for the weekly exempt budget: UMA_Diario when concept 10 is
                    ' flagged Exento_UMA, otherwise SalarioMinimoDf.
                    Dim mexento As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    For Each MHrsEx In mHrsExAcumulado
                        ' Each week starts with an exempt budget of five daily bases, e.g. a base
                        ' of 100 gives 500. Doubles, holidays, rest days and fixed overtime draw
                        ' on it in that order.
                        Dim Isr_pendiente As Double = mexento * 5
                        ' mMontoAnterior carries the exempt amount already granted within the week
                        ' into each helper's AcumEx, and a new week restarts it at zero.
                        If MHrsEx.Semana <> mSemanaAnterior Then
                            mMontoAnterior = 0
                        End If

                        CapTot = mSemanaIndex

                        ' Nex is the weekly limit of hours paid double. Aex is not read below.
                        Nex = 18
                        Aex = 6

                        Dim horas As Double = MHrsEx.HorasExtraActuales

                        ' Splits the week's hours: the first 18 go to doubles and the rest to
                        ' triples, e.g. 20 hours gives 18 doubles here and 2 triples below.
                        varexento = IIf(horas > Nex, Nex, horas)
                        horas -= varexento
                        horas = IIf(horas <= 0, 0, horas)

                        ' Weekly amounts are posted only inside this block, and mSemanaAnterior
                        ' advances only here as well.
                        If Not (MHrsExAnt.IsSemanaTrunca) Then

                            ' The doubles helper limits its own exempt part by AcumEx, the exempt
                            ' total already granted this week.
                            mDoble = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, varexento, 0, CapTot, mMontoAnterior, .Item("10").Exento_UMA)

                            'Exento Item("10")
                            .Item("10").Cap1 += MHrsEx.HorasExtraDobles
                            ' Cap1 on the line above adds the record's HorasExtraDobles field, not
                            ' the capped count passed to the helper, so the captured hours and the
                            ' paid amount come from different inputs.
                            .Item("10").Total += mDoble(0)
                            mMontoAnterior += mDoble(1)
                            'Valida el exento del item("10") dependiendo del agotamiento del exento
                            Dim totexento As Double = mDoble(1)
                            ' The exempt part posted never exceeds what is left of the weekly
                            ' budget. With 500 left, a returned exempt of 700 posts 500 and zeroes
                            ' the budget, while 300 posts 300 and leaves 200.
                            If totexento >= Isr_pendiente Then
                                .Item("EX10").Total += Isr_pendiente
                                .Item("10").Exento += Isr_pendiente
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                Isr_pendiente = 0
                            Else
                                .Item("EX10").Total += mDoble(1)
                                .Item("10").Exento += mDoble(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                Isr_pendiente -= mDoble(1)
                                Isr_pendiente = IIf(Isr_pendiente <= 0, 0, Isr_pendiente)
                            End If

                            'Gravado Item("11")
                            varexento = IIf(MHrsEx.HorasExtraActuales <= Nex, 0, MHrsEx.HorasExtraActuales - Nex)
                            horas -= varexento
                            horas = IIf(horas <= 0, 0, horas)
                            ' Triple hours are fully taxed: Exento is forced to 0, and the amount
                            ' is also added to PGR1.
                            mTriple = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, varexento)

                            .Item("11").Cap1 += MHrsEx.HorasExtraTriples
                            .Item("11").Total += mTriple(0)
                            .Item("PGR1").Total += mTriple(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            'Exento Item("17")
                            mFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, MHrsEx.FestivoActual, 0, CapTot, mMontoAnterior, .Item("17").Exento_UMA)

                            ' SUB_FESTIVO_ received mMontoAnterior, which already includes the
                            ' doubles' exempt part, so its own cap is reduced by that amount.
                            .Item("17").Cap1 += MHrsEx.FestivoActual
                            .Item("17").Total += mFestivo(0)
                            mMontoAnterior += mFestivo(1)
                            totexento = mFestivo(1)

                            ' Same budget draw as the doubles, but guarded by a positive budget.
                            ' When the budget is already spent, the last branch adds nothing to
                            ' Exento and only recomputes Gravado, so the whole holiday pay counts
                            ' as taxed.
                            If (totexento >= Isr_pendiente) And (Isr_pendiente > 0) Then
                                .Item("EX17").Total += Isr_pendiente
                                .Item("17").Exento += Isr_pendiente
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                Isr_pendiente = 0
                            Else
                                If (totexento > 0) And (Isr_pendiente > 0) And (totexento < Isr_pendiente) Then
                                    .Item("EX17").Total += mFestivo(1)
                                    .Item("17").Exento += mFestivo(1)
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    Isr_pendiente -= mFestivo(1)
                                    Isr_pendiente = IIf(Isr_pendiente <= 0, 0, Isr_pendiente)
                                Else
                                    If (.Item("17").Total <> 0) And (totexento > 0) Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    End If
                                End If
                            End If

                            ' SUB_DESCANSO_ gets CapTot as nExentos, so its cap is five daily
                            ' bases times the number of input records.
                            mDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, MHrsEx.DescansoActuales, 0, CapTot, mMontoAnterior, .Item("18").Exento_UMA)
                            .Item("18").Cap1 += MHrsEx.DescansoActuales
                            .Item("18").Total += mDescanso(0)
                            mMontoAnterior += mDescanso(1)
                            totexento = mDescanso(1)
                            ' Unlike the holiday branch, the fallback here also accepts a zero
                            ' exempt part and clears the remaining budget. When concept 18 already
                            ' has a nonzero total and this call's exempt part is zero, fixed
                            ' overtime in the same week gets no exempt share.
                            If (totexento >= Isr_pendiente) And (Isr_pendiente > 0) Then
                                .Item("EX18").Total += Isr_pendiente
                                .Item("18").Exento += Isr_pendiente
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                Isr_pendiente = 0
                            Else
                                If (totexento > 0) And (Isr_pendiente > 0) And (totexento < Isr_pendiente) Then
                                    .Item("EX18").Total += mDescanso(1)
                                    .Item("18").Exento += mDescanso(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    Isr_pendiente -= mDescanso(1)
                                    Isr_pendiente = IIf(Isr_pendiente <= 0, 0, Isr_pendiente)
                                Else
                                    If (.Item("18").Total <> 0) And (totexento >= 0) Then
                                        .Item("EX18").Total += 0
                                        .Item("18").Exento += 0
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        Isr_pendiente = 0
                                    End If
                                End If
                            End If

                            ' Fixed overtime is stored under 10C, but its exempt share is posted
                            ' to EX10, so it reaches EXEN through EX10.
                            mHrsFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, MHrsEx.HorasExtra_fijas, 0, CapTot, mMontoAnterior, .Item("10C").Exento_UMA)

                            .Item("10C").Cap1 += MHrsEx.HorasExtra_fijas
                            .Item("10C").Total += mHrsFijas(0)
                            mMontoAnterior += mHrsFijas(1)
                            totexento = mHrsFijas(1)
                            ' Same draw and fallback as the rest-day block, applied to concept
                            ' 10C.
                            If totexento >= Isr_pendiente And (Isr_pendiente > 0) Then
                                .Item("EX10").Total += Isr_pendiente
                                .Item("10C").Exento += Isr_pendiente
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                Isr_pendiente = 0
                            Else
                                If (totexento > 0) And (Isr_pendiente > 0) And (totexento < Isr_pendiente) Then
                                    .Item("EX10").Total += mHrsFijas(1)
                                    .Item("10C").Exento += mHrsFijas(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    Isr_pendiente -= mHrsFijas(1)
                                    Isr_pendiente = IIf(Isr_pendiente <= 0, 0, Isr_pendiente)
                                Else
                                    If (.Item("10C").Total <> 0) And (totexento >= 0) Then
                                        .Item("EX10").Total += 0
                                        .Item("10C").Exento += 0
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                        Isr_pendiente = 0
                                    End If
                                End If
                            End If

                            ' Advanced only for weeks that went through the posting block above.
                            mSemanaAnterior = MHrsEx.Semana
                        End If
                    Next

                    ' EXEN is added to rather than set, so it keeps whatever other concepts put
                    ' there earlier. EX10 already includes the 10C exempt share.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With

            End With

        Catch ex As Exception
            ' Errors end here with a message box, including the one raised when a failing helper
            ' returns Nothing. Concepts keep whatever was posted before the failure.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices double-time hours and splits them into exempt and taxed parts. The returned array
    ''' holds the amount (0), exempt part (1), taxed part (2) and the week's exempt running total
    ''' (3); slot 4 is never set. MontoAnterior and nExentos are not read.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()


        Dim mHEDOBLES(0 To 4) As Double

        Try

            With mTRABAJADOR
                With mPERIODO

                    Dim mexento As Double
                    Dim mexento_pago As Double


                    If Horas > 0 Then

                        mexento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The cap is ten daily bases when Categoria starts with Q and five
                        ' otherwise, e.g. a base of 100 gives 1000 or 500.
                        Dim pago_uma As Double = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)


                        mexento_pago = mexento * pago_uma

                        ' The hourly rate is SueldoDiario / 8, doubled. For example, 400 a day and
                        ' 18 hours gives 400/8*2*18 = 1800.
                        mHEDOBLES(0) = (mTRABAJADOR.SueldoDiario / 8 * 2) * Horas

                        ' At or below SalarioMinimoDf the whole amount is exempt and slot 2 stays
                        ' 0. Above it, half is exempt up to the cap: 1800 gives a half of 900,
                        ' capped to 500, with 1300 taxed.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            mHEDOBLES(1) = mHEDOBLES(0) 'Exento
                            mHEDOBLES(3) = mHEDOBLES(0)
                        Else
                            If (mHEDOBLES(0) / 2) <= mexento_pago Then
                                mHEDOBLES(1) = mHEDOBLES(0) / 2 'Exento
                                mHEDOBLES(2) = mHEDOBLES(0) / 2 'Grabado
                                mHEDOBLES(3) = mHEDOBLES(0) / 2
                            Else
                                mHEDOBLES(1) = mexento_pago
                                mHEDOBLES(2) = mHEDOBLES(0) - mexento_pago
                                mHEDOBLES(3) = mexento_pago
                            End If
                        End If

                        ' Limits the exempt part to what is left of the cap after AcumEx, never
                        ' below zero. AcumEx 300 with cap 500 leaves 200, and slot 3 then reports
                        ' the cap as the new running total.
                        If AcumEx + mHEDOBLES(3) > mexento_pago Then
                            mHEDOBLES(1) = mexento_pago - AcumEx
                            If mHEDOBLES(1) < 0 Then mHEDOBLES(1) = 0
                            mHEDOBLES(3) = mexento_pago
                        Else
                            mHEDOBLES(3) = AcumEx + mHEDOBLES(3)
                        End If
                    End If
                End With
            End With

            ' On an exception the message box is shown and the function returns Nothing, which
            ' then fails when the caller indexes the result.
            Return mHEDOBLES

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices triple-time hours at SueldoDiario / 8 times 3 per hour, e.g. 400 a day and 2 hours
    ''' gives 300, returned in slots 0 and 2. The exempt slots stay 0, so the whole amount is taxed.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()

        Dim mHETRIPLES(0 To 3) As Double

        Try

            With mTRABAJADOR

                If Horas > 0 Then
                    mHETRIPLES(0) = ((.SueldoDiario / 8) * 3) * Horas
                    mHETRIPLES(2) = mHETRIPLES(0)
                    mHETRIPLES(2) = mHETRIPLES(0)
                End If

            End With

            Return mHETRIPLES


        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Holiday pay at double the daily wage per day, with the same slot layout and cap logic as the
    ''' doubles helper. The nExentos argument is replaced by the day count rounded up, and the cap
    ''' is five daily bases per such day.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                               , ByVal Dias As Double, ByVal MontoAnterior As Double _
                               , ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()


        Dim mFESTIVO(0 To 4) As Double

        Try

            With mTRABAJADOR
                With mPERIODO

                    Dim mexento As Double
                    Dim mexento_pago As Double

                    If Dias > 0 Then

                        mexento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Rounds Dias up to whole days using Fix on a Decimal: 1.5 gives 2, and 2
                        ' stays 2.
                        nExentos = IIf(Dias - Fix(CDec(Dias)) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))


                        mexento_pago = mexento * 5 * nExentos

                        ' For example, 400 a day for 1.5 days gives 1200. With a base of 100 and
                        ' two exempt days the cap is 1000, so half the amount, 600, is exempt.
                        mFESTIVO(0) = (mTRABAJADOR.SueldoDiario * 2) * Dias

                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            mFESTIVO(1) = mFESTIVO(0) 'Exento
                            mFESTIVO(3) = mFESTIVO(0)
                        Else

                            If (mFESTIVO(0) / 2) <= mexento_pago Then
                                mFESTIVO(1) = mFESTIVO(0) / 2 'Exento
                                mFESTIVO(2) = mFESTIVO(0) / 2 'Grabado
                                mFESTIVO(3) = mFESTIVO(0) / 2
                            Else
                                mFESTIVO(1) = mexento_pago
                                mFESTIVO(2) = mFESTIVO(0) - mexento_pago
                                mFESTIVO(3) = mexento_pago
                            End If
                        End If

                        If AcumEx + mFESTIVO(3) > mexento_pago Then
                            mFESTIVO(1) = mexento_pago - AcumEx
                            If mFESTIVO(1) < 0 Then mFESTIVO(1) = 0
                            mFESTIVO(3) = mexento_pago
                        Else
                            mFESTIVO(3) = AcumEx + mFESTIVO(3)

                        End If
                    End If

                End With
            End With

            Return mFESTIVO

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Rest-day pay with the same layout as SUB_FESTIVO_, but the cap uses nExentos as received,
    ''' without rounding the days.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                              , ByVal Dias As Double, ByVal MontoAnterior As Double _
                              , ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()


        Dim mDESCANSO(0 To 4) As Double

        Try

            With mTRABAJADOR
                With mPERIODO

                    Dim mexento As Double
                    Dim mexento_pago As Double

                    If Dias > 0 Then

                        mexento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' The caller passes its input record count, so 3 records and a base of 100
                        ' give a cap of 1500. A zero nExentos gives a zero cap and no exempt part
                        ' above the minimum wage.
                        mexento_pago = mexento * 5 * nExentos

                        mDESCANSO(0) = (mTRABAJADOR.SueldoDiario * 2) * Dias

                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            mDESCANSO(1) = mDESCANSO(0) 'Exento
                            mDESCANSO(3) = mDESCANSO(0)
                        Else

                            If (mDESCANSO(0) / 2) <= mexento_pago Then
                                mDESCANSO(1) = mDESCANSO(0) / 2 'Exento
                                mDESCANSO(2) = mDESCANSO(0) / 2 'Grabado
                                mDESCANSO(3) = mDESCANSO(0) / 2
                            Else
                                mDESCANSO(1) = mexento_pago
                                mDESCANSO(2) = mDESCANSO(0) - mexento_pago
                                mDESCANSO(3) = mexento_pago
                            End If

                        End If

                        If AcumEx + mDESCANSO(3) > mexento_pago Then
                            mDESCANSO(1) = mexento_pago - AcumEx
                            If mDESCANSO(1) < 0 Then mDESCANSO(1) = 0
                            mDESCANSO(3) = mexento_pago
                        Else
                            mDESCANSO(3) = AcumEx + mDESCANSO(3)

                        End If

                    End If

                End With
            End With

            Return mDESCANSO

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Fixed overtime priced from a seven-hour day: SueldoDiario / 7 times 2 per hour. The exempt
    ''' cap is five daily bases, and unlike the other helpers it ignores AcumEx, so slot 3 holds
    ''' only this call's exempt part.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()


        Dim mHEDOBLES(0 To 4) As Double

        Try

            With mTRABAJADOR
                With mPERIODO

                    Dim mexento As Double
                    Dim mexento_pago As Double


                    If Horas > 0 Then

                        mexento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        mexento_pago = mexento * 5

                        ' For example, 350 a day and 7 hours gives 350/7*2*7 = 700. Above the
                        ' minimum wage, half of that, 350, is exempt when it is within the cap.
                        mHEDOBLES(0) = (mTRABAJADOR.SueldoDiario / 7 * 2) * Horas

                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            mHEDOBLES(1) = mHEDOBLES(0) 'Exento
                            mHEDOBLES(3) = mHEDOBLES(0)
                        Else

                            If (mHEDOBLES(0) / 2) <= mexento_pago Then
                                mHEDOBLES(1) = mHEDOBLES(0) / 2 'Exento
                                mHEDOBLES(2) = mHEDOBLES(0) / 2 'Grabado
                                mHEDOBLES(3) = mHEDOBLES(0) / 2
                            Else
                                mHEDOBLES(1) = mexento_pago
                                mHEDOBLES(2) = mHEDOBLES(0) - mexento_pago
                                mHEDOBLES(3) = mexento_pago
                            End If
                        End If

                    End If
                End With
            End With

            Return mHEDOBLES

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Triple hours entered directly. When captured, Total = SueldoDiario / 8 * 3 * Cap1, e.g. 400
    ''' a day and 4 hours gives 600; otherwise the existing Total is kept. Either way the whole
    ''' total is marked taxed.
    ''' </summary>
    Function p_11A_HorasTriplesCapturadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("11A").Capturado Then
                        mCONCEPTOS.Item("11A").Total = (.SueldoDiario / 8 * 3) * mCONCEPTOS.Item("11A").Cap1
                    End If
                    mCONCEPTOS.Item("11A").Exento = 0
                    mCONCEPTOS.Item("11A").Gravado = mCONCEPTOS.Item("11A").Total

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_11A_HorasTriplesCapturadas : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Double shifts: each unit of Cap1 pays two daily wages. When captured with a zero Cap1, Cap2
    ''' is taken as a direct amount. When not captured, Cap1 still drives the formula, and the
    ''' result is marked fully taxed.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        If .Item("15").Cap2 <> 0 Then
                            .Item("15").Total = .Item("15").Cap2
                        Else
                            .Item("15").Total = 0
                        End If
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The captured Cap1 is taken as the amount and fully taxed. When not captured, the previous
    ''' Total stays and is still marked taxed.
    ''' </summary>
    Function p_15B_Tarjeta_One_Card_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("15B").Capturado Then .Item("15B").Total = .Item("15B").Cap1
                .Item("15B").Exento = 0
                .Item("15B").Gravado = .Item("15B").Total - .Item("15B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_15B_Tarjeta_One_Card_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same handling as concept 15B: the captured Cap1 becomes the Total, and the Total is marked
    ''' fully taxed.
    ''' </summary>
    Function p_15C_Beneficios_Sociales_Sindicales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("15C").Capturado Then .Item("15C").Total = .Item("15C").Cap1
                .Item("15C").Exento = 0
                .Item("15C").Gravado = .Item("15C").Total - .Item("15C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15C_Beneficios_Sociales_Sindicales_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Holiday worked from captures: Total = Cap1 * SueldoDiario * 2 + Cap2, and this amount is
    ''' also added to PGR1.
    ''' </summary>
    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        ' The daily base is UMA_Diario when AplicaUma is the text SI, otherwise
                        ' SalarioMinimoDf.
                        Dim mexento As Double = IIf(mCONCEPTOS.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        mCONCEPTOS.Item("17").Total = mCONCEPTOS.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + mCONCEPTOS.Item("17").Cap2

                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("17").Total

                        mCONCEPTOS.Item("17").Exento = 0

                        ' Half the total is exempt, up to five daily bases for fewer than two days
                        ' and ten for two or more. One day at 400 gives 800; its half, 400, is
                        ' under a 500 cap with base 100, so 400 is exempt and 400 taxed.
                        If mCONCEPTOS.Item("17").Cap1 < 2 Then
                            If (mCONCEPTOS.Item("17").Total / 2) > (mexento * 5) Then
                                mCONCEPTOS.Item("17").Exento = (mexento * 5)
                            Else
                                mCONCEPTOS.Item("17").Exento = (mCONCEPTOS.Item("17").Total / 2)
                            End If
                        Else
                            If (mCONCEPTOS.Item("17").Total / 2) > (mexento * 10) Then
                                mCONCEPTOS.Item("17").Exento = (mexento * 10)
                            Else
                                mCONCEPTOS.Item("17").Exento = (mCONCEPTOS.Item("17").Total / 2)
                            End If
                        End If

                        ' EX17 is assigned, not added, which replaces any holiday exempt that
                        ' p_10_HORAS_EXTRAS_ posted earlier in the same calculation. It is not
                        ' added into EXEN here.
                        mCONCEPTOS.Item("EX17").Total = mCONCEPTOS.Item("17").Exento

                        mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " + ex.Message)
        End Try
    End Function

End Class
