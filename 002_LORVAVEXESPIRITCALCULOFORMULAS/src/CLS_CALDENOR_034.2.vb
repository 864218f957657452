' Computes payroll concept amounts on a shared concepts collection looked up by code: pending
' days, captured reimbursement and compensation concepts, a compensation measured against concept
' 31, and per-week overtime, holiday and rest pay. Each public method takes the concept's captured
' Cap1 when Capturado is set, or derives the amount, then sets Exento and Gravado so that Gravado
' = Total - Exento. Several methods add their taxed or exempt parts into the accumulator concepts
' PGR1, PGR2 and EXEN, so callers must run them in a consistent order. p_10_HORAS_EXTRAS_ groups
' time entries by week and splits hours into doubles and triples. Within each week a single exempt
' cap, mTopeDoble, is used up by concepts 10, 17, 18 and 10C in that order. Errors are caught and
' shown in a message box. The public methods never assign a return value, so they return Nothing.
Option Strict Off
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CALDENOR_034
    Implements I_FORMULARIO

    ''' <summary>
    ''' Results go only into mCONCEPTOS: DPEND holds the day count, and 05 holds those days in Cap1
    ''' and their pay in Total. A captured DPEND takes priority over a captured 05. Days are derived
    ''' only when neither is captured and Operacion trims to "N".
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal Operacion As String) As Object

        Try
            With mCONCEPTOS
                ' Both totals are cleared first, so a call that matches no branch leaves 05 at
                ' zero rather than keeping a value from an earlier run.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                'CORRECION PARA TOMAR EN CUENTA SI YA LO CAPTURARON EN EL PERIODO ANTERIOR
                If .Item("DPEND").Capturado Then
                    ' A captured DPEND with Cap1 of 0 is ignored, and the totals stay at the zero
                    ' set above.
                    If Not .Item("DPEND").Cap1 = 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                    End If
                ' Here Cap1 is taken as the amount itself, not as a day count, and is not
                ' multiplied by SueldoDiario.
                ElseIf .Item("05").Capturado Then
                    If Not .Item("05").Cap1 = 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else
                    ' Days are derived only when nothing was perceived in the previous period.
                    ' That requires either a last movement of "A" or "R", or a blank last
                    ' movement. Any other movement code, or a nonzero PercPeriodoAnt, leaves the
                    ' totals at zero.
                    If Operacion.Trim = "N" Then

                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' Example: FechaUltimoMov on the 10th and a period start on the
                                ' 16th give 6 days. With a SueldoDiario of 200, 05 becomes 1200. A
                                ' negative difference is clamped to 0 on the next line.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                            ' Same calculation as the branch above, but the start date is
                            ' FechaIngreso, which must fall inside the previous period's bounds.
                            If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If
                End If
                ' Concept 05 is always fully taxed.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With


        Catch ex As Exception
            ' Failures are only reported here, so any totals set before the exception remain in
            ' the collection.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try


    End Function

    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                ' When 06 is not captured, its Total keeps whatever value it held on entry. That
                ' amount is then treated as fully exempt.
                If .Item("06").Capturado Then .Item("06").Total = .Item("06").Cap1
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the captured amount when present and adds the whole Total to PGR1 as a taxed amount.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then .Item("07").Total = .Item("07").Cap1
                ' PGR1 is accumulated rather than reset, so calling this twice in one calculation
                ' counts 07 twice.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same handling as p_07_CompensacionRET, applied to concept 08.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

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
    ''' Total is reset and then either taken from Cap1 or derived as the shortfall of concept 31
    ''' against 16 days of a base wage. Concept 31 must already be computed before this runs. The
    ''' result is fully taxed and added to PGR2.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                .Item("08A").Total = 0
                mTRABAJADOR.LoadKardexBasico()
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                ElseIf mTRABAJADOR.Activo And mTRABAJADOR.CategoriaFactor = "S" Then
                    ' AplicaUma must equal "SI" exactly to pick UMA_Diario. Any other value uses
                    ' SalarioMinimoDf.
                    Dim vVal1 As Double = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Example: a base of 100 gives 1600. With a concept 31 total of 1200 the
                    ' result is 400, and a 31 total above 1600 gives 0.
                    Dim Aguinaldo As Double = vVal1 * 16
                    ' When concept 31 total is zero, 08A stays 0 instead of receiving the full
                    ' 16-day amount.
                    If Not .Item("31").Total = 0 Then
                        .Item("08A").Total = Aguinaldo - .Item("31").Total
                        If .Item("08A").Total < 0 Then .Item("08A").Total = 0
                    End If
                End If
                ' Added even when 08A is 0 or captured, so PGR2 always receives the final 08A
                ' total.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds one aggregated entry per week, then pays each week's doubles, triples, holiday, rest
    ''' and fixed overtime. Exempt amounts are limited by a per-week cap. Only 10, EX10 and 11
    ''' totals are reset. Cap1, Exento and the 17, 18, 10C and EX17/EX18 values accumulate onto
    ''' whatever they hold on entry.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' With no time entries the function exits before touching any concept, so earlier totals
        ' for 10 and 11 remain.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try

            Dim mTMPHEX As CLS_TIEMPoEXTRA = Nothing
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0

                        Dim mExentosAnt As Double = 0

                        ' Per-week aggregates are keyed by the week number as text through
                        ' ClaveConcepto.
                        Dim mCollHx_Semana As New CLS_TIEMPoEXTRA_COLLECTION

                        Dim mSemanaAnt As Integer = 0
                        Dim vContador As Integer = 0

                        ' Grouping compares each entry with the previous entry's week only, so
                        ' entries for the same week must be adjacent to be summed into one
                        ' aggregate.
                        For Each mITEM As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                            vContador += 1
                            ' A change of week starts a fresh aggregate. Otherwise the existing
                            ' one for that week is fetched and added to.
                            If Not mITEM.Semana = mSemanaAnt Then
                                mTMPHEX = New CLS_TIEMPoEXTRA
                                mTMPHEX.ClaveConcepto = mITEM.Semana.ToString
                            Else
                                mTMPHEX = mCollHx_Semana.Item(mITEM.Semana.ToString)
                            End If

                            mTMPHEX.DescansoActuales += mITEM.DescansoActuales
                            mTMPHEX.DescansoAnteriores += mITEM.DescansoAnteriores
                            mTMPHEX.DescansoTotal += mITEM.DescansoTotal

                            mTMPHEX.FestivoActual += mITEM.FestivoActual
                            mTMPHEX.FestivoAnteriores += mITEM.FestivoAnteriores
                            mTMPHEX.FestivoTotal += mITEM.FestivoTotal

                            mTMPHEX.HorasExtraActuales += mITEM.HorasExtraActuales
                            mTMPHEX.HorasExtraAnteriores += mITEM.HorasExtraAnteriores
                            mTMPHEX.HorasExtraTotales += mITEM.HorasExtraTotales
                            mTMPHEX.HorasExtra_fijas += mITEM.HorasExtra_fijas


                            mTMPHEX.ClavePeriodo = mITEM.ClavePeriodo
                            mTMPHEX.Semana = mITEM.Semana
                            mCollHx_Semana.Add(mTMPHEX)
                            mSemanaAnt = mITEM.Semana

                        Next

                        Dim mVal1 As Double
                        mSemanaAnt = 0
                        ' Base wage for the exempt cap, chosen by concept 10's Exento_UMA flag.
                        ' The same flag is passed to the doubles helper so both compute the same
                        ' cap.
                        mVal1 = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        For Each mITEM As CLS_TIEMPoEXTRA In mCollHx_Semana
                            ' Example: a base of 100 gives a cap of 500, or 1000 for a Categoria
                            ' starting with "Q". The cap is rebuilt for every week, so unused
                            ' exemption does not carry over.
                            Dim mHXLimDob As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            Dim mTopeDoble As Double = mVal1 * mHXLimDob

                            ' mExentosAnt is the running exempt amount within a week. It is fed to
                            ' the helpers as AcumEx and grows after each concept.
                            If Not mITEM.Semana = mSemanaAnt Then
                                mExentosAnt = 0
                            End If
                            Dim Exentosant As Double = vContador
                            Dim mHXLimTrip As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            Dim mLimTriples As Integer = mHXLimTrip
                            ' Example with the limit of 9: 12 current hours add 9 doubles and 3
                            ' triples, while 7 hours add 7 doubles and 0 triples. A "Q" Categoria
                            ' raises the limit to 18.
                            mITEM.HorasExtraDobles += IIf(mITEM.HorasExtraActuales >= mLimTriples, mLimTriples, mITEM.HorasExtraActuales)
                            mITEM.HorasExtraTriples += IIf(mITEM.HorasExtraActuales >= mLimTriples, mITEM.HorasExtraActuales - mLimTriples, 0)
                            ' Doubles, triples, holiday and rest are paid only inside this block.
                            ' Fixed overtime below is paid regardless.
                            If mTMPHEX.IsSemanaTrunca = False Then

                                ' Helper result indexes: 0 is total pay, 1 is the exempt part, 2
                                ' is the taxed part, and 3 is the running exempt amount for the
                                ' week.
                                Dim Res() As Double = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mITEM.HorasExtraDobles, 0, Exentosant, mExentosAnt, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += mITEM.HorasExtraDobles
                                .Item("10").Total += Res(0)
                                mExentosAnt += Res(3)
                                Dim MontoEx As Double = Res(1)
                                ' Once the exempt part reaches the remaining cap, only the cap is
                                ' exempt and the cap is used up for the rest of this week's
                                ' concepts.
                                If MontoEx >= mTopeDoble Then
                                    .Item("EX10").Total += mTopeDoble
                                    .Item("10").Exento += mTopeDoble
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    mTopeDoble = 0
                                Else
                                    ' Example: pay of 900 with a cap of 500 gives 450 exempt. EX10
                                    ' rises by 450, PGR1 by 450, and 50 of the cap remains for
                                    ' later concepts.
                                    .Item("EX10").Total += Res(1)
                                    .Item("PGR1").Total += Res(2)


                                    .Item("10").Exento += Res(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    mTopeDoble -= Res(1)
                                    mTopeDoble = IIf(mTopeDoble <= 0, 0, mTopeDoble)
                                End If

                                ' Triples have no exempt part. Their whole amount goes to concept
                                ' 11 and PGR1, and 11.Exento is forced to 0 on every week.
                                Dim resT() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mITEM.HorasExtraTriples)
                                .Item("11").Cap1 += mITEM.HorasExtraTriples
                                .Item("11").Total += resT(0)
                                .Item("PGR1").Total += resT(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                ' Holiday pay uses concept 17's own Exento_UMA flag. Index 3
                                ' extends the running exempt amount and index 1 is the exempt
                                ' candidate.
                                Dim resfes() As Double = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mITEM.FestivoActual, 0, Exentosant, mExentosAnt, .Item("17").Exento_UMA)
                                .Item("17").Cap1 += mITEM.FestivoActual
                                .Item("17").Total += resfes(0)
                                mExentosAnt += resfes(3)

                                Dim MontoEx2 As Double = resfes(1)
                                ' And binds tighter than Or, so this branch runs when the exempt
                                ' amount reaches the cap, or when cap remains, 17 has a total and
                                ' there are holiday hours. With cap remaining, all of index 1
                                ' becomes exempt and the cap is closed. Otherwise nothing is added
                                ' and the cap is closed.
                                If MontoEx2 >= mTopeDoble Or mTopeDoble > 0 And Not .Item("17").Total = 0 And mITEM.FestivoActual > 0 Then
                                    If mTopeDoble > 0 Then
                                        .Item("EX17").Total += resfes(1)
                                        .Item("17").Exento += resfes(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        mTopeDoble = 0
                                    ElseIf Not .Item("17").Total = 0 And MontoEx2 > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        mTopeDoble = 0
                                    End If


                                ElseIf Not MontoEx2 = 0 Then
                                    ' Partial use: the holiday exempt amount is added and
                                    ' subtracted from the cap, clamped at 0.
                                    .Item("EX17").Total += MontoEx2
                                    .Item("17").Exento += MontoEx2
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    mTopeDoble -= MontoEx2
                                    mTopeDoble = IIf(mTopeDoble <= 0, 0, mTopeDoble)

                                ElseIf Not .Item("17").Total = 0 And MontoEx2 > 0 Then
                                    .Item("EX17").Total += 0
                                    .Item("17").Exento += 0
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    mTopeDoble = 0

                                End If

                                ' Rest-day pay follows the same cap pattern with concept 18 and
                                ' its own Exento_UMA flag.
                                Dim resdes() As Double = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mITEM.DescansoActuales, 0, Exentosant, mExentosAnt, .Item("18").Exento_UMA)

                                .Item("18").Cap1 += mITEM.DescansoActuales
                                .Item("18").Total += resdes(0)

                                mExentosAnt += resdes(3)
                                ' The cap test uses index 3, the running exempt total, while the
                                ' partial branch below adds index 1.
                                Dim MontoEx3 As Double = resdes(3)
                                ' Reaching the cap makes only the remaining cap exempt and closes
                                ' it. A zero cap skips to the last branch, which adds no
                                ' exemption.
                                If MontoEx3 >= mTopeDoble And mTopeDoble > 0 Then
                                    .Item("EX18").Total += mTopeDoble
                                    .Item("18").Exento += mTopeDoble
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    mTopeDoble = 0
                                ElseIf MontoEx3 > 0 And mTopeDoble > 0 And MontoEx3 < mTopeDoble Then
                                    .Item("EX18").Total += resdes(1)
                                    .Item("18").Exento += resdes(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    mTopeDoble -= resdes(1)
                                    mTopeDoble = IIf(mTopeDoble <= 0, 0, mTopeDoble)

                                ElseIf Not .Item("18").Total = 0 And MontoEx3 >= 0 Then
                                    ' Here the rest-day amount stays fully taxed for this week,
                                    ' and the cap is closed.
                                    .Item("EX18").Total += 0
                                    .Item("18").Exento += 0
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    mTopeDoble = 0
                                End If

                            End If

                            ' Fixed overtime is paid per week even for truncated weeks. Its
                            ' exemption is added to EX10, not to a separate exempt concept, and
                            ' consumes whatever cap is left.
                            Dim resHEXF() As Double = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mITEM.HorasExtra_fijas, 0, Exentosant, mExentosAnt, .Item("10C").Exento_UMA)
                            .Item("10C").Cap1 += mITEM.HorasExtra_fijas
                            .Item("10C").Total += resHEXF(0)

                            mExentosAnt += resHEXF(1)
                            Dim MontoEx4 As Double = resHEXF(1)
                            ' Same three-way cap logic as rest days: full remaining cap, partial
                            ' amount, or no exemption with the cap closed.
                            If MontoEx4 >= mTopeDoble And mTopeDoble > 0 Then
                                .Item("EX10").Total += mTopeDoble
                                .Item("10C").Exento += mTopeDoble
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                mTopeDoble = 0
                            ElseIf MontoEx4 > 0 And mTopeDoble > 0 And MontoEx4 < mTopeDoble Then
                                .Item("EX10").Total += resHEXF(1)
                                .Item("10C").Exento += resHEXF(1)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                mTopeDoble -= resHEXF(1)
                                mTopeDoble = IIf(mTopeDoble <= 0, 0, mTopeDoble)

                            ElseIf Not .Item("10C").Total = 0 And MontoEx4 >= 0 Then
                                .Item("EX10").Total += 0
                                .Item("10C").Exento += 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                mTopeDoble = 0
                            End If
                            mSemanaAnt = mITEM.Semana

                        Next
                        ' EXEN receives the final EX10, EX17 and EX18 totals. EX17 and EX18 are
                        ' not reset here, so values they held on entry are included.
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
    ''' Pays triple-time overtime: an hour is SueldoDiario / 8 and triples pay three times that.
    ''' Example: SueldoDiario 400 and 3 hours give 450. Index 0 and index 2 both hold the pay, and
    ''' no part is exempt. Zero or negative hours return an array of zeros. On an exception the
    ''' message is shown and Nothing is returned.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        'funcion de pago de horas extras triples
        Dim vResultado(3) As Double

        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    vResultado(0) = (.SueldoDiario / 8) * 3 * Horas
                    vResultado(2) = vResultado(0)
                    vResultado(2) = vResultado(0)
                End If
            End With

            Return vResultado
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays double-time overtime and splits it into exempt and taxed parts under a cap of 5 base
    ''' wages, or 10 for a "Q" Categoria. The running weekly exemption in AcumEx then limits the
    ''' result. Indexes 0 to 3 are pay, exempt, taxed and new running exempt total. Zero hours
    ''' return zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double,
                                               ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        'funcion de pago de horas extras dobles
        'le envio Trabajador, Periodo, Horas
        Dim vResultado(4) As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        Dim VmonoUMAhext As Double
                        VmonoUMAhext = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim mHXLimDob As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        Dim mTopeDoble As Double = VmonoUMAhext * mHXLimDob

                        ' Example: SueldoDiario 400 and 9 hours give 400 / 8 * 2 * 9 = 900.
                        vResultado(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas

                        ' At or below SalarioMinimoDf the whole pay is exempt and index 2 stays 0.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            vResultado(1) = vResultado(0)
                            vResultado(3) = vResultado(0)

                        Else
                            ' Above it, half the pay is exempt up to the cap. Example: 900 pay
                            ' gives 450 exempt and 450 taxed when the cap is 500. With a cap of
                            ' 300, 300 is exempt and 600 is taxed.
                            If vResultado(0) / 2 <= mTopeDoble Then
                                vResultado(1) = vResultado(0) / 2
                                vResultado(2) = vResultado(0) / 2
                                vResultado(3) = vResultado(0) / 2

                            Else
                                vResultado(1) = mTopeDoble
                                vResultado(2) = vResultado(0) - mTopeDoble
                                vResultado(3) = mTopeDoble
                            End If
                        End If

                        ' Limits the exemption to what is left of the cap this week. Example: a
                        ' cap of 500, AcumEx of 200 and 450 exempt give 300 exempt and a running
                        ' total of 500. With AcumEx 0 the running total is simply 450.
                        If AcumEx + vResultado(3) > mTopeDoble Then
                            vResultado(1) = mTopeDoble - AcumEx
                            If vResultado(1) < 0 Then vResultado(1) = 0
                            vResultado(3) = mTopeDoble
                        Else
                            vResultado(3) = AcumEx + vResultado(3)
                        End If

                    End If
                End With
            End With

            Return vResultado
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays fixed overtime with the same index layout as the doubles helper. It differs in three
    ''' ways: an hour is SueldoDiario / 7, the cap is always 5 base wages whatever the Categoria,
    ''' and AcumEx is not applied. The caller therefore limits the exemption against the remaining
    ''' weekly cap itself.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double,
                                               ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim vResultado(4) As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        Dim VmonoUMAhext As Double
                        VmonoUMAhext = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim mTopeDoble As Double = VmonoUMAhext * 5
                        ' Example: SueldoDiario 350 and 2 hours give 350 / 7 * 2 * 2 = 200. Above
                        ' SalarioMinimoDf, 100 is exempt when it fits under the cap.
                        vResultado(0) = (mTRABAJADOR.SueldoDiario / 7) * 2 * Horas

                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            vResultado(1) = vResultado(0)
                            vResultado(3) = vResultado(0)
                        Else
                            If vResultado(0) / 2 <= mTopeDoble Then
                                vResultado(1) = vResultado(0) / 2
                                vResultado(2) = vResultado(0) / 2
                                vResultado(3) = vResultado(0) / 2
                            Else
                                vResultado(1) = mTopeDoble
                                vResultado(2) = vResultado(0) - mTopeDoble
                                vResultado(3) = mTopeDoble
                            End If
                        End If
                    End If
                End With
            End With

            Return vResultado
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function
End Class
