' Payroll formula routines for the concept collection: each public method reads the worker, the
' period and the concepts keyed by code, then writes Total, Cap1, Exento and Gravado back onto
' those concepts. Several methods also add into the shared accumulators PGR1, PGR2 and EXEN, so
' each call adds its share again. The overtime routine first merges time-extra records by week.
' For each merged week it prices double, triple, holiday, rest-day and fixed hours through helpers
' that return amount arrays, while a weekly exempt cap is used up across those items. Errors are
' caught and shown in a message box rather than rethrown, and p_08A reads concept 31's Total, so
' 31 must be computed before it.
Imports Zalvelor.FuncionesGlobales
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.PERSONAL_RPT.CLASES
Imports EFL = Efl.Nomina.Liquidacion.CalculoNominas.Formulas
Imports Procnasa.Nomina
Imports CPI = Procnasa.Nomina.CalculoNomina.Impuesto
Partial Public Class CLS_CRYSTAL_SFO_504
    Implements I_FORMULARIO


    'Actualizado 27092023_07:03 hrs.
    'Actualizado 26042023_6:11 pm
    'creado 20-03-2023_13:00


    Public Function p_05_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, Operacion As String)
        ' Works out pending days (DPEND) and their pay (concept 05) in order of precedence:
        ' captured DPEND days first, then a captured 05 amount, then, only for operation "N", days
        ' derived from a movement or hire date inside the previous period. Example: SueldoDiario
        ' 300 and captured DPEND Cap1 3 give DPEND 3, 05 Cap1 3 and 05 Total 900, all of it taxed.
        Try
            With mCONCEPTOS
                ' Both totals are reset first, so a run where no branch applies leaves zero rather
                ' than a value from an earlier calculation.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado = True Then
                    ' A captured DPEND of zero leaves both totals at the zero set above, and the
                    ' 05 capture is not consulted.
                    If .Item("DPEND").Cap1 = 0 Then

                    Else
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' The captured 05 Cap1 is taken as the amount itself, not multiplied by the
                    ' daily wage.
                    If .Item("05").Capturado Then
                        If .Item("05").Cap1 = 0 Then
                        Else
                            .Item("05").Total = .Item("05").Cap1
                        End If
                    Else
                        ' Automatic derivation runs only when the trimmed operation is "N". Any
                        ' other operation leaves both totals at zero unless they were captured.
                        If Operacion.Trim = "N" Then
                            ' First case: nothing perceived in the previous period and a last
                            ' movement of "A" or "R". The movement date must then fall inside the
                            ' previous period, with both bounds inclusive.
                            If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                                If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                    ' DateDiff with DayOfYear counts calendar days. Example: a
                                    ' movement on the 10th and a period starting on the 16th give
                                    ' 6 days, which at SueldoDiario 300 make 1800.
                                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                    ' A movement dated after the period start would give a
                                    ' negative count, so it is clamped to zero.
                                    If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If
                            Else
                                ' Second case: no movement code at all, so the hire date is
                                ' checked against the previous period instead.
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

                ' Concept 05 is always fully taxable: Exento 0 and Gravado equal to Total,
                ' whichever branch ran.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            ' The error is shown and swallowed, so concepts may be left partly updated.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    Public Function p_06_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured Cap1 replaces the Total; otherwise the Total already on the concept is kept.
        ' The whole amount is then exempt and nothing is taxed.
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

    Public Function p_07_CompensacionRET(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured Cap1 replaces the Total, and the Total is then added to PGR1. PGR1 is only
        ' ever added to here, so each call contributes once more.
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then .Item("07").Total = .Item("07").Cap1
                .Item("PGR1").Total += .Item("07").Total
                ' The whole amount is taxable.
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function


    Public Function p_08_CompensacionEXT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same rule as concept 07 applied to 08: the capture wins, the Total is added to PGR1, and
        ' the amount is fully taxable.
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
    Public Function p_08A_CompensacionCCT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Concept 08A is either the captured Cap1 or 16 times the daily rate, minus concept 31's
        ' Total. Example: a rate of 100 and a 31 Total of 1200 give 1600 − 1200 = 400. No lower
        ' bound is applied, so a 31 Total above 1600 gives a negative amount.
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    ' This sits inside With mTRABAJADOR, so the concept collection has to be named
                    ' explicitly here.
                    mCONCEPTOS.Item("08A").Total = 0

                    ' Loads the worker's kardex data before the amount is worked out.
                    .LoadKardexBasico()

                End With
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' AplicaUma "SI" selects UMA_Diario; any other value selects SalarioMinimoDf.
                    Dim vUMA As Double = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim Monto As Double = vUMA * 16
                    ' When concept 31's Total is zero, 08A stays at the zero set above.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = Monto - .Item("31").Total
                    End If

                End If
                ' This concept feeds PGR2, not PGR1.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices overtime, holiday, rest-day and fixed hours week by week. It returns at once when no
    ''' time-extra collection is given, and in that case no totals are reset.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If

        Try
            With mPERIODO
                With mCONCEPTOS
                    ' Only these three totals are reset. The Cap1 values of 10 and 11, and every
                    ' field of 17, 18, 10C, EX17 and EX18, are only added to, so they depend on
                    ' their starting values.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0

                    Dim ConcHorasExt As New CLS_TIEMPoEXTRA_COLLECTION
                    Dim Semana As Double = 0
                    Dim Semana_1 As Integer = 0
                    Dim Semana_2 As Integer = 0
                    Dim Concepto As CLS_TIEMPoEXTRA = Nothing


                    ' Consecutive records with the same week are summed into one object keyed by
                    ' the week as a string. Matching is against the previous record only, so a
                    ' week that reappears after another week starts a new object. Semana_2 counts
                    ' every input record.
                    For Each it As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                        Semana_2 += 1
                        If it.Semana <> Semana_1 Then
                            Concepto = New CLS_TIEMPoEXTRA
                            Concepto.ClaveConcepto = it.Semana.ToString
                        Else
                            Concepto = ConcHorasExt.Item(it.Semana.ToString)
                        End If
                        With Concepto
                            .DescansoActuales += it.DescansoActuales
                            .DescansoAnteriores += it.DescansoAnteriores
                            .DescansoTotal += it.DescansoTotal
                            .FestivoActual += it.FestivoActual
                            .FestivoAnteriores += it.FestivoAnteriores
                            .FestivoTotal += it.FestivoTotal
                            .HorasExtraActuales += it.HorasExtraActuales
                            .HorasExtraAnteriores += it.HorasExtraAnteriores
                            .HorasExtraTotales += it.HorasExtraTotales
                            .HorasExtra_fijas += it.HorasExtra_fijas
                            Concepto.ClavePeriodo = it.ClavePeriodo
                            Concepto.Semana = it.Semana
                        End With
                        ConcHorasExt.Add(Concepto)
                        Semana_1 = it.Semana
                    Next
                    ' Resetting the last week to zero makes the first merged week start with a
                    ' zero running exemption.
                    Semana_1 = 0
                    Dim MontoExento As Double = 0
                    Dim MontoExentoTotal As Double = 0
                    Dim DiasTrabajados As Integer = 0
                    Dim HorasPromedio As Integer = 0
                    Dim vVSDEP() As Double
                    Dim vVSD() As Double
                    Dim vHE_DOBLE() As Double
                    Dim vHE_TRIPLE() As Double
                    Dim NoExento As Double
                    ' The daily rate for the weekly cap follows concept 10's Exento_UMA flag.
                    Dim vUMA As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    For Each Concepto_Horas As CLS_TIEMPoEXTRA In ConcHorasExt
                        Dim Hrs_Ordinarias As Integer
                        ' A category starting with "Q" uses 10 as the multiplier and any other
                        ' category uses 5. With a rate of 100 and a "Q" category the weekly cap
                        ' MontoExento is 1000, and it is rebuilt for each merged week.
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                            Hrs_Ordinarias = 10
                        Else
                            Hrs_Ordinarias = 5
                        End If
                        MontoExento = vUMA * Hrs_Ordinarias
                        ' The running exemption handed to the helpers restarts whenever the week
                        ' changes.
                        If Concepto_Horas.Semana <> Semana_1 Then
                            MontoExentoTotal = 0
                        End If
                        ' The week argument passed to the helpers is the count of input records,
                        ' not the week number.
                        Semana = Semana_2
                        ' The first 36 current hours are double and the rest triple. Example: 40
                        ' hours give 36 double and 4 triple, added with += onto the merged week.
                        DiasTrabajados = 36
                        HorasPromedio = DiasTrabajados
                        Concepto_Horas.HorasExtraDobles += IIf(Concepto_Horas.HorasExtraActuales >= HorasPromedio, HorasPromedio, Concepto_Horas.HorasExtraActuales)
                        Concepto_Horas.HorasExtraTriples += IIf(Concepto_Horas.HorasExtraActuales >= HorasPromedio, Concepto_Horas.HorasExtraActuales - HorasPromedio, 0)
                        'Calculo del Gravado Retenido -------------------------------------------------------

                        If Concepto.IsSemanaTrunca = False Then
                            ' Helper array: index 0 is the amount, 1 this call's exempt part, 2
                            ' the taxed part and 3 the running exemption. Index 3 becomes the new
                            ' running exemption total.
                            vHE_DOBLE = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Concepto_Horas.HorasExtraDobles, 0, CInt(Semana), MontoExentoTotal, .Item("10").Exento_UMA)
                            .Item("10").Cap1 += Concepto_Horas.HorasExtraDobles
                            .Item("10").Total += vHE_DOBLE(0)

                            MontoExentoTotal += vHE_DOBLE(3)
                            NoExento = vHE_DOBLE(1)
                            'Calculo del Gravado Retenido -------------------------------------------------------
                            If NoExento >= MontoExento Then
                                .Item("EX10").Total += MontoExento
                                .Item("10").Exento += MontoExento
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                MontoExento = 0
                            Else
                                .Item("EX10").Total += vHE_DOBLE(1)
                                .Item("PGR1").Total += vHE_DOBLE(2)
                                .Item("10").Exento += vHE_DOBLE(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                MontoExento = MontoExento - vHE_DOBLE(1)
                                MontoExento = IIf(MontoExento <= 0, 0, MontoExento)
                            End If

                            ' Triple hours are fully taxed; their whole amount goes to concept 11
                            ' and to PGR1.
                            vHE_TRIPLE = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Concepto_Horas.HorasExtraTriples)
                            .Item("11").Cap1 += Concepto_Horas.HorasExtraTriples
                            .Item("11").Total += vHE_TRIPLE(0)
                            .Item("PGR1").Total += vHE_TRIPLE(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                            ' Holiday pay uses index 0 as the amount and index 1 as the candidate
                            ' exempt part, and index 3 is added to the running exemption.
                            vVSD = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Concepto_Horas.FestivoActual, 0, Semana, MontoExentoTotal, .Item("17").Exento_UMA)
                            .Item("17").Cap1 += Concepto_Horas.FestivoActual
                            .Item("17").Total += vVSD(0)
                            MontoExentoTotal += vVSD(3)
                            NoExento = vVSD(1)
                            'Calculo del Gravado Retenido -------------------------------------------------------
                            If NoExento >= MontoExento Or (MontoExento > 0 And .Item("17").Total <> 0 And Concepto_Horas.FestivoActual > 0) Then
                                If MontoExento > 0 Then

                                    .Item("EX17").Total += Math.Min(vVSD(1), MontoExento)
                                    .Item("17").Exento += Math.Min(vVSD(1), MontoExento)
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    MontoExento = 0
                                Else
                                    If .Item("17").Total <> 0 And NoExento > 0 Then
                                        ' Adding zero leaves the exempt values unchanged; only
                                        ' Gravado is refreshed.
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        MontoExento = 0
                                    End If
                                End If
                            Else
                                ' A nonzero exempt part below the cap is credited in full and the
                                ' cap shrinks, floored at zero.
                                If NoExento <> 0 Then
                                    .Item("EX17").Total += NoExento
                                    .Item("17").Exento += NoExento
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    MontoExento = MontoExento - NoExento
                                    MontoExento = IIf(MontoExento <= 0, 0, MontoExento)
                                Else
                                    If .Item("17").Total <> 0 And NoExento > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        MontoExento = 0
                                    End If
                                End If
                            End If
                            ' For rest days, the comparison uses index 3 (the running value),
                            ' while the amount credited in the partial case is index 1.
                            vVSDEP = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Concepto_Horas.DescansoActuales, 0, Semana, MontoExentoTotal, .Item("18").Exento_UMA)
                            .Item("18").Cap1 += Concepto_Horas.DescansoActuales
                            .Item("18").Total += vVSDEP(0)
                            MontoExentoTotal += vVSDEP(3)
                            NoExento = vVSDEP(3)
                            'Calculo del Gravado Retenido -------------------------------------------------------
                            If NoExento >= MontoExento And MontoExento > 0 Then
                                .Item("EX18").Total += MontoExento
                                .Item("18").Exento += MontoExento
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                MontoExento = 0
                            Else
                                If NoExento > 0 And MontoExento > 0 And NoExento < MontoExento Then
                                    .Item("EX18").Total += vVSDEP(1)
                                    .Item("18").Exento += vVSDEP(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    MontoExento = MontoExento - vVSDEP(1)
                                    MontoExento = IIf(MontoExento <= 0, 0, MontoExento)
                                Else
                                    If .Item("18").Total <> 0 And NoExento >= 0 Then
                                        .Item("EX18").Total += 0
                                        .Item("18").Exento += 0
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        MontoExento = 0
                                    End If
                                End If
                            End If
                            ' Fixed hours follow concept 10C's flag, and their exempt credit goes
                            ' into EX10, which they share with double hours.
                            vHE_DOBLE = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, Concepto_Horas.HorasExtra_fijas, 0, CInt(Semana), MontoExentoTotal, .Item("10C").Exento_UMA)
                            .Item("10C").Cap1 += Concepto_Horas.HorasExtra_fijas

                            .Item("10C").Total += vHE_DOBLE(0)
                            ' For this helper, index 1 (this call's exempt part) is what gets
                            ' added to the running exemption.
                            MontoExentoTotal += vHE_DOBLE(1)
                            NoExento = vHE_DOBLE(1)
                            'Calculo del Gravado Retenido -------------------------------------------------------
                            If NoExento >= MontoExento And MontoExento > 0 Then
                                .Item("EX10").Total += MontoExento
                                .Item("10C").Exento += MontoExento
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                MontoExento = 0
                            Else
                                If NoExento > 0 And MontoExento > 0 And NoExento < MontoExento Then
                                    .Item("EX10").Total += vHE_DOBLE(1)
                                    .Item("10C").Exento += vHE_DOBLE(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    MontoExento = MontoExento - vVSDEP(1)
                                    MontoExento = IIf(MontoExento <= 0, 0, MontoExento)
                                Else
                                    If .Item("10C").Total <> 0 And NoExento >= 0 Then
                                        .Item("EX10").Total += 0
                                        .Item("10C").Exento += 0
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                        MontoExento = 0
                                    End If
                                End If
                            End If
                            ' The last week is updated only for weeks that were processed, so a
                            ' skipped week does not trigger the reset on the next one.
                            Semana_1 = Concepto_Horas.Semana
                        End If
                    Next

                    ' The EX10, EX17 and EX18 totals, including anything they held before this
                    ' call, are added onto EXEN.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With

            End With

        Catch ex As Exception
            ' The error is shown and swallowed, so the concept totals may be left partly
            ' accumulated.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Returns four values. Indices 0 and 2 both hold SueldoDiario / 8 × 3 × Horas, with nothing
    ''' exempt; for example 300 / 8 × 3 × 4 = 450. Zero or negative hours give all zeros, and an
    ''' exception returns Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc, Horas As Double) As Double()
        Try
            With mTRABAJADOR

                Dim _M(3) As Double
                If Horas > 0 Then
                    _M(0) = .SueldoDiario / 8 * 3 * Horas
                    _M(2) = _M(0)
                    _M(2) = _M(0)
                End If
                Return _M
            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The amount is SueldoDiario / 8 × 2 × Horas. Example: 400 with 9 hours gives 900, and with
    ''' rate 100 and "Q" the cap is 1000. Half (450) is exempt and half taxed. With AcumEx 700, 700
    ''' + 450 exceeds 1000, so index 1 becomes 300 and index 3 becomes 1000, while index 2 stays
    ''' 450.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double, MontoAnterior As Double, nExentos As Integer, AcumEx As Double, ExentoUMA As Boolean) As Double()
        Try
            With mTRABAJADOR
                With mPERIODO

                    Dim _M(4) As Double
                    If Horas > 0 Then
                        Dim vUMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The category rule mirrors the caller's: "Q" gives 10, anything else
                        ' gives 5.
                        Dim Hr_Doble As Double = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)
                        Dim Exento As Double = vUMA * Hr_Doble
                        _M(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas

                        ' A daily wage at or below SalarioMinimoDf makes the whole amount exempt
                        ' and leaves the taxed index at zero.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            _M(1) = _M(0)
                            _M(3) = _M(0)
                        Else
                            ' Above that wage, half the amount is exempt up to the cap, and the
                            ' rest is taxed.
                            If _M(0) / 2 <= Exento Then
                                _M(1) = _M(0) / 2
                                _M(2) = _M(0) / 2
                                _M(3) = _M(0) / 2
                            Else
                                _M(1) = Exento
                                _M(2) = _M(0) - Exento
                                _M(3) = Exento
                            End If
                        End If
                        ' The running check caps the accumulated exemption at the cap. This call's
                        ' exempt part is cut to what remains, never below zero.
                        If (AcumEx + _M(3)) > Exento Then
                            _M(1) = Exento - AcumEx
                            If _M(1) < 0 Then _M(1) = 0
                            _M(3) = Exento
                        Else
                            _M(3) = AcumEx + _M(3)
                        End If
                    End If

                    Return _M
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Divides by 7 rather than 8 and always uses a multiplier of 5. Example: SueldoDiario 350 and
    ''' 2 hours give 350 / 7 × 2 × 2 = 200, split 100 exempt and 100 taxed. No running-exemption
    ''' step follows, so index 3 holds only this call's exempt part.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double, MontoAnterior As Double, nExentos As Integer, AcumEx As Double, ExentoUMA As Boolean) As Double()
        Try
            With mTRABAJADOR
                With mPERIODO

                    Dim _M(4) As Double
                    If Horas > 0 Then
                        Dim vUMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim Exento As Double = vUMA * 5
                        _M(0) = mTRABAJADOR.SueldoDiario / 7 * 2 * Horas

                        ' A daily wage at or below SalarioMinimoDf makes the whole amount exempt,
                        ' as in the doubles helper.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            _M(1) = _M(0)
                            _M(3) = _M(0)
                        Else
                            If _M(0) / 2 <= Exento Then
                                _M(1) = _M(0) / 2
                                _M(2) = _M(0) / 2
                                _M(3) = _M(0) / 2
                            Else
                                _M(1) = Exento
                                _M(2) = _M(0) - Exento
                                _M(3) = Exento
                            End If
                        End If
                    End If

                    Return _M
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

End Class
