' Calculates payroll earnings for overtime, triple hours, worked holidays, rest days, fixed
' overtime, double shifts and a few captured amounts, and splits each into exempt and taxable
' parts stored on concept entries keyed by code. p_10_HORAS_EXTRAS_ groups time records by week
' and, per week, sends hours and days to private helpers that return a Double array: [0] amount,
' [1] exempt for this call, [2] taxable, [3] running exempt. Exempt limits come from a daily
' reference in gPARAMS02, either UMA_Diario or SalarioMinimoDf, times a factor. p_10 adds to "17"
' and "EX17" while p_17_FESTIVOTRABAJADO_ overwrites them, so call order changes the result.
' Errors go to a message box and are not rethrown.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.Conceptos
Imports LORVAVEX.ESPIRIT.USUARIOS

Partial Public Class CLS_PM_PELRIRIO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Walks the time records in two passes: first it merges records into per-week totals, then for
    ''' each week it prices doubles, triples, holidays, rest days and fixed hours, drawing their
    ''' exempt parts from one weekly budget held in TopeHor10.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no time records the function returns Nothing and leaves every concept untouched.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim EXENTO_DOBLE() As Double
                    Dim EXENTO_TRIPLE() As Double

                    Dim Horas As Double
                    Dim MontoAnterior As Double
                    Dim ACC_EXEN As Double
                    Dim TopeHor As Integer
                    Dim Fact As Integer
                    Dim nExentos As Double

                    ' Only these three totals are zeroed; "17", "18", "10C", "EX17", "EX18",
                    ' "PGR1" and "EXEN" and every Cap1 are added onto whatever they already hold.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0

                    ACC_EXEN = 0

                    Dim HrsFiltradas As CLS_TIEMPoEXTRA_COLLECTION = New CLS_TIEMPoEXTRA_COLLECTION

                    Dim HrsFiltrada As CLS_TIEMPoEXTRA

                    Dim auxHrs As CLS_TIEMPoEXTRA

                    ' ind ends as the count of raw records, not of weeks, and is later passed as
                    ' nExentos to every helper.
                    Dim ind As Integer = 0

                    Dim semanaActual As Integer = 0

                    ' Only consecutive records with the same Semana merge; weeks 1,1,2 give two
                    ' entries, but weeks 1,2,1 give three because week 1 reappearing starts a new
                    ' entry.
                    For Each auxHrs In mCONCEPTOSHrs
                        ind += 1
                        If auxHrs.Semana <> semanaActual Then
                            HrsFiltrada = New CLS_TIEMPoEXTRA
                            HrsFiltrada.ClaveConcepto = auxHrs.Semana.ToString
                        Else
                            ' The entry is fetched by the week number as text, the same text
                            ' stored in ClaveConcepto when the entry was created.
                            HrsFiltrada = HrsFiltradas.Item(auxHrs.Semana.ToString)
                        End If

                        HrsFiltrada.DescansoActuales += auxHrs.DescansoActuales
                        HrsFiltrada.DescansoAnteriores += auxHrs.DescansoAnteriores
                        HrsFiltrada.DescansoTotal += auxHrs.DescansoTotal
                        HrsFiltrada.FestivoActual += auxHrs.FestivoActual
                        HrsFiltrada.FestivoAnteriores += auxHrs.FestivoAnteriores
                        HrsFiltrada.FestivoTotal += auxHrs.FestivoTotal
                        HrsFiltrada.HorasExtraActuales += auxHrs.HorasExtraActuales
                        HrsFiltrada.HorasExtraAnteriores += auxHrs.HorasExtraAnteriores
                        HrsFiltrada.HorasExtraTotales += auxHrs.HorasExtraTotales
                        HrsFiltrada.HorasExtra_fijas += auxHrs.HorasExtra_fijas
                        HrsFiltrada.ClavePeriodo = auxHrs.ClavePeriodo
                        HrsFiltrada.Semana = auxHrs.Semana

                        HrsFiltradas.Add(HrsFiltrada)

                        semanaActual = auxHrs.Semana
                    Next

                    'Libramiento 11-jun-2015
                    semanaActual = 0

                    ' The daily reference is chosen once from concept "10" and reused for every
                    ' week, including for holidays, rest days and fixed hours.
                    Dim TopeHor10Tmp As Double = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    For Each auxHrs In HrsFiltradas
                        ' Declared inside the loop, so each week starts with a fresh exempt budget
                        ' of five daily references; with a reference of 100 the budget is 500.
                        Dim TopeHor10 As Double = TopeHor10Tmp * 5
                        ' semanaActual was reset to 0 above, so the first week always clears
                        ' ACC_EXEN unless its Semana is 0.
                        If auxHrs.Semana <> semanaActual Then
                            ACC_EXEN = 0
                        End If
                        ' Every helper gets the total raw record count here, whichever week is
                        ' being priced.
                        nExentos = ind
                        TopeHor = 18
                        Fact = 6
                        MontoAnterior = auxHrs.HorasExtraActuales
                        ' Hours are split in order: the first 18 go to doubles, the next 6 to
                        ' triples, the rest to fixed hours; 25 hours give 18, 6 and 1.
                        Horas = IIf(MontoAnterior > TopeHor, TopeHor, MontoAnterior)
                        MontoAnterior = MontoAnterior - Horas
                        MontoAnterior = IIf(MontoAnterior <= 0, 0, MontoAnterior)
                        ' The test reads HrsFiltrada, the last entry built by the first loop, not
                        ' auxHrs, so the outcome is the same for all weeks; when it is true
                        ' nothing is priced and semanaActual is not updated.
                        If Not (HrsFiltrada.IsSemanaTrunca) Then
                            EXENTO_DOBLE = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, nExentos, ACC_EXEN, .Item("10").Exento_UMA)
                            ' Cap1 adds the record's HorasExtraDobles, not the capped Horas sent
                            ' to the helper.
                            .Item("10").Cap1 += auxHrs.HorasExtraDobles
                            .Item("10").Total += EXENTO_DOBLE(0)
                            ACC_EXEN = ACC_EXEN + EXENTO_DOBLE(1)
                            ' The exempt part taken is the smaller of the helper's exempt and the
                            ' budget left: with 500 left and 300 exempt, 300 is taken and 200
                            ' remains; with 600 exempt, 500 is taken and the budget drops to 0.
                            If EXENTO_DOBLE(1) >= TopeHor10 Then
                                .Item("EX10").Total += TopeHor10
                                .Item("10").Exento += TopeHor10
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                TopeHor10 = 0
                            Else
                                .Item("EX10").Total += EXENTO_DOBLE(1)
                                .Item("10").Exento += EXENTO_DOBLE(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                TopeHor10 -= EXENTO_DOBLE(1)
                                TopeHor10 = IIf(TopeHor10 <= 0, 0, TopeHor10)
                            End If

                            'TRIPLES
                            Horas = IIf(MontoAnterior > Fact, Fact, MontoAnterior)
                            MontoAnterior = MontoAnterior - Horas
                            MontoAnterior = IIf(MontoAnterior <= 0, 0, MontoAnterior)
                            ' Triple hours have no exempt share; their full amount goes to "11"
                            ' and is also added to "PGR1".
                            EXENTO_TRIPLE = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)
                            .Item("11").Cap1 += auxHrs.HorasExtraTriples
                            .Item("11").Total += EXENTO_TRIPLE(0)
                            .Item("PGR1").Total += EXENTO_TRIPLE(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            Dim DiasSegundaForma() As Double
                            ' SUB_FESTIVO_ replaces nExentos with the rounded-up day count, so the
                            ' passed record count has no effect on holidays.
                            DiasSegundaForma = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, auxHrs.FestivoActual, 0, nExentos, ACC_EXEN, .Item("17").Exento_UMA)

                            .Item("17").Cap1 += auxHrs.FestivoActual
                            .Item("17").Total += DiasSegundaForma(0)
                            ACC_EXEN = ACC_EXEN + DiasSegundaForma(1)
                            ' Unlike doubles, this branch also needs budget left; with a budget of
                            ' 0 control reaches the last branch.
                            If DiasSegundaForma(1) >= TopeHor10 And TopeHor10 > 0 Then
                                .Item("EX17").Total += TopeHor10
                                .Item("17").Exento += TopeHor10
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                TopeHor10 = 0
                            Else
                                If DiasSegundaForma(1) > 0 And TopeHor10 > 0 And DiasSegundaForma(1) < TopeHor10 Then
                                    .Item("EX17").Total += DiasSegundaForma(1)
                                    .Item("17").Exento += DiasSegundaForma(1)
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    TopeHor10 -= DiasSegundaForma(1)
                                    TopeHor10 = IIf(TopeHor10 <= 0, 0, TopeHor10)
                                Else
                                    ' Adds nothing to the exempt totals and only recomputes
                                    ' Gravado, so once the budget is spent the whole holiday
                                    ' amount is taxed.
                                    If .Item("17").Total <> 0 And DiasSegundaForma(1) > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    End If
                                End If
                            End If

                            ' SUB_DESCANSO_ keeps nExentos as passed, so its cap grows with the
                            ' raw record count of all weeks.
                            DiasSegundaForma = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, auxHrs.DescansoActuales, 0, nExentos, ACC_EXEN, .Item("18").Exento_UMA)

                            .Item("18").Cap1 += auxHrs.DescansoActuales
                            .Item("18").Total += DiasSegundaForma(0)
                            ACC_EXEN = ACC_EXEN + DiasSegundaForma(1)
                            If DiasSegundaForma(1) >= TopeHor10 And TopeHor10 > 0 Then
                                .Item("EX18").Total += TopeHor10
                                .Item("18").Exento += TopeHor10
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                TopeHor10 = 0
                            Else
                                If DiasSegundaForma(1) > 0 And TopeHor10 > 0 And DiasSegundaForma(1) < TopeHor10 Then
                                    .Item("EX18").Total += DiasSegundaForma(1)
                                    .Item("18").Exento += DiasSegundaForma(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    TopeHor10 -= DiasSegundaForma(1)
                                    TopeHor10 = IIf(TopeHor10 <= 0, 0, TopeHor10)
                                Else
                                    ' Because the test is >= 0, any nonzero rest total reaching
                                    ' this branch also zeroes the budget, leaving nothing exempt
                                    ' for the fixed hours below.
                                    If .Item("18").Total <> 0 And DiasSegundaForma(1) >= 0 Then
                                        .Item("EX18").Total += 0
                                        .Item("18").Exento += 0
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        TopeHor10 = 0
                                    End If
                                End If
                            End If
                            ' Hours beyond the first 24 join the record's fixed hours and are
                            ' priced at the fixed-hour rate.
                            MontoAnterior += auxHrs.HorasExtra_fijas
                            'REGULARES
                            EXENTO_DOBLE = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, MontoAnterior, 0, nExentos, ACC_EXEN, .Item("10C").Exento_UMA)
                            .Item("10C").Cap1 += MontoAnterior
                            .Item("10C").Total += EXENTO_DOBLE(0)
                            ACC_EXEN = ACC_EXEN + EXENTO_DOBLE(1)
                            ' The exempt part of fixed hours is added to "EX10", the same total
                            ' used for doubles, while "10C" keeps its own Exento.
                            If EXENTO_DOBLE(1) >= TopeHor10 And TopeHor10 > 0 Then
                                .Item("EX10").Total += TopeHor10
                                .Item("10C").Exento += TopeHor10
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                TopeHor10 = 0
                            Else
                                If EXENTO_DOBLE(1) > 0 And TopeHor10 > 0 And EXENTO_DOBLE(1) < TopeHor10 Then
                                    .Item("EX10").Total += EXENTO_DOBLE(1)
                                    .Item("10C").Exento += EXENTO_DOBLE(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    TopeHor10 -= EXENTO_DOBLE(1)
                                    TopeHor10 = IIf(TopeHor10 <= 0, 0, TopeHor10)
                                Else
                                    ' As with rest days, reaching this branch with a nonzero total
                                    ' zeroes the budget.
                                    If .Item("10C").Total <> 0 And EXENTO_DOBLE(1) >= 0 Then
                                        .Item("EX10").Total += 0
                                        .Item("10C").Exento += 0
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                        TopeHor10 = 0
                                    End If
                                End If
                            End If
                            ' Updated only for priced weeks, which is what lets the next distinct
                            ' week clear ACC_EXEN.
                            semanaActual = auxHrs.Semana
                        End If
                    Next
                    ' These are additions, so running the function twice adds the EX totals to
                    ' "EXEN" twice.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total
                End With
            End With
        Catch ex As Exception
            ' The error is only shown; totals already changed before the failure stay changed.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices doubled hours at the daily wage over 8 and returns [0] amount, [1] exempt for this
    ''' call, [2] taxable and [3] exempt including AcumEx; MontoAnterior and nExentos are not read.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            With mTRABAJADOR
                With mPERIODO
                    Dim TopeHorDia As Double
                    Dim TopeHor As Double
                    Dim TAB(4) As Double
                    If Horas > 0 Then
                        TopeHorDia = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Inside the nested With the dot refers to mPERIODO, so the factor is 10
                        ' when the period's Categoria starts with "Q" and 5 otherwise.
                        Dim Fact As Double = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)
                        TopeHor = TopeHorDia * Fact
                        ' With SueldoDiario 400 and 10 hours: 400 / 8 * 2 * 10 = 1000.
                        TAB(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas
                        ' At or below the minimum wage the whole amount is exempt and [2] stays 0,
                        ' with no cap applied here.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            TAB(1) = TAB(0)
                            TAB(3) = TAB(0)
                        Else
                            ' Otherwise half is exempt, capped at TopeHor: with 1000 and a cap of
                            ' 500, [1] = [2] = [3] = 500; with a cap of 400, [1] = 400 and [2] =
                            ' 600.
                            If (TAB(0) / 2) <= TopeHor Then
                                TAB(1) = TAB(0) / 2
                                TAB(2) = TAB(0) / 2
                                TAB(3) = TAB(0) / 2
                            Else
                                TAB(1) = TopeHor
                                TAB(2) = TAB(0) - TopeHor
                                TAB(3) = TopeHor
                            End If
                        End If

                        ' Clamps by what earlier items already exempted: with AcumEx 200, [3] 500
                        ' and a cap of 500, [1] becomes 300 and [3] 500; [2] is not recomputed.
                        If AcumEx + TAB(3) > TopeHor Then
                            TAB(1) = TopeHor - AcumEx
                            If TAB(1) < 0 Then TAB(1) = 0
                            TAB(3) = TopeHor
                        Else
                            TAB(3) = AcumEx + TAB(3)
                        End If
                    End If
                    ' With zero or negative hours the array is all zeros, which the caller adds as
                    ' no change.
                    Return TAB
                End With
            End With
        Catch ex As Exception
            ' After the message the function returns Nothing, so the caller's indexing fails and
            ' lands in its own Catch.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices triple hours at the daily wage over 8 times 3 and returns the amount in [0] and again
    ''' in [2], for the caller's "PGR1"; [1] and [3] stay 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Try
            With mTRABAJADOR
                Dim TAB(3) As Double
                If Horas > 0 Then
                    ' With SueldoDiario 400 and 4 hours: 400 / 8 * 3 * 4 = 600.
                    TAB(0) = (.SueldoDiario / 8) * 3 * Horas
                    TAB(2) = TAB(0)
                    TAB(2) = TAB(0)
                End If

                Return TAB
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices worked holiday days at twice the daily wage and splits exempt and taxable the same
    ''' way as the doubles helper, but with a cap that grows with the days.
    ''' </summary>
    Private Function SUB_FESTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            With mTRABAJADOR
                With mPERIODO
                    Dim TAB(4) As Double
                    Dim TopeHorDia As Double
                    Dim TopeHor As Double

                    If Dias > 0 Then
                        TopeHorDia = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Rounds the days up, so 1.5 days count as 2 and 2 days stay 2.
                        nExentos = IIf(Dias - (Decimal.Truncate(Dias)) > 0, (Decimal.Truncate(Dias) + 1), Decimal.Truncate(Dias))
                        ' With a reference of 100 and 1.5 days the cap is 100 * 5 * 2 = 1000.
                        TopeHor = TopeHorDia * 5 * nExentos
                        ' Uses the full daily wage, not an hourly rate: 400 * 2 * 1.5 = 1200, half
                        ' 600, under the 1000 cap, so 600 is exempt.
                        TAB(0) = (mTRABAJADOR.SueldoDiario) * 2 * Dias

                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            TAB(1) = TAB(0)
                            TAB(3) = TAB(0)
                        Else
                            If (TAB(0) / 2) <= TopeHor Then
                                TAB(1) = TAB(0) / 2
                                TAB(2) = TAB(0) / 2
                                TAB(3) = TAB(0) / 2
                            Else
                                TAB(1) = TopeHor
                                TAB(2) = TAB(0) - TopeHor
                                TAB(3) = TopeHor
                            End If
                        End If

                        If AcumEx + TAB(3) > TopeHor Then
                            TAB(1) = TopeHor - AcumEx
                            If TAB(1) < 0 Then TAB(1) = 0
                            TAB(3) = TopeHor
                        Else
                            TAB(3) = AcumEx + TAB(3)
                        End If
                    End If
                    Return TAB
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices rest days like SUB_FESTIVO_, with the same daily-wage amount and split rules.
    ''' </summary>
    Private Function SUB_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            With mTRABAJADOR
                With mPERIODO
                    Dim TAB(4) As Double
                    Dim TopeHorDia As Double
                    Dim TopeHor As Double

                    If Dias > 0 Then
                        TopeHorDia = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' nExentos is used as received; with 3 records and a reference of 100 the
                        ' cap is 1500.
                        TopeHor = TopeHorDia * 5 * nExentos
                        TAB(0) = (mTRABAJADOR.SueldoDiario) * 2 * Dias

                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            TAB(1) = TAB(0)
                            TAB(3) = TAB(0)
                        Else
                            If (TAB(0) / 2) <= TopeHor Then
                                TAB(1) = TAB(0) / 2
                                TAB(2) = TAB(0) / 2
                                TAB(3) = TAB(0) / 2
                            Else
                                TAB(1) = TopeHor
                                TAB(2) = TAB(0) - TopeHor
                                TAB(3) = TopeHor
                            End If
                        End If

                        If AcumEx + TAB(3) > TopeHor Then
                            TAB(1) = TopeHor - AcumEx
                            If TAB(1) < 0 Then TAB(1) = 0
                            TAB(3) = TopeHor
                        Else
                            TAB(3) = AcumEx + TAB(3)
                        End If
                    End If
                    Return TAB
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices fixed hours at the daily wage over 7, halves the exempt part and caps it at five
    ''' daily references, without using AcumEx.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            With mTRABAJADOR
                With mPERIODO
                    Dim TopeHorDia As Double
                    Dim TopeHor As Double
                    Dim TAB(4) As Double
                    If Horas > 0 Then
                        TopeHorDia = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The factor is always 5 here, whatever the period's category.
                        Dim Fact = 5
                        TopeHor = TopeHorDia * Fact
                        ' With SueldoDiario 350 and 7 hours: 350 / 7 * 2 * 7 = 700, so 350 is
                        ' exempt if the cap allows.
                        TAB(0) = (mTRABAJADOR.SueldoDiario / 7) * 2 * Horas
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            TAB(1) = TAB(0)
                            TAB(3) = TAB(0)
                        Else
                            If (TAB(0) / 2) <= TopeHor Then
                                TAB(1) = TAB(0) / 2
                                TAB(2) = TAB(0) / 2
                                TAB(3) = TAB(0) / 2
                            Else
                                TAB(1) = TopeHor
                                TAB(2) = TAB(0) - TopeHor
                                TAB(3) = TopeHor
                            End If
                        End If
                    End If
                    ' No cumulative clamp runs, so [3] is only this call's exempt, and the caller
                    ' reads only [0] and [1].
                    Return TAB
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Triple hours entered by hand: priced from Cap1 only when captured, and always fully taxable.
    ''' </summary>
    Public Function p_11A_HorasTriplesCapturadas(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                'Horas extras triples capturadas
                With mCONCEPTOS
                    If .Item("11A").Capturado = True Then
                        ' With SueldoDiario 400 and Cap1 5: 400 / 8 * 3 * 5 = 750.
                        .Item("11A").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11A").Cap1
                    End If
                    ' When not captured, Total keeps its prior value and is still copied to
                    ' Gravado.
                    .Item("11A").Exento = 0
                    .Item("11A").Gravado = .Item("11A").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_11A_HorasTriplesCapturadas : " & ex.Message)
        End Try
    End Function

#Region "TURNOS PELRIRIO"

    ''' <summary>
    ''' Double shifts pay twice the daily wage per shift, or a fixed amount from Cap2 when captured
    ''' with no shift count.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Fact As Double
                Fact = 2
                'Turnos dobles capturados
                If .Item("15").Capturado = True Then
                    ' With Cap1 3 and SueldoDiario 400 the total is 3 * 800 = 2400; Cap2 is used
                    ' only when Cap1 is 0.
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * Fact)
                    Else
                        If .Item("15").Cap2 <> 0 Then
                            .Item("15").Total = .Item("15").Cap2
                        Else
                            .Item("15").Total = 0
                        End If
                    End If
                Else
                    ' When not captured the shift count still prices the total, and a Cap1 of 0
                    ' gives 0.
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * Fact)
                End If

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 becomes the total as a fully taxable amount; if not captured the prior Total
    ''' stays and is taxed in full.
    ''' </summary>
    Public Function p_15B_Tarjeta_One_Card_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15B").Capturado Then
                    .Item("15B").Total = .Item("15B").Cap1
                End If

                .Item("15B").Exento = 0
                .Item("15B").Gravado = .Item("15B").Total - .Item("15B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15B_Tarjeta_One_Card_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as "15B": a captured Cap1 becomes the total and nothing is exempt.
    ''' </summary>
    Public Function p_15C_Beneficios_Sociales_Sindicales_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15C").Capturado Then
                    .Item("15C").Total = .Item("15C").Cap1
                End If

                .Item("15C").Exento = 0
                .Item("15C").Gravado = .Item("15C").Total - .Item("15C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15C_Beneficios_Sociales_Sindicales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices worked holidays from captured days in Cap1 plus an extra amount in Cap2, and sets the
    ''' exempt part to half the total, capped by the day count.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim SalMin As Double
                        ' The reference choice here reads AplicaUma as the text "SI", not the
                        ' Exento_UMA flag used in p_10.
                        SalMin = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' With Cap1 1, SueldoDiario 400 and Cap2 0 the total is 1 * 800 = 800.
                        .Item("17").Total = (.Item("17").Cap1) * (mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                        ' "PGR1" is added to, so each run adds this total again.
                        .Item("PGR1").Total += .Item("17").Total
                        .Item("17").Exento = 0
                        ' Under two days the cap is five references, otherwise ten: with a
                        ' reference of 100, a total of 800 gives 400 exempt, and a total of 2400
                        ' with 3 days gives 1000.
                        If .Item("17").Cap1 < 2 Then
                            If .Item("17").Total / 2 > (SalMin * 5) Then
                                .Item("17").Exento = SalMin * 5
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If
                        Else
                            If .Item("17").Total / 2 > (SalMin * 10) Then
                                .Item("17").Exento = SalMin * 10
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If
                        End If
                        ' EX17 is overwritten, not added to, so any holiday exempt written by
                        ' p_10_HORAS_EXTRAS_ before this call is replaced.
                        .Item("EX17").Total = .Item("17").Exento
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
