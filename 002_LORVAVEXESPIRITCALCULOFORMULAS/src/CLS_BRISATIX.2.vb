' Each method computes one payroll concept in the shared mCONCEPTOS collection for a single worker
' and period. It reads the captured values Capturado and Cap1 to Cap3 of the concept with that
' code, sets its Total, adds the Total into the "PGR1" accumulator, then sets Exento to 0 so that
' Gravado equals Total. Several methods share day concepts. p_05_DiasPendientes resets and fills
' "DPEND", P_05B_DEVOLUCION_DIAS adds to it, and the incentive and premium methods read it, so the
' calling order decides which pending days they count. Any exception is shown in a message box and
' swallowed, which leaves the concept as far as it had been updated.
#Region "   IMPORTS"
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
#End Region

'workaround oracle
Imports System.Data.Odbc


Partial Public Class CLS_BRISATIX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Uses the first nonzero of Cap1, Cap2 and Cap3 as the Total, so Cap1=0 with Cap2=500 gives
    ''' 500. When all three are zero, Total keeps whatever value it already held.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                ' "PGR1" is a running sum that each method adds to with +=. Running a method twice
                ' for the same worker therefore counts its concept twice.
                .Item("PGR1").Total += .Item("03").Total


                ' Exento is forced to zero, so the whole Total ends up taxable in Gravado.
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies only to captured input. Cap1 is a count multiplied by the global rate
    ''' gPARAMS02.CuartosExtras, and Cap2 is then added as a flat amount. For example, Cap1=2 at a
    ''' rate of 150 plus Cap2=50 gives 350.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            With mCONCEPTOS
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                    ' When Cap1 is zero, Total is not reset before Cap2 is added, so Cap2 adds
                    ' onto the Total the concept already held.
                    .Item("04").Total += .Item("04").Cap2
                End If
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the captured Cap1 amount into Total. Nothing from the worker is used, even though it
    ''' is inside With mTRABAJADOR.
    ''' </summary>
    Public Function p_04A_DESPENSA_CONTRATO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                With mTRABAJADOR
                    If mCONCEPTOS.Item("04A").Capturado Then
                        mCONCEPTOS.Item("04A").Total = mCONCEPTOS.Item("04A").Cap1
                    End If
                End With
                .Item("PGR1").Total += .Item("04A").Total
                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_04A_DESPENSA_CONTRATO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Produces both the pending-day count in "DPEND" and its pay in "05". Captured days in DPEND
    ''' come first, then a manual amount in 05, then an automatic count for recent hires or
    ''' re-entries.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                With mPERIODO
                    Dim dias As Double

                    ' Both totals are cleared first so that values from an earlier run do not
                    ' survive. P_05B_DEVOLUCION_DIAS adds to DPEND, so it has to run after this
                    ' method.
                    mCONCEPTOS.Item("DPEND").Total = 0
                    mCONCEPTOS.Item("05").Total = 0

                    ' Captured days also go into 05.Cap1, which keeps the day count visible on the
                    ' pay concept. For example, 3 days at a SueldoDiario of 300 give 900.
                    If mCONCEPTOS.Item("DPEND").Capturado Then
                        dias = mCONCEPTOS.Item("DPEND").Cap1
                        mCONCEPTOS.Item("DPEND").Total = dias
                        mCONCEPTOS.Item("05").Cap1 = dias
                        mCONCEPTOS.Item("05").Total = dias * mTRABAJADOR.SueldoDiario
                    Else

                        ' With a captured 05 but no captured DPEND, the Cap2 amount is used as the
                        ' pay as it is, and DPEND stays 0. A zero Cap2 leaves the Total at 0.
                        If mCONCEPTOS.Item("05").Capturado Then
                            'Busca
                            If mCONCEPTOS.Item("05").Cap2 <> 0 Then
                                mCONCEPTOS.Item("05").Total = mCONCEPTOS.Item("05").Cap2
                            End If
                        Else
                            'Si no hay capturados prenomina,....

                            ''''*************** Cuando el movimiento es por REINGRESO, ponerle 
                            ''''*************** Conceptos pendientes desde la fecha de reingreso
                            ''''*************** Si no hay percepciones en el periodo anterior y
                            ''''*************** si el ultimo movimiento fue alta o reingreso, los indica a 05
                            If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                                ' The automatic case needs no perceptions in the previous period,
                                ' a last movement of "A" or "R", and a movement date inside the
                                ' previous period's bounds, both ends included. The days run from
                                ' that date to the current period's start. For example, a move on
                                ' the 10th with a period starting on the 16th gives 6 days, times
                                ' a SueldoDiario of 300, for 1800.
                                If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                    dias = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                    mCONCEPTOS.Item("DPEND").Total = dias
                                    mCONCEPTOS.Item("05").Cap1 = dias
                                    mCONCEPTOS.Item("05").Total = dias * mTRABAJADOR.SueldoDiario
                                End If
                            End If
                        End If

                    End If

                    ' This Total is added to PGR1 whichever branch ran, including 0 when no case
                    ' applied.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("05").Total

                    mCONCEPTOS.Item("05").Exento = 0
                    mCONCEPTOS.Item("05").Gravado = mCONCEPTOS.Item("05").Total - mCONCEPTOS.Item("05").Exento

                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the captured Cap1 amount into Total. When the concept is not captured, Total stays as
    ''' it was.
    ''' </summary>
    Public Function P_05A_DESC_FESTIVO_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                If .Item("05A").Capturado Then
                    .Item("05A").Total = .Item("05A").Cap1
                End If

                .Item("PGR1").Total += .Item("05A").Total
                .Item("05A").Exento = 0 '2016/03/14
                .Item("05A").Gravado = .Item("05A").Total - .Item("05A").Exento '2016/03/14
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("P_05A_DESC_FESTIVO_VAC : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the captured days in Cap1 at SueldoDiario and adds the same days into DPEND. Methods
    ''' that later sum DPEND into their day base therefore include these returned days. For example,
    ''' 2 days at 300 give 600 and add 2 to DPEND.
    ''' </summary>
    Public Function P_05B_DEVOLUCION_DIAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                If .Item("05B").Capturado Then

                    If .Item("05B").Cap1 <> 0 Then
                        .Item("05B").Total = (mTRABAJADOR.SueldoDiario * .Item("05B").Cap1)
                        .Item("DPEND").Total += .Item("05B").Cap1

                    Else
                        ' A captured concept with zero days clears any previous Total.
                        .Item("05B").Total = 0
                    End If
                End If

                .Item("PGR1").Total += .Item("05B").Total
                .Item("05B").Exento = 0 '2016/03/14
                .Item("05B").Gravado = .Item("05B").Total - .Item("05B").Exento '2016/03/14
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("P_05B_DEVOLUCION_DIAS : " & ex.Message)
        End Try
    End Function

    Public Function p_06_IncentivoProductividad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    Dim Importe As Double
                    ' The day base is the sum of the Totals of DVIG, DVAC, DPEND and DIASC. Those
                    ' concepts must already be computed, and DPEND in particular must be final,
                    ' before this method runs.
                    Dim TDIAS As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total
                    ' A captured Cap1 overrides the automatic calculation completely.
                    If mCONCEPTOS.Item("06").Capturado Then
                        mCONCEPTOS.Item("06").Total = mCONCEPTOS.Item("06").Cap1
                    Else
                        ' The automatic amount applies only when TipoFactor is "SA" and the
                        ' position appears in the list. Spaces are stripped from the list before
                        ' matching. When there is no match, Total keeps its prior value.
                        If .TipoFactor.Trim = "SA" Then
                            ' InStr matches the comma-delimited ClavePuesto against the
                            ' comma-delimited list, so only a whole listed code matches.
                            If InStr("," & "00203, 00204, 00205, 00402, 00403, 00404, 01306, 01307, 01308, 02812, 02813, 02814, 03101, 03102, 03103, 04510, 04511, 04512, 06002, 06003, 06004, 06301, 06302, 06303, 06602, 06614, 06905, 06906, 06907, 07607, 07608, 07609, 07706, 07707, 07708, 14201, 14202, 14203, 14801, 14802, 14803, 01865, 01864, 01863,01866,01867,01868,01869,018610,018611,06641,2010,2011,2012,20203,20206,20207,01306,01307,01308,01401,01402,01403".Replace(" ", "") & ",", "," & .ClavePuesto.Trim & ",") <> 0 Then
                                ' The incentive is 10% of daily salary times the day base. For
                                ' example, 300 × 15 days = 4500, and 10% of that gives 450.
                                Importe = .SueldoDiario * TDIAS
                                Importe *= 0.1
                                mCONCEPTOS.Item("06").Total = Importe
                            End If
                        End If

                    End If


                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("06").Total

                    mCONCEPTOS.Item("06").Exento = 0
                    mCONCEPTOS.Item("06").Gravado = mCONCEPTOS.Item("06").Total - mCONCEPTOS.Item("06").Exento
                End With

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_06_IncentivoProductividad : " & ex.Message)
        End Try
    End Function

    Public Function p_07_PremioEficiencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim Importe As Double
                        ' This uses the same four-concept day base as p_06_IncentivoProductividad.
                        ' Inside the nested With blocks, .Dias refers to mPERIODO, not to the
                        ' worker.
                        Dim TDIAS As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total
                        If mCONCEPTOS.Item("07").Capturado Then
                            mCONCEPTOS.Item("07").Total = mCONCEPTOS.Item("07").Cap1
                        Else
                            ' Only "SA" workers whose position is in the list get the automatic
                            ' amount. Otherwise Total is left as it was.
                            If mTRABAJADOR.TipoFactor.Trim = "SA" Then
                                ' InStr matches the comma-delimited code against the
                                ' comma-delimited list, so only whole codes match.
                                If InStr(",00203,00204,00205,00402,00403,00404,00602,01306,01307,01308,02812,02813,02814,03101,03102,03103,04509,04510,04511,04512,06002,06003,06004,06301,06302,06303,06602,06614,06905,06906,06907,07607,07608,07609,07706,07707,07708,14201,14202,14203,14801,14802,14803,01865,01864,01863,01866,01867,01868,01869,018610,018611,06641,2010,2011,2012,20203,20206,20207,01306,01307,01308,01401,01402,01403,", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                    ' A fixed 133 is prorated by the period length and scaled by
                                    ' the day base. With Dias=15 and TDIAS=12, 133/15 × 12 =
                                    ' 106.4, and a full 15 days gives exactly 133.
                                    Importe = (133 / .Dias)
                                    Importe = Importe * TDIAS
                                    mCONCEPTOS.Item("07").Total = Importe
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
            System.Windows.Forms.MessageBox.Show("p_07_PremioEficiencia : " & ex.Message)
        End Try
    End Function

    Public Function p_07B_PremioEficienciaSumSet(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim Importe As Double

                        ' Here the day base also includes DIASZ and SEPD, while DPEND is kept
                        ' apart. The base is capped at the period length first, so only the
                        ' pending days can push it past the period.
                        Dim UDIAS As Double = .Dias
                        Dim TDIAS As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DIASZ").Total + mCONCEPTOS.Item("SEPD").Total
                        ' For example, with Dias=15 and a sum of 17, the cap gives 15. DPEND of 3
                        ' then gives 18, and any negative result is clamped to 0.
                        TDIAS = IIf(TDIAS > UDIAS, UDIAS, TDIAS)
                        TDIAS += mCONCEPTOS.Item("DPEND").Total
                        TDIAS = IIf(TDIAS < 0, 0, TDIAS)

                        If mCONCEPTOS.Item("07B").Capturado Then
                            mCONCEPTOS.Item("07B").Total = mCONCEPTOS.Item("07B").Cap1
                        Else
                            ' The automatic amount is limited to department "045" and to the two
                            ' listed positions, matched as whole codes.
                            If mTRABAJADOR.ClaveDepartamento.Trim = "045" Then
                                If InStr(",04509,04521,", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                    ' The formula is the same as in p_07_PremioEficiencia but uses
                                    ' the capped day base. For example, 133/15 × 18 = 159.6.
                                    Importe = (133 / .Dias)
                                    Importe = Importe * TDIAS
                                    mCONCEPTOS.Item("07B").Total = Importe
                                End If
                            End If
                        End If

                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("07B").Total

                        mCONCEPTOS.Item("07B").Exento = 0
                        mCONCEPTOS.Item("07B").Gravado = mCONCEPTOS.Item("07B").Total - mCONCEPTOS.Item("07B").Exento

                    End With
                End With
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_07B_PremioEficienciaSumSet : " & ex.Message)
        End Try
    End Function

    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            With mCONCEPTOS



                ' Captured days in Cap1 are valued at twice the daily salary, and Cap2 is added as
                ' a flat amount. For example, 1 × (300 × 2) + 0 = 600. Without capture, Total
                ' stays as it was.
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2) + .Item("08").Cap2
                End If

                .Item("PGR1").Total += .Item("08").Total

                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try

    End Function


    Public Function p_09_HorasNoTrabajadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("09").Capturado Then
                    If .Item("09").Cap1 <> 0 Then
                        ' An hourly rate of SueldoDiario/8 is charged per captured hour and
                        ' negated, so this concept lowers PGR1. For example, 400/8 × 3 hours gives
                        ' -150.
                        .Item("09").Total = (mTRABAJADOR.SueldoDiario / 8) * (.Item("09").Cap1) * -1
                    Else
                        ' Captured with zero hours clears any previous Total. When the concept is
                        ' not captured at all, Total is left untouched.
                        .Item("09").Total = 0
                    End If
                End If

                .Item("PGR1").Total += .Item("09").Total

                .Item("09").Exento = 0
                ' Total is negative here, so Gravado is negative too and lowers the taxable
                ' amount.
                .Item("09").Gravado = .Item("09").Total - .Item("09").Exento
            End With


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_09_HorasNoTrabajadas : " & ex.Message)
        End Try
    End Function
End Class
