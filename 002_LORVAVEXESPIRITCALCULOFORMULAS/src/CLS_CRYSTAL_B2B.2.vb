' Computes payroll concepts for one worker and period by writing Total, Exento and Gravado on
' entries of a concept collection keyed by code, and adding taxable amounts to the PGR1 or PGR2
' accumulators. Most p_ methods take a captured value when the concept is marked Capturado.
' Otherwise they derive it from the worker's daily wage, the previous period's dates or the zone
' minimum wage. p_10_HORAS_EXTRAS_ merges time records by week, splits overtime into double and
' triple hours, and calls private helpers that each return an array of pay, exempt part, taxable
' part and running exempt total, held under a cap tied to the minimum wage. Some concepts read
' totals set by earlier calls, so the caller's order matters, and every method catches its own
' errors and shows them in a message box instead of rethrowing.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_B2B
    Implements I_FORMULARIO

    ''' <summary>
    ''' Pays days owed from the previous period as concept 05, using DPEND to hold the day count. A
    ''' captured nonzero DPEND value wins. Otherwise days are derived only for a worker with no pay
    ''' in the previous period whose last movement was A or R. When neither path applies, 05 keeps
    ''' whatever Total it already had, and that value still goes into PGR1.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Reset first so a rerun does not carry a stale day count; a captured entry with
                ' Cap1 of 0 leaves DPEND at 0 and concept 05 untouched.
                .Item("DPEND").Total = 0.0
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And _
                    (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                    ' Days are counted only when the last movement falls inside the previous
                    ' period's date range, both ends included.
                    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                        ' DateDiff with DayOfYear counts whole days between the two dates: a
                        ' movement 10 days before the period start gives 10 days, and at a daily
                        ' wage of 300 concept 05 becomes 3000. A movement after the start gives a
                        ' negative count, floored to 0 on the next line.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If
                ' Concept 05 is fully taxable, so its whole total goes into PGR1 and Gravado
                ' equals Total.
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            ' Errors are shown and swallowed, so the caller continues with whatever values were
            ' set before the failure.
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the captured amount for concept 06, if any, and treats it as fully exempt; unlike the
    ''' taxable concepts it is not added to PGR1.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then : .Item("06").Total = .Item("06").Cap1
                End If
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 07 is a captured amount only: when not captured, its existing Total is kept.
    ''' Whatever the total is, it is added to PGR1 and taxed in full.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then : .Item("07").Total = .Item("07").Cap1
                End If
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as concept 07, applied to concept 08: captured value if present, added to PGR1,
    ''' fully taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then : .Item("08").Total = .Item("08").Cap1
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
    ''' Computes concept 08A either from its captured value or as a top-up from 16 days of the zone
    ''' minimum wage down to concept 31's total. Unlike most concepts here, the result is
    ''' accumulated into PGR2 rather than PGR1.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim SalarioZona_, SalarioMensual_ As Double
        Try
            With mCONCEPTOS : Dim tmpTrabajador = mTRABAJADOR
                .Item("08A").Total = 0
                tmpTrabajador.LoadKardexBasico()
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    SalarioZona_ = gPARAMS02.SalarioMinimoZona
                    ' Example: a zone minimum of 200 gives a base of 3200; with concept 31 at 3000
                    ' the result is 200, and with 31 at 0 the total stays at the 0 set above.
                    SalarioMensual_ = SalarioZona_ * 16
                    ' Depends on concept 31 being computed before this call. The result is
                    ' floored at 0 when 31 exceeds the monthly base.
                    If .Item("31").Total <> 0 Then .Item("08A").Total = SalarioMensual_ - .Item("31").Total
                    If .Item("08A").Total < 0 Then .Item("08A").Total = 0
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
    ''' Turns the worker's overtime, rest-day and holiday time records into concepts 10, 10C, 11, 17
    ''' and 18 and the exempt entries EX10, EX17 and EX18. Records are first merged per week. Then
    ''' each week's pay is split into exempt and taxable parts, while a running exempt amount is
    ''' passed from helper to helper so that they share the weekly cap. Exempt totals are finally
    ''' added into EXEN.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' With no time collection the method returns before resetting anything.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            Dim temp As Double
            Dim tmpTimes As CLS_TIEMPoEXTRA
            Dim cont As Double
            Dim semanaAnterior As Integer
            With mCONCEPTOS
                ' Only the Totals of 10, EX10 and 11 are reset; Cap1, Exento and the 17, 18, 10C,
                ' EX17 and EX18 entries keep their existing values and are added to below.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                cont = 0
                Dim c As New CLS_TIEMPoEXTRA_COLLECTION
                Dim oTIEMPoEXTRA As CLS_TIEMPoEXTRA
                Dim index As Integer = 0
                ' Builds c with one entry per run of consecutive records sharing a Semana, keyed
                ' by the week number as text. Merging relies on the records being ordered by week,
                ' since only a change from the previous record's week starts a new entry. index
                ' ends as the number of input records.
                For Each oTIEMPoEXTRA In mCONCEPTOSHrs
                    index += 1
                    If oTIEMPoEXTRA.Semana <> semanaAnterior Then
                        tmpTimes = New CLS_TIEMPoEXTRA
                        tmpTimes.ClaveConcepto = oTIEMPoEXTRA.Semana.ToString
                    Else
                        tmpTimes = c(oTIEMPoEXTRA.Semana.ToString)
                    End If

                    tmpTimes.DescansoActuales += oTIEMPoEXTRA.DescansoActuales
                    tmpTimes.DescansoAnteriores += oTIEMPoEXTRA.DescansoAnteriores
                    tmpTimes.DescansoTotal += oTIEMPoEXTRA.DescansoTotal
                    tmpTimes.FestivoActual += oTIEMPoEXTRA.FestivoActual
                    tmpTimes.FestivoAnteriores += oTIEMPoEXTRA.FestivoAnteriores
                    tmpTimes.FestivoTotal += oTIEMPoEXTRA.FestivoTotal
                    tmpTimes.HorasExtraActuales += oTIEMPoEXTRA.HorasExtraActuales
                    tmpTimes.HorasExtraAnteriores += oTIEMPoEXTRA.HorasExtraAnteriores
                    tmpTimes.HorasExtraTotales += oTIEMPoEXTRA.HorasExtraTotales
                    tmpTimes.HorasExtra_fijas += oTIEMPoEXTRA.HorasExtra_fijas
                    tmpTimes.ClavePeriodo = oTIEMPoEXTRA.ClavePeriodo
                    tmpTimes.Semana = oTIEMPoEXTRA.Semana

                    c.Add(tmpTimes)
                    semanaAnterior = oTIEMPoEXTRA.Semana
                Next

                semanaAnterior = 0
                Dim SalarioMinimo_ As Double
                ' The minimum wage is read once here; the helpers fetch it again on each call.
                SalarioMinimo_ = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                For Each oTIEMPoEXTRA In c

                    ' The weekly exempt cap is 10 minimum wages for periods whose category starts
                    ' with Q and 5 otherwise. It is rebuilt for each merged week and drawn down as
                    ' exempt parts are granted below. Example: a minimum of 200 gives 1000, or
                    ' 2000 for Q.
                    Dim expensivo As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                    Dim expensivo2 As Double = SalarioMinimo_ * expensivo


                    ' cont holds the exempt amount already granted in the current week and is
                    ' passed to each helper as AcumEx; it restarts at 0 when the week changes.
                    If oTIEMPoEXTRA.Semana <> semanaAnterior Then cont = 0
                    ' The record count from the first loop is passed as nExentos; SUB_DESCANSO_
                    ' scales its cap by it, while SUB_FESTIVO_ replaces it with its own day count.
                    Dim expensivo3 As Double = index
                    Dim expensivo4 As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                    Dim ExExtras As Integer = expensivo4
                    ' Hours up to 18 (Q) or 9 (others) count as double and the rest as triple: 20
                    ' hours in a non-Q period give 9 double and 11 triple, and in a Q period 18
                    ' and 2.
                    oTIEMPoEXTRA.HorasExtraDobles += IIf(oTIEMPoEXTRA.HorasExtraActuales >= ExExtras, ExExtras, oTIEMPoEXTRA.HorasExtraActuales)
                    oTIEMPoEXTRA.HorasExtraTriples += IIf(oTIEMPoEXTRA.HorasExtraActuales >= ExExtras, oTIEMPoEXTRA.HorasExtraActuales - ExExtras, 0)


                    If Not tmpTimes.IsSemanaTrunca Then
                        ' Element 0 is the pay, 1 the exempt part, 2 the taxable part and 3 the
                        ' running exempt total, which is folded into cont.
                        Dim TempA As Double() = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, oTIEMPoEXTRA.HorasExtraDobles, 0, expensivo3, cont)
                        .Item("10").Cap1 += oTIEMPoEXTRA.HorasExtraDobles
                        .Item("10").Total += TempA(0)
                        cont += TempA(3)
                        temp = TempA(1)
                        ' When the helper's exempt part reaches what is left of the cap, only the
                        ' remainder is granted and the cap is spent; in that branch nothing is
                        ' added to PGR1 for concept 10.
                        If temp >= expensivo2 Then
                            .Item("EX10").Total += expensivo2
                            .Item("10").Exento += expensivo2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            expensivo2 = 0
                        Else
                            .Item("EX10").Total += TempA(1)
                            .Item("PGR1").Total += TempA(2)
                            .Item("10").Exento += TempA(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            expensivo2 -= TempA(1)
                            expensivo2 = IIf(expensivo2 <= 0, 0, expensivo2)
                        End If


                        ' Triple hours have no exempt part: Exento is forced to 0 and all pay goes
                        ' to Gravado and PGR1.
                        Dim THA_Especiales As Double() = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, oTIEMPoEXTRA.HorasExtraTriples)
                        .Item("11").Cap1 += oTIEMPoEXTRA.HorasExtraTriples
                        .Item("11").Total += THA_Especiales(0)
                        .Item("PGR1").Total += THA_Especiales(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                        ' Holiday days draw on the same weekly cap as overtime. When the cap is
                        ' already spent but holiday pay has an exempt part, a token 0.01 is
                        ' recorded as exempt. No holiday amount is added to PGR1 here.
                        Dim Festivo As Double() = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, oTIEMPoEXTRA.FestivoActual, 0, expensivo3, cont)
                        .Item("17").Cap1 += oTIEMPoEXTRA.FestivoActual
                        .Item("17").Total += Festivo(0)
                        cont += Festivo(3)
                        temp = Festivo(1)
                        If temp >= expensivo2 Then
                            If expensivo2 > 0 Then
                                .Item("EX17").Total += expensivo2
                                .Item("17").Exento += expensivo2
                                expensivo2 = 0
                            ElseIf .Item("17").Total <> 0 And temp > 0 Then
                                .Item("EX17").Total += 0.01
                                .Item("17").Exento += 0.01
                                expensivo2 = 0
                            End If
                        Else
                            If temp <> 0 Then


                                .Item("EX17").Total += temp
                                .Item("17").Exento += temp
                                expensivo2 -= temp
                                expensivo2 = IIf(expensivo2 <= 0, 0, expensivo2)


                            Else
                                If .Item("17").Total <> 0 And temp > 0 Then
                                    .Item("EX17").Total += 0.01
                                    .Item("17").Exento += 0.01
                                    expensivo2 = 0
                                End If
                            End If
                        End If
                        ' Set once for every path, including the ones that grant no exempt part,
                        ' where the whole holiday pay is taxed.
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento


                        ' Rest-day pay follows the same capped pattern as concept 10, drawing on
                        ' what remains of the weekly cap.
                        Dim Descanso As Double() = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, oTIEMPoEXTRA.DescansoActuales, 0, expensivo3, cont)
                        .Item("18").Cap1 += oTIEMPoEXTRA.DescansoActuales
                        .Item("18").Total += Descanso(0)
                        cont += Descanso(3)
                        temp = Descanso(1)
                        If temp >= expensivo2 Then
                            .Item("EX18").Total += expensivo2
                            .Item("18").Exento += expensivo2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            expensivo2 = 0
                        Else
                            .Item("EX18").Total += Descanso(1)
                            .Item("PGR1").Total += Descanso(2)
                            .Item("18").Exento += Descanso(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            expensivo2 -= Descanso(1)
                            expensivo2 = IIf(expensivo2 <= 0, 0, expensivo2)
                        End If


                        ' Fixed overtime (10C) adds its exempt part to EX10 and its taxable part
                        ' to PGR1 without drawing down expensivo2; the helper limits it against
                        ' cont instead.
                        Dim HrsFijas As Double() = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, oTIEMPoEXTRA.HorasExtra_fijas, 0, expensivo3, cont)
                        .Item("10C").Cap1 += oTIEMPoEXTRA.HorasExtra_fijas
                        .Item("10C").Total += HrsFijas(0)
                        .Item("EX10").Total += HrsFijas(1)
                        .Item("PGR1").Total += HrsFijas(2)
                        .Item("10C").Exento += HrsFijas(1)
                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                        cont += HrsFijas(3)
                        semanaAnterior = oTIEMPoEXTRA.Semana

                    End If
                Next
                ' EXEN receives the exempt totals after the loop; EX17 and EX18 were not reset by
                ' this method, so their prior values are included.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays triple time as three hourly rates, the hourly rate being the daily wage over 8.
    ''' Example: a daily wage of 400 and 2 hours give 400/8*3*2 = 300, all placed in element 2 as
    ''' taxable while element 1 stays 0. Zero or negative hours return four zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()

        Dim TEMPo(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    TEMPo(0) = .SueldoDiario / 8 * 3 * Horas
                    TEMPo(2) = TEMPo(0)

                    TEMPo(2) = TEMPo(0)

                End If

                SUB_HORAS_EXTRAS_TRIPLES_01_ = TEMPo
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays double time as twice the hourly rate (daily wage over 8) and splits it into exempt and
    ''' taxable parts. Returns five elements: 0 pay, 1 exempt, 2 taxable, 3 exempt running total
    ''' including AcumEx, with element 4 left at 0. Zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
     ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()

        Dim TEMPo(4) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Dim SalarioMinimo_ As Double
                    SalarioMinimo_ = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    Dim Expensivo As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                    Dim SalarioMinimoDiario_ As Double = SalarioMinimo_ * Expensivo
                    ' Example: daily wage 400, minimum 200, non-Q period, 6 hours: pay 600 and cap
                    ' 1000. Half the pay (300) is under the cap, so 300 is exempt and 300 taxable.
                    ' With AcumEx at 800 the check below cuts the exempt part to 200 and raises
                    ' the taxable part to 400.
                    TEMPo(0) = .SueldoDiario / 8 * 2 * Horas
                    ' A worker paid at or below the minimum wage has the whole pay exempt, still
                    ' subject to the cumulative cap below; element 2 stays 0 here.
                    If .SueldoDiario <= SalarioMinimo_ Then
                        TEMPo(1) = TEMPo(0)
                        TEMPo(3) = TEMPo(0)
                    Else

                        ' Above the minimum wage, half the pay is exempt up to the cap and the
                        ' rest is taxable.
                        If TEMPo(0) / 2 <= SalarioMinimoDiario_ Then
                            TEMPo(1) = TEMPo(0) / 2
                            TEMPo(2) = TEMPo(0) / 2
                            TEMPo(3) = TEMPo(0) / 2
                        Else
                            TEMPo(1) = SalarioMinimoDiario_
                            TEMPo(2) = TEMPo(0) - SalarioMinimoDiario_
                            TEMPo(3) = SalarioMinimoDiario_
                        End If

                    End If
                    ' Caps the exempt part across calls. AcumEx carries the exempt amount
                    ' already granted this week. Once the running total would pass the cap,
                    ' this call's exempt part is cut to what is left, floored at 0, and
                    ' element 3 is pinned at the cap. The taxable element 2 is raised to the
                    ' rest of the pay when this happens. Callers rebuild Gravado as Total minus Exento.
                    If AcumEx + TEMPo(3) > SalarioMinimoDiario_ Then
                        TEMPo(1) = SalarioMinimoDiario_ - AcumEx
                        If TEMPo(1) < 0 Then TEMPo(1) = 0
                        TEMPo(2) = TEMPo(0) - TEMPo(1)
                        TEMPo(3) = SalarioMinimoDiario_
                    Else
                        TEMPo(3) = AcumEx + TEMPo(3)
                    End If
                End If

                SUB_HORAS_EXTRAS_DOBLES_P_ = TEMPo
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split as the double-hours helper, but the hourly rate is the daily wage over 7 and the
    ''' cap is always 5 minimum wages, whatever the period category. Example: daily wage 350 and 3
    ''' hours give 350/7*2*3 = 300.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
     ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()

        Dim TEMPo(4) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Dim SalarioMinimo_ As Double
                    SalarioMinimo_ = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    Dim SalarioMinimoDiario_ As Double = SalarioMinimo_ * 5
                    TEMPo(0) = .SueldoDiario / 7 * 2 * Horas
                    If .SueldoDiario <= SalarioMinimo_ Then
                        TEMPo(1) = TEMPo(0)
                        TEMPo(3) = TEMPo(0)
                    Else

                        If TEMPo(0) / 2 <= SalarioMinimoDiario_ Then
                            TEMPo(1) = TEMPo(0) / 2
                            TEMPo(2) = TEMPo(0) / 2
                            TEMPo(3) = TEMPo(0) / 2
                        Else
                            TEMPo(1) = SalarioMinimoDiario_
                            TEMPo(2) = TEMPo(0) - SalarioMinimoDiario_
                            TEMPo(3) = SalarioMinimoDiario_
                        End If

                    End If
                    If AcumEx + TEMPo(3) > SalarioMinimoDiario_ Then
                        TEMPo(1) = SalarioMinimoDiario_ - AcumEx
                        If TEMPo(1) < 0 Then TEMPo(1) = 0
                        TEMPo(2) = TEMPo(0) - TEMPo(1)
                        TEMPo(3) = SalarioMinimoDiario_
                    Else
                        TEMPo(3) = AcumEx + TEMPo(3)
                    End If
                End If

                SUB_HORAS_EXTRAS_FIJAS_P_ = TEMPo
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays rest days at twice the daily wage and splits the pay like the overtime helpers, with a
    ''' cap of 5 minimum wages times nExentos.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()


        Dim TEMPo(4) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim SalarioMinimo_ As Double
                    SalarioMinimo_ = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    ' Example: minimum 200 and nExentos 3 give a cap of 3000; one day at a daily
                    ' wage of 400 pays 800, of which 400 is exempt. With nExentos 0 the cap is 0
                    ' and the cumulative check leaves no exempt part.
                    Dim SalarioMinimoDiario_ As Double = SalarioMinimo_ * 5 * nExentos
                    TEMPo(0) = .SueldoDiario * 2 * Dias

                    If .SueldoDiario <= SalarioMinimo_ Then
                        TEMPo(1) = TEMPo(0)
                        TEMPo(3) = TEMPo(0)

                    Else


                        If TEMPo(0) / 2 <= SalarioMinimoDiario_ Then
                            TEMPo(1) = TEMPo(0) / 2
                            TEMPo(2) = TEMPo(0) / 2
                            TEMPo(3) = TEMPo(0) / 2
                        Else
                            TEMPo(1) = SalarioMinimoDiario_
                            TEMPo(2) = TEMPo(0) - SalarioMinimoDiario_
                            TEMPo(3) = SalarioMinimoDiario_
                        End If
                    End If

                    If AcumEx + TEMPo(3) > SalarioMinimoDiario_ Then
                        TEMPo(1) = SalarioMinimoDiario_ - AcumEx
                        If TEMPo(1) < 0 Then TEMPo(1) = 0
                        TEMPo(2) = TEMPo(0) - TEMPo(1)
                        TEMPo(3) = SalarioMinimoDiario_
                    Else
                        TEMPo(3) = AcumEx + TEMPo(3)
                    End If
                End If
                SUB_DESCANSO_ = TEMPo
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays holiday days at twice the daily wage with the same split, but derives its own cap from
    ''' the day count and ignores the nExentos passed in.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()

        Dim TEMPo(4) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim SalarioMinimo_ As Double
                    SalarioMinimo_ = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    ' Rounds the day count up: 1.5 days give 2 and 2 days stay 2, so with a
                    ' minimum of 200 the cap becomes 200*5*2 = 2000.
                    nExentos = IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                    Dim SalarioMinimoDiario_ As Double = SalarioMinimo_ * 5 * nExentos
                    TEMPo(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= SalarioMinimo_ Then
                        TEMPo(1) = TEMPo(0)
                        TEMPo(3) = TEMPo(0)
                    Else
                        If TEMPo(0) / 2 <= SalarioMinimoDiario_ Then
                            TEMPo(1) = TEMPo(0) / 2
                            TEMPo(2) = TEMPo(0) / 2
                            TEMPo(3) = TEMPo(0) / 2
                        Else
                            TEMPo(1) = SalarioMinimoDiario_
                            TEMPo(2) = TEMPo(0) - SalarioMinimoDiario_
                            TEMPo(3) = SalarioMinimoDiario_
                        End If
                    End If
                    If AcumEx + TEMPo(3) > SalarioMinimoDiario_ Then
                        TEMPo(1) = SalarioMinimoDiario_ - AcumEx
                        If TEMPo(1) < 0 Then TEMPo(1) = 0
                        TEMPo(2) = TEMPo(0) - TEMPo(1)
                        TEMPo(3) = SalarioMinimoDiario_
                    Else
                        TEMPo(3) = AcumEx + TEMPo(3)
                    End If
                End If

                SUB_FESTIVO_ = TEMPo
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 10A is a captured amount only, added to PGR1 and fully taxable; when not captured
    ''' its existing Total is used.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then : .Item("10A").Total = .Item("10A").Cap1
                End If
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function


End Class
