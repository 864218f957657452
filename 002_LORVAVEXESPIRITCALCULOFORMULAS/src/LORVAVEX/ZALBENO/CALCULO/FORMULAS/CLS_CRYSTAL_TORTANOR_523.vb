' Computes payroll amounts for overtime hours, double shifts, worked holidays and worked rest
' days, and splits each into exempt and taxable parts written back into the concept collection
' passed in. p_10_HORAS_EXTRAS_ first merges consecutive time-extra rows of the same week. For
' each week it then calls the private SUB_ helpers in a fixed order: double hours, triple hours,
' holiday, rest day, fixed hours. Each helper returns an array holding total, exempt, taxable and
' a running exempt figure. One weekly exempt cap, Exentos, is drawn down by concepts 10, 17, 18
' and 10C in that order, so earlier concepts use it first, while p_15, p_17 and p_18 compute their
' concepts directly from captured values with no weekly cap.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports MinetraLogic
Imports MinetraCommon

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_CRYSTAL_TORTANOR_523
        Implements I_FORMULARIO

        ''' <summary>
        ''' Declared without a return type, so it returns Object, yet it returns nothing. Its
        ''' results are the changes it makes to mCONCEPTOS items and to the HorasExtraDobles and
        ''' HorasExtraTriples fields of the merged weekly records.
        ''' </summary>
        Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
            'Horas extra dobles y triples
            '----------------------------------------
            '20170717 se cambio la logica
            If mCONCEPTOSHrs Is Nothing Then
                ' A missing collection leaves every concept untouched, including the resets below.
                Exit Function

            End If
            Try

                Dim oPeriodo As CLS_PERIODO
                Dim oConceptos As CLS_COLLECTION_CONCEPTOS
                Dim oTrab As CLS_TRABAJADORc


                Dim RsTiempoExtra As CLS_TIEMPoEXTRA
                Dim rsHorasExtra As CLS_TIEMPoEXTRA

                Dim oHrsExtra As CLS_TIEMPoEXTRA

                Dim nHrsDobles As Double
                Dim nHrsTriple As Double


                Dim acumHrsDobles As Double
                Dim acumHrsTriples As Double
                Dim acumDescanso As Double
                Dim acumFestivo As Double
                Dim acumHrsFijas As Double


                Dim arrayHE As Double()
                Dim arrayHD As Double()
                Dim arrayHT As Double()
                Dim arrayDES As Double()
                Dim arrayFES As Double()
                Dim arrayHF As Double()

                Dim semanaAnterior As Integer

                Dim acumEx As Double
                Dim acumExTmp As Double
                Dim Exporcentaje As Double

                Dim iDivisor As Integer

                Dim mDivisorHD As Integer
                Dim mDivisorHT As Integer

                Dim divEx As Double
                Dim UMA As Double

                Dim Exentos As Double
                Dim dblExentosDE As Double
                Dim icont As Integer

                oPeriodo = mPERIODO
                oConceptos = mCONCEPTOS
                oTrab = mTRABAJADOR



                ' Zeroing these before the week loop makes a repeated call recompute 10, EX10 and
                ' 11 rather than add onto the last result; 10C, 17, 18, EX17, EX18 and EXEN get no
                ' reset and keep adding onto whatever they hold.
                oConceptos.Item("10").Total = 0.0#
                oConceptos.Item("EX10").Total = 0.0#
                oConceptos.Item("11").Total = 0.0#

                acumEx = 0.0#

                ' Holds one merged record per run of same-week rows; the merge step finds a record
                ' by the week number as text, the same text stored in ClaveConcepto.
                Dim oListHrsExtra As New CLS_TIEMPoEXTRA_COLLECTION

                '1era seleccion de tiempo extra 20170803
                icont = 0
                ' Only consecutive rows with the same Semana are merged into one record keyed by
                ' the week as text. The same week appearing again after a different week starts a
                ' new record. Add runs only on the row that starts a new record.
                For Each rsHorasExtra In mCONCEPTOSHrs

                    icont = icont + 1

                    If rsHorasExtra.Semana = semanaAnterior Then
                        RsTiempoExtra = oListHrsExtra.Item(rsHorasExtra.Semana.ToString)
                    Else
                        RsTiempoExtra = New CLS_TIEMPoEXTRA
                        RsTiempoExtra.ClaveConcepto = rsHorasExtra.Semana.ToString
                    End If

                    ' Each time field is summed across the merged rows; for example, rows with 5
                    ' and 3 actual overtime hours in the same week give a record with 8.
                    RsTiempoExtra.DescansoActuales += rsHorasExtra.DescansoActuales
                    RsTiempoExtra.DescansoAnteriores += rsHorasExtra.DescansoAnteriores
                    RsTiempoExtra.DescansoTotal += rsHorasExtra.DescansoTotal

                    RsTiempoExtra.FestivoActual += rsHorasExtra.FestivoActual
                    RsTiempoExtra.FestivoAnteriores += rsHorasExtra.FestivoAnteriores
                    RsTiempoExtra.FestivoTotal += rsHorasExtra.FestivoTotal

                    RsTiempoExtra.HorasExtraActuales += rsHorasExtra.HorasExtraActuales
                    RsTiempoExtra.HorasExtraAnteriores += rsHorasExtra.HorasExtraAnteriores
                    RsTiempoExtra.HorasExtraTotales += rsHorasExtra.HorasExtraTotales
                    RsTiempoExtra.HorasExtra_fijas += rsHorasExtra.HorasExtra_fijas

                    ' ClavePeriodo and Semana take the latest row's values rather than a sum.
                    RsTiempoExtra.ClavePeriodo = rsHorasExtra.ClavePeriodo
                    RsTiempoExtra.Semana = rsHorasExtra.Semana
                    If rsHorasExtra.Semana <> semanaAnterior Then oListHrsExtra.Add(RsTiempoExtra)


                    ' semanaAnterior carries the previous row's week into the next comparison and
                    ' starts at 0.
                    semanaAnterior = rsHorasExtra.Semana
                Next

                ' Reset so the first merged record compares unequal, unless its week is 0, and
                ' clears acumEx.
                semanaAnterior = 0

                ' Concept 10's Exento_UMA flag picks the daily UMA or the minimum wage as the base
                ' for the weekly cap; the helpers below pick their own base from each concept's
                ' flag.
                UMA = IIf(oConceptos.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                For Each rsHorasExtra In oListHrsExtra


                    ' Periods whose Categoria starts with Q get 10 days of base, others 5; with a
                    ' base of 100 the weekly cap Exentos is 1000 or 500, recomputed for each
                    ' merged record.
                    iDivisor = IIf(Mid(oPeriodo.Categoria, 1, 1) = "Q", 10, 5)

                    Exentos = UMA * iDivisor

                    ' Consecutive merged records never share a week, so acumEx, the running exempt
                    ' passed into the helpers, is cleared for each record except a first one whose
                    ' week is 0.
                    If rsHorasExtra.Semana <> semanaAnterior Then
                        acumEx = 0.0#
                    End If
                    ' This is one week, the unit of each merged record. SUB_FESTIVO_ replaces it,
                    ' but SUB_DESCANSO_ multiplies its cap by it.
                    acumExTmp = 1
                    '4 veces
                    mDivisorHD = 36
                    'parte A despues de 3 veces
                    mDivisorHT = mDivisorHD

                    ' Se cambio de 3 a 4 ya que es la primera semana que toma 4  -- 20120-08-30
                    ' 20130521
                    '  Horas dobles 
                    '  ---------------
                    rsHorasExtra.HorasExtraDobles += IIf(rsHorasExtra.HorasExtraActuales >= mDivisorHT, mDivisorHT, rsHorasExtra.HorasExtraActuales)

                    ' With the 36-hour threshold, actual hours split into doubles up to 36 and
                    ' triples beyond it: 40 hours give 36 doubles and 4 triples, 20 hours give 20
                    ' doubles and none. Both fields add onto whatever the merged record already
                    ' holds.
                    rsHorasExtra.HorasExtraTriples += IIf(rsHorasExtra.HorasExtraActuales >= mDivisorHT, rsHorasExtra.HorasExtraActuales - mDivisorHT, 0)

                    '------------------------------------------
                    '20170803 Semana Truncada
                    If Not RsTiempoExtra.IsSemanaTrunca Then


                        ' The enclosing check reads RsTiempoExtra, the record the merging loop
                        ' touched last, so every week follows that record's IsSemanaTrunca. The
                        ' helper returns total in slot 0, exempt in 1, taxable in 2 and in 3 the
                        ' exempt already added to acumEx.
                        arrayHE = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, rsHorasExtra.HorasExtraDobles, 0.0#, acumExTmp, acumEx, oConceptos.Item("10").Exento_UMA)
                        oConceptos.Item("10").Cap1 += rsHorasExtra.HorasExtraDobles
                        oConceptos.Item("10").Total += arrayHE(0)
                        acumEx = acumEx + arrayHE(3)
                        dblExentosDE = arrayHE(1)

                        '20170628 Valida horas extras despues de ser cero
                        If dblExentosDE >= Exentos Then

                            ' When this call's exempt reaches the remaining cap, only the cap is
                            ' booked and nothing is left for later concepts this week; an exempt
                            ' of 600 against a cap of 500 books 500 and sets Exentos to 0.
                            oConceptos.Item("EX10").Total += Exentos
                            oConceptos.Item("10").Exento += Exentos

                            ' Gravado is recomputed from the running Total and Exento, so after
                            ' each week it equals Total minus Exento.
                            oConceptos.Item("10").Gravado = oConceptos.Item("10").Total - oConceptos.Item("10").Exento
                            Exentos = 0.0#
                        Else
                            ' Otherwise the whole exempt is booked and the cap shrinks by it,
                            ' floored at 0; 300 against 500 leaves 200 for concepts 17, 18 and
                            ' 10C.
                            oConceptos.Item("EX10").Total += arrayHE(1)
                            oConceptos.Item("10").Exento += arrayHE(1)

                            oConceptos.Item("10").Gravado = oConceptos.Item("10").Total - oConceptos.Item("10").Exento
                            Exentos = Exentos - arrayHE(1)
                            Exentos = IIf(Exentos <= 0.0#, 0, Exentos)
                        End If

                        '2017 HRS TRIPLES
                        '-------------------
                        arrayHT = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, rsHorasExtra.HorasExtraTriples)
                        ' Triple hours are fully taxable: Exento is forced to 0 each week and
                        ' Gravado equals the accumulated Total. They touch neither Exentos nor
                        ' acumEx.
                        oConceptos.Item("11").Cap1 += rsHorasExtra.HorasExtraTriples
                        oConceptos.Item("11").Total += arrayHT(0)
                        oConceptos.Item("11").Exento = 0.0#
                        oConceptos.Item("11").Gravado = oConceptos.Item("11").Total - oConceptos.Item("11").Exento


                        ' Holiday pay uses FestivoActual days and concept 17's own UMA flag; slot
                        ' 3 again comes back already cumulative with acumEx.
                        arrayFES = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, rsHorasExtra.FestivoActual, 0.0#, acumExTmp, acumEx, oConceptos.Item("17").Exento_UMA)
                        oConceptos.Item("17").Cap1 += rsHorasExtra.FestivoActual
                        oConceptos.Item("17").Total += arrayFES(0)

                        acumEx = acumEx + arrayFES(3)

                        dblExentosDE = arrayFES(1)

                        ' Once any cap is left and there are holiday days with a nonzero total,
                        ' the exempt amount from SUB_FESTIVO_ is added, clipped to the
                        ' remaining Exentos. The cap then closes for the rest of the week.
                        If dblExentosDE >= Exentos Or (Exentos > 0.0# And oConceptos.Item("17").Total <> 0.0# And rsHorasExtra.FestivoActual > 0.0#) Then
                            ' Math.Min keeps the booked amount within both the helper's exempt and
                            ' the remaining cap; a helper exempt of 300 with 200 left books 200.
                            If Exentos > 0 Then
                                oConceptos.Item("EX17").Total += Math.Min(arrayFES(1), Exentos)
                                oConceptos.Item("17").Exento += Math.Min(arrayFES(1), Exentos)

                                oConceptos.Item("17").Gravado = oConceptos.Item("17").Total - oConceptos.Item("17").Exento
                                Exentos = 0.0#
                            ElseIf oConceptos.Item("17").Total <> 0.0# And dblExentosDE > 0.0# Then

                                ' Reached when the cap is already 0: nothing is added, only
                                ' Gravado is refreshed and Exentos stays 0.
                                oConceptos.Item("EX17").Total += 0.0#
                                oConceptos.Item("17").Exento += 0.0#
                                oConceptos.Item("17").Gravado = oConceptos.Item("17").Total - oConceptos.Item("17").Exento
                                Exentos = 0.0#

                            End If
                        Else
                            ' The outer test failed here, so the exempt is below the cap; a
                            ' nonzero exempt is booked in full and subtracted from the cap,
                            ' floored at 0.
                            If dblExentosDE <> 0.0# Then

                                oConceptos.Item("EX17").Total += dblExentosDE
                                oConceptos.Item("17").Exento += dblExentosDE
                                oConceptos.Item("17").Gravado = oConceptos.Item("17").Total - oConceptos.Item("17").Exento
                                Exentos = Exentos - dblExentosDE
                                Exentos = IIf(Exentos <= 0.0#, 0, Exentos)
                            ElseIf oConceptos.Item("17").Total <> 0.0# And dblExentosDE > 0.0# Then
                                oConceptos.Item("EX17").Total += 0.0#
                                oConceptos.Item("17").Exento += 0.0#
                                oConceptos.Item("17").Gravado = oConceptos.Item("17").Total - oConceptos.Item("17").Exento
                                Exentos = 0.0#
                            End If

                        End If

                        ' Rest-day pay uses DescansoActuales and concept 18's flag; the helper's
                        ' cap is base times 5 times acumExTmp, so one week's worth. Its slot 3 is
                        ' not made cumulative, so acumEx grows only by this call's exempt.
                        arrayDES = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, rsHorasExtra.DescansoActuales, 0.0#, acumExTmp, acumEx, oConceptos.Item("18").Exento_UMA)

                        oConceptos.Item("18").Cap1 += rsHorasExtra.DescansoActuales
                        oConceptos.Item("18").Total += arrayDES(0)
                        acumEx = acumEx + arrayDES(3)

                        dblExentosDE = arrayDES(1)

                        ' Same cap drawing as concept 10, but booking the full cap also needs
                        ' Exentos above 0.
                        If dblExentosDE >= Exentos And Exentos > 0.0# Then

                            oConceptos.Item("EX18").Total += Exentos
                            oConceptos.Item("18").Exento += Exentos
                            oConceptos.Item("18").Gravado = oConceptos.Item("18").Total - oConceptos.Item("18").Exento
                            Exentos = 0.0#

                        ElseIf (dblExentosDE > 0.0#) And (Exentos > 0.0#) And (dblExentosDE < Exentos) Then

                            oConceptos.Item("EX18").Total += arrayDES(1)
                            oConceptos.Item("18").Exento += arrayDES(1)
                            oConceptos.Item("18").Gravado = oConceptos.Item("18").Total - oConceptos.Item("18").Exento

                            Exentos = Exentos - arrayDES(1)

                            Exentos = IIf(Exentos <= 0.0#, 0, Exentos)

                        ElseIf oConceptos.Item("18").Total <> 0.0# And (dblExentosDE >= 0.0#) Then

                            ' Reached when the cap is already 0, or when this concept's exempt is
                            ' 0 while concept 18 has a running total; in that second case the
                            ' remaining cap is discarded, so 10C gets no exemption this week.
                            oConceptos.Item("EX18").Total += 0.0#
                            oConceptos.Item("18").Exento += 0.0#
                            oConceptos.Item("18").Gravado = oConceptos.Item("18").Total - oConceptos.Item("18").Exento
                            Exentos = 0.0#
                        End If

                        ' Fixed overtime divides SueldoDiario by 7 instead of 8 and caps at base
                        ' times 5. Its exempt goes to EX10, shared with concept 10, while the
                        ' Exento is kept on 10C, and acumEx grows by slot 1 here rather than slot
                        ' 3.
                        arrayHF = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, rsHorasExtra.HorasExtra_fijas, 0.0#, acumExTmp, acumEx, oConceptos.Item("10C").Exento_UMA)
                        oConceptos.Item("10C").Cap1 += rsHorasExtra.HorasExtra_fijas
                        oConceptos.Item("10C").Total += arrayHF(0)
                        acumEx = acumEx + arrayHF(1)

                        dblExentosDE = arrayHF(1)

                        '20170628 Valida horas extras despues de ser cero
                        If dblExentosDE >= Exentos And Exentos > 0.0# Then

                            ' Same three-way drawing of the cap as concept 18.
                            oConceptos.Item("EX10").Total += Exentos
                            oConceptos.Item("10C").Exento += Exentos

                            oConceptos.Item("10C").Gravado = oConceptos.Item("10C").Total - oConceptos.Item("10C").Exento
                            Exentos = 0.0#
                        ElseIf (dblExentosDE > 0.0#) And (Exentos > 0.0#) And (dblExentosDE < Exentos) Then

                            oConceptos.Item("EX10").Total += arrayHF(1)
                            oConceptos.Item("10C").Exento += arrayHF(1)

                            oConceptos.Item("10C").Gravado = oConceptos.Item("10C").Total - oConceptos.Item("10C").Exento
                            Exentos = Exentos - arrayHF(1)

                            Exentos = IIf(Exentos <= 0.0#, 0, Exentos)
                        ElseIf oConceptos.Item("10C").Total <> 0.0# And (dblExentosDE >= 0.0#) Then

                            oConceptos.Item("EX10").Total += 0.0#
                            oConceptos.Item("10C").Exento += 0.0#
                            oConceptos.Item("10C").Gravado = oConceptos.Item("10C").Total - oConceptos.Item("10C").Exento
                            Exentos = 0.0#

                        End If

                        ' semanaAnterior is set only inside the block above, so it stays 0 when
                        ' the block is skipped.
                        semanaAnterior = rsHorasExtra.Semana

                    End If

                Next

                ' EXEN receives the EX10, EX17 and EX18 totals as they stand after all weeks,
                ' added onto its current value, so a second call adds them again.
                oConceptos.Item("EXEN").Total += oConceptos.Item("EX10").Total
                oConceptos.Item("EXEN").Total += oConceptos.Item("EX17").Total
                oConceptos.Item("EXEN").Total += oConceptos.Item("EX18").Total


            Catch ex As Exception
                ' Any exception ends the calculation here with a message box; concept items
                ' already changed keep their partial values.
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try

        End Function
        ''' <summary>
        ''' Prices double overtime and returns five slots: 0 total, 1 exempt, 2 taxable, 3 exempt
        ''' running total with AcumEx, and 4, which stays 0. With Horas of 0 or less every slot is
        ''' 0; on an exception it shows a message and returns Nothing.
        ''' </summary>
        Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
            Try

                Dim oTrab As CLS_TRABAJADORc
                Dim oPeriodo As CLS_PERIODO
                Dim arrayTemp(4) As Double
                Dim UMA As Double


                oTrab = mTRABAJADOR
                oPeriodo = mPERIODO

                If Horas > 0.0# Then
                    UMA = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Same Q-or-other day count as the caller, so the cap here equals the caller's
                    ' weekly cap when both use the same flag.
                    Dim mDivisor As Double = IIf(Mid(oPeriodo.Categoria, 1, 1) = "Q", 10, 5)

                    Dim Exentos As Double
                    Exentos = UMA * mDivisor


                    ' Hourly rate is SueldoDiario divided by 8, paid double; SueldoDiario 800 and
                    ' 10 hours give 100 * 2 * 10 = 2000.
                    arrayTemp(0) = (oTrab.SueldoDiario / 8) * 2 * Horas

                    ' Pay of a worker at or below the minimum wage is wholly exempt, with no cap
                    ' applied before the AcumEx step.
                    If oTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        arrayTemp(1) = arrayTemp(0)
                        arrayTemp(3) = arrayTemp(0)
                    Else
                        ' Otherwise half the pay is exempt up to the cap: 2000 against a cap of
                        ' 500 gives exempt 500 and taxable 1500, while 800 gives 400 and 400.
                        If arrayTemp(0) / 2.0# <= Exentos Then
                            arrayTemp(1) = arrayTemp(0) / 2.0#
                            arrayTemp(2) = arrayTemp(0) / 2.0#
                            arrayTemp(3) = arrayTemp(0) / 2.0#
                        Else
                            arrayTemp(1) = Exentos
                            arrayTemp(2) = arrayTemp(0) - Exentos
                            arrayTemp(3) = Exentos
                        End If
                    End If


                    ' The running exempt is capped: with AcumEx 300 and 400 more against a cap of
                    ' 500, slot 1 becomes 200 and slot 3 becomes 500; otherwise slot 3 becomes
                    ' AcumEx plus this call's exempt.
                    If AcumEx + arrayTemp(3) > Exentos Then
                        arrayTemp(1) = Exentos - AcumEx
                        If arrayTemp(1) < 0.0# Then arrayTemp(1) = 0.0#
                        arrayTemp(3) = Exentos

                    Else
                        arrayTemp(3) = AcumEx + arrayTemp(3)

                    End If
                End If

                Return arrayTemp


            Catch ex As Exception
                MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)

            End Try

        End Function
        ''' <summary>
        ''' Prices triple overtime at SueldoDiario / 8 * 3 per hour into four slots: total in 0, the
        ''' same amount as taxable in 2, and 0 in 1 and 3, so nothing is exempt; 4 hours at
        ''' SueldoDiario 800 give 1200.
        ''' </summary>
        Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()

            Try

                Dim oTrab As CLS_TRABAJADORc

                Dim arrayTemp(3) As Double

                oTrab = mTRABAJADOR
                If Horas > 0.0# Then

                    arrayTemp(0) = (oTrab.SueldoDiario / 8) * 3 * Horas
                    arrayTemp(2) = arrayTemp(0)

                    arrayTemp(2) = arrayTemp(0)

                End If

                Return arrayTemp


            Catch ex As Exception
                MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)

            End Try
        End Function
        ''' <summary>
        ''' Prices worked holidays at double the daily wage and splits them like the double-hours
        ''' helper, with the same slot layout and the same AcumEx capping.
        ''' </summary>
        Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
            Try

                Dim oTrab As CLS_TRABAJADORc
                Dim oPeriodo As CLS_PERIODO
                Dim arrayTemp(4) As Double
                Dim UMA As Double


                oTrab = mTRABAJADOR
                oPeriodo = mPERIODO
                If Dias > 0.0# Then
                    UMA = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' The nExentos argument is overwritten with the day count rounded up, so the
                    ' cap scales with each day touched: 1.5 days give 2, 2 days give 2, and a base
                    ' of 100 then gives a cap of 1000.
                    nExentos = IIf((Dias - Decimal.Truncate(Dias)) > 0.0#, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))

                    Dim Exentos As Double
                    Exentos = UMA * 5 * nExentos

                    ' SueldoDiario 600 and 1 day give 1200, half of which, 600, is exempt up to
                    ' the cap.
                    arrayTemp(0) = oTrab.SueldoDiario * 2 * Dias


                    If oTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        arrayTemp(1) = arrayTemp(0)
                        arrayTemp(3) = arrayTemp(0)
                    Else
                        If arrayTemp(0) / 2.0# <= Exentos Then
                            arrayTemp(1) = arrayTemp(0) / 2.0#
                            arrayTemp(2) = arrayTemp(0) / 2.0#
                            arrayTemp(3) = arrayTemp(0) / 2.0#
                        Else
                            arrayTemp(1) = Exentos
                            arrayTemp(2) = arrayTemp(0) - Exentos
                            arrayTemp(3) = Exentos
                        End If
                    End If

                    ' Same cumulative capping as the double-hours helper, so the caller gets
                    ' AcumEx plus this exempt back in slot 3.
                    If AcumEx + arrayTemp(3) > Exentos Then
                        arrayTemp(1) = Exentos - AcumEx
                        If arrayTemp(1) < 0.0# Then arrayTemp(1) = 0.0#
                        arrayTemp(3) = Exentos
                    Else
                        arrayTemp(3) = AcumEx + arrayTemp(3)
                    End If
                End If

                Return arrayTemp


            Catch ex As Exception
                MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)

            End Try

        End Function
        ''' <summary>
        ''' Prices worked rest days at double the daily wage with a cap of base times 5 times
        ''' nExentos, taken as given. Unlike the holiday helper it has no AcumEx step, so slot 3
        ''' holds only this call's exempt.
        ''' </summary>
        Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

            Try

                Dim oTrab As CLS_TRABAJADORc
                Dim oPeriodo As CLS_PERIODO
                Dim arrayTemp(4) As Double
                Dim UMA As Double


                oTrab = mTRABAJADOR
                oPeriodo = mPERIODO
                If Dias > 0.0# Then
                    UMA = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim Exentos As Double
                    Exentos = UMA * 5 * nExentos

                    ' 2 days at SueldoDiario 600 give 2400; with a base of 100 and nExentos 1 the
                    ' cap is 500, so 500 is exempt and 1900 taxable.
                    arrayTemp(0) = oTrab.SueldoDiario * 2 * Dias


                    If oTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        arrayTemp(1) = arrayTemp(0)
                        arrayTemp(3) = arrayTemp(0)
                    Else
                        If arrayTemp(0) / 2.0# <= Exentos Then
                            arrayTemp(1) = arrayTemp(0) / 2.0#
                            arrayTemp(2) = arrayTemp(0) / 2.0#
                            arrayTemp(3) = arrayTemp(0) / 2.0#
                        Else
                            arrayTemp(1) = Exentos
                            arrayTemp(2) = arrayTemp(0) - Exentos
                            arrayTemp(3) = Exentos
                        End If
                    End If
                End If

                Return arrayTemp

            Catch ex As Exception
                MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)


            End Try
        End Function
        ''' <summary>
        ''' Prices fixed overtime hours at SueldoDiario / 7, doubled, with a cap of base times 5
        ''' that takes no account of nExentos or AcumEx; slot 3 holds only this call's exempt.
        ''' </summary>
        Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
            Try

                Dim oTrab As CLS_TRABAJADORc
                Dim oPeriodo As CLS_PERIODO
                Dim arrayTemp(4) As Double
                Dim UMA As Double


                oTrab = mTRABAJADOR
                oPeriodo = mPERIODO

                If Horas > 0.0# Then
                    UMA = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    Dim Exentos As Double
                    Exentos = UMA * 5

                    ' SueldoDiario 700 and 3 hours give 100 * 2 * 3 = 600, split into 300 exempt
                    ' and 300 taxable when the cap is 500.
                    arrayTemp(0) = (oTrab.SueldoDiario / 7) * 2 * Horas

                    If oTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        arrayTemp(1) = arrayTemp(0)
                        arrayTemp(3) = arrayTemp(0)
                    Else
                        If arrayTemp(0) / 2.0# <= Exentos Then
                            arrayTemp(1) = arrayTemp(0) / 2.0#
                            arrayTemp(2) = arrayTemp(0) / 2.0#
                            arrayTemp(3) = arrayTemp(0) / 2.0#
                        Else
                            arrayTemp(1) = Exentos
                            arrayTemp(2) = arrayTemp(0) - Exentos
                            arrayTemp(3) = Exentos
                        End If
                    End If
                End If

                Return arrayTemp


            Catch ex As Exception
                MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)

            End Try

        End Function


        ''' <summary>
        ''' Sets the double-shift total from captured figures. When Capturado, a nonzero Cap1 counts
        ''' days at twice SueldoDiario, else a nonzero Cap2 is the amount itself, else 0; when not
        ''' captured only Cap1 is used. The whole total is taxable; Cap1 3 at SueldoDiario 500 gives
        ''' 3000.
        ''' </summary>
        Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            'Turnos dobles
            '------------------------

            'genera el total de pago doble
            Try
                With mCONCEPTOS
                    If .Item("15").Capturado Then
                        If Not .Item("15").Cap1 = 0 Then
                            .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                        ElseIf Not .Item("15").Cap2 = 0 Then
                            .Item("15").Total = .Item("15").Cap2
                        Else
                            .Item("15").Total = 0
                        End If
                    Else
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    End If

                    'si es capturado, ver cual campo capturo los dias
                    .Item("15").Exento = 0
                    .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_15_TURNOS_DOBLES_ : " & ex.Message)

            End Try
        End Function


        ''' <summary>
        ''' Worked-holiday pay is Cap1 days at twice SueldoDiario plus Cap2 as an amount. Half of it
        ''' is exempt up to five days of the base below 2 days, ten days otherwise. The base is
        ''' picked by AplicaUma being "SI", not by Exento_UMA as in p_10_HORAS_EXTRAS_.
        ''' </summary>
        Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            'Festivo trabajado
            '----------------------------
            '20170705 Se cambio getuma por.UMA_Diario
            Try
                Dim oTrab As CLS_TRABAJADORc = mTRABAJADOR
                With mCONCEPTOS
                    Dim oPeriodo As CLS_PERIODO = mPERIODO
                    Dim UMA As Double
                    UMA = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("17").Total = .Item("17").Cap1 * oTrab.SueldoDiario * 2 + .Item("17").Cap2

                    ' PGR1 is added to, not assigned, so each call adds this total again.
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0.0#

                    ' Cap1 1, SueldoDiario 600, Cap2 0 and a base of 100 give total 1200; half,
                    ' 600, exceeds 500, so 500 is exempt and 700 taxable. Cap1 of 1.5 still takes
                    ' the five-day cap.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2.0# > (UMA * 5) Then
                            .Item("17").Exento = UMA * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2.0#
                        End If
                    Else
                        If .Item("17").Total / 2.0# > (UMA * 10) Then
                            .Item("17").Exento = UMA * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2.0#
                        End If
                    End If
                    ' EX17 is assigned, not added, so it replaces any amount p_10_HORAS_EXTRAS_
                    ' booked there.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)

            End Try

        End Function



        ''' <summary>
        ''' Applies p_17_FESTIVOTRABAJADO_'s exemption rule to concept 18, but sets the total only
        ''' when Capturado: Cap1 days doubled, else Cap2 as an amount, else 0. When not captured the
        ''' existing Total is kept and only its split is recomputed; PGR1 is not touched.
        ''' </summary>
        Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            'descanso trabajado
            '-----------------------------

            'genera total doble

            'ver por que campo lo capturo...

            ' 20170705 se cambio GetUMA por UMA_Diario
            Try
                Dim oTrab As CLS_TRABAJADORc = mTRABAJADOR
                With mCONCEPTOS
                    Dim oPeriodo As CLS_PERIODO = mPERIODO
                    Dim UMA As Double

                    UMA = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If .Item("18").Capturado Then
                        If Not .Item("18").Cap1 = 0 Then
                            .Item("18").Total = .Item("18").Cap1 * oTrab.SueldoDiario * 2
                        ElseIf Not .Item("18").Cap2 = 0 Then
                            .Item("18").Total = .Item("18").Cap2
                        Else
                            .Item("18").Total = 0
                        End If
                    End If

                    'si es capturado, ver cual campo capturo los dias
                    .Item("18").Exento = 0.0#

                    ' Cap1 of 2 or more raises the cap to ten days of the base; 3 days at 600 give
                    ' 3600, half 1800, capped at 1000 with a base of 100, leaving 2600 taxable.
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2.0# > (UMA * 5) Then
                            .Item("18").Exento = UMA * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2.0#
                        End If
                    Else
                        If .Item("18").Total / 2.0# > (UMA * 10) Then
                            .Item("18").Exento = UMA * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2.0#
                        End If
                    End If
                    ' Assigning EX18 replaces any sum p_10_HORAS_EXTRAS_ booked there.
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)

            End Try

        End Function


    End Class

End Namespace
