' Calculates payroll concepts for one worker and period by reading and writing entries of the
' concept collection, keyed by short codes. The public methods other than p_06_RembolsoInfonavit
' add their taxable amounts into the running totals PGR1 or PGR2. Simple concepts take Cap1 when
' flagged as captured, then split Total into Exento and Gravado. p_10_HORAS_EXTRAS_ groups
' overtime records by week and splits hours into double and triple time. It calls the private SUB_
' helpers, which return arrays holding total, exempt, taxed and running exempt amounts; a weekly
' allowance built from GetSalarioMinimo_ is consumed by concepts 10, 17 and 18 in that order. Each
' method catches its own exceptions and shows them in a message box instead of raising them.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.NOMINA


Partial Public Class CLS_CRYSTAL_CIS
    Implements I_FORMULARIO


    '========================================================================================
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes pending days in DPEND and pays them through concept 05 at the daily wage. A
        ' captured nonzero Cap1 takes precedence; otherwise the days are derived from the worker's
        ' last movement.
        Try

            With mCONCEPTOS
                ' DPEND is zeroed first so a value from an earlier run never survives. Concept 05
                ' is not reset here, so if neither branch sets it, its existing Total still flows
                ' into PGR1 below.
                .Item("DPEND").Total = 0

                If .Item("DPEND").Capturado = True Then
                    ' A captured DPEND whose Cap1 is zero leaves both DPEND and 05 untouched, the
                    ' same as an uncaptured worker with no qualifying movement.
                    If Not .Item("DPEND").Cap1 = 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1

                        '-----------------
                        '''''OJO AQUI 
                        '-----------------
                        .Item("05").Cap1 = .Item("DPEND").Total

                        ' Example: 3 captured days at a SueldoDiario of 400 give 05.Cap1 = 3 and
                        ' 05.Total = 1200.
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else

                    '------------------------------------------------------------------------------------------------------------------------
                    '6 ---AQUI TOMAMOS EN CUENTA EL ULTIMO MOVIMIENTO PARA CALCULAR LOS DIAS QUE SE PAGAN SIEMPRE Y CUANDO EL CONCEPTO NO SEA CAPTURADO
                    '------------------------------------------------------------------------------------------------------------------------
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        ' Applies only when the worker had no perceptions last period, the last
                        ' movement is A or R, and its date falls inside the previous period's
                        ' bounds, inclusive at both ends.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff by DayOfYear counts whole calendar days from the movement
                            ' to the current period's start. For example, a movement on the 10th
                            ' and a period starting on the 16th give 6 days.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            ' A movement dated after the period start would give a negative count,
                            ' which is clamped to 0 so no negative pay results.
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0

                            '-----------------
                            '''''OJO AQUI 
                            '-----------------
                            .Item("05").Cap1 = .Item("DPEND").Total

                            ' Continuing the example, 6 days at a daily wage of 400 pay 2400 in
                            ' concept 05.
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                    '------------------------------------------------------------------------------------------------------------------------
                End If

                ' Runs on every path, so 05.Total is added to PGR1 whether it was set above or
                ' earlier.
                .Item("PGR1").Total += .Item("05").Total
                ' Concept 05 is fully taxable: Exento is forced to 0 and Gravado equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    '========================================================================================
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Concept 06 is entirely exempt and, unlike the other public concepts here, is not added
        ' to PGR1 or PGR2.
        Try
            With mCONCEPTOS
                ' Without the captured flag, Total keeps whatever value it already holds before
                ' the exempt split.
                If .Item("06").Capturado = True Then .Item("06").Total = .Item("06").Cap1
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
    '========================================================================================
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Concept 07 takes its captured amount, adds it to PGR1 and is fully taxable; an
        ' uncaptured concept keeps its existing Total.
        Try
            With mCONCEPTOS
                If .Item("07").Capturado = True Then .Item("07").Total = .Item("07").Cap1
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function
    '========================================================================================
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same pattern as p_07_CompensacionRET, applied to concept 08.
        Try
            With mCONCEPTOS
                If .Item("08").Capturado = True Then .Item("08").Total = .Item("08").Cap1
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function
    '========================================================================================
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Concept 08A is added to PGR2 rather than PGR1 and is fully taxable.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Reset first so an uncaptured worker whose concept 31 is zero ends with 08A
                    ' at 0.
                    mCONCEPTOS.Item("08A").Total = 0
                    ' LoadKardexBasico is called on the worker before the amount is decided; its
                    ' result is not read in this method.
                    .LoadKardexBasico()
                    If mCONCEPTOS.Item("08A").Capturado = True Then
                        mCONCEPTOS.Item("08A").Total = mCONCEPTOS.Item("08A").Cap1
                    Else
                        Dim mSalMinimoDiario As Double
                        Dim mItem08A_CompensacionCCT As Double
                        mSalMinimoDiario = gPARAMS02.SalarioMinimoZona
                        ' The reference amount is 16 times the zone minimum wage from gPARAMS02,
                        ' e.g. 200 × 16 = 3200.
                        mItem08A_CompensacionCCT = mSalMinimoDiario * 16
                        ' Concept 31 must already be computed. When its Total is 0, no
                        ' compensation is set. Otherwise 08A is the difference, e.g. 3200 − 1200 =
                        ' 2000, which goes negative if concept 31 exceeds the reference amount.
                        If Not mCONCEPTOS.Item("31").Total = 0 Then
                            mCONCEPTOS.Item("08A").Total = mItem08A_CompensacionCCT - mCONCEPTOS.Item("31").Total
                        End If
                    End If
                End With

                .Item("PGR2").Total += .Item("08A").Total

                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function
    '========================================================================================
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' With no overtime records, the method exits before the Try and leaves all overtime
        ' concepts untouched.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Dim SumaTotal As Double

        Dim nExentos As Integer
        Dim caso_casos As Integer
        Dim SalMin As Double
        Dim nExentosX As Integer
        Dim SalMinX As Double
        Dim Exentos As Double
        Dim SalMinRepartidoPeriodo As Double
        Dim Gravado As Double

        Dim I As Integer

        Dim SemanaAnterior As Integer

        Try
            With mPERIODO
            With mTRABAJADOR
            With mCONCEPTOS


                ' Only concepts 10, EX10 and 11 are zeroed. Concepts 17, 18, 10C, EX17, EX18 and
                ' EXEN are only added to, so they must hold their intended starting value on
                ' entry.
                .Item("10").Total = 0
                .Item("EX10").Total = 0

                .Item("11").Total = 0

                Dim SDia As Double
                Dim SDiaExtra As Double
                Dim SDiaFijo As Double  '' 25 DE ABRIL DE 2008
                Dim Renglon As Double
                Dim A_HorasExtra() As Double
                Dim A_HorasExtraTriples() As Double
                Dim A_HorasFijas() As Double  '' 25 DE ABRIL DE 2008
                Dim AcumuladoExentos As Double
                Dim A_PrimaDominical() As Double
                Dim A_VacaDiversos() As Double
                Dim A_FestivoTrabajado() As Double

                AcumuladoExentos = 0
                Dim TMP_TiempoExtra As CLS_TIEMPoEXTRA
                Dim Grupo_TiempoExtra As CLS_TIEMPoEXTRA_COLLECTION
                Dim I_TiempoExtra As CLS_TIEMPoEXTRA
                Dim SDESCANSO As Double
                Dim A_DESCANSO() As Double

                ' First pass: consecutive records with the same Semana are summed into one
                ' accumulator keyed by the week number as text. Records of one week merge only
                ' when adjacent, so the input must arrive in week order.
                Grupo_TiempoExtra = New CLS_TIEMPoEXTRA_COLLECTION
                I = 0
                For Each I_TiempoExtra In mCONCEPTOSHrs
                    I = I + 1
                    ' A change of week opens a new accumulator; the same week reuses the one
                    ' already stored in Grupo_TiempoExtra.
                    If Not SemanaAnterior = I_TiempoExtra.Semana Then
                        TMP_TiempoExtra = New CLS_TIEMPoEXTRA
                        TMP_TiempoExtra.ClaveConcepto = I_TiempoExtra.Semana.ToString
                    Else
                        TMP_TiempoExtra = Grupo_TiempoExtra(I_TiempoExtra.Semana.ToString)
                    End If

                    With TMP_TiempoExtra
                        .DescansoActuales += I_TiempoExtra.DescansoActuales
                        .DescansoAnteriores += I_TiempoExtra.DescansoAnteriores
                        .DescansoTotal += I_TiempoExtra.DescansoTotal

                        .FestivoActual += I_TiempoExtra.FestivoActual
                        .FestivoAnteriores += I_TiempoExtra.FestivoAnteriores
                        .FestivoTotal += I_TiempoExtra.FestivoTotal

                        .HorasExtraActuales += I_TiempoExtra.HorasExtraActuales
                        .HorasExtraAnteriores += I_TiempoExtra.HorasExtraAnteriores
                        .HorasExtraTotales += I_TiempoExtra.HorasExtraTotales

                        .HorasExtra_fijas += I_TiempoExtra.HorasExtra_fijas

                        ' Period and week are copied from each record in turn, so the accumulator
                        ' ends with the last record's ClavePeriodo.
                        TMP_TiempoExtra.ClavePeriodo = I_TiempoExtra.ClavePeriodo
                        TMP_TiempoExtra.Semana = I_TiempoExtra.Semana

                    End With

                    Grupo_TiempoExtra.Add(TMP_TiempoExtra)

                    SemanaAnterior = I_TiempoExtra.Semana
                Next

                nExentosX = 0
                ' The minimum wage is fetched once and reused for every week's allowance.
                SalMinX = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                For Each I_TiempoExtra In Grupo_TiempoExtra

                    ' Periods whose Categoria starts with Q get an allowance of 10 minimum wages
                    ' and an 18-hour double-time limit; all others get 5 and 9.
                    nExentos = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                    ' The allowance is rebuilt for each week and then consumed by concepts 10, 17
                    ' and 18 in that order. For example, a minimum of 200 gives 1000 for a non-Q
                    ' period.
                    SalMinRepartidoPeriodo = SalMinX * nExentos

                    ' AcumuladoExentos, the exempt total already passed to the helpers, restarts
                    ' whenever the week differs from the last one processed.
                    If Not I_TiempoExtra.Semana = nExentosX Then
                        AcumuladoExentos = 0
                    End If

                    ' SalMin holds the raw record count, not a wage, and is passed as the helpers'
                    ' nExentos argument. Only SUB_DESCANSO_ uses that argument, multiplying its
                    ' cap by it.
                    SalMin = I

                    caso_casos = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)


                    With I_TiempoExtra

                        ' Hours up to the limit are double time and the excess is triple time. For
                        ' example, 12 hours in a non-Q period give 9 double and 3 triple; the
                        ' split is added onto any amounts already in the accumulator.
                        .HorasExtraDobles += IIf(I_TiempoExtra.HorasExtraActuales >= caso_casos, caso_casos, I_TiempoExtra.HorasExtraActuales)

                        .HorasExtraTriples += IIf(I_TiempoExtra.HorasExtraActuales >= caso_casos, _
                         I_TiempoExtra.HorasExtraActuales - caso_casos, 0)

                    End With

                    '================================================================================================================
                    '================================================================================================================
                    '' 6 de septiembre de 2008                    

                    If Not TMP_TiempoExtra.IsSemanaTrunca Then

                        ' Slot 0 is the paid amount, slot 1 the exempt part, slot 2 the taxed
                        ' part, and slot 3 the running exempt total carried into the next helper
                        ' call.
                        A_HorasExtra = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, I_TiempoExtra.HorasExtraDobles, 0, SalMin, AcumuladoExentos)

                        .Item("10").Cap1 += I_TiempoExtra.HorasExtraDobles

                        '' 11 DE ABRIL DE 2008.. INICIA .. Para que sume las horas extras dobles como tales.. es decir 2 veces proporcionalmente.
                        .Item("10").Total += A_HorasExtra(0)
                        AcumuladoExentos = AcumuladoExentos + A_HorasExtra(3)
                        Exentos = A_HorasExtra(1)
                        ' When the helper's exempt part reaches the remaining weekly allowance,
                        ' only the allowance is booked as exempt and the allowance is used up. In
                        ' this branch no taxed amount is added to PGR1.
                        If Exentos >= SalMinRepartidoPeriodo Then
                            .Item("EX10").Total += SalMinRepartidoPeriodo
                            .Item("10").Exento += SalMinRepartidoPeriodo
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            SalMinRepartidoPeriodo = 0
                        Else
                            .Item("EX10").Total += A_HorasExtra(1)
                            .Item("PGR1").Total += A_HorasExtra(2)
                            .Item("10").Exento += A_HorasExtra(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            ' Otherwise the exempt part is subtracted from the allowance, floored
                            ' at 0. For example, 1000 − 150 leaves 850 for concept 17.
                            SalMinRepartidoPeriodo = SalMinRepartidoPeriodo - A_HorasExtra(1)
                            SalMinRepartidoPeriodo = IIf(SalMinRepartidoPeriodo <= 0, 0, SalMinRepartidoPeriodo)
                        End If



                        '' 11 DE ABRIL DE 2008.. FIN
                        A_HorasExtraTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, I_TiempoExtra.HorasExtraTriples)
                        ' Triple hours get no exemption: Exento is set to 0, the whole amount is
                        ' taxed, and it is added to PGR1.
                        .Item("11").Cap1 += I_TiempoExtra.HorasExtraTriples
                        .Item("11").Total += A_HorasExtraTriples(0)
                        .Item("PGR1").Total += A_HorasExtraTriples(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                        ' Worked holidays use the same allowance logic as concept 10. Concept 17's
                        ' taxed part, however, is only recalculated as Gravado and is never added
                        ' to PGR1 here.
                        A_FestivoTrabajado = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, I_TiempoExtra.FestivoActual, 0, SalMin, AcumuladoExentos)
                        .Item("17").Cap1 += I_TiempoExtra.FestivoActual
                        .Item("17").Total += A_FestivoTrabajado(0)

                        AcumuladoExentos = AcumuladoExentos + A_FestivoTrabajado(3)

                        Exentos = A_FestivoTrabajado(1)

                        If Exentos >= SalMinRepartidoPeriodo Then
                            ' If allowance remains, it caps the exempt amount. If none remains, a
                            ' paid holiday with a positive exempt part still gets 0.01 booked as
                            ' exempt.
                            If SalMinRepartidoPeriodo > 0 Then
                                .Item("EX17").Total += SalMinRepartidoPeriodo
                                .Item("17").Exento += SalMinRepartidoPeriodo
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                SalMinRepartidoPeriodo = 0
                            Else
                                If Not .Item("17").Total = 0 And Exentos > 0 Then
                                    .Item("EX17").Total += 0.01
                                    .Item("17").Exento += 0.01
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    SalMinRepartidoPeriodo = 0
                                End If
                            End If
                        Else
                            ' A nonzero exempt part below the allowance is booked in full and
                            ' subtracted from the allowance.
                            If Not Exentos = 0 Then
                                .Item("EX17").Total += Exentos
                                .Item("17").Exento += Exentos
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                SalMinRepartidoPeriodo = SalMinRepartidoPeriodo - Exentos
                                SalMinRepartidoPeriodo = IIf(SalMinRepartidoPeriodo <= 0, 0, SalMinRepartidoPeriodo)
                            Else
                                If Not .Item("17").Total = 0 And Exentos > 0 Then
                                    .Item("EX17").Total += 0.01
                                    .Item("17").Exento += 0.01
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    SalMinRepartidoPeriodo = 0
                                End If
                            End If
                        End If

                        ' Rest-day work repeats the concept 10 pattern for concept 18, including
                        ' adding the taxed part to PGR1 only when the allowance is not exhausted.
                        A_DESCANSO = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, I_TiempoExtra.DescansoActuales, 0, SalMin, AcumuladoExentos)
                        .Item("18").Cap1 += I_TiempoExtra.DescansoActuales
                        .Item("18").Total += A_DESCANSO(0)

                        AcumuladoExentos = AcumuladoExentos + A_DESCANSO(3)
                        Exentos = A_DESCANSO(1)
                        If Exentos >= SalMinRepartidoPeriodo Then
                            .Item("EX18").Total += SalMinRepartidoPeriodo
                            .Item("18").Exento += SalMinRepartidoPeriodo
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            SalMinRepartidoPeriodo = 0
                        Else
                            .Item("EX18").Total += A_DESCANSO(1)
                            .Item("PGR1").Total += A_DESCANSO(2)
                            .Item("18").Exento += A_DESCANSO(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                            SalMinRepartidoPeriodo = SalMinRepartidoPeriodo - A_DESCANSO(1)
                            SalMinRepartidoPeriodo = IIf(SalMinRepartidoPeriodo <= 0, 0, SalMinRepartidoPeriodo)
                        End If

                        ' Fixed overtime in 10C draws on its own cap inside the helper, not on
                        ' SalMinRepartidoPeriodo. Its exempt part is also added to EX10.
                        A_HorasFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, I_TiempoExtra.HorasExtra_fijas, 0, SalMin, AcumuladoExentos)
                        .Item("10C").Cap1 += I_TiempoExtra.HorasExtra_fijas
                        .Item("10C").Total += A_HorasFijas(0)
                        .Item("EX10").Total += A_HorasFijas(1)
                        .Item("PGR1").Total += A_HorasFijas(2)
                        .Item("10C").Exento += A_HorasFijas(1)
                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                        AcumuladoExentos = AcumuladoExentos + A_HorasFijas(3)

                        ' Records the processed week so the next iteration can decide whether to
                        ' reset AcumuladoExentos.
                        nExentosX = I_TiempoExtra.Semana

                    End If

                Next


                ' The three exempt subtotals are rolled into EXEN once, after all weeks are
                ' processed.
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
    ''' Triple-time pay is SueldoDiario / 8 × 3 per hour, e.g. 400 / 8 × 3 × 2 hours = 300. Slot 2
    ''' repeats it as taxed and slots 1 and 3 stay 0, so nothing is exempt; zero hours return all
    ''' zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim A_HExtraDobles(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    A_HExtraDobles(0) = (.SueldoDiario / 8) * 3 * Horas
                    A_HExtraDobles(2) = A_HExtraDobles(0)
                    A_HExtraDobles(2) = A_HExtraDobles(0)
                End If
            End With

            Return A_HExtraDobles

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double-time pay is SueldoDiario / 8 × 2 per hour. The exemption cap is 10 minimum wages for
    ''' Q periods or 5 otherwise; the MontoAnterior and nExentos parameters are not read.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim A_HExtraDobles(4) As Double
        Dim TMP_SalMin As Double
        Dim TMP_SalMinRepartidoPeriodo As Double
        Dim TMP_nExentos As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        TMP_SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        TMP_nExentos = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)

                        TMP_SalMinRepartidoPeriodo = TMP_SalMin * TMP_nExentos

                        A_HExtraDobles(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas

                        ' At or below the minimum wage, the whole amount is exempt and slot 2
                        ' stays 0. Otherwise half is exempt up to the cap. For example, a wage of
                        ' 400, 3 hours and a minimum of 200 give total 300, exempt 150 and taxed
                        ' 150.
                        If mTRABAJADOR.SueldoDiario <= TMP_SalMin Then
                            A_HExtraDobles(1) = A_HExtraDobles(0)
                            A_HExtraDobles(3) = A_HExtraDobles(0)
                        ElseIf (A_HExtraDobles(0) / 2) <= TMP_SalMinRepartidoPeriodo Then
                            A_HExtraDobles(1) = A_HExtraDobles(0) / 2
                            A_HExtraDobles(2) = A_HExtraDobles(0) / 2
                            A_HExtraDobles(3) = A_HExtraDobles(0) / 2
                        Else
                            ' Above the cap, the exempt part is the cap and the rest is taxed. For
                            ' example, a 2400 total with a 1000 cap gives 1000 exempt and 1400
                            ' taxed.
                            A_HExtraDobles(1) = TMP_SalMinRepartidoPeriodo
                            A_HExtraDobles(2) = A_HExtraDobles(0) - TMP_SalMinRepartidoPeriodo
                            A_HExtraDobles(3) = TMP_SalMinRepartidoPeriodo
                        End If

                        ' Slot 3 carries the running exempt total. If it would pass the cap, slot
                        ' 1 is cut to what remains, floored at 0. For example, 900 already used
                        ' plus 150 gives exempt 100 and slot 3 = 1000.
                        If AcumEx + A_HExtraDobles(3) > TMP_SalMinRepartidoPeriodo Then
                            A_HExtraDobles(1) = TMP_SalMinRepartidoPeriodo - AcumEx
                            If A_HExtraDobles(1) < 0 Then A_HExtraDobles(1) = 0
                            A_HExtraDobles(3) = TMP_SalMinRepartidoPeriodo
                        Else
                            A_HExtraDobles(3) = AcumEx + A_HExtraDobles(3)
                        End If


                    End If
                End With
            End With


            ' If an exception occurs, this Return is skipped, so the caller receives Nothing and
            ' its indexing fails into its own handler.
            Return A_HExtraDobles

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed overtime follows the double-time helper's rules but divides the daily wage by 7 and
    ''' always caps at 5 minimum wages, whatever the Categoria. For example, 350 / 7 × 2 × 4 hours =
    ''' 400.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim A_HExtraDobles(4) As Double
        Dim TMP_SalMin As Double
        Dim TMP_SalMinRepartidoPeriodo As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        TMP_SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        TMP_SalMinRepartidoPeriodo = TMP_SalMin * 5

                        A_HExtraDobles(0) = (mTRABAJADOR.SueldoDiario / 7) * 2 * Horas

                        If mTRABAJADOR.SueldoDiario <= TMP_SalMin Then
                            A_HExtraDobles(1) = A_HExtraDobles(0)
                            A_HExtraDobles(3) = A_HExtraDobles(0)
                        ElseIf (A_HExtraDobles(0) / 2) <= TMP_SalMinRepartidoPeriodo Then
                            A_HExtraDobles(1) = A_HExtraDobles(0) / 2
                            A_HExtraDobles(2) = A_HExtraDobles(0) / 2
                            A_HExtraDobles(3) = A_HExtraDobles(0) / 2
                        Else
                            A_HExtraDobles(1) = TMP_SalMinRepartidoPeriodo
                            A_HExtraDobles(2) = A_HExtraDobles(0) - TMP_SalMinRepartidoPeriodo
                            A_HExtraDobles(3) = TMP_SalMinRepartidoPeriodo
                        End If

                        If AcumEx + A_HExtraDobles(3) > TMP_SalMinRepartidoPeriodo Then
                            A_HExtraDobles(1) = TMP_SalMinRepartidoPeriodo - AcumEx
                            If A_HExtraDobles(1) < 0 Then A_HExtraDobles(1) = 0
                            A_HExtraDobles(3) = TMP_SalMinRepartidoPeriodo
                        Else
                            A_HExtraDobles(3) = AcumEx + A_HExtraDobles(3)
                        End If


                    End If
                End With
            End With


            Return A_HExtraDobles

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Rest-day pay is twice the daily wage per day, e.g. 2 days at 400 give 1600. The exemption
    ''' cap is minimum wage × 5 × nExentos, so it scales with the caller's argument.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim A_Dias(4) As Double
        Dim TMP_SalMin As Double
        Dim TMP_SalMinRepartidoPeriodo As Double


        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        TMP_SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        TMP_SalMinRepartidoPeriodo = TMP_SalMin * 5 * nExentos

                        A_Dias(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        ' The exempt split and the clamp against AcumEx follow the same three
                        ' cases as SUB_HORAS_EXTRAS_DOBLES_P_.
                        If mTRABAJADOR.SueldoDiario <= TMP_SalMin Then
                            A_Dias(1) = A_Dias(0)
                            A_Dias(3) = A_Dias(0)
                        ElseIf (A_Dias(0) / 2) <= TMP_SalMinRepartidoPeriodo Then
                            A_Dias(1) = A_Dias(0) / 2
                            A_Dias(2) = A_Dias(0) / 2
                            A_Dias(3) = A_Dias(0) / 2
                        Else
                            A_Dias(1) = TMP_SalMinRepartidoPeriodo
                            A_Dias(2) = A_Dias(0) - TMP_SalMinRepartidoPeriodo
                            A_Dias(3) = TMP_SalMinRepartidoPeriodo
                        End If

                        If AcumEx + A_Dias(3) > TMP_SalMinRepartidoPeriodo Then
                            A_Dias(1) = TMP_SalMinRepartidoPeriodo - AcumEx
                            If A_Dias(1) < 0 Then A_Dias(1) = 0
                            A_Dias(3) = TMP_SalMinRepartidoPeriodo
                        Else
                            A_Dias(3) = AcumEx + A_Dias(3)
                        End If

                    End If
                End With
            End With

            Return A_Dias

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worked-holiday pay is also twice the daily wage per day, but the cap comes from the number
    ''' of days rather than from the nExentos argument.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim A_Dias(4) As Double
        Dim TMP_SalMin As Double
        Dim TMP_SalMinRepartidoPeriodo As Double


        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        TMP_SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Partial days round up: 1.5 days count as 2, giving a cap of minimum × 5
                        ' × 2. Whole days count as they are.
                        nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))


                        TMP_SalMinRepartidoPeriodo = TMP_SalMin * 5 * nExentos

                        A_Dias(0) = mTRABAJADOR.SueldoDiario * 2 * Dias

                        If mTRABAJADOR.SueldoDiario <= TMP_SalMin Then
                            A_Dias(1) = A_Dias(0)
                            A_Dias(3) = A_Dias(0)
                        ElseIf (A_Dias(0) / 2) <= TMP_SalMinRepartidoPeriodo Then
                            A_Dias(1) = A_Dias(0) / 2
                            A_Dias(2) = A_Dias(0) / 2
                            A_Dias(3) = A_Dias(0) / 2
                        Else
                            A_Dias(1) = TMP_SalMinRepartidoPeriodo
                            A_Dias(2) = A_Dias(0) - TMP_SalMinRepartidoPeriodo
                            A_Dias(3) = TMP_SalMinRepartidoPeriodo
                        End If

                        ' The same clamp against AcumEx keeps the running exempt total at or below
                        ' this call's cap.
                        If AcumEx + A_Dias(3) > TMP_SalMinRepartidoPeriodo Then
                            A_Dias(1) = TMP_SalMinRepartidoPeriodo - AcumEx
                            If A_Dias(1) < 0 Then A_Dias(1) = 0
                            A_Dias(3) = TMP_SalMinRepartidoPeriodo
                        Else
                            A_Dias(3) = AcumEx + A_Dias(3)
                        End If
                    End If
                End With
            End With
            Return A_Dias
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    '========================================================================================
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Concept 10A follows the captured-amount, PGR1 and fully taxable pattern of concept 07.
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado = True Then .Item("10A").Total = .Item("10A").Cap1
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function
    '========================================================================================


End Class
