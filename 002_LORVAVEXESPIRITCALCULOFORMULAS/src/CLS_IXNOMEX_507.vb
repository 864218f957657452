' Prices individual payroll concepts for one worker and period, writing results into a shared
' keyed collection of concept entries such as "05", "06", "07", "08", "08A", "10", "11", "17",
' "18" and "10C". Each public method either takes a captured value (Cap1 when Capturado is set) or
' derives Total from worker, period and global parameters, then splits Total into Exento and
' Gravado. Several methods only add into running totals "PGR1", "PGR2" and "EXEN" and never reset
' them, so the amounts from every call accumulate there. The overtime method folds input rows into
' per-week sums, then prices each week through private helpers that return Double arrays, drawing
' down a per-week exemption cap HX across concepts. Each method catches its own exceptions and
' shows them in a message box instead of rethrowing.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_IXNOMEX_507
    Implements I_FORMULARIO

    ''' <summary>
    ''' Priority order: captured "DPEND" days win, then a captured "05" amount, and only otherwise
    ''' are days derived from dates, and only when Operacion trimmed is "N". Example: DPEND Cap1 = 3
    ''' with SueldoDiario 300 gives "05".Cap1 = 3 and "05".Total = 900.
    ''' </summary>
    Public Function p_05_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             mSALDOS As CLS_SALDOS_COLLECTION,
                                             mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                             Operacion As String) As Object
        Try
            With mCONCEPTOS
                ' Both totals are zeroed first, so a worker who falls through every branch ends
                ' with zero days and zero amount rather than whatever value the collection already
                ' held.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                If .Item("DPEND").Capturado Then
                    ' A captured zero counts as no value, so both totals stay at zero and the
                    ' date-based path is not tried.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf .Item("05").Capturado Then

                    ' The captured "05" value is taken as a money amount directly; "DPEND" stays
                    ' zero and "05".Cap1 keeps its captured value.
                    If .Item("05").Cap1 <> 0 Then .Item("05").Total = .Item("05").Cap1
                Else

                    If Operacion.Trim() = "N" Then
                        ' The derived path needs no perception in the previous period and a last
                        ' movement of "A" or "R" dated inside the previous period's date range. VB
                        ' And/Or evaluate both operands, so every field is read whatever the first
                        ' test gives.
                        If (mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R")) Then
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And
                        mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then


                                ' DayOfYear behaves like a plain day count here. Example: movement
                                ' on the 10th, current period starting the 16th gives 6 days; with
                                ' SueldoDiario 250, "05".Total = 1500. A movement after the period
                                ' start gives a negative count, which is clamped to 0 on the next
                                ' line.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                            End If

                        ElseIf (mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim() = "") Then
                            ' Same computation, using the hire date instead, for a worker with no
                            ' perception in the previous period and a blank last movement.
                            If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And
                       mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then


                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                            End If

                        End If
                    End If

                End If

                ' Exento is fixed at 0 on every path, so Gravado always equals the "05" Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch Err As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & Err.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, Total is left as it already was in the collection. The whole Total goes
    ''' to Exento and Gravado is 0, the reverse of the split used by most other concepts here.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION,
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS

                If .Item("06").Capturado Then .Item("06").Total = .Item("06").Cap1
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch Err As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & Err.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured value replaces Total. The resulting Total is then added into the "PGR1"
    ''' accumulator, so calling this twice adds it twice. The whole amount is Gravado.
    ''' </summary>
    Public Function p_07_CompensacionRET(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             mSALDOS As CLS_SALDOS_COLLECTION,
                                             mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS

                If .Item("07").Capturado Then .Item("07").Total = .Item("07").Cap1

                .Item("PGR1").Total += .Item("07").Total

                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch Err As Exception
            MessageBox.Show("p_07_CompensacionRET : " & Err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as "07": the captured value replaces Total, Total is added into the same "PGR1"
    ''' accumulator, and the whole amount is Gravado.
    ''' </summary>
    Public Function p_08_CompensacionEXT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION,
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS

                If .Item("08").Capturado Then .Item("08").Total = .Item("08").Cap1
                .Item("PGR1").Total += .Item("08").Total

                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch Err As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & Err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is zeroed, then either captured or derived as 16 times a daily reference value minus
    ''' "31".Total. The "31" total must already be computed before this runs; if it is zero, "08A"
    ''' stays 0. Example: reference 100 and "31" total 1200 give 1600 − 1200 = 400. The difference
    ''' is not clamped, so a "31" total above 16 times the reference makes the result negative.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        'Compensación cobro de cheque CCT Gravable
        Try
            With mCONCEPTOS

                .Item("08A").Total = 0
                mTRABAJADOR.LoadKardexBasico()

                Dim UMA As Double
                Dim Compensacion_CCT As Double
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' The reference is UMA_Diario when AplicaUma is exactly "SI" and
                    ' SalarioMinimoDf otherwise; IIf evaluates both parameters before choosing.
                    UMA = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Compensacion_CCT = UMA * 16 'Nueva tabla UMA
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = Compensacion_CCT - .Item("31").Total
                    End If
                End If


                ' The result feeds the "PGR2" accumulator rather than "PGR1", and it is added even
                ' when it is zero or negative.
                .Item("PGR2").Total += .Item("08A").Total

                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch Err As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & Err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns at once with nothing changed when no overtime rows are given. Otherwise it works in
    ''' two phases: rows are grouped into weekly sums, then each week is priced, with exempt amounts
    ''' limited by a cap HX that doubles, holiday, rest-day and fixed hours share in turn.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        If mCONCEPTOSHrs Is Nothing Then Exit Function


        Dim Exc As Integer

        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim Hrs As CLS_TIEMPoEXTRA
                    Dim TiemposExtra As CLS_TIEMPoEXTRA_COLLECTION

                    ' Only "10", "EX10" and "11" totals are reset here. The "17", "18" and "10C"
                    ' totals, the Cap1 values and "EX17"/"EX18" are only added to, so they keep
                    ' whatever they held before.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0

                    .Item("11").Total = 0

                    Dim DescAcum, FestivoAcum As Double

                    FestivoAcum = 0

                    TiemposExtra = New CLS_TIEMPoEXTRA_COLLECTION
                    Dim Suma As CLS_TIEMPoEXTRA

                    Dim CSemana, nO As Integer

                    nO = 0
                    ' Grouping compares each row only with the previous row's week, so rows of one
                    ' week are merged only when they are adjacent in mCONCEPTOSHrs.
                    For Each Hrs In mCONCEPTOSHrs
                        nO += 1
                        If Hrs.Semana <> CSemana Then
                            Suma = New CLS_TIEMPoEXTRA
                            Suma.ClaveConcepto = Hrs.Semana.ToString
                        Else
                            Suma = TiemposExtra(Hrs.Semana.ToString)
                        End If

                        Suma.DescansoActuales += Hrs.DescansoActuales
                        Suma.DescansoAnteriores += Hrs.DescansoAnteriores
                        Suma.DescansoTotal += Hrs.DescansoTotal
                        Suma.FestivoActual += Hrs.FestivoActual
                        Suma.FestivoAnteriores += Hrs.FestivoAnteriores
                        Suma.FestivoTotal += Hrs.FestivoTotal
                        Suma.HorasExtraActuales += Hrs.HorasExtraActuales
                        Suma.HorasExtraAnteriores += Hrs.HorasExtraAnteriores
                        Suma.HorasExtraTotales += Hrs.HorasExtraTotales
                        Suma.HorasExtra_fijas += Hrs.HorasExtra_fijas
                        Suma.ClavePeriodo = Hrs.ClavePeriodo

                        Suma.Semana = Hrs.Semana

                        TiemposExtra.Add(Suma)

                        CSemana = Hrs.Semana

                    Next

                    CSemana = 0

                    Dim UMA, HX As Double

                    ' The daily reference for the cap comes from the "10" entry's Exento_UMA flag:
                    ' UMA_Diario when true, SalarioMinimoDf when false.
                    UMA = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    Dim Dobles() As Double
                    Dim Triples() As Double
                    Dim Festivo() As Double
                    Dim Descanso() As Double
                    Dim Desc, Festiv As Double
                    Dim Fijas() As Double

                    For Each Hrs In TiemposExtra

                        Dim TopeMax As Integer
                        ' The multiplier is 10 for period categories starting with "Q" and 5
                        ' otherwise. Example: a reference of 100 in a "Q" period gives HX = 1000.
                        ' HX is recomputed for each week, so every week starts with a full cap.
                        TopeMax = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                        HX = UMA * TopeMax
                        ' FestivoAcum, the exempt amount already used, restarts whenever a week
                        ' differs from the last processed week.
                        If Hrs.Semana <> CSemana Then
                            FestivoAcum = 0
                        End If

                        DescAcum = nO

                        Exc = 36

                        Dim TopeDobles As Integer = Exc

                        ' The first 36 actual hours of the week are doubles and the rest are
                        ' triples. Example: 40 hours give 36 doubles and 4 triples; 20 hours give
                        ' 20 doubles and 0 triples. The results are added onto the grouped values.
                        Hrs.HorasExtraDobles += IIf(Hrs.HorasExtraActuales >= TopeDobles, TopeDobles, Hrs.HorasExtraActuales)
                        Hrs.HorasExtraTriples += IIf(Hrs.HorasExtraActuales >= TopeDobles, Hrs.HorasExtraActuales - TopeDobles, 0)


                        If Not Suma.IsSemanaTrunca Then

                            ' Result layout: index 0 is the pay, 1 the exempt part, 2 the taxable
                            ' part and 3 the cumulative exempt amount, which is added into
                            ' FestivoAcum.
                            Dobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Hrs.HorasExtraDobles, 0, DescAcum, FestivoAcum, .Item("10").Exento_UMA)
                            .Item("10").Cap1 += Hrs.HorasExtraDobles
                            .Item("10").Total += Dobles(0)
                            FestivoAcum += Dobles(3)
                            Dim A As Double
                            A = Dobles(1)
                            ' When the exempt part reaches the remaining cap, only HX is exempt
                            ' and the cap closes for the rest of the week. Otherwise the full
                            ' exempt part counts, the taxable part goes to "PGR1" and the cap
                            ' shrinks. Example: HX 1000 with an exempt part of 300 adds 300 to
                            ' EX10 and leaves HX at 700.
                            If A >= HX Then

                                .Item("EX10").Total += HX
                                .Item("10").Exento += HX
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                HX = 0
                            Else
                                .Item("EX10").Total += Dobles(1)
                                .Item("PGR1").Total += Dobles(2)
                                .Item("10").Exento += Dobles(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                HX -= Dobles(1)


                                HX = IIf(HX <= 0, 0, HX)
                            End If


                            ' Triples carry no exemption: "11".Exento is set to 0, so Gravado
                            ' equals Total, and the pay is also added to "PGR1".
                            Triples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Hrs.HorasExtraTriples)  'TRIPLES Sin Apoyo!! 


                            .Item("11").Cap1 += Hrs.HorasExtraTriples
                            .Item("11").Total += Triples(0)
                            .Item("PGR1").Total += Triples(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            ' Holiday hours go to "17" and their exempt part to "EX17". While the
                            ' cap is still open and holiday hours were paid, the whole exempt part
                            ' Festivo(1) is taken even when it exceeds HX, and the cap then
                            ' closes.
                            Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Hrs.FestivoActual, 0, DescAcum, FestivoAcum, .Item("17").Exento_UMA)
                            .Item("17").Cap1 += Hrs.FestivoActual
                            .Item("17").Total += Festivo(0)
                            FestivoAcum += Festivo(3)

                            A = Festivo(1)

                            If A >= HX Or (HX > 0 And .Item("17").Total <> 0 And Hrs.FestivoActual > 0) Then
                                If HX > 0 Then
                                    .Item("EX17").Total += Festivo(1)
                                    .Item("17").Exento += Festivo(1)
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                    HX = 0
                                Else
                                    If .Item("17").Total <> 0 And A > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                        HX = 0

                                    End If
                                End If

                            ElseIf A <> 0 Then


                                .Item("EX17").Total += A
                                .Item("17").Exento += A
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                HX -= A
                                HX = IIf(HX <= 0, 0, HX)
                            Else


                                If .Item("17").Total <> 0 And A > 0 Then
                                    .Item("EX17").Total += 0
                                    .Item("17").Exento += 0
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                    HX = 0

                                End If
                            End If


                            ' Rest-day hours go to "18" and exemptions to "EX18", drawing on
                            ' whatever cap the doubles and holiday steps left.
                            Descanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Hrs.DescansoActuales, 0, DescAcum, FestivoAcum, .Item("18").Exento_UMA)


                            .Item("18").Cap1 += Hrs.DescansoActuales
                            .Item("18").Total += Descanso(0)
                            FestivoAcum += Descanso(3)
                            A = Descanso(3)

                            ' If the compared amount reaches the remaining cap, only HX is exempt
                            ' and the cap closes; if it is smaller, Descanso(1) is exempt and the
                            ' cap shrinks by it.
                            If A >= HX And HX > 0 Then
                                .Item("EX18").Total += HX
                                .Item("18").Exento += HX
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                HX = 0
                            ElseIf A > 0 And HX > 0 And A < HX Then
                                .Item("EX18").Total += Descanso(1)
                                .Item("18").Exento += Descanso(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                HX -= Descanso(1)
                                HX = IIf(HX <= 0, 0, HX)
                            Else
                                If .Item("18").Total <> 0 And A >= 0 Then
                                    .Item("EX18").Total += 0
                                    .Item("18").Exento += 0
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                    HX = 0
                                End If
                            End If


                            ' Fixed hours are priced into "10C", but their exemption is added to
                            ' "EX10", the same bucket used by doubles.
                            Fijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, Hrs.HorasExtra_fijas, 0, DescAcum, FestivoAcum, .Item("10C").Exento_UMA)
                            .Item("10C").Cap1 += Hrs.HorasExtra_fijas
                            .Item("10C").Total += Fijas(0)
                            FestivoAcum += Fijas(1)
                            A = Fijas(1)

                            If A >= HX And HX > 0 Then

                                .Item("EX10").Total += HX
                                .Item("10C").Exento += HX
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                HX = 0
                            ElseIf A > 0 And HX > 0 And A < HX Then

                                .Item("EX10").Total += Fijas(1)
                                .Item("10C").Exento += Fijas(1)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                HX -= Descanso(1)
                                HX = IIf(HX <= 0, 0, HX)
                            Else
                                If .Item("10C").Total <> 0 And A >= 0 Then
                                    .Item("EX10").Total += 0
                                    .Item("10C").Exento += 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                    HX = 0
                                End If
                            End If


                            CSemana = Hrs.Semana

                        End If
                    Next
                    ' After all weeks, the three exemption buckets are added into "EXEN". "EX17"
                    ' and "EX18" were not reset above, so any earlier amounts in them are included
                    ' too.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With

            End With

        Catch Err As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & Err.Message)
        End Try
    End Function


    ''' <summary>
    ''' The pay is SueldoDiario / 8 hours × 3 × Horas, all taxable at index 2; indexes 1 and 3 stay
    ''' 0. Example: SueldoDiario 400 and 4 hours give 50 × 3 × 4 = 600. Zero or negative hours give
    ''' an all-zero array. On an exception a message is shown and Nothing is returned.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc,
                                              Horas As Double) As Double()
        Dim TRS() As Double = New Double(3) {}

        Try
            With mTRABAJADOR

                If Horas > 0 Then

                    TRS(0) = .SueldoDiario / 8 * 3 * Horas

                    'Gravado
                    TRS(2) = TRS(0)
                    TRS(2) = TRS(0)
                End If
            End With

            Return TRS

        Catch Err As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & Err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Doubles pay is SueldoDiario / 8 × 2 × Horas, using the same category-based cap as the
    ''' caller. The caller passes its FestivoAcum as AcumEx, so index 3 returns the cumulative
    ''' exempt amount, never above HX. On an exception a message is shown and Nothing is returned.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              Horas As Double,
                                              MontoAnterior As Double,
                                              nExentos As Integer,
                                              AcumEx As Double, ExentoUMA As Boolean
                                              ) As Double()
        Dim TRS() As Double = New Double(4) {}
        Try
            With mTRABAJADOR
                Dim ExentoPorDia As Double

                If Horas > 0 Then

                    Dim UMA As Double
                    Dim HX As Double
                    Dim TopeMax As Double

                    UMA = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    TopeMax = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                    HX = UMA * TopeMax

                    TRS(0) = .SueldoDiario / 8 * 2 * Horas

                    ' At or below SalarioMinimoDf the whole pay is exempt and index 2 stays 0;
                    ' above it, half the pay is exempt up to HX and the rest is taxable.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        TRS(1) = TRS(0)
                        TRS(3) = TRS(0)
                    Else
                        If TRS(0) / 2 <= HX Then
                            TRS(1) = TRS(0) / 2

                            TRS(2) = TRS(0) / 2
                            TRS(3) = TRS(0) / 2
                        ElseIf TRS(0) / 2 > HX Then 'Se aplica sólo la mitad de las horas. 
                            TRS(1) = HX
                            TRS(2) = TRS(0) - HX 'Traspasa 1 hr excedente al PGR1
                            TRS(3) = HX

                        End If

                    End If

                    ' Example: a reference of 100 in a non-"Q" period gives HX 500. With pay 1000,
                    ' the exempt half is 500. With AcumEx 0 the total stays at 500, so index 3 =
                    ' 500. With AcumEx 200 the total would be 700 > 500, so index 1 becomes 300
                    ' and index 3 is capped at 500. Index 2 is not changed by this step.
                    If AcumEx + TRS(3) > HX Then
                        TRS(1) = HX - AcumEx
                        If TRS(1) < 0 Then TRS(1) = 0
                        TRS(3) = HX
                    Else
                        TRS(3) = AcumEx + TRS(3)
                    End If

                End If
            End With

            Return TRS
        Catch Err As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & Err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Differs from the doubles helper in three ways: the hourly rate divides by 7 instead of 8,
    ''' the cap is always the reference × 5 whatever the category, and AcumEx is not applied, so
    ''' index 3 holds only this call's exempt part. Example: SueldoDiario 350 and 2 hours give 50 ×
    ''' 2 × 2 = 200.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              Horas As Double,
                                              MontoAnterior As Double,
                                              nExentos As Integer,
                                              AcumEx As Double, ExentoUMA As Boolean
                                              ) As Double()
        Dim TRS() As Double = New Double(4) {}
        Try
            With mTRABAJADOR
                Dim ExentoPorDia As Double

                If Horas > 0 Then

                    Dim UMA, HX As Double
                    UMA = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    HX = UMA * 5
                    TRS(0) = .SueldoDiario / 7 * 2 * Horas

                    ' The split matches the doubles helper: the whole pay is exempt at or below
                    ' SalarioMinimoDf; otherwise half is exempt up to HX and the remainder is
                    ' taxable at index 2.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        TRS(1) = TRS(0)
                        TRS(3) = TRS(0)
                    Else
                        If TRS(0) / 2 <= HX Then
                            TRS(1) = TRS(0) / 2

                            TRS(2) = TRS(0) / 2
                            TRS(3) = TRS(0) / 2

                        ElseIf TRS(0) / 2 > HX Then 'Se aplica sólo la mitad de las horas. 
                            TRS(1) = HX
                            TRS(2) = TRS(0) - HX 'Traspasa 1 hr excedente al PGR1
                            TRS(3) = HX

                        End If

                    End If
                End If
            End With

            Return TRS
        Catch Err As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & Err.Message)
        End Try
    End Function
End Class
