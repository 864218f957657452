' Computes payroll concept amounts for one worker and one period by reading and writing items of a
' concepts collection keyed by code, such as Total, Exento, Gravado, the captured values Cap1 to
' Cap3 and the Capturado flag. Current-period items come from mCONCEPTOS, month-to-date figures
' come from AcumuladoMensual in mANUALES, and rates come from the global gPARAMS02. p_50 and p_56B
' add their totals into PGR1, and the ISR methods read PGR1 as their taxable base, so those
' additions reach the tax only when they run first. The ISR methods reduce IMP1 and CRED to a
' withholding in 51 or a negative balance in 51A. No method returns a value, and each one shows
' any exception in a message box instead of raising it.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO

#Region "NOMINA CELULAR"
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim T_CONCEPTO = mTRABAJADOR
                Dim T_ANUALES = mANUALES
                Dim T_PERIODO = mPERIODO

                ' The total is reset first, so any company, branch or category that matches no
                ' branch below ends with 45A at zero.
                .Item("45A").Total = 0.0#

                T_CONCEPTO.LoadKardexBasico()

                Dim DiasDelMes As Double = 30.0#
                Dim DiasPagar As Double
                Dim DiasAnuales As Double
                Dim DiasTotales As Double

                ' The month length comes from the period's start date and replaces the 30 default,
                ' for example 28 for a non-leap February or 31 for March.
                DiasDelMes = System.DateTime.DaysInMonth(DateAndTime.Year(T_PERIODO.FechaInicial), DateAndTime.Month(T_PERIODO.FechaInicial))


                ' Paid days are DVIG + DVAC + SEPD + DPEND, minus DAUS, plus DIASO. For example,
                ' 15 + 0 + 0 + 0 − 1 + 0 = 14.
                DiasPagar = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DiasPagar = DiasPagar - .Item("DAUS").Total
                DiasPagar = DiasPagar + .Item("DIASO").Total

                DiasAnuales = T_ANUALES.Item("DVIG").AcumuladoMensual + T_ANUALES.Item("DVAC").AcumuladoMensual + T_ANUALES.Item("SEPD").AcumuladoMensual + T_ANUALES.Item("DPEND").AcumuladoMensual
                DiasAnuales = DiasAnuales - T_ANUALES.Item("DAUS").AcumuladoMensual
                DiasAnuales = DiasAnuales + T_ANUALES.Item("DIASO").AcumuladoMensual

                DiasTotales = DiasPagar + DiasAnuales

                ' When 45A is flagged AplicaUma = "SI", the daily cap value is
                ' gPARAMS02.UMA_Diario. Otherwise it is gPARAMS02.SalarioMinimoDf.
                Dim ValorDiaUMA2 As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim ValorSMDFAnual As Double = ValorDiaUMA2 * DiasPagar

                ' For a captured 45A, Cap1 is a monthly amount prorated by paid days. Category "C"
                ' divides by a flat 30 and other categories divide by the real month length. For
                ' example, Cap1 = 3000 with 15 paid days gives 1500 for "C", and 3000 / 31 × 15 =
                ' 1451.61 otherwise in a 31-day month.
                If .Item("45A").Capturado Then
                    If T_CONCEPTO.ClaveCompania.Trim = "001" Or T_CONCEPTO.ClaveCompania.Trim = "004" Then
                        If T_CONCEPTO.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30.0#) * DiasPagar
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / DiasDelMes) * DiasPagar
                        End If
                    End If
                    ' Company "005" is prorated only for branches "005" and "012". Its other
                    ' branches leave the total at zero.
                    If T_CONCEPTO.ClaveCompania.Trim = "005" And T_CONCEPTO.ClaveSucursal.Trim = "005" Then
                        If T_CONCEPTO.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30.0#) * DiasPagar
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / DiasDelMes) * DiasPagar
                        End If
                    End If
                    If T_CONCEPTO.ClaveCompania.Trim = "005" And T_CONCEPTO.ClaveSucursal.Trim = "012" Then
                        If T_CONCEPTO.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30.0#) * DiasPagar
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / DiasDelMes) * DiasPagar
                        End If
                    End If
                    If T_CONCEPTO.ClaveCompania.Trim = "002" Or T_CONCEPTO.ClaveCompania.Trim = "003" Then
                        If T_CONCEPTO.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30.0#) * DiasPagar
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / DiasDelMes) * DiasPagar
                        End If
                    End If

                    ' Company "006" prorates a captured 45A only for category "S", always over the
                    ' real month length.
                    If T_CONCEPTO.ClaveCompania.Trim = "006" Then
                        If T_CONCEPTO.CategoriaFactor.Trim = "S" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / DiasDelMes) * DiasPagar
                        End If
                    End If
                Else
                    ' When 45A is not captured, only company "006" category "C" gets an amount.
                    ' That amount is 10% of the daily wage per paid day, capped by the daily cap
                    ' value times the paid days, rounded to whole units. For example, a wage of
                    ' 500 over 15 days gives 750. If the daily cap value were 40, the cap would be
                    ' 600 and the total would become 600.
                    If T_CONCEPTO.ClaveCompania.Trim = "006" Then
                        If T_CONCEPTO.CategoriaFactor.Trim = "C" Then
                            ValorDiaUMA2 = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ValorSMDFAnual = ValorDiaUMA2 * DiasPagar
                            ValorSMDFAnual = Math.Round(ValorSMDFAnual, 0)
                            Dim ValorViaticosAnuales As Double = T_CONCEPTO.SueldoDiario * 0.1 * DiasPagar

                            .Item("45A").Total = ValorViaticosAnuales
                            If .Item("45A").Total > ValorSMDFAnual Then
                                .Item("45A").Total = ValorSMDFAnual
                            End If
                        End If
                    End If
                End If


                ' 45A is fully taxable, so Gravado always equals Total.
                .Item("45A").Exento = 0.0#
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim T_TRABAJADOR = mTRABAJADOR

                ' When Subsidio_Incap is 0, the method leaves item 46 exactly as it found it,
                ' including any earlier Total.
                If gPARAMS02.Subsidio_Incap = 0 Then
                    Exit Function
                End If


                ' The first non-zero capture wins. Cap1 is a number of days paid at 40% of the
                ' daily wage, for example 400 × 0.4 × 3 = 480. Cap2 is a number of days at the
                ' full daily wage. Cap3 is a fixed amount. When all three are zero, Total is not
                ' written.
                If Not .Item("46").Cap1 = 0 Then
                    .Item("46").Total = T_TRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                ElseIf Not .Item("46").Cap2 = 0 Then
                    .Item("46").Total = T_TRABAJADOR.SueldoDiario * .Item("46").Cap2
                ElseIf Not .Item("46").Cap3 = 0 Then
                    .Item("46").Total = .Item("46").Cap3
                End If

                ' A setting of 1 makes the subsidy fully taxable. Any other non-zero setting
                ' except 2 leaves Exento and Gravado unchanged.
                If gPARAMS02.Subsidio_Incap = 1 Then
                    .Item("46").Exento = 0.0#
                    .Item("46").Gravado = .Item("46").Total
                End If

                If gPARAMS02.Subsidio_Incap = 2 Then 'Subsidio Exento
                    .Item("46").Exento = .Item("46").Total
                    .Item("46").Gravado = 0.0#
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first non-zero capture among Cap1, Cap2 and Cap3 becomes the total. When all
                ' are zero, the existing Total is kept.
                If Not .Item("50").Cap1 = 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf Not .Item("50").Cap2 = 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf Not .Item("50").Cap3 = 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                ' The amount is added into the taxable base PGR1, which d_51_ISPT_ and
                ' d_51_ISPT_Proyecta read. Running this method twice in one calculation adds it
                ' twice.
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0.0#
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same priority as item 50: the first non-zero capture becomes the total, and the
                ' existing Total stays when all captures are zero.
                If Not .Item("56B").Cap1 = 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf Not .Item("56B").Cap2 = 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf Not .Item("56B").Cap3 = 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If
                ' The reimbursement also enters the PGR1 taxable base, with the same dependence on
                ' call order as item 50.
                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0.0#
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T_TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                ' Only a captured adjustment is written. Otherwise 890Z keeps whatever Total it
                ' already had.
                If .Item("890Z").Capturado Then .Item("890Z").Total = .Item("890Z").Cap1
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T_TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                ' The deduction mirrors p_890Z_AJUSTE_: only a captured 590Z takes Cap1 as its
                ' total.
                If .Item("590Z").Capturado Then .Item("590Z").Total = .Item("590Z").Cap1
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' VERSION AJUSTADA SEGUN DOCTO ENVIADO.
    ''' AQUELLOS TRABAJADORES QUE EN 2023 ESTUVIERON NOMINA CON OTRA COMPAÑIA(PREDECESORA)
    ''' DEBEN CAPTURAR EN 51C LA SUMA DE SUS ISPT EN AMBAS EMPRESAS AL 86 Art 142 y 151
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim _Impuestos_Ant As New CLS_IMPUESTOS
        Dim _Impuestos_Prox As New CLS_IMPUESTOS
        Dim _Impuestos_Dif_Sal_Prox As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                Dim Dias As Integer = System.DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))

                Dim SueldoDiario_ As Double = 0.0#
                Dim TotalGravado As Double = 0.0#
                Dim CuotaBruta As Double = 0.0#
                Dim TotalGravadoProx As Double = 0.0#
                Dim Diferencia As Double = 0.0#
                Dim PorcentajeImp As Double = 0.0#
                Dim Cuota As Double = 0.0#
                Dim ImporteImp As Double = 0.0#
                Dim PTU_REGLAMENTO_86_IMPUESTO_OTROS As Double = 0.0#
                Dim PTU_REGLAMENTO_86_IMPUESTO_ANT As Double = 0.0#


                ' Despite the name, this value is a monthly base equal to the daily wage times 30,
                ' for example 500 × 30 = 15000. It is taxed once here to give the reference ISPT.
                SueldoDiario_ = mTRABAJADOR.SueldoDiario * 30

                PTU_REGLAMENTO_86_IMPUESTO_OTROS = 0.0
                PTU_REGLAMENTO_86_IMPUESTO_ANT = 0.0

                _Impuestos_Ant.CalculoReglamento113SinSubsEmp_(SueldoDiario_)


                ' A captured 51B bypasses the calculation entirely and takes Cap1.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    ' For each extraordinary payment under rule 86, the annual amount is spread to
                    ' one month as amount / 365 × 30.4. The tax on base plus that share, minus the
                    ' tax on the base alone, gives a marginal rate, which is then applied to the
                    ' whole amount. For example, 36500 gives a share of 3040. If the tax rose from
                    ' 1000 to 1600, the rate would be 600 / 3040 ≈ 0.197 and the tax on the
                    ' payment ≈ 7204.
                    If .Item("08A").Reglamento = 86 Then
                        TotalGravado = .Item("08A").Total
                        CuotaBruta = ((TotalGravado / 365) * 30.4)
                        TotalGravadoProx = SueldoDiario_ + CuotaBruta

                        _Impuestos_Dif_Sal_Prox.CalculoReglamento113SinSubsEmp_(TotalGravadoProx)

                        ' ISPT is read right after each call, so each difference reflects the
                        ' amount just taxed even though the same object is reused for items 08A,
                        ' 31 and 31A.
                        Diferencia = _Impuestos_Dif_Sal_Prox.ISPT - _Impuestos_Ant.ISPT

                        ' A zero share, meaning a zero payment, produces no tax and avoids
                        ' dividing by zero.
                        If CuotaBruta <> 0 Then
                            PorcentajeImp = Diferencia / CuotaBruta

                            PTU_REGLAMENTO_86_IMPUESTO_ANT = TotalGravado * PorcentajeImp
                        Else
                            PTU_REGLAMENTO_86_IMPUESTO_ANT = 0.0#
                        End If
                    Else
                        PTU_REGLAMENTO_86_IMPUESTO_ANT = 0.0#
                    End If


                    If .Item("31").Reglamento = 86 Then
                        ' For item 31 only the taxable part is used, which is the total minus the
                        ' exempt amount in EX31.
                        TotalGravado = .Item("31").Total - .Item("EX31").Total
                        CuotaBruta = ((TotalGravado / 365) * 30.4)
                        TotalGravadoProx = SueldoDiario_ + CuotaBruta

                        _Impuestos_Dif_Sal_Prox.CalculoReglamento113SinSubsEmp_(TotalGravadoProx)

                        Diferencia = _Impuestos_Dif_Sal_Prox.ISPT - _Impuestos_Ant.ISPT

                        If CuotaBruta <> 0 Then
                            PorcentajeImp = Diferencia / CuotaBruta

                            PTU_REGLAMENTO_86_IMPUESTO_OTROS += TotalGravado * PorcentajeImp
                        Else
                            PTU_REGLAMENTO_86_IMPUESTO_OTROS += 0.0#
                        End If
                    Else
                        PTU_REGLAMENTO_86_IMPUESTO_OTROS += 0.0#
                    End If


                    If .Item("31A").Reglamento = 86 Then
                        TotalGravado = .Item("31A").Total
                        CuotaBruta = ((TotalGravado / 365) * 30.4)
                        TotalGravadoProx = SueldoDiario_ + CuotaBruta

                        _Impuestos_Dif_Sal_Prox.CalculoReglamento113SinSubsEmp_(TotalGravadoProx)

                        Diferencia = _Impuestos_Dif_Sal_Prox.ISPT - _Impuestos_Ant.ISPT

                        If CuotaBruta <> 0 Then
                            PorcentajeImp = Diferencia / CuotaBruta

                            PTU_REGLAMENTO_86_IMPUESTO_OTROS += TotalGravado * PorcentajeImp
                        Else
                            PTU_REGLAMENTO_86_IMPUESTO_OTROS += 0.0#
                        End If
                    Else
                        PTU_REGLAMENTO_86_IMPUESTO_OTROS += 0.0#
                    End If


                    ' 08A's tax is combined with the taxes of 31 and 31A. A negative combined
                    ' result is clipped to zero.
                    .Item("51B").Total = PTU_REGLAMENTO_86_IMPUESTO_OTROS + PTU_REGLAMENTO_86_IMPUESTO_ANT

                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function
    Public Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' All calculation is delegated to the shared table routine. This override point only
            ' adds the error message.
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim T_TRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            T_TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim T_PERIODO = mPERIODO
                Dim T_CONCEPTOS = mCONCEPTOS
                Dim T_ANUALES = mANUALES
                Dim Impuesto As Double, IMPBase As Double, IMPLimInf As Double, IMPCuotaFija As Double, IMPTasaExc As Double, IMPDiferencia As Double, IMPImpuesto As Double, CRED As Double


                Dim RIMP As Double = 0.0#
                Dim MesIMSS As Double
                Dim GRAVAR As Double, GRAVAA As Double


                Dim _DiasPagar As Double
                Dim _DiasAnuales As Double
                Dim _DiasTotales As Double
                Dim _DiasProyecta As Double


                ' The projection length in days comes from global parameters. It is used both to
                ' project the monthly base and to prorate the monthly tax back to the paid days.
                _DiasProyecta = gPARAMS02.DiasProyecta

                'MESES-DIAS ANUALES
                _DiasPagar = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                _DiasPagar = _DiasPagar - .Item("DAUS").Total
                ' Accumulated days use the same concepts as the current period, DVIG + SEPD +
                ' DPEND + DVAC + DIASC minus DAUS, taken from month-to-date totals. Unlike 45A,
                ' DIASO is not counted.
                _DiasAnuales = T_ANUALES.Item("DVIG").AcumuladoMensual + T_ANUALES.Item("SEPD").AcumuladoMensual + T_ANUALES.Item("DPEND").AcumuladoMensual + T_ANUALES.Item("DVAC").AcumuladoMensual + T_ANUALES.Item("DIASC").AcumuladoMensual
                _DiasAnuales = _DiasAnuales - T_ANUALES.Item("DAUS").AcumuladoMensual
                _DiasTotales = _DiasPagar + _DiasAnuales

                'Salario Gravado manual poniendo los Dias Anuales
                GRAVAR = 0.0#
                GRAVAA = 0.0#

                ' Tax and credit are calculated only when the current period has a positive
                ' combined base in PGR1 and PSGR. Otherwise IMP1, SUBS and CRED are zeroed.
                If .Item("PGR1").Total + .Item("PSGR").Total > 0 Then

                    ' At month end the real monthly total is taxed. Otherwise the month is
                    ' projected from the per-day average, for example (6000 + 6000) / 30 days ×
                    ' 30.4 = 12160. With no paid days the base is 0.
                    If T_PERIODO.IsMesFin Then
                        GRAVAR = IIf(_DiasPagar > 0, T_ANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + T_ANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total, 0)
                    Else
                        GRAVAR = IIf(_DiasPagar > 0, ((T_ANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + T_ANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / _DiasTotales) * _DiasProyecta, 0)
                    End If

                    ' SI SE VA EDITAR LA RETENCCION DE ISR
                    If Not .Item("PGR1").Cap1 = 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        GRAVAR = .Item("PGR1").Total
                    ElseIf Not .Item("PGR1").Cap2 = 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        GRAVAR = .Item("PGR1").Total
                    ElseIf Not .Item("PGR1").Cap3 = 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        GRAVAR = .Item("PGR1").Total
                    End If

                    ' The three tables are looked up by the same monthly base. Table 113 supplies
                    ' the tax bracket and table 115 supplies the credit.
                    Dim TABLAISP113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(GRAVAR)
                    Dim TABLAISP114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(GRAVAR)
                    Dim TABLAISP115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(GRAVAR)


                    IMPLimInf = TABLAISP113.LimiteInferior
                    IMPCuotaFija = TABLAISP113.CuotaFija
                    IMPTasaExc = TABLAISP113.Excedente / 100
                    ' The bracket formula is (base − lower limit) × rate + fixed fee. For example,
                    ' a base of 12160 in a bracket with limit 10000, rate 20% and fee 1000 gives
                    ' 2160 × 0.2 + 1000 = 1432.
                    IMPImpuesto = (GRAVAR - IMPLimInf) * IMPTasaExc + IMPCuotaFija

                    'OJO ISR_NETO Si es mes completo no proyecta
                    If T_PERIODO.IsMesFin Then ' si es quincena de MES COMPLETO
                        ' At month end, tax already withheld this month is subtracted, so this
                        ' period carries only the remainder. In other periods the monthly tax is
                        ' prorated to the paid days, for example 1432 / 30.4 × 15 ≈ 706.58.
                        IMPImpuesto = IMPImpuesto - T_ANUALES.Item("IMP1").AcumuladoMensual
                    Else
                        IMPImpuesto = IMPImpuesto / _DiasProyecta * _DiasPagar
                    End If

                    .Item("IMP1").Total = IMPImpuesto
                    If .Item("IMP1").Capturado Then .Item("IMP1").Total = .Item("IMP1").Cap1

                    .Item("SUBS").Total = 0.0#

                    ' The credit is the fixed amount of table 115. At month end, credit already
                    ' given is subtracted and the rest is prorated by the period's Dias. Otherwise
                    ' it is prorated over the projection days.
                    IMPDiferencia = TABLAISP115.CuotaFija
                    If T_PERIODO.IsMesFin Then ' si es quincena de MES COMPLETO
                        IMPDiferencia = IMPDiferencia - T_ANUALES.Item("CRED").AcumuladoMensual
                        IMPDiferencia = IMPDiferencia / T_PERIODO.Dias * _DiasPagar
                    Else
                        IMPDiferencia = IMPDiferencia / _DiasProyecta * _DiasPagar
                    End If
                    .Item("CRED").Total = IMPDiferencia
                    ' Captured IMP1 and CRED override only their own computed values. The net
                    ' withholding below then uses whichever values remain.
                    If .Item("CRED").Capturado Then .Item("CRED").Total = .Item("CRED").Cap1
                Else
                    .Item("IMP1").Total = 0.0#
                    .Item("SUBS").Total = 0.0#
                    .Item("CRED").Total = 0.0#
                End If

                ' A positive difference goes to 51 as withholding, and a negative one goes to 51A
                ' as a negative amount. When the difference is exactly zero, neither item is
                ' written.
                Dim iDif As Double = .Item("IMP1").Total - .Item("CRED").Total
                If iDif > 0 Then .Item("51").Total = iDif : .Item("51A").Total = 0.0#
                If iDif < 0 Then .Item("51").Total = 0.0# : .Item("51A").Total = iDif

                ' At month end with positive perceptions, days worked are recounted net of
                ' absences and of incapacity days, taken as a positive count for both the current
                ' period and the month-to-date totals.
                If T_PERIODO.IsMesFin And .Item("PERC").Total > 0 Then
                    Dim _Dias As Integer = System.DateTime.DaysInMonth(DateAndTime.Year(T_PERIODO.FechaInicial), DateAndTime.Month(T_PERIODO.FechaInicial))
                    Dim Dias As Double = 0.0#
                    Dias += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                    Dias -= .Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total)
                    'Anuales
                    Dias += T_ANUALES.Item("DVIG").AcumuladoMensual + T_ANUALES.Item("SEPD").AcumuladoMensual + T_ANUALES.Item("DPEND").AcumuladoMensual + T_ANUALES.Item("DVAC").AcumuladoMensual
                    Dias -= T_ANUALES.Item("DAUS").AcumuladoMensual + IIf(T_ANUALES.Item("DINCAP").AcumuladoMensual < 0, T_ANUALES.Item("DINCAP").AcumuladoMensual * -1, T_ANUALES.Item("DINCAP").AcumuladoMensual)


                    ' Workers with Aplica_Dev_ISR and negative monthly tax get that tax as a
                    ' positive amount in 800. 51A becomes the credit prorated over days worked out
                    ' of the calendar month, negated, for example 300 / 30 × 28 × −1 = −280. Other
                    ' workers with negative tax have IMP1, CRED, 51 and 51A all zeroed.
                    If T_TRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = .Item("CRED").Total / _Dias * Dias * -1
                        If .Item("PERC").Total <= 0 Then .Item("IMP1").Total = 0 : .Item("CRED").Total = 0 : .Item("800").Total = 0
                    ElseIf Not T_TRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If
                End If

                ' Captured values are applied last. When both 51 and 51A are captured, the 51A
                ' line runs second, so 51 ends at zero.
                If .Item("51").Capturado Then .Item("51").Total = .Item("51").Cap1 : .Item("51A").Total = 0.0#
                If .Item("51A").Capturado Then .Item("51").Total = 0.0# : .Item("51A").Total = .Item("51A").Cap1
            End With
        Catch ex As Exception
            ' The worker is declared outside the Try so the message can show its key.
            System.Windows.Forms.MessageBox.Show("d_51_ISR_ (" & T_TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim T_TRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            T_TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim T_PERIODO = mPERIODO
                Dim T_ANUALES = mANUALES
                Dim Impuesto As Double, IMPBase As Double, IMPLIMI As Double, IMPLIMIFIJA As Double, IMPLIMIEXC As Double, IMPDIF As Double, IMPIMP As Double, CRED As Double
                Dim RIMP As Double = 0.0#
                'Mensualizamos
                'O EL PERIODO MENOS LA SECUENCIA ACTUAL
                Dim MesIMSS As Double

                ' This counts the remaining periods of the month including the current one. For
                ' example, 2 periods per month with the current one being 1 gives 2, and an
                ' out-of-range sequence is clamped to 1.
                Dim SECUENCIAS As Integer = T_PERIODO.SecuenciasMes - T_PERIODO.SecuenciaActual + 1

                If SECUENCIAS <= 0 Then
                    SECUENCIAS = 1
                End If

                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    MesIMSS = .Item("PGR1").Total
                Else
                    ' The month is projected by repeating the current base over the remaining
                    ' periods and adding what has already accumulated. For example, 6000 × 2 + 0 =
                    ' 12000 in the first half and 6000 × 1 + 6000 = 12000 in the second. A
                    ' captured PGR1 is taken as the monthly base as it stands.
                    MesIMSS = (.Item("PGR1").Total) * SECUENCIAS + T_ANUALES.Item("PGR1").AcumuladoMensual
                End If


                ' The guard tests the current-period PGR1 after any capture. A zero or negative
                ' base zeroes IMP1, CRED and SUBS.
                If .Item("PGR1").Total > 0 Then
                    Dim TABLAISP113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(MesIMSS)
                    Dim TABLAISP114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(MesIMSS)
                    Dim TABLAISP115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(MesIMSS)

                    'NO PROYECTA
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1

                    Else
                        IMPLIMI = TABLAISP113.LimiteInferior
                        IMPLIMIFIJA = TABLAISP113.CuotaFija
                        IMPLIMIEXC = TABLAISP113.Excedente / 100
                        IMPDIF = (MesIMSS - IMPLIMI)
                        IMPIMP = (IMPDIF * IMPLIMIEXC + IMPLIMIFIJA)
                        ' Monthly tax minus tax already withheld this month gives the remaining
                        ' tax for the month.
                        .Item("IMP1").Total = (IMPIMP) - T_ANUALES.Item("IMP1").AcumuladoMensual

                    End If


                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        .Item("CRED").Total = (TABLAISP115.CuotaFija) - T_ANUALES.Item("CRED").AcumuladoMensual
                    End If
                    ' The remaining tax and credit are spread evenly over the remaining periods.
                    ' This division also applies to captured IMP1 and CRED values.
                    .Item("IMP1").Total = .Item("IMP1").Total / SECUENCIAS
                    .Item("CRED").Total = .Item("CRED").Total / SECUENCIAS

                Else
                    .Item("IMP1").Total = 0.0#
                    .Item("CRED").Total = 0.0#
                    .Item("SUBS").Total = 0.0#

                End If

                Dim DIF As Double

                DIF = .Item("IMP1").Total - .Item("CRED").Total
                If DIF > 0 Then .Item("51").Total = DIF : .Item("51A").Total = 0.0#
                If DIF < 0 Then .Item("51").Total = 0.0# : .Item("51A").Total = DIF


                ' The first non-zero capture among Cap1, Cap2 and Cap3 replaces the computed 51,
                ' and 51A is cleared even when all captures are zero. The 51A block runs
                ' afterwards, so it wins when both items are captured.
                If .Item("51").Capturado Then
                    If Not .Item("51").Cap1 = 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf Not .Item("51").Cap2 = 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf Not .Item("51").Cap3 = 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0.0#
                End If
                If .Item("51A").Capturado Then
                    If Not .Item("51A").Cap1 = 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf Not .Item("51A").Cap2 = 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf Not .Item("51A").Cap3 = 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0.0#
                End If

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_Proyecta (" & T_TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            ' The calculation is delegated to the shared routine, with Operacion passed through
            ' unchanged.
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function
#End Region
End Class
