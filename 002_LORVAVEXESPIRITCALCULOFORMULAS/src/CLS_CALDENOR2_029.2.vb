' Calculates payroll concept amounts for one worker and period (pending days, an exempt
' reimbursement, three compensations and overtime) and splits each into exempt and taxable parts.
' Every method works on the shared concept collection by key. Several also add into running
' accumulators (PGR1, PGR2, EXEN) that are never reset here, so each method should run once per
' calculation and in order. p_08A reads concept 31's total, so 31 must be computed first. Overtime
' records are summed per week, then divided between a weekly exempt budget and taxable pay by
' helper functions that return arrays. An exception inside any method is shown in a message box
' and swallowed.
Imports System.Windows.Forms
Imports CoreFramework.Interface
Imports MinetraLogic.KARDEX
Imports MinetraLogic.MOVIMIENTO
Imports MinetraModel.KARDEX
Partial Public Class CLS_CALDENOR2_029
    Implements I_FORMULARIO

#Region " INCIDENCIAS al 40 "

    ''' <summary>
    ''' Works out pending days (DPEND) and their pay (concept 05). A captured day count in DPEND
    ''' wins over a captured amount in 05. Only when neither is captured and Operacion is "N" are
    ''' the days derived from the worker's dates. Nothing is returned; the results live in the
    ''' collection.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                            ByVal Operacion As String)

        Try
            With mCONCEPTOS
                ' INICIALIZAR
                .Item("DPEND").Total = 0
                ' Both totals start at zero, so when a captured value is 0 or no branch applies,
                ' 05 ends at zero rather than keeping an earlier result.
                .Item("05").Total = 0
                '
                If .Item("DPEND").Capturado Then
                    ' dias libres
                    If Not .Item("DPEND").Cap1 = 0 Then
                        ' DPEND.Cap1 holds days. 05.Cap1 mirrors that count, and 05.Total becomes
                        ' days times the daily wage, e.g. 3 days at 400 gives 1,200.
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                    '

                Else
                    If .Item("05").Capturado Then
                        If Not .Item("05").Cap1 = 0 Then
                            ' Here Cap1 of 05 is taken as a money amount, not days, so it is used
                            ' directly without the daily wage.
                            .Item("05").Total = .Item("05").Cap1
                        End If
                    Else
                        ' Days are derived only when the worker earned nothing in the previous
                        ' period (PercPeriodoAnt = 0). The start is either a movement "A" or "R"
                        ' dated inside the previous period or, with no movement recorded, an entry
                        ' date inside it.
                        If Operacion.Trim = "N" Then
                            If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or
                               mTRABAJADOR.UltimoMovimiento = "R") Then
                                If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And
                                    mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                    ' DateDiff with DayOfYear counts calendar days from the
                                    ' movement to the start of this period. A movement seven days
                                    ' before the start yields 7 days, paid as 7 times
                                    ' SueldoDiario.
                                    .Item("DPEND").Total =
                                       DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                    ' A movement dated after the period start would give a
                                    ' negative count, which is floored at zero so no negative pay
                                    ' results.
                                    If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total =
                                        .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If
                            ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And Trim(mTRABAJADOR.UltimoMovimiento) = "" Then
                                'si no tuvo movimientos anteriores tomamos la fecha de ingreso
                                If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And
                                    mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                    ' Same calculation as the movement case, using FechaIngreso as
                                    ' the starting day.
                                    .Item("DPEND").Total =
                                       DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                    If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total =
                                        .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If
                            End If


                        End If
                    End If

                End If
                '
                .Item("05").Exento = 0
                ' Pending-day pay is fully taxable: Exento is forced to 0, so Gravado equals the
                ' total.
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With ' mCONCEPTOS
        Catch ex As Exception
            ' The error is only displayed. The concepts keep whatever values were set before the
            ' failure, and the caller is not told.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 06 is fully exempt. A captured Cap1 replaces the total; otherwise the total already
    ''' in the collection is kept rather than reset, and all of it becomes the exempt amount.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
    ''' Concept 07 takes its captured amount, or otherwise keeps its existing total. It is fully
    ''' taxable and is added into the PGR1 group accumulator.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                ' PGR1 is only added to here, so calling this method twice in one calculation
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
    ''' Same pattern as 07 for concept 08: the captured amount if any, added to PGR1, fully taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
    ''' Concept 08A tops up concept 31 to sixteen days of a base wage for active workers whose
    ''' CategoriaFactor is "S", unless an amount is captured. The result is fully taxable and is
    ''' added to PGR2.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR
                ' Inside this inner With, a leading dot refers to mCONCEPTOS, so worker members
                ' are written with mTRABAJADOR spelled out.
                With mCONCEPTOS
                    ' The reset means a worker outside the condition, or one whose concept 31 is
                    ' zero, gets 0 instead of a prior value.
                    .Item("08A").Total = 0
                    ' LoadKardexBasico runs on every call, captured or not, before the worker's
                    ' flags are tested.
                    mTRABAJADOR.LoadKardexBasico()
                    Dim PrimaAnual As Double
                    If Not .Item("08A").Capturado Then
                        ' por ahora solo el 31 
                        If mTRABAJADOR.Activo And mTRABAJADOR.CategoriaFactor = "S" Then
                            ' A base of 200 gives PrimaAnual 3,200, and with 31 totalling
                            ' 1,200 the compensation is 2,000. It is 0 when 31 is 0 or
                            ' exceeds 16 days of the base, so 31 must already
                            ' be calculated.
                            Dim sm As Double = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The base is the daily UMA when the concept's AplicaUma is "SI",
                            ' otherwise the minimum wage. Sixteen days of it form PrimaAnual.
                            PrimaAnual = sm * 16
                            If Not .Item("31").Total = 0 Then
                                .Item("08A").Total = PrimaAnual - .Item("31").Total  ''prima vacacional, comision?bonos
                                If .Item("08A").Total < 0 Then .Item("08A").Total = 0
                            End If
                        End If
                    Else
                        ' A captured Cap1 is used as the amount as it stands, skipping the worker
                        ' checks.
                        .Item("08A").Total = .Item("08A").Cap1
                    End If
                    .Item("PGR2").Total += .Item("08A").Total

                    .Item("08A").Exento = 0
                    .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
                End With ' mCONCEPTOS
            End With ' mTRABAJADOR
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

