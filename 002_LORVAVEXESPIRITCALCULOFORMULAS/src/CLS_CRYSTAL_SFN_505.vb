' Computes several payroll concepts for one worker and period by reading and writing entries of
' the mCONCEPTOS collection, keyed by concept code. The concepts are pending days (05/DPEND), a
' fully exempt reimbursement (06), compensations that feed the PGR1 or PGR2 accumulators (07, 08,
' 08A), and overtime, holiday and rest-day pay (10, 11, 17, 18, 10C) with their exempt parts. Each
' calculation either takes a captured Cap1 value or derives the amount, then splits Total into
' Exento and Gravado. The overtime routine groups time records by week, splits hours into double
' and triple, and passes a running exempt amount through private helpers that return arrays of
' amounts. Errors in any method are caught and shown in a message box, and values already written
' stay in place.
Option Strict Off
Option Explicit On

Imports ESPIRIT.DB.DataBaseAccess
Partial Public Class CLS_CRYSTAL_SFN_505
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sets concept 05 (pending days pay) and DPEND (the day count). A nonzero captured DPEND day
    ''' count comes first, then a nonzero captured 05 amount. Failing both, and only for Operacion
    ''' "N", days are derived from an entry or re-entry in the previous period when the worker had
    ''' no perceptions there. Every path ends with 05 fully taxed.
    ''' </summary>
    Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)

        Try
            With mCONCEPTOS

                ' Both totals are cleared first, so a path that sets nothing leaves zero rather
                ' than a value from an earlier run.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        ' A captured count is days: it becomes 05.Cap1 and is priced at
                        ' SueldoDiario, e.g. 3 days at 250 give 750. A captured zero leaves both
                        ' totals at zero.
                        .Item("DPEND").Total = .Item("DPEND").Cap1

                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If .Item("05").Capturado Then
                        If .Item("05").Cap1 <> 0 Then
                            ' Here Cap1 is taken as the money amount itself, not days, and 05.Cap1
                            ' keeps its captured value.
                            .Item("05").Total = .Item("05").Cap1
                        End If
                    Else


                        ' Derivation happens only for Operacion "N"; other operations leave both
                        ' totals at zero. Trim throws on a Nothing Operacion, which the Catch
                        ' reports.
                        If Operacion.Trim() = "N" Then
                            ' Applies when nothing was paid in the previous period and the last
                            ' movement is "A" or "R". The movement date must fall inside the
                            ' previous period's range; otherwise nothing is computed and the
                            ' ElseIf below is not tried either.
                            If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                                If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                                    ' DayOfYear in DateDiff counts calendar days between the
                                    ' dates, so a movement on the 10th with the period starting on
                                    ' the 16th gives 6 days.
                                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                    ' A movement dated after the period start gives a negative
                                    ' difference, which is floored at zero.
                                    If .Item("DPEND").Total < 0 Then
                                        .Item("DPEND").Total = 0
                                    End If

                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If


                            ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim() = "" Then
                                ' With no movement recorded, the hire date takes the place of the
                                ' movement date, under the same previous-period window.
                                If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                    If .Item("DPEND").Total < 0 Then
                                        .Item("DPEND").Total = 0
                                    End If

                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If

                            End If

                        End If

                    End If
                End If

                ' No part of 05 is exempt, so Gravado equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 06: a captured Cap1 replaces Total; otherwise the existing Total is kept. The whole
    ''' amount is exempt and nothing is taxed.
    ''' </summary>
    Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
    ''' Concept 07: a captured Cap1 replaces Total, and the amount is added to the PGR1 accumulator
    ''' and fully taxed.
    ''' </summary>
    Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                ' PGR1 is accumulated, not assigned, so running this twice without PGR1 being
                ' cleared counts the amount twice.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 08 follows the same steps as 07 and also feeds PGR1.
    ''' </summary>
    Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
    ''' Concept 08A: a captured Cap1 wins; otherwise it tops concept 31 up to 16 daily base
    ''' salaries. Concept 31 must already hold its Total. The result is added to PGR2 and fully
    ''' taxed.
    ''' </summary>
    Function p_08A_CompensacionCCT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                .Item("08A").Total = 0
                mTRABAJADOR.LoadKardexBasico()

                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else

                    Dim SalDiario As Double
                    ' The base is the UMA daily value when the concept's AplicaUma is exactly
                    ' "SI", otherwise the daily minimum wage.
                    SalDiario = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    Dim IngresosTotales As Double
                    IngresosTotales = SalDiario * 16

                    ' When 31 is zero, 08A stays at the zero set above. Example: a base of 100
                    ' gives 1600, and with 31 at 1200, 08A becomes 400.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = IngresosTotales - .Item("31").Total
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
    ''' Computes double overtime (10), triple overtime (11), holidays (17), rest days (18) and fixed
    ''' overtime (10C) from the time records. Exempt amounts are charged against a per-week
    ''' allowance, and the exempt totals EX10, EX17 and EX18 are added to EXEN. Only the 10, EX10
    ''' and 11 totals are cleared here; Cap1, Exento and the other concepts accumulate onto their
    ''' current values. A Nothing collection returns before any concept is touched.
    ''' </summary>
    Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If
        Try
            With mPERIODO
                With mTRABAJADOR
                    ' Only this innermost With supplies the .Item calls; the worker and period are
                    ' reached through their named variables.
                    With mCONCEPTOS

                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0
                        Dim exento_Grav As Double = 0

                        Dim SemanaAnt As Double
                        Dim Iteraciones As Integer


                        'Nueva coleccion para hrsExtras              mCONCEPTOSHrs


                        Dim mCONCEPTOSHrs1 As New CLS_TIEMPoEXTRA_COLLECTION
                        Dim M_TIEMPOExtra As CLS_TIEMPoEXTRA
                        Dim Semana As Integer
                        Dim SemanaAct As Integer

                        'CALCULO DE PRECALCULO TOTAL DE HORAS EXTRAS A PAGAR CONTRA H.E.que se exentan
                        Dim TE_Obj As CLS_TIEMPoEXTRA

                        ' Merges consecutive records of the same Semana into one object per week
                        ' in mCONCEPTOSHrs1, keyed by the week number as text. A new object is
                        ' started whenever the week differs from the previous record's, so the
                        ' input must be ordered by week for a week to be merged once. SemanaAct
                        ' ends as the number of input records.
                        For Each TE_Obj In mCONCEPTOSHrs
                            'CONCENTRACION HORAS EXTRAS
                            SemanaAct = SemanaAct + 1
                            If TE_Obj.Semana <> Semana Then
                                M_TIEMPOExtra = New CLS_TIEMPoEXTRA()
                                M_TIEMPOExtra.ClaveConcepto = TE_Obj.Semana.ToString
                            Else
                                ' For the same week as the previous record, the object already
                                ' added is fetched by its key and accumulated into.
                                M_TIEMPOExtra = mCONCEPTOSHrs1.Item(TE_Obj.Semana.ToString)
                            End If

                            M_TIEMPOExtra.DescansoActuales += TE_Obj.DescansoActuales
                            M_TIEMPOExtra.DescansoAnteriores += TE_Obj.DescansoAnteriores
                            M_TIEMPOExtra.DescansoTotal += TE_Obj.DescansoTotal
                            M_TIEMPOExtra.FestivoActual += TE_Obj.FestivoActual
                            M_TIEMPOExtra.FestivoAnteriores += TE_Obj.FestivoAnteriores
                            M_TIEMPOExtra.FestivoTotal += TE_Obj.FestivoTotal
                            M_TIEMPOExtra.HorasExtraActuales += TE_Obj.HorasExtraActuales
                            M_TIEMPOExtra.HorasExtraAnteriores += TE_Obj.HorasExtraAnteriores
                            M_TIEMPOExtra.HorasExtraTotales += TE_Obj.HorasExtraTotales
                            M_TIEMPOExtra.HorasExtra_fijas += TE_Obj.HorasExtra_fijas
                            M_TIEMPOExtra.ClavePeriodo = TE_Obj.ClavePeriodo
                            M_TIEMPOExtra.Semana = TE_Obj.Semana
                            mCONCEPTOSHrs1.Add(M_TIEMPOExtra)

                            Semana = TE_Obj.Semana

                        Next TE_Obj
                        'CONCENTRACION HORAS EXTRAS

                        Semana = 0
                        Dim vSalarioDiario As Double
                        Dim vDiasSemSel10 As Integer
                        ' The weekly allowance uses the UMA or the minimum wage according to
                        ' concept 10's Exento_UMA flag. The same allowance is shared below by 10,
                        ' 17, 18 and 10C.
                        vSalarioDiario = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        For Each TE_Obj In mCONCEPTOSHrs1


                            ' Categories starting with "Q" allow 10 days of base salary and others
                            ' 5, so a base of 100 gives 1000 or 500. vCantDiasSemSel10 is this
                            ' week's remaining exempt allowance and shrinks as each item takes its
                            ' share.
                            vDiasSemSel10 = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            Dim vCantDiasSemSel10 As Double = vSalarioDiario * vDiasSemSel10


                            ' exento_Grav, the running exempt amount passed to the helpers,
                            ' restarts when the week changes.
                            If TE_Obj.Semana <> Semana Then
                                exento_Grav = 0
                            End If


                            ' SemanaAnt receives the record count from the grouping loop and is
                            ' passed as the helpers' nExentos argument.
                            SemanaAnt = SemanaAct

                            Iteraciones = 36

                            Dim M_ As Double

                            Dim arrDobles As Double()

                            '<-- H.E.DOBLES -->

                            'PRE-CALCULO H.E.DOBLES (TOTAL A PAGAR, MONTO DE H.E.DOBLES AUN NO GRAVADAS Y HORAS ANTES DEL APLICADO H.E. TRIPLES.)
                            TE_Obj.HorasExtraDobles += IIf(TE_Obj.HorasExtraActuales >= Iteraciones, Iteraciones, TE_Obj.HorasExtraActuales)
                            ' The first 36 weekly hours count as double and any excess as triple,
                            ' e.g. 40 hours give 36 doubles and 4 triples. The counts are added to
                            ' whatever the week object already holds.
                            TE_Obj.HorasExtraTriples += IIf(TE_Obj.HorasExtraActuales >= Iteraciones, TE_Obj.HorasExtraActuales - Iteraciones, 0)

                            ' Everything below, including the update of Semana, runs only when
                            ' M_TIEMPOExtra, the object left by the grouping loop, is not flagged
                            ' as a truncated week.
                            If Not M_TIEMPOExtra.IsSemanaTrunca Then
                                ' The helper returns the pay, the exempt part, the taxed part and
                                ' the running exempt total in elements 0 to 3.
                                arrDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, TE_Obj.HorasExtraDobles, 0, SemanaAnt, exento_Grav, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += TE_Obj.HorasExtraDobles
                                .Item("10").Total += arrDobles(0)
                                exento_Grav += arrDobles(3)

                                M_ = arrDobles(1)
                                ' If the exempt part reaches the remaining allowance, only the
                                ' allowance is exempted and it drops to zero. In this branch the
                                ' taxed part is not added to PGR1.
                                If M_ >= vCantDiasSemSel10 Then
                                    .Item("EX10").Total += vCantDiasSemSel10
                                    .Item("10").Exento += vCantDiasSemSel10
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    vCantDiasSemSel10 = 0
                                Else

                                    ' Otherwise the full exempt part is exempted and the taxed
                                    ' part goes to PGR1. The allowance is reduced and floored at
                                    ' zero; e.g. an allowance of 500 and an exempt part of 300
                                    ' leave 200.
                                    .Item("EX10").Total += arrDobles(1)
                                    .Item("PGR1").Total += arrDobles(2)
                                    .Item("10").Exento += arrDobles(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    vCantDiasSemSel10 -= arrDobles(1)
                                    vCantDiasSemSel10 = IIf(vCantDiasSemSel10 <= 0, 0, vCantDiasSemSel10)
                                End If

                                '<-- H.E.DOBLES -->

                                '<-- H.E.TRIPLES -->

                                ' Entra en PRE-CALCULO
                                Dim arrTriples As Double()
                                ' Triple hours are never exempt: the whole amount is taxed and
                                ' also added to PGR1.
                                arrTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, TE_Obj.HorasExtraTriples)
                                .Item("11").Cap1 += TE_Obj.HorasExtraTriples
                                .Item("11").Total += arrTriples(0)
                                .Item("PGR1").Total += arrTriples(2)

                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                                '<-- H.E.TRIPLES -->

                                '<-- FESTIVO -->

                                '  Entra en PRE-CALCULO
                                Dim arrFestivo As Double()
                                ' Holiday pay passes concept 17's own Exento_UMA flag to the
                                ' helper, while the allowance still comes from concept 10's base.
                                arrFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, TE_Obj.FestivoActual, 0, SemanaAnt, exento_Grav, .Item("17").Exento_UMA)
                                .Item("17").Cap1 += TE_Obj.FestivoActual
                                .Item("17").Total += arrFestivo(0)
                                exento_Grav += arrFestivo(3)

                                M_ = arrFestivo(1)

                                ' And binds tighter than Or, so this reads M_ >= allowance Or
                                ' (allowance > 0 And 17 has a total And there are holiday units).
                                ' With allowance left, the whole exempt part is exempted, not
                                ' limited to the allowance, and the allowance is then zeroed. With
                                ' none left, nothing more is exempted.
                                If M_ >= vCantDiasSemSel10 Or vCantDiasSemSel10 > 0 And .Item("17").Total <> 0 And TE_Obj.FestivoActual > 0 Then

                                    If vCantDiasSemSel10 > 0 Then
                                        .Item("EX17").Total += arrFestivo(1)
                                        .Item("17").Exento += arrFestivo(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                        vCantDiasSemSel10 = 0
                                    Else
                                        If .Item("17").Total <> 0 And M_ > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            vCantDiasSemSel10 = 0
                                        End If
                                    End If
                                    'en caso de que sea igual a cero M_=0 no hace ninguna operacion de pre-calculo
                                ElseIf M_ <> 0 Then
                                    ' Reached when the first test fails but an exempt part exists:
                                    ' that part is exempted and subtracted from the allowance,
                                    ' floored at zero.
                                    .Item("EX17").Total += M_
                                    .Item("17").Exento += M_
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                    vCantDiasSemSel10 -= M_
                                    vCantDiasSemSel10 = IIf(vCantDiasSemSel10 <= 0, 0, vCantDiasSemSel10)
                                ElseIf .Item("17").Total <> 0 And M_ > 0 Then
                                    .Item("EX17").Total += 0
                                    .Item("17").Exento += 0
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    vCantDiasSemSel10 = 0
                                End If

                                '<-- FESTIVO -->

                                '<-- DESCANSO -->

                                Dim arrDescanso As Double()
                                ' Rest days pass concept 18's flag to the helper. The allowance
                                ' test below reads element 3, the running exempt total, while the
                                ' amount actually exempted is element 1.
                                arrDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, TE_Obj.DescansoActuales, 0, SemanaAnt, exento_Grav, .Item("18").Exento_UMA)
                                .Item("18").Cap1 += TE_Obj.DescansoActuales
                                .Item("18").Total += arrDescanso(0)
                                exento_Grav += arrDescanso(3)

                                M_ = arrDescanso(3)

                                ' When the running total covers the remaining allowance, exactly
                                ' the allowance is exempted and used up.
                                If M_ >= vCantDiasSemSel10 And vCantDiasSemSel10 > 0 Then
                                    .Item("EX18").Total += vCantDiasSemSel10
                                    .Item("18").Exento += vCantDiasSemSel10
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    vCantDiasSemSel10 = 0
                                Else
                                    ' Below the allowance, element 1 is exempted and subtracted
                                    ' from it.
                                    If M_ > 0 And vCantDiasSemSel10 > 0 And M_ < vCantDiasSemSel10 Then
                                        .Item("EX18").Total += arrDescanso(1)
                                        .Item("18").Exento += arrDescanso(1)
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        vCantDiasSemSel10 -= arrDescanso(1)
                                        vCantDiasSemSel10 = IIf(vCantDiasSemSel10 <= 0, 0, vCantDiasSemSel10)
                                    Else

                                        ' Otherwise, with a total present, nothing more is
                                        ' exempted, Gravado is refreshed and the allowance is
                                        ' zeroed.
                                        If .Item("18").Total <> 0 And M_ >= 0 Then
                                            .Item("EX18").Total += 0
                                            .Item("18").Exento += 0
                                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                            vCantDiasSemSel10 = 0
                                        End If
                                    End If
                                End If

                                '<-- DESCANSO -->


                                '<-- H.E.FIJAS -->

                                Dim arrDoblesFijas As Double()
                                ' Fixed overtime exempt parts are recorded under 10C but counted
                                ' in EX10, the same exempt bucket as doubles. Here element 1, not
                                ' element 3, is added to exento_Grav.
                                arrDoblesFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, TE_Obj.HorasExtra_fijas, 0, SemanaAnt, exento_Grav, .Item("10C").Exento_UMA)
                                .Item("10C").Cap1 += TE_Obj.HorasExtra_fijas
                                .Item("10C").Total += arrDoblesFijas(0)
                                exento_Grav += arrDoblesFijas(1)

                                M_ = arrDoblesFijas(1)
                                If M_ >= vCantDiasSemSel10 And vCantDiasSemSel10 > 0 Then
                                    .Item("EX10").Total += vCantDiasSemSel10
                                    .Item("10C").Exento += vCantDiasSemSel10
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    vCantDiasSemSel10 = 0
                                Else
                                    If M_ > 0 And vCantDiasSemSel10 > 0 And M_ < vCantDiasSemSel10 Then
                                        .Item("EX10").Total += arrDoblesFijas(1)
                                        .Item("10C").Exento += arrDoblesFijas(1)
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                        vCantDiasSemSel10 -= arrDescanso(1)
                                        vCantDiasSemSel10 = IIf(vCantDiasSemSel10 <= 0, 0, vCantDiasSemSel10)
                                    Else

                                        If .Item("10C").Total <> 0 And M_ >= 0 Then
                                            .Item("EX10").Total += 0
                                            .Item("10C").Exento += 0
                                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                            vCantDiasSemSel10 = 0
                                        End If
                                    End If

                                End If

                                '<-- H.E.FIJAS -->

                                Semana = TE_Obj.Semana
                            End If

                        Next


                        ' EX17 and EX18 are not cleared in this method, so EXEN receives whatever
                        ' they held before plus this run's exemptions.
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
    ''' Returns a four-element array. Element 0 is the triple-time pay, SueldoDiario/8 times 3 times
    ''' hours, and element 2 repeats it as the taxed amount; e.g. 400 a day and 4 hours give 600.
    ''' Elements 1 and 3 stay zero, and zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()

        Dim arrResultado(3) As Double

        Try
            With mTRABAJADOR

                If Horas > 0 Then
                    arrResultado(0) = (.SueldoDiario / 8) * 3 * Horas
                    arrResultado(2) = arrResultado(0)
                    arrResultado(2) = arrResultado(0) 'Mismo monto y se promedia en pgr1
                End If

                Return arrResultado
            End With
        Catch ex As Exception
            ' On an exception the function falls through and returns Nothing, so a caller indexing
            ' the result fails into its own Catch.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices double overtime at SueldoDiario/8 times 2 per hour and splits it into exempt and
    ''' taxed parts. The result holds the pay, the exempt part, the taxed part and the running
    ''' exempt total in elements 0 to 3; element 4 is not set. Zero or negative hours return all
    ''' zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim arrResultado(4) As Double
        Dim SalarioMinimo As Double
        Dim VecesExento As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        SalarioMinimo = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim DiasSemSel10 As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        ' VecesExento is the exemption limit: 10 base salaries for "Q" categories,
                        ' otherwise 5.
                        VecesExento = SalarioMinimo * DiasSemSel10

                        arrResultado(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas

                        ' A worker earning at most the minimum wage gets the whole amount exempt
                        ' with no taxed part, whatever the UMA flag says.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            arrResultado(1) = arrResultado(0)
                            arrResultado(3) = arrResultado(0)
                        Else

                            ' Otherwise half the pay is exempt up to VecesExento. With
                            ' SueldoDiario 400 and a limit of 500, 10 hours pay 1000: half is 500,
                            ' so 500 is exempt and 500 taxed. 20 hours pay 2000: half is 1000,
                            ' which exceeds 500, so 500 is exempt and 1500 taxed.
                            If arrResultado(0) / 2 <= VecesExento Then
                                arrResultado(1) = arrResultado(0) / 2
                                arrResultado(2) = arrResultado(0) / 2
                                arrResultado(3) = arrResultado(0) / 2
                            Else
                                arrResultado(1) = VecesExento
                                arrResultado(2) = arrResultado(0) - VecesExento
                                arrResultado(3) = VecesExento
                            End If

                        End If


                        ' The exempt part is then capped by what AcumEx has already used of the
                        ' limit. With a limit of 500, AcumEx of 300 and an exempt part of 400, 200
                        ' is exempt and the running total becomes 500. The taxed element is not
                        ' increased by the amount cut.
                        If AcumEx + arrResultado(3) > VecesExento Then
                            arrResultado(1) = VecesExento - AcumEx
                            If arrResultado(1) < 0 Then arrResultado(1) = 0
                            arrResultado(3) = VecesExento
                        Else
                            arrResultado(3) = AcumEx + arrResultado(3)
                        End If

                    End If

                    Return arrResultado

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Splits fixed overtime pay the same way as the double overtime helper, with three
    ''' differences. The hourly rate is SueldoDiario/7, the limit is always 5 base salaries whatever
    ''' the category, and AcumEx does not cap the result, so element 3 is this call's exempt part
    ''' only. Example: 350 a day and 7 hours pay 700, and half of it, 350, is exempt when the limit
    ''' allows.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim arrResultado(4) As Double
        Dim SalarioMinimo As Double
        Dim VecesExento As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then

                        SalarioMinimo = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        VecesExento = SalarioMinimo * 5

                        arrResultado(0) = (mTRABAJADOR.SueldoDiario / 7) * 2 * Horas

                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            arrResultado(1) = arrResultado(0)
                            arrResultado(3) = arrResultado(0)
                        Else

                            If arrResultado(0) / 2 <= VecesExento Then
                                arrResultado(1) = arrResultado(0) / 2
                                arrResultado(2) = arrResultado(0) / 2
                                arrResultado(3) = arrResultado(0) / 2
                            Else
                                arrResultado(1) = VecesExento
                                arrResultado(2) = arrResultado(0) - VecesExento
                                arrResultado(3) = VecesExento
                            End If

                        End If

                    End If

                    Return arrResultado
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

End Class
