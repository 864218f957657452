' Computes payroll amounts for overtime, double shifts, worked holidays and worked rest days, and
' splits each amount into an exempt part and a taxable part (Exento/Gravado) on the concepts
' collection. p_10_HORAS_EXTRAS_ first merges the time records into one entry per week. For each
' week it calls the SUB_ helpers, which return a Double array: index 0 is the amount, 1 the exempt
' part, 2 the taxable part and 3 the running exempt total. Inside a week, concepts 10, 17, 18 and
' 10C are processed in that order and draw on one shared exempt cap. Every method catches its own
' exceptions and shows them in a MessageBox instead of rethrowing.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_SOLBENO
    Implements I_FORMULARIO

#Region "Conceptos Nuevos 12/02/2014"

#Region "Conceptos de Nomina"

    ' HORAS EXTRAS FORMULADO
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no time records the function returns Nothing before any concept total is reset or
        ' changed.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        'DECLARACION DE OBJETOS
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS


                        ' Only these three totals are reset. Concepts 17, 18, 10C, EX17 and EX18,
                        ' and every Exento, Gravado and Cap1 field, are accumulated with += below,
                        ' so their results build on whatever values they held before this call.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0

                        ' SumatoriaResultado is the running exempt amount within one week. It is
                        ' passed to the helpers as AcumEx so their own per-call caps take into
                        ' account what the week has already exempted.
                        Dim SumatoriaResultado As Double
                        SumatoriaResultado = 0

                        ' mLista ends up with one merged CLS_TIEMPoEXTRA per week, keyed by the
                        ' week number as text.
                        Dim mLista As New CLS_TIEMPoEXTRA_COLLECTION
                        Dim mCunt As Integer = 0
                        Dim mDosHorasExtras As CLS_TIEMPoEXTRA
                        Dim SemanaCount As Integer = 0

                        ' mCunt counts the raw input records, not the weeks. That count is later
                        ' passed to the helpers as nExentos.
                        For Each mItem As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                            mCunt = mCunt + 1

                            ' A record starts a new weekly entry whenever its Semana differs from
                            ' the previous record's. Records must therefore arrive grouped by
                            ' week: a week that reappears after another week gets a second,
                            ' separate entry.
                            If mItem.Semana <> SemanaCount Then
                                mDosHorasExtras = New CLS_TIEMPoEXTRA
                                mDosHorasExtras.ClaveConcepto = mItem.Semana.ToString
                            Else
                                ' Same week as the previous record, so the entry created earlier
                                ' is fetched by its key and the sums below are added to it.
                                mDosHorasExtras = mLista.Item(mItem.Semana.ToString)
                            End If

                            mDosHorasExtras.DescansoActuales += mItem.DescansoActuales
                            mDosHorasExtras.DescansoAnteriores += mItem.DescansoAnteriores
                            mDosHorasExtras.DescansoTotal += mItem.DescansoTotal
                            mDosHorasExtras.FestivoActual += mItem.FestivoActual
                            mDosHorasExtras.FestivoAnteriores += mItem.FestivoAnteriores
                            mDosHorasExtras.FestivoTotal += mItem.FestivoTotal
                            mDosHorasExtras.HorasExtraActuales += mItem.HorasExtraActuales
                            mDosHorasExtras.HorasExtraAnteriores += mItem.HorasExtraAnteriores
                            mDosHorasExtras.HorasExtraTotales += mItem.HorasExtraTotales
                            mDosHorasExtras.HorasExtra_fijas += mItem.HorasExtra_fijas

                            mDosHorasExtras.ClavePeriodo = mItem.ClavePeriodo

                            mDosHorasExtras.Semana = mItem.Semana

                            ' Add runs for every record, including records whose week entry was
                            ' fetched from mLista rather than newly created.
                            mLista.Add(mDosHorasExtras)

                            SemanaCount = mItem.Semana

                        Next

                        ' SemanaCount is reused here to detect week changes in the second loop.
                        SemanaCount = 0
                        ' The base daily value comes from concept 10's Exento_UMA flag and is used
                        ' for the shared weekly cap. The helpers choose their own base from each
                        ' concept's flag. For example, a UMA of 100 with a "Q" category gives a
                        ' shared cap of 1000.
                        Dim mUMA As Double = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        For Each mItem As CLS_TIEMPoEXTRA In mLista

                            ' The cap multiplier is 10 when the period category starts with "Q"
                            ' and 5 otherwise. Because it is recomputed on each pass, every weekly
                            ' entry starts with a fresh cap.
                            Dim mExentoFijas As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            Dim mTopeTiempoExtras As Double = mUMA * mExentoFijas

                            If mItem.Semana <> SemanaCount Then SumatoriaResultado = 0

                            ' The raw record count becomes nExentos. Only SUB_DESCANSO_ uses it:
                            ' there it multiplies the rest-day cap, so with 3 records and a UMA of
                            ' 100 that cap is 1500.
                            Dim mConteoTotal As Double = mCunt

                            Dim TopeANUALHorasExtras As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                            ' Up to 9 extra hours count as double and the rest as triple. For
                            ' example, HorasExtraActuales = 12 gives 9 double hours and 3 triple
                            ' hours; 6 gives 6 double and 0 triple.
                            Dim limiteMaximoDiario As Integer = 9
                            mItem.HorasExtraDobles += IIf(mItem.HorasExtraActuales >= limiteMaximoDiario, limiteMaximoDiario, mItem.HorasExtraActuales)

                            mItem.HorasExtraTriples += IIf(mItem.HorasExtraActuales >= limiteMaximoDiario, mItem.HorasExtraActuales - limiteMaximoDiario, 0)

                            ' The test reads mDosHorasExtras, the entry last assigned in the
                            ' grouping loop, so one result applies to every week in mLista. When
                            ' it is True, nothing is computed and SemanaCount is not updated.
                            If mDosHorasExtras.IsSemanaTrunca = False Then

                                ' The result is indexed immediately, so if the helper fails and
                                ' returns Nothing, the resulting exception is caught by this
                                ' function's handler and the rest of the calculation is skipped.
                                Dim mHoras_10_P As Double() = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mItem.HorasExtraDobles, 0, mConteoTotal, SumatoriaResultado, .Item("10").Exento_UMA)

                                .Item("10").Cap1 += mItem.HorasExtraDobles
                                .Item("10").Total += mHoras_10_P(0)

                                SumatoriaResultado += mHoras_10_P(3)

                                Dim mTotal As Double = mHoras_10_P(1)

                                ' The exempt part of the double hours is limited by what remains
                                ' of the weekly cap. For example, with a cap of 1000 and an exempt
                                ' part of 450, 450 is exempted and 550 remains for the concepts
                                ' that follow.
                                If mTotal >= mTopeTiempoExtras Then

                                    .Item("EX10").Total += mTopeTiempoExtras
                                    .Item("10").Exento += mTopeTiempoExtras
                                    ' Gravado is recomputed from the cumulative Total and Exento,
                                    ' so after several weeks it reflects every week processed so
                                    ' far.
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                    mTopeTiempoExtras = 0

                                Else

                                    .Item("EX10").Total += mHoras_10_P(1)
                                    .Item("10").Exento += mHoras_10_P(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                    mTopeTiempoExtras -= mHoras_10_P(1)
                                    mTopeTiempoExtras = IIf(mTopeTiempoExtras <= 0, 0, mTopeTiempoExtras)

                                End If

                                ' Triple hours get no cap check: their full amount is left
                                ' taxable.
                                Dim mHoras_11_ As Double() = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mItem.HorasExtraTriples)

                                .Item("11").Cap1 += mItem.HorasExtraTriples
                                .Item("11").Total += mHoras_11_(0)

                                ' Exento is overwritten with 0 rather than accumulated, so concept
                                ' 11 is always entirely taxable here.
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                ' The holiday helper builds its own cap from the day count, while
                                ' the amount actually exempted below is limited by the shared
                                ' weekly cap.
                                Dim mFestivo_17_ As Double() = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mItem.FestivoActual, 0, mConteoTotal, SumatoriaResultado, .Item("17").Exento_UMA)

                                .Item("17").Cap1 += mItem.FestivoActual
                                .Item("17").Total += mFestivo_17_(0)


                                ' Index 3 replaces the running weekly exempt amount instead of
                                ' being added to it, and only when holiday days exist.
                                If mItem.FestivoActual > 0 Then SumatoriaResultado = mFestivo_17_(3)

                                mTotal = mFestivo_17_(1)

                                ' If the holiday exempt part reaches the remaining cap, only the
                                ' remainder is exempted. When the cap is already 0, the branch
                                ' just recomputes Gravado and exempts nothing.
                                If mTotal >= mTopeTiempoExtras Then

                                    If mTopeTiempoExtras > 0 Then

                                        .Item("EX17").Total += mTopeTiempoExtras
                                        .Item("17").Exento += mTopeTiempoExtras
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                        mTopeTiempoExtras = 0

                                    Else

                                        If (.Item("17").Total = 0) = False Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                            mTopeTiempoExtras = 0

                                        End If

                                    End If

                                Else
                                    ' Below the remaining cap, the whole holiday exempt part is
                                    ' exempted and the cap is reduced by it. A zero exempt part
                                    ' leaves the cap unchanged.
                                    If mTotal <> 0 Then
                                        .Item("EX17").Total += mTotal
                                        .Item("17").Exento += mTotal
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                        mTopeTiempoExtras -= mTotal
                                        mTopeTiempoExtras = IIf(mTopeTiempoExtras <= 0, 0, mTopeTiempoExtras)
                                    Else

                                        If (.Item("17").Total = 0) = False And mTotal > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                            mTopeTiempoExtras = 0

                                        End If
                                    End If

                                End If


                                ' The rest-day helper receives the raw record count as its cap
                                ' multiplier, unlike the holiday helper, which derives its
                                ' multiplier from the days.
                                Dim mDescanso_18_ As Double() = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mItem.DescansoActuales, 0, mConteoTotal, SumatoriaResultado, .Item("18").Exento_UMA)

                                .Item("18").Cap1 += mItem.DescansoActuales
                                .Item("18").Total += mDescanso_18_(0)

                                ' Like the holiday step, this replaces the running weekly exempt
                                ' amount only when rest days exist.
                                If mItem.DescansoActuales > 0 Then SumatoriaResultado = mDescanso_18_(3)

                                mTotal = mDescanso_18_(1)

                                ' The rest-day exempt part is limited the same way as the double
                                ' hours, so whatever cap the earlier concepts used up is no longer
                                ' available here.
                                If mTotal >= mTopeTiempoExtras Then
                                    .Item("EX18").Total += mTopeTiempoExtras
                                    .Item("18").Exento += mTopeTiempoExtras
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                    mTopeTiempoExtras = 0
                                Else
                                    .Item("EX18").Total += mDescanso_18_(1)
                                    .Item("18").Exento += mDescanso_18_(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                    mTopeTiempoExtras -= mDescanso_18_(1)
                                    mTopeTiempoExtras = IIf(mTopeTiempoExtras <= 0, 0, mTopeTiempoExtras)
                                End If

                                ' Fixed overtime is exempted into EX10, the same bucket as concept
                                ' 10, but its Exento and Gravado are kept on concept 10C.
                                Dim mHoras_10C_P As Double() = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mItem.HorasExtra_fijas, 0, mConteoTotal, SumatoriaResultado, .Item("10C").Exento_UMA)

                                .Item("10C").Cap1 += mItem.HorasExtra_fijas
                                .Item("10C").Total += mHoras_10C_P(0)


                                ' Index 1 is added because SUB_HORAS_EXTRAS_FIJAS_P_ never fills a
                                ' running total in index 3.
                                SumatoriaResultado += mHoras_10C_P(1)

                                mTotal = mHoras_10C_P(1)


                                ' Exemption for fixed overtime happens only while some weekly cap
                                ' remains. Otherwise the branches below just recompute Gravado or
                                ' zero the cap.
                                If mTotal >= mTopeTiempoExtras And mTopeTiempoExtras > 0 Then
                                    .Item("EX10").Total += mTopeTiempoExtras
                                    .Item("10C").Exento += mTopeTiempoExtras
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                    mTopeTiempoExtras = 0

                                Else

                                    If mTotal > 0 And mTopeTiempoExtras > 0 And mTotal < mTopeTiempoExtras Then

                                        .Item("EX10").Total += mHoras_10C_P(1)
                                        .Item("10C").Exento += mHoras_10C_P(1)
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                        mTopeTiempoExtras -= mHoras_10C_P(1)
                                        mTopeTiempoExtras = IIf(mTopeTiempoExtras <= 0, 0, mTopeTiempoExtras)

                                    Else

                                        If (.Item("10C").Total = 0) = False And mTotal >= 0 Then

                                            .Item("EX10").Total += 0
                                            .Item("10C").Exento += 0
                                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                            mTopeTiempoExtras = 0

                                        End If

                                    End If

                                End If

                                ' SemanaCount changes only after a week has been fully processed,
                                ' so the reset of SumatoriaResultado at the top of the loop
                                ' depends on this assignment.
                                SemanaCount = mItem.Semana

                            End If

                        Next

                        ' The overall exempt total EXEN is increased by the three exempt buckets,
                        ' not reset. Concept 10C's exemption reaches it through EX10.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total
                    End With
                End With
            End With
        Catch Mex As Exception
            ' Any error stops the rest of the calculation and leaves the concepts partly updated.
            ' It is reported only through a message box.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & Mex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns [amount, exempt, taxable, running exempt, unused] for double-paid overtime hours.
    ''' MontoAnterior and nExentos do not affect the result, and zero or negative hours return all
    ''' zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        ' Five slots, indices 0 to 4. Any slot not assigned below stays 0.
        Dim mFORMULADO(4) As Double

        Try
            With mTRABAJADOR
                With mPERIODO

                    If Horas > 0 Then

                        Dim mUMA As Double = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mExentoFijas As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        Dim mTopeTiempoExtras As Double = mUMA * mExentoFijas

                        ' The hourly rate is the daily wage divided by 8, paid double. For
                        ' example, a daily wage of 400 and 9 hours gives 50 × 2 × 9 = 900.
                        mFORMULADO(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas

                        ' When the daily wage is at or below the minimum wage, the whole amount is
                        ' exempt and index 2 stays 0.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                            'INGRESOS MENORES A 1 VSM
                            mFORMULADO(1) = mFORMULADO(0)
                            mFORMULADO(3) = mFORMULADO(0)

                        Else

                            ' Otherwise half the amount is exempt, up to the cap. With 900 and a
                            ' cap of 1000, 450 is exempt and 450 taxable; with 2400, 1000 is
                            ' exempt and 1400 taxable.
                            If (mFORMULADO(0)) / 2 <= mTopeTiempoExtras Then

                                'MENOR MAYORES DE 1 VSM PERO MENOS DE 5
                                mFORMULADO(1) = (mFORMULADO(0)) / 2
                                mFORMULADO(2) = (mFORMULADO(0)) / 2
                                mFORMULADO(3) = (mFORMULADO(0)) / 2

                            Else

                                'MENORES O IGUALES A 5 VSM
                                mFORMULADO(1) = mTopeTiempoExtras
                                mFORMULADO(2) = mFORMULADO(0) - mTopeTiempoExtras
                                mFORMULADO(3) = mTopeTiempoExtras

                            End If

                        End If


                        ' The weekly running exempt is added to this call's exempt. If the sum
                        ' passes the cap, exempt becomes whatever cap is left, never below 0, and
                        ' index 3 is pinned at the cap. For example, with AcumEx 700, exempt 450
                        ' and cap 1000, exempt becomes 300.
                        If AcumEx + mFORMULADO(3) > mTopeTiempoExtras Then
                            mFORMULADO(1) = mTopeTiempoExtras - AcumEx
                            mFORMULADO(1) = IIf(mFORMULADO(1) < 0, 0, mFORMULADO(1))
                            mFORMULADO(3) = mTopeTiempoExtras
                        Else
                            mFORMULADO(3) = AcumEx + mFORMULADO(3)
                        End If


                    End If

                End With
            End With
            ' If an exception occurs, execution reaches End Function without a Return, so the
            ' caller receives Nothing.
            Return mFORMULADO
        Catch mEx As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & mEx.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns a four-slot array for triple-paid hours: index 0 and index 2 both hold the amount,
    ''' and index 1 stays 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim mFORMULADO(3) As Double

        Try
            With mTRABAJADOR

                If Horas > 0 Then
                    ' The hourly rate is the daily wage divided by 8, paid triple. For example, a
                    ' daily wage of 400 and 3 hours gives 50 × 3 × 3 = 450.
                    mFORMULADO(0) = (.SueldoDiario / 8) * 3 * Horas
                    mFORMULADO(2) = mFORMULADO(0)
                    mFORMULADO(2) = mFORMULADO(0)
                End If


            End With
            Return mFORMULADO
        Catch mEx As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & mEx.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same array layout as the double-hours helper, for worked holidays. The nExentos argument is
    ''' replaced by a value derived from Dias.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mFORMULADO(4) As Double

        Try
            With mTRABAJADOR
                With mPERIODO

                    If Dias > 0 Then

                        Dim mUMA As Double = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Dias is rounded up to a whole number of days: 1.5 gives 2, and 2 stays
                        ' 2.
                        nExentos = IIf((Dias - Decimal.Truncate(CDec(Dias))) > 0, Decimal.Add(Decimal.Truncate(CDec(Dias)), 1), Decimal.Truncate(CDec(Dias)))
                        ' The cap is 5 times the base daily value per rounded day. For example, a
                        ' UMA of 100 and 1.5 days gives 5 × 100 × 2 = 1000.
                        Dim mTopeTiempoExtras As Double = mUMA * 5 * nExentos
                        ' Each holiday day is paid at twice the daily wage, with no per-hour
                        ' division.
                        mFORMULADO(0) = mTRABAJADOR.SueldoDiario * 2 * Dias

                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                            'INGRESOS MENORES A 1 VSM
                            mFORMULADO(1) = mFORMULADO(0)
                            mFORMULADO(3) = mFORMULADO(0)

                        Else

                            ' Same split as for double hours: half is exempt up to the per-day
                            ' cap, and the excess is taxable.
                            If (mFORMULADO(0)) / 2 <= mTopeTiempoExtras Then

                                'MENOR MAYORES DE 1 VSM PERO MENOS DE 5
                                mFORMULADO(1) = (mFORMULADO(0)) / 2
                                mFORMULADO(2) = (mFORMULADO(0)) / 2
                                mFORMULADO(3) = (mFORMULADO(0)) / 2

                            Else

                                'MENORES O IGUALES A 5 VSM
                                mFORMULADO(1) = mTopeTiempoExtras
                                mFORMULADO(2) = mFORMULADO(0) - mTopeTiempoExtras
                                mFORMULADO(3) = mTopeTiempoExtras
                            End If

                        End If

                        ' The running weekly exempt is limited by this helper's own day-based cap,
                        ' not by the caller's shared cap.
                        If AcumEx + mFORMULADO(3) > mTopeTiempoExtras Then
                            mFORMULADO(1) = mTopeTiempoExtras - AcumEx
                            mFORMULADO(1) = IIf(mFORMULADO(1) < 0, 0, mFORMULADO(1))
                            mFORMULADO(3) = mTopeTiempoExtras
                        Else
                            mFORMULADO(3) = AcumEx + mFORMULADO(3)
                        End If

                    End If

                End With
            End With
            Return mFORMULADO
        Catch mEx As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & mEx.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as SUB_FESTIVO_ for worked rest days, except that nExentos is used exactly as passed.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mFORMULADO(4) As Double

        Try
            With mTRABAJADOR
                With mPERIODO

                    If Dias > 0 Then
                        Dim mUMA As Double = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' If nExentos is 0, the cap is 0. Then, above the minimum wage, the whole
                        ' amount falls into the taxable branch, and the exempt slot is clamped to
                        ' 0 at most.
                        Dim mTopeTiempoExtras As Double = mUMA * 5 * nExentos
                        ' Each rest day is paid at twice the daily wage.
                        mFORMULADO(0) = mTRABAJADOR.SueldoDiario * 2 * Dias

                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                            'INGRESOS MENORES A 1 VSM
                            mFORMULADO(1) = mFORMULADO(0)
                            mFORMULADO(3) = mFORMULADO(0)

                        Else

                            If (mFORMULADO(0)) / 2 <= mTopeTiempoExtras Then

                                'MENOR MAYORES DE 1 VSM PERO MENOS DE 5
                                mFORMULADO(1) = (mFORMULADO(0)) / 2
                                mFORMULADO(2) = (mFORMULADO(0)) / 2
                                mFORMULADO(3) = (mFORMULADO(0)) / 2

                            Else

                                'MENORES O IGUALES A 5 VSM
                                mFORMULADO(1) = mTopeTiempoExtras
                                mFORMULADO(2) = mFORMULADO(0) - mTopeTiempoExtras
                                mFORMULADO(3) = mTopeTiempoExtras
                            End If
                        End If

                        ' The clamp works as in the other helpers: exempt is limited to what is
                        ' left of the cap after AcumEx.
                        If AcumEx + mFORMULADO(3) > mTopeTiempoExtras Then
                            mFORMULADO(1) = mTopeTiempoExtras - AcumEx
                            mFORMULADO(1) = IIf(mFORMULADO(1) < 0, 0, mFORMULADO(1))
                            mFORMULADO(3) = mTopeTiempoExtras
                        Else
                            mFORMULADO(3) = AcumEx + mFORMULADO(3)
                        End If

                    End If

                End With
            End With
            Return mFORMULADO
        Catch mEx As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & mEx.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same layout for fixed overtime, but it has no AcumEx step, so index 3 holds only this call's
    ''' exempt and never a running total.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mFORMULADO(4) As Double

        Try
            With mTRABAJADOR
                With mPERIODO

                    If Horas > 0 Then


                        Dim mUMA As Double = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mExentoFijas As Integer = 5
                        ' The cap is always 5 times the base, whatever the period category.
                        Dim mTopeTiempoExtras As Double = mUMA * mExentoFijas

                        ' The daily wage is divided by 7 here instead of 8 before doubling. For
                        ' example, a daily wage of 700 and 2 units gives 100 × 2 × 2 = 400.
                        mFORMULADO(0) = ((mTRABAJADOR.SueldoDiario / 7) * 2 * Horas)

                        ' At or below the minimum wage the whole amount is exempt. Otherwise half
                        ' is exempt up to the cap.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                            'INGRESOS MENORES A 1 VSM
                            mFORMULADO(1) = mFORMULADO(0)
                            mFORMULADO(3) = mFORMULADO(0)

                        Else
                            If (mFORMULADO(0)) / 2 <= mTopeTiempoExtras Then

                                'MENOR MAYORES DE 1 VSM PERO MENOS DE 5
                                mFORMULADO(1) = (mFORMULADO(0)) / 2
                                mFORMULADO(2) = (mFORMULADO(0)) / 2
                                mFORMULADO(3) = (mFORMULADO(0)) / 2

                            Else

                                'MENORES O IGUALES A 5 VSM
                                mFORMULADO(1) = mTopeTiempoExtras
                                mFORMULADO(2) = mFORMULADO(0) - mTopeTiempoExtras
                                mFORMULADO(3) = mTopeTiempoExtras
                            End If
                        End If
                    End If

                End With
            End With
            Return mFORMULADO
        Catch mEx As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & mEx.Message)
        End Try
    End Function

    ' TURNOS DOBLES FORMULADO
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' For a captured concept, Cap1 is taken as a number of shifts paid at double the
                ' daily wage. Cap2 is used as a direct amount only when Cap1 is 0, and if both are
                ' 0 the total is 0.
                If .Item("15").Capturado = True Then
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
                    ' When not captured, the total still comes from Cap1, so a Cap1 of 0 gives a
                    ' total of 0.
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                ' Double shifts are always entirely taxable.
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With

        Catch Mex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_ : " & Mex.Message)
        End Try

    End Function

    ' FESTIVO TRABAJADO FORMULADO
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    Dim mUMA As Double

                    ' Here the base is chosen by the text flag AplicaUma equal to "SI", not by the
                    ' Boolean Exento_UMA flag used in p_10_HORAS_EXTRAS_.
                    mUMA = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Cap1 days at double the daily wage plus Cap2 as an extra amount. This
                    ' overwrites any total for concept 17 built up by p_10_HORAS_EXTRAS_.
                    .Item("17").Total = (.Item("17").Cap1 * ((mTRABAJADOR.SueldoDiario) * 2)) + .Item("17").Cap2

                    ' PGR1 accumulates, so calling this function twice adds the holiday total to
                    ' PGR1 twice.
                    .Item("PGR1").Total += .Item("17").Total

                    ' Half the total is exempt. It is capped at 5 times the base when Cap1 is
                    ' below 2, and at 10 times otherwise. For example, Cap1 = 1, a daily wage of
                    ' 300 and a UMA of 100 give a total of 600, so half is 300, under the cap of
                    ' 500, and all 300 is exempt.
                    .Item("17").Exento = 0

                    'SI CAPTURO MENOS DE DOS HORAS CALCULA MITAD DE HORA EXENTA APLICA HASTA 5 VSM
                    'SI CAPTURO DOS HORAS O MAS APLICA HASTA 10 VSM

                    If .Item("17").Cap1 < 2 Then
                        'APLICA EXENTO HASTA 5 VSM
                        If .Item("17").Total / 2 > (mUMA * 5) Then
                            .Item("17").Exento = (mUMA * 5)
                        Else
                            .Item("17").Exento = (.Item("17").Total / 2)
                        End If
                    Else
                        'APLICA EXENTO HASTA 10 VSM
                        If .Item("17").Total / 2 > (mUMA * 10) Then
                            .Item("17").Exento = (mUMA * 10)
                        Else
                            .Item("17").Exento = (.Item("17").Total / 2)
                        End If

                    End If


                    ' EX17 is assigned, not accumulated, so it replaces any exempt amount that
                    ' p_10_HORAS_EXTRAS_ added to it.
                    .Item("EX17").Total = .Item("17").Exento

                    ' Gravado is whatever remains of the total after the exempt half, or after the
                    ' capped part when the cap applies.
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                End With
            End With

        Catch Mex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & Mex.Message)
        End Try

    End Function

    ' DESCANSO TRABAJADO FORMULADO
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    Dim mUMA As Double

                    ' The base is chosen by the AplicaUma text flag, as in p_17_FESTIVOTRABAJADO_.
                    mUMA = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' When the concept is not captured, Total is left untouched, so the exempt
                    ' split below applies to whatever total the concept already held, such as one
                    ' accumulated by p_10_HORAS_EXTRAS_.
                    If .Item("18").Capturado = True Then
                        If .Item("18").Cap1 <> 0 Then
                            .Item("18").Total = (.Item("18").Cap1 * ((mTRABAJADOR.SueldoDiario) * 2))
                        Else
                            If .Item("18").Cap2 <> 0 Then
                                .Item("18").Total = .Item("18").Cap2
                            Else
                                .Item("18").Total = 0
                            End If
                        End If
                    End If

                    ' The same half-exempt rule follows: capped at 5 times the base below 2 in
                    ' Cap1, and at 10 times otherwise. With Cap2 as a direct amount and Cap1 at 0,
                    ' the 5-times cap applies.
                    .Item("18").Exento = 0

                    'SI CAPTURO MENOS DE DOS HORAS CALCULA MITAD DE HORA EXENTA APLICA HASTA 5 VSM
                    'SI CAPTURO DOS HORAS O MAS APLICA HASTA 10 VSM

                    If .Item("18").Cap1 < 2 Then
                        'APLICA EXENTO HASTA 5 VSM
                        If .Item("18").Total / 2 > (mUMA * 5) Then
                            .Item("18").Exento = (mUMA * 5)
                        Else
                            .Item("18").Exento = (.Item("18").Total / 2)
                        End If
                    Else
                        'APLICA EXENTO HASTA 10 VSM
                        If .Item("18").Total / 2 > (mUMA * 10) Then
                            .Item("18").Exento = (mUMA * 10)
                        Else
                            .Item("18").Exento = (.Item("18").Total / 2)
                        End If

                    End If


                    ' Assigned, not accumulated, so any earlier EX18 value is replaced by this
                    ' concept's exempt amount.
                    .Item("EX18").Total = .Item("18").Exento

                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                End With
            End With

        Catch Mex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & Mex.Message)
        End Try

    End Function

#End Region

#End Region

End Class
