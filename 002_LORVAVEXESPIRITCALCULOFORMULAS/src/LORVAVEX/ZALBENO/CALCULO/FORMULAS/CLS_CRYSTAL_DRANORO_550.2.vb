' Computes several payroll concepts for one worker and one period by reading and writing entries
' of a shared concept collection, keyed by code such as "45", "PGR1" or "51". Inputs come from
' that collection, from month-to-date accumulated figures in a second collection, and from
' settings in gPARAMS02. The perception methods set each concept's Total, Exento and Gravado;
' p_45, p_50 and p_56B also add a taxable part into PSGR or PGR1. d_51_ISPT_ then turns PGR1 plus
' PSGR into withholding spread over IMP1, CRED, 51 and 51A, so the perception methods must run
' before it for their amounts to be taxed. Every method catches its own exceptions, shows a
' message box and returns normally, leaving the collection only partly updated.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.SqlClient
Imports LORVAVEX.ZALBENO.CRC

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS


    Partial Public Class CLS_CRYSTAL_DRANORO_550
        Implements I_FORMULARIO


        ''' <summary>
        ''' Sets concept 45 and its exempt share, copies that exempt share into 49 and EX49, and
        ''' adds the taxable excess to PSGR. The amount is either the captured Cap1 or comes from a
        ''' rule chosen by CategoriaFactor, ClaveCompania and TipoFactor.
        ''' </summary>
        Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Dim mT As CLS_TRABAJADORc
            Try

                Dim mPeriodo0 As CLS_PERIODO = mPERIODO
                mT = mTRABAJADOR
                Dim mCON As CLS_COLLECTION_CONCEPTOS
                mCON = mCONCEPTOS
                Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim mImporteVAles As Double
                Dim mFactor As Double
                Dim mDIAS_ As Double
                Dim mDiasAcumuladoPagados As Double
                Dim mDiasTotalMes As Double


                ' Paid days in this period. Example: DVIG 15, DAUS 2 and DIASO 1, with the others
                ' zero, give 15 - (2 - 1) = 14, so DIASO days are added back against the absences.
                mDIAS_ = mCON.Item("DVIG").Total + mCON.Item("DVAC").Total + mCON.Item("SEPD").Total + mCON.Item("DPEND").Total
                mDIAS_ = mDIAS_ - (mCON.Item("DAUS").Total - mCON.Item("DIASO").Total)
                ' A worker hired inside the period is paid from the hire date instead. Example:
                ' hired on the 10th with FechaFinal on the 15th gives DateDiff 5 + 1 = 6 days,
                ' which replaces the day total above.
                If mT.FechaIngreso >= mPeriodo0.FechaInicial And mT.FechaIngreso <= mPeriodo0.FechaFinal Then
                    mDIAS_ = DateDiff(DateInterval.Day, mT.FechaIngreso, mPeriodo0.FechaFinal) + 1
                End If
                'segunda parte sirve para calcular los dias acumulad
                mDiasAcumuladoPagados = mANU.Item("DVIG").AcumuladoMensual + mANU.Item("DVAC").AcumuladoMensual + mANU.Item("SEPD").AcumuladoMensual + mANU.Item("DPEND").AcumuladoMensual
                mDiasAcumuladoPagados = mDiasAcumuladoPagados - (mANU.Item("DAUS").AcumuladoMensual - mANU.Item("DIASO").AcumuladoMensual)

                ' Combines this period's days with the days already paid earlier in the month,
                ' which are computed by the same formula from the accumulated figures. The
                ' month-end rules for companies 006, 002 and 003 prorate over this combined
                ' figure.
                mDiasTotalMes = mDIAS_ + mDiasAcumuladoPagados
                Dim y As Double
                Dim mUma As Double
                Dim mUmaLey As Double
                Dim mImporteTope As Double
                Dim mImporteCap As Double
                Dim mDiasMesActual As Integer
                ' Calendar days of the month that contains FechaInicial, for example 31 for a
                ' period starting in March. Several of the company rules below use it as a
                ' divisor.
                mDiasMesActual = System.DateTime.DaysInMonth(DateAndTime.Year(mPeriodo0.FechaInicial), DateAndTime.Month(mPeriodo0.FechaInicial))

                ' Two separate switches are used. The string flag AplicaUma picks the base for the
                ' tope on the next lines, and the boolean Exento_UMA picks the base for the exempt
                ' cap.
                mUma = IIf(mCON.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                mUmaLey = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Tope on the amount itself. Example: mUma 100 and DPEND 0 give 100 × 15 = 1500.
                mImporteTope = mUma * (15 + mCON.Item("DPEND").Total)
                ' Exempt cap for the month, reduced by what EX49 has already accumulated and
                ' floored at zero. Example: mUmaLey 100 gives 3000; with 1200 already accumulated,
                ' 1800 remains; with 3500 accumulated, the cap is 0.
                mImporteCap = mUmaLey * 30
                mImporteCap = mImporteCap - mANU.Item("EX49").AcumuladoMensual
                mImporteCap = IIf(mImporteCap <= 0, 0, mImporteCap)

                mImporteVAles = 0
                ' A captured amount bypasses mImporteTope and is limited only by the exempt cap. A
                ' captured Cap1 of zero leaves the amount at 0, so nothing is written below.
                If mCON.Item("45").Capturado = True Then
                    If mCON.Item("45").Cap1 <> 0 Then
                        mImporteVAles = mCON.Item("45").Cap1
                    Else
                        mImporteVAles = 0
                    End If
                    If mImporteVAles > mImporteCap Then
                        y = mImporteCap
                    Else
                        y = mImporteVAles
                    End If
                Else


                    'en la conexion 1 no pone  vales de despensa 

                    If mT.CategoriaFactor.Trim = "S" Then
                        ' Companies outside this list use a factor of SueldoDiario × days. The
                        ' listed companies use fixed amounts, and any case not matched below
                        ' leaves the amount at 0.
                        If mT.ClaveCompania.Trim <> "009" And mT.ClaveCompania.Trim <> "012" And mT.ClaveCompania.Trim <> "002" And mT.ClaveCompania.Trim <> "003" And mT.ClaveCompania.Trim <> "006" Then
                            mFactor = gPARAMS02.ValesDespensaSp
                            mImporteVAles = mT.SueldoDiario * mDIAS_ * mFactor
                        Else
                            ' Fixed monthly amounts prorated by calendar days. Example: 135 over a
                            ' 30-day month for 15 days gives 67.5. A TipoFactor other than SPB or
                            ' SNB for company 009 yields 0.
                            If mT.ClaveCompania.Trim = "009" And mT.TipoFactor.Trim = "SPB" Then mImporteVAles = (135 / mDiasMesActual) * mDIAS_
                            If mT.ClaveCompania.Trim = "009" And mT.TipoFactor.Trim = "SNB" Then mImporteVAles = (350 / mDiasMesActual) * mDIAS_
                            ' Company 012 divides by the period's Dias rather than the calendar
                            ' month, and counts DIASO days on top of mDIAS_.
                            If mT.ClaveCompania.Trim = "012" Then mImporteVAles = (gPARAMS02.ValesDespensaSc / mPeriodo0.Dias) * (mDIAS_ + mCON.Item("DIASO").Total)
                            ' Only at month end, and only the part of 250 not yet paid this month
                            ' is spread over the combined month days. Example: 100 accumulated, a
                            ' 30-day month and 30 days give (150 / 30) × 30 = 150.
                            If mT.ClaveCompania.Trim = "006" And mPeriodo0.IsMesFin = True Then
                                Dim al As Double
                                al = 250 - mANU.Item("45").AcumuladoMensual
                                mImporteVAles = (al / mDiasMesActual) * mDiasTotalMes
                            End If
                            ' Flat amounts at month end. SPA qualifies at 21 or more combined
                            ' days, while SNA needs more than 21; below those thresholds the
                            ' amount stays 0.
                            If mT.ClaveCompania.Trim = "002" And mPeriodo0.IsMesFin = True And mT.TipoFactor.Trim = "SPA" And mDiasTotalMes >= 21 Then
                                mImporteVAles = 440
                            End If
                            If mT.ClaveCompania.Trim = "002" And mPeriodo0.IsMesFin = True And mT.TipoFactor.Trim = "SNA" And mDiasTotalMes > 21 Then
                                mImporteVAles = 470
                            End If
                            If mT.ClaveCompania.Trim = "003" And mPeriodo0.IsMesFin = True Then mImporteVAles = (530 / mDiasMesActual) * mDiasTotalMes
                        End If
                    Else


                        ' Outside category S, every company except 009 gets SueldoDiario × (days +
                        ' DIASO) × ValesDespensaCp. Company 009 uses a fixed 0.08 factor on mDIAS_
                        ' only.
                        If mT.ClaveCompania.Trim <> "009" Then
                            mFactor = gPARAMS02.ValesDespensaCp
                            mImporteVAles = mT.SueldoDiario * (mDIAS_ + mCON.Item("DIASO").Total) * mFactor
                        Else
                            If mT.ClaveCompania.Trim = "009" Then mImporteVAles = mT.SueldoDiario * 0.08 * mDIAS_
                        End If
                    End If
                    ' The computed amount is first limited by the tope. Whatever the cap then
                    ' leaves becomes the exempt share y.
                    If mImporteVAles > mImporteTope Then mImporteVAles = mImporteTope
                    If mImporteVAles > mImporteCap Then
                        y = mImporteCap
                    Else
                        y = mImporteVAles
                    End If
                End If

                ' Only a positive amount writes anything; otherwise 45, 49, EX49 and PSGR are left
                ' as they were. Example: an amount of 2000 with a cap of 1800 sets Exento 1800 and
                ' adds 200 to PSGR.
                If mImporteVAles > 0 Then
                    mCON.Item("45").Total = mImporteVAles
                    mCON.Item("45").Exento = y
                    mCON.Item("49").Total = y
                    mCON.Item("EX49").Total = y
                    mCON.Item("PSGR").Total += mCON.Item("45").Total - mCON.Item("45").Exento
                End If
            Catch ex As Exception
                MessageBox.Show("p_45_VALES_DESPENSA_ (" & mT.Clave.Trim & "): " & ex.Message)
            End Try

        End Function
        ''' <summary>
        ''' Recomputes concept 45A from zero as a prorated captured amount or, for company 006
        ''' category C, from salary. The whole result is taxable, and it is not added to PGR1 or
        ''' PSGR.
        ''' </summary>
        Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try
                Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mT As CLS_TRABAJADORc = mTRABAJADOR
                Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPERIODO0 As CLS_PERIODO
                mPERIODO0 = mPERIODO
                ' Resetting first means that any worker matching none of the branches below ends
                ' with a total of 0.
                mCON.Item("45A").Total = 0
                mT.LoadKardexBasico()


                Dim mDiasMesActual As Double
                mDiasMesActual = System.DateTime.DaysInMonth(DateAndTime.Year(mPERIODO0.FechaInicial), DateAndTime.Month(mPERIODO0.FechaInicial))

                Dim DiasPagados As Double
                ' Paid days for this period: absences are subtracted and DIASO days are added.
                ' DiasPagadosRenvero repeats the same sum over the month's accumulated figures.
                DiasPagados = mCON.Item("DVIG").Total + mCON.Item("DVAC").Total + mCON.Item("SEPD").Total + mCON.Item("DPEND").Total
                DiasPagados = DiasPagados - mCON.Item("DAUS").Total
                DiasPagados = DiasPagados + mCON.Item("DIASO").Total

                Dim DiasPagadosRenvero As Double
                DiasPagadosRenvero = mANU.Item("DVIG").AcumuladoMensual + mANU.Item("DVAC").AcumuladoMensual + mANU.Item("SEPD").AcumuladoMensual + mANU.Item("DPEND").AcumuladoMensual
                DiasPagadosRenvero = DiasPagadosRenvero - mANU.Item("DAUS").AcumuladoMensual
                DiasPagadosRenvero = DiasPagadosRenvero + mANU.Item("DIASO").AcumuladoMensual

                'sirve para obtener el total de lso dias 

                Dim diasmes As Double
                diasmes = DiasPagados + DiasPagadosRenvero

                Dim cantidaduma1 As Double
                'aqui entra si aplica uma y si aplica
                Dim mUMA As Double
                mUMA = IIf(mCON.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                cantidaduma1 = mUMA * DiasPagados

                ' A captured Cap1 is a monthly figure prorated by paid days. Category C divides by
                ' a fixed 30; other categories divide by the calendar days of the month.
                If mCON.Item("45A").Capturado = True Then

                    If mT.ClaveCompania.Trim = "001" Or mT.ClaveCompania.Trim = "004" Then
                        If mT.CategoriaFactor.Trim = "C" Then
                            ' Example: Cap1 600 with 15 paid days gives 600 / 30 × 15 = 300 for
                            ' category C. A non-C worker in a 31-day month gets 600 / 31 × 15 ≈
                            ' 290.32.
                            mCON.Item("45A").Total = mCON.Item("45A").Cap1 / 30 * DiasPagados
                        Else
                            mCON.Item("45A").Total = mCON.Item("45A").Cap1 / mDiasMesActual * DiasPagados
                        End If
                    End If

                    ' Company 005 is prorated only for branch 005 or branch 012; its other
                    ' branches keep the 0 set above.
                    If mT.ClaveCompania.Trim = "005" And mT.ClaveSucursal.Trim = "005" Then
                        If mT.CategoriaFactor.Trim = "C" Then
                            mCON.Item("45A").Total = mCON.Item("45A").Cap1 / 30 * DiasPagados

                        Else
                            mCON.Item("45A").Total = mCON.Item("45A").Cap1 / mDiasMesActual * DiasPagados

                        End If
                    End If


                    If mT.ClaveCompania.Trim = "005" And mT.ClaveSucursal.Trim = "012" Then


                        If mT.CategoriaFactor.Trim = "C" Then
                            mCON.Item("45A").Total = mCON.Item("45A").Cap1 / 30 * DiasPagados
                        Else
                            mCON.Item("45A").Total = mCON.Item("45A").Cap1 / mDiasMesActual * DiasPagados

                        End If
                    End If


                    If mT.ClaveCompania.Trim = "002" Or mT.ClaveCompania.Trim = "003" Then

                        If mT.CategoriaFactor.Trim = "C" Then
                            mCON.Item("45A").Total = mCON.Item("45A").Cap1 / 30 * DiasPagados
                        Else
                            mCON.Item("45A").Total = mCON.Item("45A").Cap1 / mDiasMesActual * DiasPagados
                        End If
                    End If

                    ' For company 006, only category S is prorated; a captured amount for category
                    ' C stays 0.
                    If mT.ClaveCompania.Trim = "006" Then

                        If mT.CategoriaFactor.Trim = "S" Then
                            mCON.Item("45A").Total = mCON.Item("45A").Cap1 / mDiasMesActual * DiasPagados
                        End If
                    End If

                ElseIf mT.ClaveCompania.Trim = "006" Then

                    ' For company 006 category C without a capture, 10% of SueldoDiario per paid
                    ' day is capped at mUMA × days, rounded to whole units. Example: SueldoDiario
                    ' 500 over 15 days gives 750, under a cap of 1500 when mUMA is 100.
                    If mT.CategoriaFactor.Trim = "C" Then

                        mUMA = IIf(mCON.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        cantidaduma1 = mUMA * DiasPagados
                        cantidaduma1 = Math.Round(cantidaduma1, 0)

                        mCON.Item("45A").Total = mT.SueldoDiario * 0.1 * DiasPagados
                        If mCON.Item("45A").Total > cantidaduma1 Then
                            mCON.Item("45A").Total = cantidaduma1
                        End If

                    End If

                End If

                ' Exento is fixed at zero, so Gravado always equals Total.
                mCON.Item("45A").Exento = 0 'gravado es el importe completo
                mCON.Item("45A").Gravado = mCON.Item("45A").Total - mCON.Item("45A").Exento

            Catch ex As Exception
                MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets concept 46 only when gPARAMS02.Subsidio_Incap is nonzero. The first nonzero capture
        ''' wins, and the setting's value decides whether the amount is taxable or exempt.
        ''' </summary>
        Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mT As CLS_TRABAJADORc = mTRABAJADOR

                If gPARAMS02.Subsidio_Incap <> 0 Then

                    ' Cap1 is multiplied by 40% of SueldoDiario, Cap2 by the full SueldoDiario,
                    ' and Cap3 is taken as an amount. Example: SueldoDiario 500 and Cap1 3 give
                    ' 600. With all three at zero, Total keeps its prior value.
                    If mCON.Item("46").Cap1 <> 0 Then
                        mCON.Item("46").Total = (mT.SueldoDiario * 0.4) * mCON.Item("46").Cap1
                    ElseIf mCON.Item("46").Cap2 <> 0 Then
                        mCON.Item("46").Total = mT.SueldoDiario * mCON.Item("46").Cap2
                    ElseIf mCON.Item("46").Cap3 <> 0 Then
                        mCON.Item("46").Total = mCON.Item("46").Cap3
                    End If

                    ' A value of 1 makes the whole amount taxable and 2 makes it exempt. Any other
                    ' nonzero value sets Total but leaves Exento and Gravado untouched.
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        mCON.Item("46").Exento = 0
                        mCON.Item("46").Gravado = mCON.Item("46").Total
                    End If
                    If gPARAMS02.Subsidio_Incap = 2 Then
                        mCON.Item("46").Exento = mCON.Item("46").Total
                        mCON.Item("46").Gravado = 0
                    End If

                End If

            Catch ex As Exception
                MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Takes concept 50 from the first nonzero capture, adds it to PGR1 for d_51_ISPT_ to tax,
        ''' and marks all of it taxable.
        ''' </summary>
        Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim mCON As CLS_COLLECTION_CONCEPTOS

                mCON = mCONCEPTOS

                If mCON.Item("50").Cap1 <> 0 Then
                    mCON.Item("50").Total = mCON.Item("50").Cap1
                ElseIf mCON.Item("50").Cap2 <> 0 Then
                    mCON.Item("50").Total = mCON.Item("50").Cap2
                ElseIf mCON.Item("50").Cap3 <> 0 Then
                    mCON.Item("50").Total = mCON.Item("50").Cap3
                End If

                ' PGR1 is accumulated with +=, so each call adds again. When all three captures
                ' are zero, the prior Total of 50 is what gets added.
                mCON.Item("PGR1").Total += mCON.Item("50").Total

                mCON.Item("50").Exento = 0

                mCON.Item("50").Gravado = mCON.Item("50").Total - mCON.Item("50").Exento


            Catch ex As Exception
                MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)

            End Try
        End Function

        ''' <summary>
        ''' Same pattern as p_50 for concept 56B: first nonzero capture, added to PGR1, fully
        ''' taxable. A repeated call adds to PGR1 again.
        ''' </summary>
        Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim mCON As CLS_COLLECTION_CONCEPTOS
                mCON = mCONCEPTOS
                If mCON.Item("56B").Cap1 <> 0 Then
                    mCON.Item("56B").Total = mCON.Item("56B").Cap1
                ElseIf mCON.Item("56B").Cap2 <> 0 Then
                    mCON.Item("56B").Total = mCON.Item("56B").Cap2
                ElseIf mCON.Item("56B").Cap3 <> 0 Then
                    mCON.Item("56B").Total = mCON.Item("56B").Cap3
                End If
                mCON.Item("PGR1").Total += mCON.Item("56B").Total
                mCON.Item("56B").Exento = 0
                mCON.Item("56B").Gravado = mCON.Item("56B").Total - mCON.Item("56B").Exento
            Catch ex As Exception
                MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Copies Cap1 into 890Z's Total only when the concept is captured; otherwise Total is
        ''' untouched. No exempt split is made and nothing is added to PGR1.
        ''' </summary>
        Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim mT As CLS_TRABAJADORc
                Dim mCON As CLS_COLLECTION_CONCEPTOS

                mT = mTRABAJADOR
                mCON = mCONCEPTOS

                If mCON.Item("890Z").Capturado = True Then
                    mCON.Item("890Z").Total = mCON.Item("890Z").Cap1
                End If

            Catch ex As Exception
                MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Copies Cap1 into 590Z's Total only when the concept is captured; otherwise the concept
        ''' is left as it was.
        ''' </summary>
        Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                Dim mT As CLS_TRABAJADORc
                Dim mCON As CLS_COLLECTION_CONCEPTOS

                mT = mTRABAJADOR
                mCON = mCONCEPTOS

                If mCON.Item("590Z").Capturado = True Then
                    mCON.Item("590Z").Total = mCON.Item("590Z").Cap1
                End If

            Catch ex As Exception
                MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)

            End Try

        End Function
        ''' <summary>
        ''' Sets 51B, the extra tax on amounts of 08A, 31 and 31A flagged with Reglamento 86. Each
        ''' amount is taxed at the marginal rate that its monthly share adds on top of a 30-day
        ''' salary, and a capture of 51B overrides the calculation.
        ''' </summary>
        Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            '*********************************************************************************************************************************
            Dim mImp86 As New CLS_IMPUESTOS
            Dim mImp86PTU As New CLS_IMPUESTOS
            Dim mImpReglamento As New CLS_IMPUESTOS

            Try
                Dim mCON As CLS_COLLECTION_CONCEPTOS
                mCON = mCONCEPTOS

                Dim mDiasMes As Integer

                Dim mingreso As Double
                Dim mIngresoTotal As Double
                Dim mAnual1 As Double
                Dim mAs86PTU As Double
                Dim mAs86 As Double
                Dim mImpuesto1 As Double
                Dim mImpuesto2 As Double
                Dim mDiferenciaImpuesto As Double
                Dim mAs86Prima As Double


                mDiasMes = System.DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))

                ' The base income is always 30 days of SueldoDiario, whatever the period length.
                ' mImp86.ISPT, computed on this base alone, is the reference for each difference
                ' below.
                mingreso = mTRABAJADOR.SueldoDiario * 30
                mAs86 = 0
                mAs86Prima = 0

                mImp86.CalculoReglamento113SinSubsEmp_(mingreso)

                ' A captured 51B replaces the whole calculation, and the negative floor below is
                ' then not applied.
                If mCON.Item("51B").Capturado = True Then
                    mCON.Item("51B").Total = mCON.Item("51B").Cap1
                Else

                    If mCON.Item("08A").Reglamento = 86 Then
                        mAs86PTU = mCON.Item("08A").Total
                        ' Monthly share of the amount. Example: 3650 / 365 × 30.4 = 304. If the
                        ' tax on base + 304 is 30.4 higher than on the base, the rate is 0.1 and
                        ' the extra tax on 3650 is 365.
                        mAnual1 = mAs86PTU / 365 * 30.4

                        mIngresoTotal = mingreso + mAnual1
                        mImp86PTU.CalculoReglamento113SinSubsEmp_(mIngresoTotal)

                        ' mImp86PTU is reused for all three concepts, so its ISPT is read right
                        ' after each calculation, before the next one changes it. The zero check
                        ' avoids dividing by a zero share.
                        mDiferenciaImpuesto = mImp86PTU.ISPT - mImp86.ISPT
                        If mAnual1 <> 0 Then
                            mImpuesto1 = mDiferenciaImpuesto / mAnual1
                            mAs86Prima = mAs86PTU * mImpuesto1
                        Else
                            mAs86Prima = 0
                        End If

                    Else
                        mAs86Prima = 0
                    End If

                    If mCON.Item("31").Reglamento = 86 Then

                        ' For concept 31, only the part above EX31 is taxed under this rule; 08A
                        ' and 31A use their full Total.
                        mAs86PTU = mCON.Item("31").Total - mCON.Item("EX31").Total
                        mAnual1 = mAs86PTU / 365 * 30.4

                        mIngresoTotal = mingreso + mAnual1
                        mImp86PTU.CalculoReglamento113SinSubsEmp_(mIngresoTotal)

                        mDiferenciaImpuesto = mImp86PTU.ISPT - mImp86.ISPT
                        If mAnual1 <> 0 Then
                            mImpuesto1 = mDiferenciaImpuesto / mAnual1
                            mAs86 = mAs86 + mAs86PTU * mImpuesto1
                        Else
                            mAs86 = mAs86 + 0
                        End If
                    Else
                        mAs86 = mAs86 + 0
                    End If


                    If mCON.Item("31A").Reglamento = 86 Then

                        mAs86PTU = mCON.Item("31A").Total
                        mAnual1 = mAs86PTU / 365 * 30.4

                        mIngresoTotal = mingreso + mAnual1
                        mImp86PTU.CalculoReglamento113SinSubsEmp_(mIngresoTotal)

                        mDiferenciaImpuesto = mImp86PTU.ISPT - mImp86.ISPT
                        If mAnual1 <> 0 Then
                            mImpuesto1 = mDiferenciaImpuesto / mAnual1
                            mAs86 = mAs86 + mAs86PTU * mImpuesto1
                        Else
                            mAs86 = mAs86 + 0
                        End If
                    Else
                        mAs86 = mAs86 + 0
                    End If

                    ' The 08A result (mAs86Prima) and the 31 and 31A results (mAs86) are summed. A
                    ' negative sum, from a lower tax difference, is floored at zero.
                    mCON.Item("51B").Total = mAs86 + mAs86Prima

                    If mCON.Item("51B").Total < 0 Then
                        mCON.Item("51B").Total = 0
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
            End Try
            '************************************************************************************************************************************
        End Function

        ''' <summary>
        ''' Delegates to CalculaISRNominaSegunTabla. Any exception it throws is shown in a message
        ''' box rather than passed to the caller.
        ''' </summary>
        Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


            '*********************************************************************************************************************************
            Try

                CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
            End Try
            '************************************************************************************************************************************
        End Function

        ''' <summary>
        ''' Computes the period's income tax from PGR1 + PSGR. At month end it uses the month's real
        ''' total less tax and credit already accumulated; otherwise it projects the income to
        ''' DiasProyecta days and scales the result back to the paid days. The net goes to 51, or to
        ''' 51A when negative.
        ''' </summary>
        Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

            '*********************************************************************************************************************************
            Try

                Dim mT As CLS_TRABAJADORc = mTRABAJADOR
                Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPeriodo0 As CLS_PERIODO = mPERIODO
                Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim dt As DataTable

                Dim mLimiteInferior As Double
                Dim mExcedente As Double
                Dim mPorcEx As Double
                Dim mCuotaFija As Double
                Dim mSobre_Exedente As Double
                Dim mCredito As Double
                Dim mDiasPeriodo As Double
                Dim mDiasPeriodoDSC As Double
                Dim mDiasMes As Double
                Dim mDiasPagar As Double
                Dim mDiasAcum As Double
                Dim mDiasFaltante As Double
                Dim mISR_DelMesPagado As Double
                Dim mDiasAcumuladoPagados As Double
                Dim mDiasAcumuladoaPagar As Double
                Dim mDiasTotalMes As Double
                Dim mPGR As Double

                mDiasPeriodoDSC = gPARAMS02.DiasProyecta

                ' Current paid days include DIASC but not DIASO, unlike the day counts in p_45 and
                ' p_45A; mDiasAcum does the same over the accumulated figures.
                mDiasMes = mCON.Item("DVIG").Total + mCON.Item("SEPD").Total + mCON.Item("DPEND").Total + mCON.Item("DVAC").Total + mCON.Item("DIASC").Total
                mDiasMes = mDiasMes - mCON.Item("DAUS").Total

                mDiasAcum = mANU.Item("DVIG").AcumuladoMensual + mANU.Item("SEPD").AcumuladoMensual + mANU.Item("DPEND").AcumuladoMensual + mANU.Item("DVAC").AcumuladoMensual + mANU.Item("DIASC").AcumuladoMensual
                mDiasAcum = mDiasAcum - mANU.Item("DAUS").AcumuladoMensual

                mDiasTotalMes = mDiasMes + mDiasAcum

                'TOTAL PGR + TOTAL PSGR
                If mCON.Item("PGR1").Total + mCON.Item("PSGR").Total > 0 Then

                    ' With no income in PGR1 or PSGR, IMP1, SUBS and CRED are all zeroed in the
                    ' Else branch. At month end the base is the whole month's accumulated plus
                    ' current income.
                    If mPeriodo0.IsMesFin Then
                        mPGR = IIf(mDiasMes > 0, (mANU.Item("PGR1").AcumuladoMensual + mCON.Item("PGR1").Total + mANU.Item("PSGR").AcumuladoMensual + mCON.Item("PSGR").Total), 0)
                    Else
                        ' Before month end, income is projected to DiasProyecta days. Example:
                        ' 6000 of income over 15 days with DiasProyecta 30.4 gives 6000 / 15 ×
                        ' 30.4 = 12160. Zero or negative days give a base of 0.
                        mPGR = IIf(mDiasMes > 0, ((mANU.Item("PGR1").AcumuladoMensual + mCON.Item("PGR1").Total + mANU.Item("PSGR").AcumuladoMensual + mCON.Item("PSGR").Total) / mDiasMes) * mDiasPeriodoDSC, 0)
                    End If


                    ' A captured PGR1 replaces both the current total and the whole taxable base,
                    ' including any accumulated or projected part.
                    If mCON.Item("PGR1").Cap1 <> 0 Then
                        mCON.Item("PGR1").Total = mCON.Item("PGR1").Cap1
                        mPGR = mCON.Item("PGR1").Total
                    ElseIf mCON.Item("PGR1").Cap2 <> 0 Then
                        mCON.Item("PGR1").Total = mCON.Item("PGR1").Cap2
                        mPGR = mCON.Item("PGR1").Total
                    ElseIf mCON.Item("PGR1").Cap3 <> 0 Then
                        mCON.Item("PGR1").Total = mCON.Item("PGR1").Cap3
                        mPGR = mCON.Item("PGR1").Total
                    End If

                    Dim mTabla113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPGR)
                    Dim mTabla114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPGR)
                    Dim mTabla115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPGR)

                    mLimiteInferior = mTabla113.LimiteInferior
                    mCuotaFija = mTabla113.CuotaFija
                    mPorcEx = mTabla113.Excedente / 100

                    ' Table 113 gives tax = (base - LimiteInferior) × Excedente% + CuotaFija.
                    ' Example: base 12160, limit 10000, 20% and CuotaFija 1000 give 432 + 1000 =
                    ' 1432.
                    mSobre_Exedente = (mPGR - mLimiteInferior) * mPorcEx
                    mExcedente = mSobre_Exedente + mCuotaFija

                    ' At month end, tax already withheld this month is subtracted and the result
                    ' can go negative. Otherwise it is scaled back, e.g. 1432 / 30.4 × 15 ≈
                    ' 706.58.
                    If mPeriodo0.IsMesFin Then
                        mExcedente = mExcedente - mANU.Item("IMP1").AcumuladoMensual
                    Else
                        mExcedente = (mExcedente / mDiasPeriodoDSC) * mDiasMes
                    End If

                    mCON.Item("IMP1").Total = mExcedente
                    If mCON.Item("IMP1").Capturado = True Then
                        mCON.Item("IMP1").Total = mCON.Item("IMP1").Cap1
                    End If

                    ' SUBS is always zeroed here; the credit from table 115 goes to CRED instead.
                    mCON.Item("SUBS").Total = 0

                    'CREDITO

                    mCredito = mTabla115.CuotaFija

                    ' At month end, the credit not yet given this month is prorated by paid days
                    ' over the period's Dias. Otherwise the table amount is prorated over
                    ' DiasProyecta.
                    If mPeriodo0.IsMesFin Then
                        mCredito = mCredito - mANU.Item("CRED").AcumuladoMensual
                        mCredito = (mCredito / mPeriodo0.Dias) * mDiasMes
                    Else
                        mCredito = ((mCredito) / mDiasPeriodoDSC) * mDiasMes
                    End If

                    mCON.Item("CRED").Total = mCredito

                    If mCON.Item("CRED").Capturado = True Then
                        mCON.Item("CRED").Total = mCON.Item("CRED").Cap1
                    End If

                Else

                    mCON.Item("IMP1").Total = 0
                    mCON.Item("SUBS").Total = 0
                    mCON.Item("CRED").Total = 0

                End If

                Dim importetemp As Double

                ' The net tax lands in 51 when positive and in 51A as a negative figure when the
                ' credit exceeds it. When the net is exactly zero, neither concept is written.
                importetemp = mCON.Item("IMP1").Total - mCON.Item("CRED").Total

                If importetemp > 0 Then
                    mCON.Item("51").Total = importetemp
                    mCON.Item("51A").Total = 0
                ElseIf importetemp < 0 Then
                    mCON.Item("51").Total = 0
                    mCON.Item("51A").Total = importetemp
                End If

                ' This month-end adjustment only runs when PERC is already above zero, so PERC
                ' must be totaled before this call.
                If mPeriodo0.IsMesFin And mCON.Item("PERC").Total > 0 Then ' Al cierre de mes si tuvo percepciones
                    Dim mDiasMesActual As Integer

                    mDiasMesActual = System.DateTime.DaysInMonth(DateAndTime.Year(mPeriodo0.FechaInicial), DateAndTime.Month(mPeriodo0.FechaInicial))

                    Dim DiasDelMes As Double = 0

                    DiasDelMes = DiasDelMes + mCON.Item("DVIG").Total + mCON.Item("SEPD").Total + mCON.Item("DPEND").Total + mCON.Item("DVAC").Total
                    ' DINCAP is subtracted as an absolute value, so it reduces the day count
                    ' whichever sign it is stored with.
                    DiasDelMes = DiasDelMes - (mCON.Item("DAUS").Total + IIf(mCON.Item("DINCAP").Total < 0, (mCON.Item("DINCAP").Total * -1), mCON.Item("DINCAP").Total))

                    DiasDelMes = DiasDelMes + mANU.Item("DVIG").AcumuladoMensual + mANU.Item("SEPD").AcumuladoMensual + mANU.Item("DPEND").AcumuladoMensual + mANU.Item("DVAC").AcumuladoMensual
                    DiasDelMes = DiasDelMes - (mANU.Item("DAUS").AcumuladoMensual + IIf(mANU.Item("DINCAP").AcumuladoMensual < 0, (mANU.Item("DINCAP").AcumuladoMensual * -1), mANU.Item("DINCAP").AcumuladoMensual))
                    ' When refunds apply and IMP1 came out negative, the amount owed back goes to
                    ' 800 as a positive figure. 51A then becomes the credit prorated by DiasDelMes
                    ' over the calendar days, stored as a negative.
                    If mT.Aplica_Dev_ISR = True Then
                        If mCON.Item("IMP1").Total < 0 Then ' Esta a favor
                            mCON.Item("800").Total = mCON.Item("IMP1").Total * -1 'Isptsaldomensual

                            mCON.Item("51").Total = 0
                            mCON.Item("51A").Total = mCON.Item("CRED").Total / mDiasMesActual * DiasDelMes * -1


                            If mCON.Item("PERC").Total <= 0 Then ' No tuvo percepciones
                                mCON.Item("IMP1").Total = 0
                                mCON.Item("CRED").Total = 0
                                mCON.Item("800").Total = 0
                            End If
                        End If

                    Else
                        ' Without refunds, a negative IMP1 at month end zeroes IMP1, CRED, 51 and
                        ' 51A, so nothing is returned.
                        If mCON.Item("IMP1").Total < 0 Then ' Esta a favor
                            mCON.Item("IMP1").Total = 0
                            mCON.Item("CRED").Total = 0
                            mCON.Item("51").Total = 0
                            mCON.Item("51A").Total = 0
                        End If
                    End If
                End If

                ' Captures override everything above. If both 51 and 51A are captured, 51A is
                ' checked last, so it wins and 51 ends at zero.
                If mCON.Item("51").Capturado Then
                    mCON.Item("51").Total = mCON.Item("51").Cap1
                    mCON.Item("51A").Total = 0
                End If
                If mCON.Item("51A").Capturado Then
                    mCON.Item("51").Total = 0
                    mCON.Item("51A").Total = mCON.Item("51A").Cap1
                End If

            Catch ex As Exception
                MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
            '************************************************************************************************************************************
        End Function

    End Class

End Namespace
