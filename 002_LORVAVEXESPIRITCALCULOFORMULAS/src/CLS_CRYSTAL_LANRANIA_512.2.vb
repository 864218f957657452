' Computes several payroll concepts for one worker and period, writing each result into the shared
' concept collection under codes such as "05", "06", "07", "08", "08A" and the overtime codes.
' Most methods first take a captured value (Capturado with Cap1) and otherwise derive the amount
' from worker and period data, then split it into Exento and Gravado, with Gravado = Total −
' Exento. Several methods add into accumulators (PGR1, PGR2, EXEN, EX10, EX17, EX18) with += and
' never reset them, so the caller must clear them and call each method once per calculation. p_08A
' reads concept "31", so that concept must be computed earlier. The overtime method groups
' time-extra records by week and runs each week through helpers that return paid, exempt, taxable
' and accumulated-exempt amounts, while a weekly exemption cap is used up in order: doubles,
' holidays, rest days, fixed hours.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_LANRANIA_512 : Implements I_FORMULARIO

    ''' <summary>
    ''' Pays pending days. A captured day count in "DPEND" wins, then a captured amount in "05", and
    ''' only otherwise are the days derived from dates. The day count is multiplied by SueldoDiario.
    ''' Both totals are zeroed first, so any branch that sets nothing leaves them at 0.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                        Operacion As String)

        Try

            With mCONCEPTOS
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                If .Item("DPEND").Capturado = True Then
                    ' A captured count of 0 leaves both totals at the zero set above; it does not
                    ' fall through to the automatic date calculation.
                    If .Item("DPEND").Cap1 = 0 Then
                    Else
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' Here Cap1 is taken as an amount rather than days, so it is copied to Total
                    ' without multiplying by SueldoDiario, and "DPEND" stays 0.
                    If .Item("05").Capturado = True Then
                        If .Item("05").Cap1 = 0 Then
                        Else
                            .Item("05").Total = .Item("05").Cap1
                        End If
                    Else
                        ' Days are derived from dates only when Operacion is "N" and the worker
                        ' had no earnings in the previous period (PercPeriodoAnt = 0).
                        If Operacion.Trim = "N" Then
                            ' VB's And/Or here do not short-circuit, so both sides are always
                            ' evaluated. The derived days apply only to a last movement of "A" or
                            ' "R" dated inside the previous period's range.
                            If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                                If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                    ' Counts calendar days from the movement date up to the start
                                    ' of the current period. For example, a movement on the 10th
                                    ' with a period starting on the 16th gives 6 days; at
                                    ' SueldoDiario 300, "05" totals 1800. A movement after the
                                    ' period start would give a negative count, which is clamped
                                    ' to 0.
                                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                    If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If
                            Else
                                ' Reached when the first test fails. With no earnings and a blank
                                ' last movement, the hire date stands in for the movement date,
                                ' but only if it falls inside the previous period.
                                If mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                                    If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                        If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                        .Item("05").Cap1 = .Item("DPEND").Total
                                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' Pending days are treated as fully taxable, so Gravado always equals Total here.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With
        Catch ex As Exception
            ' Exceptions are shown in a message box and not rethrown, so the caller continues with
            ' whatever totals were written before the failure.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, concept "06" takes its Cap1 as Total. In every case the whole Total is exempt
    ''' and nothing is taxable.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                ' Total is not reset, so a concept that is not captured keeps whatever Total it
                ' already had.
                If .Item("06").Capturado() = True Then .Item("06").Total = .Item("06").Cap1

                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept "07" takes its captured amount if there is one and is fully taxable. Its Total is
    ''' also added to the PGR1 accumulator.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                If .Item("07").Capturado() = True Then .Item("07").Total = .Item("07").Cap1
                ' PGR1 is accumulated and never reset here, so calling this method twice in one
                ' calculation counts "07" twice.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same pattern as p_07, for concept "08": captured amount, added to PGR1, fully taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                If .Item("08").Capturado() = True Then .Item("08").Total = .Item("08").Cap1
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes concept "08A" either from capture or as 50 daily minimums less concept "31". The
    ''' result is added to PGR2 and is fully taxable. Its Total, Exento and Gravado are zeroed
    ''' first, so if neither branch applies the concept ends at 0.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                .Item("08A").Total = 0
                .Item("08A").Exento = 0
                .Item("08A").Gravado = 0

                Dim mSALARIO_MINIMO As Double

                ' The worker's basic kardex is loaded before Activo and CategoriaFactor are read
                ' below.
                mTRABAJADOR.LoadKardexBasico()

                '''para cct 
                If .Item("08A").Capturado() = True Then
                    .Item("08A").Total = .Item("08A").Cap1
                ElseIf mTRABAJADOR.Activo = True And mTRABAJADOR.CategoriaFactor <> "C" Then
                    ' AplicaUma = "SI" selects the UMA daily value as the base; any other value
                    ' selects SalarioMinimoDf.
                    mSALARIO_MINIMO = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The ceiling is 50 daily bases. With a base of 100 it is 5000, and a "31"
                    ' total of 1200 gives 3800. The subtraction has no lower bound, so a "31"
                    ' total above the ceiling gives a negative amount.
                    Dim mSUBSIDIO_TOPE As Double = mSALARIO_MINIMO * 50

                    ' When concept "31" is 0, the amount stays 0 even for an active worker.
                    If .Item("31").Total() <> 0 Then
                        .Item("08A").Total = mSUBSIDIO_TOPE - .Item("31").Total() 'SUB_ISR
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
    ''' Pays overtime, holidays, rest days and fixed hours from the time-extra records. Records are
    ''' first merged per week. Then each week's pay and exempt portion are computed through helpers,
    ''' and the exempt parts are consumed from a weekly cap shared by all four kinds of pay.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' With no time-extra collection the method returns at once, leaving every concept
        ' untouched.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try
            Dim mHEADER As CLS_PERIODO = mPERIODO
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR2 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mExtra, mCONCEPTO1 As CLS_TIEMPoEXTRA
            Dim mCONCEPTOHrs As CLS_TIEMPoEXTRA_COLLECTION

            ' Only the totals of "10", "EX10" and "11" are reset. Cap1 and Exento of these
            ' concepts, and everything belonging to "17", "18", "10C", "EX17", "EX18", "PGR1" and
            ' "EXEN", are added to with += and so depend on the caller clearing them.
            mCONCEPTO("10").Total = 0
            mCONCEPTO("EX10").Total = 0

            mCONCEPTO("11").Total = 0

            Dim MontoAnterior As Double = 0.0
            mCONCEPTOHrs = New CLS_TIEMPoEXTRA_COLLECTION
            Dim IndexAnterior, index As Integer
            Dim SemanaAnterior As Integer = 0

            ' Merges consecutive records of the same Semana into one record keyed by the week
            ' number, summing every hour and day field. index ends as the number of input records.
            ' Only adjacent records are merged, so the same week appearing again later starts a
            ' new group.
            For Each mCONCEPTO1 In mCONCEPTOSHrs
                index += 1
                ' SemanaAnterior starts at 0, so a first record whose Semana is 0 takes the lookup
                ' branch instead of creating a group.
                If mCONCEPTO1.Semana <> SemanaAnterior Then
                    mExtra = New CLS_TIEMPoEXTRA
                    mExtra.ClaveConcepto = mCONCEPTO1.Semana.ToString
                Else
                    mExtra = mCONCEPTOHrs(mCONCEPTO1.Semana.ToString)
                End If

                mExtra.DescansoActuales += mCONCEPTO1.DescansoActuales
                mExtra.DescansoAnteriores += mCONCEPTO1.DescansoAnteriores
                mExtra.DescansoTotal += mCONCEPTO1.DescansoTotal

                mExtra.FestivoActual += mCONCEPTO1.FestivoActual
                mExtra.FestivoAnteriores += mCONCEPTO1.FestivoAnteriores
                mExtra.FestivoTotal += mCONCEPTO1.FestivoTotal

                mExtra.HorasExtraActuales += mCONCEPTO1.HorasExtraActuales
                mExtra.HorasExtraAnteriores += mCONCEPTO1.HorasExtraAnteriores
                mExtra.HorasExtraTotales += mCONCEPTO1.HorasExtraTotales

                mExtra.HorasExtra_fijas += mCONCEPTO1.HorasExtra_fijas

                mExtra.ClavePeriodo = mCONCEPTO1.ClavePeriodo

                mExtra.Semana = mCONCEPTO1.Semana

                mCONCEPTOHrs.Add(mExtra)
                SemanaAnterior = mCONCEPTO1.Semana
            Next

            SemanaAnterior = 0

            ' The exempt daily base is the UMA daily value when concept "10" is flagged
            ' Exento_UMA, and SalarioMinimoDf otherwise.
            Dim MONTO_UMA As Double = IIf(mCONCEPTO("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            For Each mCONCEPTO1 In mCONCEPTOHrs

                ' The weekly exemption cap is 5 daily bases, or 10 when the period category starts
                ' with "Q". A base of 100 gives 500 or 1000. It is rebuilt for every grouped week.
                Dim invDIAS_SEMANA As Integer = 5
                If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then invDIAS_SEMANA = 10
                Dim MONTO_UMA_SEMANA As Double = MONTO_UMA * invDIAS_SEMANA

                ' The exempt amount carried between helper calls restarts at 0 whenever the week
                ' changes.
                If mCONCEPTO1.Semana <> SemanaAnterior Then
                    MontoAnterior = 0.0
                End If

                Dim HorasExentas As Double

                Dim I As Double = index

                Dim HORAS_EXENTAS_DOBLES_TOPE As Integer = 36
                Dim MAX_HORAS_DOBLES As Integer = HORAS_EXENTAS_DOBLES_TOPE

                Dim DIFERENCIA As Double = 0.0

                ' The week's current hours split at 36: up to 36 are added to the doubles and the
                ' rest to the triples. For example, 40 hours gives 36 doubles and 4 triples.
                mCONCEPTO1.HorasExtraDobles += IIf(mCONCEPTO1.HorasExtraActuales >= MAX_HORAS_DOBLES, MAX_HORAS_DOBLES, mCONCEPTO1.HorasExtraActuales)
                mCONCEPTO1.HorasExtraTriples += IIf(mCONCEPTO1.HorasExtraActuales >= MAX_HORAS_DOBLES, mCONCEPTO1.HorasExtraActuales - MAX_HORAS_DOBLES, 0)

                'Horas Extra Dobles
                'Cambio de codigo 2023
                If Not mExtra.IsSemanaTrunca Then
                    ' Arguments are positional: 0 goes into the helper's MontoAnterior parameter
                    ' and the running MontoAnterior goes into AcumEx. The result holds pay (0),
                    ' exempt (1), taxable (2) and accumulated exempt (3).
                    Dim HORAS_DOBLES As Double() = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mCONCEPTO1.HorasExtraDobles, 0, I, MontoAnterior, mCONCEPTO("10").Exento_UMA)

                    mCONCEPTO("10").Cap1 += mCONCEPTO1.HorasExtraDobles
                    mCONCEPTO("10").Total += HORAS_DOBLES(0)

                    ' Element 3 of each helper result feeds the running amount passed to the later
                    ' helpers for this week.
                    MontoAnterior += HORAS_DOBLES(3)

                    DIFERENCIA = HORAS_DOBLES(1)

                    ' When the doubles' exempt part reaches the remaining cap, only the cap counts
                    ' as exempt and the cap is closed for the rest of the week. In this branch
                    ' nothing is added to PGR1.
                    If DIFERENCIA >= MONTO_UMA_SEMANA Then
                        mCONCEPTO("EX10").Total += MONTO_UMA_SEMANA
                        mCONCEPTO("10").Exento += MONTO_UMA_SEMANA
                        mCONCEPTO("10").Gravado = mCONCEPTO("10").Total - mCONCEPTO("10").Exento

                        MONTO_UMA_SEMANA = 0
                    Else
                        ' Otherwise the whole exempt part is exempt, the taxable part goes to
                        ' PGR1, and the cap shrinks. For example, a cap of 500 and an exempt part
                        ' of 300 leave 200 for holidays, rest days and fixed hours.
                        mCONCEPTO("EX10").Total += HORAS_DOBLES(1)
                        mCONCEPTO("PGR1").Total += HORAS_DOBLES(2)

                        mCONCEPTO("10").Exento += HORAS_DOBLES(1)
                        mCONCEPTO("10").Gravado = mCONCEPTO("10").Total - mCONCEPTO("10").Exento

                        MONTO_UMA_SEMANA -= HORAS_DOBLES(1)
                        MONTO_UMA_SEMANA = IIf(MONTO_UMA_SEMANA <= 0, 0, MONTO_UMA_SEMANA)

                    End If

                    'Horas Extra Triples
                    Dim HORAS_TRIPLES As Double() = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mCONCEPTO1.HorasExtraTriples)

                    ' Triple hours are fully taxable: the helper puts the same amount in pay and
                    ' taxable, and "11" Exento is forced to 0.
                    mCONCEPTO("11").Cap1 += mCONCEPTO1.HorasExtraTriples
                    mCONCEPTO("11").Total += HORAS_TRIPLES(0)

                    mCONCEPTO("PGR1").Total += HORAS_TRIPLES(2)
                    mCONCEPTO("11").Exento = 0
                    mCONCEPTO("11").Gravado = mCONCEPTO("11").Total - mCONCEPTO("11").Exento

                    'Festivos Actuales
                    Dim FESTIVOS As Double() = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTO1.FestivoActual, 0, I, MontoAnterior, mCONCEPTO("17").Exento_UMA)

                    ' Holiday hours use SUB_FESTIVO_ with the running exempt amount. Element 1 is
                    ' the exempt candidate and element 3 advances MontoAnterior.
                    mCONCEPTO("17").Cap1 += mCONCEPTO1.FestivoActual
                    mCONCEPTO("17").Total += FESTIVOS(0)

                    MontoAnterior += FESTIVOS(3)

                    DIFERENCIA = FESTIVOS(1)

                    ' Any remaining cap together with paid holiday hours takes the first branch.
                    ' There the whole exempt candidate is added, even beyond what was left, and
                    ' the cap is then closed. With no cap left, Gravado is only recomputed.
                    If DIFERENCIA >= MONTO_UMA_SEMANA Or (MONTO_UMA_SEMANA > 0 And mCONCEPTO("17").Total <> 0 And mCONCEPTO1.FestivoActual > 0) Then
                        If MONTO_UMA_SEMANA > 0 Then
                            mCONCEPTO("EX17").Total += FESTIVOS(1)
                            mCONCEPTO("17").Exento += FESTIVOS(1)
                            mCONCEPTO("17").Gravado = mCONCEPTO("17").Total - mCONCEPTO("17").Exento

                            MONTO_UMA_SEMANA = 0
                        Else
                            If mCONCEPTO("17").Total <> 0 And DIFERENCIA > 0 Then
                                mCONCEPTO("EX17").Total += 0
                                mCONCEPTO("17").Exento += 0
                                mCONCEPTO("17").Gravado = mCONCEPTO("17").Total - mCONCEPTO("17").Exento

                                MONTO_UMA_SEMANA = 0
                            End If

                        End If
                    Else
                        ' A nonzero exempt candidate below the cap is added in full and the cap is
                        ' reduced by it, floored at 0.
                        If DIFERENCIA <> 0 Then
                            mCONCEPTO("EX17").Total += DIFERENCIA
                            mCONCEPTO("17").Exento += DIFERENCIA
                            mCONCEPTO("17").Gravado = mCONCEPTO("17").Total - mCONCEPTO("17").Exento

                            MONTO_UMA_SEMANA -= DIFERENCIA
                            MONTO_UMA_SEMANA = IIf(MONTO_UMA_SEMANA <= 0, 0, MONTO_UMA_SEMANA)
                        Else
                            If mCONCEPTO("17").Total <> 0 And DIFERENCIA > 0 Then
                                mCONCEPTO("EX17").Total += 0
                                mCONCEPTO("17").Exento += 0
                                mCONCEPTO("17").Gravado = mCONCEPTO("17").Total - mCONCEPTO("17").Exento

                                MONTO_UMA_SEMANA = 0
                            End If
                        End If
                    End If

                    'Descansos Actuales
                    Dim DESCANSOS As Double() = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTO1.DescansoActuales, 0, I, MontoAnterior, mCONCEPTO("18").Exento_UMA)
                    ' Rest days use SUB_DESCANSO_. Unlike the other kinds, the cap test compares
                    ' element 3 (the accumulated amount), while a partial exemption adds element
                    ' 1.
                    mCONCEPTO("18").Cap1 += mCONCEPTO1.DescansoActuales
                    mCONCEPTO("18").Total += DESCANSOS(0)

                    MontoAnterior += DESCANSOS(3)

                    DIFERENCIA = DESCANSOS(3)

                    ' If the accumulated amount reaches the cap, only the remaining cap becomes
                    ' exempt for "18" and the cap closes. If it stays below a positive cap,
                    ' element 1 is exempt and is subtracted from the cap.
                    If DIFERENCIA >= MONTO_UMA_SEMANA And MONTO_UMA_SEMANA > 0 Then
                        mCONCEPTO("EX18").Total += MONTO_UMA_SEMANA
                        mCONCEPTO("18").Exento += MONTO_UMA_SEMANA
                        mCONCEPTO("18").Gravado = mCONCEPTO("18").Total - mCONCEPTO("18").Exento

                        MONTO_UMA_SEMANA = 0
                    ElseIf DIFERENCIA > 0 And MONTO_UMA_SEMANA > 0 And DIFERENCIA < MONTO_UMA_SEMANA Then
                        mCONCEPTO("EX18").Total += DESCANSOS(1)
                        mCONCEPTO("18").Exento += DESCANSOS(1)
                        mCONCEPTO("18").Gravado = mCONCEPTO("18").Total - mCONCEPTO("18").Exento

                        MONTO_UMA_SEMANA -= DESCANSOS(1)
                        MONTO_UMA_SEMANA = IIf(MONTO_UMA_SEMANA <= 0, 0, MONTO_UMA_SEMANA)

                    Else
                        If mCONCEPTO("18").Total <> 0 And DIFERENCIA >= 0 Then
                            mCONCEPTO("EX18").Total += 0
                            mCONCEPTO("18").Exento += 0
                            mCONCEPTO("18").Gravado = mCONCEPTO("18").Total - mCONCEPTO("18").Exento

                            MONTO_UMA_SEMANA = 0
                        End If
                    End If

                    'Cambio 2023

                    'HORAS EXTRAS FIJAS '
                    'HORAS FIJAS'DOBLES'
                    Dim HORAS_DOBLES_FIJAS As Double() = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mCONCEPTO1.HorasExtra_fijas, 0, I, MontoAnterior, mCONCEPTO("10C").Exento_UMA)
                    ' Fixed hours use their own helper and share the "EX10" exempt accumulator
                    ' with the double hours, while pay and exemption go to concept "10C".
                    mCONCEPTO("10C").Cap1 += mCONCEPTO1.HorasExtra_fijas
                    mCONCEPTO("10C").Total += HORAS_DOBLES_FIJAS(0)
                    ' Element 1 of the fixed-hours result is both added to the running amount and
                    ' used as the exempt candidate checked against the remaining cap.
                    MontoAnterior += HORAS_DOBLES_FIJAS(1)
                    DIFERENCIA = HORAS_DOBLES_FIJAS(1)
                    If DIFERENCIA >= MONTO_UMA_SEMANA And MONTO_UMA_SEMANA > 0 Then
                        mCONCEPTO("EX10").Total += MONTO_UMA_SEMANA
                        mCONCEPTO("10C").Exento += MONTO_UMA_SEMANA
                        mCONCEPTO("10C").Gravado = mCONCEPTO("10C").Total - mCONCEPTO("10C").Exento
                        MONTO_UMA_SEMANA = 0
                    Else
                        If DIFERENCIA > 0 And MONTO_UMA_SEMANA > 0 And DIFERENCIA < MONTO_UMA_SEMANA Then
                            mCONCEPTO("EX10").Total += HORAS_DOBLES_FIJAS(1)
                            mCONCEPTO("10C").Exento += HORAS_DOBLES_FIJAS(1)
                            mCONCEPTO("10C").Gravado = mCONCEPTO("10C").Total - mCONCEPTO("10C").Exento
                            MONTO_UMA_SEMANA -= DESCANSOS(1)
                            MONTO_UMA_SEMANA = IIf(MONTO_UMA_SEMANA <= 0, 0, MONTO_UMA_SEMANA)
                        Else
                            If mCONCEPTO("10C").Total <> 0 And DIFERENCIA >= 0 Then
                                mCONCEPTO("EX10").Total += 0
                                mCONCEPTO("10C").Exento += 0
                                mCONCEPTO("10C").Gravado = mCONCEPTO("10C").Total - mCONCEPTO("10C").Exento
                                MONTO_UMA_SEMANA = 0
                            End If
                        End If
                    End If

                    ' SemanaAnterior moves on only inside this block, so MontoAnterior is reset
                    ' only when the week differs from the last week that was processed here.
                    SemanaAnterior = mCONCEPTO1.Semana
                End If

            Next

            ' The three exempt accumulators are added to "EXEN" after all weeks, so calling the
            ' method twice adds them twice.
            mCONCEPTO("EXEN").Total += mCONCEPTO("EX10").Total
            mCONCEPTO("EXEN").Total += mCONCEPTO("EX17").Total
            mCONCEPTO("EXEN").Total += mCONCEPTO("EX18").Total

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Triple hours are paid at three times the hourly rate, with the hourly rate taken as
    ''' SueldoDiario / 8. The whole amount is put in both pay (0) and taxable (2), while exempt (1)
    ''' and accumulated (3) stay 0. With 0 or fewer hours every element is 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal Horas As Double) As Double()

        Dim mMONTOS(3) As Double

        Try
            With mTRABAJADOR

                If Horas > 0 Then
                    ' For example, SueldoDiario 400 and 4 hours give 400 / 8 × 3 × 4 = 600.
                    mMONTOS(0) = .SueldoDiario / 8 * 3 * Horas

                    mMONTOS(2) = mMONTOS(0)
                    mMONTOS(2) = mMONTOS(0)
                End If

                Return mMONTOS
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Double hours are paid at twice the hourly rate, taken as SueldoDiario / 8. The method
    ''' decides how much is exempt under the weekly cap, allowing for exempt amounts already used
    ''' (AcumEx). It returns pay (0), exempt (1), taxable (2) and the new accumulated exempt amount
    ''' (3). With 0 or fewer hours every element is 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal Horas As Double,
                                                ByVal MontoAnterior As Double,
                                                ByVal nExentos As Integer,
                                                ByVal AcumEx As Double,
                                                ByVal ExentoUMA As Boolean) As Double()

        Dim mMONTOS(4) As Double

        Try
            With mTRABAJADOR

                If Horas > 0 Then
                    Dim mSALARIO_EXENTO As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' The cap is 5 daily exempt bases, or 10 when the period category starts with
                    ' "Q". A base of 100 gives 500 or 1000.
                    Dim invDIAS_SEMANA As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                    Dim mSalarioMinimoEx As Double = mSALARIO_EXENTO * invDIAS_SEMANA

                    mMONTOS(0) = .SueldoDiario / 8 * 2 * Horas
                    ' At or below SalarioMinimoDf the whole pay is exempt and the taxable part
                    ' stays 0, unless the accumulation step below lowers the exemption.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mMONTOS(1) = mMONTOS(0) 'Exento
                        mMONTOS(3) = mMONTOS(0)
                    Else
                        ' Above the minimum, half the pay is exempt, up to the cap. For example,
                        ' SueldoDiario 400 and 10 hours pay 1000; half is 500, which fits a cap of
                        ' 500, so exempt and taxable are 500 each.
                        If mMONTOS(0) / 2 <= mSalarioMinimoEx Then
                            'Gravadas ( mMONTOS(0) )= Exentas ( mMONTOS(1) ) + Exentas ( mMONTOS(2) )
                            mMONTOS(1) = mMONTOS(0) / 2 'Exento
                            mMONTOS(2) = mMONTOS(0) / 2 'Pagadas
                            mMONTOS(3) = mMONTOS(0) / 2
                        Else
                            mMONTOS(1) = mSalarioMinimoEx 'Exento
                            mMONTOS(2) = mMONTOS(0) - mSalarioMinimoEx 'Pagadas
                            mMONTOS(3) = mSalarioMinimoEx
                        End If
                    End If

                    ' Exemption already used this week is taken into account. With AcumEx 200 in
                    ' the example above, 200 + 500 exceeds 500, so exempt drops to 300, taxable
                    ' becomes 700 and element 3 becomes the full cap of 500. The exempt part never
                    ' goes below 0.
                    If AcumEx + mMONTOS(3) > mSalarioMinimoEx Then
                        mMONTOS(1) = mSalarioMinimoEx - AcumEx
                        If mMONTOS(1) < 0 Then mMONTOS(1) = 0
                        mMONTOS(2) = mMONTOS(0) - mMONTOS(1)
                        mMONTOS(3) = mSalarioMinimoEx
                    Else
                        mMONTOS(3) = AcumEx + mMONTOS(3)
                    End If

                End If
                ' On an exception the message is shown and the function returns Nothing, so a
                ' caller that indexes the result raises its own error inside its Try block.
                Return mMONTOS
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Fixed overtime hours are paid at twice an hourly rate of SueldoDiario / 7. The exempt part
    ''' follows the same half-of-pay, up-to-cap rule as the double hours. Unlike the doubles, the
    ''' cap is always 5 daily bases, whatever the period category, and AcumEx is not taken into
    ''' account, so element 3 covers this call only.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal Horas As Double,
                                               ByVal MontoAnterior As Double,
                                               ByVal nExentos As Integer,
                                               ByVal AcumEx As Double,
                                               ByVal ExentoUMA As Boolean) As Double()

        Dim mMONTOS(4) As Double

        Try
            With mTRABAJADOR

                If Horas > 0 Then
                    Dim mSALARIO_EXENTO As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    Dim mSalarioMinimoEx As Double = mSALARIO_EXENTO * 5

                    ' For example, SueldoDiario 350 and 4 hours give 350 / 7 × 2 × 4 = 400. Half
                    ' of that, 200, fits a cap of 500, so exempt, taxable and element 3 are each
                    ' 200.
                    mMONTOS(0) = .SueldoDiario / 7 * 2 * Horas
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mMONTOS(1) = mMONTOS(0) 'Exento
                        mMONTOS(3) = mMONTOS(0)
                    Else
                        If mMONTOS(0) / 2 <= mSalarioMinimoEx Then
                            'Gravadas ( mMONTOS(0) )= Exentas ( mMONTOS(1) ) + Exentas ( mMONTOS(2) )
                            mMONTOS(1) = mMONTOS(0) / 2 'Exento
                            mMONTOS(2) = mMONTOS(0) / 2 'Pagadas
                            mMONTOS(3) = mMONTOS(0) / 2
                        Else
                            mMONTOS(1) = mSalarioMinimoEx 'Exento
                            mMONTOS(2) = mMONTOS(0) - mSalarioMinimoEx 'Pagadas
                            mMONTOS(3) = mSalarioMinimoEx
                        End If
                    End If

                End If
                Return mMONTOS
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function

End Class
