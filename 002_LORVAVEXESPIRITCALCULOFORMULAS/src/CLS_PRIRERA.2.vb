' Computes payroll earning concepts for one worker and period, each identified by a code such as
' "21", "22" or "40" in a concept collection. Each method reads the captured inputs Cap1, Cap2 and
' Cap3, the worker's pay data and the global gPARAMS02 settings, and writes Total (and sometimes
' Exento and Gravado) back into the shared CLS_CONCEPTO objects. Some methods also add to the
' running accumulators "EXEN" and "PGR1", so each should run once per calculation.
' p_21_PRIMA_VACACIONAL_ chooses one of three vacation-premium variants from
' gPARAMS02.TipoPrimaVacacional. Every exception is caught and shown in a message box.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MODELO

Partial Public Class CLS_PRIRERA
    Implements I_FORMULARIO

#Region "GRAVADOS"
#Region "PERCEPCIONES"

    ''' <summary>
    ''' Entry point for concept "21". It returns no value (callers get Nothing), and its result is
    ''' the Total left on X("21"). Captured input takes precedence over the configured mode;
    ''' otherwise it forwards to the variant named by TipoPrimaVacacional.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim X As CLS_COLLECTION_CONCEPTOS
            X = mCONCEPTOS
            Dim T As CLS_TRABAJADORc
            T = mTRABAJADOR
            Dim P As CLS_PERIODO
            P = mPERIODO
            Dim A As CLS_COLLECTION_CONCEPTOS
            A = mCONCEPTOSANUALES
            Dim DecSM15 As Double

            DecSM15 = GetSalarioMinimo_(T, P) * 15
            ' Precedence when captured: Cap1 as a day count, then Cap2 as a fixed amount, then
            ' Cap3, which is resolved by a variant method.
            If X("21").Capturado Then
                If X("21").Cap1 <> 0 Then
                    ' Example: Cap1 = 6, SueldoDiario = 300, f_pvaca = 25 gives 6 * 300 * 0.25 =
                    ' 450.
                    X("21").Total = X("21").Cap1 * T.SueldoDiario * (T.f_pvaca / 100)
                    Exit Function
                ElseIf X("21").Cap2 <> 0 Then
                    X("21").Total = X("21").Cap2
                    Exit Function
                ElseIf X("21").Cap3 <> 0 AndAlso gPARAMS02.TipoPrimaVacacional = "P" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(T, P, X, A)
                ElseIf X("21").Cap3 <> 0 AndAlso gPARAMS02.TipoPrimaVacacional = "C" Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(T, P, X, A)
                Else
                    X("21").Total = 0
                End If

            Else 'NO ES capturado
                ' If the mode is none of "P", "A" or "C", no branch runs and X("21").Total keeps
                ' whatever value it already had.
                If gPARAMS02.TipoPrimaVacacional = "P" Then p_21_PRIMA_VACACIONAL_PROPORCIONAL_(T, P, X, A) : Exit Function
                If gPARAMS02.TipoPrimaVacacional = "A" Then p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, X, A) : Exit Function
                If gPARAMS02.TipoPrimaVacacional = "C" Then p_21_PRIMA_VACACIONAL_CAPTURADA_(T, P, X, A) : Exit Function
            End If
        Catch ex As Exception
            ' The error is only displayed, so the payroll run continues with whatever totals were
            ' already written.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional variant. It derives the premium from the totals already stored on concepts "20"
    ''' and "20A", so those must be computed before this method runs.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim X As CLS_COLLECTION_CONCEPTOS
            X = mCONCEPTOS
            Dim T As CLS_TRABAJADORc
            T = mTRABAJADOR
            Dim P As CLS_PERIODO
            P = mPERIODO
            Dim A As CLS_COLLECTION_CONCEPTOS
            A = mCONCEPTOSANUALES
            Dim DecSM15 As Double

            DecSM15 = GetSalarioMinimo_(T, P) * 15
            ' This repeats the dispatcher's precedence because the dispatcher forwards captured
            ' records here when only Cap3 is set; in that case Cap3 is a percentage.
            If X("21").Capturado Then
                If X("21").Cap1 <> 0 Then
                    X("21").Total = X("21").Cap1 * T.SueldoDiario * (T.f_pvaca / 100)
                ElseIf X("21").Cap2 <> 0 Then
                    X("21").Total = X("21").Cap2
                ElseIf X("21").Cap3 <> 0 Then
                    ' Example: "20" = 3000, "20A" = 500, Cap3 = 25 gives 3500 * 0.25 = 875.
                    X("21").Total = (X("20").Total + X("20A").Total) * (X("21").Cap3 / 100)
                Else
                    X("21").Total = 0
                End If

            Else 'NO ES capturado
                ' Uncaptured: the worker's premium percentage f_pvaca is applied to the same base.
                X("21").Total = (X("20").Total + X("20A").Total) * (T.f_pvaca / 100)

                ' Cap1 is overwritten with the combined Cap1 of "20" and "20A", so later readers
                ' see the day count that the premium was based on.
                X("21").Cap1 = X("20").Cap1 + X("20A").Cap1

            End If

            Dim DecPrima As Double

            ' The remaining exempt allowance is fifteen times GetSalarioMinimo_, minus what EX21
            ' has accumulated this year. In the first period of the year the full amount applies.
            ' This is skipped when no annual collection is passed.
            If Not A Is Nothing Then

                Dim y As CLS_CONCEPTO = A("EX21")
                If P.IsAnioInicio Then
                    DecPrima = DecSM15
                Else
                    ' The values are compared as strings, so only an identical text rendering
                    ' counts as fully used. Otherwise it subtracts: 1500 - 600 = 900.
                    If DecSM15.ToString = y.AcumuladoAnual.ToString Then
                        DecPrima = 0
                    Else
                        DecPrima = DecSM15 - y.AcumuladoAnual
                    End If
                End If
                ' Overuse is floored at zero, never negative.
                If DecPrima < 0 Then DecPrima = 0
            Else
                'MODO MATRIZ NO SE CONTEMPLA INFORMACIÓN ACUMULADA
            End If

            Dim EXENTO As CLS_CONCEPTO

            ' Adds EX21's current total into the "EXEN" accumulator. A second call in the same
            ' calculation would add it twice.
            EXENTO = X("EXEN")
            EXENTO.Total += X("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary variant. The premium is paid only in the period (or month) that contains the
    ''' worker's hire anniversary in the fiscal year P.Ejercicio.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' This is declared outside the Try so it stays False for any frequency code that sets no
        ' payment window.
        Dim bolCalcula As Boolean = False
        Try
            Dim X As CLS_COLLECTION_CONCEPTOS
            X = mCONCEPTOS
            Dim T As CLS_TRABAJADORc
            T = mTRABAJADOR
            Dim P As CLS_PERIODO
            P = mPERIODO
            Dim A As CLS_COLLECTION_CONCEPTOS
            A = mCONCEPTOSANUALES
            Dim DecSM15 As Double

            DecSM15 = GetSalarioMinimo_(T, P) * 15
            ' FechaAlta is used when FechaIngreso holds the default date value.
            Dim Fecha As Date = IIf(T.FechaIngreso = Nothing, T.FechaAlta, T.FechaIngreso)
            ' A 29 February hire date becomes 28 February when the period's year is not a leap
            ' year, so the anniversary string below still parses.
            If P.IsBisiesto = False And Fecha.Day.ToString = "29" And Fecha.Month.ToString = "2" Then
                Fecha = Fecha.AddDays(-1)
            End If
            ' Builds the anniversary as day/month/Ejercicio text. CDate parses it later for the
            ' window test.
            Dim sFechaBase As String = Fecha.Day.ToString & "/" & Fecha.Month.ToString & "/" & P.Ejercicio.ToString.Trim
            Dim dtePrimerPago As Date
            Dim dteUltimoPago As Date
            ' "PA" uses the current period as the window and always calculates.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                dtePrimerPago = P.FechaInicial
                dteUltimoPago = P.FechaFinal
                bolCalcula = True
            End If

            ' "IM" and "FM" use the whole accumulation month as the window, but calculate only in
            ' its first ("IM") or last ("FM") period.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                dtePrimerPago = CDate("1/" & P.MesAcumula & "/" & P.Ejercicio)
                dteUltimoPago = CDate(P.Dias_Mes & "/" & P.MesAcumula & "/" & P.Ejercicio)


                If P.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    bolCalcula = True
                End If
                If P.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    bolCalcula = True
                End If
            End If
            ' These are Integer variables, so fractional day or percentage values are rounded on
            ' assignment.
            Dim iDiasVacas As Integer = 0
            Dim intPrimaAnual As Integer = 0
            iDiasVacas = T.f_vaca
            intPrimaAnual = T.f_pvaca
            ' The hire date must precede the window start, and the anniversary must fall inside
            ' the window. Example: hire 10/3/2015, window 1/3/2020 to 15/3/2020, anniversary
            ' 10/3/2020: pays. A hire date inside the window does not pay.
            If bolCalcula And Fecha < dtePrimerPago And dtePrimerPago <= CDate(sFechaBase) And dteUltimoPago >= CDate(sFechaBase) Then
                Dim iDiferencia As Double

                ' Years of service are counted up to two months before the period start. Example:
                ' 10/3/2015 to 1/1/2020 is 1758 days; 1758 / 365 = 4.82, truncated to 4, plus 1
                ' gives 5.
                iDiferencia = DateDiff(DateInterval.Day, Fecha, P.FechaInicial.AddMonths(-2)) / 365
                iDiferencia = Convert.ToDouble(Decimal.Truncate(iDiferencia))
                iDiferencia = iDiferencia + 1

                ' Example: 12 days * 400 daily wage * 25 / 100 = 1200. Cap1 records the 12 days.
                X("21").Total = iDiasVacas * T.SueldoDiario * (intPrimaAnual / 100)
                X("21").Cap1 = iDiasVacas
                ' For this company key the amount is turned into a daily rate (Total / 365) kept
                ' in Cap3, and Total is rebuilt as that rate times iDiasPago.
                If T.ClaveCompania.Trim = "009" Then
                    X("21").Cap3 = X("21").Total / 365
                    Dim iDiasPago As Integer
                    iDiasPago = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(sFechaBase)) And (P.FechaFinal >= CDate(sFechaBase))

                    X("21").Total = X("21").Cap3 * iDiasPago
                End If
                Dim DecPrima As Double
                ' Same remaining-allowance calculation as in the proportional variant, but it is
                ' done only when payment applies.
                If Not A Is Nothing Then
                    Dim y As CLS_CONCEPTO = A("EX21")
                    If P.IsAnioInicio Then
                        DecPrima = DecSM15
                    Else
                        If DecSM15.ToString.Trim = y.AcumuladoAnual.ToString.Trim Then
                            DecPrima = 0
                        Else
                            DecPrima = DecSM15 - y.AcumuladoAnual
                        End If
                    End If
                    If DecPrima < 0 Then DecPrima = 0
                Else
                    'MODO MATRIZ NO SE CONTEMPLA INFORMACIÓN ACUMULADA
                End If
            End If
            ' This runs even when no payment was due, so EX21's current total is still added to
            ' "EXEN".
            Dim EXENTO As CLS_CONCEPTO
            EXENTO = X("EXEN")
            EXENTO.Total += X("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured variant. Here Cap2 is a percentage, not a fixed amount as in the dispatcher.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim X As CLS_COLLECTION_CONCEPTOS
            X = mCONCEPTOS
            Dim T As CLS_TRABAJADORc
            T = mTRABAJADOR
            Dim P As CLS_PERIODO
            P = mPERIODO
            Dim A As CLS_COLLECTION_CONCEPTOS
            A = mCONCEPTOSANUALES
            Dim DecSM15 As Double

            DecSM15 = GetSalarioMinimo_(T, P) * 15
            ' Runs when captured or when Cap3 is set. Otherwise X("21").Total keeps its previous
            ' value.
            If X("21").Capturado Or X("21").Cap3 <> 0 Then
                If X("21").Cap1 <> 0 AndAlso X("21").Cap2 <> 0 Then
                    ' Example: Cap1 = 10 days, SueldoDiario = 200, Cap2 = 25 gives 10 * 200 * 0.25
                    ' = 500.
                    X("21").Total = X("21").Cap1 * T.SueldoDiario * (X("21").Cap2 / 100)
                Else
                    ' If only one of Cap1 and Cap2 is set, Cap3 is taken as the amount, which may
                    ' be 0.
                    X("21").Total = X("21").Cap3
                End If
            End If

            Dim DecPrima As Double
            If Not A Is Nothing Then
                Dim y As CLS_CONCEPTO = A("EX21")
                If P.IsAnioInicio Then
                    DecPrima = DecSM15
                Else
                    ' Unlike the other variants, there is no string equality check here. Any
                    ' overuse is caught by the floor below.
                    DecPrima = DecSM15 - y.AcumuladoAnual
                End If
                If DecPrima < 0 Then DecPrima = 0
            Else
                'MODO MATRIZ NO SE CONTEMPLA INFORMACIÓN ACUMULADA
            End If
            Dim EXENTO As CLS_CONCEPTO

            EXENTO = X("EXEN")
            ' The same "EXEN" accumulation applies, so this method must run once per calculation.
            EXENTO.Total += X("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity-bonus concept "22". It uses the first nonzero capture field as the amount,
    ''' treats it as fully taxable, and adds it to "PGR1".
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim X As CLS_COLLECTION_CONCEPTOS
            X = mCONCEPTOS
            ' If all three capture fields are zero, Total is not reset and keeps its prior value,
            ' which is then still added to "PGR1".
            If X("22").Cap1 <> 0 Then
                X("22").Total = X("22").Cap1
            ElseIf X("22").Cap2 <> 0 Then
                X("22").Total = X("22").Cap2

            ElseIf X("22").Cap3 <> 0 Then
                X("22").Total = X("22").Cap3
            End If
            Dim P1 As CLS_CONCEPTO = X("PGR1")
            ' "PGR1" accumulates across concepts, so calling this twice would count the amount
            ' twice.
            P1.Total += X("22").Total

            ' No exempt portion, so Gravado equals Total.
            X("22").Exento = 0
            X("22").Gravado = X("22").Total - X("22").Exento

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same logic as concept "22", applied to concept "29": the first nonzero capture wins, the
    ''' amount is fully taxable, and it is added to "PGR1".
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim X As CLS_COLLECTION_CONCEPTOS
            X = mCONCEPTOS
            If X("29").Cap1 <> 0 Then
                X("29").Total = X("29").Cap1
            ElseIf X("29").Cap2 <> 0 Then
                X("29").Total = X("29").Cap2

            ElseIf X("29").Cap3 <> 0 Then
                X("29").Total = X("29").Cap3
            End If
            Dim P1 As CLS_CONCEPTO = X("PGR1")
            P1.Total += X("29").Total

            X("29").Exento = 0
            X("29").Gravado = X("29").Total - X("29").Exento

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Year-end bonus concept "30". Overridable, so a derived class may replace this calculation.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            ' When captured, Cap1 is days times SueldoDiario, Cap2 is a fixed amount, and anything
            ' else gives 0.
            If mCONCEPTOS("30").Capturado Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If

            Else
                ' Uncaptured always uses Cap1 days times SueldoDiario, so Cap1 = 0 gives a total
                ' of 0.
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            Dim Aguinaldo As Double

            ' The exempt limit is thirty times SalarioMinimoZona, reduced by EX30's annual
            ' accumulation and floored at 0. Example: 3000 - 1200 = 1800.
            Aguinaldo = gPARAMS02.SalarioMinimoZona * 30
            ' There is no Nothing check on mANUALES here. A missing collection throws after Total
            ' has already been written, and the message box is shown.
            Aguinaldo = Aguinaldo - mANUALES("EX30").AcumuladoAnual
            Aguinaldo = IIf(Aguinaldo < 0, 0, Aguinaldo)


            ' A fully used limit becomes 0.01 rather than 0.
            If Aguinaldo = 0 Then Aguinaldo = 0.01


        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Profit-sharing concept "31". The total is set only from captured input, using the first
    ''' nonzero field; uncaptured records keep their prior Total.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If mCONCEPTOS("31").Capturado Then
                If mCONCEPTOS("31").Cap1 <> 0 Then
                    mCONCEPTOS("31").Total = mCONCEPTOS("31").Cap1
                ElseIf mCONCEPTOS("31").Cap2 <> 0 Then
                    mCONCEPTOS("31").Total = mCONCEPTOS("31").Cap2
                ElseIf mCONCEPTOS("31").Cap3 <> 0 Then
                    mCONCEPTOS("31").Total = mCONCEPTOS("31").Cap3
                Else
                    mCONCEPTOS("31").Total = 0
                End If
            End If


            Dim DecSM15 As Double
            DecSM15 = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Punctuality bonus concept "40". It uses captured input, or a worker-category rule from
    ''' gPARAMS02, capped at SalarioMinimoDf times the payroll days in "DNOM".
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim T As CLS_TRABAJADORc
            T = mTRABAJADOR
            Dim SalarioMinimoDF As Double
            Dim SalarioMinimoZona As Double
            Dim Dias As Double
            SalarioMinimoDF = gPARAMS02.SalarioMinimoDf
            SalarioMinimoZona = gPARAMS02.SalarioMinimoZona

            Dias = mCONCEPTOS("DNOM").Total

            Dim bPM As Double

            ' Example: SalarioMinimoDf = 100 and DNOM = 15 give a cap of 1500. If DNOM is 0, the
            ' cap is 0 and any calculated total drops to 0.
            bPM = SalarioMinimoDF * Dias

            Dim y As CLS_CONCEPTO = mCONCEPTOS("40")

            ' Captured amounts are taken as entered and are not limited by the cap.
            If y.Capturado Then
                If y.Cap1 <> 0 Then
                    y.Total = y.Cap1
                Else
                    If y.Cap2 <> 0 Then
                        y.Total = y.Cap2
                    Else
                        If y.Cap3 <> 0 Then
                            y.Total = y.Cap3
                        Else
                            y.Total = 0
                        End If
                    End If
                End If
            Else
                ' For category "C", a per-day factor (Cp) is checked first and a fixed amount (Cc)
                ' second. Other categories use a factor (Sp), then Sc spread over 15 days. If no
                ' parameter is positive, Total keeps its prior value.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    If gPARAMS02.PremioPuntualidadCp > 0 Then
                        ' The day count is DVIG - DAUS + DPEND. Example: 15 - 2 + 1 = 14 days; 100
                        ' * 0.1 * 14 = 140.
                        y.Total = SalarioMinimoDF * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total + mCONCEPTOS("DPEND").Total)
                    Else
                        If gPARAMS02.PremioPuntualidadCc > 0 Then
                            y.Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    End If

                Else
                    If gPARAMS02.PremioPuntualidadSp > 0 Then
                        y.Total = SalarioMinimoDF * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total + mCONCEPTOS("DPEND").Total)
                    Else
                        If gPARAMS02.PremioPuntualidadSc > 0 Then
                            y.Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total + mCONCEPTOS("DPEND").Total)
                        End If
                    End If

                End If
                ' The cap applies only to calculated amounts.
                If y.Total >= bPM Then
                    y.Total = bPM
                End If
            End If
            ' The whole bonus is taxable.
            y.Exento = 0
            y.Gravado = y.Total - y.Exento

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Attendance bonus concept "41". It has the same structure and cap as concept "40", but is
    ''' driven by the PremioAsistencia parameters.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim T As CLS_TRABAJADORc
            T = mTRABAJADOR
            Dim SalarioMinimoDF As Double
            Dim SalarioMinimoZona As Double
            Dim Dias As Double
            SalarioMinimoDF = gPARAMS02.SalarioMinimoDf
            SalarioMinimoZona = gPARAMS02.SalarioMinimoZona

            Dias = mCONCEPTOS("DNOM").Total

            Dim bPM As Double

            bPM = SalarioMinimoDF * Dias
            Dim y As CLS_CONCEPTO = mCONCEPTOS("41")

            If y.Capturado Then
                If y.Cap1 <> 0 Then
                    y.Total = y.Cap1
                Else
                    If y.Cap2 <> 0 Then
                        y.Total = y.Cap2
                    Else
                        If y.Cap3 <> 0 Then
                            y.Total = y.Cap3
                        Else
                            y.Total = 0
                        End If
                    End If
                End If
            Else
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    If gPARAMS02.PremioAsistenciaCp > 0 Then
                        y.Total = SalarioMinimoDF * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total + mCONCEPTOS("DPEND").Total)
                    Else
                        If gPARAMS02.PremioAsistenciaCc > 0 Then
                            y.Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    End If

                Else
                    ' The order differs from the punctuality bonus: for non-"C" categories the Sc
                    ' amount spread over 15 days is checked before the Sp factor.
                    If gPARAMS02.PremioAsistenciaSc > 0 Then
                        y.Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total + mCONCEPTOS("DPEND").Total)
                    Else
                        If gPARAMS02.PremioAsistenciaSp > 0 Then
                            y.Total = SalarioMinimoDF * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total + mCONCEPTOS("DPEND").Total)
                        End If
                    End If
                End If
                ' As with "40", only the calculated amounts are capped at SalarioMinimoDf times
                ' the "DNOM" days.
                If y.Total >= bPM Then
                    y.Total = bPM
                End If
            End If
            y.Exento = 0
            y.Gravado = y.Total - y.Exento

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

#End Region
#End Region

End Class