#End Region

#Region " HORAS EXTRAS "

    ''' <summary>
    ''' Turns the worker's overtime records into double hours (10), triple hours (11), holiday work
    ''' (17), rest-day work (18) and fixed hours (10C), sharing one exempt budget per week among
    ''' them. Only the totals of 10, EX10 and 11 are reset here. Cap1, Exento and the other totals
    ''' are added to, so they carry whatever they held on entry.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' Without overtime records, nothing is reset or computed.
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0
                        Dim pagadoEmpresaUltimas4 As Double = 0
                        ' totalHE0199 holds one summed record per week, keyed by the week number
                        ' as text.
                        Dim totalHE0199 As New CLS_TIEMPoEXTRA_COLLECTION
                        Dim thisPeriodo As CLS_TIEMPoEXTRA
                        Dim oldPeriodo As Integer
                        Dim ciclo As Integer = 0
                        For Each HEXTRA As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                            ciclo = ciclo + 1
                            ' Grouping only merges consecutive records with the same Semana, so
                            ' input must arrive ordered by week; a week that reappears later
                            ' starts a new sum. Because oldPeriodo starts at 0, a first record for
                            ' week 0 is looked up instead of created.
                            If Not HEXTRA.Semana = oldPeriodo Then
                                thisPeriodo = New CLS_TIEMPoEXTRA
                                thisPeriodo.ClaveConcepto = HEXTRA.Semana.ToString
                            Else
                                ' Reuses the week object already in totalHE0199, so its counters
                                ' keep adding up.
                                thisPeriodo = totalHE0199.Item(HEXTRA.Semana.ToString)
                            End If


                            ' Each counter of the record is added into the week's sum, e.g. 4 and
                            ' 6 overtime hours in two records of the same week give 10.
                            thisPeriodo.DescansoActuales += HEXTRA.DescansoActuales
                            thisPeriodo.DescansoAnteriores += HEXTRA.DescansoAnteriores
                            thisPeriodo.DescansoTotal += HEXTRA.DescansoTotal
                            thisPeriodo.FestivoActual += HEXTRA.FestivoActual
                            thisPeriodo.FestivoAnteriores += HEXTRA.FestivoAnteriores
                            thisPeriodo.FestivoTotal += HEXTRA.FestivoTotal
                            thisPeriodo.HorasExtraActuales += HEXTRA.HorasExtraActuales
                            thisPeriodo.HorasExtraAnteriores += HEXTRA.HorasExtraAnteriores
                            thisPeriodo.HorasExtraTotales += HEXTRA.HorasExtraTotales
                            thisPeriodo.HorasExtra_fijas += HEXTRA.HorasExtra_fijas

                            thisPeriodo.ClavePeriodo = HEXTRA.ClavePeriodo
                            thisPeriodo.Semana = HEXTRA.Semana
                            totalHE0199.Add(thisPeriodo)

                            oldPeriodo = HEXTRA.Semana
                        Next
                        oldPeriodo = 0
                        ' pagHra is the daily base for the exempt budget: the UMA when concept 10
                        ' is flagged Exento_UMA, otherwise the minimum wage.
                        Dim pagHra As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        For Each HEXTRA As CLS_TIEMPoEXTRA In totalHE0199
                            ' Categories starting with "Q" use 10 days and others 5, so the weekly
                            ' budget efex10 is five or ten times the base, e.g. 5 × 200 = 1,000.
                            ' The budget is created anew for each summed week.
                            Dim u5g As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            Dim efex10 As Double = pagHra * u5g

                            ' The running exempt passed to the helpers restarts whenever the week
                            ' changes.
                            If Not HEXTRA.Semana = oldPeriodo Then
                                pagadoEmpresaUltimas4 = 0
                            End If
                            Dim cc As Double = ciclo
                            ' The first 9 hours (18 for "Q" categories) of HorasExtraActuales are
                            ' paid double and the rest triple. For example, 12 hours in a weekly
                            ' period give 9 double and 3 triple.
                            Dim doble As Integer = IIf(
                                    Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            Dim pri8 As Integer = doble
                            HEXTRA.HorasExtraDobles += IIf(
                                    HEXTRA.HorasExtraActuales >= pri8, pri8, HEXTRA.HorasExtraActuales)
                            HEXTRA.HorasExtraTriples += IIf(
                                    HEXTRA.HorasExtraActuales >= pri8, HEXTRA.HorasExtraActuales - pri8, 0)

                            ' The double, triple, holiday and rest block below runs only when
                            ' thisPeriodo, the last week object built by the grouping loop, is not
                            ' IsSemanaTrunca. Fixed hours after the block run for every week.
                            Dim topdble As Double

                            ' doble 
                            '-----------------------------------------------
                            If Not thisPeriodo.IsSemanaTrunca Then
                                ' segun la categoria .. 
                                Dim DE_01() As Double
                                ' The helper returns pay in (0), the exempt part in (1), the
                                ' taxable rest in (2) and the running weekly exempt in (3). Entry
                                ' (3) is added to pagadoEmpresaUltimas4 for the later helpers.
                                DE_01 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR,
                                                                   mPERIODO,
                                                                    HEXTRA.HorasExtraDobles, 0, cc, pagadoEmpresaUltimas4,
                                                                    .Item("10").Exento_UMA)
                                .Item("10").Cap1 += HEXTRA.HorasExtraDobles
                                .Item("10").Total += DE_01(0)
                                pagadoEmpresaUltimas4 += DE_01(3)

                                topdble = DE_01(1)
                                ' If the exempt share reaches the remaining budget, only the
                                ' budget is exempted and the budget is spent. Otherwise the whole
                                ' share is exempt, the taxable rest DE_01(2) goes to PGR1, and the
                                ' budget shrinks. With a 1,000 budget and an 800 share, 800 is
                                ' exempt and 200 remains.
                                If topdble >= efex10 Then

                                    .Item("EX10").Total += efex10
                                    .Item("10").Exento += efex10
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    efex10 = 0 ' ya se calculo

                                Else
                                    .Item("EX10").Total += DE_01(1)

                                    .Item("PGR1").Total += DE_01(2) ' sobrante... pasa al siguiente grupo

                                    .Item("10").Exento += DE_01(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    efex10 -= DE_01(1)
                                    efex10 = IIf(efex10 <= 0, 0, efex10)
                                End If

                                ' triple 
                                '
                                Dim DE_02() As Double

                                ' Triple hours are never exempt; their whole pay goes to the
                                ' taxable part of 11 and to PGR1.
                                DE_02 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HEXTRA.HorasExtraTriples)
                                .Item("11").Cap1 += HEXTRA.HorasExtraTriples
                                .Item("11").Total += DE_02(0)

                                .Item("PGR1").Total += DE_02(2)

                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                                ' festivos
                                Dim DE_03() As Double
                                ' Holiday pay (17) comes from SUB_FESTIVO_. Its (1) entry is
                                ' treated as the exempt share, and its (3) entry is added to the
                                ' running exempt.
                                DE_03 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HEXTRA.FestivoActual,
                                              0, cc, pagadoEmpresaUltimas4,
                                              .Item("17").Exento_UMA)
                                .Item("17").Cap1 += HEXTRA.FestivoActual
                                .Item("17").Total += DE_03(0)
                                pagadoEmpresaUltimas4 += DE_03(3)

                                topdble = DE_03(1)
                                ' The first branch applies when the share reaches the budget, or
                                ' when budget remains and there are holiday hours with pay. If
                                ' budget remains, the whole DE_03(1) is exempted and the budget
                                ' closes at zero; with no budget left, only Gravado is refreshed.
                                ' Otherwise a nonzero share is exempted and subtracted from the
                                ' budget.
                                If topdble >= efex10 Or (efex10 > 0 And Not .Item("17").Total = 0 _
                                      And HEXTRA.FestivoActual > 0) Then
                                    If efex10 > 0 Then
                                        .Item("EX17").Total += DE_03(1)
                                        .Item("17").Exento += DE_03(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        efex10 = 0 ' ya se calculo

                                    Else ' no se ajusta nunca 
                                        If Not .Item("17").Total = 0 And topdble > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            efex10 = 0 ' ya se calculo
                                        End If
                                    End If
                                Else
                                    If Not topdble = 0 Then
                                        .Item("EX17").Total += topdble
                                        .Item("17").Exento += topdble
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        efex10 -= topdble
                                        efex10 = IIf(efex10 <= 0, 0, efex10)

                                    Else ' no se ajusta nunca 
                                        If Not .Item("17").Total = 0 And topdble > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            efex10 = 0 ' ya se calculo
                                        End If
                                    End If
                                End If

                                ' descanso
                                Dim DE_04() As Double
                                ' Rest-day pay (18) comes from SUB_DESCANSO_. The comparison below
                                ' uses its (3) entry, while the amount exempted in the middle case
                                ' is its (1) entry.
                                DE_04 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HEXTRA.DescansoActuales,
                                              0, cc, pagadoEmpresaUltimas4, .Item("18").Exento_UMA)
                                .Item("18").Cap1 += HEXTRA.DescansoActuales
                                .Item("18").Total += DE_04(0)
                                pagadoEmpresaUltimas4 += DE_04(3)

                                topdble = DE_04(3)
                                ' If (3) covers the remaining budget, the rest of the budget is
                                ' exempt and spent. If (3) is positive but smaller, (1) is
                                ' exempted and deducted. Otherwise only Gravado is refreshed, and
                                ' the budget is closed when there is rest-day pay.
                                If topdble >= efex10 And efex10 > 0 Then
                                    .Item("EX18").Total += efex10
                                    .Item("18").Exento += efex10
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    efex10 = 0 ' ya se calculo

                                Else
                                    If topdble > 0 And efex10 > 0 And topdble < efex10 Then
                                        .Item("EX18").Total += DE_04(1)
                                        .Item("18").Exento += DE_04(1)
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        efex10 -= DE_04(1)
                                        efex10 = IIf(efex10 <= 0, 0, efex10)


                                    Else
                                        If Not DE_04(0) = 0 And topdble >= 0 Then
                                            .Item("EX18").Total += 0
                                            .Item("18").Exento += 0
                                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                            efex10 = 0 ' ya se calculo
                                        End If
                                    End If
                                End If
                            End If


                            '-----------------------------------------------

                            ' 10c

                            Dim DE_05() As Double

                            ' Fixed hours (10C) are computed for every week, outside the
                            ' truncated-week check. Their exempt share counts toward EX10, not a
                            ' separate bucket.
                            DE_05 = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR,
                                                              mPERIODO,
                                                              HEXTRA.HorasExtra_fijas, 0, cc, pagadoEmpresaUltimas4,
                                                                .Item("10C").Exento_UMA)
                            .Item("10C").Cap1 += HEXTRA.HorasExtra_fijas
                            .Item("10C").Total += DE_05(0)
                            ' Here entry (1), the exempt share, is added to the running exempt,
                            ' because the fixed-hours helper does not include AcumEx in (3).
                            pagadoEmpresaUltimas4 += DE_05(1)
                            topdble = DE_05(1)
                            ' Same three-way split as the rest-day case: the remaining budget, the
                            ' full share, or nothing exempt.
                            If topdble >= efex10 And efex10 > 0 Then
                                .Item("EX10").Total += efex10
                                .Item("10C").Exento += efex10
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                efex10 = 0 ' ya se calculo

                            Else
                                If topdble > 0 And efex10 > 0 And topdble < efex10 Then
                                    .Item("EX10").Total += DE_05(1)
                                    .Item("10C").Exento += DE_05(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    efex10 -= DE_05(1)
                                    efex10 = IIf(efex10 <= 0, 0, efex10)


                                Else
                                    If Not .Item("10C").Total = 0 And topdble >= 0 Then
                                        .Item("EX10").Total += 0
                                        .Item("10C").Exento += 0
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                        efex10 = 0 ' ya se calculo
                                    End If
                                End If
                            End If

                            oldPeriodo = HEXTRA.Semana

                        Next

                        ' The exempt totals of 10 (including 10C), 17 and 18 are added into EXEN.
                        ' EX17 and EX18 are not reset in this method, so they include any value
                        ' they held on entry.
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

#End Region ' HORAS EXTRAS

#Region " SUBS "
    ''' <summary>
    ''' Pays triple-rate hours at an eighth of the daily wage times 3 per hour, e.g. 400 / 8 × 3 × 3
    ''' hours = 450. Entry (0) is the pay and (2) the taxable part, while (1) and (3) stay 0. For
    ''' zero or negative hours, all four entries are 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal Horas As Double) As Double()
        Try
            Dim mVALORES(3) As Double
            With mTRABAJADOR
                If Horas > 0 Then
                    mVALORES(0) = .SueldoDiario / 8 * 3 * Horas
                    mVALORES(2) = mVALORES(0)
                    mVALORES(2) = mVALORES(0)
                End If
            End With
            Return mVALORES
        Catch ex As Exception
            ' After the message the function returns Nothing. Indexing that result in the caller
            ' raises an error, which p_10's handler catches.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays double-rate hours at an eighth of the daily wage times 2 per hour and splits the pay
    ''' into (0) pay, (1) exempt, (2) taxable and (3) the running weekly exempt including AcumEx.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                               ByVal Horas As Double,
                                               ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try

            With mPERIODO
                With mTRABAJADOR
                    Dim mVALORES(4) As Double
                    Dim u5g As Double
                    If Horas > 0 Then
                        Dim factor As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' quincenal o semanal 
                        Dim u5dias As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        ' u5g is the weekly exempt cap: five days of the base, or ten for "Q"
                        ' categories, matching efex10 in the caller.
                        u5g = factor * u5dias
                        ' For example, a daily wage of 400 and 4 hours give 400 / 8 × 2 × 4 = 400.
                        mVALORES(0) = .SueldoDiario / 8 * 2 * Horas

                        ' At or below the minimum wage the whole pay is exempt and (2) stays
                        ' 0 until the weekly cap below is reached.
                        If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then ' control de sueldo
                            mVALORES(1) = mVALORES(0)
                            mVALORES(3) = mVALORES(0)
                        Else
                            ' tope
                            If mVALORES(0) / 2 <= u5g Then
                                ' Above the minimum wage, half the pay is exempt, limited to u5g.
                                ' Against a cap of 1,000, a pay of 400 gives 200 exempt and 200
                                ' taxable, and a pay of 3,000 gives 1,000 exempt and 2,000
                                ' taxable.
                                mVALORES(1) = mVALORES(0) / 2
                                mVALORES(2) = mVALORES(0) / 2
                                mVALORES(3) = mVALORES(0) / 2
                            Else
                                mVALORES(1) = u5g
                                mVALORES(2) = mVALORES(0) - u5g
                                mVALORES(3) = u5g
                            End If
                        End If

                        ' This caps the week's running exempt at u5g. With AcumEx 700 and 450
                        ' new, only 300 is exempt, (2) takes the rest and (3) becomes 1,000.
                        If AcumEx + mVALORES(3) > u5g Then
                            mVALORES(1) = u5g - AcumEx
                            If mVALORES(1) < 0 Then mVALORES(1) = 0
                            mVALORES(2) = mVALORES(0) - mVALORES(1)
                            mVALORES(3) = u5g
                        Else
                            mVALORES(3) = AcumEx + mVALORES(3)

                        End If


                    End If
                    ' With no hours every entry is 0, so the caller adds nothing to its totals or
                    ' to the running exempt.
                    Return mVALORES
                End With
            End With

        Catch ex As Exception
            ' On error the result is Nothing, so the caller fails when it reads DE_01 and falls
            ' into p_10's handler.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same split to fixed hours, with three differences: pay uses a seventh of the
    ''' daily wage, the cap is always five days of the base with no "Q" distinction, and there is no
    ''' check against AcumEx. As a result, (3) equals only this call's exempt share.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                               ByVal Horas As Double,
                                               ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try

            With mPERIODO
                With mTRABAJADOR
                    Dim mVALORES(4) As Double
                    Dim u5g As Double
                    If Horas > 0 Then
                        Dim factor As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        u5g = factor * 5
                        ' dobles 10 1/7
                        mVALORES(0) = .SueldoDiario / 7 * 2 * Horas
                        If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then ' control d sueldo
                            ' At or below the minimum wage the whole pay is exempt, and (2) stays
                            ' 0.
                            mVALORES(1) = mVALORES(0)
                            mVALORES(3) = mVALORES(0)
                        Else
                            ' tope
                            If mVALORES(0) / 2 <= u5g Then
                                mVALORES(1) = mVALORES(0) / 2
                                mVALORES(2) = mVALORES(0) / 2
                                mVALORES(3) = mVALORES(0) / 2
                            Else
                                mVALORES(1) = u5g
                                mVALORES(2) = mVALORES(0) - u5g
                                mVALORES(3) = u5g

                            End If
                        End If
                    End If
                    ' Zero or negative hours return all zeros.
                    Return mVALORES
                End With
            End With

        Catch ex As Exception
            ' On error the result is Nothing, which makes the caller fail when it reads DE_05 and
            ' fall into p_10's handler.
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function


#End Region ' SUBS


End Class
