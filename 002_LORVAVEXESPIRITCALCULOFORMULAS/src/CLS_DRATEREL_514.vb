' Computes payroll concept amounts for one worker and period. Each public method reads and writes
' entries of the shared concept collection, keyed by concept code, setting Total, Cap1, Exento and
' Gravado. Several also add onto the accumulator concepts PGR1, PGR2 and EXEN, so they build on
' what those already hold. A captured value (Capturado with Cap1) takes precedence over a computed
' one. The overtime method first merges time entries per week. It then splits each week's double,
' triple, holiday, rest-day and fixed hours into exempt and taxable parts through helpers that
' return small Double arrays, all drawing on one weekly exemption budget.
Imports LORVAVEX.DATOS.DATOS_QUERYS
Imports System.Data.SqlClient
Imports LORVAVEX.DATOS.DATOS_NOMINA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_GENERALES
Imports LORVAVEX.ESPIRIT.CALCULO.NOMINA.FISCAL
Imports LORVAVEX.ESPIRIT.CALCULO.NOMINA.PRESTACIONES


Partial Public Class CLS_DRATEREL_514
    Implements I_FORMULARIO

#Region "Conceptos de Proceso"

    ''' <summary>
    ''' Computes pending days (DPEND) and their pay (05). The order of precedence is captured days
    ''' in DPEND, then a captured amount in 05. Otherwise, for a run whose Operacion is "N", days
    ''' are derived when the worker earned nothing last period and the relevant date falls inside
    ''' that period. Pay is days times SueldoDiario, so 3 days at 450 gives 1350.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)

        Try
            With mCONCEPTOS
                ' Both totals are cleared first, so any path that computes nothing leaves zeros
                ' instead of values from an earlier call.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        ' The day count is copied into Cap1 of 05, so the amount concept carries
                        ' the days it was priced on.
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ' On this path Cap1 of 05 is taken as the amount itself, not as days, and DPEND
                ' stays 0.
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else
                    If (Operacion.Trim = "N") Then
                        ' A last movement of A or R makes the movement date the starting point. It
                        ' applies only when that date lies within the previous period's start and
                        ' end dates, inclusive.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            If (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                                ' DateDiff with DayOfYear counts calendar days between the dates:
                                ' a movement on the 10th and a period starting on the 16th of the
                                ' same month gives 6.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                ' The clamp turns a date later than the period start into 0 days
                                ' instead of a negative amount.
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                            If (mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If

                        End If
                    End If
                End If
                ' Pending-day pay is entirely taxable. Exento is forced to 0 on every path, so
                ' Gravado always equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch ex As Exception
            ' The exception is only reported. The function then returns Nothing and leaves the
            ' concepts as far as they got.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' A captured Cap1 replaces the Total of concept 06; otherwise its existing Total is kept. In
    ''' both cases the whole amount is exempt and nothing is taxable.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Concept 07 takes a captured Cap1 or keeps its existing Total. That amount is added to PGR1
    ''' and is fully taxable.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                ' PGR1 is incremented rather than set, so calling this more than once in a run
                ' adds 07 again.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Concept 08 follows the same pattern as 07 and also feeds PGR1.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 08A is the gap between 16 days of a base daily rate and the total of concept 31, so
    ''' concept 31 must already be computed. A captured Cap1 overrides the calculation.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim SalarioDiario As Double
                Dim SalarioCCT As Double
                Dim SalarioXdia As Double
                ' The reset leaves 08A at 0 when it is not captured and concept 31 is zero.
                .Item("08A").Total = 0

                With mTRABAJADOR
                    .LoadKardexBasico()
                End With

                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' The base is the daily UMA only when AplicaUma is exactly "SI"; any other
                    ' value selects the minimum wage.
                    SalarioDiario = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    SalarioXdia = CDbl(SalarioDiario * 16)
                    If .Item("31").Total <> 0 Then
                        ' With a base of 200, 16 days give 3200; a concept 31 total of 2500 leaves
                        ' 700. The difference is stored as computed, with no lower bound applied.
                        .Item("08A").Total = CDbl(SalarioXdia - .Item("31").Total)
                    End If
                End If

                ' 08A feeds PGR2, not PGR1, and is fully taxable.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try

    End Function

    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no time entries, no concept is touched and Nothing is returned.
        If mCONCEPTOSHrs Is Nothing Then Return Nothing

        Try
            ' These variables refer to the same objects as the parameters, so every change lands
            ' in the caller's collections.
            Dim mPERIODO_X As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOS_X As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_X As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS_X
                ' Only these three totals are reset. Cap1 values and the totals of 17, 18, 10C,
                ' EX17 and EX18 receive += below and so build on what they already hold.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                Dim AcumExen As Double = 0
                Dim CONCEPTOSHrs_Suma As New CLS_TIEMPoEXTRA_COLLECTION
                Dim CNCPTHRX As CLS_TIEMPoEXTRA
                Dim CNCPTHR As CLS_TIEMPoEXTRA

                Dim Contador As Integer = 0
                Dim Semana As Integer = 0


                ' This loop merges entries into one object per week. A new group starts whenever
                ' Semana differs from the previous entry; otherwise the group is fetched by its
                ' week-number key. The merge therefore relies on entries of the same week arriving
                ' consecutively. Contador counts raw entries.
                For Each CNCPTHRX In mCONCEPTOSHrs
                    Contador += 1
                    If CNCPTHRX.Semana <> Semana Then
                        CNCPTHR = New CLS_TIEMPoEXTRA
                        CNCPTHR.ClaveConcepto = CNCPTHRX.Semana.ToString

                    Else
                        CNCPTHR = CONCEPTOSHrs_Suma.Item(CNCPTHRX.Semana.ToString)
                    End If
                    CNCPTHR.DescansoActuales += CNCPTHRX.DescansoActuales
                    CNCPTHR.DescansoAnteriores += CNCPTHRX.DescansoAnteriores
                    CNCPTHR.DescansoTotal += CNCPTHRX.DescansoTotal

                    CNCPTHR.FestivoActual += CNCPTHRX.FestivoActual
                    CNCPTHR.FestivoAnteriores += CNCPTHRX.FestivoAnteriores
                    CNCPTHR.FestivoTotal += CNCPTHRX.FestivoTotal
                    CNCPTHR.HorasExtraActuales += CNCPTHRX.HorasExtraActuales
                    CNCPTHR.HorasExtraAnteriores += CNCPTHRX.HorasExtraAnteriores
                    CNCPTHR.HorasExtraTotales += CNCPTHRX.HorasExtraTotales
                    CNCPTHR.HorasExtra_fijas += CNCPTHRX.HorasExtra_fijas
                    ' ClavePeriodo and Semana take the values of the latest entry merged into the
                    ' group.
                    CNCPTHR.ClavePeriodo = CNCPTHRX.ClavePeriodo
                    CNCPTHR.Semana = CNCPTHRX.Semana
                    CONCEPTOSHrs_Suma.Add(CNCPTHR)
                    Semana = CNCPTHRX.Semana
                Next

                Semana = 0
                Dim SalarioDiario As Double
                Dim DiasAdicionales As Integer


                ' The daily base for every week's budget follows concept 10's Exento_UMA flag,
                ' even though the helpers for 17, 18 and 10C receive their own flags.
                SalarioDiario = CDbl(IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                For Each CNCPTHRX In CONCEPTOSHrs_Suma
                    ' The weekly budget is 10 days of the base for period categories starting with
                    ' "Q" and 5 days otherwise. A base of 250 gives 1250 for a non-"Q" period. It
                    ' is rebuilt for every week, so an unused budget does not carry over.
                    DiasAdicionales = IIf(Mid(mPERIODO_X.Categoria, 1, 1) = "Q", 10, 5)
                    Dim PgoExn As Double = SalarioDiario * DiasAdicionales

                    Dim Importe As Double

                    ' AcumExen restarts when the week changes. Since groups are per week, that is
                    ' usually every iteration.
                    If CNCPTHRX.Semana <> Semana Then
                        AcumExen = 0
                    End If

                    ' nExentos is the raw entry count from the first loop, not the number of
                    ' weekly groups.
                    Dim nExentos As Double = Contador
                    Dim TopeExentos As Integer = 36

                    ' The first 36 actual hours count as double and the excess as triple, so 40
                    ' hours give 36 double and 4 triple. Both are added onto the group's existing
                    ' fields.
                    CNCPTHRX.HorasExtraDobles += IIf((CNCPTHRX.HorasExtraActuales >= TopeExentos), TopeExentos, CNCPTHRX.HorasExtraActuales)
                    CNCPTHRX.HorasExtraTriples += IIf((CNCPTHRX.HorasExtraActuales >= TopeExentos), CNCPTHRX.HorasExtraActuales - TopeExentos, 0)

                    ' Inside this block the week's budget PgoExn is consumed in a fixed order:
                    ' doubles, then triples, holidays (17), rest days (18) and fixed hours (10C).
                    ' Earlier concepts therefore claim the exemption first.
                    If Not CNCPTHR.IsSemanaTrunca Then


                        Dim HoraEX_X2(4) As Double
                        ' The returned array holds the amount (0), the exempt part (1), the
                        ' taxable part (2) and the week's cumulative exempt amount (3).
                        HoraEX_X2 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, CNCPTHRX.HorasExtraDobles, 0, nExentos, AcumExen, .Item("10").Exento_UMA)

                        .Item("10").Cap1 += CNCPTHRX.HorasExtraDobles
                        .Item("10").Total += HoraEX_X2(0)
                        AcumExen += HoraEX_X2(3)
                        Importe = HoraEX_X2(1)


                        ' When the exempt part reaches the remaining budget, only the budget is
                        ' exempted and the budget is used up. An exempt part of 1500 against 1250
                        ' left exempts 1250. PGR1 receives the taxable part only in the other
                        ' branch.
                        If Importe >= PgoExn Then
                            .Item("EX10").Total += PgoExn
                            .Item("10").Exento += PgoExn
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            PgoExn = 0
                        Else
                            ' An exempt part of 450 against a budget of 1250 exempts 450 and
                            ' leaves 800 for the later concepts of the same week.
                            .Item("EX10").Total += HoraEX_X2(1)
                            .Item("PGR1").Total += HoraEX_X2(2)
                            .Item("10").Exento += HoraEX_X2(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            PgoExn = CDbl(PgoExn - HoraEX_X2(1))
                            PgoExn = CDbl(IIf(PgoExn <= 0, 0, PgoExn))

                        End If

                        Dim HrsEx_X3(2) As Double
                        ' Triple hours are fully taxable: Exento is set to 0 and the helper's
                        ' element 2 goes to PGR1.
                        HrsEx_X3 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, CNCPTHRX.HorasExtraTriples)
                        .Item("11").Cap1 += CNCPTHRX.HorasExtraTriples
                        .Item("11").Total += HrsEx_X3(0)
                        .Item("PGR1").Total += HrsEx_X3(2)

                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                        Dim FestExn(4) As Double
                        ' From SUB_FESTIVO_ the code uses element 0 as the amount, element 1 as
                        ' the exempt part and element 3 as the addition to AcumExen.
                        FestExn = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, CNCPTHRX.FestivoActual, 0, nExentos, AcumExen, .Item("17").Exento_UMA)


                        .Item("17").Cap1 += CNCPTHRX.FestivoActual
                        .Item("17").Total += FestExn(0)
                        AcumExen += FestExn(3)
                        Importe = FestExn(1)

                        ' The second condition selects this branch whenever budget remains,
                        ' concept 17 has a total and holiday hours were paid, even if Importe is
                        ' below PgoExn. The whole element 1 is then exempt, not capped at PgoExn,
                        ' and the budget is set to 0.
                        If Importe >= PgoExn Or (PgoExn > 0 And .Item("17").Total <> 0 And CNCPTHRX.FestivoActual > 0) Then
                            If PgoExn > 0 Then
                                .Item("EX17").Total += FestExn(1)
                                .Item("17").Exento += FestExn(1)
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                PgoExn = 0
                            ' With no budget left, nothing is exempted; Gravado is refreshed and
                            ' the budget stays 0.
                            ElseIf .Item("17").Total <> 0 And Importe > 0 Then
                                .Item("EX17").Total += 0
                                .Item("17").Exento += 0
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                PgoExn = 0
                            End If
                        Else
                            ' This branch covers an exempt part below the budget when the previous
                            ' condition failed. It is exempted in full, and the budget shrinks by
                            ' it, never below 0.
                            If Importe <> 0 Then
                                .Item("EX17").Total += Importe
                                .Item("17").Exento += Importe
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                PgoExn = CDbl(PgoExn - Importe)
                                PgoExn = CDbl(IIf(PgoExn <= 0, 0, PgoExn))

                            Else
                                If .Item("17").Total <> 0 And Importe > 0 Then
                                    .Item("EX17").Total += 0
                                    .Item("17").Exento += 0
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    PgoExn = 0
                                End If
                            End If
                        End If

                        Dim DscExn(4) As Double
                        ' From SUB_DESCANSO_ the code uses element 0 as the amount and element 3
                        ' both for AcumExen and for the budget comparisons. The middle branch
                        ' exempts element 1.
                        DscExn = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, CNCPTHRX.DescansoActuales, 0, nExentos, AcumExen, .Item("18").Exento_UMA)

                        .Item("18").Cap1 += CNCPTHRX.DescansoActuales
                        .Item("18").Total += DscExn(0)
                        AcumExen += DscExn(3)
                        Importe = DscExn(3)
                        ' When the part reaches the remaining budget, the exemption is capped at
                        ' the budget and the budget is used up.
                        If Importe >= PgoExn And PgoExn > 0 Then
                            .Item("EX18").Total += PgoExn
                            .Item("18").Exento += PgoExn
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            PgoExn = 0
                        Else
                            If Importe > 0 And PgoExn > 0 And Importe < PgoExn Then
                                .Item("EX18").Total += DscExn(1)
                                .Item("18").Exento += DscExn(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                PgoExn = CDbl(PgoExn - DscExn(1))
                                PgoExn = CDbl(IIf(PgoExn <= 0, 0, PgoExn))
                            Else
                                ' With no budget remaining, nothing is exempted for rest days;
                                ' Gravado is refreshed and the budget is closed.
                                If .Item("18").Total <> 0 And Importe >= 0 Then
                                    .Item("EX18").Total += 0
                                    .Item("18").Exento += 0
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    PgoExn = 0
                                End If
                            End If
                        End If

                        Dim HrsEx_P(4) As Double
                        ' Fixed hours use their own helper. Their exempt part is added to EX10,
                        ' the same accumulator as the double hours of concept 10.
                        HrsEx_P = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, CNCPTHRX.HorasExtra_fijas, 0, nExentos, AcumExen, .Item("10C").Exento_UMA)
                        .Item("10C").Cap1 += CNCPTHRX.HorasExtra_fijas
                        .Item("10C").Total += HrsEx_P(0)
                        ' Here AcumExen grows by the exempt part (element 1), not by element 3 as
                        ' in the other concepts.
                        AcumExen += HrsEx_P(1)
                        Importe = HrsEx_P(1)
                        If Importe >= PgoExn And PgoExn > 0 Then
                            .Item("EX10").Total += PgoExn
                            .Item("10C").Exento += PgoExn
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            PgoExn = 0
                        Else
                            If Importe > 0 And PgoExn > 0 And Importe < PgoExn Then
                                .Item("EX10").Total += HrsEx_P(1)
                                .Item("10C").Exento += HrsEx_P(1)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                PgoExn = CDbl(PgoExn - DscExn(1))
                                PgoExn = CDbl(IIf(PgoExn <= 0, 0, PgoExn))

                            Else
                                If .Item("10C").Total <> 0 And Importe >= 0 Then
                                    .Item("EX10").Total += 0
                                    .Item("10C").Exento += 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    PgoExn = 0
                                End If
                            End If
                        End If
                        ' Semana is recorded only for weeks processed inside this block, which
                        ' drives the AcumExen reset on the next iteration.
                        Semana = CNCPTHRX.Semana
                    End If
                Next

                ' EXEN is incremented by all three exempt accumulators. EX17 and EX18 were not
                ' reset in this method, so any values they held before the call are included.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With
        Catch ex As Exception
            ' The exception is only reported and the function returns Nothing. Concepts keep
            ' whatever was written before the failure.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For positive hours the amount is SueldoDiario / 8 * 3 per hour, stored in element 0 and as
    ''' taxable in element 2; element 1 stays 0. A daily wage of 400 and 4 hours give 600. Zero or
    ''' negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim Resp(3) As Double
        Dim mCONCEPTOS_X As CLS_TRABAJADORc
        Try
            mCONCEPTOS_X = mTRABAJADOR
            If Horas > 0 Then
                Resp(0) = CDbl(mCONCEPTOS_X.SueldoDiario / 8 * 3 * Horas)
                Resp(2) = Resp(0)
                Resp(2) = Resp(0)
            End If
            Return Resp
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' This helper computes double-hour pay of SueldoDiario / 8 * 2 per hour and splits it into
    ''' exempt and taxable parts. The exempt cap is the base times 5 or 10 days, chosen by period
    ''' category as in the caller.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Calculo(4) As Double
        Try
            Dim mCONCEPTOS_X As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_X As CLS_PERIODO = mPERIODO
            If Horas > 0 Then
                Dim SalarioDiario As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                Dim DiasAdicionales As Double = IIf(Mid(mPERIODO_X.Categoria, 1, 1) = "Q", 10, 5)

                Dim TopeExn_X As Double
                TopeExn_X = SalarioDiario * DiasAdicionales
                Calculo(0) = CDbl(mCONCEPTOS_X.SueldoDiario / 8 * 2 * Horas)

                ' At or below the minimum wage the whole amount is exempt, and the taxable element
                ' 2 stays 0.
                If mCONCEPTOS_X.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Calculo(1) = Calculo(0)
                    Calculo(3) = Calculo(0)
                Else
                    ' Above the minimum wage, half the amount is exempt up to the cap. A wage of
                    ' 400 and 9 hours give 900, split 450 exempt and 450 taxable under a cap of
                    ' 1250.
                    If Calculo(0) / 2 <= TopeExn_X Then
                        Calculo(1) = CDbl(Calculo(0) / 2)
                        Calculo(2) = CDbl(Calculo(0) / 2)
                        Calculo(3) = CDbl(Calculo(0) / 2)
                    Else
                        Calculo(1) = TopeExn_X
                        Calculo(2) = CDbl(Calculo(0) - TopeExn_X)
                        Calculo(3) = TopeExn_X
                    End If
                End If


                ' This step applies the cap across the week. When the earlier exemption plus this
                ' one exceeds the cap, the exempt part shrinks to what is left, never below 0, and
                ' element 3 becomes the cap. With 1000 already exempt and 450 new against a cap of
                ' 1250, 250 is exempt. Element 2 is not adjusted.
                If AcumEx + Calculo(3) > TopeExn_X Then
                    Calculo(1) = CDbl(TopeExn_X - AcumEx)
                    If Calculo(1) < 0 Then Calculo(1) = 0
                    Calculo(3) = TopeExn_X
                Else
                    Calculo(3) = CDbl(AcumEx + Calculo(3))
                End If
            End If
            ' On an exception the message is shown and the function returns Nothing instead of an
            ' array.
            Return Calculo
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This helper prices fixed hours at SueldoDiario / 7 * 2 per hour. Its cap is always 5 days of
    ''' the base, whatever the period category. There is no cumulative adjustment, and element 3
    ''' simply mirrors the exempt part.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Calculo(4) As Double
        Try
            Dim mCONCEPTOS_X As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_X As CLS_PERIODO = mPERIODO
            If Horas > 0 Then
                Dim SalarioDiario As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                Dim TopeExn_X As Double
                TopeExn_X = SalarioDiario * 5

                Calculo(0) = CDbl(mCONCEPTOS_X.SueldoDiario / 7 * 2 * Horas)

                ' As for double hours, a wage at or below the minimum makes the whole amount
                ' exempt. Above it, half the amount is exempt up to the cap and the rest is
                ' taxable.
                If mCONCEPTOS_X.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Calculo(1) = Calculo(0)
                    Calculo(3) = Calculo(0)
                Else
                    If Calculo(0) / 2 <= TopeExn_X Then
                        Calculo(1) = CDbl(Calculo(0) / 2)
                        Calculo(2) = CDbl(Calculo(0) / 2)
                        Calculo(3) = CDbl(Calculo(0) / 2)
                    Else
                        Calculo(1) = TopeExn_X
                        Calculo(2) = CDbl(Calculo(0) - TopeExn_X)
                        Calculo(3) = TopeExn_X
                    End If
                End If
            End If
            Return Calculo
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function


#End Region

End Class
