' Computes a worker's overtime, worked-holiday, worked-rest-day, double-shift and other captured
' pay concepts for one period, writing each concept's Total, Exento and Gravado into the keyed
' concept collection. The main overtime routine first merges adjacent time-extra records of the
' same week, then walks the weeks and prices each part through private helpers. Each helper
' returns an array: index 0 is the amount, 1 the exempt part, 2 the taxable part and 3 the exempt
' running total. A weekly exempt allowance of five daily references is used up in turn by double
' hours, worked holiday, worked rest day and captured hours, in that order. The single-concept
' methods price one captured concept each, and every method reports exceptions in a message box,
' keeping whatever it had written before the error.
Imports System.Windows.Forms

Partial Public Class CLS_PM_BAQ
    Implements I_FORMULARIO


#Region "CALCULOS"


    ''' <summary>
    ''' Only concepts "10", "EX10" and "11" are zeroed here. "17", "18", "10C", "EX17", "EX18",
    ''' "EXEN" and "PGR1" are added to with +=, so they build on whatever values the caller left in
    ''' them.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no time-extra collection the method returns before resetting anything, so every
        ' concept keeps its earlier values.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Dim concepto As CLS_TIEMPoEXTRA
        Dim mTIEMPoEXTRA As CLS_TIEMPoEXTRA
        Dim nAnteriores As Double
        Dim SemanaActual% = 0
        ' Exempt amount granted so far in the current week. The helpers receive it so that their
        ' own caps account for what earlier parts of the week already used.
        Dim AcumEx As Double

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0

                        AcumEx = 0

                        ' Holds one merged record for each run of adjacent records that share a
                        ' Semana. The second loop prices from this collection rather than from the
                        ' raw input.
                        Dim CEhora As New CLS_TIEMPoEXTRA_COLLECTION
                        Dim CkHOrasExtra As CLS_TIEMPoEXTRA
                        Dim i% = 0

                        ' Only adjacent records with equal Semana are merged, so input ordered by
                        ' week gives one entry per week.
                        For Each concepto In mCONCEPTOSHrs
                            i += 1

                            ' A repeat of the previous record's week fetches the merged object by
                            ' its week key. A new week starts a fresh object keyed by the week
                            ' number as text.
                            If concepto.Semana = SemanaActual% Then
                                CkHOrasExtra = CEhora.Item(concepto.Semana.ToString)
                            Else
                                CkHOrasExtra = New CLS_TIEMPoEXTRA
                                CkHOrasExtra.ClaveConcepto = concepto.Semana.ToString
                            End If

                            ' Every hour and day counter is summed into the merged object, so a
                            ' week split over several records is priced once on its totals.
                            CkHOrasExtra.DescansoActuales += concepto.DescansoActuales
                            CkHOrasExtra.DescansoAnteriores += concepto.DescansoAnteriores
                            CkHOrasExtra.DescansoTotal += concepto.DescansoTotal

                            CkHOrasExtra.FestivoActual += concepto.FestivoActual
                            CkHOrasExtra.FestivoAnteriores += concepto.FestivoAnteriores
                            CkHOrasExtra.FestivoTotal += concepto.FestivoTotal

                            CkHOrasExtra.HorasExtraActuales += concepto.HorasExtraActuales
                            CkHOrasExtra.HorasExtraAnteriores += concepto.HorasExtraAnteriores
                            CkHOrasExtra.HorasExtraTotales += concepto.HorasExtraTotales

                            CkHOrasExtra.HorasExtra_fijas += concepto.HorasExtra_fijas

                            ' ClavePeriodo and Semana take the value of the last record merged
                            ' into the week.
                            CkHOrasExtra.ClavePeriodo = concepto.ClavePeriodo
                            CkHOrasExtra.Semana = concepto.Semana

                            ' The object is added only on the first record of its week. Later
                            ' records of that week update the object fetched with Item.
                            If concepto.Semana <> SemanaActual% Then CEhora.Add(CkHOrasExtra)
                            SemanaActual% = concepto.Semana
                        Next

                        ' Reset so that the first week in the pricing loop counts as a change of
                        ' week and clears AcumEx.
                        SemanaActual% = 0

                        ' Concept "10"'s Exento_UMA flag alone picks the daily reference (UMA or
                        ' minimum wage), and that reference sets the shared weekly allowance for
                        ' all four parts.
                        Dim SDF = CDbl(IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        Dim nTopeExento#

                        For Each mTIEMPoEXTRA In CEhora

                            ' The allowance is reset on every merged entry, so each week gets its
                            ' own. Example: a reference of 100 gives 500 to share between double
                            ' hours, holiday, rest day and captured hours.
                            nTopeExento# = SDF * 5

                            ' AcumEx carries over only while consecutive entries have the same
                            ' week.
                            If mTIEMPoEXTRA.Semana <> SemanaActual Then AcumEx = 0
                            ' This is the week's rest days, rounded up to whole days. It reaches the
                            ' helpers as nExentos, and only the rest-day helper uses it, as a
                            ' multiplier on its cap.
                            nAnteriores = Math.Ceiling(CDbl(mTIEMPoEXTRA.DescansoActuales)) ' 2.2.4.15
                            ' Actual overtime hours are split at 18. Example: 20 hours leaves 18
                            ' in HorasExtra for doubles and 2 in HorasExtra2. With 10 hours,
                            ' HorasExtra is 10 and HorasExtra2 is 0.
                            Dim exentos% = 18
                            Dim gravados% = 6
                            Dim HorasExtra2 = CDbl(mTIEMPoEXTRA.HorasExtraActuales)
                            Dim HorasExtra As Double = CDbl(IIf(HorasExtra2 > exentos%, exentos%, HorasExtra2))
                            HorasExtra2 -= HorasExtra
                            HorasExtra2 = CDbl(IIf(HorasExtra2 <= 0, 0, HorasExtra2))

                            If Not CkHOrasExtra.IsSemanaTrunca Then

                                ' HORAS EXTRAS DOBLES

                                Dim EXTRAS_DOBLES As Double() = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, _
                                                                                mPERIODO,  _
                                                                                HorasExtra,  _
                                                                                0,  _
                                                                                nAnteriores,  _
                                                                                AcumEx,  _
                                                                                .Item("10").Exento_UMA)


                                ' Cap1 records the record's HorasExtraDobles field, while the
                                ' amount is priced from HorasExtraActuales capped at 18.
                                .Item("10").Cap1 += mTIEMPoEXTRA.HorasExtraDobles
                                .Item("10").Total += EXTRAS_DOBLES(0)
                                AcumEx += EXTRAS_DOBLES(1)
                                Dim nTemporalEx = EXTRAS_DOBLES(1)


                                ' The helper's exempt part is limited by the allowance left this
                                ' week. Example: with 500 left and an exempt part of 300, EX10
                                ' grows by 300 and 200 remains. A later exempt part of 250 would
                                ' then count only 200 and empty the allowance.
                                If nTemporalEx >= nTopeExento Then
                                    .Item("EX10").Total += nTopeExento
                                    .Item("10").Exento += nTopeExento
                                    ' Gravado is rebuilt from the running Total and Exento, so it
                                    ' always equals everything not yet exempted across the weeks.
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    nTopeExento = 0.0#
                                Else
                                    .Item("EX10").Total += EXTRAS_DOBLES(1)
                                    .Item("10").Exento += EXTRAS_DOBLES(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                    nTopeExento -= EXTRAS_DOBLES(1)
                                    nTopeExento = CDbl(IIf(nTopeExento <= 0, 0, nTopeExento))
                                End If

                                ' ---------------------------------------------------

                                ' HORAS EXTRAS triples

                                HorasExtra = CDbl(IIf(mTIEMPoEXTRA.HorasExtraActuales > exentos%, mTIEMPoEXTRA.HorasExtraActuales - exentos%, 0))
                                ' HorasExtra now holds only the hours above 18 (20 hours give 2),
                                ' and those are what the triple helper prices.
                                HorasExtra2 -= HorasExtra
                                HorasExtra2 = CDbl(IIf(HorasExtra2 <= 0, 0, HorasExtra2))

                                Dim EXTRAS_Triples As Double() = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR,  _
                                                                                   HorasExtra)


                                ' Triple hours never draw on the weekly allowance. Exento is
                                ' forced to 0, so the whole amount is taxable.
                                .Item("11").Cap1 += mTIEMPoEXTRA.HorasExtraTriples
                                .Item("11").Total += EXTRAS_Triples(0)
                                ' Index 2 of the triple result equals its amount, so "PGR1"
                                ' accumulates the full triple pay.
                                .Item("PGR1").Total += EXTRAS_Triples(2)  ' 17
                                .Item("11").Exento = 0

                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                ' ---------------------------------------------------


                                ' FESTIVO TRABAJADO
                                Dim FESTIVO_TRABAJADO As Double() = SUB_FESTIVO_(mTRABAJADOR, _
                                                                      mPERIODO, _
                                                                      CDbl(mTIEMPoEXTRA.FestivoActual), _
                                                                      0, _
                                                                      nAnteriores, _
                                                                      AcumEx,  _
                                                                      .Item("17").Exento_UMA)

                                ' The holiday helper applies its own per-day cap. The shared
                                ' weekly allowance below limits the exempt part further.
                                .Item("17").Cap1 += mTIEMPoEXTRA.FestivoActual  ' 2.2.4.18
                                .Item("17").Total += FESTIVO_TRABAJADO(0)

                                AcumEx += FESTIVO_TRABAJADO(1)
                                nTemporalEx = FESTIVO_TRABAJADO(1)

                                ' Once the allowance is spent (nTopeExento is 0), neither of the
                                ' first two branches can apply, and the holiday exempt part is
                                ' dropped.
                                If nTemporalEx >= nTopeExento And nTopeExento > 0 Then
                                    .Item("EX17").Total += nTopeExento
                                    .Item("17").Exento += nTopeExento
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    nTopeExento = 0.0#  ' 2.2.4.16
                                Else

                                    ' This branch requires a positive exempt part that fits inside
                                    ' the remaining allowance. Otherwise the inner branch adds
                                    ' zero to the exempt figures and only refreshes Gravado,
                                    ' leaving the holiday amount fully taxable.
                                    If nTemporalEx > 0 And nTopeExento > 0 And nTemporalEx < nTopeExento Then
                                        .Item("EX17").Total += FESTIVO_TRABAJADO(1)
                                        .Item("17").Exento += FESTIVO_TRABAJADO(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                        nTopeExento -= FESTIVO_TRABAJADO(1)
                                        nTopeExento = CDbl(IIf(nTopeExento <= 0, 0, nTopeExento))
                                    Else

                                        If .Item("17").Total <> 0 And nTemporalEx > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        End If

                                    End If
                                End If

                                ' -----------------------------------------------------------------------


                                ' DESCANSO TRABAJADO
                                Dim DESCANSO_01 As Double() = SUB_DESCANSO_(mTRABAJADOR, _
                                                                 mPERIODO, _
                                                                 CDbl(mTIEMPoEXTRA.DescansoActuales), _
                                                                 0, _
                                                                 nAnteriores, _
                                                                 AcumEx,  _
                                                                 .Item("18").Exento_UMA)

                                ' The rest-day helper received nAnteriores, the rounded-up rest
                                ' days, as its multiplier. Example: 1.5 days round to 2, so its
                                ' cap is reference × 5 × 2.
                                .Item("18").Cap1 += mTIEMPoEXTRA.DescansoActuales
                                .Item("18").Total += DESCANSO_01(0)
                                AcumEx += DESCANSO_01(1)
                                nTemporalEx = DESCANSO_01(1)

                                ' This follows the same allowance rule as the holiday block, but
                                ' the exempt part goes to "EX18" and concept "18".
                                If nTemporalEx >= nTopeExento And nTopeExento > 0 Then
                                    .Item("EX18").Total += nTopeExento
                                    .Item("18").Exento += nTopeExento
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    nTopeExento = 0.0#
                                Else
                                    If nTemporalEx > 0 And nTopeExento > 0 And nTemporalEx < nTopeExento Then
                                        .Item("EX18").Total += DESCANSO_01(1)
                                        .Item("18").Exento += DESCANSO_01(1)
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                        nTopeExento -= DESCANSO_01(1)
                                        nTopeExento = CDbl(IIf(nTopeExento <= 0, 0, nTopeExento))
                                    Else
                                        ' Reached only once the week's cap is spent, so the
                                        ' whole amount stays taxable.
                                        If .Item("18").Total <> 0 And nTemporalEx > 0 Then
                                            .Item("EX18").Total += 0
                                            .Item("18").Exento += 0
                                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                            nTopeExento = 0.0#
                                        End If
                                    End If
                                End If


                                ' HORAS EXTRAS CAPTURADAS

                                Dim EXTRAS_FIJAS As Double() = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, _
                                                                              mPERIODO,   _
                                                                              CDbl(mTIEMPoEXTRA.HorasExtra_fijas), _
                                                                              0, _
                                                                              nAnteriores,  _
                                                                              AcumEx, _
                                                                              .Item("10C").Exento_UMA)


                                ' Exempt captured hours are added to "EX10", the same bucket as
                                ' double hours, while their amounts stay in concept "10C".
                                .Item("10C").Cap1 += mTIEMPoEXTRA.HorasExtra_fijas
                                .Item("10C").Total += EXTRAS_FIJAS(0)
                                AcumEx += EXTRAS_FIJAS(1)
                                nTemporalEx = EXTRAS_FIJAS(1)

                                If nTemporalEx >= nTopeExento And nTopeExento > 0 Then
                                    .Item("EX10").Total += nTopeExento
                                    .Item("10C").Exento += nTopeExento
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    nTopeExento = 0.0#
                                Else
                                    If nTemporalEx > 0 And nTopeExento > 0 And nTemporalEx < nTopeExento Then
                                        .Item("EX10").Total += EXTRAS_FIJAS(1)
                                        .Item("10C").Exento += EXTRAS_FIJAS(1)
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                        nTopeExento -= EXTRAS_FIJAS(1)
                                        nTopeExento = CDbl(IIf(nTopeExento <= 0, 0, nTopeExento))
                                    Else
                                        ' Unlike the holiday and rest-day blocks, this test
                                        ' accepts a zero exempt part, so Gravado is refreshed and
                                        ' the allowance cleared even when nothing was exempt.
                                        If .Item("10C").Total <> 0 And nTemporalEx >= 0 Then
                                            .Item("EX10").Total += 0
                                            .Item("10C").Exento += 0
                                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                            nTopeExento = 0.0#
                                        End If
                                    End If
                                End If

                                ' This is updated only inside the priced branch, and it decides
                                ' whether the next entry keeps or clears AcumEx.
                                SemanaActual% = mTIEMPoEXTRA.Semana

                                ' -----------------------------
                            End If
                        Next

                        ' EXEN is added to, not assigned. The three exempt buckets are summed on
                        ' top of whatever EXEN already held, and EX10 already contains both double
                        ' and captured hours.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total
                    End With
                End With
            End With

        Catch ex As Exception
            ' After the message the method ends normally, and the concepts keep every update made
            ' before the failure.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices double overtime at the daily wage / 8 × 2 per hour. MontoAnterior and nExentos are
    ''' not read. The caller uses only indexes 0 and 1, and index 4 stays 0. Example: wage 400 and 5
    ''' hours give 500. At a reference of 100 and a cap of 500, 250 is exempt and 250 taxable. With
    ''' AcumEx 300, 300 + 250 exceeds 500, so the exempt part drops to 200 and index 3 becomes 500.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal Horas As Double, _
                                               ByVal MontoAnterior As Double, _
                                               ByVal nExentos As Integer, _
                                               ByVal AcumEx As Double, _
                                               ByVal ExentoUMA As Boolean) As Double()

        ' An upper bound of 4 gives five elements. When Horas is zero or negative they all stay 0.
        Dim EX As Double() = New Double(4) {0, 0, 0, 0, 0}
        Dim Exentos As Double
        Dim TopeE As Double

        Try
            With mPERIODO
                With mTRABAJADOR

                    If Horas > 0 Then
                        Exentos = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                        ' 2.2.4.19
                        Dim Topes# = CDbl(IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5))
                        ' The cap multiplier is 10 when the period category begins with "Q" and 5
                        ' otherwise. With a reference of 100, that is 1000 or 500.
                        TopeE = Exentos * Topes

                        EX(0) = (.SueldoDiario / 8) * 2 * Horas
                        ' At or below the minimum wage the whole amount is exempt, even above
                        ' TopeE, and index 2 stays 0.
                        If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            EX(1) = EX(0)
                            EX(3) = EX(0)
                        Else
                            ' Above the minimum wage, half the amount is exempt up to TopeE and
                            ' the rest is taxable.
                            If EX(0) / 2 <= TopeE Then
                                EX(1) = EX(0) / 2
                                EX(2) = EX(0) / 2
                                EX(3) = EX(0) / 2
                            Else
                                EX(1) = TopeE
                                EX(2) = EX(0) - TopeE
                                EX(3) = TopeE
                            End If
                        End If

                        ' The exempt part is reduced so that the week's running exempt total does
                        ' not pass TopeE, and it is floored at 0 when AcumEx alone already exceeds
                        ' the cap.
                        If AcumEx + EX(3) > TopeE Then
                            EX(1) = TopeE - AcumEx
                            If EX(1) < 0 Then EX(1) = 0
                            EX(3) = TopeE
                        Else
                            EX(3) = AcumEx + EX(3)
                        End If

                    End If
                End With
            End With

            ' The array is assigned as the result only after every step has finished.
            SUB_HORAS_EXTRAS_DOBLES_P_ = EX

        Catch exc As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & exc.Message)
        End Try

    End Function



    ''' <summary>
    ''' Prices triple overtime at the daily wage / 8 × 3 per hour, with no exempt part. Example:
    ''' wage 400 and 2 hours give 300 in index 0 and index 2, while index 1 stays 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal Horas As Double) As Double()

        Dim EX As Double() = New Double(3) {0, 0, 0, 0}

        Try
            With mTRABAJADOR

                If Horas > 0 Then
                    EX(0) = (.SueldoDiario / 8) * 3 * Horas
                    EX(2) = EX(0)
                    EX(2) = EX(0)
                End If
            End With

            SUB_HORAS_EXTRAS_TRIPLES_01_ = EX

        Catch exc As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & exc.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices a worked holiday at twice the daily wage per day. The cap is reference × 5 × days
    ''' rounded up, and the passed nExentos is replaced. Example: wage 400, 1 day and reference 100
    ''' give 800. Half of that, 400, is within the cap of 500, so 400 is exempt. The AcumEx check
    ''' then works as in the double-hours helper.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal Dias As Double, _
                                   ByVal MontoAnterior As Double, _
                                   ByVal nExentos As Double, _
                                   ByVal AcumEx As Double, _
                                   ByVal ExentoUMA As Boolean) As Double()


        Dim aEX As Double() = New Double(4) {0, 0, 0, 0, 0}
        Dim Exentos As Double
        Dim TopeE As Double

        Try
            With mPERIODO
                With mTRABAJADOR

                    If Dias > 0 Then
                        Exentos = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        ' This is the ceiling of Dias computed with Decimal.Truncate: 1.5 gives 2
                        ' and 2 stays 2.
                        nExentos = CDbl(IIf((Dias - CDbl(Decimal.Truncate(CDec(Dias)))) > 0, Decimal.Truncate(CDec(Dias)) + 1D, Decimal.Truncate(CDec(Dias))))
                        TopeE = Exentos * 5 * nExentos
                        ' ------------------------------------------------------------------
                        ' (IMPORTES) * DIAS
                        aEX(0) = (.SueldoDiario * 2) * Dias
                        If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            aEX(1) = aEX(0)
                            aEX(3) = aEX(0)
                        Else
                            If aEX(0) / 2 <= TopeE Then
                                aEX(1) = aEX(0) / 2
                                aEX(2) = aEX(0) / 2
                                aEX(3) = aEX(0) / 2
                            Else
                                aEX(1) = TopeE
                                aEX(2) = aEX(0) - TopeE
                                aEX(3) = TopeE
                            End If
                        End If

                        ' The exempt part is clipped against this helper's own TopeE, which is not
                        ' the caller's weekly allowance.
                        If AcumEx + aEX(3) > TopeE Then
                            aEX(1) = TopeE - AcumEx
                            If aEX(1) < 0 Then aEX(1) = 0
                            aEX(3) = TopeE
                        Else
                            aEX(3) = AcumEx + aEX(3)
                        End If
                        ' ------------------------------------------------------------------

                    End If
                End With
            End With

            SUB_FESTIVO_ = aEX

        Catch exc As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & exc.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices a worked rest day like the holiday helper, but its cap multiplier comes from the
    ''' caller's nExentos. When nExentos is 0, TopeE is 0, so above the minimum wage the whole
    ''' amount goes to index 2 and nothing is exempt.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal Dias As Double, _
                                   ByVal MontoAnterior As Double, _
                                   ByVal nExentos As Double, _
                                   ByVal AcumEx As Double, _
                                   ByVal ExentoUMA As Boolean) As Double()

        Dim EX As Double() = New Double(4) {0, 0, 0, 0, 0}
        Dim Exentos As Double
        Dim TopeE As Double

        Try
            With mPERIODO
                With mTRABAJADOR

                    If Dias > 0 Then
                        Exentos = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        TopeE = Exentos * 5 * nExentos
                        ' ------------------------------------------------------------------
                        ' (IMPORTES) * DIAS
                        EX(0) = (.SueldoDiario * 2) * Dias
                        If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            EX(1) = EX(0)
                            EX(3) = EX(0)
                        Else
                            If EX(0) / 2 <= TopeE Then
                                EX(1) = EX(0) / 2
                                EX(2) = EX(0) / 2
                                EX(3) = EX(0) / 2
                            Else
                                EX(1) = TopeE
                                EX(2) = EX(0) - TopeE
                                EX(3) = TopeE
                            End If
                        End If

                        ' The AcumEx passed in already includes the week's double hours and
                        ' holiday, so rest days get only what is left of this cap.
                        If AcumEx + EX(3) > TopeE Then
                            EX(1) = TopeE - AcumEx
                            If EX(1) < 0 Then EX(1) = 0
                            EX(3) = TopeE
                        Else
                            EX(3) = AcumEx + EX(3)
                        End If
                        ' ------------------------------------------------------------------
                    End If
                End With
            End With

            SUB_DESCANSO_ = EX

        Catch exc As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & exc.Message)
        End Try

    End Function


    ''' <summary>
    ''' Prices captured overtime at the daily wage / 7 × 2 per hour, with a fixed cap of five
    ''' references. There is no AcumEx adjustment, so index 3 is just this item's exempt part.
    ''' Example: wage 350 and 4 hours give 400, of which 200 is exempt.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal Horas As Double, _
                                           ByVal MontoAnterior As Double, _
                                           ByVal nExentos As Integer, _
                                           ByVal AcumEx As Double, _
                                           ByVal ExentoUMA As Boolean) As Double()

        Dim EX As Double() = New Double(4) {0, 0, 0, 0, 0}
        Dim Exentos As Double
        Dim TopeE As Double

        Try
            With mPERIODO
                With mTRABAJADOR

                    If Horas > 0 Then
                        Exentos = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        TopeE = Exentos * 5

                        EX(0) = (.SueldoDiario / 7) * 2 * Horas

                        If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            EX(1) = EX(0)
                            EX(3) = EX(0)
                        Else
                            If EX(0) / 2 <= TopeE Then
                                EX(1) = EX(0) / 2
                                EX(2) = EX(0) / 2
                                EX(3) = EX(0) / 2
                            Else
                                EX(1) = TopeE
                                EX(2) = EX(0) - TopeE
                                EX(3) = TopeE
                            End If
                        End If

                    End If
                End With
            End With

            SUB_HORAS_EXTRAS_FIJAS_P_ = EX

        Catch exc As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & exc.Message)
        End Try

    End Function



    ''' <summary>
    ''' Recomputes the total only when captured, at the daily wage / 8 × 3 per hour in Cap1.
    ''' Example: wage 400 and Cap1 2 give 300. Otherwise the existing Total is kept. The result is
    ''' always fully taxable.
    ''' </summary>
    Public Function p_11A_HorasTriplesCapturadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("11A").Capturado Then
                        .Item("11A").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11A").Cap1
                    End If


                    .Item("11A").Exento = 0
                    .Item("11A").Gravado = .Item("11A").Total
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_11A_HorasTriplesCapturadas : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' When captured, days in Cap1 take precedence, priced at twice the daily wage; otherwise Cap2
    ''' is taken as a fixed amount, and with neither the total is 0. Example: Cap1 1.5 and wage 400
    ''' give 1200. When not captured, only the Cap1 formula applies. The result is always fully
    ''' taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' 2.2.4.17
                If .Item("15").Capturado Then

                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    ElseIf .Item("15").Cap2 <> 0 Then
                        .Item("15").Total = .Item("15").Cap2
                    Else
                        .Item("15").Total = 0
                    End If

                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If


                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_ : " & ex.Message)
        End Try

    End Function



    ''' <summary>
    ''' When captured, the total is the amount in Cap1; otherwise the existing Total is kept. The
    ''' whole total is taxable.
    ''' </summary>
    Public Function p_15B_Tarjeta_One_Card_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' This follows the same pattern for "15C": Cap1 becomes the total when captured, and
    ''' everything is taxable.
    ''' </summary>
    Public Function p_15C_Beneficios_Sociales_Sindicales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Prices a captured holiday as Cap1 days at twice the daily wage plus the fixed amount in
    ''' Cap2. Half the total is exempt, capped at 5 references for fewer than 2 days and 10 from 2
    ''' days on. Example: wage 400, Cap1 3 and reference 100 give 2400. Half is 1200, which passes
    ''' 1000, so 1000 is exempt and 1400 taxable.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' The reference is the UMA only when AplicaUma is exactly "SI". Any other
                        ' text selects the minimum wage.
                        Dim Exentos As Double = CDbl(IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                        .Item("17").Total = (.Item("17").Cap1 * (mTRABAJADOR.SueldoDiario * 2)) _
                                           + .Item("17").Cap2

                        ' "PGR1" accumulates, so running this twice counts the holiday twice.
                        .Item("PGR1").Total += .Item("17").Total

                        .Item("17").Exento = 0

                        If .Item("17").Cap1 < 2 Then

                            If (.Item("17").Total / 2) > (Exentos * 5) Then
                                .Item("17").Exento = Exentos * 5
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If

                        Else
                            If (.Item("17").Total / 2) > (Exentos * 10) Then
                                .Item("17").Exento = Exentos * 10
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If

                        End If


                        ' EX17 is assigned rather than added, so it replaces whatever
                        ' p_10_HORAS_EXTRAS_ put there. The order in which the two methods run
                        ' decides which value remains.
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
