' Computes payroll concepts by reading and writing entries of a concept collection keyed by code,
' such as "05", "10" or "PGR1". Each routine either takes a captured value (Capturado/Cap1) or
' derives an amount from the worker's daily salary and period data. It then splits the concept's
' Total into Exento and Gravado and adds to aggregate entries such as PGR1, PGR2 and EXEN. The
' overtime routine first merges overtime records by week. It then calls private helpers that
' return Double arrays (0 pay, 1 exempt part, 2 taxed part, 3 running weekly amount) and shares
' one weekly exemption allowance across doubles, holidays, rest days and fixed hours. Errors in
' every routine are caught and shown in a message box, and nothing is rethrown.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_CRYSTAL_COL
    Implements I_FORMULARIO


    ''' <summary>
    ''' Derives pending days (DPEND) and their pay (05). A captured DPEND day count takes priority,
    ''' then a captured 05 amount. Otherwise, for operation "N", the days are counted from an
    ''' admission or re-entry in the previous period up to the current period's start.
    ''' </summary>
    Public Function p_05_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, Operacion As String)
        Try
            With mCONCEPTos
                ' Both totals start at zero, so a branch that assigns nothing leaves the concepts
                ' at 0 rather than at a stale value.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                If .Item("DPEND").Capturado Then
                    ' A captured DPEND with Cap1 = 0 keeps both totals at 0 and does not fall
                    ' through to the 05 or computed branches.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1

                        ' 05 keeps the day count in Cap1 and the amount in Total, e.g. 3 days at a
                        ' daily salary of 400 gives Cap1 3 and Total 1200.
                        .Item("05").Cap1 = .Item("DPEND").Total

                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario


                    End If
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 <> 0 Then
                        ' A captured 05 is taken as an amount, not a day count, and DPEND stays 0.
                        .Item("05").Total = .Item("05").Cap1

                    End If
                Else


                    If Operacion.Trim = "N" Then
                        ' This path applies only when nothing was perceived in the previous period
                        ' and the last movement is "A" or "R". Because VB's And does not
                        ' short-circuit, every operand is evaluated.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then


                                ' The DayOfYear interval makes DateDiff count whole days. For
                                ' example, a movement on the 10th and a period starting on the
                                ' 16th give 6 days.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                ' A movement dated after the period start would give a negative
                                ' count, so it is floored at 0.
                                If .Item("DPEND").Total < 0 Then
                                    .Item("DPEND").Total = 0
                                End If
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If

                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                            ' With no recorded movement, the hire date is used instead, under the
                            ' same previous-period window test.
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

                ' Pending-day pay is treated as fully taxed.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 06 replaces Total with Cap1. Otherwise Total keeps whatever it held on entry.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTos
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If

                ' The whole amount is exempt and none of it is taxed.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Total comes from Cap1 when captured, or else is left as it was on entry. In both cases it is
    ''' added to PGR1 and treated as fully taxed.
    ''' </summary>
    Public Function p_07_CompensacionRET(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTos
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1

                End If

                ' PGR1 is only added to here and never reset, so every call adds the 07 total
                ' again.
                .Item("PGR1").Total += .Item("07").Total


                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same pattern as 07: the captured amount or the existing Total is added to PGR1 and counted
    ''' as fully taxed.
    ''' </summary>
    Public Function p_08_CompensacionEXT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTos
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
    ''' Computes 08A as the gap between 16 daily units and the amount already in item 31, unless a
    ''' value was captured. The result is added to PGR2.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTos
                .Item("08A").Total = 0
                ' The worker's kardex data is loaded before any calculation, even when the value
                ' is captured.
                mTRABAJADOR.LoadKardexBasico()
                Dim Ex As Double
                Dim MontoUMA As Double
                Dim Monto16UMA As Double
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' The base is the daily UMA when the concept's AplicaUma is "SI", and the
                    ' minimum wage otherwise. For example, a base of 100 gives 1600 for 16 units,
                    ' and with item 31 at 1200 the result is 400.
                    MontoUMA = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Monto16UMA = MontoUMA * 16
                    ' Item 31 must already be computed. While it is 0 the compensation stays
                    ' 0, and if it exceeds the 16-unit amount the result is floored at 0.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = Monto16UMA - .Item("31").Total
                        If .Item("08A").Total < 0 Then .Item("08A").Total = 0
                    End If
                End If
                ' PGR2 accumulates and is not reset here.
                .Item("PGR2").Total += .Item("08A").Total

                .Item("08A").Exento = 0
                ' The compensation is fully taxed.
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pays overtime in two passes. The first merges the records into one entry per week. The
    ''' second splits each week's hours into doubles and triples and applies a weekly exemption
    ''' allowance in a fixed order: doubles, holiday, rest day, then fixed hours. With no records it
    ''' exits without touching any concept.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTos
                        ' Only 10, EX10 and 11 are zeroed. Items 17, 18, 10C, EX17, EX18, PGR1 and
                        ' EXEN are added onto whatever they hold on entry.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0
                        Dim Hextrapp As CLS_TIEMPoEXTRA
                        Dim ITEMHTEMPO As CLS_TIEMPoEXTRA
                        Dim PagadoSemana As Double = 0 'Pagado esta semana
                        Dim ListaHrs As New CLS_TIEMPoEXTRA_COLLECTION
                        Dim cont As Integer = 0
                        Dim SDIEX As Double
                        Dim ValorAsemanaAnterior As Integer
                        ' Records merge only when consecutive records share a week number, so the
                        ' input is expected to be ordered by week.
                        For Each Hextrapp In mCONCEPTOSHrs
                            cont = cont + 1
                            If Hextrapp.Semana <> ValorAsemanaAnterior Then
                                ITEMHTEMPO = New CLS_TIEMPoEXTRA
                                ITEMHTEMPO.ClaveConcepto = Hextrapp.Semana.ToString
                            Else
                                ' For a repeated week, the entry already stored under that week
                                ' number is fetched and added onto.
                                ITEMHTEMPO = ListaHrs.Item(Hextrapp.Semana.ToString)
                            End If

                            ITEMHTEMPO.DescansoActuales += Hextrapp.DescansoActuales
                            ITEMHTEMPO.DescansoAnteriores += Hextrapp.DescansoAnteriores
                            ITEMHTEMPO.DescansoTotal += Hextrapp.DescansoTotal
                            ITEMHTEMPO.FestivoActual += Hextrapp.FestivoActual
                            ITEMHTEMPO.FestivoAnteriores += Hextrapp.FestivoAnteriores
                            ITEMHTEMPO.FestivoTotal += Hextrapp.FestivoTotal
                            ITEMHTEMPO.HorasExtraActuales += Hextrapp.HorasExtraActuales
                            ITEMHTEMPO.HorasExtraAnteriores += Hextrapp.HorasExtraAnteriores
                            ITEMHTEMPO.HorasExtraTotales += Hextrapp.HorasExtraTotales
                            ITEMHTEMPO.HorasExtra_fijas += Hextrapp.HorasExtra_fijas
                            ' The period key and week are taken from the latest record of the
                            ' group.
                            ITEMHTEMPO.ClavePeriodo = Hextrapp.ClavePeriodo
                            ITEMHTEMPO.Semana = Hextrapp.Semana
                            ListaHrs.Add(ITEMHTEMPO)
                            ValorAsemanaAnterior = Hextrapp.Semana

                        Next

                        ValorAsemanaAnterior = 0

                        Dim dhex As Double() 'Doble
                        Dim thex As Double() 'Triple
                        Dim fes As Double()   'Festivo
                        Dim sabd As Double() 'Descanso
                        Dim pgr As Double
                        Dim pgrant As Double 'Pago

                        Dim DobleTOTALACTUAL As Double
                        Dim Pagado As Double
                        Dim dpsemanasY As Double
                        Dim Exentos As Integer
                        Dim dhexEX As Double
                        Dim JMP As Integer
                        Dim FHPaga As Double
                        Dim ExentonuevoF As Double

                        Dim Monto1Uma As Double
                        Dim Monto2Uma As Double
                        Dim SDIextra As Double
                        Dim UMA As Double

                        ' The exemption unit is the daily UMA or the minimum wage, chosen by
                        ' concept 10's Exento_UMA flag.
                        UMA = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        For Each Hextrapp In ListaHrs
                            'Categoria
                            Dim SemanashrsP As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            ' AcumEX is declared inside the loop, so every weekly entry starts
                            ' with a fresh allowance. For example, a unit of 100 gives 500, or
                            ' 1000 when the category starts with "Q".
                            Dim AcumEX As Double = UMA * SemanashrsP
                            ' PagadoSemana restarts only when the week number differs from the
                            ' last week processed, which is set at the end of the block below.
                            If Hextrapp.Semana <> ValorAsemanaAnterior Then
                                PagadoSemana = 0
                            End If
                            ' pgrant receives the count of raw records from the first pass.
                            pgrant = cont
                            Dim DoblesPermitid As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            Dim ExentoF_Permit As Integer = DoblesPermitid
                            ' Actual hours up to the permitted amount are doubles, and the rest
                            ' are triples. With a "Q" category (18 permitted) and 20 actual hours,
                            ' this gives 18 doubles and 2 triples.
                            Hextrapp.HorasExtraDobles += IIf(Hextrapp.HorasExtraActuales >= ExentoF_Permit, ExentoF_Permit, Hextrapp.HorasExtraActuales)
                            Hextrapp.HorasExtraTriples += IIf(Hextrapp.HorasExtraActuales >= ExentoF_Permit, Hextrapp.HorasExtraActuales - ExentoF_Permit, 0)




                            If ITEMHTEMPO.IsSemanaTrunca = False Then
                                'DOBLES

                                dhex = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Hextrapp.HorasExtraDobles, 0, pgrant, PagadoSemana, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += Hextrapp.HorasExtraDobles
                                .Item("10").Total += dhex(0)
                                PagadoSemana += dhex(3)
                                dpsemanasY = dhex(1)

                                'EXENTO DOBLE
                                If dpsemanasY >= AcumEX Then
                                    .Item("EX10").Total += AcumEX
                                    .Item("10").Exento += AcumEX
                                    ' Gravado is recomputed as Total minus Exento after every
                                    ' addition, so it stays consistent as both accumulate across
                                    ' weeks.
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    AcumEX = 0
                                Else
                                    .Item("EX10").Total += dhex(1)
                                    .Item("PGR1").Total += dhex(2)
                                    .Item("10").Exento += dhex(1)

                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                    AcumEX = AcumEX - dhex(1)
                                    AcumEX = IIf(AcumEX <= 0, 0, AcumEX)
                                End If

                                ' Triples get no exemption. Their whole pay goes to concept 11's
                                ' taxed part and to PGR1.
                                thex = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Hextrapp.HorasExtraTriples)
                                .Item("11").Cap1 += Hextrapp.HorasExtraTriples
                                .Item("11").Total += thex(0)
                                .Item("PGR1").Total += thex(2)

                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                fes = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Hextrapp.FestivoActual, 0, pgrant, PagadoSemana, .Item("17").Exento_UMA)
                                .Item("17").Cap1 += Hextrapp.FestivoActual
                                .Item("17").Total += fes(0)
                                PagadoSemana += fes(3)
                                dpsemanasY = fes(1)
                                'FH
                                If (dpsemanasY >= AcumEX) Or (AcumEX > 0 And .Item("17").Total <> 0 And Hextrapp.FestivoActual > 0) Then
                                    If AcumEX > 0 Then
                                        ExentonuevoF = Math.Min(fes(1), AcumEX)
                                        .Item("EX17").Total += ExentonuevoF
                                        .Item("17").Exento += ExentonuevoF
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        AcumEX = AcumEX - ExentonuevoF
                                    Else
                                        If .Item("17").Total <> 0 And dpsemanasY > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            AcumEX = 0
                                        End If

                                    End If


                                Else
                                    ' When the exempt part is below the allowance, all of it is
                                    ' exempt, and the allowance is reduced and floored at 0.
                                    If (dpsemanasY <> 0) Then
                                        .Item("EX17").Total += dpsemanasY
                                        .Item("17").Exento += dpsemanasY
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        AcumEX = AcumEX - dpsemanasY
                                        AcumEX = IIf(AcumEX <= 0, 0, AcumEX)
                                    Else
                                        If .Item("17").Total <> 0 And dpsemanasY > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            AcumEX = 0
                                        End If

                                    End If

                                End If

                                'DESCANSO
                                sabd = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Hextrapp.DescansoActuales, 0, pgrant, PagadoSemana, .Item("18").Exento_UMA)
                                .Item("18").Cap1 += Hextrapp.DescansoActuales
                                .Item("18").Total += sabd(0)
                                PagadoSemana += sabd(3)
                                dpsemanasY = sabd(1)
                                If dpsemanasY >= AcumEX Then
                                    .Item("EX18").Total += AcumEX
                                    .Item("18").Exento += AcumEX
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    AcumEX = 0
                                Else
                                    .Item("EX18").Total += sabd(1)
                                    .Item("PGR1").Total += sabd(2)
                                    .Item("18").Exento += sabd(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                    AcumEX = AcumEX - sabd(1)
                                    AcumEX = IIf(AcumEX <= 0, 0, AcumEX)
                                End If
                                '\FIN EXENTOS F



                                'INICIO HORAS FIJAS
                                dhex = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, Hextrapp.HorasExtra_fijas, 0, pgrant, PagadoSemana, .Item("10C").Exento_UMA)
                                .Item("10C").Cap1 = .Item("10C").Cap1 + Hextrapp.HorasExtra_fijas
                                .Item("10C").Total = .Item("10C").Total + dhex(0)
                                PagadoSemana += dhex(1)
                                dpsemanasY = dhex(1)
                                ' If the allowance is already 0, or the exempt part is 0, the
                                ' else-chain grants no exemption for 10C and sets the allowance to
                                ' 0.
                                If (dpsemanasY >= AcumEX And AcumEX > 0) Then
                                    .Item("EX10").Total += AcumEX
                                    .Item("10C").Exento += AcumEX
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    AcumEX = 0
                                Else
                                    If dpsemanasY > 0 And AcumEX > 0 And dpsemanasY < AcumEX Then
                                        .Item("EX10").Total += dhex(1)
                                        .Item("10C").Exento += dhex(1)
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                        AcumEX = AcumEX - dhex(1)
                                        AcumEX = IIf(AcumEX <= 0, 0, AcumEX)
                                    Else
                                        If .Item("10C").Total <> 0 And dpsemanasY >= 0 Then
                                            .Item("EX10").Total += 0
                                            .Item("10C").Exento += 0
                                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                            AcumEX = 0
                                        End If
                                    End If
                                End If
                                '\FIN EXENTOS F

                                ValorAsemanaAnterior = Hextrapp.Semana
                            End If
                        Next

                        ' The exempt totals of doubles and fixed hours (EX10), holidays (EX17) and
                        ' rest days (EX18) are added to the overall exempt item EXEN.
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
    ''' Triple-time pay is the hourly rate (daily salary / 8) times 3 times the hours. For example,
    ''' a daily salary of 400 and 2 hours give 50 × 3 × 2 = 300.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()

        Dim Sd As Double
        Dim MontoUMA As Double
        Dim ParteExenta As Double
        Dim ParteGravada As Double
        Dim TOTALPERCEPCIONREAL As Double

        ' This array has four entries. Index 1 (exempt) and index 3 stay 0, and index 2 (taxed)
        ' equals the pay.
        Dim RESULTADO(3) As Double

        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    RESULTADO(0) = .SueldoDiario / 8 * 3 * (Horas)
                    RESULTADO(2) = RESULTADO(0)
                    RESULTADO(2) = RESULTADO(0)
                End If

                Return RESULTADO
            End With
        Catch ex As Exception
            ' On error, a message is shown and Nothing is returned. The caller's index into the
            ' result then raises, and the caller's own handler reports it.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
            Exit Function
        End Try

    End Function
    ''' <summary>
    ''' Double-time pay is the daily salary / 8 × 2 × hours. It is split into exempt and taxed
    ''' parts, and the exempt part is capped by a weekly amount of UMA × 5, or × 10 for "Q"
    ''' categories, given what was already counted (AcumEx).
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim Sd As Double
        Dim Monto1Uma As Double
        Dim Monto2Uma As Double
        Dim DatosUMAS As Double()
        Dim Factor As Double

        Dim ParteGravada As Double
        Dim TOTALPERCEPCIONREAL As Double


        ' Indexes 0 to 3 are filled: 0 pay, 1 exempt, 2 taxed, 3 running exempt amount. With no
        ' hours, all stay 0.
        Dim RESULTADO(4) As Double
        Dim SDIextra As Double
        Dim UMA As Double
        Try
            With mTRABAJADOR
                With mPERIODO

                    If Horas > 0 Then
                        UMA = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Factor = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        Monto2Uma = UMA * Factor
                        RESULTADO(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * (Horas)
                        ' At or below the minimum wage, the whole pay is exempt, and the taxed
                        ' part (index 2) stays 0.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            RESULTADO(1) = RESULTADO(0)
                            RESULTADO(3) = RESULTADO(0)
                        Else
                            ' Above it, half the pay is exempt up to the cap. For example, with a
                            ' cap of 500 and pay of 900, the exempt and taxed parts are both 450.
                            ' With pay of 1200, 500 is exempt and 700 taxed.
                            If RESULTADO(0) / 2 <= Monto2Uma Then
                                RESULTADO(1) = RESULTADO(0) / 2
                                RESULTADO(2) = RESULTADO(0) / 2
                                RESULTADO(3) = RESULTADO(0) / 2
                            Else
                                RESULTADO(1) = Monto2Uma
                                RESULTADO(2) = RESULTADO(0) - Monto2Uma
                                RESULTADO(3) = Monto2Uma
                            End If
                        End If
                        ' The exempt part is reduced so that it plus AcumEx does not pass the cap
                        ' (never below 0), and index 3 returns the capped running total.
                        If AcumEx + RESULTADO(3) > Monto2Uma Then
                            RESULTADO(1) = Monto2Uma - AcumEx
                            If RESULTADO(1) < 0 Then RESULTADO(1) = 0
                            RESULTADO(3) = Monto2Uma
                        Else
                            RESULTADO(3) = AcumEx + RESULTADO(3)
                        End If

                    End If

                    Return RESULTADO
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            Exit Function
        End Try

    End Function
    ''' <summary>
    ''' Fixed-hour pay uses the daily salary / 7 × 2 × hours. It is split like the doubles, but the
    ''' cap is always UMA × 5 and no running amount is applied.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim Sd As Double
        Dim Monto1Uma As Double
        Dim Monto2Uma As Double
        Dim DatosUMAS As Double()

        Dim ParteGravada As Double
        Dim TOTALPERCEPCIONREAL As Double


        Dim RESULTADO(4) As Double
        Dim UMA As Double
        Try
            With mTRABAJADOR
                With mPERIODO

                    If Horas > 0 Then
                        UMA = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Monto2Uma = UMA * 5

                        RESULTADO(0) = mTRABAJADOR.SueldoDiario / 7 * 2 * (Horas) 'HRS. EXTRAS.
                        ' At or below the minimum wage, the whole amount is exempt. Otherwise half
                        ' is exempt up to the cap. For example, with a cap of 500 and pay of 800,
                        ' the split is 400 exempt and 400 taxed.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            RESULTADO(1) = RESULTADO(0)
                            RESULTADO(3) = RESULTADO(0)
                        Else
                            If RESULTADO(0) / 2 <= Monto2Uma Then
                                RESULTADO(1) = RESULTADO(0) / 2
                                RESULTADO(2) = RESULTADO(0) / 2
                                RESULTADO(3) = RESULTADO(0) / 2

                            Else
                                RESULTADO(1) = Monto2Uma
                                RESULTADO(2) = RESULTADO(0) - Monto2Uma
                                RESULTADO(3) = Monto2Uma

                            End If
                        End If

                    End If

                    Return RESULTADO
                End With
            End With
        Catch ex As Exception
            ' On error, Nothing is returned after the message, and the caller's index into it then
            ' fails inside the caller's Try.
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
            Exit Function
        End Try

    End Function


End Class
