' Computes payroll concepts for one worker in one period. Results are written into entries of a
' concept collection keyed by string codes, as Cap1, Total, Exento and Gravado. Each public p_
' routine handles one concept: when the entry is marked Capturado its Cap1 becomes the Total, and
' otherwise some routines derive the amount from worker, period or parameter data. Most routines
' then add the Total into the accumulator entry "PGR1" or "PGR2" and split it into exempt and
' taxable parts. The overtime routine groups time-extra rows by week. It prices each kind through
' private helpers that return arrays, and it passes a running exempt accumulator from one helper
' call to the next. Exceptions are caught and shown in a message box, so any writes made before
' the failure stay in place.
Imports System.Windows.Forms
Imports Minetra.APPCODE.Cadenas
Imports Minetra_Logic
Partial Public Class CLS_CRYSTAL_SELMERO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Works out pending days (DPEND) and pays them as concept 05 at the worker's daily wage. The
    ''' days come from the captured value when it is nonzero. Otherwise they are derived for a
    ''' worker who had no perception last period and whose last movement, "A" or "R", fell inside
    ''' the previous period.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Zeroed first so DPEND ends at 0 when neither branch assigns it; concept 05 is
                ' not reset here, so in that case its existing Total is what flows into PGR1
                ' below.
                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado Then
                    If Not .Item("DPEND").Cap1 = 0 Then
                        'capturado
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' VB And/Or evaluate both sides; all three conditions plus the date range
                    ' below must hold for the derived path.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                            ' Days between the last movement date and the period's first day; for
                            ' example, a movement on the 10th and a period starting on the 16th
                            ' give 6, and a daily wage of 200 then makes 05 worth 1200.
                            .Item("DPEND").Total = DateAndTime.DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            ' A movement dated after the period start yields a negative
                            ' difference, which is clamped to zero days.
                            If .Item("DPEND").Total < 0 Then
                                .Item("DPEND").Total = 0
                            End If
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If
                '---------------------- 05
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("05").Total
                ' Concept 05 is fully taxable: with Exento fixed at 0, Gravado equals Total.
                mCONCEPTOS.Item("05").Exento = 0
                mCONCEPTOS.Item("05").Gravado = mCONCEPTOS.Item("05").Total - mCONCEPTOS.Item("05").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the captured amount when present and treats the whole Total of concept 06 as exempt
    ''' with nothing taxable. Unlike its neighbours, it adds nothing to PGR1.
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
    ''' Uses the captured Cap1 as Total when Capturado, otherwise keeps the existing Total, adds it
    ''' to PGR1 and marks it fully taxable.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("07").Total
                mCONCEPTOS.Item("07").Exento = 0
                mCONCEPTOS.Item("07").Gravado = mCONCEPTOS.Item("07").Total - mCONCEPTOS.Item("07").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same flow as concept 07 but for concept 08: captured value or existing Total, added to PGR1,
    ''' all of it taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("08").Total
                mCONCEPTOS.Item("08").Exento = 0
                mCONCEPTOS.Item("08").Gravado = mCONCEPTOS.Item("08").Total - mCONCEPTOS.Item("08").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 08A, either from the captured value or as the zone minimum wage times 16
    ''' minus the Total of concept 31. The result goes into PGR2 rather than PGR1, entirely taxable.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Salariominimorural As Double
        Dim Salariomensual As Double
        Dim ajustesubsidio As Double
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Reset so that, when 08A is not captured and concept 31 is zero, the concept
                    ' ends at 0 instead of carrying an earlier value.
                    mCONCEPTOS.Item("08A").Total = 0

                    .LoadKardexBasico()
                End With


                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else

                    ' Reads the zone minimum from the global parameter object gPARAMS02; for
                    ' example, a value of 100 gives a monthly figure of 1600.
                    Salariominimorural = gPARAMS02.SalarioMinimoZona 'las tablas 2016.  14 2016
                    Salariomensual = Salariominimorural * 16 'el ejercicio 2016 se duplico la CCT por facil calculo


                    ' Only applies when concept 31 already has a Total; with 31 at 1200 and the
                    ' figure above, 08A becomes 1600 - 1200 = 400. Concept 31 must be computed
                    ' before this routine.
                    If Not .Item("31").Total = 0 Then
                        .Item("08A").Total = Salariomensual - .Item("31").Total
                    End If


                End If


                '==============================================================================
                '          TOTAL DE PERCEPCIONES A GRABAR 
                '==============================================================================
                .Item("PGR2").Total += .Item("08A").Total

                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices overtime in two passes. The first folds the time-extra rows into one aggregate per
    ''' week. The second splits each week's hours into doubles and triples and prices doubles,
    ''' triples, holiday days, rest days and fixed hours through the helpers. A per-week cap on
    ''' exempt amounts is consumed in that order. Nothing is done, not even the resets, when the
    ''' hours collection is Nothing.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        ' Integer holding the previous row's week number; Nothing makes it 0, so the first row
        ' always starts a new aggregate.
        Dim concepto As Integer = Nothing
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        Dim Exentos As Double
                        ' Assigning Nothing to these numeric Totals sets them to 0. Only 10, EX10
                        ' and 11 are reset here, so 17, 18, 10C, EX17 and EX18 add onto whatever
                        ' they already hold.
                        .Item("10").Total = Nothing
                        .Item("EX10").Total = Nothing
                        .Item("11").Total = Nothing

                        Dim monto As Double
                        Dim acumex As Double = 0
                        Dim mHorasExtrasSemanal As New CLS_TIEMPoEXTRA_COLLECTION
                        Dim AuxHorasSemana As CLS_TIEMPoEXTRA = Nothing
                        Dim IndiceSemana As Integer = 0
                        'Hacer suma semanales
                        For Each SemanaAEvaluar As CLS_TIEMPoEXTRA In mCONCEPTOSHrs

                            ' Counts input rows, not distinct weeks; this count later becomes
                            ' Exentos, which the rest-day helper multiplies into its cap.
                            IndiceSemana += 1

                            ' Grouping depends on rows of the same week being adjacent. A new
                            ' aggregate is started only when the week differs from the previous
                            ' row's, so weeks 1,1,2 give two aggregates, while 1,2,1 starts a
                            ' fresh aggregate for the second run of week 1.
                            If SemanaAEvaluar.Semana <> concepto Then
                                AuxHorasSemana = New CLS_TIEMPoEXTRA
                                AuxHorasSemana.ClaveConcepto = SemanaAEvaluar.Semana.ToString
                            Else
                                ' Continues the current week's aggregate by looking it up under
                                ' the week number as a string key.
                                AuxHorasSemana = mHorasExtrasSemanal(SemanaAEvaluar.Semana.ToString)
                            End If

                            With AuxHorasSemana
                                .DescansoActuales += SemanaAEvaluar.DescansoActuales
                                .DescansoAnteriores += SemanaAEvaluar.DescansoAnteriores
                                .DescansoTotal += SemanaAEvaluar.DescansoTotal


                                .FestivoActual += SemanaAEvaluar.FestivoActual
                                .FestivoAnteriores += SemanaAEvaluar.FestivoAnteriores
                                .FestivoTotal += SemanaAEvaluar.FestivoTotal
                                .HorasExtraActuales += SemanaAEvaluar.HorasExtraActuales
                                .HorasExtraAnteriores += SemanaAEvaluar.HorasExtraAnteriores
                                .HorasExtraTotales += SemanaAEvaluar.HorasExtraTotales
                                .HorasExtra_fijas += SemanaAEvaluar.HorasExtra_fijas

                            End With

                            AuxHorasSemana.ClavePeriodo = SemanaAEvaluar.ClavePeriodo
                            AuxHorasSemana.Semana = SemanaAEvaluar.Semana
                            mHorasExtrasSemanal.Add(AuxHorasSemana)

                            ' Remember this row's week so the next row can tell whether it
                            ' continues the same week.
                            concepto = SemanaAEvaluar.Semana

                        Next

                        ' Cleared so the first week of the second pass counts as a change and
                        ' resets acumex.
                        concepto = Nothing

                        ' One minimum-wage lookup serves the whole loop; the helpers each fetch it
                        ' again for their own caps.
                        Dim dblSalarioMinimo As Double
                        'Obtener el Salario Minimo vigente
                        dblSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        Dim nSalarioMinimoPeriodo As Integer
                        Dim nExentos As Integer
                        For Each FilaSemana As CLS_TIEMPoEXTRA In mHorasExtrasSemanal
                            'Verificar cuantos sMin tengo, quincena=10smin, semana=5smin
                            nSalarioMinimoPeriodo = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                            'Obtener sMin * # sMin
                            Dim montoExento As Double = dblSalarioMinimo * nSalarioMinimoPeriodo

                            ' acumex, the exempt amount already used, is shared by the doubles,
                            ' holiday, rest and fixed-hours helpers. It restarts only when the
                            ' week number changes.
                            If FilaSemana.Semana <> concepto Then
                                acumex = 0
                            End If

                            ' Passed as the helpers' nExentos/Exentos argument; it is the input
                            ' row count from the first pass.
                            Exentos = IndiceSemana

                            'Verificar cuantos Exentos tengo, quincena=18Wexentos, semana=9Wexentos
                            nExentos = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                            With FilaSemana
                                ' The first nExentos hours are doubles and the rest are triples;
                                ' in a weekly period (limit 9), 12 hours give 9 doubles and 3
                                ' triples, and 7 hours give 7 doubles and none triple. Both use
                                ' +=, adding onto the aggregate's existing values.
                                .HorasExtraDobles += IIf(FilaSemana.HorasExtraActuales >= nExentos, nExentos, FilaSemana.HorasExtraActuales)
                                .HorasExtraTriples += IIf(FilaSemana.HorasExtraActuales >= nExentos, FilaSemana.HorasExtraActuales - nExentos, 0)
                            End With


                            'Resolver DOBLES
                            If AuxHorasSemana.IsSemanaTrunca = False Then

                                ' Pricing runs only when the last aggregate built in the first
                                ' pass (AuxHorasSemana), not the current FilaSemana, is not
                                ' flagged IsSemanaTrunca.
                                Dim HorasHExtras As Double()
                                ' Returned slots: 0 = pay, 1 = exempt part, 2 = taxable part, 3 =
                                ' exempt accumulator including this call.
                                HorasHExtras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, FilaSemana.HorasExtraDobles, Nothing, CInt(Exentos), acumex)

                                With .Item("10")
                                    .Cap1 += FilaSemana.HorasExtraDobles
                                    .Total += HorasHExtras(0)
                                    ' Adds slot 3 to acumex; since slot 3 already includes the
                                    ' AcumEx passed in, with acumex 50 and a new exempt part of 30
                                    ' the helper returns 80 and acumex becomes 130.
                                    acumex += HorasHExtras(3)
                                End With

                                Dim HorasSMin As Double = HorasHExtras(1)

                                'La percepcion es mayor a lo smin? 
                                If HorasSMin >= montoExento Then
                                    ' Per-week cap: with a minimum of 100 in a weekly period,
                                    ' montoExento is 500. An exempt part of 600 is capped at 500
                                    ' and uses up the cap; an exempt part of 300 is taken whole
                                    ' and leaves 200 for the later kinds.
                                    .Item("EX10").Total += montoExento
                                    .Item("10").Exento += montoExento
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                    ' Nothing sets the Double to 0, so holiday and rest days in
                                    ' this week get no further exempt room from the cap.
                                    montoExento = Nothing
                                Else
                                    .Item("EX10").Total += HorasHExtras(1)
                                    ' PGR1 receives the doubles' taxable part only in this branch;
                                    ' when the cap is hit, nothing from doubles is added to PGR1.
                                    .Item("PGR1").Total += HorasHExtras(2)

                                    .Item("10").Exento += HorasHExtras(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                    montoExento -= HorasHExtras(1)
                                    montoExento = IIf(montoExento <= 0, 0, montoExento)

                                End If

                                'Triples
                                Dim HorasTriples As Double()
                                ' Triples are wholly taxable: the helper fills slots 0 and 2 with
                                ' the same amount and leaves slot 1 at 0.
                                HorasTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, FilaSemana.HorasExtraTriples)
                                With .Item("11")
                                    .Cap1 += FilaSemana.HorasExtraTriples
                                    .Total += HorasTriples(0)
                                End With
                                .Item("PGR1").Total += HorasTriples(2)
                                ' Nothing makes the exempt part 0, so Gravado equals the full
                                ' triple-hours Total.
                                .Item("11").Exento = Nothing
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                'Festivo
                                Dim HorasFestivo As Double()
                                ' The acumex passed here already includes the doubles'
                                ' contribution; the holiday helper sizes its own cap from the day
                                ' count rounded up.
                                HorasFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, FilaSemana.FestivoActual, Nothing, Exentos, acumex)
                                With .Item("17")
                                    .Cap1 += FilaSemana.FestivoActual
                                    .Total += HorasFestivo(0)
                                    acumex += HorasFestivo(3)
                                End With

                                Dim HorasFestivo_smin As Double = HorasFestivo(1)

                                ' When the holiday exempt part reaches the remaining cap, any cap
                                ' left is booked as exempt. When the cap is already 0 but concept
                                ' 17 has a Total, a fixed 0.01 is booked as exempt instead, and
                                ' taxable is recalculated either way.
                                If HorasFestivo_smin >= montoExento Then
                                    If montoExento > 0 Then
                                        .Item("EX17").Total += montoExento
                                        .Item("17").Exento += montoExento

                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                        montoExento = 0
                                    Else
                                        If Not .Item("17").Total = 0 Then
                                            .Item("EX17").Total += 0.01
                                            .Item("17").Exento += 0.01

                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                            montoExento = 0
                                        End If
                                    End If

                                Else
                                    ' Below the cap, a nonzero exempt part is booked whole and
                                    ' reduces the cap, which is floored at 0 for the rest-day
                                    ' step.
                                    If Not HorasFestivo_smin = 0 Then
                                        .Item("EX17").Total += HorasFestivo_smin
                                        .Item("17").Exento += HorasFestivo_smin

                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento


                                        montoExento -= HorasFestivo_smin
                                        montoExento = IIf(montoExento <= 0, 0, montoExento)
                                    Else
                                        If Not .Item("17").Total = 0 And HorasFestivo_smin > 0 Then
                                            .Item("EX17").Total += 0.01
                                            .Item("17").Exento += 0.01

                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                            montoExento = 0

                                        End If

                                    End If

                                End If

                                'Descansos
                                Dim HorasDescanso As Double()
                                ' Rest days are priced with the same cap-consumption pattern as
                                ' doubles; the taxable part reaches PGR1 only when the cap is not
                                ' exceeded.
                                HorasDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, FilaSemana.DescansoActuales, Nothing, Exentos, acumex)
                                With .Item("18")
                                    .Cap1 += FilaSemana.DescansoActuales
                                    .Total += HorasDescanso(0)
                                    acumex += HorasDescanso(3)
                                End With

                                Dim HorasDescanso_smin As Double = HorasDescanso(1)

                                ' With the cap already consumed to 0, this branch books an exempt
                                ' amount of 0 and the whole rest-day Total stays taxable.
                                If HorasDescanso_smin >= montoExento Then
                                    .Item("EX18").Total += montoExento
                                    .Item("18").Exento += montoExento
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                    montoExento = 0
                                Else
                                    .Item("EX18").Total += HorasDescanso(1)
                                    .Item("PGR1").Total += HorasDescanso(2)

                                    .Item("18").Exento += HorasDescanso(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                    montoExento -= HorasDescanso(1)
                                    montoExento = IIf(montoExento <= 0, 0, montoExento)
                                End If


                                'Resolver Horas Extras Fijas
                                Dim HorasHExtrasF As Double()
                                ' Fixed overtime does not draw on montoExento. Its exempt part
                                ' goes into both EX10 and 10C, its taxable part goes to PGR1, and
                                ' its slot 3 adds to acumex.
                                HorasHExtrasF = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, FilaSemana.HorasExtra_fijas, Nothing, CInt(Exentos), acumex)

                                With .Item("10C")
                                    .Cap1 += FilaSemana.HorasExtra_fijas
                                    .Total += HorasHExtrasF(0)
                                End With
                                .Item("EX10").Total += HorasHExtrasF(1)
                                .Item("PGR1").Total += HorasHExtrasF(2)

                                .Item("10C").Exento += HorasHExtrasF(1)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                acumex += HorasHExtrasF(3)

                                ' Record the week just priced, so the next row resets acumex only
                                ' when the week changes.
                                concepto = FilaSemana.Semana
                            End If
                        Next

                        ' After all weeks, the exempt sub-totals for doubles/fixed hours (EX10),
                        ' holidays (EX17) and rest days (EX18) are added onto EXEN.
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
    ''' Prices triple hours as the daily wage divided by 8, times 3, times the hours. For example, a
    ''' wage of 400 and 2 hours give 300, which is placed in slot 0 and slot 2. With zero or
    ''' negative hours all four slots stay 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim rMatrix(3) As Double
        Try

            With mTRABAJADOR

                If Horas > 0 Then
                    rMatrix(0) = .SueldoDiario / 8 * 3 * Horas
                    rMatrix(2) = rMatrix(0)
                    rMatrix(2) = rMatrix(0)
                End If


            End With
            Return rMatrix
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices double hours as the daily wage divided by 8, times 2, times the hours. When the wage
    ''' is at or below the minimum, the whole pay is exempt and slot 2 stays 0. Otherwise half is
    ''' exempt, up to a cap of 10 (Q periods) or 5 minimums, and the exempt part is then trimmed so
    ''' AcumEx plus it does not pass that cap.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim rMatrix(4) As Double
        Dim sminExento As Double
        Dim exento As Double
        Dim exento_smin As Double

        Try
            With mTRABAJADOR

                If Horas > 0 Then
                    'Obtener el Salario Minimo vigente
                    exento_smin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    'Obtener los Dias de exentos
                    exento = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                    'Obtener la cantidad de exentos
                    sminExento = exento_smin * exento


                    rMatrix(0) = .SueldoDiario / 8 * 2 * Horas

                    ' Minimum 100, cap 500, wage 400 and 9 hours give pay 900; half is 450, which
                    ' fits the cap, so slots 1, 2 and 3 are each 450.
                    If .SueldoDiario <= exento_smin Then
                        rMatrix(1) = rMatrix(0)
                        rMatrix(3) = rMatrix(0)
                    Else
                        If rMatrix(0) / 2 <= sminExento Then
                            rMatrix(1) = rMatrix(0) / 2
                            rMatrix(2) = rMatrix(0) / 2
                            rMatrix(3) = rMatrix(0) / 2
                        Else
                            rMatrix(1) = sminExento
                            rMatrix(2) = rMatrix(0) - sminExento
                            rMatrix(3) = sminExento
                        End If
                    End If

                    '==================================================================================================================
                    If AcumEx + rMatrix(3) > sminExento Then
                        rMatrix(1) = sminExento - AcumEx

                        If rMatrix(1) < 0 Then rMatrix(1) = Nothing
                        rMatrix(3) = sminExento
                    Else
                        rMatrix(3) = AcumEx + rMatrix(3)
                    End If

                End If

            End With
            Return rMatrix
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same scheme as the doubles helper, with two differences. The wage is divided by 7 instead of
    ''' 8, and the cap is always 5 minimums whatever the period category.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim rMatrix(4) As Double
        Dim sminExento As Double
        Dim salarioMinimo As Double

        Try
            With mTRABAJADOR

                If Horas > 0 Then
                    'Obtener el Salario Minimo vigente
                    salarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    'Obtener la cantidad de exentos
                    sminExento = salarioMinimo * 5


                    ' For example, a wage of 350 and 4 hours give 350 / 7 * 2 * 4 = 400; with a
                    ' minimum of 100 the cap is 500, so the exempt half is 200.
                    rMatrix(0) = .SueldoDiario / 7 * 2 * Horas

                    If .SueldoDiario <= salarioMinimo Then
                        rMatrix(1) = rMatrix(0)
                        rMatrix(3) = rMatrix(0)
                    Else
                        If rMatrix(0) / 2 <= sminExento Then
                            rMatrix(1) = rMatrix(0) / 2
                            rMatrix(2) = rMatrix(0) / 2
                            rMatrix(3) = rMatrix(0) / 2
                        Else
                            rMatrix(1) = sminExento
                            rMatrix(2) = rMatrix(0) - sminExento
                            rMatrix(3) = sminExento
                        End If
                    End If

                    '==================================================================================================================
                    If AcumEx + rMatrix(3) > sminExento Then
                        rMatrix(1) = sminExento - AcumEx

                        If rMatrix(1) < 0 Then rMatrix(1) = Nothing
                        rMatrix(3) = sminExento
                    Else
                        rMatrix(3) = AcumEx + rMatrix(3)
                    End If

                End If

            End With
            Return rMatrix
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices rest days at twice the daily wage per day. The cap scales with the nExentos argument:
    ''' minimum times 5 times nExentos.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim rMatrix(4) As Double
        Dim sminExento As Double
        Dim salarioMinimo As Double

        Try
            With mTRABAJADOR

                If Dias > 0 Then
                    'Obtener el Salario Minimo vigente
                    salarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    'Obtener la cantidad de exentos
                    sminExento = salarioMinimo * 5 * nExentos


                    rMatrix(0) = .SueldoDiario * 2 * Dias

                    If .SueldoDiario <= salarioMinimo Then
                        rMatrix(1) = rMatrix(0)
                        rMatrix(3) = rMatrix(0)
                    Else
                        If rMatrix(0) / 2 <= sminExento Then
                            rMatrix(1) = rMatrix(0) / 2
                            rMatrix(2) = rMatrix(0) / 2
                            rMatrix(3) = rMatrix(0) / 2
                        Else
                            rMatrix(1) = sminExento
                            rMatrix(2) = rMatrix(0) - sminExento
                            rMatrix(3) = sminExento
                        End If
                    End If

                    '==================================================================================================================
                    If AcumEx + rMatrix(3) > sminExento Then
                        rMatrix(1) = sminExento - AcumEx

                        If rMatrix(1) < 0 Then rMatrix(1) = Nothing
                        rMatrix(3) = sminExento
                    Else
                        rMatrix(3) = AcumEx + rMatrix(3)
                    End If

                End If

            End With
            Return rMatrix
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices holiday days at twice the daily wage per day. The nExentos argument is replaced by
    ''' the day count rounded up, and that count sizes the cap.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim rMatrix(4) As Double
        Dim sminExento As Double
        Dim salarioMinimo As Double

        Try
            With mTRABAJADOR

                If Dias > 0 Then
                    'Obtener el Salario Minimo vigente
                    salarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    'Obtener el numero exentos
                    nExentos = IIf(Dias - Fix(CDec(Dias)) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))

                    'Obtener la cantidad de exentos
                    sminExento = salarioMinimo * 5 * nExentos


                    ' For example, a wage of 400 and 1.5 days give 1200; half of that, 600, is
                    ' within a 1000 cap and so is exempt.
                    rMatrix(0) = .SueldoDiario * 2 * Dias

                    If .SueldoDiario <= salarioMinimo Then
                        rMatrix(1) = rMatrix(0)
                        rMatrix(3) = rMatrix(0)
                    Else
                        If rMatrix(0) / 2 <= sminExento Then
                            rMatrix(1) = rMatrix(0) / 2
                            rMatrix(2) = rMatrix(0) / 2
                            rMatrix(3) = rMatrix(0) / 2
                        Else
                            rMatrix(1) = sminExento
                            rMatrix(2) = rMatrix(0) - sminExento
                            rMatrix(3) = sminExento
                        End If
                    End If

                    '==================================================================================================================
                    If AcumEx + rMatrix(3) > sminExento Then
                        rMatrix(1) = sminExento - AcumEx

                        If rMatrix(1) < 0 Then rMatrix(1) = Nothing
                        rMatrix(3) = sminExento
                    Else
                        rMatrix(3) = AcumEx + rMatrix(3)
                    End If

                End If

            End With
            Return rMatrix
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 10A follows the simple captured pattern: Cap1 becomes Total when Capturado, the
    ''' Total is added to PGR1, and all of it is taxable.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("10A").Total
                mCONCEPTOS.Item("10A").Exento = 0
                mCONCEPTOS.Item("10A").Gravado = mCONCEPTOS.Item("10A").Total - mCONCEPTOS.Item("10A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

End Class
