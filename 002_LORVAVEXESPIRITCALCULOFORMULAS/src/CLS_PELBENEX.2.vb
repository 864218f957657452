' Computes payroll perception concepts for one worker and period, each method working on one
' concept code in the shared mCONCEPTOS collection. A method sets that concept's Total either from
' the captured values Cap1, Cap2 or Cap3 when Capturado is set, or from a formula using
' SueldoDiario and day counters held in other concepts. Each method then adds the Total into the
' running "PGR1" accumulator, sets Exento to zero and makes Gravado equal to Total. Because PGR1
' only accumulates, each method must run once per calculation; p_06, p_07 and p_07B read DPEND and
' other day counters, which must already be filled. Results travel only through mCONCEPTOS, since
' every method returns Nothing.
Imports LORVAVEX
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient
Imports System.Windows.Forms


Imports LORVAVEX.ESPIRIT.CALCULO.DATA
Imports LORVAVEX.ESPIRIT.CALCULO.TABLAS

Partial Public Class CLS_PELBENEX : Implements I_FORMULARIO

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2, Cap3 in that order, so Cap1=0, Cap2=500, Cap3=300
    ''' gives a Total of 500; if all three are zero, Total keeps whatever it already held.
    ''' </summary>
    Public Function p_03_Comisiones(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO,
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        mANUALES As CLS_COLLECTION_CONCEPTOS,
        mSALDOS As CLS_SALDOS_COLLECTION,
        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' mCALCULO is never assigned here, so the function returns Nothing.
        Dim mCALCULO As Object = Nothing
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0.0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0.0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0.0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' PGR1 is a running sum across all concept methods, so calling this twice would
                ' add the 03 amount twice.
                .Item("PGR1").Total += .Item("03").Total

                ' With Exento fixed at zero, the whole amount ends up in Gravado.
                .Item("03").Exento = 0.0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With

        Catch ex As Exception
            ' Any exception shows a message box and the function still returns; changes made to
            ' mCONCEPTOS before the failing step stay in place.
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try

        Return mCALCULO
    End Function

    ''' <summary>
    ''' When captured, Cap1 is a count priced at gPARAMS02.CuartosExtras and Cap2 is added as a
    ''' direct amount; Cap1=2, CuartosExtras=150, Cap2=50 gives 350.
    ''' </summary>
    Public Function p_04_CuartosExtras(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO,
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        mANUALES As CLS_COLLECTION_CONCEPTOS,
        mSALDOS As CLS_SALDOS_COLLECTION,
        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCALCULO As Object = Nothing
        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                    ' Cap2 is added even when Cap1 is zero, in which case it goes on top of the
                    ' Total the concept already held.
                    .Item("04").Total += .Item("04").Cap2
                End If
                .Item("PGR1").Total += .Item("04").Total

                .Item("04").Exento = 0.0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

        Return mCALCULO
    End Function
    ''' <summary>
    ''' A captured Cap1 is copied as the amount; when not captured, Total keeps its prior value and
    ''' is still added to PGR1.
    ''' </summary>
    Public Function p_04A_DESPENSA_CONTRATO(mTRABAJADOR As CLS_TRABAJADORc,
       mPERIODO As CLS_PERIODO,
       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
       mANUALES As CLS_COLLECTION_CONCEPTOS,
       mSALDOS As CLS_SALDOS_COLLECTION,
       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCALCULO As Object = Nothing
        Try
            With mCONCEPTOS
                mTRABAJADOR = mTRABAJADOR
                'p_04A DESPENSA DE CONTRATO 
                'Despensa de ley
                If .Item("04A").Capturado Then
                    .Item("04A").Total = .Item("04A").Cap1
                End If
                .Item("PGR1").Total += .Item("04A").Total

                .Item("04A").Exento = 0.0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_04A_DESPENSA_CONTRATO : " & ex.Message)
        End Try

        Return mCALCULO
    End Function
    ''' <summary>
    ''' Picks the pending days in priority order: captured DPEND days, then a captured 05 amount,
    ''' then an automatic count for a worker newly hired or rehired.
    ''' </summary>
    Public Function p_05_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO,
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        mANUALES As CLS_COLLECTION_CONCEPTOS,
        mSALDOS As CLS_SALDOS_COLLECTION,
        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCALCULO As Object = Nothing
        Try
            With mCONCEPTOS
                mPERIODO = mPERIODO
                Dim mNDIAS As Double
                ' Both DPEND and 05 start from zero on every call, so any amount placed in
                ' DPEND.Total earlier is replaced here.
                .Item("DPEND").Total = 0.0
                .Item("05").Total = 0.0
                If .Item("DPEND").Capturado Then
                    mNDIAS = .Item("DPEND").Cap1
                    .Item("DPEND").Total = mNDIAS
                    ' Storing the day count in 05.Cap1 keeps the days next to the amount;
                    ' DPEND.Cap1=3 with SueldoDiario=400 gives a Total of 1200.
                    .Item("05").Cap1 = mNDIAS
                    .Item("05").Total = (mNDIAS * mTRABAJADOR.SueldoDiario)
                ' A captured 05 with Cap2 of zero leaves Total at the zero set above.
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap2 <> 0.0 Then
                        .Item("05").Total = .Item("05").Cap2
                    End If
                Else
                    'x si no hay percepciones en el periodo anterior y verificar si hay remuneraciones ó algun movimiento antes de la fecha de reingreso ó alta 
                    If mTRABAJADOR.PercPeriodoAnt = 0.0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        ' Vacacion se paga entre la fecha último movimiento y la fecha final del periodo anterior 
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            'dias vacacionales 
                            mNDIAS = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("DPEND").Total = mNDIAS
                            .Item("05").Cap1 = mNDIAS
                            .Item("05").Total = (mNDIAS * mTRABAJADOR.SueldoDiario)
                        End If
                    End If
                End If

                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0.0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try

        Return mCALCULO
    End Function
    ''' <summary>
    ''' The captured Cap1 is taken as the amount; when not captured, the prior Total is kept and
    ''' still added to PGR1.
    ''' </summary>
    Public Function P_05A_DESC_FESTIVO_VAC(mTRABAJADOR As CLS_TRABAJADORc,
       mPERIODO As CLS_PERIODO,
       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
       mANUALES As CLS_COLLECTION_CONCEPTOS,
       mSALDOS As CLS_SALDOS_COLLECTION,
       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCALCULO As Object = Nothing
        Try
            With mCONCEPTOS
                'Se estan cobrando festivos, domingos... o vacaciones... bonos... y multiplica los dias rescindidos...
                'Se debe calcular antes que dias pendientes.
                If .Item("05A").Capturado Then
                    .Item("05A").Total = .Item("05A").Cap1
                End If
                .Item("PGR1").Total += .Item("05A").Total

                .Item("05A").Exento = 0.0
                .Item("05A").Gravado = .Item("05A").Total - .Item("05A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("P_05A_DESC_FESTIVO_VAC : " & ex.Message)
        End Try

        Return mCALCULO
    End Function
    ''' <summary>
    ''' Pays Cap1 returned days at SueldoDiario and adds the same days to DPEND; Cap1=2 with
    ''' SueldoDiario=300 gives 600 and raises DPEND by 2.
    ''' </summary>
    Public Function P_05B_DEVOLUCION_DIAS(mTRABAJADOR As CLS_TRABAJADORc,
       mPERIODO As CLS_PERIODO,
       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
       mANUALES As CLS_COLLECTION_CONCEPTOS,
       mSALDOS As CLS_SALDOS_COLLECTION,
       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCALCULO As Object = Nothing
        Try
            With mCONCEPTOS
                'Se debe calcular antes que dias pendientes.
                If .Item("05B").Capturado Then
                    If .Item("05B").Cap1 <> 0.0 Then
                        .Item("05B").Total = mTRABAJADOR.SueldoDiario * .Item("05B").Cap1
                        ' Raising DPEND.Total lets these days enter the day sums read by p_06,
                        ' p_07 and p_07B.
                        .Item("DPEND").Total += .Item("05B").Cap1
                    Else
                        ' A captured Cap1 of zero sets Total to zero explicitly; when not
                        ' captured, the prior Total is kept.
                        .Item("05B").Total = 0
                    End If
                End If
                .Item("PGR1").Total += .Item("05B").Total
                .Item("05B").Exento = 0.0
                .Item("05B").Gravado = .Item("05B").Total - .Item("05B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("P_05B_DEVOLUCION_DIAS : " & ex.Message)
        End Try

        Return mCALCULO
    End Function
    ''' <summary>
    ''' Day sum is read once on entry from DVIG, DVAC, DPEND and DIASC, so those concepts must be
    ''' final before this runs.
    ''' </summary>
    Public Function p_06_IncentivoProductividad(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO,
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        mANUALES As CLS_COLLECTION_CONCEPTOS,
        mSALDOS As CLS_SALDOS_COLLECTION,
        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCALCULO As Object = Nothing
        Try
            With mCONCEPTOS
                mTRABAJADOR = mTRABAJADOR
                Dim mTOTAL As Double
                Dim mDIAS As Double = mCONCEPTOS.Item("DVIG").Total +
                                      mCONCEPTOS.Item("DVAC").Total +
                                      mCONCEPTOS.Item("DPEND").Total +
                                      mCONCEPTOS.Item("DIASC").Total

                ' A captured Cap1 overrides the formula; otherwise the formula applies only to
                ' TipoFactor "SA" with a listed ClavePuesto, and any other worker keeps the prior
                ' Total.
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                Else
                    If mTRABAJADOR.TipoFactor.Trim = "SA" Then
                        ' A nonzero InStr position means the trimmed ClavePuesto text occurs
                        ' as a whole entry in this list string.
                        If InStr(",00203,00204,00205,00402,00403,00404,01306,01307,01308,02812,02813,02814,03101,03102,03103,04510,04511,04512,06002,06003,06004,06301,06302,06303,06602,06614,06905,06906,06907,07607,07608,07609,07706,07707,07708,14201,14202,14203,14801,14802,14803,01865,01864,01863,01866,01867,01868,01869,018610,018611,06641,2010,2011,2012,20203,20206,20207,01306,01307,01308,01401,01402,01403,", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                            ' Incentive is ten percent of the salary earned over the summed days;
                            ' SueldoDiario=500 over 15 days gives 7500, then 750.
                            mTOTAL = (mTRABAJADOR.SueldoDiario) * mDIAS
                            mTOTAL = mTOTAL * 0.1
                            .Item("06").Total = mTOTAL
                        End If
                    End If
                End If

                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0.0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_06_IncentivoProductividad : " & ex.Message)
        End Try

        Return mCALCULO
    End Function
    ''' <summary>
    ''' Same eligibility shape as p_06, but the amount is a fixed 133 prorated by summed days over
    ''' the period length.
    ''' </summary>
    Public Function p_07_PremioEficiencia(mTRABAJADOR As CLS_TRABAJADORc,
       mPERIODO As CLS_PERIODO,
       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
       mANUALES As CLS_COLLECTION_CONCEPTOS,
       mSALDOS As CLS_SALDOS_COLLECTION,
       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCALCULO As Object = Nothing
        Try
            With mCONCEPTOS
                mTRABAJADOR = mTRABAJADOR
                mPERIODO = mPERIODO
                Dim mTOTAL As Double
                Dim mDIAS As Double = mCONCEPTOS.Item("DVIG").Total +
                                      mCONCEPTOS.Item("DVAC").Total +
                                      mCONCEPTOS.Item("DPEND").Total +
                                      mCONCEPTOS.Item("DIASC").Total

                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                Else
                    If mTRABAJADOR.TipoFactor.Trim = "SA" Then
                        ' This list differs from the one in p_06 by also holding 00602 and 04509.
                        If InStr(",00203,00204,00205,00402,00403,00404,00602,01306,01307,01308,02812,02813,02814,03101,03102,03103,04509,04510,04511,04512,06002,06003,06004,06301,06302,06303,06602,06614,06905,06906,06907,07607,07608,07609,07706,07707,07708,14201,14202,14203,14801,14802,14803,01865,01864,01863,01866,01867,01868,01869,018610,018611,06641,2010,2011,2012,20203,20206,20207,01306,01307,01308,01401,01402,01403,", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                            ' With Dias=15, 15 days give 133 and 10 days give about 88.67; Dias of
                            ' zero gives a non-finite Double rather than an exception.
                            mTOTAL = (133 / mPERIODO.Dias) * mDIAS
                            .Item("07").Total = mTOTAL
                        End If
                    End If
                End If

                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0.0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_07_PremioEficiencia : " & ex.Message)
        End Try

        Return mCALCULO
    End Function
    ''' <summary>
    ''' Counts paid days from five counters, caps them at the period length, then adds pending days,
    ''' so pending days can push the count past Dias.
    ''' </summary>
    Public Function p_07B_PremioEficienciaSumSet(mTRABAJADOR As CLS_TRABAJADORc,
       mPERIODO As CLS_PERIODO,
       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
       mANUALES As CLS_COLLECTION_CONCEPTOS,
       mSALDOS As CLS_SALDOS_COLLECTION,
       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCALCULO As Object = Nothing
        Try
            With mCONCEPTOS
                mTRABAJADOR = mTRABAJADOR
                mPERIODO = mPERIODO
                Dim mTOTAL As Double
                Dim mNDIAS As Double = mPERIODO.Dias
                Dim mCONTADOR = mCONCEPTOS.Item("DVIG").Total +
                                      mCONCEPTOS.Item("DVAC").Total +
                                      mCONCEPTOS.Item("DIASC").Total +
                                      mCONCEPTOS.Item("DIASZ").Total +
                                      mCONCEPTOS.Item("SEPD").Total
                ' Cap example: Dias=15 and a sum of 17 give 15; DPEND=2 then brings the count to
                ' 17.
                mCONTADOR = IIf(mCONTADOR > mNDIAS, mNDIAS, mCONTADOR)
                mCONTADOR += mCONCEPTOS.Item("DPEND").Total

                ' Negative counts, for instance from negative DPEND, are floored at zero so the
                ' amount is never negative.
                mCONTADOR = IIf(mCONTADOR < 0, 0, mCONTADOR)


                If .Item("07B").Capturado Then
                    .Item("07B").Total = .Item("07B").Cap1
                Else
                    ' Eligibility here is by department "045" and the two puestos 04509 and 04521,
                    ' not by TipoFactor.
                    If mTRABAJADOR.ClaveDepartamento.Trim = "045" Then
                        ' The InStr position is used directly as the condition, so any nonzero
                        ' position counts as a match.
                        If InStr(",04509,04521,", "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                            ' Dias=15 and a count of 17 give about 150.73.
                            mTOTAL = (133 / mPERIODO.Dias) * mCONTADOR
                            .Item("07B").Total = mTOTAL
                        End If
                    End If
                End If

                .Item("PGR1").Total += .Item("07B").Total
                .Item("07B").Exento = 0.0
                .Item("07B").Gravado = .Item("07B").Total - .Item("07B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_07B_PremioEficienciaSumSet : " & ex.Message)
        End Try

        Return mCALCULO
    End Function
    ''' <summary>
    ''' Captured Cap1 is priced at twice SueldoDiario and Cap2 is added as an amount; Cap1=1,
    ''' SueldoDiario=300, Cap2=20 gives 620. When not captured, the prior Total is kept.
    ''' </summary>
    Public Function p_08_DescDespensa(mTRABAJADOR As CLS_TRABAJADORc,
       mPERIODO As CLS_PERIODO,
       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
       mANUALES As CLS_COLLECTION_CONCEPTOS,
       mSALDOS As CLS_SALDOS_COLLECTION,
       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCALCULO As Object = Nothing
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = (.Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2)) + .Item("08").Cap2
                End If

                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0.0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try

        Return mCALCULO
    End Function
    ''' <summary>
    ''' Prices each unworked hour at an eighth of SueldoDiario and negates it; SueldoDiario=400 and
    ''' Cap1=3 hours give -150.
    ''' </summary>
    Public Function p_09_HorasNoTrabajadas(mTRABAJADOR As CLS_TRABAJADORc,
       mPERIODO As CLS_PERIODO,
       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
       mANUALES As CLS_COLLECTION_CONCEPTOS,
       mSALDOS As CLS_SALDOS_COLLECTION,
       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCALCULO As Object = Nothing
        Try
            With mCONCEPTOS
                If .Item("09").Capturado Then
                    If .Item("09").Cap1 <> 0.0 Then
                        .Item("09").Total = ((mTRABAJADOR.SueldoDiario / 8) * .Item("09").Cap1) * -1
                    Else
                        .Item("09").Total = 0
                    End If
                End If
                ' Because Total is negative, adding it lowers PGR1, and Gravado also comes out
                ' negative.
                .Item("PGR1").Total += .Item("09").Total
                .Item("09").Exento = 0.0
                .Item("09").Gravado = .Item("09").Total - .Item("09").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_09_HorasNoTrabajadas : " & ex.Message)
        End Try

        Return mCALCULO
    End Function
End Class
