' Computes payroll concepts for one worker and period by writing Total, Cap1, Exento and Gravado
' into the shared concept collection, keyed by codes such as "05", "08A", "10" and "17". Each
' public method takes a captured amount (Cap1) when the concept is flagged as captured, or derives
' one from worker data and the gPARAMS02 parameters, and then splits it into exempt and taxable
' parts. Several methods add into accumulator concepts (PGR1, PGR2, EXEN) without resetting them,
' so the caller must zero those and run each method once per calculation. p_10_HORAS_EXTRAS_
' groups overtime records by week and passes hours to private helpers that return amount arrays,
' spending one weekly exemption cap on doubles, holidays, rest days and fixed hours, in that
' order. Each method catches its own errors and shows them in a message box, keeping whatever
' totals were already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CONSULTORES
Partial Public Class CLS_CRYSTAL_VTA_030
    Implements I_FORMULARIO

    ''' <summary>
    ''' capturado o 05 .. 
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        ' Calculo para los días pendientes desde la ultima vacación
        Try
            ' Both totals are zeroed first, so a worker who falls through every branch ends with
            ' 05 at zero rather than a leftover value.
            With mCONCEPTOS
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                ' The order of priority is a captured day count in DPEND, then an amount captured
                ' directly in 05, then the automatic calculation, which runs only for operation
                ' "N".
                If .Item("DPEND").Capturado Then
                    'PROGRAMAMADO
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        ' The day count is multiplied by the daily wage. For example, 4 captured
                        ' days at SueldoDiario 300 gives 05 = 1,200, while Cap1 of 05 keeps the
                        ' day count of 4.
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ' In this branch 05.Cap1 is taken as the money amount itself, not as days.
                ElseIf .Item("05").Capturado Then
                    'DIRECTO EN EL 05
                    If .Item("05").Cap1 <> 0 Then
                        'LOS PROGRAMO
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else
                    ' The automatic path needs the worker to have had no perceptions in the
                    ' previous period and a start date that falls inside that previous period.
                    If Operacion.Trim() = "N" Then
                        'si el periodo anterior no tiene percepciones 
                        'y el trabajador tuvo alta o reingreso 07/08/2023
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            ' A rehire or hire movement dated outside the previous period leaves
                            ' 05 at zero.
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' DateInterval.DayOfYear in DateDiff counts calendar days. A
                                ' movement 6 days before the period start gives DPEND = 6 and 05 =
                                ' 6 × SueldoDiario.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                ' The clamp covers a movement dated after the period start, which
                                ' would otherwise give a negative day count.
                                If .Item("DPEND").Total < 0 Then
                                    .Item("DPEND").Total = 0
                                End If
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim() = "" Then
                            ' Workers with no recorded movement use the hire date instead, within
                            ' the same previous-period window.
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
                ' Concept 05 is fully taxable, so Gravado always equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With
        Catch ex As Exception
            ' On any failure, such as a missing concept key, the values already written stay in
            ' place.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For concept 06, a captured Cap1 replaces Total; otherwise the existing Total is kept. The
    ''' whole amount is exempt.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Todo Exento
        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For concept 07, a captured Cap1 replaces Total, and the amount is added to the PGR1
    ''' accumulator and is fully taxable. PGR1 is only ever incremented, so calling this twice
    ''' counts the amount twice.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Programado
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This follows the same pattern as 07 for concept 08, also adding into PGR1.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Programado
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
            MessageBox.Show("p_08_CompensacionEXT : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For concept 08A, a captured Cap1 wins. Otherwise, for an active worker with CategoriaFactor
    ''' "S", the amount is 16 times the daily base minus concept 31's total. The result is added to
    ''' PGR2 and is fully taxable.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Programado
        Try
            With mCONCEPTOS
                Dim mTR As CLS_TRABAJADORc
                mTR = mTRABAJADOR
                .Item("08A").Total = 0
                ' This is called before Activo and CategoriaFactor are read below.
                mTR.LoadKardexBasico()
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    Dim Importe As Double
                    Dim ImporteBase As Double
                    Dim ImporteIntegrado As Double
                    If mTR.Activo And mTR.CategoriaFactor = "S" Then
                        ' The base is UMA_Diario when the concept's AplicaUma is "SI", and
                        ' SalarioMinimoDf otherwise.
                        ImporteBase = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ImporteIntegrado = ImporteBase * 16
                        ' This reads concept 31's Total, so 31 must already be computed; while 31
                        ' is zero, 08A stays 0. For example, a base of 100 gives 1,600, and with
                        ' 31 at 1,200 the result is 400. No floor is applied, so a 31 above 1,600
                        ' gives a negative amount.
                        If Not (.Item("31").Total = 0) Then
                            .Item("08A").Total = ImporteIntegrado - .Item("31").Total
                        End If
                    End If

                End If
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns at once when no overtime records are passed. Otherwise it builds per-week sums,
    ''' splits hours into doubles and triples, and posts amounts to 10, 11, 17, 18 and 10C, with
    ''' exempt parts in EX10, EX17 and EX18, which are finally added into EXEN.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        Else
            Try
                Dim xPERIODO As CLS_PERIODO
                Dim iTIEMPoEXTRA As CLS_TIEMPoEXTRA
                Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                Dim xTRABAJADOR As CLS_TRABAJADORc
                xCONCEPTOS = mCONCEPTOS
                xTRABAJADOR = mTRABAJADOR
                xPERIODO = mPERIODO
                Dim mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                ' Only the totals of 10, EX10 and 11 are reset here. Cap1 values and the totals of
                ' 17, 18, 10C, EX17 and EX18 are added to, so the caller must start them at zero.
                xCONCEPTOS("10").Total = 0
                xCONCEPTOS("EX10").Total = 0
                xCONCEPTOS("11").Total = 0
                Dim D17 As Double
                Dim D10 As Double
                Dim D18 As Double
                Dim WD10Dob As Double
                Dim WD10G As Double

                Dim AcumEx As Double
                AcumEx = 0
                mTIEMPoEXTRA = New CLS_TIEMPoEXTRA_COLLECTION
                Dim nExTrip As Integer
                nExTrip = 0
                Dim Semana As Integer
                ' This grouping pass sums consecutive records with the same Semana into one entry
                ' keyed by the week number as text. nExTrip counts raw records, not weeks. Because
                ' the comparison is only with the previous record, a week that reappears after a
                ' different week starts a fresh entry.
                For Each MT As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    nExTrip += 1
                    If Not MT.Semana = Semana Then
                        iTIEMPoEXTRA = New CLS_TIEMPoEXTRA
                        iTIEMPoEXTRA.ClaveConcepto = MT.Semana.ToString
                    Else
                        iTIEMPoEXTRA = mTIEMPoEXTRA.Item(MT.Semana.ToString)
                    End If
                    iTIEMPoEXTRA.DescansoActuales += MT.DescansoActuales
                    iTIEMPoEXTRA.DescansoAnteriores += MT.DescansoAnteriores
                    iTIEMPoEXTRA.DescansoTotal += MT.DescansoTotal
                    iTIEMPoEXTRA.FestivoActual += MT.FestivoActual
                    iTIEMPoEXTRA.FestivoAnteriores += MT.FestivoAnteriores
                    iTIEMPoEXTRA.FestivoTotal += MT.FestivoTotal
                    iTIEMPoEXTRA.HorasExtraActuales += MT.HorasExtraActuales
                    iTIEMPoEXTRA.HorasExtraAnteriores += MT.HorasExtraAnteriores
                    iTIEMPoEXTRA.HorasExtraTotales += MT.HorasExtraTotales
                    iTIEMPoEXTRA.HorasExtra_fijas += MT.HorasExtra_fijas
                    iTIEMPoEXTRA.ClavePeriodo = MT.ClavePeriodo
                    iTIEMPoEXTRA.Semana = MT.Semana
                    mTIEMPoEXTRA.Add(iTIEMPoEXTRA)
                    Semana = MT.Semana
                Next
                Dim TotalProgramado As Double
                Dim D1 As Integer
                Dim WDExento As Double
                Semana = 0
                ' The daily base for the exemption cap is chosen by concept 10's Exento_UMA flag.
                TotalProgramado = IIf(xCONCEPTOS("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                For Each MT As CLS_TIEMPoEXTRA In mTIEMPoEXTRA
                    D1 = IIf(Mid(xPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                    Dim TopeTope As Double
                    ' The weekly cap is 10 days of base for categories starting with "Q" and 5
                    ' days otherwise. It is recomputed for each week entry and shared by doubles,
                    ' holidays, rest days and fixed hours below. For example, a base of 250 in a
                    ' non-"Q" category gives 1,250.
                    TopeTope = TotalProgramado * D1

                    ' AcumEx restarts at each new week, so the running exemption does not carry
                    ' across weeks.
                    If Not MT.Semana = Semana Then
                        AcumEx = 0
                    End If

                    Dim Descanso As Double
                    Descanso = nExTrip
                    Dim FnExTrip As Integer
                    ' The first 18 hours ("Q") or 9 hours (other categories) are doubles and the
                    ' rest are triples. For example, 12 hours in a non-"Q" category gives 9
                    ' doubles and 3 triples.
                    FnExTrip = IIf(Mid(xPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                    MT.HorasExtraDobles += IIf(MT.HorasExtraActuales >= FnExTrip, FnExTrip, MT.HorasExtraActuales)
                    MT.HorasExtraTriples += IIf(MT.HorasExtraActuales >= FnExTrip, MT.HorasExtraActuales - FnExTrip, 0)
                    If Not iTIEMPoEXTRA.IsSemanaTrunca Then
                        Dim vDoblesImpo() As Double
                        ' The returned array holds 0 amount, 1 exempt part, 2 taxable part and 3
                        ' running exempt total.
                        vDoblesImpo = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, MT.HorasExtraDobles, 0, Descanso, AcumEx, xCONCEPTOS("10").Exento_UMA)
                        xCONCEPTOS("10").Cap1 += MT.HorasExtraDobles
                        xCONCEPTOS("10").Total += vDoblesImpo(0)
                        AcumEx += vDoblesImpo(3)
                        WDExento = vDoblesImpo(1)
                        ' When the exempt part reaches what is left of the cap, only the remaining
                        ' cap is credited, and the cap is used up for the rest of this week.
                        If WDExento >= TopeTope Then
                            xCONCEPTOS("EX10").Total += TopeTope
                            xCONCEPTOS("10").Exento += TopeTope
                            xCONCEPTOS("10").Gravado = xCONCEPTOS("10").Total - xCONCEPTOS("10").Exento
                            TopeTope = 0

                        Else
                            ' Otherwise the exempt part is credited, its taxable part goes to
                            ' PGR1, and the remaining cap shrinks but never goes below zero.
                            xCONCEPTOS("EX10").Total += vDoblesImpo(1)
                            xCONCEPTOS("PGR1").Total += vDoblesImpo(2)
                            xCONCEPTOS("10").Exento += vDoblesImpo(1)
                            xCONCEPTOS("10").Gravado = xCONCEPTOS("10").Total - xCONCEPTOS("10").Exento
                            TopeTope -= vDoblesImpo(1)
                            TopeTope = IIf(TopeTope <= 0, 0, TopeTope)

                        End If

                        'Triples
                        Dim vTriples() As Double
                        ' Triple hours are fully taxable, and their amount is added to PGR1.
                        vTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, MT.HorasExtraTriples)
                        xCONCEPTOS("11").Cap1 += MT.HorasExtraTriples
                        xCONCEPTOS("11").Total += vTriples(0)
                        xCONCEPTOS("PGR1").Total += vTriples(2)
                        xCONCEPTOS("11").Exento = 0
                        xCONCEPTOS("11").Gravado = xCONCEPTOS("11").Total - xCONCEPTOS("11").Exento

                        'FESTIVO
                        Dim vFestivo() As Double
                        ' Indices 0, 1 and 3 of the holiday result are used here as amount, exempt
                        ' part and running exempt, the same way the doubles result is used.
                        vFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, MT.FestivoActual, 0, Descanso, AcumEx, xCONCEPTOS("17").Exento_UMA)
                        xCONCEPTOS("17").Cap1 += MT.FestivoActual
                        xCONCEPTOS("17").Total += vFestivo(0)
                        AcumEx += vFestivo(3)
                        WDExento = vFestivo(1)
                        ' And binds tighter than Or, so this reads as WDExento >= TopeTope Or
                        ' (TopeTope > 0 And concept 17 has a total And there are holiday hours).
                        ' If any part of the weekly cap remains, the holiday exemption up to that
                        ' remainder is credited and the cap is then closed.
                        If WDExento >= TopeTope Or TopeTope > 0 And xCONCEPTOS("17").Total <> 0 And MT.FestivoActual > 0 Then
                            If TopeTope > 0 Then
                                ' Math.Min limits the credit to the remaining cap. For example,
                                ' with 300 of cap left and a holiday exemption of 500, 300 is
                                ' credited.
                                xCONCEPTOS("EX17").Total += Math.Min(vFestivo(1), TopeTope)
                                xCONCEPTOS("17").Exento += Math.Min(vFestivo(1), TopeTope)
                                xCONCEPTOS("17").Gravado = xCONCEPTOS("17").Total - xCONCEPTOS("17").Exento
                                TopeTope = 0
                            Else
                                ' Once the cap is spent, only Gravado is recomputed, so the
                                ' holiday amount stays fully taxable.
                                If xCONCEPTOS("17").Total <> 0 And WDExento > 0 Then
                                    xCONCEPTOS("EX17").Total += 0
                                    xCONCEPTOS("17").Exento += 0
                                    xCONCEPTOS("17").Gravado = xCONCEPTOS("17").Total - xCONCEPTOS("17").Exento
                                    TopeTope = 0
                                End If
                            End If
                        Else
                            ' An exemption below the remaining cap is credited in full and
                            ' subtracted from the cap.
                            If WDExento <> 0 Then
                                xCONCEPTOS("EX17").Total += WDExento
                                xCONCEPTOS("17").Exento += WDExento
                                xCONCEPTOS("17").Gravado = xCONCEPTOS("17").Total - xCONCEPTOS("17").Exento
                                TopeTope -= WDExento
                                TopeTope = IIf(TopeTope <= 0, 0, TopeTope)
                            Else
                                If xCONCEPTOS("17").Total <> 0 And WDExento > 0 Then
                                    xCONCEPTOS("EX17").Total += 0
                                    xCONCEPTOS("17").Exento += 0
                                    xCONCEPTOS("17").Gravado = xCONCEPTOS("17").Total - xCONCEPTOS("17").Exento
                                    TopeTope = 0
                                End If
                            End If
                        End If

                        'DESCANSO
                        Dim vDescanso() As Double
                        vDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, MT.DescansoActuales, 0, Descanso, AcumEx, xCONCEPTOS("18").Exento_UMA)
                        xCONCEPTOS("18").Cap1 += MT.DescansoActuales
                        xCONCEPTOS("18").Total += vDescanso(0)
                        AcumEx += vDescanso(3)
                        ' The comparisons below use index 3 of the rest-day result, while the
                        ' partial credit uses index 1.
                        WDExento = vDescanso(3)
                        ' When the rest-day figure reaches the remaining cap, the remaining cap is
                        ' credited and the cap is closed.
                        If WDExento >= TopeTope And TopeTope > 0 Then
                            xCONCEPTOS("EX18").Total += TopeTope
                            xCONCEPTOS("18").Exento += TopeTope
                            xCONCEPTOS("18").Gravado = xCONCEPTOS("18").Total - xCONCEPTOS("18").Exento
                            TopeTope = 0
                        Else
                            If WDExento > 0 And TopeTope > 0 And WDExento < TopeTope Then
                                xCONCEPTOS("EX18").Total += vDescanso(1)
                                xCONCEPTOS("18").Exento += vDescanso(1)
                                xCONCEPTOS("18").Gravado = xCONCEPTOS("18").Total - xCONCEPTOS("18").Exento
                                TopeTope -= vDescanso(1)
                                TopeTope = IIf(TopeTope <= 0, 0, TopeTope)
                            Else
                                ' Any other case with a rest-day total only recomputes Gravado and
                                ' closes the cap, so concept 18 and everything after it in this
                                ' week are fully taxable.
                                If xCONCEPTOS("18").Total <> 0 And WDExento >= 0 Then
                                    xCONCEPTOS("EX18").Total += 0
                                    xCONCEPTOS("18").Exento += 0
                                    xCONCEPTOS("18").Gravado = xCONCEPTOS("18").Total - xCONCEPTOS("18").Exento
                                    TopeTope = 0
                                End If
                            End If
                        End If


                        'FIJOS
                        Dim vFijosP() As Double
                        ' Fixed hours use their own helper, whose cap is always 5 days of base.
                        ' Their exempt part is reported under EX10 together with doubles.
                        vFijosP = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, MT.HorasExtra_fijas, 0, Descanso, AcumEx, xCONCEPTOS("10C").Exento_UMA)
                        xCONCEPTOS("10C").Cap1 += MT.HorasExtra_fijas
                        xCONCEPTOS("10C").Total += vFijosP(0)
                        AcumEx += vFijosP(1)
                        WDExento = vFijosP(1)
                        If WDExento >= TopeTope And TopeTope > 0 Then
                            xCONCEPTOS("EX10").Total += TopeTope
                            xCONCEPTOS("10C").Exento += TopeTope
                            xCONCEPTOS("10C").Gravado = xCONCEPTOS("10C").Total - xCONCEPTOS("10C").Exento
                            TopeTope = 0
                        Else
                            If WDExento > 0 And TopeTope > 0 And WDExento < TopeTope Then
                                xCONCEPTOS("EX10").Total += vFijosP(1)
                                xCONCEPTOS("10C").Exento += vFijosP(1)
                                xCONCEPTOS("10C").Gravado = xCONCEPTOS("10C").Total - xCONCEPTOS("10C").Exento
                                TopeTope -= vDescanso(1)
                                TopeTope = IIf(TopeTope <= 0, 0, TopeTope)
                            Else
                                If xCONCEPTOS("10C").Total <> 0 And WDExento >= 0 Then
                                    xCONCEPTOS("EX10").Total += 0
                                    xCONCEPTOS("10C").Exento += 0
                                    xCONCEPTOS("10C").Gravado = xCONCEPTOS("10C").Total - xCONCEPTOS("10C").Exento
                                    TopeTope = 0
                                End If
                            End If
                        End If
                        ' The week marker is updated only inside this branch, so the AcumEx reset
                        ' compares against the last week processed here.
                        Semana = MT.Semana
                    End If

                Next
                ' The exempt subtotals are added to EXEN rather than assigned, so EXEN keeps any
                ' exemption other methods placed there.
                xCONCEPTOS("EXEN").Total += xCONCEPTOS("EX10").Total
                xCONCEPTOS("EXEN").Total += xCONCEPTOS("EX17").Total
                xCONCEPTOS("EXEN").Total += xCONCEPTOS("EX18").Total
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " + ex.Message)
            End Try
        End If

    End Function

#Region "010"

    ''' <summary>
    ''' The hourly rate is SueldoDiario / 8, times 3, times hours. The same value goes to index 2 as
    ''' taxable, and indices 1 and 3 stay 0. For example, SueldoDiario 400 and 3 hours gives 50 × 3
    ''' × 3 = 450. Zero or negative hours return all zeros, and an error returns Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc
            Dim MdoHrTrip(3) As Double
            xTRABAJADOR = mTRABAJADOR

            If Horas > 0 Then
                MdoHrTrip(0) = (xTRABAJADOR.SueldoDiario / 8) * 3 * Horas

                MdoHrTrip(2) = MdoHrTrip(0)

                MdoHrTrip(2) = MdoHrTrip(0)
            End If
            Return MdoHrTrip
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes double-time pay as SueldoDiario / 8 × 2 × hours, against a cap of base × 10 for "Q"
    ''' categories or base × 5 otherwise. It returns five values: 0 amount, 1 exempt, 2 taxable, and
    ''' 3 running exempt (AcumEx plus this exempt part, at most the cap).
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc
            Dim xPERIODO As CLS_PERIODO
            Dim MtoSM As Double
            Dim MtoTope As Double
            Dim MdoHrDob(4) As Double

            xTRABAJADOR = mTRABAJADOR
            xPERIODO = mPERIODO

            If Horas > 0 Then

                MtoSM = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim mL As Double = IIf(Mid(xPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                MtoTope = MtoSM * mL

                MdoHrDob(0) = ((xTRABAJADOR.SueldoDiario / 8) * 2) * Horas

                ' The low-wage test compares against SalarioMinimoDf even when the cap is built
                ' from UMA. At or below that wage the whole amount is exempt and index 2 stays 0.
                If xTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    MdoHrDob(1) = MdoHrDob(0)
                    MdoHrDob(3) = MdoHrDob(0)
                Else
                    ' Above the minimum wage, half of the amount is exempt up to the cap. For
                    ' example, SueldoDiario 400 and 9 hours gives 900; half of that is 450, under
                    ' a 1,250 cap, so 450 is exempt and 450 taxable.
                    If MdoHrDob(0) / 2 <= MtoTope Then
                        MdoHrDob(1) = MdoHrDob(0) / 2
                        MdoHrDob(2) = MdoHrDob(0) / 2
                        MdoHrDob(3) = MdoHrDob(0) / 2
                    Else
                        MdoHrDob(1) = MtoTope
                        MdoHrDob(2) = MdoHrDob(0) - MtoTope
                        MdoHrDob(3) = MtoTope
                    End If
                End If
                ' This keeps the running total within the cap. With AcumEx 1,000 and 450 exempt
                ' against a cap of 1,250, the exempt part becomes 250 and index 3 becomes 1,250.
                If AcumEx + MdoHrDob(3) > MtoTope Then
                    MdoHrDob(1) = MtoTope - AcumEx
                    If MdoHrDob(1) < 0 Then MdoHrDob(1) = 0
                    MdoHrDob(3) = MtoTope
                Else
                    MdoHrDob(3) = AcumEx + MdoHrDob(3)
                End If

            End If
            Return MdoHrDob
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes fixed-hours pay at SueldoDiario / 7 × 2 per hour, with a cap that is always 5 days
    ''' of base whatever the period category. The split matches the doubles helper but has no AcumEx
    ''' adjustment, so index 3 is only this call's exempt part. For example, SueldoDiario 350 and 4
    ''' hours gives 400, of which 200 is exempt.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc
            Dim xPERIODO As CLS_PERIODO
            Dim MtoSM As Double
            Dim MtoTope As Double
            Dim MdoHrDob(4) As Double
            xTRABAJADOR = mTRABAJADOR
            xPERIODO = mPERIODO

            If Horas > 0 Then

                MtoSM = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                MtoTope = MtoSM * 5


                MdoHrDob(0) = ((xTRABAJADOR.SueldoDiario / 7) * 2) * Horas

                If xTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    MdoHrDob(1) = MdoHrDob(0)
                    MdoHrDob(3) = MdoHrDob(0)
                Else
                    If MdoHrDob(0) / 2 <= MtoTope Then
                        MdoHrDob(1) = MdoHrDob(0) / 2
                        MdoHrDob(2) = MdoHrDob(0) / 2
                        MdoHrDob(3) = MdoHrDob(0) / 2
                    Else
                        MdoHrDob(1) = MtoTope
                        MdoHrDob(2) = MdoHrDob(0) - MtoTope
                        MdoHrDob(3) = MtoTope
                    End If
                End If


            End If
            Return MdoHrDob
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " + ex.Message)
        End Try
    End Function


#End Region

End Class
