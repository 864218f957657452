' Computes one worker's payroll concepts for a period: fund refunds and liquidations, food
' vouchers, incapacity subsidy, net-pay adjustment, and income tax with its subsidy and credit.
' Each function looks up concepts by key in the mCONCEPTOS collection and sets their Total, Exento
' and Gravado. Several functions also add to shared running concepts: PGR1 (the base the tax
' functions pass to the tax tables), EXEN, EX44 and EX49. Call order therefore matters: everything
' that adds to PGR1 must run before d_51_ISPT_ANTERIOR or d_51_ISPT_SegunTabla, p_45 must run
' before p_45A, and d_51x must run after whichever function assigns 51. Captured amounts (Cap1,
' then Cap2, then Cap3, the first non-zero one winning) override the formulas. Each function
' returns Nothing; on an exception it shows a message box and leaves whatever it had already
' written.
Partial Public Class CLS_REEF
    Implements I_FORMULARIO

    ''' <summary>
    ''' Total comes from the first non-zero captured amount, or from the saldo "54" balance when the
    ''' concept is not captured. If it is captured but every Cap is zero, or there is no "54" saldo,
    ''' the previous Total is kept. The whole amount is treated as exempt.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mCAPTURADOS As CLS_COLLECTION_CONCEPTOS
        Try
            mCAPTURADOS = mANUALES
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("44")
            'ESTA PARTE ES LA FORMULA QUE ESPECIFICA EL CLIENTE
            If mCONCEPTO.Capturado Then
                'TOMA EL IMPORTE DEL CONCEPTO CAPTURADO
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                End If
            Else
                ' The check treats a missing "54" balance as Nothing, so Total is left untouched
                ' rather than the access failing.
                If mSALDOS("54") IsNot Nothing Then
                    mCONCEPTO.Total = mSALDOS("54").Saldo
                End If
            End If
            ' Exento equals Total, so Gravado always comes out as 0.
            mCONCEPTO.Exento = mCONCEPTO.Total
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

            ' EX44 is added to with +=, and p_44A adds to it as well. Running either function
            ' twice for the same period counts its exempt amount twice.
            mCONCEPTOS("EX44").Total += mCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same logic as p_44 applied to concept 44A. It also reads the "54" saldo and adds into the
    ''' same EX44 accumulator, so EX44 ends as the sum of both refunds.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mCAPTURADOS As CLS_COLLECTION_CONCEPTOS
        Try
            mCAPTURADOS = mANUALES
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("44A")
            'ESTA PARTE ES LA FORMULA QUE ESPECIFICA EL CLIENTE
            If mCONCEPTO.Capturado Then
                'TOMA EL IMPORTE DEL CONCEPTO CAPTURADO
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                End If
            Else
            ' Uses the same "54" balance as p_44, so a non-captured 44 and 44A both receive the
            ' full balance.
            If mSALDOS("54") IsNot Nothing Then mCONCEPTO.Total = mSALDOS("54").Saldo
            End If
            mCONCEPTO.Exento = mCONCEPTO.Total
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

            mCONCEPTOS("EX44").Total += mCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Unlike the refund functions, a captured concept with all Caps zero sets Total to 0. Neither
    ''' Exento nor Gravado is set here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("43")
            'ESTA PARTE ES LA FORMULA QUE ESPECIFICA EL CLIENTE
            If mCONCEPTO.Capturado Then
                'TOMA EL IMPORTE DEL CONCEPTO CAPTURADO
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If

            Else
                ' Division binds before subtraction, so this is AcumuladoAnual minus half of 71.
                ' Example: 1000 - 200 / 2 = 900, not 400.
                mCONCEPTO.Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2

            End If



        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Identical to p_43 but for concept 43A. It uses the same 54 and 71 figures, so both concepts
    ''' get the same non-captured amount.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("43A")
            'ESTA PARTE ES LA FORMULA QUE ESPECIFICA EL CLIENTE
            If mCONCEPTO.Capturado Then
                'TOMA EL IMPORTE DEL CONCEPTO CAPTURADO
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If

            Else
                ' Evaluated as AcumuladoAnual - (71.Total / 2), as in p_43.
                mCONCEPTO.Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2

            End If



        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the food voucher amount only at month end or when it is captured; otherwise the
    ''' amount stays 0. It caps the amount at 30 days of the daily tope and rounds it to a whole
    ''' number. It then splits the amount into exempt EX49, the EXEN and PGR1 accumulators, and
    ''' mirror concept 49.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mCAPTURADOS As CLS_COLLECTION_CONCEPTOS
        Try
            mPERIODO = mPERIODO
            mTRABAJADOR = mTRABAJADOR
            Dim DiasCotizadosPeriodo As Integer
            mCAPTURADOS = mCONCEPTOS
            With mCAPTURADOS
                ' Days in this period are the sum of the DVIG, DVAC and DPEND totals.
                DiasCotizadosPeriodo = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total

            End With

            Dim DiasCotizadosAcumulado As Integer
            Dim PagosAnteriores As Double
            Dim AcumuladoAnterior As Double
            With mANUALES
                ' The month-so-far days and base pay (01+05+20) come from the AcumuladoMensual
                ' values in mANUALES.
                DiasCotizadosAcumulado = .Item("DVIG").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("DPEND").AcumuladoMensual
                AcumuladoAnterior = .Item("01").AcumuladoMensual + .Item("05").AcumuladoMensual + .Item("20").AcumuladoMensual
            End With

            ' A worker who started within this period has no earlier pay this month, so the
            ' accumulated days and pay are reset to 0.
            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                DiasCotizadosAcumulado = 0
                AcumuladoAnterior = 0

            End If

            ' The daily tope is the UMA when Aplica_Uma is "SI", and the minimum wage for any
            ' other value.
            Dim TopeUmas As Double = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Example: a tope of 100.5 gives 3015 after rounding to 0 decimals.
            Dim MaximoMensual As Double = TopeUmas * 30
            MaximoMensual = Math.Round(MaximoMensual, 0)


            Dim VALOR_VALES As Double = 0
            Dim EXENTO_VALES As Double

            ' Outside month end, a non-captured voucher stays 0, so Total is set to 0 below.
            If mPERIODO.IsMesFin Or (mCONCEPTOS("45").Capturado) Then
                Dim mPorcentajeVales As Double
                ' A captured voucher uses only Cap1; Cap2 and Cap3 are ignored here.
                If mCONCEPTOS("45").Capturado Then
                    If mCONCEPTOS("45").Cap1 <> 0 Then
                        VALOR_VALES = mCONCEPTOS("45").Cap1
                    Else
                        VALOR_VALES = 0
                    End If
                Else
                    ' Workers whose TipoTrabajador starts with "S" get 10 topes per 30 days
                    ' worked. Example: a tope of 100 and 30 days gives 100 * 10 / 30 * 30 = 1000.
                    ' All other workers get a percentage of month-to-date pay 01+05+20.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mPorcentajeVales = gPARAMS02.ValesDespensaSp
                        ' mPorcentajeVales is set in this branch, but the formula does not use it.
                        VALOR_VALES = (TopeUmas) * 10 / 30 * (DiasCotizadosPeriodo + DiasCotizadosAcumulado)
                    Else
                        mPorcentajeVales = gPARAMS02.ValesDespensaCp
                        VALOR_VALES = (mCONCEPTOS("01").Total + mCONCEPTOS("05").Total + mCONCEPTOS("20").Total + AcumuladoAnterior) * mPorcentajeVales
                    End If
                End If
            End If

            ' The cap applies to captured amounts too.
            If VALOR_VALES > MaximoMensual Then
                VALOR_VALES = MaximoMensual
            End If
            ' Rounding goes up only when the fraction is strictly above 0.5. Example: 123.6
            ' becomes 124, while 123.5 and 123.4 become 123.
            If VALOR_VALES - Decimal.Truncate(CDec(VALOR_VALES)) > 0.5 Then
                VALOR_VALES = Decimal.Truncate(CDec(VALOR_VALES)) + 1
            Else
                VALOR_VALES = Decimal.Truncate(CDec(VALOR_VALES))
            End If
            mCONCEPTOS("45").Total = VALOR_VALES

            ' Total is already capped at the whole-number MaximoMensual, and rounding a value at
            ' or below a whole number cannot exceed it. So the exempt amount equals Total, and the
            ' PGR1 increase below is 0.
            EXENTO_VALES = IIf(mCONCEPTOS("45").Total <= MaximoMensual, mCONCEPTOS("45").Total, MaximoMensual)

            ' EX49 is assigned, not added to, so p_45A must run after this function to keep its +=
            ' on EX49.
            mCONCEPTOS("EX49").Total = EXENTO_VALES
            mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX49").Total
            mCONCEPTOS("PGR1").Total += mCONCEPTOS("45").Total - mCONCEPTOS("EX49").Total

            ' Concept 49 mirrors 45 so that p_45A can add its complement to the same Total and
            ' Exento.
            mCONCEPTOS("49").Total = mCONCEPTOS("45").Total  'Vales de despensa "GRAV. 45 EXEN. 49"
            mCONCEPTOS("49").Exento = EXENTO_VALES


            mCONCEPTOS("49").Gravado = mCONCEPTOS("49").Total - mCONCEPTOS("49").Exento
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try


    End Function
    ''' <summary>
    ''' Adds a captured voucher complement (Cap1 only) on top of concept 45. p_45 must have run
    ''' first, because this function reads 45.Total and adds to the EX49 and 49.Exento values that
    ''' p_45 assigns. A non-captured 45A keeps its existing Total.
    ''' </summary>
    Public Function p_45A_COMPLEMENTO_VALES(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mCAPTURADOS As CLS_COLLECTION_CONCEPTOS
        Try
            mCAPTURADOS = mCONCEPTOS
            'ESTA PARTE ES LA FORMULA QUE ESPECIFICA EL CLIENTE
            If mCONCEPTOS("45A").Capturado Then
                'TOMA EL IMPORTE DEL CONCEPTO CAPTURADO
                mCONCEPTOS("45A").Total = mCONCEPTOS("45A").Cap1
            End If
            ' The full complement goes into PGR1 and its own Gravado, yet it is also added to
            ' EX49, EXEN and 49.Exento.
            mCONCEPTOS("PGR1").Total += mCONCEPTOS("45A").Total
            mCONCEPTOS("45A").Exento = 0
            mCONCEPTOS("45A").Gravado = mCONCEPTOS("45A").Total - mCONCEPTOS("45A").Exento

            mCONCEPTOS("EX49").Total += mCONCEPTOS("45A").Total
            mCONCEPTOS("EXEN").Total += mCONCEPTOS("45A").Total

            ' 49.Total is recomputed from 45 plus 45A, while Exento is added to. Running this
            ' twice therefore raises Exento but not Total.
            mCONCEPTOS("49").Total = mCONCEPTOS("45").Total + mCONCEPTOS("45A").Total  'Vales de despensa "GRAV. 45 EXEN. 49"
            mCONCEPTOS("49").Exento += mCONCEPTOS("45A").Total


            mCONCEPTOS("49").Gravado = mCONCEPTOS("49").Total - mCONCEPTOS("49").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_COMPLEMENTO_VALES : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Does nothing when Subsidio_Incap is 0. Otherwise Total is the first non-zero of: Cap1 days
    ''' at 40% of the daily wage, Cap2 days at the full daily wage, or the Cap3 amount. Example: a
    ''' daily wage of 500 and Cap1 = 3 gives 500 * 0.4 * 3 = 600. With all Caps zero, the previous
    ''' Total is kept.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            mCONCEPTOS = mCONCEPTOS
            mTRABAJADOR = mTRABAJADOR
            If gPARAMS02.Subsidio_Incap <> 0 Then
                If mCONCEPTOS("46").Cap1 <> 0 Then
                    mCONCEPTOS("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * mCONCEPTOS("46").Cap1
                ElseIf mCONCEPTOS("46").Cap2 <> 0 Then
                    mCONCEPTOS("46").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("46").Cap2
                ElseIf mCONCEPTOS("46").Cap3 <> 0 Then
                    mCONCEPTOS("46").Total = mCONCEPTOS("46").Cap3

                End If
                ' A Subsidio_Incap of 1 makes the whole amount taxable; any other non-zero value
                ' makes it all exempt.
                mCONCEPTOS("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, mCONCEPTOS("46").Total)
                mCONCEPTOS("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, mCONCEPTOS("46").Total, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Total is the first non-zero Cap, otherwise the previous Total. The whole amount is added to
    ''' PGR1 and treated as taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            mCONCEPTOS = mCONCEPTOS
            '*** 50 AJUSTE SUELDOS NETOS (PAGOS EFECTIVO)
            'CONCEPTO=50

            If mCONCEPTOS("50").Cap1 <> 0 Then
                mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1
            ElseIf mCONCEPTOS("50").Cap2 <> 0 Then
                mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap2
            ElseIf mCONCEPTOS("50").Cap3 <> 0 Then
                mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap3
            End If

            mCONCEPTOS("PGR1").Total += mCONCEPTOS("50").Total

            mCONCEPTOS("50").Exento = 0
            mCONCEPTOS("50").Gravado = mCONCEPTOS("50").Total - mCONCEPTOS("50").Exento
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds to 51 the tax attributable to the 31 minus EX31 amount, using an average rate. It
    ''' computes tax on one month's salary with and without a monthly share of that amount, divides
    ''' the difference by the share to get a rate, and applies the rate to the full amount. Because
    ''' it adds with +=, it must run after whichever function assigns 51.Total, or that assignment
    ''' discards this amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim ImporteReglamento113 As Double

            Dim SueldoMensual113 As Double
            Dim IspMensual86_113 As Double
            Dim IspMensual86 As Double
            Dim mISPMensual86 As Double
            Dim PagoSueldo As Double
            Dim PagoPtu As Double
            Dim MontoPTU As Double
            Dim DiasMes As Integer
            Dim ImportePTUExento As Double
            Dim FactorReglamento113 As Double
            Dim mImpuesto113 As New CLS_IMPUESTOS
            Dim mImpuesto86 As New CLS_IMPUESTOS
            Dim mImpuesto86_113 As New CLS_IMPUESTOS

            mCONCEPTOS = mCONCEPTOS
            ' The month of the period's start date sets the day count. Example: a February start
            ' in a non-leap year gives 28 days.
            DiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            PagoSueldo = mTRABAJADOR.SueldoDiario * DiasMes
            'CALCULO CON LA tabla PARA NO GRAVADO DE 10%
            mImpuesto113.CalculoReglamento113_(PagoSueldo)
            'PARA PROMEDIAR EL IMPUESTO**************************************************************

            If mCONCEPTOS("31").Reglamento = 86 Then
                ImportePTUExento = mCONCEPTOS("31").Total - mCONCEPTOS("EX31").Total
                ' Example: 3650 / 365 * 30.4 = 304 as the monthly share.
                SueldoMensual113 = ImportePTUExento / 365 * 30.4

                IspMensual86 = PagoSueldo + SueldoMensual113
                mImpuesto86_113.CalculoReglamento113_(IspMensual86)
                ' The difference between the two ISPT results is the extra tax caused by adding
                ' the share to the salary.
                FactorReglamento113 = (mImpuesto86_113.ISPT - mImpuesto113.ISPT)
                ' With a zero share there is no rate to derive, so the added amount is 0.
                If SueldoMensual113 <> 0 Then
                    mISPMensual86 = FactorReglamento113 / SueldoMensual113
                    MontoPTU = ImportePTUExento * mISPMensual86
                Else : MontoPTU = 0
                End If

            Else
                MontoPTU = 0
            End If

            ' Concepts with any Reglamento other than 86 add 0.
            mCONCEPTOS("51").Total += MontoPTU

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes monthly ISR from PGR1 through tables 113 (tax), 114 (subsidy) and 115 (credit),
    ''' then splits the net result into 51 (tax due) or 51A (amount in the worker's favour). In the
    ''' month's first period, the base is projected to DiasProyecta days and results are scaled back
    ''' to the days worked. In later periods, the base adds the previous PGR1, and previously
    ''' recorded IMP1 and CRED are subtracted. Captured Caps override PGR1, IMP1, CRED, 51 and 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ANTERIOR(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim ImporteGravable As Double
        Dim CreditoMensual As Double
        Dim ImporteDeUnMesSub As Double
        Dim mTablaIsr113 As CLS_TABLAS_IMPUESTOS
        Dim MontoImpuesto86 As Double
        Dim MontoImpuesto86_113 As Double
        Dim MontoCrediptoAnterior As Double
        Dim ImporteFinalIsr As Double
        Dim ImporteFinalSub As Double
        Dim ImporteFinalAcred As Double
        Dim ImporteNetoIsr As Double
        Dim MontoSubsidio113 As Double

        Dim ImporteFinalDiasAnterior As Double
        Dim FactorParaMesInicio As Double

        Dim MontoExcedente As Double
        Dim MontoExcedenteSubsidio As Double

        Dim DiasTotal As Double
        Dim mTrabajadorActual As CLS_TRABAJADORc

        Try

            mTrabajadorActual = mTRABAJADOR
            mCONCEPTOS = mCONCEPTOS
            mPERIODO = mPERIODO

            DiasTotal = gPARAMS02.DiasProyecta
            ' The days worked in this period; they are used as the divisor when projecting the
            ' base.
            FactorParaMesInicio = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total
            ImporteFinalDiasAnterior = mTrabajadorActual.DVIG_anterior + mTrabajadorActual.DIAS_anterior + mTrabajadorActual.DPEND_anterior
            If mPERIODO.IsMesInicio Then
                If FactorParaMesInicio > 0 Then
                    ' Example: PGR1 1500 over 15 days, with DiasProyecta 30.4, gives a projected
                    ' base of 3040.
                    ImporteGravable = mCONCEPTOS("PGR1").Total / FactorParaMesInicio * DiasTotal
                Else
                    ImporteGravable = 0
                End If

            Else
                'PARA MES NORMAL
                ImporteGravable = mCONCEPTOS("PGR1").Total + mTrabajadorActual.PGR1_anterior
            End If


            'LOS CAPTURADOS COMO ACUMULADO SRIA 113
            If mCONCEPTOS("PGR1").Cap1 <> 0 Then
                ' A captured PGR1 always uses the projection formula, even outside the first
                ' period. It also overwrites PGR1.Total with the captured figure.
                mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1
                ImporteGravable = mCONCEPTOS("PGR1").Total / FactorParaMesInicio * DiasTotal
            ElseIf mCONCEPTOS("PGR1").Cap2 <> 0 Then
                mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap2
                ImporteGravable = mCONCEPTOS("PGR1").Total / FactorParaMesInicio * DiasTotal
            ElseIf mCONCEPTOS("PGR1").Cap3 <> 0 Then
                mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap3
                ImporteGravable = mCONCEPTOS("PGR1").Total / FactorParaMesInicio * DiasTotal
            End If

            mTablaIsr113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ImporteGravable)
            Dim mTablaIsr114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ImporteGravable)
            Dim mTablaIsr115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ImporteGravable)

            'CALCULO DE ISR REGULAR
            MontoImpuesto86 = mTablaIsr113.LimiteInferior
            MontoImpuesto86_113 = mTablaIsr113.CuotaFija
            MontoExcedente = mTablaIsr113.Excedente / 100
            ' Standard table formula: the excess over LimiteInferior times the Excedente
            ' percentage, plus CuotaFija. Example: a base of 3040 with limit 3000, 10% and fixed
            ' 50 gives 40 * 0.1 + 50 = 54.
            ImporteFinalIsr = (ImporteGravable - MontoImpuesto86) * MontoExcedente + MontoImpuesto86_113

            If mPERIODO.IsMesInicio Then
                mCONCEPTOS("IMP1").Total = (ImporteFinalIsr) / DiasTotal * FactorParaMesInicio
            Else
                ' In later periods, tax is computed on the cumulative base, and what was already
                ' recorded as IMP1_anterior is subtracted.
                mCONCEPTOS("IMP1").Total = (ImporteFinalIsr) - mTrabajadorActual.IMP1_anterior
            End If
            'LOS CAPTURADOS COMO ACUMULADO SRIA 113
            If mCONCEPTOS("IMP1").Capturado Then
                If mCONCEPTOS("IMP1").Cap1 <> 0 Then
                    mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1

                ElseIf mCONCEPTOS("IMP1").Cap2 <> 0 Then
                    mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap2

                ElseIf mCONCEPTOS("IMP1").Cap3 <> 0 Then
                    mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap3

                End If
            End If
            '------ ACREDITAMENTO
            MontoSubsidio113 = mTablaIsr114.LimiteInferior
            MontoCrediptoAnterior = mTablaIsr114.CuotaFija
            MontoExcedenteSubsidio = mTablaIsr114.Excedente / 100
            ' The subsidy applies table 114's percentage on top of the table 113 rate
            ' (MontoExcedente), plus the 114 fixed fee, all scaled by FactorSubcidio. SUBN
            ' receives the part of that amount left out by the factor.
            ImporteFinalAcred = ((ImporteGravable - MontoSubsidio113) * MontoExcedente * MontoExcedenteSubsidio + MontoCrediptoAnterior) * gPARAMS02.FactorSubcidio
            If mPERIODO.IsMesInicio Then
                mCONCEPTOS("SUBS").Total = ImporteFinalAcred / DiasTotal * FactorParaMesInicio
                mCONCEPTOS("SUBN").Total = ((ImporteGravable - MontoSubsidio113) * MontoExcedente * MontoExcedenteSubsidio + MontoCrediptoAnterior - ImporteFinalAcred) / DiasTotal * FactorParaMesInicio
            Else
                mCONCEPTOS("SUBS").Total = ImporteFinalAcred / DiasTotal * (FactorParaMesInicio + ImporteFinalDiasAnterior) - mTrabajadorActual.SUBS_anterior
                mCONCEPTOS("SUBN").Total = ((ImporteGravable - MontoSubsidio113) * MontoExcedente * MontoExcedenteSubsidio + MontoCrediptoAnterior - ImporteFinalAcred) / DiasTotal * (FactorParaMesInicio + ImporteFinalDiasAnterior)
            End If
            ' SUBS ends at 0 whatever was computed above, so the net tax below subtracts only
            ' CRED.
            mCONCEPTOS("SUBS").Total = 0

            'end acreditmaient

            'CREDITO AL SALARIO
            CreditoMensual = mTablaIsr115.CuotaFija

            If mPERIODO.IsMesInicio Then
                mCONCEPTOS("CRED").Total = CreditoMensual / DiasTotal * FactorParaMesInicio
            Else
                ' Outside the first period, the credit is the table amount for the cumulative base
                ' minus the credit already recorded.
                mCONCEPTOS("CRED").Total = CreditoMensual - mTrabajadorActual.CRED_anterior
            End If

            'LOS CAPTURADOS COMO ACUMULADO SRIA 113
            If mCONCEPTOS("CRED").Cap1 <> 0 Then
                mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1

            ElseIf mCONCEPTOS("CRED").Cap2 <> 0 Then
                mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap2

            ElseIf mCONCEPTOS("CRED").Cap3 <> 0 Then
                mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap3

            End If


            ' IMP1 minus SUBS and CRED.
            ImporteNetoIsr = mCONCEPTOS("IMP1").Total - (mCONCEPTOS("SUBS").Total + mCONCEPTOS("CRED").Total)


            ' A net of exactly 0 takes the Else branch, which leaves both 51 and 51A at 0. A
            ' negative net is stored in 51A as a negative value.
            If ImporteNetoIsr > 0 Then

                mCONCEPTOS("51").Total = ImporteNetoIsr
                mCONCEPTOS("51A").Total = 0
            Else

                mCONCEPTOS("51").Total = 0
                mCONCEPTOS("51A").Total = ImporteNetoIsr
            End If
            'aqui parche para traer el capturado de 51 y 51 A
            If mCONCEPTOS("51").Capturado Then
                If mCONCEPTOS("51").Cap1 <> 0 Then
                    mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1

                ElseIf mCONCEPTOS("51").Cap2 <> 0 Then
                    mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap2

                ElseIf mCONCEPTOS("51").Cap3 <> 0 Then
                    mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap3

                End If
            End If

            ' Captured 51A amounts apply even when the Capturado flag is off, and they do not
            ' clear 51.
            If mCONCEPTOS("51A").Cap1 <> 0 Then
                mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1

            ElseIf mCONCEPTOS("51A").Cap2 <> 0 Then
                mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap2

            ElseIf mCONCEPTOS("51A").Cap3 <> 0 Then
                mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap3

            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTrabajadorActual.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes tax and subsidy on PGR1 with the period's named Tabla_Ispt, and stores the positive
    ''' net in 51 or a negative net in 51A. Captured 51 or 51A values then override the result and
    ''' zero the opposite concept.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim ImporteGravable As Double

        Dim ImporteFinalAcred As Double
        Dim mTrabajadorActual As CLS_TRABAJADORc
        Try

            mTrabajadorActual = mTRABAJADOR
            mCONCEPTOS = mCONCEPTOS
            mPERIODO = mPERIODO
            ImporteGravable = mCONCEPTOS("PGR1").Total
            Dim Impuesto As Double = 0
            Dim Subsidio As Double = 0

            ' A zero or negative base skips both table lookups, so IMP1 and CRED become 0.
            If ImporteGravable > 0 Then
                Impuesto = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, ImporteGravable)
                Subsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, ImporteGravable)
            End If

            mCONCEPTOS("IMP1").Total = Impuesto


            mCONCEPTOS("CRED").Total = Subsidio

            ImporteFinalAcred = mCONCEPTOS("IMP1").Total - mCONCEPTOS("CRED").Total


            ' A net of exactly 0 matches neither branch, so 51 and 51A keep their previous values.
            If ImporteFinalAcred > 0 Then

                mCONCEPTOS("51").Total = ImporteFinalAcred
                mCONCEPTOS("51A").Total = 0
            ElseIf ImporteFinalAcred < 0 Then

                mCONCEPTOS("51").Total = 0
                mCONCEPTOS("51A").Total = ImporteFinalAcred
            End If
            'aqui parche para traer el capturado de 51 y 51 A
            If mCONCEPTOS("51").Capturado Then
                ' A captured 51 clears 51A even when all three Caps are zero; in that case 51
                ' keeps its computed value.
                mCONCEPTOS("51A").Total = 0
                If mCONCEPTOS("51").Cap1 <> 0 Then
                    mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1

                ElseIf mCONCEPTOS("51").Cap2 <> 0 Then
                    mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap2

                ElseIf mCONCEPTOS("51").Cap3 <> 0 Then
                    mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap3

                End If
            End If

            ' This check runs last, so when both 51 and 51A are captured, 51 ends at 0 and only
            ' 51A remains.
            If mCONCEPTOS("51A").Capturado Then
                mCONCEPTOS("51").Total = 0
                If mCONCEPTOS("51A").Cap1 <> 0 Then
                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1

                ElseIf mCONCEPTOS("51A").Cap2 <> 0 Then
                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap2

                ElseIf mCONCEPTOS("51A").Cap3 <> 0 Then
                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap3

                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTrabajadorActual.Clave.Trim & "): " & ex.Message)
        End Try
    End Function



End Class
