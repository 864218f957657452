' Fills the Total, Exento, Gravado and Cap fields of entries in a CLS_COLLECTION_CONCEPTOS, keyed
' by short string codes, for a worker, a period and a CLS_FINIQUITO record.
' ProcesarCalculoFiniquito drives one run: day counts, then earnings and the 20A to 33 entries,
' their Exento split, savings, aggregates, tax, deductions, provisions and closing totals, in an
' order where later steps read totals that earlier steps wrote. Several routines add to shared
' running totals such as PGR1, PGR2, EXEN and EX44, so each should run once per collection. The
' routines here prefer captured Cap values over computed ones and show exceptions in a message box
' instead of raising them.
Imports System.Math
Imports Procnasa.Utiles
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports Minetra
Imports Procnasa
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Public Class CLS_NOMINA_BASE_fin : Inherits CLS_NOMINA_BASE

    Dim OPERACION As String

    ''' <summary>
    ''' Computes entries 10, 11, 17 and 18 from the daily salary and splits 10, 17 and 18 into
    ''' Exento and Gravado against one shared limit, recording the exempt parts in EX10, EX17 and
    ''' EX18 and adding the rest to PGR1. The blocks must keep this order: the 17 test subtracts
    ''' EX10 from the limit and the 18 test subtracts both EX10 and EX17, so each later entry only
    ''' gets what the earlier ones left.
    ''' </summary>
    Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Dim iFactor As Integer
        Dim dSalarioMinimo As Double
        Dim dMontoMaximo As Double

        Try

            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO

                ' Only 10, 11 and EX10 are cleared on entry; 17, 18, EX17 and EX18 keep whatever
                ' they held when their entries are not captured, and EX17 and EX18 are still added
                ' into EXEN at the end. Clearing EX10 matters because the 17 and 18 limits
                ' subtract it.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' iFactor depends only on entry 10's Cap1 but also scales the limits for 17 and
                ' 18. Cap1 below 9, including 0, gives 1; anything else gives 2. Example with a
                ' minimum of 200: Cap1 = 6 gives a limit of 200 * 5 * 1 = 1000, while Cap1 = 10
                ' gives 200 * 5 * 2 = 2000.
                iFactor = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then
                    dSalarioMinimo = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                    dMontoMaximo = dSalarioMinimo * 5 * iFactor
                    If .Item("10").Cap1 <> 0 Then
                        ' Cap1 is read as hours paid at twice the hourly rate, taken as the daily
                        ' salary over 8. Example: daily 400 and Cap1 3 give 400 / 8 = 50, times 2
                        ' = 100, times 3 = 300. A zero Cap1 switches to Cap2 as a ready amount, so
                        ' Cap2 is ignored whenever Cap1 is set.
                        .Item("10").Total = TRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    Else
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' At or below the minimum the whole amount is exempt: EX10 and Exento equal
                    ' Total, Gravado is 0 and nothing reaches PGR1. Only above the minimum does
                    ' the half-and-limit rule below apply.
                    If TRABAJADOR.SueldoDiario <= dSalarioMinimo Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Above the minimum, half the amount is exempt as long as that half fits
                        ' the limit. Example with limit 1000: Total 300 gives half 150, so EX10 =
                        ' 150 and PGR1 grows by 150; Total 2400 gives half 1200, over the limit,
                        ' so EX10 = 1000 and PGR1 grows by 2400 - 1000 = 1400.
                        If .Item("10").Total / 2 <= dMontoMaximo Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = dMontoMaximo
                            .Item("PGR1").Total += (.Item("10").Total - dMontoMaximo)
                            .Item("10").Exento = dMontoMaximo
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                If .Item("11").Capturado Then
                    ' Entry 11 uses three times the hourly rate with Cap1 as hours and has no
                    ' limit or salary test: it is wholly Gravado and all of it is added to PGR1.
                    ' Example: daily 400 and Cap1 2 give 50 * 3 * 2 = 300.
                    .Item("11").Total = TRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                If .Item("17").Capturado Then
                    dSalarioMinimo = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                    dMontoMaximo = dSalarioMinimo * 5 * iFactor
                    If .Item("17").Cap1 <> 0 Then
                        ' Unlike entry 10, Cap1 here multiplies the full daily salary, not an
                        ' hourly rate: daily 400 and Cap1 1 give 400 * 2 * 1 = 800. Cap2 is the
                        ' fallback amount when Cap1 is 0.
                        .Item("17").Total = TRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    Else
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    If TRABAJADOR.SueldoDiario <= dSalarioMinimo Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Half of 17 is exempt only if it still fits beside EX10. Example with
                        ' limit 1000 and EX10 600: Total 1000 gives 500 + 600 = 1100, over the
                        ' limit, so EX17 = 1000 - 600 = 400 and PGR1 grows by 1000 - 400 = 600. In
                        ' this branch EX10 is either 0 or was set under the same salary test and
                        ' limit, so it is at most the limit and EX17 does not go below zero.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= dMontoMaximo Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = dMontoMaximo - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = dMontoMaximo - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                If .Item("18").Capturado Then
                    dSalarioMinimo = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                    dMontoMaximo = dSalarioMinimo * 5 * iFactor
                    If .Item("18").Cap1 <> 0 Then
                        .Item("18").Total = TRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    Else
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    If TRABAJADOR.SueldoDiario <= dSalarioMinimo Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Entry 18 gets what 10 and 17 left of the limit. Example with limit 1000,
                        ' EX10 400 and EX17 300: Total 800 gives 400 + 400 + 300 = 1100, so EX18 =
                        ' 1000 - 400 - 300 = 300 and PGR1 grows by 800 - 300 = 500.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= dMontoMaximo Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = dMontoMaximo - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = dMontoMaximo - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If

                ' EXEN is only added to here, never reset, so it must already hold the other
                ' exempt amounts of this run, and running the method twice on one collection would
                ' count these amounts twice.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With

        Catch ex As Exception
            ' An exception stops the method where it happened; entries written so far keep their
            ' values and the caller is not told.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes entry 19 from one of three inputs, checked in order: Cap3 as a ready amount, Cap2
    ''' as a day count, or Cap1 as a day count subject to exclusions by worker type, department,
    ''' position and rest day. In each case the exempt part is capped at the minimum from
    ''' GetSalarioMinimo_ times a day count, written to EX19 and Exento, and the excess is added to
    ''' PGR1. The first nonzero input wins, so a Cap3 amount hides any Cap2 or Cap1.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim Vigentes As Double
                Dim dSalarioMinimo As Double
                Vigentes = .Item("DVIG").Total - .Item("DAUS").Total

                ' With no Cap value set and Capturado false, entry 19 and EX19 keep their previous
                ' values, but the addition to EXEN after the With block still runs with whatever
                ' EX19 holds.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Cap3 <> 0 Or .Item("19").Capturado Then
                    If (.Item("19").Cap3 <> 0) Then
                        .Item("19").Total = .Item("19").Cap3
                        dSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' The Cap3 amount is capped using Cap2 as the day count, not Cap1.
                        ' Example: Cap3 500, Cap2 2 and minimum 200 give a cap of 400, so EX19 =
                        ' 400 and PGR1 grows by 100. With Cap2 at 0 the cap is 0 and any positive
                        ' Cap3 goes wholly to PGR1.
                        If .Item("19").Total > dSalarioMinimo * .Item("19").Cap2 Then
                            .Item("EX19").Total = dSalarioMinimo * .Item("19").Cap2
                            .Item("PGR1").Total += (.Item("19").Total - (dSalarioMinimo * .Item("19").Cap2))
                            .Item("19").Exento = dSalarioMinimo * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf (.Item("19").Cap2 <> 0) Then
                        ' The amount is days times daily salary times gPARAMS02.PrimaDominical.
                        ' Example: Cap2 2, daily 400 and a factor of 0.25 give 200; the cap is 2 *
                        ' 200 = 400, so all 200 is exempt and nothing is added to PGR1.
                        .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
                        dSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        If .Item("19").Total > dSalarioMinimo * .Item("19").Cap2 Then
                            .Item("EX19").Total = dSalarioMinimo * .Item("19").Cap2
                            .Item("PGR1").Total += (.Item("19").Total - (dSalarioMinimo * .Item("19").Cap2))
                            .Item("19").Exento = dSalarioMinimo * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then

                        ' Only a whole listed key excludes the worker, and a blank key never does.
                        ' Exiting here also skips adding EX19 to EXEN below.
                        If mTRABAJADOR.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then Exit Function
                        If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                        If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                        ' A worker whose Descanso1 or Descanso2 is DOMINGO after trimming is
                        ' excluded the same way. Only the Cap1 path applies these exclusions, so
                        ' Cap2 or Cap3 input pays regardless of worker type, department, position
                        ' or rest day.
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then Exit Function

                        ' Same formula and cap as the Cap2 branch, with Cap1 as the day count:
                        ' Cap1 3, daily 600 and a factor of 0.25 give 450 against a cap of 3 * 200
                        ' = 600, so all 450 is exempt.
                        .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
                        dSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        If .Item("19").Total > dSalarioMinimo * .Item("19").Cap1 Then
                            .Item("EX19").Total = dSalarioMinimo * .Item("19").Cap1
                            .Item("PGR1").Total += (.Item("19").Total - (dSalarioMinimo * .Item("19").Cap1))
                            .Item("19").Exento = dSalarioMinimo * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    End If
                End If
            End With

            ' Runs on every path that reaches it, including when entry 19 had no input at all,
            ' adding whatever EX19 holds at that point.
            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX19").Total

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & ex.Message)
        End Try
        Exit Function

    End Function

    ''' <summary>
    ''' Computes entry 20A, sets DVAC from its Cap1 and then seeds entry 21. Captured input wins:
    ''' Cap1 days times daily salary, or Cap2 as an amount. Otherwise a key other than F09 yields a
    ''' proportional day count since the last anniversary, while F09 reads a day count from the
    ''' factor table by whole years of service. On every path 20A is wholly Gravado.
    ''' </summary>
    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try

            If mCONCEPTOS.Item("20A").Capturado Then
                If mCONCEPTOS.Item("20A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("20A").Total = (mCONCEPTOS.Item("20A").Cap1 * TRABAJADOR.SueldoDiario)
                Else
                    mCONCEPTOS.Item("20A").Total = mCONCEPTOS.Item("20A").Cap2
                End If
                CONCEPTOS.Item("20A").Exento = 0
                CONCEPTOS.Item("20A").Gravado = CONCEPTOS.Item("20A").Total - CONCEPTOS.Item("20A").Exento
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    Dim iDias As Integer
                    Dim dVacacionesProporcion As Double = 0
                    Dim dAniversario As Date
                    Dim dFactor_de_Proporcion As Double
                    Dim dTotalmonto As Double
                    Dim dExento As Double
                    ' fnUltimoAniversario gives a date from FechaIngreso; when that date is after
                    ' FechaBaja the start steps back one year, so counting begins at the previous
                    ' anniversary when the returned one was not yet reached at FechaBaja.
                    dAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < dAniversario Then
                        dAniversario = dAniversario.AddYears(-1)
                    End If
                    ' Both ends count: an anniversary on 1 March and FechaBaja on 30 March give 29
                    ' + 1 = 30 days.
                    iDias = DateDiff(DateInterval.Day, dAniversario, mFINIQUITO.FechaBaja) + 1
                    ' Days earned per calendar day are PrestacionVacaciones / 365. Example: 12
                    ' days of entitlement over 30 days gives 12 / 365 * 30 = 0.986 days, and at a
                    ' daily salary of 400 a total of 394.52. Cap1 keeps the fractional 0.986,
                    ' which becomes DVAC and entry 21's Cap1.
                    dFactor_de_Proporcion = TRABAJADOR.PrestacionVacaciones / 365
                    dVacacionesProporcion = dVacacionesProporcion + (dFactor_de_Proporcion * iDias)
                    dTotalmonto = dVacacionesProporcion * TRABAJADOR.SueldoDiario
                    dExento = (dTotalmonto + mCONCEPTOS.Item("20A").Total) * (TRABAJADOR.PrestacionPrimaVacacional / 100)
                    mCONCEPTOS.Item("20A").Cap1 = dVacacionesProporcion
                    mCONCEPTOS.Item("20A").Total = dTotalmonto
                    mCONCEPTOS.Item("20A").Exento = 0
                    mCONCEPTOS.Item("20A").Gravado = mCONCEPTOS.Item("20A").Total - mCONCEPTOS.Item("20A").Exento

                    ' Clearing 21 here makes the seeding step at the end copy the new day count
                    ' into 21 and mark it captured, so a manual 21 Cap1 is replaced on this path.
                    ' If 21 has a nonzero Cap3 the seeding is skipped and 21 is left with Cap1 0
                    ' and not captured.
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        Dim iDias As Integer
                        Dim dDias As Integer
                        Dim dVacacionesDif As Double = 0
                        Dim dtAntiguedad As DataTable
                        Dim drAntiguedad As DataRow
                        ' The integer division on the next line drops the fraction of a year.
                        ' Example: 800 days gives 2.19, stored as 2; 600 days gives 1.64, stored
                        ' as 1.
                        iDias = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        iDias = iDias \ 365
                        iDias = Convert.ToInt32(Math.Truncate(CDec(iDias)))
                        ' Service under one full year counts as one year for the table lookup: 200
                        ' days gives 0 years, raised to 1.
                        iDias = IIf(iDias <= 0, 1, iDias)
                        ' FactoresDiferentes is queried with the company key, the fixed keys SAE
                        ' and SA and the years; only the first row is read. A Nothing table leaves
                        ' the day count at 0; an empty table makes Rows(0) throw, which the Catch
                        ' reports, leaving 20A as it was and skipping DVAC and the seeding of 21.
                        dtAntiguedad = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", iDias)
                        If Not dtAntiguedad Is Nothing Then
                            drAntiguedad = dtAntiguedad.Rows(0)
                            ' A null VACACIONES_DIF counts as 0, giving a zero 20A total.
                            dVacacionesDif = IIf(Not IsDBNull(drAntiguedad("VACACIONES_DIF")), drAntiguedad("VACACIONES_DIF"), 0)
                        End If
                        mCONCEPTOS.Item("20A").Cap1 = dVacacionesDif
                        mCONCEPTOS.Item("20A").Total = dVacacionesDif * TRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("20A").Exento = 0
                        mCONCEPTOS.Item("20A").Gravado = mCONCEPTOS.Item("20A").Total - mCONCEPTOS.Item("20A").Exento

                    End If
                End If
            End If

            ' DVAC takes Cap1 on every path, so a 20A captured through Cap2 alone gives DVAC = 0
            ' even though 20A has a total.
            mCONCEPTOS.Item("DVAC").Total = mCONCEPTOS.Item("20A").Cap1

            ' Entry 21 is seeded only when it has neither a nonzero Cap3 nor the captured flag and
            ' its Cap1 is 0; setting Capturado makes p_21_PRIMA_VACACIONAL_FIN_ take its captured
            ' route with this day count. Example: 20A Cap1 0.986 becomes 21 Cap1 0.986 with
            ' Capturado True.
            If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    mCONCEPTOS.Item("21").Cap1 = mCONCEPTOS.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
        Exit Function

    End Function

    ''' <summary>
    ''' Chooses between the captured and proportional helpers for entry 21. The captured route is
    ''' taken when 21 is flagged captured, as p_20A_VacacionesProporcion does when it seeds 21, or
    ''' has a nonzero Cap3. Before that route, Cap2 is overwritten with TRABAJADOR.f_pvaca, so any
    ''' Cap2 entered by hand is replaced.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    .Item("21").Cap2 = TRABAJADOR.f_pvaca
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, mCONCEPTOS, CONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, mCONCEPTOS, CONCEPTOSANUALES)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes entry 30 and splits it against a yearly exempt limit. Captured input wins: Cap1
    ''' days times daily salary, else Cap2, else 0. Otherwise a key other than F09 gives a
    ''' proportional amount for this year's days less absences, and F09 reads whole days from the
    ''' factor table by years of service. The limit step after the branches runs on every path,
    ''' including captured ones, and sends the excess to PGR2 rather than PGR1.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            With mCONCEPTOS

                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = mTRABAJADOR.SueldoDiario * .Item("30").Cap1
                    Else
                        If .Item("30").Cap2 <> 0 Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If

                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        Dim iDias As Integer
                        Dim dAniversario As Date
                        ' Counting starts on 1 January of the year of FechaBaja, or at
                        ' FechaIngreso when hired later that year.
                        dAniversario = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                        If mFINIQUITO.FechaIngreso >= dAniversario Then
                            dAniversario = mFINIQUITO.FechaIngreso
                        End If

                        Dim dFactor_de_Proporcion As Double
                        Dim dAguinaldoProporcion As Double = 0
                        Dim dTotalmonto As Double
                        Dim dFaltas As Integer
                        Dim tAusentismos As DataTable
                        Dim selAusentismos() As DataRow
                        ' Only absences of types F, P, X and S inside the counting window reduce
                        ' the days; when GetAusentismos returns Nothing, dFaltas stays 0.
                        tAusentismos = mTRABAJADOR.GetAusentismos()
                        Dim Criterio As String

                        If Not tAusentismos Is Nothing Then
                            ' Both dates are inclusive in the DataTable.Select expression, and
                            ' every matching row counts, so two rows on the same date count as two
                            ' days.
                            Criterio = "(fecha_ausentismo>=#" & Format(dAniversario, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            selAusentismos = tAusentismos.Select(Criterio)
                            dFaltas = selAusentismos.Length
                        End If

                        ' Example: a window from 1 January to 31 March gives DateDiff 89; 4
                        ' absences leave 85, and the +1 for the inclusive end gives 86. With
                        ' PrestacionAguinaldo 15 the factor is 15 / 365, so Cap1 = 3.534 days and
                        ' at a daily salary of 400 the total is 1413.70.
                        iDias = DateDiff(DateInterval.Day, dAniversario, mFINIQUITO.FechaBaja)
                        iDias = iDias - dFaltas
                        ' When FechaIngreso is later than FechaBaja, the window starts after
                        ' FechaBaja and the count is forced to 0 instead of going negative.
                        If (mFINIQUITO.FechaBaja >= dAniversario) Then iDias = iDias + 1 Else iDias = 0

                        dFactor_de_Proporcion = CDbl(mTRABAJADOR.PrestacionAguinaldo / 365)
                        dAguinaldoProporcion = iDias
                        dTotalmonto = dFactor_de_Proporcion * dAguinaldoProporcion * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("30").Cap1 = dFactor_de_Proporcion * dAguinaldoProporcion
                        mCONCEPTOS.Item("30").Total = dTotalmonto

                    Else
                        If mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            Dim iDias As Integer
                            Dim dDias As Integer
                            ' dAguinaldoDif is an Integer, so a fractional AGUINALDO_DIF is
                            ' rounded to a whole number when stored, unlike the Double used for
                            ' VACACIONES_DIF in p_20A_VacacionesProporcion.
                            Dim dAguinaldoDif As Integer
                            Dim dtAntiguedad As DataTable
                            Dim drAntiguedad As DataRow
                            iDias = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                            iDias = iDias \ 365
                            iDias = Convert.ToInt32(Math.Truncate(CDec(iDias)))
                            iDias = IIf(iDias <= 0, 1, iDias)
                            dAguinaldoDif = 0
                            dtAntiguedad = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", iDias)
                            If Not dtAntiguedad Is Nothing Then
                                drAntiguedad = dtAntiguedad.Rows(0)
                                dAguinaldoDif = IIf(Not IsDBNull(drAntiguedad("AGUINALDO_DIF")), drAntiguedad("AGUINALDO_DIF"), 0)
                            End If
                            .Item("30").Cap1 = dAguinaldoDif
                            .Item("30").Total = dAguinaldoDif * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If

                Dim MontoMaximo As Double

                ' The limit is 30 times the minimum from GetSalarioMinimo_, less EX30 already
                ' accumulated this year, and never below 0. Example: minimum 200 gives 6000; with
                ' 1500 accumulated it is 4500, so a total of 5000 gives EX30 = 4500 and PGR2 grows
                ' by 500. A total at or under the limit is wholly exempt and adds 0 to PGR2.
                MontoMaximo = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30)
                MontoMaximo = MontoMaximo - mANUALES.Item("EX30").AcumuladoAnual
                MontoMaximo = IIf(MontoMaximo < 0, 0, MontoMaximo)

                If .Item("30").Total > MontoMaximo Then
                    .Item("EX30").Total = MontoMaximo
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = MontoMaximo
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
        Exit Function

    End Function

    'INDEMNIZACION CONSTITUCIONAL 3 MESES DE SUELDO INTEGRADO
    Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Computes entry 32 as days in Cap1 and an amount in Total; Exento and Gravado are left
        ' for c_EXENTOS_INDEMNIZACION_. Under key F05 captured values are ignored and the
        ' FINIQUITO fields are used, priced at this entry's Cap3 instead of the daily salary. The
        ' FINIQUITO sources are tried in order: AntiguedadMonto, IndemnizacionMeses as 30-day
        ' months, IndeminizacionDias, AntiguedadDias; when all are 0, Cap1 and Total keep their
        ' previous values.
        Try

            With mCONCEPTOS.Item("32")

                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then

                    ' Captured input on a key other than F05: Cap1 days times daily salary, else
                    ' Cap2 as an amount, else 0.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            .Total = 0
                        End If
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' A ready amount is turned back into days for Cap1: AntiguedadMonto
                            ' 36000 at a daily salary of 400 gives Cap1 = 90.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        Else
                            If mFINIQUITO.IndemnizacionMeses <> 0 Then
                                ' Months count as 30 days each: IndemnizacionMeses 3 gives Cap1 =
                                ' 90 and, at 400 a day, Total = 36000.
                                .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                                .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                            Else
                                If mFINIQUITO.IndeminizacionDias <> 0 Then
                                    .Cap1 = mFINIQUITO.IndeminizacionDias
                                    .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                                Else
                                    If mFINIQUITO.AntiguedadDias <> 0 Then
                                        .Cap1 = mFINIQUITO.AntiguedadDias
                                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                                    End If
                                End If
                            End If
                        End If
                    Else
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Under F05 the day rate is this entry's own Cap3, so Cap3 has to hold
                            ' a rate before this runs: AntiguedadMonto 45000 with Cap3 500 gives
                            ' Cap1 = 90, and IndemnizacionMeses 3 with Cap3 500 gives Total =
                            ' 45000. A Cap3 of 0 makes the amount 0 on the month and day paths.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        Else
                            If mFINIQUITO.IndemnizacionMeses <> 0 Then
                                .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                                .Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3
                            Else
                                If mFINIQUITO.IndeminizacionDias <> 0 Then
                                    .Cap1 = mFINIQUITO.IndeminizacionDias
                                    .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                                Else
                                    If mFINIQUITO.AntiguedadDias <> 0 Then
                                        .Cap1 = mFINIQUITO.AntiguedadDias
                                        .Total = mFINIQUITO.AntiguedadDias * .Cap3
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    'INDEMNIZACION VEINTE DIAS POR AÑO
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        ' Computes entry 32A. Captured input wins: Cap1 days times daily salary, else Cap2, else
        ' 0. Otherwise the same day formula applies when the key is F03 or when
        ' mTRABAJADOR.Antiguedad is 15 or more; with neither, 32A keeps its previous Cap1 and
        ' Total. Exento is set to 0 here and replaced later by c_EXENTOS_INDEMNIZACION_.
        Try

            With mCONCEPTOS

                Dim dAntiguedad As Double
                Dim dSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                If mCONCEPTOS.Item("32A").Capturado Then

                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    Else
                        If mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                            mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                        Else
                            mCONCEPTOS.Item("32A").Total = 0
                        End If

                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        dAntiguedad = mFINIQUITO.AntiguedadDias
                        dAntiguedad = dAntiguedad / 365
                        ' Years of service from AntiguedadDias / 365 are rounded up to the next
                        ' whole year when the fraction is 0.49 or more and kept fractional
                        ' otherwise. Example: 1000 days give 2.740, fraction 0.740, so 3; 800 days
                        ' give 2.192, fraction 0.192, so 2.192 stays.
                        If (dAntiguedad - Convert.ToDouble(Math.Truncate(CDec(dAntiguedad))) >= 0.49) Then
                            dAntiguedad = Math.Truncate(CDec(dAntiguedad)) + 1
                        Else
                            dAntiguedad = mFINIQUITO.AntiguedadDias / 365
                        End If
                        ' Cap1 multiplies those years by mTRABAJADOR.Antiguedad * 365, and Total
                        ' prices Cap1 at the daily salary.
                        mCONCEPTOS.Item("32A").Cap1 = dAntiguedad * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If

                    ' Same formula as the F03 block, applied for any key when Antiguedad is 15 or
                    ' more; when both conditions hold, the values written by this block are the
                    ' ones kept.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        dAntiguedad = mFINIQUITO.AntiguedadDias
                        dAntiguedad = dAntiguedad / 365
                        If (dAntiguedad - Convert.ToDouble(Math.Truncate(CDec(dAntiguedad))) >= 0.49) Then
                            dAntiguedad = Math.Truncate(CDec(dAntiguedad)) + 1
                        Else
                            dAntiguedad = mFINIQUITO.AntiguedadDias / 365
                        End If
                        mCONCEPTOS.Item("32A").Cap1 = dAntiguedad * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If

                End If

                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry 32B takes Cap1 as its amount only when captured; otherwise its Total is left as found.
    ''' Exento 0 makes the whole Total Gravado. 32B is not part of the shared limit in
    ''' c_EXENTOS_INDEMNIZACION_, whose EX32B holds entry 33's share.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                End If
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    'Prima Antigüedad
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        ' Computes entry 33 with the day rate capped at twice gPARAMS02.SalarioMinimoZona rather
        ' than GetSalarioMinimo_. Captured: Cap1 days at the capped rate, else Cap2, else 0. Not
        ' captured, only key F03 computes it, as FINIQUITO Antiguedad times PrimaAntiguedad times
        ' the capped rate; other keys leave 33 as found. Exento and Gravado are set later by
        ' c_EXENTOS_INDEMNIZACION_.
        Try

            With mCONCEPTOS
                Dim dAntiguedad As Double
                Dim dSalarioMinimo As Double = gPARAMS02.SalarioMinimoZona

                If mCONCEPTOS.Item("33").Capturado Then
                    If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                        If mTRABAJADOR.SueldoDiario > dSalarioMinimo * 2 Then
                            mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (dSalarioMinimo * 2)
                        Else
                            mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If

                    Else
                        If mCONCEPTOS.Item("33").Cap2 <> 0 Then
                            mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                        Else
                            mCONCEPTOS.Item("33").Total = 0
                        End If
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        dAntiguedad = mFINIQUITO.Antiguedad
                        ' Example: SalarioMinimoZona 200 caps the rate at 400; a daily salary of
                        ' 500 uses 400, so Antiguedad 5 and PrimaAntiguedad 12 give 400 * 12 * 5 =
                        ' 24000. A salary of exactly 400 takes the other branch with the same
                        ' result.
                        If mTRABAJADOR.SueldoDiario > dSalarioMinimo * 2 Then
                            mCONCEPTOS.Item("33").Cap1 = dAntiguedad
                            mCONCEPTOS.Item("33").Total = dSalarioMinimo * 2 * mFINIQUITO.PrimaAntiguedad * dAntiguedad
                        Else
                            mCONCEPTOS.Item("33").Cap1 = dAntiguedad
                            mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * dAntiguedad
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry 40B takes Cap1 when captured; otherwise its Total stays as found, which may be the
    ''' amount p_41C_PREMIO_ASISTENCIA_CC_FIN_ copied into it. Either way the whole Total is added
    ''' to PGR1 and is Gravado, so what reaches PGR1 depends on whether that routine ran first.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR


                If .Item("40B").Capturado Then .Item("40B").Total = .Item("40B").Cap1
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch WEx As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & WEx.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured 41A takes Cap2 when nonzero, else Cap1, and copies the result into 53E. Not
    ''' captured, 41A and 53E keep their previous values, yet 41A's Total is still added to PGR1 and
    ''' made wholly Gravado.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("41A").Capturado Then
                    If Not mCONCEPTOS.Item("41A").Cap2 = 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With
        Catch WEx As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & WEx.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured 41C is Cap1 days at the daily salary, copied into 40B with 40B wholly Gravado: Cap1
    ''' 2 at 400 gives 800 in both. Only 41C's Total is added to PGR1 here, and that happens even
    ''' when 41C is not captured.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * trabajador.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If

                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With
        Catch WEx As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & WEx.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes entry 44, wholly exempt, and EX44. Captured: the first nonzero of Cap1, Cap2 and
    ''' Cap3. Otherwise the balance under key 54 plus this run's 42 total. This method sets EX44
    ''' with =, while p_44A_LiquidacionFondoAhorroEmpresa adds to it when not captured, so 44 must
    ''' run first for EX44 to hold both parts.
    ''' </summary>
    Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    If .Cap1 <> 0 Then .Total = .Cap1 _
                    Else If .Cap2 <> 0 Then .Total = .Cap2 _
                    Else If .Cap3 <> 0 Then .Total = .Cap3 _
                    Else .Total = 0
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' Without a 54 balance, Total and Exento keep their previous values and 42's
                    ' total is added on top. Example: balance 5000 and a 42 total of 300 give
                    ' Total = Exento = EX44 = 5300.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total ' Aportación del trabajador
                    .Exento += mCONCEPTOS.Item("42").Total ' Aportación del trabajador
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch WEx As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & WEx.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as entry 44, with the balance under key 54A and this run's 42 total added
    ''' again. Not captured, its Exento is added to EX44, so EX44 ends as both exempt amounts, for
    ''' example 5300 + 5300 = 10600. Captured, EX44 is replaced by 44A's amount alone.
    ''' </summary>
    Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then .Total = .Cap1 _
                    Else If .Cap2 <> 0 Then .Total = .Cap2 _
                    Else If .Cap3 <> 0 Then .Total = .Cap3 _
                    Else .Total = 0
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total ' Aportación del trabajador
                    .Exento += mCONCEPTOS.Item("42").Total ' Aportación del trabajador
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch WEx As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & WEx.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the 45 amount for the payroll days and, unless Cap2 is set, the exempt part EX49
    ''' against a day-based limit, adding the rest to PGR1. The day count prefers DNOM and uses DVIG
    ''' only when DNOM is 0; SEPD and DPEND are then added, so these day entries must be filled
    ''' before this runs.
    ''' </summary>
    Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim DiasVig As Double
            DiasVig = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
            DiasVig = DiasVig + CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
            Dim iDiasNomina As Integer
            ' Example: DVIG 15, DNOM 0, SEPD 2 and DPEND 1 give 15 + 2 + 1 = 18 days; DVIG 15 with
            ' DNOM 14 gives 14 + 2 + 1 = 17. With both DVIG and DNOM at 0 the count starts at 0.
            If mCONCEPTOS.Item("DVIG").Total <> 0 And mCONCEPTOS.Item("DNOM").Total = 0 Then
                iDiasNomina = CInt(mCONCEPTOS.Item("DVIG").Total)
            ElseIf mCONCEPTOS.Item("DVIG").Total = 0 And mCONCEPTOS.Item("DNOM").Total <> 0 Then
                iDiasNomina = CInt(mCONCEPTOS.Item("DNOM").Total)
            ElseIf mCONCEPTOS.Item("DVIG").Total <> 0 And mCONCEPTOS.Item("DNOM").Total <> 0 Then
                iDiasNomina = CInt(mCONCEPTOS.Item("DNOM").Total)
            End If
            ' Sumar los días de Septimo Día y días pendientes
            iDiasNomina = iDiasNomina + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
            Dim dVDespensa As Double
            Dim dImporteVales As Double
            Dim mMontoMaximoExentoXDia As Double
            Dim mMontoMaximoExento As Double
            Dim mMontoMaximoExentoXMes As Double
            Dim mMontoExtraFiniquito As Double
            Dim dSalarioMinimo As Double
            Dim dPorcentageAplicar As Double
            dSalarioMinimo = gPARAMS02.SalarioMinimoZona
            ' The limit is SalarioMinimoZona times 30, divided by 30 and multiplied by the days,
            ' which equals SalarioMinimoZona per day: 200 and 18 days give 3600.
            mMontoMaximoExento = dSalarioMinimo * 30
            mMontoMaximoExento = mMontoMaximoExento / 30 * iDiasNomina
            mMontoExtraFiniquito = 0
            mCONCEPTOS.Item("45").Total = mMontoExtraFiniquito
            If mCONCEPTOS.Item("45").Capturado Then
                mMontoExtraFiniquito = mCONCEPTOS.Item("45").Cap1
            Else
                ' Not captured, the rate is gPARAMS02.ValesDespensaSp for a TipoTrabajador
                ' starting with S and ValesDespensaCp otherwise, applied to daily salary times
                ' days: 400 * 18 * 0.1 = 720. Captured, Cap1 is the amount.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    dPorcentageAplicar = gPARAMS02.ValesDespensaSp
                Else
                    dPorcentageAplicar = gPARAMS02.ValesDespensaCp
                End If
                mMontoExtraFiniquito = (mTRABAJADOR.SueldoDiario * iDiasNomina) * dPorcentageAplicar
            End If
            mCONCEPTOS.Item("45").Total = mMontoExtraFiniquito
            ' A nonzero Cap2 on 45 skips the whole exempt split, leaving EX49, EXEN, PGR1 and
            ' entry 49 untouched even though 45's Total was set.
            If mMontoExtraFiniquito <> 0 And mCONCEPTOS.Item("45").Cap2 = 0 Then
                If mMontoMaximoExento > 0 Then
                    If (mMontoExtraFiniquito + mANUALES.Item("45").AcumuladoMensual) > mMontoMaximoExento Then
                        mMontoExtraFiniquito = mMontoMaximoExento
                    End If
                End If
                If mMontoExtraFiniquito - Convert.ToDouble(Math.Truncate(CDec(mMontoExtraFiniquito))) > 0.5 Then
                    mMontoExtraFiniquito = Math.Truncate(CDec(mMontoExtraFiniquito)) + 1
                Else
                    mMontoExtraFiniquito = Math.Truncate(CDec(mMontoExtraFiniquito))
                End If
                ' The exempt part is the whole 45 total while it plus this month's accumulated 45
                ' stays within the day-based limit. Otherwise it is what the accumulated 45 left of
                ' the limit, never below zero. Example:
                ' total 600, accumulated 500, limit 1500, so 600 is exempt.
                dVDespensa = IIf((mCONCEPTOS.Item("45").Total + mANUALES.Item("45").AcumuladoMensual) <= mMontoMaximoExento, mCONCEPTOS.Item("45").Total, Math.Max(0, mMontoMaximoExento - mANUALES.Item("45").AcumuladoMensual))
                mCONCEPTOS.Item("EX49").Total = dVDespensa
                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX49").Total
                ' Example: Total 1200, accumulated 500 and limit 1500 give 1700, over the limit,
                ' so EX49 = 1500 - 500 = 1000 and PGR1 grows by 1200 - 1000 = 200.
                mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("EX49").Total)
                ' Entry 49's Total is not set in this method, so its Gravado is computed from
                ' whatever 49 holds on entry.
                mCONCEPTOS.Item("49").Exento = dVDespensa
                mCONCEPTOS.Item("49").Gravado = mCONCEPTOS.Item("49").Total - mCONCEPTOS.Item("49").Exento
            End If
        Catch wex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " & mTRABAJADOR.Clave.Trim & "): " & wex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes entry 45A, wholly Gravado and added in full to PGR1. It is 0 unless captured; a
    ''' captured Cap2 is taken as is, while a captured Cap1 is a monthly amount prorated over DiasN
    ''' and capped at 30 times the minimum from GetSalarioMinimo_.
    ''' </summary>
    Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                .Item("45A").Total = 0

                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                TRABAJADOR.LoadKardexBasico()

                Dim DiasMesN As Double = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim DiasN As Double

                ' DiasN adds DVIG, DVAC, SEPD, DPEND and DIASO and subtracts DAUS. Example: 12 + 2
                ' + 2 + 0 - 1 + 1 = 16.
                DiasN = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DiasN -= .Item("DAUS").Total
                DiasN += .Item("DIASO").Total

                Dim Faltas_Acumulados As Double
                Dim Dias_Acumulados As Double

                Faltas_Acumulados = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual _
                + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                Faltas_Acumulados -= mANUALES.Item("DAUS").AcumuladoMensual
                Faltas_Acumulados += mANUALES.Item("DIASO").AcumuladoMensual

                Dias_Acumulados = DiasN + Faltas_Acumulados

                'El monto maximo se calcula con el salario minimo
                Dim MontoMaximoXMes As Double
                Dim SM As Double
                SM = GetSalarioMinimo_(TRABAJADOR, mPERIODO)
                MontoMaximoXMes = SM * 30
                ' Math.Round with 0 digits rounds halves to the even integer, so 6000.5 becomes
                ' 6000.
                MontoMaximoXMes = System.Math.Round(MontoMaximoXMes, 0)

                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Example: Cap1 3000 over 30 days at DiasN 16 gives 1600, under a cap of
                        ' 200 * 30 = 6000; Cap1 15000 gives 8000 and is cut to 6000. A Cap2 amount
                        ' bypasses the cap.
                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * DiasN

                        'Si sobrepasa se pone como maximo lo de un mes = a 30 dias
                        If .Item("45A").Total > MontoMaximoXMes Then
                            .Item("45A").Total = MontoMaximoXMes
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch WEx As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & WEx.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry 49Y takes Cap1 when captured, else the balance under key 64; with no such balance its
    ''' Total stays as found. Exento and Gravado are not touched.
    ''' </summary>
    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS.Item("49Y")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    If Not mSALDOS.Item("64") Is Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured 49Z gets a Total, its Cap1; otherwise the entry is left as found.
    ''' </summary>
    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Z")
                If .Capturado Then
                    .Total = .Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the month's tax as entry 51 when positive or 51A otherwise. The base is PGR1 plus
    ''' the month's accumulated PGR1, or PGR1's Cap1 alone when PGR1 is captured. IMP1 comes from
    ''' the table returned by GetTablaImpuestos113 and CRED from the CuotaFija of the table returned
    ''' by GetTablaImpuestos115, each net of its monthly accumulation; 51 or 51A is their
    ''' difference.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim Proyeccion As Integer = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1    ' PROYECCION = SecuenciaMes - SecuenciaActual + 1
            Dim total As Double
            Dim LimiteInferior As Double
            Dim cuotafija As Double
            Dim ismenSuPor As Double
            Dim Devengado As Double
            Dim Impuesto As Double
            Dim ImpuestoDevengado As Double
            Dim fVigentes As Double
            fVigentes = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total
            If Proyeccion <= 0 Then Proyeccion = 1
            If CONCEPTOS.Item("PGR1").Capturado Then
                CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap1
                total = CONCEPTOS.Item("PGR1").Total
            Else
                ' Example: PGR1 3000 in this run and 7000 accumulated this month give a base of
                ' 10000, which both table lookups use.
                total = CONCEPTOS.Item("PGR1").Total + ANUALES.Item("PGR1").AcumuladoMensual
            End If
            Dim dtCEDULAISPT113 As CLS_TABLAS_IMPUESTOS
            Dim dtCEDULAISPT114 As CLS_TABLAS_IMPUESTOS
            Dim dtCEDULAISPT115 As CLS_TABLAS_IMPUESTOS
            dtCEDULAISPT113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(total)
            dtCEDULAISPT114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(total)
            dtCEDULAISPT115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(total)
            If CONCEPTOS.Item("IMP1").Capturado = True Then
                CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap1
            Else
                LimiteInferior = dtCEDULAISPT113.LimiteInferior
                cuotafija = dtCEDULAISPT113.CuotaFija
                ismenSuPor = dtCEDULAISPT113.Excedente / 100
                ' Example: LimiteInferior 8000, Excedente 10 and CuotaFija 500 give (10000 - 8000)
                ' * 0.10 + 500 = 700; with 400 of IMP1 already accumulated, IMP1 = 300.
                Devengado = (total - LimiteInferior) * ismenSuPor + cuotafija
                CONCEPTOS.Item("IMP1").Total = Devengado - ANUALES.Item("IMP1").AcumuladoMensual
            End If
            If CONCEPTOS.Item("CRED").Capturado = True Then
                CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap1
            Else
                Impuesto = dtCEDULAISPT115.CuotaFija
                ' CRED is the CuotaFija of the 115 table less accumulated CRED, for example 200 -
                ' 150 = 50.
                CONCEPTOS.Item("CRED").Total = Impuesto - ANUALES.Item("CRED").AcumuladoMensual
            End If
            ImpuestoDevengado = CONCEPTOS.Item("IMP1").Total - CONCEPTOS.Item("CRED").Total

            ' A positive difference goes to 51 with 51A cleared: 300 - 50 = 250. Zero or negative
            ' goes to 51A, prorated from 30 days to fVigentes days: -60 over 15 days gives -30,
            ' and 51A keeps the negative sign.
            If ImpuestoDevengado > 0 Then
                CONCEPTOS.Item("51").Total = ImpuestoDevengado
                CONCEPTOS.Item("51A").Total = 0
            Else
                CONCEPTOS.Item("51").Total = 0
                ImpuestoDevengado = (ImpuestoDevengado / 30) * fVigentes
                CONCEPTOS.Item("51A").Total = ImpuestoDevengado
            End If

            If CONCEPTOS.Item("51").Capturado Then
                CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap1
                CONCEPTOS.Item("51A").Total = 0
            End If
            ' When both 51 and 51A are captured, 51A is applied last, so its Cap1 stands and 51
            ' becomes 0.
            If CONCEPTOS.Item("51A").Capturado Then
                CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap1
                CONCEPTOS.Item("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Entry 53 takes Cap1 when captured, else 45's Total with a negative value replaced by 0, so
    ''' 45 must already be computed.
    ''' </summary>
    Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    If .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes entry 54B. Captured: the first nonzero of Cap1, Cap2 and Cap3. Otherwise, only when
    ''' a 54 balance exists: the 54 balance plus the 54A balance (0 when absent) plus twice this
    ''' run's 42 total, less 54B accumulated this year. Example: 5000 + 5000 + 2 * 300 - 1000 =
    ''' 9600. With no 54 balance, 54B keeps its previous Total.
    ''' </summary>
    Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim dDescuentos As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0, mSALDOS.Item("54A").Saldo) + (mCONCEPTOS.Item("42").Total * 2) - dDescuentos
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    'SE CAMBIA LA FORMULA DE CALCULO DE CUOTA SINDICAL
    'POR CATEGORIA DEL EMPLEADO
    Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Entry 58 starts at 0 on each call. Captured, it is Cap1. Otherwise it is charged only
        ' when DVIG is nonzero and CategoriaFactor is S: gPARAMS02.CuotaSindicalMonto when that is
        ' nonzero, else the daily rate on DVIG + DPEND - DAUS. Example: daily 400, DVIG 15, DPEND
        ' 0 and DAUS 2 give 400 * 0.03 * 13 = 156. Other categories stay at 0.
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            'CUOTA SINDICAL 3% DEL SUELDO DIARIO POR DIA TRABAJADO
            Dim SalarioMinimoZona As Double = gPARAMS02.SalarioMinimoZona
            Dim DiasTrabajado As Double

            CONCEPTOS.Item("58").Total = 0
            If CONCEPTOS.Item("58").Capturado Then
                CONCEPTOS.Item("58").Total = CONCEPTOS.Item("58").Cap1
            Else
                'POR MONTO FIJO MENSUAL
                If CONCEPTOS.Item("DVIG").Total <> 0 Then
                    If TRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                        CONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf TRABAJADOR.CategoriaFactor.Trim = "S" Then
                        DiasTrabajado = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DPEND").Total - CONCEPTOS.Item("DAUS").Total
                        CONCEPTOS.Item("58").Total = TRABAJADOR.SueldoDiario * 0.03 * DiasTrabajado
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Applies only to company keys 009 and 012 with CategoriaFactor S and DNOM at least 1;
        ' otherwise 58A is left as found. Captured, it is Cap1; not captured, it tops the month's
        ' accumulated 58A up to 69: 40 accumulated gives 29, and 69 or more leaves 58A as found
        ' rather than setting 0.
        Try

            With mCONCEPTOS
                Dim ANUALES = mANUALES
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                    If TRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            If mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Same gates as 58A, topping the month's accumulated 58B up to 5: 2 accumulated gives 3,
        ' and 5 or more leaves 58B as found.
        Try

            With mCONCEPTOS
                Dim ANUALES = mANUALES
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                    If TRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            If mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function

    Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Charged only when entry 56 has a nonzero Total; otherwise 66 is 0. Captured, it is Cap1.
        ' Not captured, it tops the two-month accumulated 66 up to
        ' gPARAMS02.PolizaSeguroInfonavit: a value of 100 with 60 accumulated gives 40, and 100 or
        ' more gives 0.
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            If CONCEPTOS.Item("56").Total <> 0 Then
                If CONCEPTOS.Item("66").Capturado Then
                    CONCEPTOS.Item("66").Total = CONCEPTOS.Item("66").Cap1
                Else
                    If ANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        CONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - ANUALES.Item("66").AcumuladoBimestral
                    Else
                        CONCEPTOS.Item("66").Total = 0
                    End If
                End If
            Else
                CONCEPTOS.Item("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR

                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim tAusentismos As DataTable
                Dim selAusentismos() As DataRow
                Dim Criterio As String
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                Dim dIncap As Integer = 0
                Dim dPermisoSol As Integer = 0
                Dim dPermisoSSueldo As Integer = 0
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaInicial = PERIODO.FechaCorteInicial
                        FechaFinal = PERIODO.FechaCorteFinal
                    Else
                        FechaInicial = PERIODO.FechaInicial
                        FechaFinal = PERIODO.FechaFinal
                    End If
                    ' A last movement inside the window moves its start there: a window from day 1
                    ' to day 15 with FechaUltimoMov on day 10 counts from 10 to 15. A date outside
                    ' the window changes nothing.
                    If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = mTRABAJADOR.FechaUltimoMov

                    tAusentismos = mTRABAJADOR.GetAusentismos()
                    If Not tAusentismos Is Nothing Then
                        Criterio = "(fecha_ausentismo>=#" & Format(FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                        selAusentismos = tAusentismos.Select(Criterio)

                        ' Each matching row counts as one day; with no absence table the count
                        ' stays 0.
                        dIncap = selAusentismos.Length
                    End If


                    .Item("DINCAP").Total = dIncap

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DIASF from Cap1 when captured. Otherwise it acts only when gPARAMS02.PagoVigencia is
    ''' NO, and any other value leaves DIASF as found. The count is the number of rows in the shared
    ''' gdtFALTAS table whose cve146 equals the trimmed worker Clave, so gdtFALTAS must be loaded
    ''' before this runs.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                Dim iDIASF As Integer = 0

                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FechaInicial = PERIODO.FechaCorteInicial
                            FechaFinal = PERIODO.FechaCorteFinal
                        Else
                            FechaInicial = PERIODO.FechaInicial
                            FechaFinal = PERIODO.FechaFinal
                        End If
                        If TRABAJADOR.FechaUltimoMov >= FechaInicial And TRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = TRABAJADOR.FechaUltimoMov

                        Dim Criterio As String
                        Dim dtOdt As DataRow()
                        Criterio = "(cve146='" & TRABAJADOR.Clave.Trim & "')"
                        dtOdt = gdtFALTAS.Select(Criterio)
                        iDIASF = dtOdt.Length

                        '@___________________________________________________________________
                        'LIMITE DE FALTAS PARA QUINCENALES PERO QUE SON SEPTIMO DIA
                        '____________________________________________________________________
                        If TRABAJADOR.ClaveTipoNomina.Trim = "1" And iDIASF > 6 Then
                            iDIASF = 6
                        End If

                        ' Both Cap1 and Total get the count; with ClaveTipoNomina 1, eight
                        ' matching rows are stored as 6.
                        .Item("DIASF").Cap1 = iDIASF
                        .Item("DIASF").Total = iDIASF
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG. A nonzero Cap1, or the captured flag even with Cap1 at 0, takes Cap1. Otherwise
    ''' it is DiasTrabajados less DVAC, except that with gPARAMS02.PagoConfianza, a TipoTrabajador
    ''' other than SA, a month-end period of 15 or more days and more than 15 DiasTrabajados it is
    ''' 15 less DVAC. DVAC must already be set. Negative results become 0.
    ''' </summary>
    Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' @ _________________________________
        ' @ Días Trabajados
        ' @ ____________________________________________________________________________________________________
        Dim iDiasTrab As Integer = 0
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            With mCONCEPTOS
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else

                    If gPARAMS02.PagoConfianza Then
                        If TRABAJADOR.TipoTrabajador.Trim <> "SA" And PERIODO.IsMesFin Then
                            '@_____________________________________________________________________________________________________
                            'Primera quincena 15 dias, segunda quincena se liquidan con fecha corte
                            '@_____________________________________________________________________________________________________
                            If PERIODO.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15 Then
                                ' Example: DiasTrabajados 17 and DVAC 3 give 15 - 3 = 12 here and
                                ' 17 - 3 = 14 on the other paths.
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = TRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = TRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = TRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                    End If

                End If
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE between the period's FechaCorteInicial and
    ''' FechaCorteFinal into DAUS and subtracts them from DVIG, which must already be set; DVIG does
    ''' not go below 0. Running it twice on one collection subtracts the days twice.
    ''' </summary>
    Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO

                Dim tAusentismos As DataTable
                Dim selAusentismos() As DataRow
                Dim Criterio As String
                Dim FechaInicial As Date
                Dim iDias As Integer
                Dim iCorte As Integer
                Dim iCorteAno As Integer

                iCorte = CInt(PERIODO.FechaCorteFinal.Month.ToString) - 1
                iCorteAno = PERIODO.FechaCorteFinal.Year.ToString
                If iCorte <= 0 Then
                    iCorte = 12
                    iCorteAno -= 1
                End If

                Dim fecha_corte_inicial As Date
                fecha_corte_inicial = CDate("23" & "/" & "" & iCorte & "/" & iCorteAno)

                'FECHA INICIAL DE CORTE
                FechaInicial = CDate("22" & "/" & PERIODO.FechaCorteFinal.Month.ToString & "/" & PERIODO.FechaCorteFinal.Year.ToString)

                tAusentismos = mTRABAJADOR.GetAusentismos()
                If Not tAusentismos Is Nothing Then
                    Criterio = "(fecha_ausentismo>=#" & Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    selAusentismos = tAusentismos.Select(Criterio)
                    ' Example: DVIG 15 and 3 matching rows give DAUS 3 and DVIG 12; with no
                    ' absence table the count is 0 and DVIG is unchanged.
                    iDias = selAusentismos.Length
                End If

                .Item("DAUS").Total = 0
                .Item("DAUS").Total = iDias
                .Item("DVIG").Total -= .Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rounds the net pay TOTA to a whole amount and books the difference as REDO, added to DEDU so
    ''' that PERC - DEDU still equals TOTA. Example: PERC 5000.00 and DEDU 1234.56 give 3765.44, so
    ''' TOTA 3765, REDO 0.44 and DEDU 1235.00; a net of 3765.60 gives TOTA 3766 and REDO -0.40,
    ''' lowering DEDU. Math.Round rounds halves to even: 3764.50 gives 3764 and REDO 0.50.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                Dim trabajador_percepcion_efectivo As Double
                Dim diferencia_efectivo As Double

                trabajador_percepcion_efectivo = Math.Round(.Item("TOTA").Total, 0)
                diferencia_efectivo = .Item("TOTA").Total - trabajador_percepcion_efectivo
                ' Rounding the difference to 2 decimals keeps REDO free of floating-point residue
                ' left by the subtraction.
                diferencia_efectivo = Math.Round(diferencia_efectivo, 2)
                .Item("REDO").Total = diferencia_efectivo
                .Item("TOTA").Total = trabajador_percepcion_efectivo

                .Item("DEDU").Total += .Item("REDO").Total
            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits one shared exempt limit over entries 32, 32A and 33, in that order, writing the
    ''' shares to EX32, EX32A and EX32B and to each entry's Exento and Gravado. It overwrites the
    ''' Exento values set by p_32A_INDEMNIZACION_20_DIAS_AÑO_ and must run after 32, 32A and 33 are
    ''' computed.
    ''' </summary>
    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim antig As Integer
            antig = Math.Round(mTRABAJADOR.Antiguedad, 0)

            Dim sm As Double
            sm = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            Dim monto_maximo As Double
            Dim conc32 As Double
            Dim conc32A As Double
            Dim conc33 As Double

            ' The limit is the minimum from GetSalarioMinimo_ times 90 per year, with years from
            ' Antiguedad rounded by Math.Round, halves to even: 2.5 gives 2 and 3.5 gives 4.
            ' Example: minimum 200 and 3 years give 54000. Up to half a year the limit is 0, so
            ' every share is 0 and the three entries are wholly Gravado.
            monto_maximo = sm * 90 * antig

            Dim total As Double
            total = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total

            conc32 = mCONCEPTOS.Item("32").Total
            conc32A = mCONCEPTOS.Item("32A").Total
            conc33 = mCONCEPTOS.Item("33").Total

            Dim tot32 As Double
            Dim tot32A As Double
            Dim tot32B As Double
            tot32 = 0
            tot32A = 0
            tot32B = 0

            If total > 0 Then
                If total <= monto_maximo Then
                    tot32 = conc32
                    tot32A = conc32A
                    tot32B = conc33
                Else
                    ' Shares are filled greedily: 32 first, then 32A from what remains, then 33.
                    ' Example with limit 54000: 32 36000, 32A 20000 and 33 5000 total 61000, so
                    ' EX32 = 36000, EX32A = 54000 - 36000 = 18000 and EX32B = 0. When 32 alone
                    ' reaches the limit, 32A and 33 get nothing.
                    If conc32 >= monto_maximo Then
                        tot32 = monto_maximo
                    Else
                        tot32 = conc32
                        If conc32A >= (monto_maximo - tot32) Then
                            tot32A = monto_maximo - tot32
                        Else
                            tot32A = conc32A
                            If conc33 >= (monto_maximo - tot32 - tot32A) Then
                                tot32B = monto_maximo - tot32 - tot32A
                            Else
                                tot32B = conc33
                            End If
                        End If
                    End If
                End If
            Else
                ' A combined total of 0 or less leaves all three shares at 0.
                tot32 = 0
                tot32A = 0
                tot32B = 0
            End If

            mCONCEPTOS.Item("EX32").Total = tot32
            mCONCEPTOS.Item("EX32A").Total = tot32A
            mCONCEPTOS.Item("EX32B").Total = tot32B

            mCONCEPTOS.Item("32").Exento = tot32
            mCONCEPTOS.Item("32A").Exento = tot32A
            mCONCEPTOS.Item("33").Exento = tot32B

            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs one full calculation for a CLS_FINIQUITO record by calling the routines in a fixed
    ''' order: day counts, earnings and the 20A to 33 entries, the exemption split, savings,
    ''' aggregates, tax, deductions, provisions and final totals. The order matters wherever a later
    ''' routine reads what an earlier one wrote. LiqPrestamos is only passed on to
    ''' fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, _
                          ByVal LiqPrestamos As Boolean)
        Try
            With Me
                ' Day counts come before any amount, since routines such as p_45_ValesDespensa_FIN
                ' and d_51_ISPT_ProyectaSUBSMen_FIN read DVIG, DVAC, DNOM, SEPD and DPEND from the
                ' collection.
                .c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' Días injustificados
                .c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' SEPD is computed only for periods whose Categoria is SEMANAL; otherwise it keeps
                ' whatever it held, and the routines that add SEPD use that value.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_20A_VacacionesProporcion sets DVAC and may seed entry 21 with its Cap1 and
                ' Capturado flag, so it runs before the entry 21 routine on the next line.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                ' 32, 32A, 32B and 33 are all computed before c_EXENTOS_INDEMNIZACION_, which
                ' needs the totals of 32, 32A and 33 to split the shared limit.
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' Fondos de ahorro
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                ' The aggregate routines run once all earnings are in; c_PERC_PERCEPCIONES_ runs
                ' again near the end, after deductions and provisions.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                ' ISPTProyectaPeriodo 1 and 3 both use d_51_ISPT_ProyectaSUBSMen_FIN and 2 uses
                ' d_51_ISPT_Proyecta; any other value computes no tax here.
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case 1 : .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2 : .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3 : .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The 56 and 66 routines run only when DVIG is positive; d_66_SEGURO_VIVIENDA_FIN_
                ' also checks 56's Total, so it stays after d_56_CreditoInfonavit.
                If mCONCEPTOS.Item("DVIG").Total > 0 Then
                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If
                .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                If mCONCEPTOS.Item("DVIG").Total > 0 Then
                    .d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End If
                ' Provisiones
                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End With
        Catch ex As Exception
            ' One Catch covers the whole sequence, so an exception escaping any called routine
            ' skips all remaining steps, and the collection keeps what had been written.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub


End Class
