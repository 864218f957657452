' Computes one worker's payroll earnings concepts for a period. Each method either takes a
' captured amount from the concept's Cap fields or derives one from the daily salary, day counters
' or position key, and writes it to the concept's Total. It then marks the whole Total as taxable
' (Exento 0, Gravado = Total) and adds it to the "PGR1" accumulator, which these methods only ever
' add to. All state is shared through the mCONCEPTOS collection: p_05 resets the "DPEND" day
' counter and P_05B adds to it, while p_06, p_07 and p_07B read it. So only day counts present
' when those methods run are included.
Partial Public Class CLS_SOLTANEX
    Implements I_FORMULARIO
    ' SUJETOS NORMALES
    '********************************************************************************************************
    ' 03 COMISIONES
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Any exception is shown in a message box and not rethrown, so the caller continues with
        ' whatever fields were already updated before the failing step.
        Try
            With mCONCEPTOS

                ' The first nonzero of Cap1, Cap2, Cap3 wins: Cap1 0, Cap2 500, Cap3 200 gives
                ' 500. If all three are zero, Total keeps whatever value it already had.
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' The concept's Total is added to PGR1 even when nothing was captured, so a Total
                ' left from earlier also flows into the accumulator.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                ' With Exento forced to 0, Gravado always equals Total; the same pattern ends
                ' every method here.
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            ' The message prefix names the method so the user can tell which concept failed.
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try

    End Function
    '********************************************************************************************************
    ' 04 CUARTOS EXTRAS
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Without the Capturado flag, Total is not recalculated and keeps its prior value.
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        ' Cap1 is multiplied by the global CuartosExtras parameter: Cap1 3 with a
                        ' parameter of 50 gives 150.
                        .Item("04").Total = (.Item("04").Cap1 * gPARAMS02.CuartosExtras)
                    End If
                    ' Cap2 is added as a flat amount on top of the product, so Cap1 3, parameter
                    ' 50 and Cap2 20 give 170.
                    .Item("04").Total += .Item("04").Cap2
                End If
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    '********************************************************************************************************
    ' 04A DESPENSA CONTRATO COLECTIVO
    Public Function p_04A_DESPENSA_CONTRATO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Only the captured flag decides; Cap1 is copied as the amount, with no
                    ' computation from the worker.
                    If mCONCEPTOS.Item("04A").Capturado Then
                        mCONCEPTOS.Item("04A").Total = mCONCEPTOS.Item("04A").Cap1
                    End If

                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("04A").Total
                    mCONCEPTOS.Item("04A").Exento = 0
                    mCONCEPTOS.Item("04A").Gravado = mCONCEPTOS.Item("04A").Total - mCONCEPTOS.Item("04A").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_04A_DESPENSA_CONTRATO : " & ex.Message)
        End Try
    End Function
    '********************************************************************************************************
    ' 05 DIAS PENDIENTES
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                With mPERIODO
                    ' Both the day counter and the amount start at zero on every call, so a later
                    ' P_05B addition to DPEND is lost if P_05B runs before this method.
                    mCONCEPTOS.Item("DPEND").Total = 0
                    mCONCEPTOS.Item("05").Total = 0

                    Dim mMontoConcepto As Double

                    ' DIAS PENDIENTES CAPTURADOS
                    If mCONCEPTOS.Item("DPEND").Capturado Then
                        ' Three ways to fill the concept, in priority order: captured days on
                        ' DPEND, a captured amount on 05, or days derived from the worker's last
                        ' movement date.
                        mMontoConcepto = mCONCEPTOS.Item("DPEND").Cap1
                        '-------------------------
                        mCONCEPTOS.Item("DPEND").Total = mMontoConcepto
                        mCONCEPTOS.Item("05").Cap1 = mMontoConcepto
                        ' Captured days are priced at the daily salary: 3 days at 200 gives 600,
                        ' and the day count is mirrored into 05.Cap1.
                        mCONCEPTOS.Item("05").Total = mMontoConcepto * mTRABAJADOR.SueldoDiario
                    Else
                        '--------------------------------------------------------------------------------------
                        ' Capturado
                        If mCONCEPTOS.Item("05").Capturado Then
                            ' Only Cap2 is read on this path, as a ready amount; if it is zero
                            ' Total stays at the zero set above.
                            If mCONCEPTOS.Item("05").Cap2 <> 0 Then mCONCEPTOS.Item("05").Total = mCONCEPTOS.Item("05").Cap2
                        Else

                            ' Un trabajador que entro y salio en el periodo anterior, se calcula 
                            ' por fechas en el caso de un Alta o un Reingreso, en el caso de una
                            ' baja no puede ser en el periodo anterior.

                            If (mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R")) Then

                                ' Both bounds are inclusive, so a movement on the first or last
                                ' day of the previous period still qualifies.
                                If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                                    ' DateDiff returns whole days from the movement date to the
                                    ' start of this period: a movement on the 10th with the period
                                    ' starting on the 16th gives 6.
                                    mMontoConcepto = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)

                                    '**************************************************************************
                                    mCONCEPTOS.Item("DPEND").Total = mMontoConcepto
                                    '**************************************************************************
                                    mCONCEPTOS.Item("05").Cap1 = mMontoConcepto
                                    ' The derived days are stored both in DPEND.Total, for the
                                    ' day-based incentives, and in 05.Cap1, then priced at the
                                    ' daily salary.
                                    mCONCEPTOS.Item("05").Total = mMontoConcepto * mTRABAJADOR.SueldoDiario
                                End If
                            End If
                        End If
                    End If

                    ' When no branch applies, Total remains the zero set at the top, so nothing is
                    ' added to PGR1.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("05").Total
                    mCONCEPTOS.Item("05").Exento = 0
                    mCONCEPTOS.Item("05").Gravado = mCONCEPTOS.Item("05").Total - mCONCEPTOS.Item("05").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try

    End Function
    '********************************************************************************************************
    ' DESC. DIAS FESTIVO VAC
    Public Function P_05A_DESC_FESTIVO_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' When not captured, Total is left untouched rather than zeroed.
                If .Item("05A").Capturado Then
                    .Item("05A").Total = .Item("05A").Cap1
                End If

                .Item("PGR1").Total += .Item("05A").Total
                .Item("05A").Exento = 0
                .Item("05A").Gravado = .Item("05A").Total - .Item("05A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_05A_DESC_FESTIVO_VAC : " & ex.Message)
        End Try
    End Function
    '********************************************************************************************************
    ' DEVOLUCION DIAS SE CONSIDERAN PENDIENTES
    Public Function P_05B_DEVOLUCION_DIAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Unlike most captured concepts, a zero Cap1 explicitly clears Total; when not
                ' captured at all, Total keeps its prior value.
                If .Item("05B").Capturado Then
                    If .Item("05B").Cap1 <> 0 Then
                        ' Cap1 is a day count priced at the daily salary: 2 days at 200 gives 400.
                        .Item("05B").Total = (mTRABAJADOR.SueldoDiario * .Item("05B").Cap1)
                        ' The same days are added to DPEND so that later methods reading DPEND
                        ' count them; p_05 clears DPEND, so it only keeps these days if it runs
                        ' first.
                        .Item("DPEND").Total += .Item("05B").Cap1
                    Else
                        .Item("05B").Total = 0
                    End If
                End If

                .Item("PGR1").Total += .Item("05B").Total
                .Item("05B").Exento = 0
                .Item("05B").Gravado = .Item("05B").Total - .Item("05B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_05B_DEVOLUCION_DIAS : " & ex.Message)
        End Try
    End Function

    '********************************************************************************************************
    ' 06 INCENTIVO PRODUCTIVIDAD
    Public Function p_06_IncentivoProductividad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    Dim mMontoConcepto As Double

                    ' DIAS CALCULO
                    Dim mDiasCalculo As Double
                    ' The four counters are summed with no upper bound, unlike p_07B, which caps
                    ' the result at the period's days.
                    mDiasCalculo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total

                    ' A captured Cap1 overrides the formula; otherwise Total changes only when the
                    ' factor type and position key both qualify.
                    If mCONCEPTOS.Item("06").Capturado Then
                        mCONCEPTOS.Item("06").Total = mCONCEPTOS.Item("06").Cap1
                    Else

                        ' Trim lets a padded "SA " still match.
                        If .TipoFactor.Trim = "SA" Then
                            ' InStr returns a position, so any nonzero result means the trimmed
                            ' key occurs in this text. The match is by whole comma-separated
                            ' entry, with spaces removed from the list.
                            If InStr("," & Replace("00203, 00204, 00205, 00402, 00403, 00404, 01306, 01307, 01308, 02812, 02813, 02814, 03101, 03102, 03103, 04510, 04511, 04512, 06002, 06003, 06004, 06301, 06302, 06303, 06602, 06614, 06905, 06906, 06907, 07607, 07608, 07609, 07706, 07707, 07708, 14201, 14202, 14203, 14801, 14802, 14803, 01865, 01864, 01863,01866,01867,01868,01869,018610,018611,06641,2010,2011,2012,20203,20206,20207,01306,01307,01308,01401,01402,01403", " ", "") & ",", "," & .ClavePuesto.Trim & ",") <> 0 Then
                                ' The amount is 10 percent of salary times days: salary 200 over
                                ' 15 days gives 3000, then 300.
                                mMontoConcepto = .SueldoDiario * mDiasCalculo
                                mMontoConcepto *= 0.1
                                mCONCEPTOS.Item("06").Total = mMontoConcepto
                            End If
                        End If
                    End If

                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("06").Total
                    mCONCEPTOS.Item("06").Exento = 0
                    mCONCEPTOS.Item("06").Gravado = mCONCEPTOS.Item("06").Total - mCONCEPTOS.Item("06").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_06_IncentivoProductividad : " & ex.Message)
        End Try
    End Function
    '********************************************************************************************************
    ' 07 PREMIO EFICIENCIA
    Public Function p_07_PremioEficiencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mMontoConcepto As Double

                        ' DIAS CALCULO
                        Dim mDiasCalculo As Double
                        ' The day count includes DPEND, so pending days from p_05 or P_05B count
                        ' only if those ran earlier.
                        mDiasCalculo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total

                        If mCONCEPTOS.Item("07").Capturado Then
                            mCONCEPTOS.Item("07").Total = mCONCEPTOS.Item("07").Cap1
                        Else

                            If mTRABAJADOR.TipoFactor.Trim = "SA" Then
                                ' The same whole-entry match as in p_06, with no spaces to remove;
                                ' this list also contains 00602 and 04509, which the p_06 list
                                ' does not.
                                If InStr("," & "00203,00204,00205,00402,00403,00404,00602,01306,01307,01308,02812,02813,02814" &
                                         ",03101,03102,03103,04509,04510,04511,04512,06002,06003,06004,06301,06302,06303,06602" &
                                         ",06614,06905,06906,06907,07607,07608,07609,07706,07707,07708,14201,14202,14203" &
                                         ",14801,14802,14803,01865,01864,01863,01866,01867,01868,01869,018610,018611,06641" &
                                         ",2010,2011,2012,20203,20206,20207,01306,01307,01308,01401,01402,01403" & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                    ' Inside the mPERIODO block, .Dias is the period's day count.
                                    ' The fixed 133 is spread over the period and multiplied by
                                    ' days worked: 15 of 15 days gives 133, and 10 of 15 gives
                                    ' about 88.67.
                                    mMontoConcepto = 133 / .Dias
                                    mMontoConcepto *= mDiasCalculo
                                    mCONCEPTOS.Item("07").Total = mMontoConcepto
                                End If
                            End If
                        End If

                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("07").Total
                        mCONCEPTOS.Item("07").Exento = 0
                        mCONCEPTOS.Item("07").Gravado = mCONCEPTOS.Item("07").Total - mCONCEPTOS.Item("07").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_PremioEficiencia : " & ex.Message)
        End Try
    End Function
    '********************************************************************************************************
    Public Function p_07B_PremioEficienciaSumSet(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mMontoConcepto As Double

                        '****************************************************************************************
                        ' DIAS PERIODO
                        Dim mDiasPeriodo As Double = mPERIODO.Dias
                        '****************************************************************************************
                        ' DIAS CALCULO
                        Dim mDiasCalculo As Double
                        ' DPEND is left out of this sum on purpose so the cap below applies only
                        ' to regular days; DIASZ and SEPD are counted here but not in p_06 or
                        ' p_07.
                        mDiasCalculo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + _
                                       mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DIASZ").Total + _
                                       mCONCEPTOS.Item("SEPD").Total
                        '
                        ' Control Para que los dias calculos no sean mayores a los dias periodo
                        mDiasCalculo = IIf(mDiasCalculo > mDiasPeriodo, mDiasPeriodo, mDiasCalculo)
                        '
                        mDiasCalculo += mCONCEPTOS.Item("DPEND").Total
                        '
                        ' Control para que los dias calculos nunca sean menores a cero
                        mDiasCalculo = IIf(mDiasCalculo < 0, 0, mDiasCalculo)
                        '****************************************************************************************
                        If mCONCEPTOS.Item("07B").Capturado Then
                            ' Below, the capped regular days plus pending days give, for a 15-day
                            ' period, base 17 capped to 15, then plus 2 pending, 17; a negative
                            ' result is raised to 0.
                            mCONCEPTOS.Item("07B").Total = mCONCEPTOS.Item("07B").Cap1
                        Else

                            ' Only department "045" with one of the two listed positions
                            ' qualifies; anyone else keeps the prior Total.
                            If mTRABAJADOR.ClaveDepartamento.Trim = "045" Then
                                If InStr(",04509,04521,", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                    ' The same 133 proration as p_07, but the days are the capped
                                    ' and floored value computed above.
                                    mMontoConcepto = 133 / .Dias
                                    mMontoConcepto *= mDiasCalculo
                                    mCONCEPTOS.Item("07B").Total = mMontoConcepto
                                End If
                            End If
                        End If

                        ' The prorated amount is added to PGR1 on the same terms as every other
                        ' concept.
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("07B").Total
                        mCONCEPTOS.Item("07B").Exento = 0
                        mCONCEPTOS.Item("07B").Gravado = mCONCEPTOS.Item("07B").Total - mCONCEPTOS.Item("07B").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_07B_PremioEficienciaSumSet : " & ex.Message)
        End Try
    End Function
    '********************************************************************************************************
    ' DESCUENTO A CUENTA DE DESPENSA**  DESCUENTO A CUENTA DE PRESTAMO 
    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                '*************************************************************************************
                ' PRESTAMO SALDO
                '*************************************************************************************

                If .Item("08").Capturado Then .Item("08").Total = (.Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2)) + .Item("08").Cap2

                ' The captured formula is Cap1 times twice the daily salary plus Cap2: Cap1 1.5,
                ' salary 200 and Cap2 50 give 650, which is added to PGR1 as a positive amount.
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try
    End Function
    '********************************************************************************************************
    ' NUMERO DE HORAS NO TRABAJADAS
    Public Function p_09_HorasNoTrabajadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim mMontoConcepto As Double

                If .Item("09").Capturado Then
                    ' A captured zero clears Total; an uncaptured concept keeps its prior value.
                    If .Item("09").Cap1 <> 0 Then
                        ' The hourly rate is the daily salary divided by 8: 200 gives 25 per hour.
                        mMontoConcepto = mTRABAJADOR.SueldoDiario / 8
                        mMontoConcepto *= .Item("09").Cap1
                        ' The result is negated so that adding it to PGR1 lowers the accumulator:
                        ' 4 hours at 25 gives -100.
                        mMontoConcepto *= -1
                        .Item("09").Total = mMontoConcepto
                    Else
                        .Item("09").Total = 0
                    End If
                End If
                ' Because Total is negative here, Gravado is also negative, lowering the taxable
                ' amount by the same value.
                .Item("PGR1").Total += .Item("09").Total
                .Item("09").Exento = 0
                .Item("09").Gravado = .Item("09").Total - .Item("09").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_09_HorasNoTrabajadas : " & ex.Message)
        End Try
    End Function
End Class
