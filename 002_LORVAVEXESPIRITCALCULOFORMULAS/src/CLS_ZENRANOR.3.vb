' Computes a run of payroll concepts for one worker and one period: Sunday premium, vacation pay,
' vacation premium and several flat amounts, each stored under its code in the shared concept
' collection. Each method reads the captured fields Cap1, Cap2, Cap3 and Capturado of its concept
' and writes Total, Exento and Gravado back into that same collection. Taxable amounts are added
' to PGR1. p_19 and the three p_21 variants add their EX19 or EX21 amount to EXEN. These methods
' only add to the accumulators and never reset them, and the vacation premium reads the 20, 20A
' and DVAC concepts, so vacation pay has to be computed first. Errors are not rethrown: each
' method shows the message in a MessageBox and returns, leaving in place whatever it had already
' written.
Imports System.Windows.Forms

Partial Public Class CLS_ZENRANOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Prices the Sunday premium (concept 19) from the first nonzero input, checked as Cap3, then
    ''' Cap2, then Cap1, and splits it against an exempt cap of GetSalarioMinimo_ times the Sunday
    ''' count. Only the part above the cap goes to PGR1 and Gravado; the capped part goes to EX19
    ''' and Exento. Nothing is recomputed unless some Cap is nonzero or the concept is Capturado,
    ''' but the EXEN addition at the end still runs and adds whatever EX19.Total already holds.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lrCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lr_sm_Final As Double
        Dim lr_Periodo As CLS_PERIODO
        Dim lrTRABAJADOR As CLS_TRABAJADORc
        Try
            '===========================================================================================
            lrTRABAJADOR = mTRABAJADOR
            '===========================================================================================
            lr_Periodo = mPERIODO
            '===========================================================================================
            lrCONCEPTOS = mCONCEPTOS
            '===========================================================================================

            If lrCONCEPTOS("19").Cap1 <> 0 Or lrCONCEPTOS("19").Cap2 <> 0 Or lrCONCEPTOS("19").Cap3 <> 0 Or lrCONCEPTOS("19").Capturado Then
                '=====================================================================================================
                If lrCONCEPTOS("19").Cap3 <> 0 Then
                    ' Cap3 acts as the rate here in place of gPARAMS02.PrimaDominical, while Cap2
                    ' stays the count: Cap3 0.25, Cap2 2 and SueldoDiario 300 give 150. If Cap2 is
                    ' 0 the total is 0 even though Cap3 was set.
                    lrCONCEPTOS("19").Total = lrCONCEPTOS("19").Cap2 * lrTRABAJADOR.SueldoDiario * lrCONCEPTOS("19").Cap3
                    ' The exempt cap is one GetSalarioMinimo_ amount per unit of Cap2, for this
                    ' worker and period.
                    lr_sm_Final = GetSalarioMinimo_(lrTRABAJADOR, lr_Periodo)
                    ' With a minimum of 250 and Cap2 = 2 the cap is 500, so a total of 600 gives
                    ' EX19 500, PGR1 +100 and Gravado 100, while a total of 150 is wholly exempt
                    ' and Gravado ends at 0.
                    If lrCONCEPTOS("19").Total > (lr_sm_Final * lrCONCEPTOS("19").Cap2) Then
                        lrCONCEPTOS("EX19").Total = (lr_sm_Final * lrCONCEPTOS("19").Cap2)
                        lrCONCEPTOS("PGR1").Total += (lrCONCEPTOS("19").Total - lr_sm_Final * lrCONCEPTOS("19").Cap2)
                        lrCONCEPTOS("19").Exento = (lr_sm_Final * lrCONCEPTOS("19").Cap2) 'CALCULAR EL EXENTO
                        lrCONCEPTOS("19").Gravado = lrCONCEPTOS("19").Total - lrCONCEPTOS("19").Exento
                    Else
                        lrCONCEPTOS("EX19").Total = lrCONCEPTOS("19").Total
                        lrCONCEPTOS("19").Exento = lrCONCEPTOS("19").Total 'CALCULAR EL EXENTO
                        lrCONCEPTOS("19").Gravado = lrCONCEPTOS("19").Total - lrCONCEPTOS("19").Exento
                    End If
                Else
                    If lrCONCEPTOS("19").Cap2 <> 0 Then
                        ' Cap2 alone is the count and the rate comes from
                        ' gPARAMS02.PrimaDominical; the worker exclusions further down are not
                        ' applied on this path.
                        lrCONCEPTOS("19").Total = lrCONCEPTOS("19").Cap2 * lrTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical        '============================================================================================================
                        lr_sm_Final = GetSalarioMinimo_(lrTRABAJADOR, lr_Periodo)
                        If lrCONCEPTOS("19").Total > (lr_sm_Final * lrCONCEPTOS("19").Cap2) Then
                            lrCONCEPTOS("EX19").Total = (lr_sm_Final * lrCONCEPTOS("19").Cap2)
                            lrCONCEPTOS("PGR1").Total += (lrCONCEPTOS("19").Total - lr_sm_Final * lrCONCEPTOS("19").Cap2)
                            lrCONCEPTOS("19").Exento = (lr_sm_Final * lrCONCEPTOS("19").Cap2) 'CALCULAR EL EXENTO
                            lrCONCEPTOS("19").Gravado = lrCONCEPTOS("19").Total - lrCONCEPTOS("19").Exento
                        Else
                            lrCONCEPTOS("EX19").Total = lrCONCEPTOS("19").Total
                            lrCONCEPTOS("19").Exento = lrCONCEPTOS("19").Total 'CALCULAR EL EXENTO
                            lrCONCEPTOS("19").Gravado = lrCONCEPTOS("19").Total - lrCONCEPTOS("19").Exento
                        End If
                    Else
                        ' The Cap1 path is the only one that checks the no-pay exclusions by
                        ' worker type, department, position and rest day before computing, so a
                        ' captured Cap2 or Cap3 is paid regardless of them.
                        If lrCONCEPTOS("19").Cap1 <> 0 Then
                            'este CHECO ES PARA EL No pago de Prima dominical a cada trabajador

                            If lrTRABAJADOR.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & lrTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then Exit Function
                            ' Each exclusion matches whole keys of the comma-separated parameter
                            ' list. Every exit here returns before EX19 is added to EXEN, so an
                            ' excluded worker adds nothing to it.
                            If lrTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & lrTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                            If lrTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & lrTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                            ' A worker whose Descanso1 or Descanso2 reads DOMINGO after trimming
                            ' gets no premium through this path.
                            If lrTRABAJADOR.Descanso1.Trim = "DOMINGO" Or lrTRABAJADOR.Descanso2.Trim = "DOMINGO" Then Exit Function
                            'fin de no DOMINGO

                            lrCONCEPTOS("19").Total = lrCONCEPTOS("19").Cap1 * lrTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' Same cap rule as above, with Cap1 as the count in both the total and
                            ' the cap.
                            lr_sm_Final = GetSalarioMinimo_(lrTRABAJADOR, lr_Periodo)
                            If lrCONCEPTOS("19").Total > (lr_sm_Final * lrCONCEPTOS("19").Cap1) Then
                                lrCONCEPTOS("EX19").Total = (lr_sm_Final * lrCONCEPTOS("19").Cap1)
                                lrCONCEPTOS("PGR1").Total += (lrCONCEPTOS("19").Total - lr_sm_Final * lrCONCEPTOS("19").Cap1)
                                lrCONCEPTOS("19").Exento = (lr_sm_Final * lrCONCEPTOS("19").Cap1) 'CALCULAR EL EXENTO
                                lrCONCEPTOS("19").Gravado = lrCONCEPTOS("19").Total - lrCONCEPTOS("19").Exento
                            Else
                                lrCONCEPTOS("EX19").Total = lrCONCEPTOS("19").Total
                                lrCONCEPTOS("19").Exento = lrCONCEPTOS("19").Total 'CALCULAR EL EXENTO
                                lrCONCEPTOS("19").Gravado = lrCONCEPTOS("19").Total - lrCONCEPTOS("19").Exento
                            End If
                        End If
                    End If
                End If
            End If
            'CONCEPTO EXCENTO PARA ISN
            lrCONCEPTOS("EXEN").Total += lrCONCEPTOS("EX19").Total
        Catch ex As Exception
            ' The exception is only shown; values written to the collection before the failure
            ' stay, and EXEN is not updated.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices vacation days (concept 20) at SueldoDiario and keeps the day count in step with DVAC:
    ''' captured days are copied into DVAC.Cap1, otherwise the days come from DVAC.Total and are
    ''' copied into this concept's Cap1. The whole amount is taxable and added to PGR1.
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lrCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lrTRABAJADOR As CLS_TRABAJADORc
        Try
            '===========================================================================================
            lrTRABAJADOR = mTRABAJADOR
            '===========================================================================================
            lrCONCEPTOS = mCONCEPTOS
            '===========================================================================================
            If lrCONCEPTOS("20").Capturado Then
                lrCONCEPTOS("20").Total = (lrCONCEPTOS("20").Cap1 * lrTRABAJADOR.SueldoDiario)
                ' Copying the captured days into DVAC.Cap1 keeps the day concept matched to the
                ' days actually paid.
                lrCONCEPTOS("DVAC").Cap1 = lrCONCEPTOS("20").Cap1
            Else
                ' With DVAC.Total 6 and SueldoDiario 300 the total is 1800. When not captured and
                ' DVAC.Total is 0 or less, Total keeps its prior value and that value is still
                ' added to PGR1 below.
                If lrCONCEPTOS("DVAC").Total > 0 Then
                    lrCONCEPTOS("20").Total = (lrTRABAJADOR.SueldoDiario * lrCONCEPTOS("DVAC").Total)
                    lrCONCEPTOS("20").Cap1 = lrCONCEPTOS("DVAC").Total
                End If
            End If
            ' This method only adds to PGR1; it does not reset it, so the sum builds up across the
            ' concept methods of a run.
            lrCONCEPTOS("PGR1").Total += lrCONCEPTOS("20").Total
            ' Exento is fixed at 0, so Gravado always equals Total and matches the amount added to
            ' PGR1.
            lrCONCEPTOS("20").Exento = 0 'CALCULAR EL EXENTO
            lrCONCEPTOS("20").Gravado = lrCONCEPTOS("20").Total - lrCONCEPTOS("20").Exento
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices unused vacation days (concept 20A) at SueldoDiario, keeping the day count in step
    ''' with DVAC the same way as p_20_VACACIONES_. The whole amount is taxable and added to PGR1.
    ''' </summary>
    Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lrCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            '===========================================================================================
            lrCONCEPTOS = mCONCEPTOS
            '===========================================================================================

            If lrCONCEPTOS("20A").Capturado Then
                ' A captured nonzero Cap1 is paid as days at SueldoDiario and copied into
                ' DVAC.Cap1.
                If lrCONCEPTOS("20A").Cap1 <> 0 Then
                    lrCONCEPTOS("20A").Total = (lrCONCEPTOS("20A").Cap1 * mTRABAJADOR.SueldoDiario)
                    lrCONCEPTOS("DVAC").Cap1 = lrCONCEPTOS("20A").Cap1
                Else
                    ' A captured zero clears Total explicitly and also zeroes DVAC.Cap1.
                    lrCONCEPTOS("20A").Total = 0
                    lrCONCEPTOS("DVAC").Cap1 = lrCONCEPTOS("20A").Cap1
                End If
            Else
                ' There is no DVAC.Total > 0 guard here, unlike p_20_VACACIONES_: Total is
                ' overwritten even when DVAC.Total is 0, and it draws on the same DVAC.Total as
                ' concept 20.
                lrCONCEPTOS("20A").Total = (mTRABAJADOR.SueldoDiario * lrCONCEPTOS("DVAC").Total)
                lrCONCEPTOS("20A").Cap1 = lrCONCEPTOS("DVAC").Total
            End If
            ' Exento is fixed at 0 just below, so the whole 20A amount is taxable and enters PGR1.
            lrCONCEPTOS("PGR1").Total += lrCONCEPTOS("20A").Total
            lrCONCEPTOS("20A").Exento = 0 'CALCULAR EL EXENTO
            lrCONCEPTOS("20A").Gravado = lrCONCEPTOS("20A").Total - lrCONCEPTOS("20A").Exento
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry point for the vacation premium (concept 21). A captured 21 is priced here as Cap1 days
    ''' at SueldoDiario times the worker's f_pvaca percent, e.g. 6 × 300 × 25/100 = 450, and split
    ''' against the year's exempt balance. Otherwise the whole calculation, including the EXEN
    ''' update, is handed to one of three variants chosen by gPARAMS02.TipoPrimaVacacional. The
    ''' captured path here adds nothing to EXEN or PGR1.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim lrCONCEPTOS, lrCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
        Dim lr_VaExe, lr_VaExeMinOur As Double
        Dim lrCONCEPTO As CLS_CONCEPTO
        Dim lr_Periodo As CLS_PERIODO
        Dim lrTRABAJADOR As CLS_TRABAJADORc
        Try
            '===========================================================================================
            lrCONCEPTOS = mCONCEPTOS
            '===========================================================================================
            lrTRABAJADOR = mTRABAJADOR
            '===========================================================================================
            lr_Periodo = mPERIODO
            '===========================================================================================
            lrCONCEPTOSANUALES = mCONCEPTOSANUALES
            '===========================================================================================
            If lrCONCEPTOS("21").Capturado Then
                '----------------------
                lrCONCEPTOS("21").Total = (lrCONCEPTOS("21").Cap1 * lrTRABAJADOR.SueldoDiario * (lrTRABAJADOR.f_pvaca / 100))
                ' The annual collection may be Nothing; then the split falls back to comparing
                ' with the allowance alone, with no year-to-date balance.
                If Not (lrCONCEPTOSANUALES Is Nothing) Then
                    '=====================================================================================================
                    lrCONCEPTO = lrCONCEPTOSANUALES("EX21")
                    ' In the first period of the year the full allowance applies; later periods
                    ' subtract the EX21 already accumulated in the annual collection, and a
                    ' negative remainder is clamped to 0 just below.
                    If lr_Periodo.IsAnioInicio Then
                        lr_VaExe = lr_VaExeMinOur
                    Else
                        lr_VaExe = (lr_VaExeMinOur - lrCONCEPTO.AcumuladoAnual)
                    End If
                    If lr_VaExe < 0 Then lr_VaExe = 0
                    '=====================================================================================================
                    If lr_VaExe > lrCONCEPTOS("21").Total Then
                        lrCONCEPTOS("EX21").Total = lrCONCEPTOS("21").Total
                        lrCONCEPTOS("21").Exento = lrCONCEPTOS("21").Total
                        lrCONCEPTOS("21").Gravado = lrCONCEPTOS("21").Total - lrCONCEPTOS("21").Exento
                        '=====================================================================================================
                    Else
                        If lr_VaExe > 0 Then
                            lrCONCEPTOS("EX21").Total = lr_VaExe
                            lrCONCEPTOS("21").Exento = lr_VaExe
                            lrCONCEPTOS("21").Gravado = lrCONCEPTOS("21").Total - lrCONCEPTOS("21").Exento
                        Else
                            ' With no allowance left, Exento and EX21 get one cent rather than 0,
                            ' while Gravado takes the whole Total.
                            lrCONCEPTOS("EX21").Total = 0.01
                            lrCONCEPTOS("21").Exento = 0.01
                            lrCONCEPTOS("21").Gravado = lrCONCEPTOS("21").Total
                        End If
                    End If
                    '=====================================================================================================
                Else
                    ' Without an annual collection the amount is wholly exempt only when it is
                    ' positive and below the allowance; otherwise EX21 takes the whole Total while
                    ' Exento is set to the allowance itself.
                    If lr_VaExeMinOur > lrCONCEPTOS("21").Total And lrCONCEPTOS("21").Total > 0 Then
                        lrCONCEPTOS("EX21").Total = lrCONCEPTOS("21").Total
                        lrCONCEPTOS("21").Exento = lrCONCEPTOS("21").Total
                        lrCONCEPTOS("21").Gravado = lrCONCEPTOS("21").Total - lrCONCEPTOS("21").Exento
                        '=====================================================================================================
                    Else
                        lrCONCEPTOS("EX21").Total = lrCONCEPTOS("21").Total
                        lrCONCEPTOS("21").Exento = lr_VaExeMinOur
                        lrCONCEPTOS("21").Gravado = lrCONCEPTOS("21").Total - lrCONCEPTOS("21").Exento
                        '=====================================================================================================
                    End If
                End If
                '=====================================================================================================
            Else
                ' Any value other than P, A or C leaves concept 21 untouched and adds nothing to
                ' EXEN or PGR1.
                If gPARAMS02.TipoPrimaVacacional = "P" Then
                    ' The chosen variant receives the same collections and writes 21, EX21 and
                    ' EXEN itself, plus any taxable excess to PGR1.
                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(lrTRABAJADOR, lr_Periodo, lrCONCEPTOS, lrCONCEPTOSANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(lrTRABAJADOR, lr_Periodo, lrCONCEPTOS, lrCONCEPTOSANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                    Call p_21_PRIMA_VACACIONAL_CAPTURADA_(lrTRABAJADOR, lr_Periodo, lrCONCEPTOS, lrCONCEPTOSANUALES)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium as a percentage of the vacation pay already computed for concepts 20 and
    ''' 20A, so those must run first on the same collection. The exempt ceiling is 15 times
    ''' GetSalarioMinimo_, reduced by the year's accumulated EX21 when an annual collection is
    ''' given. The part above the remaining allowance goes to PGR1 and Gravado, and EX21 is then
    ''' added to EXEN.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim lrCONCEPTOS, lrCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
        Dim lr_VaExe, lr_VaExeMinOur As Double
        Dim lrCONCEPTO As CLS_CONCEPTO
        Dim lr_Periodo As CLS_PERIODO
        Dim lrTRABAJADOR As CLS_TRABAJADORc
        Try
            '===========================================================================================
            lrCONCEPTOS = mCONCEPTOS
            '===========================================================================================
            lrTRABAJADOR = mTRABAJADOR
            '===========================================================================================
            lr_Periodo = mPERIODO
            '===========================================================================================
            lrCONCEPTOSANUALES = mCONCEPTOSANUALES
            '===========================================================================================
            'se agrego el cap2 ya que se incluyo la vacas de descanso
            lr_VaExeMinOur = (GetSalarioMinimo_(lrTRABAJADOR, lr_Periodo) * 15)
            ' Captured inputs are tried in order: Cap1 as days at the f_pvaca rate, Cap2 as a
            ' fixed amount, Cap3 as a percentage of 20 plus 20A, else 0. When reached from
            ' p_21_PRIMA_VACACIONAL_, 21 is not Capturado, so only the Else branch runs.
            If lrCONCEPTOS("21").Capturado Then
                If lrCONCEPTOS("21").Cap1 <> 0 Then
                    lrCONCEPTOS("21").Total = (lrCONCEPTOS("21").Cap1 * lrTRABAJADOR.SueldoDiario * (lrTRABAJADOR.f_pvaca / 100))
                Else
                    If lrCONCEPTOS("21").Cap2 <> 0 Then
                        lrCONCEPTOS("21").Total = lrCONCEPTOS("21").Cap2
                    Else
                        If lrCONCEPTOS("21").Cap3 <> 0 Then
                            lrCONCEPTOS("21").Total = (lrCONCEPTOS("20").Total + lrCONCEPTOS("20A").Total) * (lrCONCEPTOS("21").Cap3 / 100) 'PRIMA VACACIONAL PORCENTAJE TRABAJADOR
                        Else
                            lrCONCEPTOS("21").Total = 0
                        End If
                    End If
                End If
            Else
                ' With 20 at 1800, 20A at 0 and f_pvaca 25, Total is 450, and Cap1 records the
                ' combined day count of the two concepts.
                lrCONCEPTOS("21").Total = (lrCONCEPTOS("20").Total + lrCONCEPTOS("20A").Total) * (lrTRABAJADOR.f_pvaca / 100)
                lrCONCEPTOS("21").Cap1 = lrCONCEPTOS("20").Cap1 + lrCONCEPTOS("20A").Cap1
            End If

            ' With a minimum of 250 the ceiling is 3750; if 3500 of EX21 has accumulated this
            ' year, 250 remains, so a Total of 450 gives EX21 250, PGR1 +200, Exento 250 and
            ' Gravado 200.
            If Not (lrCONCEPTOSANUALES Is Nothing) Then
                '=====================================================================================================
                lrCONCEPTO = lrCONCEPTOSANUALES("EX21")
                If lr_Periodo.IsAnioInicio Then
                    lr_VaExe = lr_VaExeMinOur
                Else
                    lr_VaExe = (lr_VaExeMinOur - lrCONCEPTO.AcumuladoAnual)
                End If
                If lr_VaExe < 0 Then lr_VaExe = 0
                '=====================================================================================================
                If lr_VaExe > lrCONCEPTOS("21").Total Then
                    lrCONCEPTOS("EX21").Total = lrCONCEPTOS("21").Total
                    lrCONCEPTOS("21").Exento = lrCONCEPTOS("21").Total
                    lrCONCEPTOS("21").Gravado = lrCONCEPTOS("21").Total - lrCONCEPTOS("21").Exento
                    '=====================================================================================================
                Else
                    lrCONCEPTOS("EX21").Total = lr_VaExe
                    lrCONCEPTOS("PGR1").Total += (lrCONCEPTOS("21").Total - lr_VaExe)
                    ' When the allowance is used up, EX21 is 0 but Exento is one cent, so Gravado
                    ' is Total minus 0.01 while PGR1 receives the full Total.
                    lrCONCEPTOS("21").Exento = IIf(lr_VaExe <= 0, 0.01, lr_VaExe)
                    lrCONCEPTOS("21").Gravado = lrCONCEPTOS("21").Total - lrCONCEPTOS("21").Exento
                End If
                '=====================================================================================================
            Else
                ' With a ceiling of 3750 and no annual collection, a Total of 450 is wholly
                ' exempt, while a Total of 4000 puts 4000 in EX21, 3750 in Exento and 250 in
                ' Gravado.
                If lr_VaExeMinOur > lrCONCEPTOS("21").Total And lrCONCEPTOS("21").Total > 0 Then
                    lrCONCEPTOS("EX21").Total = lrCONCEPTOS("21").Total
                    lrCONCEPTOS("21").Exento = lrCONCEPTOS("21").Total
                    lrCONCEPTOS("21").Gravado = lrCONCEPTOS("21").Total - lrCONCEPTOS("21").Exento
                    '=====================================================================================================
                Else
                    lrCONCEPTOS("EX21").Total = lrCONCEPTOS("21").Total
                    lrCONCEPTOS("21").Exento = lr_VaExeMinOur
                    lrCONCEPTOS("21").Gravado = lrCONCEPTOS("21").Total - lrCONCEPTOS("21").Exento
                    '=====================================================================================================
                End If
            End If
            '=====================================================================================================
            lrCONCEPTOS("EXEN").Total += lrCONCEPTOS("EX21").Total
        Catch ex As Exception
            ' Values written before the failure stay in the collection and EXEN is not updated.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Pays the vacation premium once, in the period that contains the worker's hiring anniversary:
    ''' f_vaca days at SueldoDiario times f_pvaca percent, split against 15 times GetSalarioMinimo_
    ''' as in the proportional variant. Outside that period concept 21 is not recomputed, yet EX21
    ''' is still added to EXEN with whatever it already holds.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim lrCONCEPTOS, lrCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
        Dim lr_VaExe, lr_VaExeMinOur As Double
        Dim lrCONCEPTO As CLS_CONCEPTO
        Dim lr_Periodo As CLS_PERIODO
        Dim lrTRABAJADOR As CLS_TRABAJADORc
        Dim vtopdias As Double
        Dim lr_FECHAINI As Date
        Dim dTopDiasVac As Integer = 0
        Dim dTopPrimaVac As Integer = 0
        Try

            '===========================================================================================
            lrCONCEPTOS = mCONCEPTOS
            '===========================================================================================
            lrTRABAJADOR = mTRABAJADOR
            '===========================================================================================
            lr_Periodo = mPERIODO
            '===========================================================================================
            lrCONCEPTOSANUALES = mCONCEPTOSANUALES
            '===========================================================================================
            lr_VaExeMinOur = (GetSalarioMinimo_(lrTRABAJADOR, lr_Periodo) * 15)
            ' A FechaIngreso left at the default Date value falls back to FechaAlta as the start
            ' date.
            lr_FECHAINI = IIf(lrTRABAJADOR.FechaIngreso = #12:00:00 AM#, _
            lrTRABAJADOR.FechaAlta, lrTRABAJADOR.FechaIngreso)
            ' Days and percentage come from the worker record, not from captured fields; both are
            ' held in Integer locals, so any fractional part is rounded on assignment.
            dTopDiasVac = lrTRABAJADOR.f_vaca
            dTopPrimaVac = lrTRABAJADOR.f_pvaca
            ' The anniversary date is built from the hire day and month in Date.Now.Year, not
            ' the period's year, with New Date so the machine's culture plays no part. The
            ' premium is paid only when the worker started before the period and that anniversary
            ' falls between FechaInicial and FechaFinal inclusive.
            If lr_FECHAINI < lr_Periodo.FechaInicial And _
            lr_Periodo.FechaInicial <= New Date(Date.Now.Year, lr_FECHAINI.Month, lr_FECHAINI.Day) And _
            lr_Periodo.FechaFinal >= New Date(Date.Now.Year, lr_FECHAINI.Month, lr_FECHAINI.Day) Then
                vtopdias = DateDiff(DateInterval.Day, lr_FECHAINI, lr_Periodo.FechaInicial.AddMonths(-2)) / 365
                vtopdias = Decimal.Truncate(vtopdias)
                vtopdias = vtopdias + 1
                ' With f_vaca 12, SueldoDiario 300 and f_pvaca 25 the premium is 900, and Cap1
                ' records the 12 days.
                lrCONCEPTOS("21").Total = (dTopDiasVac * lrTRABAJADOR.SueldoDiario * (dTopPrimaVac / 100))
                lrCONCEPTOS("21").Cap1 = (dTopDiasVac)

                ' The exempt split below matches p_21_PRIMA_VACACIONAL_PROPORCIONAL_, including
                ' the one-cent Exento when no allowance is left.
                If Not (lrCONCEPTOSANUALES Is Nothing) Then
                    '=====================================================================================================
                    lrCONCEPTO = lrCONCEPTOSANUALES("EX21")
                    If lr_Periodo.IsAnioInicio Then
                        lr_VaExe = lr_VaExeMinOur
                    Else
                        lr_VaExe = (lr_VaExeMinOur - lrCONCEPTO.AcumuladoAnual)
                    End If
                    If lr_VaExe < 0 Then lr_VaExe = 0
                    '=====================================================================================================
                    If lr_VaExe > lrCONCEPTOS("21").Total Then
                        lrCONCEPTOS("EX21").Total = lrCONCEPTOS("21").Total
                        lrCONCEPTOS("21").Exento = lrCONCEPTOS("21").Total
                        lrCONCEPTOS("21").Gravado = lrCONCEPTOS("21").Total - lrCONCEPTOS("21").Exento
                        '=====================================================================================================
                    Else
                        lrCONCEPTOS("EX21").Total = lr_VaExe
                        lrCONCEPTOS("PGR1").Total += (lrCONCEPTOS("21").Total - lr_VaExe)
                        lrCONCEPTOS("21").Exento = IIf(lr_VaExe <= 0, 0.01, lr_VaExe)
                        lrCONCEPTOS("21").Gravado = lrCONCEPTOS("21").Total - lrCONCEPTOS("21").Exento
                    End If
                    '=====================================================================================================

                Else
                    If lr_VaExeMinOur > lrCONCEPTOS("21").Total And lrCONCEPTOS("21").Total > 0 Then
                        lrCONCEPTOS("EX21").Total = lrCONCEPTOS("21").Total
                        lrCONCEPTOS("21").Exento = lrCONCEPTOS("21").Total
                        lrCONCEPTOS("21").Gravado = lrCONCEPTOS("21").Total - lrCONCEPTOS("21").Exento
                        '=====================================================================================================
                    Else
                        lrCONCEPTOS("EX21").Total = lrCONCEPTOS("21").Total
                        lrCONCEPTOS("21").Exento = lr_VaExeMinOur
                        lrCONCEPTOS("21").Gravado = lrCONCEPTOS("21").Total - lrCONCEPTOS("21").Exento
                        '=====================================================================================================
                    End If
                End If
            End If
            lrCONCEPTOS("EXEN").Total += lrCONCEPTOS("EX21").Total
        Catch ex As Exception
            ' A hire date of 29 February in a year that is not a leap year makes New Date throw,
            ' so this message is shown and EXEN is not updated.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium from captured values: Cap1 days at Cap2 percent of SueldoDiario, or Cap3 as
    ''' a fixed amount, else 0. The exempt split against 15 times GetSalarioMinimo_ and the EXEN
    ''' update follow the proportional variant.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim lrCONCEPTOS, lrCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
        Dim lr_VaExe, lr_VaExeMinOur As Double
        Dim lrCONCEPTO As CLS_CONCEPTO
        Dim lr_Periodo As CLS_PERIODO
        Dim lrTRABAJADOR As CLS_TRABAJADORc
        Try
            '===========================================================================================
            lrCONCEPTOS = mCONCEPTOS
            '===========================================================================================
            lrTRABAJADOR = mTRABAJADOR
            '===========================================================================================
            lr_Periodo = mPERIODO
            '===========================================================================================
            lrCONCEPTOSANUALES = mCONCEPTOSANUALES
            '===========================================================================================

            'se agrego el cap2 ya que se incluyo la vacas de descanso
            lr_VaExeMinOur = (GetSalarioMinimo_(lrTRABAJADOR, lr_Periodo) * 15)

            ' When 21 is not Capturado, as on every call from p_21_PRIMA_VACACIONAL_, Total keeps
            ' whatever it already holds and only the exempt split below is redone.
            If lrCONCEPTOS("21").Capturado Then
                '----------------------
                If lrCONCEPTOS("21").Cap1 <> 0 AndAlso lrCONCEPTOS("21").Cap2 <> 0 Then
                    ' Both Cap1 and Cap2 must be nonzero; Cap1 6, Cap2 25 and SueldoDiario 300
                    ' give 450. If only one of them is set, the Cap3 amount is used instead.
                    lrCONCEPTOS("21").Total = (lrCONCEPTOS("21").Cap1 * lrTRABAJADOR.SueldoDiario * (lrCONCEPTOS("21").Cap2 / 100))
                Else
                    If lrCONCEPTOS("21").Cap3 <> 0 Then
                        lrCONCEPTOS("21").Total = (lrCONCEPTOS("21").Cap3)
                    Else
                        lrCONCEPTOS("21").Total = 0
                    End If
                End If
            End If

            ' Same allowance rule as the other variants: the full ceiling at the year start,
            ' otherwise the ceiling minus the EX21 accumulated in the annual collection, never
            ' below 0.
            If Not (lrCONCEPTOSANUALES Is Nothing) Then
                '=====================================================================================================
                lrCONCEPTO = lrCONCEPTOSANUALES("EX21")
                If lr_Periodo.IsAnioInicio Then
                    lr_VaExe = lr_VaExeMinOur
                Else
                    lr_VaExe = (lr_VaExeMinOur - lrCONCEPTO.AcumuladoAnual)
                End If
                If lr_VaExe < 0 Then lr_VaExe = 0
                '=====================================================================================================
                If lr_VaExe > lrCONCEPTOS("21").Total Then
                    lrCONCEPTOS("EX21").Total = lrCONCEPTOS("21").Total
                    lrCONCEPTOS("21").Exento = lrCONCEPTOS("21").Total
                    lrCONCEPTOS("21").Gravado = lrCONCEPTOS("21").Total - lrCONCEPTOS("21").Exento
                    '=====================================================================================================
                Else
                    ' When the allowance is exhausted EX21 stays 0 and Exento gets one cent; the
                    ' rest of Total above the allowance enters PGR1.
                    lrCONCEPTOS("EX21").Total = lr_VaExe
                    lrCONCEPTOS("PGR1").Total += (lrCONCEPTOS("21").Total - lr_VaExe)
                    lrCONCEPTOS("21").Exento = IIf(lr_VaExe <= 0, 0.01, lr_VaExe)
                    lrCONCEPTOS("21").Gravado = lrCONCEPTOS("21").Total - lrCONCEPTOS("21").Exento
                End If
                '=====================================================================================================
            Else
                If lr_VaExeMinOur > lrCONCEPTOS("21").Total And lrCONCEPTOS("21").Total > 0 Then
                    lrCONCEPTOS("EX21").Total = lrCONCEPTOS("21").Total
                    lrCONCEPTOS("21").Exento = lrCONCEPTOS("21").Total
                    lrCONCEPTOS("21").Gravado = lrCONCEPTOS("21").Total - lrCONCEPTOS("21").Exento
                    '=====================================================================================================
                Else
                    lrCONCEPTOS("EX21").Total = lrCONCEPTOS("21").Total
                    lrCONCEPTOS("21").Exento = lr_VaExeMinOur
                    lrCONCEPTOS("21").Gravado = lrCONCEPTOS("21").Total - lrCONCEPTOS("21").Exento
                    '=====================================================================================================
                End If
            End If
            '=====================================================================================================
            lrCONCEPTOS("EXEN").Total += lrCONCEPTOS("EX21").Total
        Catch ex As Exception
            ' Values written before the failure stay in the collection and EXEN is not updated.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Previous-year vacation premium (21A): a captured Cap1 is taken as the amount; otherwise
    ''' Total keeps its current value. Exento is 0, so the whole amount is taxable and added to
    ''' PGR1.
    ''' </summary>
    Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lrCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            '===========================================================================================
            lrCONCEPTOS = mCONCEPTOS
            '===========================================================================================
            'SE AGREGO EL CONCEPTO 21A ----------------
            If lrCONCEPTOS("21A").Capturado Then
                '----------------------
                lrCONCEPTOS("21A").Total = lrCONCEPTOS("21A").Cap1
            End If
            lrCONCEPTOS("PGR1").Total += lrCONCEPTOS("21A").Total
            lrCONCEPTOS("21A").Exento = 0 'CALCULAR EL EXENTO
            lrCONCEPTOS("21A").Gravado = lrCONCEPTOS("21A").Total - lrCONCEPTOS("21A").Exento
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity bonus (22): the first nonzero of Cap1, Cap2 and Cap3 is the amount, without
    ''' checking Capturado; if all three are 0, Total keeps its prior value. The amount is fully
    ''' taxable and added to PGR1.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lrCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            '===========================================================================================
            lrCONCEPTOS = mCONCEPTOS
            '===========================================================================================
            If lrCONCEPTOS("22").Cap1 <> 0 Then
                lrCONCEPTOS("22").Total = lrCONCEPTOS("22").Cap1
            Else
                If lrCONCEPTOS("22").Cap2 <> 0 Then
                    lrCONCEPTOS("22").Total = lrCONCEPTOS("22").Cap2
                Else
                    If lrCONCEPTOS("22").Cap3 <> 0 Then
                        lrCONCEPTOS("22").Total = lrCONCEPTOS("22").Cap3
                    End If
                End If
            End If

            '=====================================================================================================
            lrCONCEPTOS("PGR1").Total += lrCONCEPTOS("22").Total
            ' Exento 0 makes Gravado equal Total, matching what was added to PGR1.
            lrCONCEPTOS("22").Exento = 0 'CALCULAR EL EXENTO
            lrCONCEPTOS("22").Gravado = lrCONCEPTOS("22").Total - lrCONCEPTOS("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Compensation (23): Cap1 is a direct amount; otherwise Cap2 is prorated over a 30-day month
    ''' by the day count in DNOM.Total, which must already be set. The amount is fully taxable and
    ''' added to PGR1.
    ''' </summary>
    Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lrCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            '===========================================================================================
            lrCONCEPTOS = mCONCEPTOS

            If lrCONCEPTOS("23").Cap1 <> 0 Then
                lrCONCEPTOS("23").Total = lrCONCEPTOS("23").Cap1
            Else
                If lrCONCEPTOS("23").Cap2 <> 0 Then
                    ' Cap2 3000 with DNOM.Total 15 gives 3000 / 30 × 15 = 1500; a DNOM.Total of 0
                    ' gives 0.
                    lrCONCEPTOS("23").Total = lrCONCEPTOS("23").Cap2 / 30 * lrCONCEPTOS("DNOM").Total
                End If
            End If

            '=====================================================================================================
            lrCONCEPTOS("PGR1").Total += lrCONCEPTOS("23").Total
            lrCONCEPTOS("23").Exento = 0 'CALCULAR EL EXENTO
            lrCONCEPTOS("23").Gravado = lrCONCEPTOS("23").Total - lrCONCEPTOS("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed fund (24) follows the same first-nonzero rule as p_22_PREMIOxPRODUCTIVIDAD_: Cap1,
    ''' then Cap2, then Cap3, with Total left unchanged when all are 0 and the whole amount added to
    ''' PGR1 as taxable.
    ''' </summary>
    Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lrCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            '===========================================================================================
            lrCONCEPTOS = mCONCEPTOS
            '===========================================================================================
            If lrCONCEPTOS("24").Cap1 <> 0 Then
                lrCONCEPTOS("24").Total = lrCONCEPTOS("24").Cap1
            Else
                If lrCONCEPTOS("24").Cap2 <> 0 Then
                    lrCONCEPTOS("24").Total = lrCONCEPTOS("24").Cap2
                Else
                    If lrCONCEPTOS("24").Cap3 <> 0 Then
                        lrCONCEPTOS("24").Total = lrCONCEPTOS("24").Cap3
                    End If
                End If
            End If

            '=====================================================================================================
            lrCONCEPTOS("PGR1").Total += lrCONCEPTOS("24").Total
            lrCONCEPTOS("24").Exento = 0 'CALCULAR EL EXENTO
            lrCONCEPTOS("24").Gravado = lrCONCEPTOS("24").Total - lrCONCEPTOS("24").Exento
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Incentive (25) uses the same first-nonzero rule over Cap1, Cap2 and Cap3 and is added in
    ''' full to PGR1 with Exento 0.
    ''' </summary>
    Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lrCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            '===========================================================================================
            lrCONCEPTOS = mCONCEPTOS
            '===========================================================================================
            If lrCONCEPTOS("25").Cap1 <> 0 Then
                lrCONCEPTOS("25").Total = lrCONCEPTOS("25").Cap1
            Else
                If lrCONCEPTOS("25").Cap2 <> 0 Then
                    lrCONCEPTOS("25").Total = lrCONCEPTOS("25").Cap2
                Else
                    If lrCONCEPTOS("25").Cap3 <> 0 Then
                        lrCONCEPTOS("25").Total = lrCONCEPTOS("25").Cap3
                    End If
                End If
            End If

            '=====================================================================================================
            lrCONCEPTOS("PGR1").Total += lrCONCEPTOS("25").Total
            lrCONCEPTOS("25").Exento = 0 'CALCULAR EL EXENTO
            lrCONCEPTOS("25").Gravado = lrCONCEPTOS("25").Total - lrCONCEPTOS("25").Exento
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

End Class
