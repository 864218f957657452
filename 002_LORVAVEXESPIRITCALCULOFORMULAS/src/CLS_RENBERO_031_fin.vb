' Calculates the settlement run for one worker. Each method fills one concept in a shared
' CLS_COLLECTION_CONCEPTOS keyed by code, writing Total and, where it applies, the Exento/Gravado
' split. Many methods also add their taxable part to the running PGR1 total.
' ProcesarCalculoFiniquito drives the run: it counts days, then works out perceptions, totals,
' tax, deductions and provisions. Later methods read Totals written by earlier ones, so the call
' order matters. A hand-captured value (Capturado, Cap1 to Cap3) generally wins over the computed
' one, ceilings come from gPARAMS02, and each method catches its own errors and shows them in a
' MessageBox.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

Public Class CLS_RENBERO_031_fin
    Inherits CLS_RENBERO_031

    Dim OPERACION As String


    '10.-HORAS EXTRAS
    Public Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION
                                          ) As Integer

        ' Computes double time (10), triple time (11) and concepts 17 and 18, splitting each into
        ' exempt and taxable parts. Concepts 10, 17 and 18 share one exempt ceiling: 17 and 18
        ' first subtract the exempt amounts already granted (EX10, EX17) before taking their own
        ' share. That is why the blocks below must keep this order. The taxable part is added to
        ' PGR1.
        Dim dblExentoOrdinario As Double, UMA As Double
        Dim intMultiplo As Integer

        Try
            With mCONCEPTOS
                ' Clearing these first means an uncaptured 10 or 11 ends with a zero Total. It
                ' also means EX10 starts at zero for the shared-ceiling checks in the 17 and 18
                ' blocks.
                .Item("10").Total = 0  'X1=DOBLES
                .Item("11").Total = 0  'X2=TRIPLES
                .Item("EX10").Total = 0

                ' The multiplier comes from the hours captured for concept 10 and scales the
                ' ceiling in all three blocks below. Cap1 = 6 gives 1, and Cap1 of 9 or more gives
                ' 2. With a daily base of 100 the ceiling is then 500 or 1000 (base × 5 ×
                ' multiplier).
                intMultiplo = IIf(.Item("10").Cap1 < 9, 1, 2)

                'TIEMPO EXTRA DOBLE
                If .Item("10").Capturado = True Then
                    ' Cap1 holds hours and Cap2 a ready amount, and exactly one of them must be
                    ' non-zero. Hours are paid at SueldoDiario / 8 times 2: a daily wage of 400
                    ' and 6 hours give 400 / 8 × 2 × 6 = 600. If both or neither are non-zero,
                    ' Total stays at the 0 set above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then .Item("10").Total = .Item("10").Cap2

                    ' Exento_UMA chooses the daily base that scales the ceiling: UMA_Diario when
                    ' set, otherwise SalarioMinimoDf.
                    UMA = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                    dblExentoOrdinario = UMA * 5 * intMultiplo

                    ' A worker earning at most the minimum wage gets the whole amount exempt, and
                    ' nothing is added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Above the minimum wage only half the payment can be exempt, and only up
                        ' to the ceiling. Total 600 with a ceiling of 500: half is 300 ≤ 500, so
                        ' Exento is 300 and the other 300 goes to PGR1 and Gravado. Total 1200:
                        ' half is 600 > 500, so 500 is exempt and 700 taxable.
                        If .Item("10").Total / 2 <= dblExentoOrdinario Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total / 2)
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = dblExentoOrdinario
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total - dblExentoOrdinario)
                            .Item("10").Exento = dblExentoOrdinario
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If

                End If


                'TIEMPO EXTRA TRIPLE 
                If .Item("11").Capturado = True Then
                    ' Triple time has no exemption. Hours × SueldoDiario / 8 × 3 is fully taxable
                    ' and added to PGR1. Cap2 is not read for this concept.
                    .Item("11").Total = mTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If


                'EXTRA_7=100
                If .Item("17").Capturado = True Then
                    ' Here Cap1 counts days paid at twice the daily wage: 2 days at 400 give 1600.
                    ' Cap2 again supplies a ready amount.
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then .Item("17").Total = .Item("17").Cap2

                    UMA = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' The ceiling is rebuilt from this concept's own Exento_UMA flag but keeps the
                    ' multiplier taken from concept 10's hours.
                    dblExentoOrdinario = UMA * 5 * intMultiplo

                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Half of this payment competes with EX10 for the same ceiling. Ceiling
                        ' 500, EX10 300, Total 1600: 800 + 300 > 500, so the else branch exempts
                        ' only 500 − 300 = 200 and adds the remaining 1400 to PGR1.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= dblExentoOrdinario Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total / 2)
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = dblExentoOrdinario - .Item("EX10").Total
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = dblExentoOrdinario - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If

                End If

                'DOBLES DE DOMINGO
                If .Item("18").Capturado = True Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then .Item("18").Total = .Item("18").Cap2

                    UMA = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    dblExentoOrdinario = UMA * 5 * intMultiplo

                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' The room left here is the ceiling minus both EX10 and EX17. Ceiling
                        ' 1000, EX10 300, EX17 200: a Total of 800 fits (400 + 500 ≤ 1000) and
                        ' splits half and half. A Total of 1200 does not fit, so 500 is exempt and
                        ' 700 taxable.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= dblExentoOrdinario Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total / 2)
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = dblExentoOrdinario - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = dblExentoOrdinario - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If

            End With

        Catch ex As Exception
            ' An error stops the remaining blocks, and totals already written stay as they are.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    '19.-PRIMA DOMINICAL
    Public Function p_19_PRIMA_DOMINICAL_FIN_(
                                              mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                              ) As Integer
        Dim dblCIENPORCDOMINGO As Double

        ' Computes the Sunday premium (19) and its exemption. A non-zero Cap2 is used directly as
        ' the number of Sundays. Only when Cap2 is zero does Cap1 count the Sundays, and then the
        ' worker exclusions below apply. The exempt part is capped at one daily UMA or minimum
        ' wage per Sunday.
        Try
            With mCONCEPTOS
                ' Any one of the three conditions lets the calculation run, so a Cap1 or Cap2
                ' entered without the Capturado flag still counts.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                    If .Item("19").Cap2 <> 0 Then
                        ' Total = Sundays × daily wage × PrimaDominical. Example: 2 × 500 × 0.25 =
                        ' 250. The exempt limit is base × Sundays; with a base of 100 that is 200,
                        ' so EX19 is 200 and the 50 above it goes to PGR1 and Gravado.
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim UMA As Double = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If .Item("19").Total > (UMA * .Item("19").Cap2) Then
                            .Item("EX19").Total = UMA * .Item("19").Cap2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - ((UMA * .Item("19").Cap2)))
                            .Item("19").Exento = UMA * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    Else
                        If .Item("19").Cap1 <> 0 Then
                            ' InStr checks whether the trimmed code appears anywhere inside the
                            ' parameter string, so a code that is part of a longer listed code
                            ' also matches. Each exclusion clears Capturado and leaves at once,
                            ' without writing Total, EX19, Exento or Gravado.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then .Item("19").Capturado = False : Exit Function
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then .Item("19").Capturado = False : Exit Function
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then .Item("19").Capturado = False : Exit Function
                            ' A worker whose first or second rest day is Sunday gets no premium on
                            ' this path.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : Exit Function

                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim UMA As Double = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (UMA * .Item("19").Cap1) Then
                                .Item("EX19").Total = UMA * .Item("19").Cap1
                                .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (UMA * .Item("19").Cap1))
                                .Item("19").Exento = UMA * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function

    '20A=.-VACACIONES PROPORCIONAL
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc,
                                                   mPERIODO As CLS_PERIODO,
                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   mFINIQUITO As CLS_FINIQUITO
                                                  ) As Integer

        Dim k As Double, intdats As Integer
        Dim datFI As Date, valdob As Double, limd As Double
        Dim dblVacaciones As Double, dblACTUVacaciones As Double

        ' Computes proportional vacation pay (20A) and passes its day count on to DVAC and to the
        ' vacation premium (21). A captured value is paid as given. Otherwise, settlement type F09
        ' looks up days by years of service in a factor table, and every other type prorates the
        ' yearly entitlement over the days since the last anniversary.
        With mCONCEPTOS
            Try
                If .Item("20A").Capturado = True Then
                    If .Item("20A").Cap1 <> 0 Then
                        ' Cap1 is days at the daily wage and Cap2 a ready amount. The captured
                        ' payment is fully taxable and added to PGR1.
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else
                    ' inicio proporcional finiquitos
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                        ' Concept 21 is cleared so that the block at the end seeds it with the
                        ' days worked out here.
                        .Item("21").Cap1 = 0
                        .Item("21").Capturado = False
                        'periodo de vacaciones que le corresponde.
                        dblVacaciones = 0 : dblACTUVacaciones = 0
                        ' datFI starts as the date fnUltimoAniversario returns. If the leave date
                        ' falls before it, the anniversary one year earlier is used, so the span
                        ' never starts after FechaBaja.
                        datFI = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                        If mFINIQUITO.FechaBaja < datFI Then
                            datFI = DateAdd(DateInterval.Year, -1, datFI)
                        End If


                        ' The +1 counts both ends of the span: an anniversary of 1 March and a
                        ' leave date of 31 March give 31 days.
                        intdats = DateDiff(DateInterval.Day, datFI, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday) + 1


                        'valor diario del periodo de vacaciones
                        valdob = (mTRABAJADOR.PrestacionVacaciones / 365)

                        'dias de vacaciones que le corresponden
                        k = dblVacaciones
                        ' k is the vacation days earned in the span, at PrestacionVacaciones / 365
                        ' per day. An entitlement of 12 days over 146 elapsed days gives k = 12 /
                        ' 365 × 146 = 4.8 days, which pays 1440 at a daily wage of 300.
                        k = k + (valdob * intdats)

                        limd = (k) * mTRABAJADOR.SueldoDiario


                        dblVacaciones = ((limd + .Item("20A").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100))
                        .Item("20A").Cap1 = k
                        .Item("20A").Total = limd

                        ' The proportional amount is fully taxable and goes to PGR1.
                        .Item("PGR1").Total = .Item("PGR1").Total + limd
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        .Item("21").Cap1 = 0
                        .Item("21").Capturado = False
                        ' Years of service are the inclusive days between hire and leave,
                        ' integer-divided by 365 and never below 1. Anyone with less than a full
                        ' year is looked up as year 1.
                        Dim intaños As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday) + 1
                        ' Integer division drops the fraction before Truncate runs. So 547
                        ' days and 548 days both give 1 year.
                        intaños = intaños \ 365
                        intaños = Convert.ToInt32(Decimal.Truncate(intaños))
                        intaños = IIf(intaños <= 0, 1, intaños)
                        dblACTUVacaciones = 0
                        ' The first row returned for the company and years of service supplies
                        ' VACACIONES_DIF, the days to pay. The value is 0 when that column is null
                        ' or no table comes back. This branch does not add its amount to PGR1.
                        Dim tmpFAC As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", intaños)
                        If tmpFAC IsNot Nothing Then
                            Dim regFAC As DataRow = tmpFAC.Rows(0)

                            dblACTUVacaciones = IIf(Not IsDBNull(regFAC("VACACIONES_DIF")), regFAC("VACACIONES_DIF"), 0)
                        End If
                        .Item("20A").Cap1 = dblACTUVacaciones
                        .Item("20A").Total = dblACTUVacaciones * mTRABAJADOR.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                    ' fin proporcional fin
                End If
                ' Whichever path ran, DVAC receives 20A.Cap1 as the vacation days;
                ' p_45A_ComplementoVales_FIN_ later adds DVAC into its day count.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1
                ' When 21 has no captured days and no Cap3, it receives the 20A day count and is
                ' flagged as captured. p_21_PRIMA_VACACIONAL_FIN_ then takes its captured branch
                ' with these days. Both uncaptured branches above clear 21 first, so seeding
                ' always happens there unless Cap3 is set. On the captured 20A path, a 21 captured
                ' by hand is left alone.
                If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then  'Dias de Vac a liquidar
                    If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then  'Dias de Vac a liquidar
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
            End Try
        End With
    End Function

    '20B = LIQUIDACION DE SALDO DE VACACIONES 
    Public Function p_20B_LiqSaldoVacaciones(
                                                   mTRABAJADOR As CLS_TRABAJADORc,
                                                   mPERIODO As CLS_PERIODO,
                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   mFINIQUITO As CLS_FINIQUITO
                                                  )


        ' Pays the outstanding vacation balance (20B) at the daily wage, fully taxable. The day
        ' count is Cap1 when captured. Otherwise, when the settlement has PagaVac = "SI", it comes
        ' from the worker's row in gdtVACACIONESSALDOS; in any other case it is 0. SALDO,
        ' PRESTACION and DURACION from that row are kept in Cap1 to Cap3.
        Dim QEST As Integer = 0
        Dim QPRE As Integer = 0
        Dim QDUR As Integer = 0
        Dim arrAuxiliar() As DataRow

        Try

            With mCONCEPTOS

                If .Item("20B").Capturado Then
                    QEST = .Item("20B").Cap1
                Else
                    If mFINIQUITO.PagaVac = "SI" Then
                        ' Apostrophes in the key are doubled so the value stays one literal inside
                        ' the DataTable.Select filter. Only the first matching row is read.
                        arrAuxiliar = MOD_TABLAS.gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")

                        If arrAuxiliar.Length > 0 Then
                            QEST = arrAuxiliar(0)("SALDO")
                            QPRE = arrAuxiliar(0)("PRESTACION")
                            QDUR = arrAuxiliar(0)("DURACION")

                            .Item("20B").Cap1 = QEST
                            .Item("20B").Cap2 = QPRE
                            .Item("20B").Cap3 = QDUR

                        End If
                    End If
                End If

                ' These assignments run on every path. On the captured path they reset Cap2 and
                ' Cap3 to 0, leaving only Cap1; with no balance row all three end at 0.
                .Item("20B").Cap1 = QEST
                .Item("20B").Cap2 = QPRE
                .Item("20B").Cap3 = QDUR

                ' Example: 6 days at a daily wage of 350 give 2100, all taxable. This method does
                ' not add the amount to PGR1.
                .Item("20B").Total = QEST * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try

        ' With no declared return type the function returns Object, and it returns Nothing on
        ' every path.
        Return Nothing
    End Function

    '21=PRIMA VACACIONAL
    Public Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                               mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Integer
        ' Chooses how the vacation premium is computed. A captured 21, including one seeded by
        ' p_20A_VacacionesProporcion, or a non-zero Cap3 goes to the captured routine; anything
        ' else goes to the proportional one.
        Try
            With mCONCEPTOS
                If .Item("21").Capturado = True Or .Item("21").Cap3 <> 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    '30 = AGUINALDO
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             mFINIQUITO As CLS_FINIQUITO) As Integer
        Dim datINI As Date, intDias As Integer = 0
        Dim valdob As Double, diasAgui As Integer
        Dim dblAguinaldo As Double
        Dim dataTable As DataTable
        Dim dataRows() As DataRow
        Dim strSelect As String, lngrows As Integer

        ' Computes the year-end bonus (30) for the settlement and its exempt part. A captured Cap1
        ' or Cap2 is taken as an amount, not as days. Otherwise F09 settlements use days from the
        ' factor table, and all others prorate the yearly entitlement over this year's days less
        ' certain absences. The exemption is 30 daily UMA or minimum wages, less what was already
        ' exempted this year.
        Try
            With mCONCEPTOS
                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    '*******inicio proporcional finiquito***************
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' The start is January 1 of the year of FechaBaja. A day-first or
                        ' month-first reading gives the same date.
                        datINI = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)

                        ' The count starts on 1 January unless the worker was hired later in the
                        ' same year.
                        If mFINIQUITO.FechaIngreso >= datINI Then datINI = mFINIQUITO.FechaIngreso

                        dataTable = mTRABAJADOR.GetAusentismos()
                        If dataTable IsNot Nothing Then
                            ' DataTable.Select expects #MM/dd/yyyy# date literals. Absence rows of
                            ' types F, P, X and S inside the span are counted, and each row takes
                            ' one day off the span.
                            strSelect = "(fecha_ausentismo>=#" & Format(datINI, "MM/dd/yyyy") & "#) AND " +
                                        "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " +
                                        "(tipo_ausentismo IN ('F','P','X','S'))"
                            dataRows = dataTable.Select(strSelect)
                            lngrows = dataRows.Length
                        End If

                        ' If no absence table is returned, lngrows stays 0 and the full span
                        ' counts. A leave on 14 March in a non-leap year gives 31 + 28 + 14 = 73
                        ' days; with 3 absence rows, 70 remain.
                        intDias = DateDiff(DateInterval.Day, datINI, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday) + 1
                        intDias = intDias - lngrows 'almacena los días efectivamente laborados.

                        ' valdob is bonus days per calendar day. With an entitlement of 15 and 73
                        ' days counted, Cap1 = 15 / 365 × 73 = 3 days, and at a daily wage of 300
                        ' the bonus is 900.
                        valdob = (mTRABAJADOR.PrestacionAguinaldo / 365)

                        diasAgui = intDias
                        dblAguinaldo = valdob * diasAgui * mTRABAJADOR.SueldoDiario


                        .Item("30").Cap1 = valdob * diasAgui
                        .Item("30").Total = dblAguinaldo
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        ' Uses the same years-of-service rule as 20A: inclusive days
                        ' integer-divided by 365, at least 1. AGUINALDO_DIF in the first row of
                        ' the factor table gives the days, or 0 when it is null or absent.
                        Dim intanos As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday) + 1
                        intanos = intanos \ 365
                        intanos = Convert.ToInt32(Decimal.Truncate(intanos))
                        intanos = IIf(intanos <= 0, 1, intanos)
                        Dim diasAguinaldo As Integer = 0
                        Dim tmpFAC As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", intanos)
                        If tmpFAC IsNot Nothing Then
                            Dim regFAC As DataRow = tmpFAC.Rows(0)

                            diasAguinaldo = IIf(Not IsDBNull(regFAC("AGUINALDO_DIF")), regFAC("AGUINALDO_DIF"), 0)
                        End If
                        .Item("30").Cap1 = diasAguinaldo
                        .Item("30").Total = diasAguinaldo * mTRABAJADOR.SueldoDiario
                    End If
                    '*******fin proporcional finiquito*****************

                End If

                ' The exempt ceiling is 30 daily bases minus the EX30 already accumulated this
                ' year in mANUALES, floored at 0. A base of 100 gives 3000; with 2500 already
                ' exempt, 500 remains. A bonus of 900 then splits into 500 exempt and 400 taxable.
                dblAguinaldo = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                dblAguinaldo = dblAguinaldo - mANUALES.Item("EX30").AcumuladoAnual
                dblAguinaldo = IIf(dblAguinaldo < 0, 0, dblAguinaldo)

                If .Item("30").Total > dblAguinaldo And dblAguinaldo > 0 Then
                    .Item("EX30").Total = dblAguinaldo
                    .Item("30").Exento = dblAguinaldo
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= dblAguinaldo And dblAguinaldo > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf dblAguinaldo = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    '32 =INDEMNIZACION
    Public Function p_32_Indemnizacion(
                                        mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mFINIQUITO As CLS_FINIQUITO
                                        ) As Integer

        ' Computes the severance concept (32). A capture is used unless the settlement type is
        ' F05: Cap1 is days at the daily wage, and Cap2 or Cap3 a ready amount. Otherwise the
        ' amount comes from the first non-zero of AntiguedadMonto, IndemnizacionMeses,
        ' IndeminizacionDias and AntiguedadDias. Exento and Gravado are not set here;
        ' c_EXENTOS_INDEMNIZACION_ runs later.
        Try
            With mCONCEPTOS.Item("32")
                ' A captured 32 on an F05 settlement goes to the F05 branch below, not to the
                ' captured values.
                If .Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    'F03 EnfGral
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        'antiguedad F03
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Cap1 records the equivalent days: an amount of 12000 at a daily wage
                            ' of 400 is 30 days. Months count as 30 days each, so 3 months at 400
                            ' pay 90 × 400 = 36000. If all four sources are zero, Cap1 and Total
                            ' keep their earlier values.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        ' For F05 the daily rate is this concept's own Cap3 rather than
                        ' SueldoDiario. For example, 3 months with Cap3 = 500 pay 90 × 500 =
                        ' 45000.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * .Cap3
                        End If

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try

    End Function

    '32a = INDEMNIZANCION INCAPACIDAD PERMANENTE
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(
                                                        mTRABAJADOR As CLS_TRABAJADORc,
                                                        mPERIODO As CLS_PERIODO,
                                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mFINIQUITO As CLS_FINIQUITO
                                                    )
        Dim dblUMA As Double
        Dim dblAntiguedad As Double

        ' Computes concept 32A, which is always fully taxable. When captured, Cap1 sets the years
        ' and Cap2 the amount; otherwise years come from AntiguedadDias. For F03 settlements, or
        ' workers whose Antiguedad is 15 or more, Cap1 and Total are recomputed from those years.
        ' That recomputation replaces a captured Total too.
        Try
            With mCONCEPTOS
                dblUMA = IIf((mCONCEPTOS.Item("32A").AplicaUma = "SI"), gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If .Item("32A").Capturado Then
                    dblAntiguedad = .Item("32A").Cap1
                    .Item("32A").Total = .Item("32A").Cap2
                Else

                    ' Years are rounded up only when the fraction is 0.49 or more. 1800 days is
                    ' 4.93 years and becomes 5. 1600 days is 4.38 and stays 4.38 rather than being
                    ' cut to 4.
                    dblAntiguedad = mFINIQUITO.AntiguedadDias
                    dblAntiguedad /= 365
                    If dblAntiguedad - CDec(Decimal.Truncate(dblAntiguedad)) >= 0.49 Then
                        dblAntiguedad = Decimal.Truncate(dblAntiguedad) + 1
                    Else
                        dblAntiguedad = mFINIQUITO.AntiguedadDias / 365
                    End If
                End If

                If dblAntiguedad > 0 Then

                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        ' Cap1 = years × (worker Antiguedad × 365), and Total = Cap1 × daily wage.
                        ' If both conditions hold, the second block writes the same values again.
                        mCONCEPTOS.Item("32A").Cap1 = dblAntiguedad * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        mCONCEPTOS.Item("32A").Cap1 = dblAntiguedad * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If

                End If
                ' Exento is set to 0 here, so whatever Total ends up as is fully taxable.
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    '32B = Gratificacion de retiro
    Public Function p_32B_GRATIF_RETIRO_FIN_(
                                                   mTRABAJADOR As CLS_TRABAJADORc,
                                                   mPERIODO As CLS_PERIODO,
                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                  )
        ' Only a captured value is used: Total = Cap1. An uncaptured 32B keeps whatever Total it
        ' already had, and no exempt split is made here.
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try


    End Function

    '33=PRIMA DE ANTIGUEDAD
    Public Function p_33_PRIMA_ANTIGUEDAD_(
                                            mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mFINIQUITO As CLS_FINIQUITO
                                        ) As Integer
        Dim dblUMA As Double

        Dim dblAntiguedad As Double

        Try

            ' Computes the seniority premium (33) on a daily base capped at twice the UMA or
            ' minimum wage, as AplicaUma selects. With a UMA of 100 the cap is 200: a daily wage
            ' of 600 is paid on 200, while a wage of 150 is paid on 150.
            dblUMA = IIf((mCONCEPTOS.Item("33").AplicaUma = "SI"), gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS
                If .Item("33").Capturado Then
                    If .Item("33").Cap1 <> 0 Then
                        ' When captured, Cap1 is days at the capped base and Cap2 a ready amount;
                        ' with neither set the total is 0.
                        If mTRABAJADOR.SueldoDiario > (dblUMA * 2) Then
                            .Item("33").Total = .Item("33").Cap1 * (dblUMA * 2)
                        Else
                            .Item("33").Total = .Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Item("33").Cap2 <> 0 Then
                        .Item("33").Total = .Item("33").Cap2
                    Else
                        .Item("33").Total = 0
                    End If
                Else
                    ' Uncaptured, the premium is computed for F03 settlements and for workers with
                    ' Antiguedad of 15 or more. The two blocks are identical, so when both apply
                    ' the second writes the same result again. Otherwise Total keeps its earlier
                    ' value.
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        dblAntiguedad = mFINIQUITO.Antiguedad
                        ' Years round up at a fraction of 0.49 or more, so 7.5 becomes 8 and 7.4
                        ' becomes 7. Total = capped base × PrimaAntiguedad × years, e.g. 200 × 12
                        ' × 8 = 19200, and Cap1 records PrimaAntiguedad.
                        If dblAntiguedad - CDec(Decimal.Truncate(dblAntiguedad)) >= 0.49 Then
                            dblAntiguedad = Decimal.Truncate(dblAntiguedad) + 1
                        Else
                            dblAntiguedad = Decimal.Truncate(dblAntiguedad)
                        End If
                        If mTRABAJADOR.SueldoDiario > (dblUMA * 2) Then
                            mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS.Item("33").Total = (dblUMA * 2) * mFINIQUITO.PrimaAntiguedad * dblAntiguedad
                        Else
                            mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * dblAntiguedad
                        End If
                    End If
                    ' The condition reads the worker's Antiguedad, but the years multiplied come
                    ' from the settlement record's Antiguedad.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        dblAntiguedad = mFINIQUITO.Antiguedad
                        If dblAntiguedad - CDec(Decimal.Truncate(dblAntiguedad)) >= 0.49 Then
                            dblAntiguedad = Decimal.Truncate(dblAntiguedad) + 1
                        Else
                            dblAntiguedad = Decimal.Truncate(dblAntiguedad)
                        End If
                        If mTRABAJADOR.SueldoDiario > (dblUMA * 2) Then
                            mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS.Item("33").Total = (dblUMA * 2) * mFINIQUITO.PrimaAntiguedad * dblAntiguedad
                        Else
                            mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * dblAntiguedad
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function
    '40B = PREMIO PUNTUALIDAD 
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                                        mPERIODO As CLS_PERIODO,
                                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                        mSALDOS As CLS_SALDOS_COLLECTION,
                                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                                        ) As Integer
        Try
            With mCONCEPTOS
                ' Only a captured 40B gets a new Total (Cap1). The existing Total is added to PGR1
                ' and marked fully taxable in every case, so an amount left by earlier steps is
                ' counted too.
                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function
    '41A PREMIO ASISTENCIA
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                                      mPERIODO As CLS_PERIODO,
                                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                      mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                      mSALDOS As CLS_SALDOS_COLLECTION,
                                                      mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                                      ) As Integer
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado = True Then
                    'Se agrega para que sea considerado el capturado del concepto 
                    If .Item("41A").Cap2 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If

                    ' 53E receives a copy of the captured amount. The Total is added to PGR1
                    ' whether captured or not.
                    .Item("53E").Total = .Item("41A").Total
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function
    '41C PREMIO ASISTENCIA CECO CONTABLE
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                                        mPERIODO As CLS_PERIODO,
                                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                        mSALDOS As CLS_SALDOS_COLLECTION,
                                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                                        ) As Integer
        Try
            With mCONCEPTOS
                If .Item("41C").Capturado = True Then
                    ' Cap1 is days at the daily wage. The amount is also written into 40B with no
                    ' exemption. p_40B_PREMIO_PUNTUALIDAD_A_FIN_ runs before this in
                    ' ProcesarCalculoFiniquito, so this copy is not added to PGR1 by that method.
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    'sera usado para validar si paga o no premio puntualidad
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function
    '44
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc,
                                                          mPERIODO As CLS_PERIODO,
                                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          mSALDOS As CLS_SALDOS_COLLECTION
                                                         ) As Integer
        Try
            ' Pays out the worker's savings-fund balance (44) as fully exempt. When captured, the
            ' first non-zero of Cap1, Cap2 and Cap3 is used. Otherwise it is the balance of saldo
            ' 54 plus this run's concept 42. EX44 is overwritten here and
            ' p_44A_LiquidacionFondoAhorroEmpresa adds to it, so 44 must be computed first.
            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento

                Else
                    ' If saldo 54 is absent, Total and Exento keep their prior values before 42 is
                    ' added. A balance of 5000 plus a contribution of 200 gives 5200, all exempt.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If

                    .Total = .Total + mCONCEPTOS.Item("42").Total
                    .Exento = .Exento + mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    '44A 
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc,
                                                          mPERIODO As CLS_PERIODO,
                                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          mSALDOS As CLS_SALDOS_COLLECTION
                                                         ) As Integer
        Try
            ' Applies the same rules to the company side, reading saldo 54A. Its exempt amount is
            ' added onto EX44 instead of replacing it.
            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("EX44").Total + .Exento
                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If

                    .Total = .Total + mCONCEPTOS.Item("42").Total
                    .Exento = .Exento + mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("EX44").Total + .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    '45 = VALES DESPENSA
    Public Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION,
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                           ) As Integer
        Try
            Dim vlr As Double, Q As Double, exe As Double, dblUMA As Double
            Dim qPago As Double

            ' Computes the grocery vouchers (45) and copies the amount into 49 along with its
            ' exempt part. The exempt limit is one daily UMA or minimum wage per day paid.
            With mPERIODO
                With mTRABAJADOR
                    Dim diasVigenciaAnterior As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(.Clave.Trim(), mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                    Dim diasVigenciaActual As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(.Clave.Trim(), mPERIODO.Ejercicio, mPERIODO.MesAcumula)

                    diasVigenciaAnterior = diasVigenciaAnterior + diasVigenciaActual

                    ' Days paid come from DNOM when it is non-zero, from DVIG only when DNOM is
                    ' zero, and are 0 when both are zero. SEPD and DPEND days are then added. The
                    ' Double totals are rounded to whole numbers when assigned to this Integer.
                    Dim diasPagoVales As Integer = 0

                    'Dias pagados
                    If mCONCEPTOS.Item("DVIG").Total <> 0 And mCONCEPTOS.Item("DNOM").Total = 0 Then
                        diasPagoVales = mCONCEPTOS.Item("DVIG").Total
                    ElseIf mCONCEPTOS.Item("DVIG").Total = 0 And mCONCEPTOS.Item("DNOM").Total <> 0 Then
                        diasPagoVales = mCONCEPTOS.Item("DNOM").Total
                    ElseIf mCONCEPTOS.Item("DVIG").Total <> 0 And mCONCEPTOS.Item("DNOM").Total <> 0 Then
                        diasPagoVales = mCONCEPTOS.Item("DNOM").Total
                    End If
                    diasPagoVales = diasPagoVales + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total

                    dblUMA = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' vlr / 30 is the daily base again, so Q = base × days: 15 days at a base of
                    ' 100 give 1500.
                    vlr = dblUMA * 30
                    Q = (vlr / 30) * diasPagoVales

                    exe = 0
                    mCONCEPTOS.Item("45").Total = exe

                    ' A captured Cap1 is treated as fully exempt, with no check against Q.
                    If mCONCEPTOS.Item("45").Capturado = True Then
                        exe = mCONCEPTOS.Item("45").Cap1
                        mCONCEPTOS.Item("45").Total = exe
                        mCONCEPTOS.Item("49").Total = mCONCEPTOS.Item("45").Total
                        mCONCEPTOS.Item("EX49").Total = exe
                        mCONCEPTOS.Item("49").Exento = exe
                        mCONCEPTOS.Item("49").Gravado = mCONCEPTOS.Item("49").Total - mCONCEPTOS.Item("49").Exento
                    Else
                        ' The voucher rate is ValesDespensaSp when the worker type starts with S,
                        ' otherwise ValesDespensaCp. Amount = daily wage × days × rate, e.g. 300 ×
                        ' 15 × 0.1 = 450; that is under a Q of 1500, so 49 is 450 exempt and 0
                        ' taxable. At an amount of 2000, 1500 would be exempt and 500 taxable.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            qPago = gPARAMS02.ValesDespensaSp
                        Else
                            qPago = gPARAMS02.ValesDespensaCp
                        End If

                        exe = mTRABAJADOR.SueldoDiario * diasPagoVales * qPago
                        mCONCEPTOS.Item("45").Total = exe

                        Dim dblmxNE As Double = IIf(mCONCEPTOS.Item("45").Total <= Q, mCONCEPTOS.Item("45").Total, Q)
                        mCONCEPTOS.Item("49").Total = mCONCEPTOS.Item("45").Total
                        mCONCEPTOS.Item("EX49").Total = dblmxNE
                        mCONCEPTOS.Item("49").Exento = dblmxNE
                        mCONCEPTOS.Item("49").Gravado = mCONCEPTOS.Item("49").Total - mCONCEPTOS.Item("49").Exento
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '45A COMPLEMENTO DE VALES EFECTIVO 
    Public Function p_45A_ComplementoVales_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                                  mPERIODO As CLS_PERIODO,
                                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                  mSALDOS As CLS_SALDOS_COLLECTION,
                                                  mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer
        Try

            With mCONCEPTOS
                ' Computes the cash voucher complement (45A), which is fully taxable and added to
                ' PGR1. Only a captured concept is paid. Cap2 is taken as a ready amount. For
                ' company 003, Cap1 is prorated instead, capped at 30 daily bases rounded to whole
                ' units. For other companies with only Cap1 set, the total stays 0.
                .Item("45A").Total = 0
                Dim lngDiasMes As Double

                mTRABAJADOR.LoadKardexBasico()

                lngDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim nvaMxNEDias As Double, dblDiasMes As Double, dblMxNE As Double

                ' The proration days are worked, vacation, seventh-day and pending days, minus
                ' absences, plus DIASO days, all taken from this run's totals.
                nvaMxNEDias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                nvaMxNEDias = nvaMxNEDias - .Item("DAUS").Total
                nvaMxNEDias = nvaMxNEDias + .Item("DIASO").Total

                dblDiasMes = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                dblDiasMes = dblDiasMes - mANUALES.Item("DAUS").AcumuladoMensual
                dblDiasMes = dblDiasMes + mANUALES.Item("DIASO").AcumuladoMensual

                dblMxNE = nvaMxNEDias + dblDiasMes

                Dim dblUMA As Double = IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim dblMXPagoTotal As Double = dblUMA * 30
                dblMXPagoTotal = Math.Round(dblMXPagoTotal, 0)

                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Category C prorates over a 30-day month; the others use the real length
                        ' of the month of FechaInicial. With Cap1 = 900 and 15 days, that is 900 /
                        ' 30 × 15 = 450, or 900 / 31 × 15 ≈ 435.48 in a 31-day month. Both stay
                        ' below a cap of 3000 at a base of 100.
                        If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                .Item("45A").Total = (.Item("45A").Cap1 / 30) * nvaMxNEDias
                            Else
                                .Item("45A").Total = (.Item("45A").Cap1 / lngDiasMes) * nvaMxNEDias
                            End If
                        End If
                        If .Item("45A").Total > dblMXPagoTotal Then .Item("45A").Total = dblMXPagoTotal
                    End If
                End If


                .Item("PGR1").Total = .Item("PGR1").Total + .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function


    ' 49Y Liquidacion de caja de ahorro
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION
                                           ) As Integer
        Try

            With mCONCEPTOS
                ' Settles the savings box (49Y). A captured concept takes its first non-zero Cap;
                ' otherwise Total is the balance of saldo 64 when that balance exists. No exempt
                ' split or PGR1 entry is made here.
                Dim selCAJA As CLS_CONCEPTO = .Item("49Y")
                Dim selCollCAJA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If selCAJA.Capturado Then
                    If selCAJA.Cap1 <> 0 Then
                        selCAJA.Total = selCAJA.Cap1
                    ElseIf selCAJA.Cap2 <> 0 Then
                        selCAJA.Total = selCAJA.Cap2
                    ElseIf selCAJA.Cap3 <> 0 Then
                        selCAJA.Total = selCAJA.Cap3
                    Else
                        selCAJA.Total = 0
                    End If
                Else
                    If mSALDOS.Item("64") IsNot Nothing Then
                        selCAJA.Total = mSALDOS.Item("64").Saldo
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function


    ' 49Z Liquidacion de intereses en caja
    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION
                                           ) As Integer
        Try

            With mCONCEPTOS
                Dim selCAJA As CLS_CONCEPTO = .Item("49Z")
                Dim selCollCAJA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                ' Interest on the savings box (49Z) is paid only when captured, using the first
                ' non-zero Cap. Without a capture, Total is left as it was.
                If selCAJA.Capturado Then
                    If selCAJA.Cap1 <> 0 Then
                        selCAJA.Total = selCAJA.Cap1
                    ElseIf selCAJA.Cap2 <> 0 Then
                        selCAJA.Total = selCAJA.Cap2
                    ElseIf selCAJA.Cap3 <> 0 Then
                        selCAJA.Total = selCAJA.Cap3
                    Else
                        selCAJA.Total = 0
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try

    End Function


    '51=ISPT MENSUAL CORRECCION
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                                              mPERIODO As CLS_PERIODO,
                                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                              mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                              AplicaPagoSubs As Boolean) As Object
        Try
            ' Settlement income tax is done entirely by CalculaISRFiniquitoIncisoC.
            ' ProcesarCalculoFiniquito supplies AplicaPagoSubs from the settlement record.
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    '53=VALES DE DESPENSA
    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                            ) As Integer
        Try
            With mCONCEPTOS
                ' The voucher deduction mirrors perception 45: a captured Cap1, otherwise 45's
                ' Total with negatives floored at 0. p_45_ValesDespensa_FIN runs earlier in
                ' ProcesarCalculoFiniquito, so 45 is already set.
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    If .Item("45").Total < 0.0 Then
                        .Item("53").Total = 0.0
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    '54B
    Public Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              mSALDOS As CLS_SALDOS_COLLECTION
                                               ) As Integer
        Try
            Dim acumuladoAnual As Double = mANUALES.Item("54B").AcumuladoAnual

            ' Returns the savings fund to the worker (54B). When captured, the first non-zero Cap
            ' is used. Otherwise it is both balances (54 and 54A) plus this run's 42 counted
            ' twice, minus what 54B has already paid this year: 5000 + 5000 + 2 × 200 − 1000 =
            ' 9400. Without saldo 54, Total is unchanged.
            With mCONCEPTOS.Item("54B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + (mCONCEPTOS.Item("42").Total * 2) - acumuladoAnual
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    '58 = CUOTA SINDICAL
    Public Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              mANUALES As CLS_COLLECTION_CONCEPTOS
                                              ) As Integer
        Try
            With mCONCEPTOS
                Dim dblUMA As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Union dues (58) reset to 0 on each run. Uncaptured dues are charged only when
                ' DVIG is non-zero.
                .Item("58").Total = 0

                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    If .Item("DVIG").Total <> 0 Then
                        ' VB evaluates And before Or. The flat CuotaSindicalMonto is charged in
                        ' two cases: a category S worker with a non-zero CuotaSindicalMonto whose
                        ' company is not in the listed set, or any company 005 worker outside
                        ' branch 005.
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And
                            (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And
                             mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And
                             mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012" And
                             mTRABAJADOR.ClaveCompania.Trim <> "009") Or
                            mTRABAJADOR.ClaveCompania.Trim = "005" And
                            mTRABAJADOR.ClaveSucursal.Trim <> "005" Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                        ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            ' Other category S workers: company 003 pays 3% of the daily wage per
                            ' payroll day (300 × 0.03 × 15 = 135). Company 009 with payroll days
                            ' pays twice CuotaSindicalMonto less what 58 has accumulated this
                            ' month (2 × 50 − 50 = 50). Any other company stays at 0.
                            If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                                .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                            End If
                            If mTRABAJADOR.ClaveCompania.Trim = "009" And .Item("DNOM").Total > 0 Then
                                .Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mANUALES.Item("58").AcumuladoMensual
                                'Descuento se cobra cada quincena
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ' 58A CROC SEGURO DE VIDA
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS
                                           ) As Integer
        Try
            With mCONCEPTOS
                ' Applies only to companies 009 and 012, category S, with at least one payroll
                ' day. Uncaptured, it tops the month's charge up to 69: with 34.5 already charged
                ' it deducts 34.5, and once 69 is reached it leaves Total unchanged.
                If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            If mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                'Descuento se cobra cada quincena
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ' 58B CROC = (OTROS DESCUENTOS SINDICAL)
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS
                                           ) As Integer
        Try
            With mCONCEPTOS
                ' Same rule as 58A with a monthly target of 5: if 2 is already charged, 3 is
                ' deducted.
                If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            If mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                'Descuento se cobra cada quincena
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    '66=SEGURO VIVIENDA
    Public Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              mANUALES As CLS_COLLECTION_CONCEPTOS
                                                ) As Integer
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Housing insurance (66) is charged only when 56 has a non-zero Total this
                        ' run, and ProcesarCalculoFiniquito calls this only when DVIG is positive.
                        ' When captured, the first non-zero Cap is used, or 0 if there is none.
                        ' Otherwise it tops the bimonthly charge up to PolizaSeguroInfonavit: a
                        ' premium of 30 with 15 already charged gives 15.
                        If .Item("56").Total <> 0 Then
                            If .Item("66").Capturado Then
                                If .Item("66").Cap1 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap1
                                ElseIf .Item("66").Cap2 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap2
                                ElseIf .Item("66").Cap3 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap3
                                Else
                                    .Item("66").Total = .Item("66").Cap1
                                End If
                            Else
                                If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                Else
                                    .Item("66").Total = 0
                                End If

                            End If
                        Else
                            .Item("66").Total = 0
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    '99=SOBREGIRO
    Public Function d_99_SobreGiroFin_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                       ) As Integer
        Try
            With mCONCEPTOS

                ' Only a captured 99 is set, from Cap1; otherwise Total is left as it was.
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function


    'DINCAP=DIAS DE INCAPACIDAD POR E.G.
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc,
                                                              mPERIODO As CLS_PERIODO,
                                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                          ) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim dblDIAS As Integer = 0
                        Dim dblMOVIMIENTOS As Integer = 0

                        Dim strSelect As String
                        Dim arrayRows() As DataRow

                        If .Item("DINCAP").Capturado = True Then
                            .Item("DINCAP").Total = .Item("DINCAP").Cap1
                        Else
                            Dim datINICIALEG As Date, datFINALEG As Date

                            ' TipoCorteIncapacidades = "A" uses the period's cut-off dates; any
                            ' other value uses its payroll dates. If the worker's last movement
                            ' falls inside the window, counting starts there, so earlier days are
                            ' not counted.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                datINICIALEG = mPERIODO.FechaCorteInicial
                                datFINALEG = mPERIODO.FechaCorteFinal
                            Else
                                datINICIALEG = mPERIODO.FechaInicial
                                datFINALEG = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= datINICIALEG And mTRABAJADOR.FechaUltimoMov <= datFINALEG Then datINICIALEG = mTRABAJADOR.FechaUltimoMov
                            Dim dataTable As DataTable = mTRABAJADOR.GetAusentismos()
                            If dataTable IsNot Nothing Then
                                strSelect = "(fecha_ausentismo>=#" & Format(datINICIALEG, "MM/dd/yyyy") & "#) AND " +
                                            "(fecha_ausentismo<=#" & Format(datFINALEG, "MM/dd/yyyy") & "#) AND " +
                                            "(tipo_ausentismo IN ('I'))"
                                arrayRows = dataTable.Select(strSelect)
                                dblMOVIMIENTOS = arrayRows.Length
                            End If
                            .Item("DINCAP").Total = dblMOVIMIENTOS
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                                              mPERIODO As CLS_PERIODO,
                                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                          ) As Integer
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim dblMOVIMIENTOS As Integer = 0
                        Dim strSelect As String
                        Dim arrayRows() As DataRow
                        Dim datINICIAL As Date, datFINAL As Date


                        ' For unjustified absences (DIASF), a captured Cap1 is used. Otherwise,
                        ' when PagoVigencia is "NO", the count is the rows for this worker in
                        ' gdtFALTAS, matched by key with apostrophes doubled. For any other
                        ' PagoVigencia the totals are left as they were.
                        If .Item("DIASF").Capturado = True Then
                            .Item("DIASF").Total = .Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    datINICIAL = mPERIODO.FechaCorteInicial
                                    datFINAL = mPERIODO.FechaCorteFinal
                                Else
                                    datINICIAL = mPERIODO.FechaInicial
                                    datFINAL = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= datINICIAL And mTRABAJADOR.FechaUltimoMov <= datFINAL Then datINICIAL = mTRABAJADOR.FechaUltimoMov

                                strSelect = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "')"
                                arrayRows = MOD_TABLAS.gdtFALTAS.Select(strSelect)

                                Dim faltas As Integer = arrayRows.Length
                                dblMOVIMIENTOS = faltas

                                ' Workers on payroll type 1 are limited to 6 absences, so 8 rows
                                ' give 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And dblMOVIMIENTOS > 6 Then
                                    dblMOVIMIENTOS = 6
                                End If

                                .Item("DIASF").Cap1 = dblMOVIMIENTOS
                                .Item("DIASF").Total = dblMOVIMIENTOS
                            End If

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try

    End Function

    Public Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                               mPERIODO As CLS_PERIODO,
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               mANUALES As CLS_COLLECTION_CONCEPTOS,
                               mSALDOS As CLS_SALDOS_COLLECTION,
                               mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                              ) As Integer
        Dim diasTrabajados As Integer = 0
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' A captured or non-zero Cap1 is used as the days worked. Otherwise it is
                        ' DiasTrabajados minus vacation days (DVAC). The exception: with
                        ' PagoConfianza, a worker type other than SA, a month-end period of 15 or
                        ' more days and over 15 days worked, the base is fixed at 15. Then 16 days
                        ' with 3 vacation days give 12, not 13. The result is never below 0.
                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado = True Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else
                            If gPARAMS02.PagoConfianza = True Then
                                If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin = True Then
                                    'Puede tener mas de una quincena en el periodo de pago
                                    If (mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15) Then
                                        .Item("DVIG").Total = 15 - .Item("DVAC").Total
                                    Else
                                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                                    End If
                                Else
                                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                                End If
                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If

                        End If

                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    'DAUS=DIAS DE AUSENTISMOS (F,O,P,R,S,I)
    Public Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       mSALDOS As CLS_SALDOS_COLLECTION,
                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                         ) As Integer
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim dblMOVIMIENTOS As Integer

                        Dim PeriodoAUsentismoIni As Date, PeriodoAUsentismoFin As Date
                        Dim auxMes As Integer = CInt(.FechaCorteFinal.Month.ToString) - 1
                        Dim auxAno As Integer = CInt(.FechaCorteFinal.Year.ToString)

                        If (auxMes <= 0) Then
                            auxMes = 12
                            auxAno = auxAno - 1
                        End If
                        PeriodoAUsentismoIni = Date.ParseExact("23/" & auxMes & "/" & auxAno, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                        PeriodoAUsentismoFin = Date.ParseExact("22/" & .FechaCorteFinal.Month.ToString & "/" & .FechaCorteFinal.Year.ToString, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

                        Dim arrayAUSENTISMOS() As DataRow


                        Dim dataTable As DataTable = mTRABAJADOR.GetAusentismos()

                        If dataTable IsNot Nothing Then
                            ' Counts absences of types F, I, O, P, R, S and PE between the cut-off
                            ' dates into DAUS and subtracts them from DVIG, floored at 0. With no
                            ' absence table the count is 0 and DVIG is unchanged. Because DVIG is
                            ' reduced in place, a second call in the same run would subtract the
                            ' absences again.
                            Dim strSelect As String = "(fecha_ausentismo>=#" & Format(.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " +
                                          "(fecha_ausentismo<=#" & Format(.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " +
                                          "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                            arrayAUSENTISMOS = dataTable.Select(strSelect)

                            dblMOVIMIENTOS = arrayAUSENTISMOS.Length
                        End If

                        mCONCEPTOS.Item("DAUS").Total = 0
                        mCONCEPTOS.Item("DAUS").Total = dblMOVIMIENTOS

                        mCONCEPTOS.Item("DVIG").Total = mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total
                        If mCONCEPTOS.Item("DVIG").Total < 0 Then mCONCEPTOS.Item("DVIG").Total = 0
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                                  mPERIODO As CLS_PERIODO,
                                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                 ) As Integer
        'TOTA=NOMINA EN EFECTIVO
        Try

            With mCONCEPTOS
                ' Net pay is PERC − DEDU rounded to whole units. The rounding difference goes to
                ' REDO and is added to DEDU, so PERC − DEDU matches the rounded net. Example:
                ' 1234.56 rounds to 1235, REDO = −0.44 and DEDU falls by 0.44. Math.Round rounds
                ' halves to even by default, so 1234.5 becomes 1234 with REDO 0.5.
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Dim dblTotalEntero As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim dblDifRedondeo As Double = .Item("TOTA").Total - dblTotalEntero

                dblDifRedondeo = Math.Round(dblDifRedondeo, 2)
                .Item("REDO").Total = dblDifRedondeo

                .Item("TOTA").Total = dblTotalEntero


                .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total
            End With
            Return 0

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
            ' On error the function skips the Return and ends with the default value 0.
            GoTo Salida
        End Try
Salida:
    End Function

    Public Function c_EXENTOS_INDEMNIZACION_(
                                             mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                            ) As Object

        Try
            ' All the work is done by MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_ on the same
            ' collection. ProcesarCalculoFiniquito calls this right after 32, 32A, 32B and 33 have
            ' been set.
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
        Return Nothing
    End Function


    Public Sub ProcesarCalculoFiniquito(
                                       ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mFINIQUITO As CLS_FINIQUITO,
                                        ByVal LiqPrestamos As Boolean)

        ' Runs the whole settlement for one worker in a fixed order over the shared concept
        ' collection. One Try covers every step, so an exception in any call stops all later ones
        ' and is reported only by a MessageBox. Results written before the failure remain in
        ' mCONCEPTOS.
        Try

            ' Day counters come first, because later perception and deduction methods read DIASF,
            ' DVAC, DVIG, DNOM, DAUS and the other day totals.
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The seventh-day count runs only for weekly payrolls whose TipoNomina is not 6; for
            ' other payrolls it is not computed here.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            ' Perceptions follow. Many of them add their taxable part to PGR1, so PGR1 is complete
            ' only after the last perception.
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' This step resets 10, 11 and EX10 and fills EX17 and EX18 when those concepts are
            ' captured, so it must run before anything that reads those exempt amounts.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' p_20A_VacacionesProporcion seeds DVAC and concept 21, so it must come before
            ' p_21_PRIMA_VACACIONAL_FIN_ for the premium to use the proportional days.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Concepts 32, 32A, 32B and 33 are all set before c_EXENTOS_INDEMNIZACION_ runs on the
            ' collection.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'C_Puntualidad
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 40B is added to PGR1 here, before p_41C_PREMIO_ASISTENCIA_CC_FIN_ writes its own
            ' amount into 40B.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'Premio Asistencia
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' 45 must be computed before d_53_VALES_DESPENSA_FIN, which copies its Total. 45A
            ' reads the day totals set earlier in the run.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Perception, exempt and PGR1 totals are summed once all perceptions are in, before
            ' the deduction and tax steps.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The housing-credit deduction, and the housing insurance further down, run only when
            ' the worker has a positive DVIG.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC is summed a second time and DEDU is summed once every deduction and adjustment
            ' step has run, just before the final payout methods.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
End Class
