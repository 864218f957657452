' Computes individual payroll concepts for one worker and one period by reading and writing
' entries of the concept collection by key, setting each entry's Total, Exento and Gravado.
' Running totals are kept in the aggregate entries PGR1 and PGR2, and the overtime method also
' feeds EXEN. When a concept is flagged as Capturado, its captured Cap1 value takes the place of
' the computed amount. The overtime method groups time-extra records by week and splits the hours
' into doubles and triples. It then calls private helpers that return pay, exempt part, taxed part
' and a running exempt amount, and the exempt allowances come from GetSalarioMinimo_. Every method
' catches its own exceptions and shows them in a message box, so a failure leaves the collection
' partly updated and the caller goes on.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.Odbc
Imports System.Windows.Forms
Imports LORVAVEX.BASEDATOS
Partial Public Class CLS_RENBERO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Pending days: sets DPEND to a day count and concept 05 to those days times SueldoDiario,
    ''' adds 05 to PGR1, and leaves 05 fully taxed.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' DPEND is zeroed first, so when no branch below applies, its Total ends at 0.
                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado Then
                    'Solo se toman los dias de vacaciones capturados en las
                    'incidencias de nomina
                    If Not CBool(.Item("DPEND").Cap1 = 0) Then
                        ' A captured value of 0 is ignored, so only a nonzero Cap1 sets the days.
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        ' For example, 3 captured days with a SueldoDiario of 250 make 05 total
                        ' 750.
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' The computed path is skipped entirely when the trimmed payroll type is "6".
                    If Not mPERIODO.TipoNomina.ToString.Trim = "6" Then
                        ' Days are computed only when the worker had no perceptions in the
                        ' previous period and the last movement is "A" or "R".
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' The movement date must fall inside the previous period. The day
                                ' count then runs from that date to the start of the current
                                ' period, so a movement on the 10th and a period start on the 16th
                                ' give 6 days.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                ' A movement dated after the period start would give a negative
                                ' count, so the count is clamped to 0.
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If
                End If
                ' Concept 05 is not reset in this method, so when neither branch assigns it,
                ' whatever Total it already held is what gets added to PGR1.
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            ' The exception is only displayed, and any assignments made before it stay in the
            ' collection.
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 06 takes its captured Cap1 when captured and is treated as fully exempt. Unlike the
    ''' neighbouring concepts, it is not added to PGR1.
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
    ''' Concept 07 takes its captured Cap1 when captured, is added to PGR1 and is fully taxed. An
    ''' uncaptured 07 keeps and adds its existing Total.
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
    ''' Same pattern as concept 07, applied to concept 08.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Concept 08A is either the captured Cap1 or 16 times the zone minimum wage minus the total of
    ''' concept 31. It is added to PGR2 rather than PGR1 and is fully taxed.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mSUELDO_MINIMO_ As Double = 0
            Dim mSalarioMinimo As Double = 0


            With mCONCEPTOS
                ' Reset first, so an uncaptured 08A stays 0 when concept 31 is zero.
                .Item("08A").Total = 0
                mTRABAJADOR.LoadKardexBasico()
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    mSUELDO_MINIMO_ = gPARAMS02.SalarioMinimoZona
                    ' For example, a zone minimum of 100 gives 1600.
                    mSalarioMinimo = mSUELDO_MINIMO_ * 16

                    ' Reads whatever Total concept 31 holds at this moment, so concept 31 has to
                    ' be calculated before this method for the amount to reflect the current
                    ' period.
                    If .Item("31").Total <> 0 Then
                        ' With 31 at 1200 and the base at 1600, 08A is 400. No lower bound is
                        ' applied, so a 31 total above the base yields a negative amount.
                        .Item("08A").Total = mSalarioMinimo - .Item("31").Total
                    End If

                End If

                ' The amount goes into PGR2 on every path, including 0.
                .Item("PGR2").Total = .Item("PGR2").Total + .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Overtime: merges time-extra records by week, splits weekly hours into doubles and triples,
    ''' and pays doubles (10), triples (11), holidays (17), rest days (18) and fixed hours (10C).
    ''' Within a week it deducts each exempt part from one allowance, then adds EX10, EX17 and EX18
    ''' into EXEN.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no time-extra collection, nothing is reset or added.
        If mCONCEPTOSHrs Is Nothing Then : Exit Function : End If
        Try
            Dim mExentos As Integer
            Dim mExentosP As Integer
            Dim mSemana As Integer
            Dim mHorasSemana As CLS_TIEMPoEXTRA

            Dim mRESULTADO As Double
            Dim mACUMULADO As Double
            Dim mACUMULADO_EXEN As Double

            Dim mSALARIO_MINIMO As Double
            Dim mREPARTO As Double

            Dim mDP() As Double = Nothing
            Dim mFT() As Double = Nothing
            Dim mDS() As Double = Nothing
            Dim mAnteriores As Double
            Dim mActuales As Double
            Dim mMONTO_EXEN As Double
            Dim mFACTOR As Integer
            Dim mFACTORp As Integer
            Dim mTopeExentosActuales As Double

            With mPERIODO
                With mCONCEPTOS



                    ' Only 10, EX10 and 11 are zeroed here. The 17, 18, 10C, EX17, EX18 entries
                    ' and the Cap1 counters keep their prior values and are added onto.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0

                    mACUMULADO = 0

                    ' mPRIMAS_COLL holds one merged record per week, keyed by the week number as a
                    ' string.
                    Dim mPRIMAS_COLL As New CLS_TIEMPoEXTRA_COLLECTION

                    Dim mInd As Integer = 0
                    Dim mHRS As CLS_TIEMPoEXTRA


                    'Cargando los conceptos de tiempo extra por trabajador...

                    Dim mEXTRA_ As CLS_TIEMPoEXTRA
                    ' mInd ends as the number of raw records, not the number of weeks.
                    For Each mEXTRA_ In mCONCEPTOSHrs
                        mInd += 1
                        ' Only consecutive records with the same Semana are merged, so the input
                        ' must be ordered by week for every week to be merged into one record.
                        If mEXTRA_.Semana <> mSemana Then
                            mHRS = New CLS_TIEMPoEXTRA
                            mHRS.ClaveConcepto = mEXTRA_.Semana.ToString
                        Else
                            mHRS = mPRIMAS_COLL(mEXTRA_.Semana.ToString)
                        End If
                        With mHRS
                            .DescansoActuales += mEXTRA_.DescansoActuales
                            .DescansoAnteriores += mEXTRA_.DescansoAnteriores
                            .DescansoTotal += mEXTRA_.DescansoTotal

                            .FestivoActual += mEXTRA_.FestivoActual
                            .FestivoAnteriores += mEXTRA_.FestivoAnteriores
                            .FestivoTotal += mEXTRA_.FestivoTotal

                            .HorasExtraActuales += mEXTRA_.HorasExtraActuales
                            .HorasExtraAnteriores += mEXTRA_.HorasExtraAnteriores
                            .HorasExtraTotales += mEXTRA_.HorasExtraTotales
                            .HorasExtra_fijas = .HorasExtra_fijas + mEXTRA_.HorasExtra_fijas
                            .ClavePeriodo = mEXTRA_.ClavePeriodo
                            .Semana = mEXTRA_.Semana
                        End With
                        mPRIMAS_COLL.Add(mHRS)
                        mSemana = mEXTRA_.Semana
                    Next

                    mSemana = 0

                    ' The minimum wage is fetched once and used for the weekly exempt allowance in
                    ' every iteration.
                    mSALARIO_MINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)


                    Dim Horas_ As Double
                    Dim mPAGO As Double
                    Dim mExtraAntesTopes As Double


                    ' Second pass: each merged week is paid in a fixed order (doubles, triples,
                    ' holiday, rest day, fixed hours), and the shared exempt allowance is consumed
                    ' in that order.
                    For Each mEXTRA_ In mPRIMAS_COLL
                        ' The allowance is rebuilt for every week: 5 times the minimum wage, or 10
                        ' times when the period category starts with "Q". A minimum of 200 gives
                        ' 1000 or 2000.
                        mFACTOR = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        mTopeExentosActuales = mSALARIO_MINIMO * mFACTOR

                        ' The running exempt accumulator restarts when the week changes. mSemana
                        ' is only updated at the end of the processed block.
                        If mEXTRA_.Semana <> mSemana Then mACUMULADO = 0

                        ' Horas_ carries the raw record count into the helpers. Of them, only the
                        ' rest-day helper uses it, as a multiplier of its cap.
                        Horas_ = mInd
                        mFACTORp = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                        ' Up to 9 hours are doubles (18 for "Q" categories), and the rest are
                        ' triples. For example, 12 hours in a weekly period give 9 doubles and 3
                        ' triples.
                        mEXTRA_.HorasExtraDobles += IIf(mEXTRA_.HorasExtraActuales >= mFACTORp, mFACTORp, mEXTRA_.HorasExtraActuales)
                        mEXTRA_.HorasExtraTriples += IIf(mEXTRA_.HorasExtraActuales >= mFACTORp, mEXTRA_.HorasExtraActuales - mFACTORp, 0)

                        If Not mHRS.IsSemanaTrunca Then

                            ' Helper arrays hold: (0) pay, (1) exempt part, (2) taxed part, (3)
                            ' running exempt amount starting from the AcumEx passed in.
                            mDP = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mEXTRA_.HorasExtraDobles, 0, Horas_, mACUMULADO)


                            .Item("10").Cap1 += mEXTRA_.HorasExtraDobles
                            .Item("10").Total += mDP(0)
                            mACUMULADO += mDP(3)
                            mRESULTADO = mDP(1)
                            ' When the exempt part reaches the remaining allowance, only the
                            ' allowance is booked as exempt and the allowance is used up.
                            ' Otherwise the exempt part is booked and deducted, floored at 0.
                            If mRESULTADO >= mTopeExentosActuales Then
                                .Item("EX10").Total += mTopeExentosActuales
                                .Item("PGR1").Total += mDP(2)
                                .Item("10").Exento += mTopeExentosActuales
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                mTopeExentosActuales = 0
                            Else
                                .Item("EX10").Total += mDP(1)
                                .Item("PGR1").Total += mDP(2)
                                .Item("10").Exento += mDP(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                mTopeExentosActuales -= mDP(1)
                                mTopeExentosActuales = IIf(mTopeExentosActuales <= 0, 0, mTopeExentosActuales)
                            End If

                            ' Triple hours are fully taxed, so their Exento is forced to 0 and the
                            ' whole pay goes to PGR1.
                            mFT = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mEXTRA_.HorasExtraTriples)


                            .Item("11").Cap1 += mEXTRA_.HorasExtraTriples
                            .Item("11").Total += mFT(0)
                            .Item("PGR1").Total += mFT(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                            ' The holiday pay uses the same allowance left over after doubles, so
                            ' higher double-hour exemptions leave less for holidays.
                            mDS = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mEXTRA_.FestivoActual, 0, Horas_, mACUMULADO)


                            .Item("17").Cap1 += mEXTRA_.FestivoActual
                            .Item("17").Total += mDS(0)
                            .Item("PGR1").Total += mDS(2)

                            mACUMULADO += mDS(3)

                            mRESULTADO = mDS(1)

                            ' When the allowance is exhausted but holiday pay and an exempt part
                            ' exist, a token 0.01 is booked as exempt instead of nothing.
                            If mRESULTADO >= mTopeExentosActuales Then
                                If mTopeExentosActuales > 0 Then
                                    .Item("EX17").Total = .Item("EX17").Total + mTopeExentosActuales
                                    .Item("17").Exento += mTopeExentosActuales
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    mTopeExentosActuales = 0
                                Else
                                    If .Item("17").Total <> 0 And mRESULTADO > 0 Then
                                        .Item("EX17").Total = .Item("EX17").Total + 0.01
                                        .Item("17").Exento += 0.01
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        mTopeExentosActuales = 0
                                    End If
                                End If
                            Else
                                If mRESULTADO <> 0 Then
                                    .Item("EX17").Total = .Item("EX17").Total + mRESULTADO
                                    .Item("17").Exento += mRESULTADO
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    mTopeExentosActuales -= mRESULTADO
                                    mTopeExentosActuales = IIf(mTopeExentosActuales <= 0, 0, mTopeExentosActuales)
                                Else
                                    If .Item("17").Total <> 0 And mRESULTADO > 0 Then
                                        .Item("EX17").Total = .Item("EX17").Total + 0.01
                                        .Item("17").Exento += 0.01
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        mTopeExentosActuales = 0
                                    End If
                                End If
                            End If

                            ' Rest-day pay draws on whatever allowance remains after doubles and
                            ' holidays.
                            mDS = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mEXTRA_.DescansoActuales, 0, Horas_, mACUMULADO)


                            .Item("18").Cap1 += mEXTRA_.DescansoActuales
                            .Item("18").Total += mDS(0)

                            mACUMULADO += mDS(3)

                            mRESULTADO = mDS(1)

                            ' In this branch, the rest-day taxed part is not added to PGR1. Only
                            ' the Else branch adds mDS(2) to PGR1.
                            If mRESULTADO >= mTopeExentosActuales Then
                                .Item("EX18").Total = .Item("EX18").Total + mTopeExentosActuales
                                .Item("18").Exento += mTopeExentosActuales
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                mTopeExentosActuales = 0
                            Else
                                .Item("EX18").Total = .Item("EX18").Total + mDS(1)
                                .Item("PGR1").Total = .Item("PGR1").Total + mDS(2)
                                .Item("18").Exento = .Item("18").Exento + mDS(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                mTopeExentosActuales = mTopeExentosActuales - mDS(1)
                                mTopeExentosActuales = IIf(mTopeExentosActuales <= 0, 0, mTopeExentosActuales)
                            End If
                            ' Fixed hours are not limited by the weekly allowance, and their
                            ' exempt part is added to EX10 together with the doubles.
                            mDP = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mEXTRA_.HorasExtra_fijas, 0, Horas_, mACUMULADO)

                            .Item("10C").Cap1 = .Item("10C").Cap1 + mEXTRA_.HorasExtra_fijas
                            .Item("10C").Total = .Item("10C").Total + mDP(0)
                            .Item("EX10").Total = .Item("EX10").Total + mDP(1)
                            .Item("PGR1").Total = .Item("PGR1").Total + mDP(2)


                            .Item("10C").Exento += mDP(1)
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                            mACUMULADO += mDP(3)
                            ' Recording the week here lets the next iteration keep the accumulator
                            ' when it belongs to the same week.
                            mSemana = mEXTRA_.Semana
                        End If

                    Next
                    ' EXEN receives the full EX10, EX17 and EX18 totals, including any amounts
                    ' they held before this call.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Triple-hour pay: an hourly rate of SueldoDiario/8 times 3 per hour, placed in (0) and (2).
    ''' The exempt slots stay 0, and zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim ArrByte(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    ' For example, a daily wage of 400 and 3 hours give 50 × 3 × 3 = 450.
                    ArrByte(0) = (.SueldoDiario / 8) * 3 * Horas
                    ArrByte(2) = ArrByte(0)
                    ArrByte(2) = ArrByte(0)
                End If
            End With
            ' When an exception is caught, the function returns Nothing, and the caller's indexing
            ' then fails inside its own Try.
            Return ArrByte
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double-hour pay at twice the SueldoDiario/8 hourly rate. Half is exempt up to 5 (or 10 for
    ''' "Q") times the minimum wage, fully exempt at or below the minimum wage, and then capped
    ''' against AcumEx.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal Horas As Double _
                                          , ByVal MontoAnterior As Double _
                                          , ByVal nExentos As Integer _
                                          , ByVal AcumEx As Double) As Double()

        Dim ArrByte(4) As Double
        Dim mSALARIO_MINIMO As Double
        Dim mTopeEx As Double
        Dim mFACTOR As Double


        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        mSALARIO_MINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        mFACTOR = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        mTopeEx = mSALARIO_MINIMO * mFACTOR
                        ' For example, a daily wage of 400 and 9 hours give 50 × 2 × 9 = 900.
                        ArrByte(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas

                        ' At or below the minimum wage, the whole pay is exempt and the taxed slot
                        ' stays 0.
                        If mTRABAJADOR.SueldoDiario <= mSALARIO_MINIMO Then
                            ArrByte(1) = ArrByte(0)
                            ArrByte(3) = ArrByte(0)
                        Else
                            ' Above it, half the pay is exempt unless that half exceeds the cap,
                            ' in which case the cap is exempt and the rest taxed.
                            If ArrByte(0) / 2 <= mTopeEx Then
                                ArrByte(1) = ArrByte(0) / 2
                                ArrByte(2) = ArrByte(0) / 2
                                ArrByte(3) = ArrByte(0) / 2
                            Else
                                ArrByte(1) = mTopeEx
                                ArrByte(2) = ArrByte(0) - mTopeEx
                                ArrByte(3) = mTopeEx
                            End If
                        End If
                        ' With a cap of 1000 and AcumEx of 700, an exempt half of 450 would pass
                        ' the cap. All 900 moves to taxed, exempt becomes 300, taxed becomes 600,
                        ' and slot 3 is set to the cap.
                        If AcumEx + ArrByte(3) > mTopeEx Then
                            ArrByte(2) += ArrByte(1)
                            ArrByte(1) = mTopeEx - AcumEx
                            If ArrByte(1) < 0 Then ArrByte(1) = 0
                            ArrByte(2) -= ArrByte(1)
                            ArrByte(3) = mTopeEx
                        Else
                            ArrByte(3) = AcumEx + ArrByte(3)
                        End If
                    End If

                End With
            End With
            Return ArrByte
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed-hour pay, using the same split and capping as doubles but with a daily wage divided by
    ''' 7.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal Horas As Double _
                                          , ByVal MontoAnterior As Double _
                                          , ByVal nExentos As Integer _
                                          , ByVal AcumEx As Double) As Double()

        Dim ArrByte(4) As Double
        Dim mSALARIO_MINIMO As Double
        Dim mTopeEx As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        mSALARIO_MINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' The cap is always 5 times the minimum wage here, whatever the period
                        ' category.
                        mTopeEx = mSALARIO_MINIMO * 5
                        ' For example, a daily wage of 350 and 4 hours give 50 × 2 × 4 = 400.
                        ArrByte(0) = (mTRABAJADOR.SueldoDiario / 7) * 2 * Horas
                        If mTRABAJADOR.SueldoDiario <= mSALARIO_MINIMO Then
                            ArrByte(1) = ArrByte(0)
                            ArrByte(3) = ArrByte(0)
                        Else
                            If ArrByte(0) / 2 <= mTopeEx Then
                                ArrByte(1) = ArrByte(0) / 2
                                ArrByte(2) = ArrByte(0) / 2
                                ArrByte(3) = ArrByte(0) / 2
                            Else
                                ArrByte(1) = mTopeEx
                                ArrByte(2) = ArrByte(0) - mTopeEx
                                ArrByte(3) = mTopeEx
                            End If
                        End If
                        ' Exceeding the cap moves all exempt pay to taxed and then takes back only
                        ' what is left under the cap, floored at 0.
                        If AcumEx + ArrByte(3) > mTopeEx Then
                            ArrByte(2) += ArrByte(1)
                            ArrByte(1) = mTopeEx - AcumEx
                            If ArrByte(1) < 0 Then
                                ArrByte(1) = 0
                            End If
                            ArrByte(2) -= ArrByte(1)
                            ArrByte(3) = mTopeEx
                        Else
                            ArrByte(3) = AcumEx + ArrByte(3)
                        End If
                    End If

                End With
            End With
            Return ArrByte
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest-day pay at twice the daily wage per day. The exempt cap is 5 times the minimum wage
    ''' times nExentos, which the caller passes as the raw record count.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal Dias As Double _
                                      , ByVal MontoAnterior As Double _
                                      , ByVal nExentos As Double _
                                      , ByVal AcumEx As Double) As Double()

        Dim ArrByte(4) As Double
        Dim mSALARIO_MINIMO As Double
        Dim mTopeEx As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        mSALARIO_MINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' With a minimum of 200 and nExentos of 2, the cap is 2000. An nExentos of
                        ' 0 makes the cap 0, so any pay above the minimum wage is fully taxed.
                        mTopeEx = mSALARIO_MINIMO * 5 * nExentos
                        ' For example, 1 day at a daily wage of 400 gives 800 of pay, with 400
                        ' exempt under the half rule.
                        ArrByte(0) = mTRABAJADOR.SueldoDiario * 2 * Dias

                        If mTRABAJADOR.SueldoDiario <= mSALARIO_MINIMO Then
                            ArrByte(1) = ArrByte(0)
                            ArrByte(3) = ArrByte(0)
                        Else
                            If ArrByte(0) / 2 <= mTopeEx Then
                                ArrByte(1) = ArrByte(0) / 2
                                ArrByte(2) = ArrByte(0) / 2
                                ArrByte(3) = ArrByte(0) / 2
                            Else
                                ArrByte(1) = mTopeEx
                                ArrByte(2) = ArrByte(0) - mTopeEx
                                ArrByte(3) = mTopeEx
                            End If
                        End If

                        ' Here only the exempt slot is reduced when capping, and the taxed slot
                        ' (2) keeps the value set above.
                        If AcumEx + ArrByte(3) > mTopeEx Then
                            ArrByte(1) = mTopeEx - AcumEx
                            If ArrByte(1) < 0 Then
                                ArrByte(1) = 0
                            End If
                            ArrByte(3) = mTopeEx
                        Else
                            ArrByte(3) = AcumEx + ArrByte(3)
                        End If
                    End If
                End With
            End With
            Return ArrByte
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holiday pay at twice the daily wage per day. The exempt cap is 5 times the minimum wage for
    ''' each started day, and the nExentos argument is replaced.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal Dias As Double _
                                      , ByVal MontoAnterior As Double _
                                      , ByVal nExentos As Double _
                                      , ByVal AcumEx As Double) As Double()

        Dim ArrByte(4) As Double
        Dim mSALARIO_MINIMO As Double
        Dim mTopeEx As Double


        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        mSALARIO_MINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Partial days round up: 1.5 days gives 2, and 2.0 days stays 2. With a
                        ' minimum of 200, that is a cap of 2000.
                        nExentos = IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                        mTopeEx = mSALARIO_MINIMO * 5 * nExentos
                        ArrByte(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        If mTRABAJADOR.SueldoDiario <= mSALARIO_MINIMO Then
                            ArrByte(1) = ArrByte(0)
                            ArrByte(3) = ArrByte(0)
                        Else
                            If ArrByte(0) / 2 <= mTopeEx Then
                                ArrByte(1) = ArrByte(0) / 2
                                ArrByte(2) = ArrByte(0) / 2
                                ArrByte(3) = ArrByte(0) / 2
                            Else
                                ArrByte(1) = mTopeEx
                                ArrByte(2) = ArrByte(0) - mTopeEx
                                ArrByte(3) = mTopeEx
                            End If
                        End If

                        ' As in the rest-day helper, capping lowers only the exempt slot and
                        ' leaves the taxed slot unchanged.
                        If AcumEx + ArrByte(3) > mTopeEx Then
                            ArrByte(1) = mTopeEx - AcumEx
                            If ArrByte(1) < 0 Then
                                ArrByte(1) = 0
                            End If
                            ArrByte(3) = mTopeEx
                        Else
                            ArrByte(3) = AcumEx + ArrByte(3)
                        End If
                    End If
                End With
            End With
            Return ArrByte
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 10A takes its captured Cap1 when captured, is added to PGR1 and is fully taxed. An
    ''' uncaptured 10A adds its existing Total.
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
