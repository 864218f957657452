' Computes one worker's payroll perception concepts for a period, each method working on the
' shared concept collection keyed by concept code. Most methods follow one pattern: they take a
' captured input (Cap1, Cap2) or apply a formula based on worker data, write the concept's Total,
' add it to the PGR1 accumulator and split it into Exento and Gravado. Order of calls matters:
' p_05_DiasPendientes zeroes DPEND before P_05B_DEVOLUCION_DIAS adds returned days to it, and
' p_06, p_07 and p_07B read DPEND with other day counts, so they must run after both.
' p_10_HORAS_EXTRAS_ groups overtime records by week and shares a weekly exemption cap of five
' times gPARAMS02.UMA_Diario across double-time, holiday and rest-day pay, then adds those
' exemptions into EXEN. Errors are shown in a message box and swallowed rather than passed to the
' caller.
Imports System.Windows.Forms

Partial Public Class CLS_VALRERO
    ' ****************************************************************************************************
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)
        ' Any exception is shown in a message box and swallowed, so the remaining steps are
        ' skipped; PGR1 may already have been increased while Exento and Gravado keep older
        ' values.
        Try
            With mCONCEPTOS
                ' When 04 is not captured its Total is not reassigned, so whatever value the
                ' collection already holds is what gets added to PGR1 below.
                If .Item("04").Capturado Then                   'Cuartos Extra antes no se calculaban, a la otra vez que se realizaban se capturan las horas
                    If .Item("04").Cap1 <> 0 Then
                        ' Captured quantity times the rate in gPARAMS02.CuartosExtras; for
                        ' example, Cap1 = 2 with a rate of 150 gives 300. When Cap1 is zero this
                        ' assignment is skipped, so Cap2 is added to the existing Total instead of
                        ' to zero.
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                    ' Cap2 is a flat amount added on top, so 300 plus a Cap2 of 50 gives 350.
                    .Item("04").Total += .Item("04").Cap2
                End If
                ' PGR1 gathers the totals of the concepts processed here; calling the same method
                ' twice adds the same Total twice.
                .Item("PGR1").Total += .Item("04").Total
                ' The whole amount is treated as taxable: Exento is fixed at zero, so Gravado
                ' equals Total.
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function
 
    Public Function p_04A_DESPENSA_CONTRATO(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTRABAJ As CLS_TRABAJADORc
                mTRABAJ = mTRABAJADOR

                If .Item("04A").Capturado Then
                    ' The captured Cap1 is taken directly as the amount, with no wage or period
                    ' factor.
                    .Item("04A").Total = .Item("04A").Cap1
                End If
                .Item("PGR1").Total += .Item("04A").Total
                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04A_DESPENSA_CONTRATO : " & ex.Message)
        End Try


    End Function
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim _dias As Double
            With mCONCEPTOS
                Dim mPERIODO1 As CLS_PERIODO
                mPERIODO1 = mPERIODO
                ' Both totals are zeroed first, so a value from an earlier run never survives.
                ' This also clears any days P_05B_DEVOLUCION_DIAS added to DPEND, so that method
                ' must run after this one.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                ' Three sources, in priority order: captured DPEND days, then a captured 05
                ' amount, then the automatic case. Only the first one that applies is used.
                If .Item("DPEND").Capturado Then
                    _dias = .Item("DPEND").Cap1
                    .Item("DPEND").Total = _dias
                    .Item("05").Cap1 = _dias
                    ' Days are paid at the daily wage and mirrored into 05.Cap1; for example, 3
                    ' days at SueldoDiario 200 give 600.
                    .Item("05").Total = _dias * mTRABAJADOR.SueldoDiario
                ElseIf .Item("05").Capturado Then
                    ' A captured 05 with Cap2 of zero leaves Total at the zero set above.
                    If .Item("05").Cap2 <> 0 Then
                        ' Cap2 here is an amount, not a day count, so DPEND stays zero in this
                        ' case.
                        .Item("05").Total = .Item("05").Cap2

                    End If
                Else
                    ' The automatic case needs no perceptions in the previous period and a last
                    ' movement of "A" or "R". VB And and Or evaluate both sides.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And _
                       (mTRABAJADOR.UltimoMovimiento = "A" Or _
                        mTRABAJADOR.UltimoMovimiento = "R") Then
                        ' The movement date must fall inside the previous period, inclusive at
                        ' both ends.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And _
                            mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff with DayOfYear counts calendar days between the two dates.
                            ' A movement on the 10th and a period starting on the 16th of the same
                            ' month give 6 days, which at SueldoDiario 200 make 1200.
                            _dias = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO1.FechaInicial)
                            .Item("DPEND").Total = _dias
                            .Item("05").Cap1 = _dias
                            .Item("05").Total = _dias * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try


    End Function
    Public Function P_05A_DESC_FESTIVO_VAC(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                , ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("05A").Capturado Then
                    ' As with 04A, the captured Cap1 is used as the amount unchanged.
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
    Public Function P_05B_DEVOLUCION_DIAS(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("05B").Capturado Then
                    If .Item("05B").Cap1 <> 0 Then  'como es que existe la posibilidad de q alguien editara la devolucion de dias y no trajera aca una capturac
                        ' Returned days are paid at the daily wage, so 2 days at 250 give 500.
                        ' They are also added to DPEND, which makes the day counts in p_06, p_07
                        ' and p_07B include them.
                        .Item("05B").Total = mTRABAJADOR.SueldoDiario * .Item("05B").Cap1
                        .Item("DPEND").Total += .Item("05B").Cap1
                    Else
                        ' A captured 05B with zero days is forced to zero, while an uncaptured one
                        ' keeps its existing Total.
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
    Public Function p_06_IncentivoProductividad(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Const _par = 0.1
            Dim _importe As Double
            With mCONCEPTOS
                Dim mTRABAJ As CLS_TRABAJADORc
                mTRABAJ = mTRABAJADOR
                ' Payable days are days in force, vacation, pending days and DIASC, minus the
                ' incapacity and absence counts subtracted below. Nothing clamps the result at
                ' zero, so a negative count gives a negative amount. The same computation is
                ' repeated in p_07 and p_07B, so a change to which counts are included must be
                ' made in all three.
                Dim dias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total
                dias -= mCONCEPTOS.Item("DINCAP").Total
                dias -= mCONCEPTOS.Item("DIASF").Total
                dias -= mCONCEPTOS.Item("DIASJ").Total
                dias -= mCONCEPTOS.Item("DIASM").Total
                dias -= mCONCEPTOS.Item("DIAST").Total
                dias -= mCONCEPTOS.Item("DIASP").Total
                dias -= mCONCEPTOS.Item("DIASR").Total
                dias -= mCONCEPTOS.Item("DIASS").Total
                dias -= mCONCEPTOS.Item("DIASX").Total

                ' A captured Cap1 overrides the formula entirely, including the factor and
                ' position checks.
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                Else
                    ' Only the "SA" factor type qualifies; surrounding spaces are trimmed before
                    ' comparing.
                    If mTRABAJ.TipoFactor.Trim = "SA" Then
                        ' The position key must equal one of the listed keys exactly. This list
                        ' differs from the one in p_07.
                        If Array.IndexOf(Split(Replace("00203, 00204, 00205, 00402, 00403, 00404, 01306, 01307, 01308, 03101, 03102, 03103, 04510, 04511, 04512, " & _
                                  "06002, 06003, 06004, 06301, 06302, 06303, 06602, 06614, 06905, 06906, 06907, 07607, 07608, 07609, 07706, 07707, 07708, 14201, " & _
                                  "14202, 14203, 14801, 14802, 14803, 01865, 01864, 01863,01866,01867,01868,01869,018610,018611,06641", " ", ""), ","), mTRABAJ.ClavePuesto.Trim) >= 0 Then
                            ' For example, SueldoDiario 300 and 15 payable days give 4500, and
                            ' _par of 0.1 makes 450. Positions not in the list leave 06.Total
                            ' untouched rather than zeroing it.
                            _importe = mTRABAJ.SueldoDiario * dias
                            _importe = _importe * _par
                            .Item("06").Total = _importe
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_IncentivoProductividad : " & ex.Message)
        End Try

    End Function

    Public Function p_07_PremioEficiencia(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim _importe As Double
            With mCONCEPTOS
                Dim mTRABAJ As CLS_TRABAJADORc
                Dim mPER As CLS_PERIODO
                mTRABAJ = mTRABAJADOR
                mPER = mPERIODO
                Dim dias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total
                dias -= mCONCEPTOS.Item("DINCAP").Total
                dias -= mCONCEPTOS.Item("DIASF").Total
                dias -= mCONCEPTOS.Item("DIASJ").Total
                dias -= mCONCEPTOS.Item("DIASM").Total
                dias -= mCONCEPTOS.Item("DIAST").Total
                dias -= mCONCEPTOS.Item("DIASP").Total
                dias -= mCONCEPTOS.Item("DIASR").Total
                dias -= mCONCEPTOS.Item("DIASS").Total
                dias -= mCONCEPTOS.Item("DIASX").Total

                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                Else
                    If mTRABAJ.TipoFactor.Trim = "SA" Then
                        ' Split here has no space removal, so list entries must stay free of
                        ' spaces to match the trimmed ClavePuesto.
                        If Array.IndexOf(Split("00203,00204,00205,00402,00403,00404,00602,01306,01307,01308,03101,03102,03103," & _
                                 "04509,04510,04511,04512,06002,06003,06004,06301,06302,06303,06602,06614,06905,06906,06907,07607,07608,07609,07706,07707,07708,14201,14202,14203,14801,14802,14803,01865,01864,01863,01866,01867,01868,01869,018610,018611,06641", ","), mTRABAJ.ClavePuesto.Trim) >= 0 Then
                            ' A fixed 133 is prorated by payable days over period days. A 15-day
                            ' period with 12 payable days gives 133 / 15 * 12 = 106.4, and a full
                            ' period pays 133.
                            _importe = (133 / mPER.Dias)
                            _importe = _importe * dias
                            .Item("07").Total = _importe
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_PremioEficiencia : " & ex.Message)
        End Try


    End Function
    Public Function p_07B_PremioEficienciaSumSet(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim _importe As Double
            With mCONCEPTOS
                Dim mTRABAJ As CLS_TRABAJADORc
                Dim mPER As CLS_PERIODO
                mTRABAJ = mTRABAJADOR
                mPER = mPERIODO
                Dim dias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total
                dias -= mCONCEPTOS.Item("DINCAP").Total
                dias -= mCONCEPTOS.Item("DIASF").Total
                dias -= mCONCEPTOS.Item("DIASJ").Total
                dias -= mCONCEPTOS.Item("DIASM").Total
                dias -= mCONCEPTOS.Item("DIAST").Total
                dias -= mCONCEPTOS.Item("DIASP").Total
                dias -= mCONCEPTOS.Item("DIASR").Total
                dias -= mCONCEPTOS.Item("DIASS").Total
                dias -= mCONCEPTOS.Item("DIASX").Total

                If .Item("07B").Capturado Then
                    .Item("07B").Total = .Item("07B").Cap1
                Else
                    ' The department key is compared after trimming, so "045" with padding still
                    ' matches.
                    If mTRABAJ.ClaveDepartamento.Trim = "045" Then
                        ' 07B applies only to department 045 and these positions, matched as whole
                        ' keys, and it has no TipoFactor check, unlike 06 and 07.
                        If InStr(",04509,04521,", "," & mTRABAJ.ClavePuesto.Trim & ",") <> 0 Then
                            ' Same proration as p_07: 133 over the period's days, times payable
                            ' days.
                            _importe = (133 / mPER.Dias)
                            _importe = _importe * dias
                            .Item("07B").Total = _importe
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("07B").Total
                .Item("07B").Exento = 0
                .Item("07B").Gravado = .Item("07B").Total - .Item("07B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07B_PremioEficienciaSumSet : " & ex.Message)
        End Try


    End Function
    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
                    ' Cap1 is multiplied by twice the daily wage, and Cap2 is added as a flat
                    ' amount. Cap1 of 1 at SueldoDiario 250 with Cap2 of 20 gives 520.
                    .Item("08").Total = .Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2) + .Item("08").Cap2
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try

    End Function
    Public Function p_09_HorasNoTrabajadas(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("09").Capturado Then
                    If .Item("09").Cap1 <> 0 Then
                        ' The hourly rate is the daily wage over 8 hours, and the sign is negated.
                        ' SueldoDiario 240 and 4 hours give -120, which lowers PGR1.
                        .Item("09").Total = (mTRABAJADOR.SueldoDiario / 8) * .Item("09").Cap1 * -1 'debe de afectar la caja al momento de la dispersión
                    Else
                        ' A captured entry with zero hours is forced to zero; an uncaptured one
                        ' keeps its Total.
                        .Item("09").Total = 0
                    End If
                End If
                .Item("PGR1").Total += .Item("09").Total
                .Item("09").Exento = 0
                .Item("09").Gravado = .Item("09").Total - .Item("09").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_09_HorasNoTrabajadas : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds concepts 10 (double time), 11 (triple time), 17 (holiday), 18 (rest day) and 10C
    ''' (fixed overtime) from per-week overtime records, with its own argument list unlike the other
    ''' methods here.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)
        ' When no collection is passed, nothing is computed and no concept is reset.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            Dim mPERIODO2 As CLS_PERIODO
            mPERIODO2 = mPERIODO
            Dim _importe As Double
            Dim _importeT As Double
            Dim nSemana As Double
            Dim mTRABAJ As CLS_TRABAJADORc
            Dim semana As Integer = 0
            mTRABAJ = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _totalesPago As Double = 0.0
            Dim sexenal As Double = 0.0
            ' Only the 10, EX10 and 11 totals are reset. The 17, 18, 10C, EX17 and EX18 totals and
            ' every Cap1 are accumulated with += below, so a second call adds to them again.
            mCON.Item("10").Total = 0.0
            mCON.Item("EX10").Total = 0.0
            mCON.Item("11").Total = 0.0
            Dim _acu As Double = 0.0

            Dim mCOL = New CLS_TIEMPoEXTRA_COLLECTION
            Dim re As Integer = 0
            Dim hor As CLS_TIEMPoEXTRA
            Dim his As CLS_TIEMPoEXTRA
            ' Records are merged into one object per week. A new object starts only when Semana
            ' differs from the previous record, so records of one week must be consecutive in the
            ' input to be merged.
            For Each his In mCONCEPTOSHrs
                ' re counts every input record and later becomes nSemana for the helper calls, so
                ' it is a record count, not a week number.
                re = re + 1
                If his.Semana <> semana Then
                    hor = New CLS_TIEMPoEXTRA
                    ' The week number, stored as text, is the key the Else branch uses to fetch
                    ' the existing object from mCOL.
                    hor.ClaveConcepto = his.Semana.ToString        'lo voy a usaar como semana
                Else
                    hor = mCOL(his.Semana.ToString)
                End If
                With hor
                    .DescansoActuales += his.DescansoActuales
                    .DescansoAnteriores += his.DescansoAnteriores
                    .DescansoTotal += his.DescansoTotal
                    .FestivoActual += his.FestivoActual
                    .FestivoAnteriores += his.FestivoAnteriores
                    .FestivoTotal += his.FestivoTotal
                    .HorasExtraActuales += his.HorasExtraActuales
                    .HorasExtraAnteriores += his.HorasExtraAnteriores
                    .HorasExtraTotales += his.HorasExtraTotales
                    .HorasExtra_fijas += his.HorasExtra_fijas
                    hor.ClavePeriodo = his.ClavePeriodo
                    hor.Semana = his.Semana
                    mCOL.Add(hor)
                End With
                semana = his.Semana
            Next
            semana = 0
            ' The weekly exemption cap is five times UMA_Diario.
            sexenal = gPARAMS02.UMA_Diario

            For Each his In mCOL
                ' Declared inside the loop, so each week object starts with the full cap; a
                ' UMA_Diario of 100 gives 500.
                Dim sexenal_ As Double = sexenal * 5
                ' _acu carries the index-3 values returned by the helpers within one week and
                ' restarts at zero when the week changes.
                If his.Semana <> semana Then
                    _acu = 0
                End If
                nSemana = re

                With his
                    ' Up to 9 hours per week are double time and the excess is triple time. For
                    ' example, 12 hours give 9 and 3, while 7 hours give 7 and 0.
                    .HorasExtraDobles += IIf(his.HorasExtraActuales >= 9, 9, his.HorasExtraActuales)
                    .HorasExtraTriples += IIf(his.HorasExtraActuales >= 9, his.HorasExtraActuales - 9, 0)

                    If Not hor.IsSemanaTrunca Then
                        ' Helper results are read by index: 0 is the amount added to the concept
                        ' Total, 1 is the portion eligible for exemption, and 3 is the value
                        ' carried in _acu.
                        Dim Total() As Double = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO2, his.HorasExtraDobles, 0, nSemana, _acu)   'notar que le envio mPERIODO completo por las prestaciones
                        mCON.Item("10").Cap1 += his.HorasExtraDobles
                        mCON.Item("10").Total += Total(0)
                        _acu += Total(3)
                        _importe = Total(1)

                        ' The exempt part is limited by the remaining weekly cap. With a cap of
                        ' 500, an eligible 300 is fully exempt and leaves 200, while an eligible
                        ' 600 exempts 500 and leaves 0.
                        If _importe >= sexenal_ Then
                            mCON.Item("EX10").Total += sexenal_
                            mCON.Item("10").Exento += sexenal_
                            mCON.Item("10").Gravado = mCON.Item("10").Total - mCON.Item("10").Exento
                            sexenal_ = 0
                        Else
                            mCON.Item("EX10").Total += Total(1)
                            mCON.Item("10").Exento += Total(1)
                            mCON.Item("10").Gravado = mCON.Item("10").Total - mCON.Item("10").Exento
                            sexenal_ -= Total(1)
                            sexenal_ = IIf(sexenal_ <= 0, 0, sexenal_)
                        End If

                        Total = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, his.HorasExtraTriples)
                        mCON.Item("11").Cap1 += his.HorasExtraTriples
                        mCON.Item("11").Total += Total(0)
                        ' Triple-time pay is added to PGR1 here through index 2, whereas the 10,
                        ' 17, 18 and 10C totals are not added to PGR1 in this method.
                        mCON.Item("PGR1").Total += Total(2)
                        ' Triple time is entirely taxable.
                        mCON.Item("11").Exento = 0
                        mCON.Item("11").Gravado = mCON.Item("11").Total - mCON.Item("11").Exento

                        Total = SUB_FESTIVO_(mTRABAJADOR, mPERIODO2, his.FestivoActual, 0, nSemana, _acu)
                        mCON.Item("17").Cap1 += his.FestivoActual
                        mCON.Item("17").Total += Total(0)
                        _acu += Total(3)
                        _importe = Total(1)

                        ' Holiday exemption draws from whatever cap double time left. With 200
                        ' remaining and an eligible 250, 200 is exempt and the cap drops to 0.
                        If _importe >= sexenal_ And sexenal_ > 0 Then
                            mCON.Item("EX17").Total += sexenal_
                            mCON.Item("17").Exento += sexenal_
                            mCON.Item("17").Gravado = mCON.Item("17").Total - mCON.Item("17").Exento
                            sexenal_ = 0
                        ElseIf _importe > 0 And sexenal_ > 0 And _importe < sexenal_ Then
                            mCON.Item("EX17").Total += Total(1)
                            mCON.Item("17").Exento += Total(1)
                            mCON.Item("17").Gravado = mCON.Item("17").Total - mCON.Item("17").Exento
                            sexenal_ -= Total(1)
                            sexenal_ = IIf(sexenal_ <= 0, 0, sexenal_)
                        ElseIf mCON.Item("17").Total <> 0 And _importe > 0 Then
                            mCON.Item("EX17").Total += 0.01
                            mCON.Item("17").Exento += 0.01
                            mCON.Item("17").Gravado = mCON.Item("17").Total - mCON.Item("17").Exento
                        End If

                        Total = SUB_DESCANSO_(mTRABAJADOR, mPERIODO2, his.DescansoActuales, 0, nSemana, _acu)
                        mCON.Item("18").Cap1 += his.DescansoActuales
                        mCON.Item("18").Total += Total(0)
                        _acu += Total(3)
                        _importe = Total(1)

                        ' Rest-day pay draws from the same weekly cap after holiday pay, following
                        ' the same three cases.
                        If _importe >= sexenal_ And sexenal_ > 0 Then
                            mCON.Item("EX18").Total += sexenal_
                            mCON.Item("18").Exento += sexenal_
                            mCON.Item("18").Gravado = mCON.Item("18").Total - mCON.Item("18").Exento
                            sexenal_ = 0
                        ElseIf _importe > 0 And sexenal_ > 0 And _importe < sexenal_ Then
                            mCON.Item("EX18").Total += Total(1)
                            mCON.Item("18").Exento += Total(1)
                            mCON.Item("18").Gravado = mCON.Item("18").Total - mCON.Item("18").Exento
                            sexenal_ -= Total(1)
                            sexenal_ = IIf(sexenal_ <= 0, 0, sexenal_)
                        ElseIf mCON.Item("18").Total <> 0 And _importe > 0 Then
                            mCON.Item("EX18").Total += 0.01
                            mCON.Item("18").Exento += 0.01
                            mCON.Item("18").Gravado = mCON.Item("18").Total - mCON.Item("18").Exento
                        End If

                        ' The fixed-overtime exemption is taken from index 1 in full, is neither
                        ' limited by nor reduces the weekly cap, and is counted in EX10 together
                        ' with double time.
                        Total = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO2, his.HorasExtra_fijas, 0, nSemana, _acu)     'notar que le envio mPERIODO completo por las prestaciones
                        mCON.Item("10C").Cap1 += his.HorasExtra_fijas
                        mCON.Item("10C").Total += Total(0)
                        mCON.Item("EX10").Total += Total(1)
                        mCON.Item("10C").Exento += Total(1)
                        mCON.Item("10C").Gravado = mCON.Item("10C").Total - mCON.Item("10C").Exento
                        _acu += Total(3)
                        semana = his.Semana
                    End If
                End With
            Next
            ' EXEN is not reset here, so these exemptions add to whatever other concepts already
            ' put in it.
            With mCON
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Indexes 0 and 2 both hold pay at three times the hourly rate; indexes 1 and 3 stay zero, so
    ''' triple time never adds exemption or _acu. SueldoDiario 240 and 2 hours give 240 / 8 * 3 * 2
    ''' = 180, and zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim _total(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    _total(0) = .SueldoDiario / 8 * 3 * Horas
                    _total(2) = _total(0)
                    _total(2) = _total(0)
                End If
            End With
            ' On an exception the function ends without Return and yields Nothing after the
            ' message. The caller's indexing then fails inside the Try of p_10_HORAS_EXTRAS_.
            Return _total
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

End Class
