' Computes several payroll concepts for one worker and period by writing into a shared concept
' collection keyed by code. Each concept carries captured inputs (Capturado, Cap1) and outputs
' (Total, Exento, Gravado), and a captured value overrides the calculated one. Taxable parts also
' accumulate into the PGR1 or PGR2 totals, and exempt overtime parts into EXEN. The overtime
' routine groups time-extra rows by week and splits hours into doubles and triples. Doubles,
' holiday, rest-day and fixed hours then draw, in that order, on one weekly exempt cap built from
' UMA or minimum wage. Errors are shown in a message box instead of being raised, so a failing
' concept leaves partial values in the collection.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_NORVALIX_032
    Implements I_FORMULARIO

    ''' <summary>
    ''' Results go into DPEND (days) and 05 (amount), and the return value is never set. Precedence
    ''' is captured DPEND days first, then a captured 05 amount. Failing both, and only when
    ''' Operacion is N, days are derived from an entry or movement date that fell inside the
    ''' previous period when nothing was paid then.
    ''' </summary>
    Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            With mCONCEPTOS
                ' Both totals are reset first, so a captured entry with Cap1 of zero, or a non-N
                ' operation, leaves the concept at zero.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        ' The captured value counts as days; for example, 3 days with SueldoDiario
                        ' 250 give a 05 total of 750.
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf .Item("05").Capturado Then
                    ' Here Cap1 is taken as an amount, not days, so DPEND stays 0 and 05.Cap1
                    ' keeps its captured value.
                    If .Item("05").Cap1 <> 0 Then .Item("05").Total = .Item("05").Cap1
                Else
                    If Operacion.Trim = "N" Then
                        ' Applies only to an A or R last movement with no pay in the previous
                        ' period, and the movement date must lie within that period.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' DateDiff with DayOfYear counts calendar days between the dates:
                                ' a movement on the 12th and a period start on the 16th give 4. A
                                ' movement after the start gives a negative count, which the next
                                ' line clamps to 0.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                            ' Same day count for a worker with no recorded movement, starting from
                            ' the hire date instead.
                            If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If
                End If
                ' Pending days are fully taxable, so Gravado always equals the total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Treated as fully exempt. When it is not captured, Total keeps whatever value it held on
    ''' entry.
    ''' </summary>
    Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Fully taxable, and the total is also added into the PGR1 running sum, so a second call for
    ''' the same worker adds it again. When it is not captured, the incoming Total is kept and still
    ''' added.
    ''' </summary>
    Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Same handling as p_07: the captured amount if any, added to PGR1, fully taxable.
    ''' </summary>
    Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Tops concept 31 up to sixteen times a daily reference wage, so concept 31 must already hold
    ''' this period's total when this runs.
    ''' </summary>
    Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Trab As CLS_TRABAJADORc = mTRABAJADOR
                .Item("08A").Total = 0
                ' Runs before the capture check, so the kardex data is loaded whichever branch
                ' follows.
                Trab.LoadKardexBasico()
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' AplicaUma equal to SI selects the UMA daily value; any other value selects
                    ' the DF minimum wage.
                    Dim Perc As Double = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim PERCMAX As Double = Perc * 16
                    ' Example: a reference of 100 gives PERCMAX 1600, and a concept 31 total of
                    ' 1200 yields 400. With 31 at zero the concept stays 0, and a 31 total above
                    ' PERCMAX gives a negative result.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = PERCMAX - .Item("31").Total
                    End If
                End If
                ' Added to PGR2, not to PGR1 as the other compensations are.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 10 (double hours), 11 (triple hours), 17 (holiday), 18 (rest day) and 10C (fixed
    ''' hours) from the time-extra rows. Exempt parts go to EX10, EX17 and EX18, and taxable doubles
    ''' and triples go to PGR1. Only the 10, EX10 and 11 totals are reset here; the others, and
    ''' every Cap1, accumulate onto their incoming values.
    ''' </summary>
    Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOSHRS As CLS_TIEMPoEXTRA_COLLECTION

        ' Without time-extra rows nothing is reset or computed.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS.Item("10").Total = 0
            CONCEPTOS.Item("EX10").Total = 0
            CONCEPTOS.Item("11").Total = 0

            Dim AcumEx As Double = 0
            Dim Dato As CLS_TIEMPoEXTRA
            Dim Obj As CLS_TIEMPoEXTRA
            CONCEPTOSHRS = New CLS_TIEMPoEXTRA_COLLECTION
            Dim X As Integer = 0
            Dim iSemanaAnt As Integer
            ' Merges rows of the same week into one group keyed by the week number as text. Only
            ' consecutive rows are merged, so rows must arrive ordered by week; a week that
            ' reappears later is handled as a new group.
            For Each Obj In mCONCEPTOSHrs
                ' X counts input rows, not weeks, and is later passed to the helper routines as
                ' their Semana argument.
                X += 1
                If Obj.Semana <> iSemanaAnt Then
                    Dato = New CLS_TIEMPoEXTRA
                    Dato.ClaveConcepto = Obj.Semana.ToString
                Else
                    ' Reuses the group already built for this week, so the sums below keep
                    ' accumulating into it.
                    Dato = CONCEPTOSHRS.Item(Obj.Semana.ToString)
                End If
                With Dato
                    .DescansoActuales += Obj.DescansoActuales
                    .DescansoAnteriores += Obj.DescansoAnteriores
                    .DescansoTotal += Obj.DescansoTotal
                    .FestivoActual += Obj.FestivoActual
                    .FestivoAnteriores += Obj.FestivoAnteriores
                    .FestivoTotal += Obj.FestivoTotal
                    .HorasExtraActuales += Obj.HorasExtraActuales
                    .HorasExtraAnteriores += Obj.HorasExtraAnteriores
                    .HorasExtraTotales += Obj.HorasExtraTotales
                    .HorasExtra_fijas += Obj.HorasExtra_fijas
                    .ClavePeriodo = Obj.ClavePeriodo
                    .Semana = Obj.Semana
                    ' Add runs on every row, including rows whose group was fetched from the
                    ' collection.
                    CONCEPTOSHRS.Add(Dato)
                End With
                iSemanaAnt = Obj.Semana
            Next
            Dim iSemanaAct As Integer = 0
            ' The Exento_UMA flag of concept 10 decides, for all concepts in this loop, whether
            ' the weekly cap uses UMA or minimum wage.
            Dim SalarioMinimo As Double = IIf(CONCEPTOS.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            For Each Obj In CONCEPTOSHRS
                ' Categories starting with Q get 10 days of cap and the rest get 5. The cap is
                ' rebuilt for each group; for example, a minimum wage of 200 on a Q period gives
                ' 2000.
                Dim iDiasdelaSemana As Integer = IIf(Mid(PERIODO.Categoria, 1, 1) = "Q", 10, 5)
                Dim MontoSalarioMinimo As Double = SalarioMinimo * iDiasdelaSemana
                ' AcumEx restarts when the week changes, and iSemanaAct is updated only at the end
                ' of a processed group.
                If Obj.Semana <> iSemanaAct Then
                    AcumEx = 0
                End If
                Dim Semana As Double = X
                ' The first 36 hours of a group are paid double and the rest triple; for example,
                ' 40 hours give 36 double and 4 triple.
                Dim MAX As Integer = 36
                With Obj
                    .HorasExtraDobles += IIf(.HorasExtraActuales >= MAX, MAX, .HorasExtraActuales)
                    .HorasExtraTriples += IIf(.HorasExtraActuales >= MAX, .HorasExtraActuales - MAX, 0)

                End With

                ' Dato here is the last group built by the first loop, so its flag decides for
                ' every group.
                If Not Dato.IsSemanaTrunca Then
                    ' Returned array: index 0 is the amount, 1 the exempt part, 2 the taxable
                    ' part, and 3 the running exempt including AcumEx.
                    Dim nDobles() As Double = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Obj.HorasExtraDobles, 0, Semana, AcumEx, CONCEPTOS.Item("10").Exento_UMA)
                    CONCEPTOS.Item("10").Cap1 += Obj.HorasExtraDobles
                    CONCEPTOS.Item("10").Total += nDobles(0)
                    AcumEx += nDobles(3)
                    Dim nAcumDobles = nDobles(1)
                    ' Once the exempt part reaches the remaining cap, only the cap is exempted and
                    ' the cap is used up. On this branch the taxable part is not added to PGR1.
                    If nAcumDobles >= MontoSalarioMinimo Then
                        CONCEPTOS.Item("EX10").Total += MontoSalarioMinimo
                        CONCEPTOS.Item("10").Exento += MontoSalarioMinimo
                        CONCEPTOS.Item("10").Gravado = CONCEPTOS.Item("10").Total - CONCEPTOS.Item("10").Exento
                        MontoSalarioMinimo = 0
                    Else
                        ' Otherwise the exempt part goes to EX10 and 10.Exento, the taxable part
                        ' goes to PGR1, and the cap shrinks; for example, a cap of 1000 and an
                        ' exempt part of 400 leave 600 for the next concepts.
                        CONCEPTOS.Item("EX10").Total += nDobles(1)
                        CONCEPTOS.Item("PGR1").Total += nDobles(2)
                        CONCEPTOS.Item("10").Exento += nDobles(1)
                        CONCEPTOS.Item("10").Gravado = CONCEPTOS.Item("10").Total - CONCEPTOS.Item("10").Exento
                        MontoSalarioMinimo -= nDobles(1)
                        MontoSalarioMinimo = IIf(MontoSalarioMinimo <= 0, 0, MontoSalarioMinimo)
                    End If

                    ' Triple hours are never exempt, and 11.Exento is set to 0 rather than
                    ' accumulated.
                    Dim nTriples() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Obj.HorasExtraTriples)
                    CONCEPTOS.Item("11").Cap1 += Obj.HorasExtraTriples
                    CONCEPTOS.Item("11").Total += nTriples(0)
                    CONCEPTOS.Item("PGR1").Total += nTriples(2)
                    CONCEPTOS.Item("11").Exento = 0
                    CONCEPTOS.Item("11").Gravado = CONCEPTOS.Item("11").Total - CONCEPTOS.Item("11").Exento

                    ' Holiday pay draws on what remains of the same cap after doubles, and its
                    ' index 1 is used as the exempt amount.
                    Dim nFestivo() As Double = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Obj.FestivoActual, 0, Semana, AcumEx, CONCEPTOS.Item("17").Exento_UMA)
                    CONCEPTOS.Item("17").Cap1 += Obj.FestivoActual
                    CONCEPTOS.Item("17").Total += nFestivo(0)
                    AcumEx += nFestivo(3)
                    Dim nAcumFestivo = nFestivo(1)
                    ' Taken when the exempt amount meets the remaining cap, or when cap remains
                    ' and this group has holiday pay. Then the exempt amount is added unchanged
                    ' and the cap is cleared; with no cap left, only Gravado is recomputed.
                    If nAcumFestivo >= MontoSalarioMinimo Or (MontoSalarioMinimo > 0 And CONCEPTOS.Item("17").Total <> 0 And Obj.FestivoActual > 0) Then
                        If MontoSalarioMinimo > 0 Then
                            CONCEPTOS.Item("EX17").Total += nFestivo(1)
                            CONCEPTOS.Item("17").Exento += nFestivo(1)
                            CONCEPTOS.Item("17").Gravado = CONCEPTOS.Item("17").Total - CONCEPTOS.Item("17").Exento
                            MontoSalarioMinimo = 0
                        Else
                            If CONCEPTOS.Item("17").Total <> 0 And nAcumFestivo > 0 Then
                                CONCEPTOS.Item("EX17").Total += 0
                                CONCEPTOS.Item("17").Exento += 0
                                CONCEPTOS.Item("17").Gravado = CONCEPTOS.Item("17").Total - CONCEPTOS.Item("17").Exento
                                MontoSalarioMinimo = 0
                            End If
                        End If
                    Else

                        ' A nonzero exempt amount below the cap is exempted and subtracted from
                        ' the cap, clamped at 0.
                        If nAcumFestivo <> 0 Then
                            CONCEPTOS.Item("EX17").Total += nAcumFestivo
                            CONCEPTOS.Item("17").Exento += nAcumFestivo
                            CONCEPTOS.Item("17").Gravado = CONCEPTOS.Item("17").Total - CONCEPTOS.Item("17").Exento
                            MontoSalarioMinimo -= nAcumFestivo
                            MontoSalarioMinimo = IIf(MontoSalarioMinimo <= 0, 0, MontoSalarioMinimo)
                        Else
                            If CONCEPTOS.Item("17").Total <> 0 And nAcumFestivo > 0 Then
                                CONCEPTOS.Item("EX17").Total += 0
                                CONCEPTOS.Item("17").Exento += 0
                                CONCEPTOS.Item("17").Gravado = CONCEPTOS.Item("17").Total - CONCEPTOS.Item("17").Exento
                                MontoSalarioMinimo = 0
                            End If
                        End If

                    End If


                    ' Rest-day pay compares index 3, the running exempt value, against the cap,
                    ' unlike holiday, which uses index 1.
                    Dim nDescanso() As Double = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Obj.DescansoActuales, 0, Semana, AcumEx, CONCEPTOS.Item("18").Exento_UMA)
                    CONCEPTOS.Item("18").Cap1 += Obj.DescansoActuales
                    CONCEPTOS.Item("18").Total += nDescanso(0)
                    AcumEx += nDescanso(3)
                    Dim nAcumDescanso = nDescanso(3)
                    ' If it reaches the remaining cap, the whole remaining cap is exempted; for
                    ' example, 300 left gives 300 exempt and leaves nothing for fixed hours.
                    If nAcumDescanso >= MontoSalarioMinimo And MontoSalarioMinimo > 0 Then
                        CONCEPTOS.Item("EX18").Total += MontoSalarioMinimo
                        CONCEPTOS.Item("18").Exento += MontoSalarioMinimo
                        CONCEPTOS.Item("18").Gravado = CONCEPTOS.Item("18").Total - CONCEPTOS.Item("18").Exento
                        MontoSalarioMinimo = 0
                    Else
                        If nAcumDescanso > 0 And MontoSalarioMinimo > 0 And nAcumDescanso < MontoSalarioMinimo Then
                            CONCEPTOS.Item("EX18").Total += nDescanso(1)
                            CONCEPTOS.Item("18").Exento += nDescanso(1)
                            CONCEPTOS.Item("18").Gravado = CONCEPTOS.Item("18").Total - CONCEPTOS.Item("18").Exento
                            MontoSalarioMinimo -= nDescanso(1)
                            MontoSalarioMinimo = IIf(MontoSalarioMinimo <= 0, 0, MontoSalarioMinimo)
                        Else
                            ' When no cap is left and the concept has a total, only Gravado is
                            ' refreshed and the cap stays 0.
                            If CONCEPTOS.Item("18").Total <> 0 And nAcumDescanso >= 0 Then
                                CONCEPTOS.Item("EX18").Total += 0
                                CONCEPTOS.Item("18").Exento += 0
                                CONCEPTOS.Item("18").Gravado = CONCEPTOS.Item("18").Total - CONCEPTOS.Item("18").Exento
                                MontoSalarioMinimo = 0
                            End If
                        End If
                    End If

                    ' Fixed hours take whatever cap remains. Their exempt part goes into EX10
                    ' together with double hours, but into 10C.Exento, and AcumEx grows by index 1
                    ' instead of index 3.
                    Dim nHorasExtraFijas() As Double = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, Obj.HorasExtra_fijas, 0, Semana, AcumEx, CONCEPTOS.Item("10C").Exento_UMA)
                    CONCEPTOS.Item("10C").Cap1 += Obj.HorasExtra_fijas
                    CONCEPTOS.Item("10C").Total += nHorasExtraFijas(0)
                    AcumEx += nHorasExtraFijas(1)
                    Dim nAcumExtraFijas = nHorasExtraFijas(1)
                    If nAcumExtraFijas >= MontoSalarioMinimo And MontoSalarioMinimo > 0 Then
                        CONCEPTOS.Item("EX10").Total += MontoSalarioMinimo
                        CONCEPTOS.Item("10C").Exento += MontoSalarioMinimo
                        CONCEPTOS.Item("10C").Gravado = CONCEPTOS.Item("10C").Total - CONCEPTOS.Item("10C").Exento
                        MontoSalarioMinimo = 0
                    Else
                        If nAcumExtraFijas > 0 And MontoSalarioMinimo > 0 And nAcumExtraFijas < MontoSalarioMinimo Then
                            CONCEPTOS.Item("EX10").Total += nHorasExtraFijas(1)
                            CONCEPTOS.Item("10C").Exento += nHorasExtraFijas(1)
                            CONCEPTOS.Item("10C").Gravado = CONCEPTOS.Item("10C").Total - CONCEPTOS.Item("10C").Exento
                            MontoSalarioMinimo -= nHorasExtraFijas(1)
                            MontoSalarioMinimo = IIf(MontoSalarioMinimo <= 0, 0, MontoSalarioMinimo)
                        Else
                            If CONCEPTOS.Item("10C").Total <> 0 And nAcumExtraFijas >= 0 Then
                                CONCEPTOS.Item("EX10").Total += 0
                                CONCEPTOS.Item("10C").Exento += 0
                                CONCEPTOS.Item("10C").Gravado = CONCEPTOS.Item("10C").Total - CONCEPTOS.Item("10C").Exento
                                MontoSalarioMinimo = 0
                            End If
                        End If
                    End If
                    iSemanaAct = Obj.Semana
                End If
            Next
            ' The exempt totals of the three groups feed EXEN. EX17 and EX18 were not reset here,
            ' so any earlier value is included.
            With CONCEPTOS
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Triple hours: an hour is SueldoDiario/8 paid three times, all taxable; for example,
    ''' SueldoDiario 400 and 4 hours give 600 at indexes 0 and 2, with index 1 left at 0. On error a
    ''' message is shown and Nothing is returned, so the caller's indexing fails into its own
    ''' handler.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim varReturn(3) As Double
            If Horas > 0 Then
                varReturn(0) = TRABAJADOR.SueldoDiario / 8 * 3 * Horas
                varReturn(2) = varReturn(0)
                varReturn(2) = varReturn(0)
            End If
            SUB_HORAS_EXTRAS_TRIPLES_01_ = varReturn
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Double hours: the amount is SueldoDiario/8 paid twice per hour. A worker at or below the DF
    ''' minimum wage gets it all exempt; otherwise half is exempt, up to SM times 10 or 5 days.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        'nExentos -> Numero de exentos ya pagados
        'MontoAnterior' monto exentado por la Semana
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim varReturn(4) As Double
            If Horas > 0 Then
                Dim SM As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim Diasdelaquincena As Double = IIf(Mid(PERIODO.Categoria, 1, 1) = "Q", 10, 5)
                Dim SARIOMINIMO As Double = SM * Diasdelaquincena
                varReturn(0) = TRABAJADOR.SueldoDiario / 8 * 2 * Horas
                ' This test uses the DF minimum wage even when the cap is based on UMA.
                If (TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf) Then
                    varReturn(1) = varReturn(0)
                    varReturn(3) = varReturn(0)
                Else
                    ' Example: SueldoDiario 400 and 8 hours give 800. With SM 100 on a 5-day cap
                    ' of 500, half (400) fits, so 400 is exempt and 400 taxable.
                    If varReturn(0) / 2 <= SARIOMINIMO Then
                        varReturn(1) = varReturn(0) / 2
                        varReturn(2) = varReturn(0) / 2
                        varReturn(3) = varReturn(0) / 2
                    Else
                        varReturn(1) = SARIOMINIMO
                        varReturn(2) = varReturn(0) - SARIOMINIMO
                        varReturn(3) = SARIOMINIMO
                    End If

                End If
                ' Keeps the running exempt within the cap: with AcumEx 300 and 400 more against a
                ' cap of 500, the exempt part becomes 200 and index 3 becomes 500. Index 2 is not
                ' recomputed.
                If AcumEx + varReturn(3) > SARIOMINIMO Then
                    varReturn(1) = SARIOMINIMO - AcumEx
                    If varReturn(1) < 0 Then varReturn(1) = 0
                    varReturn(3) = SARIOMINIMO
                Else
                    varReturn(3) = AcumEx + varReturn(3)
                End If

            End If
            SUB_HORAS_EXTRAS_DOBLES_P_ = varReturn
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed hours: an hour is SueldoDiario/7 paid double. The cap is fixed at SM times 5 whatever
    ''' the period category, and there is no AcumEx adjustment, so index 3 is only this call's
    ''' exempt part.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        'nExentos -> Numero de exentos ya pagados
        'MontoAnterior' monto exentado por la Semana
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim varReturn(4) As Double
            If Horas > 0 Then
                Dim SM As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim SARIOMINIMO As Double = SM * 5
                varReturn(0) = TRABAJADOR.SueldoDiario / 7 * 2 * Horas
                If (TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf) Then
                    varReturn(1) = varReturn(0)
                    varReturn(3) = varReturn(0)
                Else
                    ' Example: SueldoDiario 350 and 7 hours give 700. Half of that, 350, is exempt
                    ' if it fits within the cap, and the rest is taxable.
                    If varReturn(0) / 2 <= SARIOMINIMO Then
                        varReturn(1) = varReturn(0) / 2
                        varReturn(2) = varReturn(0) / 2
                        varReturn(3) = varReturn(0) / 2
                    Else
                        varReturn(1) = SARIOMINIMO
                        varReturn(2) = varReturn(0) - SARIOMINIMO
                        varReturn(3) = SARIOMINIMO
                    End If

                End If

            End If
            SUB_HORAS_EXTRAS_FIJAS_P_ = varReturn
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

End Class
