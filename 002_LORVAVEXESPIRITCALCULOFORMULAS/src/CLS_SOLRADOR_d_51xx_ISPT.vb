' Computes one worker's income-tax concepts for a payroll period by reading and writing entries of
' a shared concept collection keyed by codes such as PGR1, IMP1, CRED, SUBS, 51 and 51A. The
' tax-computing methods scale the period's taxable income up to a month, look up the bracket row
' for it through CLS_TABLAS_IMPUESTOS or CLS_IMPUESTOS, and scale the monthly tax back down to the
' period's days. The net result is then split into a positive concept (51) or a negative one
' (51A). Captured values on a concept (Cap1, Cap2, Cap3) replace computed totals, mostly by taking
' the first non-zero one. The methods share no fields and pass results only through the concept
' collection, so a later call overwrites or adds to totals an earlier one set.
Partial Public Class CLS_SOLRADOR
    Implements I_FORMULARIO

    '*****************************************************************************
    '* !!!  IMPUESTO SOBRE LA RENTA !!!!                                       *
    '*****************************************************************************
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc, _
                                                          mPERIODO As CLS_PERIODO, _
                                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                          mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Projects the month's taxable income from this period's PGR1 plus the month-to-date
        ' amounts in mANUALES, and computes IMP1 and CRED for the whole month. At month end the
        ' period takes the monthly amount less what has already accumulated. Before month end it
        ' takes only the share proportional to this period's days. The two are then netted into 51
        ' or 51A.
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            ANUALES = mANUALES

            Dim iProyectadas As Double
            Dim iDifDias As Double
            Dim iDiasMes As Integer

            ' Periods still to run in the month, the current one included. For example,
            ' SecuenciasMes 4 and SecuenciaActual 2 give 3.
            iProyectadas = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
            ' If the current sequence is past the month's count, the current period is still
            ' treated as one remaining period.
            If iProyectadas <= 0 Then iProyectadas = 1
            ' Any category other than SEMANAL, QUINCENAL included, counts 15 days per period.
            iDiasMes = IIf(PERIODO.Categoria = "SEMANAL", 7, 15)
            iDifDias = IIf(PERIODO.IsMesFin, 0, iProyectadas * iDiasMes)
            ' Days after the current period, which are projected at the daily wage. For example,
            ' weekly with 3 remaining periods gives 3*7-7 = 14. At month end this is 0, so nothing
            ' is projected.
            If iDifDias > 0 Then iDifDias = iDifDias - iDiasMes

            Dim iDiasDevengados As Double
            ' Days from the current period to month end. This is 0 only at month end, so the
            ' divisions by it below run only when it is at least 7.
            iDiasDevengados = IIf(PERIODO.IsMesFin, 0, iProyectadas * iDiasMes)

            Dim iDiasProyectadosMes As Integer
            ' Nominal days in the month, used only when prorating a negative 51A at month end. For
            ' example, 4 weekly periods give 28.
            iDiasProyectadosMes = PERIODO.SecuenciasMes * iDiasMes

            Dim iDiasAFactor As Double
            iDiasAFactor = CONCEPTOS("DVIG").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DVAC").Total
            Dim iDiasAFactorAnterior As Integer
            ' This total already includes the current days. Assigning it to an Integer rounds the
            ' Double sum.
            iDiasAFactorAnterior = iDiasAFactor + ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual

            Dim iPercepBase As Double
            ' A captured PGR1 becomes the whole base, with no month-to-date amount and no
            ' projection added. Otherwise the base is current PGR1 plus the accumulated PGR1 plus
            ' the daily wage over the projected days. For example, 1000 + 2000 + 150*14 = 5100.
            If CONCEPTOS("PGR1").Capturado Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                iPercepBase = CONCEPTOS("PGR1").Total
            Else
                iPercepBase = CONCEPTOS("PGR1").Total + ANUALES("PGR1").AcumuladoMensual + TRABAJADOR.SueldoDiario * iDifDias
            End If

            Dim iIsptUnoCada30Dias As Double
            Dim iIsptDiasAFactor As Double
            Dim iSubsidioMensual As Double
            Dim iCreditoMensual As Double

            Dim iIsptConSubs As Double
            Dim iIsptSinSubs As Double
            Dim iIsptRestar As Double
            ' PGR1.Total has already been replaced by Cap1 when captured. With no positive PGR1,
            ' IMP1 and CRED are both zeroed further down.
            If CONCEPTOS("PGR1").Total > 0 Then

                'Consulta las Tablas de ISPT y Subsidio
                Dim TablaIsptUnoCada30Dias As CLS_TABLAS_IMPUESTOS
                Dim TablaSubsidio As CLS_TABLAS_IMPUESTOS
                Dim TablaCredito As CLS_TABLAS_IMPUESTOS
                ' Each lookup returns the bracket row matching the projected monthly base.
                ' Excedente is a percentage, which is why it is divided by 100 below.
                TablaIsptUnoCada30Dias = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(iPercepBase)
                TablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(iPercepBase)
                TablaCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(iPercepBase)

                If CONCEPTOS("IMP1").Capturado Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                Else
                    Dim iLimiteInferior As Double
                    Dim iCuotaFija As Double
                    Dim iExcedente As Double
                    'Variables Intermedias

                    iLimiteInferior = TablaIsptUnoCada30Dias.LimiteInferior
                    iCuotaFija = TablaIsptUnoCada30Dias.CuotaFija
                    iExcedente = TablaIsptUnoCada30Dias.Excedente / 100
                    ' Monthly tax on the projected base. For example, a base of 5100,
                    ' LimiteInferior 4000, Excedente 10 and CuotaFija 200 give 1100*0.10+200 =
                    ' 310.
                    iIsptUnoCada30Dias = (iPercepBase - iLimiteInferior) * iExcedente + iCuotaFija
                    'ISPT DIAS A FACTOR

                    'SEMANALES______________________________________________________
                    If PERIODO.Categoria = "SEMANAL" Then
                        If PERIODO.IsMesFin Then
                            ' The sum is zero when no days were factored this period or earlier in
                            ' the month (given non-negative day counts). In that case no tax is
                            ' charged.
                            If (iDiasAFactorAnterior + iDiasAFactor) = 0 Then
                                CONCEPTOS("IMP1").Total = 0
                            Else
                                ' At month end the period takes the month's tax less the IMP1
                                ' already accumulated in the month.
                                CONCEPTOS("IMP1").Total = (iIsptUnoCada30Dias - ANUALES("IMP1").AcumuladoMensual)
                            End If

                        Else
                            If (iDiasAFactorAnterior + iDiasAFactor) = 0 Then
                                CONCEPTOS("IMP1").Total = 0
                            Else
                                ' Before month end, the untaken monthly tax is spread over the
                                ' remaining days and the current period's days are charged. For
                                ' example, (310-100)/21*7 = 70.
                                CONCEPTOS("IMP1").Total = (iIsptUnoCada30Dias - ANUALES("IMP1").AcumuladoMensual) / iDiasDevengados * iDiasAFactor
                            End If


                        End If
                    End If
                    ' 15 DIAS ______________________________________________________
                    If PERIODO.Categoria = "QUINCENAL" Then
                        If PERIODO.IsMesFin Then
                            If (iDiasAFactorAnterior + iDiasAFactor) = 0 Then
                                CONCEPTOS("IMP1").Total = 0
                            Else
                                CONCEPTOS("IMP1").Total = (iIsptUnoCada30Dias - ANUALES("IMP1").AcumuladoMensual)
                            End If

                        Else
                            If (iDiasAFactorAnterior + iDiasAFactor) = 0 Then
                                CONCEPTOS("IMP1").Total = 0
                            Else
                                ' Unlike the weekly case, the half-month case does not subtract
                                ' the accumulated IMP1 before prorating.
                                CONCEPTOS("IMP1").Total = iIsptUnoCada30Dias / iDiasDevengados * iDiasAFactor

                            End If
                        End If
                    End If

                End If
                'SUBSIDIO
                If CONCEPTOS("CRED").Capturado Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                Else
                    Dim iCuotaFija As Double
                    'Variables Intermedias

                    iCuotaFija = TablaCredito.CuotaFija
                    ' Credit is computed only when the credit bracket has a positive fixed amount.
                    If iCuotaFija > 0 Then
                        ' CRED follows the same month-end and proration rules as IMP1. It likewise
                        ' subtracts accumulated credit in every weekly case but only at month end
                        ' in the half-month case.
                        If PERIODO.Categoria = "SEMANAL" Then
                            If PERIODO.IsMesFin Then
                                If (iDiasAFactorAnterior + iDiasAFactor) = 0 Then
                                    CONCEPTOS("CRED").Total = 0
                                Else
                                    CONCEPTOS("CRED").Total = (iCuotaFija - ANUALES("CRED").AcumuladoMensual)

                                End If

                            Else
                                If (iDiasAFactorAnterior + iDiasAFactor) = 0 Then
                                    CONCEPTOS("CRED").Total = 0
                                Else
                                    CONCEPTOS("CRED").Total = (iCuotaFija - ANUALES("CRED").AcumuladoMensual) / iDiasDevengados * iDiasAFactor

                                End If

                            End If
                        End If
                        If PERIODO.Categoria = "QUINCENAL" Then
                            If PERIODO.IsMesFin Then
                                If (iDiasAFactorAnterior + iDiasAFactor) = 0 Then
                                    CONCEPTOS("CRED").Total = 0
                                Else
                                    CONCEPTOS("CRED").Total = (iCuotaFija - ANUALES("CRED").AcumuladoMensual)

                                End If

                            Else
                                If (iDiasAFactorAnterior + iDiasAFactor) = 0 Then
                                    CONCEPTOS("CRED").Total = 0
                                Else
                                    CONCEPTOS("CRED").Total = iCuotaFija / iDiasDevengados * iDiasAFactor

                                End If

                            End If
                        End If
                    Else
                        ' With no credit in the bracket, any credit already accumulated this month
                        ' is reversed with a negative total of the same size.
                        CONCEPTOS("CRED").Total = 0
                        If ANUALES("CRED").AcumuladoMensual > 0 Then CONCEPTOS("CRED").Total = (ANUALES("CRED").AcumuladoMensual * -1)
                    End If

                End If
            Else
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
            End If
            Dim iISPTAntSub As Double

            ' Net tax after credit. If it is exactly zero, 51 and 51A keep whatever values they
            ' already had.
            iISPTAntSub = CONCEPTOS("IMP1").Total - (CONCEPTOS("CRED").Total)
            'Calcula la Diferencia ISPT
            If iISPTAntSub > 0 Then
                CONCEPTOS("51").Total = iISPTAntSub
                CONCEPTOS("51A").Total = 0
            ElseIf iISPTAntSub < 0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = iISPTAntSub
            End If
            ' Before month end a negative net is not carried: both results are cleared, and CRED
            ' is set equal to IMP1 so the two cancel.
            If Not PERIODO.IsMesFin And CONCEPTOS("51A").Total <> 0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = 0
                CONCEPTOS("CRED").Total = CONCEPTOS("IMP1").Total
            End If
            If (PERIODO.IsMesFin) And (CONCEPTOS("51A").Total < 0) Then
                ' At month end a negative 51A is scaled by days. The factor is the accumulated
                ' DVIG and SEPD plus the current factored days, over the month's nominal days. For
                ' example, -120/28*14 = -60.
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Total / iDiasProyectadosMes * (ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + iDiasAFactor)
            End If

            'AJUSTES
            If CONCEPTOS("51").Capturado Then
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If
                CONCEPTOS("51A").Total = 0
            End If

            ' Runs after the 51 override, so if both are captured 51A wins and 51 is cleared.
            If CONCEPTOS("51A").Capturado Then
                If CONCEPTOS("51A").Cap1 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                End If
                CONCEPTOS("51").Total = 0

            End If

        Catch ex As Exception
            ' Exceptions are shown and swallowed, so totals set before the failure stay in the
            ' collection. No result is returned; all output is in the concepts.
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_ProyectaSUBSMen : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Converts the period's PGR1 to a month of 30.4166 days using the paid days DNOM plus DPEND.
    ''' It then computes the monthly tax, the subsidy (split into SUBS and SUBN) and the credit from
    ''' the bracket tables. Each amount is scaled back to the paid days, and the net is split into
    ''' 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(mTRABAJADOR As CLS_TRABAJADORc, _
                                    mPERIODO As CLS_PERIODO, _
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            Dim iProyectadas As Double
            Dim iDifDias As Double
            Dim iSueldoBase As Double
            Dim iDiasMes As Double
            iDifDias = gParams02.DiasProyecta
            ' This fixed month length is the value used in every scaling below.
            iDifDias = 30.4166
            iSueldoBase = CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total

            Dim iPercepBase As Double
            'El pago de Seg Soc DEBE tener seguimiento indefinido, pues es el que define la
            'base de pagos para obtener el ISPT
            iPercepBase = CONCEPTOS("PGR1").Total / iSueldoBase * iDifDias

            'Verifica que no se sobreescriba en caso de estar capturado
            If CONCEPTOS("PGR1").Cap1 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                iPercepBase = CONCEPTOS("PGR1").Total / iSueldoBase * iDifDias
            ElseIf CONCEPTOS("PGR1").Cap2 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2
                iPercepBase = CONCEPTOS("PGR1").Total / iSueldoBase * iDifDias
            ElseIf CONCEPTOS("PGR1").Cap3 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3
                iPercepBase = CONCEPTOS("PGR1").Total / iSueldoBase * iDifDias
            End If
            ' With zero paid days the Double divisions above give infinity or NaN rather than an
            ' error, so the base is reset before the bracket lookups.
            If iSueldoBase = 0 Then iPercepBase = 0

            'Consulta las Tablas de ISPT y Subsidio
            Dim TablaIsptUnoCada30Dias As CLS_TABLAS_IMPUESTOS
            Dim TablaSubsidio As CLS_TABLAS_IMPUESTOS
            Dim TablaCredito As CLS_TABLAS_IMPUESTOS
            TablaIsptUnoCada30Dias = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(iPercepBase)
            TablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(iPercepBase)
            TablaCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(iPercepBase)

            'Variables Intermedias
            Dim iLimiteInferior As Double
            Dim iCuotaFija As Double
            Dim iExcedente As Double
            Dim iIsptUnoCada30Dias As Double
            Dim iISPTDiasAFactor As Double
            Dim iSubsidio As Double
            Dim iSubsidioNegativo As Double

            iLimiteInferior = TablaIsptUnoCada30Dias.LimiteInferior
            iCuotaFija = TablaIsptUnoCada30Dias.CuotaFija
            iExcedente = TablaIsptUnoCada30Dias.Excedente / 100
            iIsptUnoCada30Dias = (iPercepBase - iLimiteInferior) * iExcedente + iCuotaFija
            'Calcula el ISPT para los días Proyectados
            CONCEPTOS("IMP1").Total = iIsptUnoCada30Dias / iDifDias * iSueldoBase
            ' A captured IMP1 replaces the computed tax only when Capturado is set and a capture
            ' value is non-zero.
            If CONCEPTOS("IMP1").Capturado Then
                If CONCEPTOS("IMP1").Cap1 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                ElseIf CONCEPTOS("IMP1").Cap2 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap2
                ElseIf CONCEPTOS("IMP1").Cap3 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap3
                End If
            End If
            'CALCULA EL SUBSIDIO PLENO 49 % = SUB Individual
            Dim isspt As Double
            'CALCULA EL SUBSIDIO
            Dim iLimiteInferiorSub As Double
            Dim iCuotaFijaSub As Double
            Dim iExcedenteSub As Double
            iLimiteInferiorSub = TablaSubsidio.LimiteInferior
            iCuotaFijaSub = TablaSubsidio.CuotaFija
            iExcedenteSub = TablaSubsidio.Excedente / 100
            ' The subsidy multiplies the excess over the subsidy lower limit by both the tax
            ' bracket percentage and the subsidy percentage. It adds the subsidy fixed amount,
            ' then applies the FactorSubcidio parameter.
            iSubsidio = ((iPercepBase - iLimiteInferiorSub) * iExcedente * iExcedenteSub + iCuotaFijaSub) * gParams02.FactorSubcidio
            CONCEPTOS("SUBS").Total = iSubsidio / iDifDias * iSueldoBase

            'AJUSTE DE SUBSIDIO O COMPLEMENTO DE SUBSIDIO
            CONCEPTOS("SUBN").Total = ((iPercepBase - iLimiteInferiorSub) * iExcedente * iExcedenteSub + iCuotaFijaSub - iSubsidio) / iDifDias * iSueldoBase

            'CALCULA EL CREDITO
            Dim iCuotaFija1 As Double
            iCuotaFija1 = TablaCredito.CuotaFija

            ' The credit is the bracket's fixed monthly amount scaled to the paid days. A non-zero
            ' capture replaces it even when Capturado is not set.
            CONCEPTOS("CRED").Total = iCuotaFija1 / iDifDias * iSueldoBase
            If CONCEPTOS("CRED").Cap1 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
            ElseIf CONCEPTOS("CRED").Cap2 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap2
            ElseIf CONCEPTOS("CRED").Cap3 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap3
            End If

            Dim iISPTAntSub As Double

            ' Here a net of exactly zero goes to the Else branch and clears 51.
            iISPTAntSub = CONCEPTOS("IMP1").Total - (CONCEPTOS("SUBS").Total + CONCEPTOS("CRED").Total)
            'Calcula la Diferencia ISPT
            If iISPTAntSub > 0 Then
                CONCEPTOS("51").Total = iISPTAntSub
                CONCEPTOS("51A").Total = 0
            Else
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = iISPTAntSub
            End If
            'AJUSTES
            If CONCEPTOS("51").Capturado Then
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If

            End If

            ' Captured 51A values apply only when Capturado is set, and 51 is then zeroed.
            If CONCEPTOS("51A").Capturado Then
                If CONCEPTOS("51A").Cap1 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                End If
                CONCEPTOS("51").Total = 0
            End If

        Catch ex As Exception
            ' The message includes the worker's key to identify which worker failed.
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_SA_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B as the tax on the taxable part of concepts 30 and 21 when they carry Reglamento
    ''' 86. Each is charged at the rate found by adding one month's share of the amount to a 30-day
    ''' wage. The three CLS_IMPUESTOS objects hold the baseline and the two marginal computations.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, _
                                         mPERIODO As CLS_PERIODO, _
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim iImpuestoSueldoMensual As New CLS_IMPUESTOS
        Dim iImpuestoDeducSemanal As New CLS_IMPUESTOS
        Dim iImpuestoTotInforme As New CLS_IMPUESTOS

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim iDiasMes As Integer = 30
            ' The monthly wage always uses 30 days here, whatever the period.
            Dim iSueldoMensual As Double = mTRABAJADOR.SueldoDiario * iDiasMes
            Dim iPercepAnual As Double
            Dim iPercepAnualExtras As Double
            Dim iRentaGravableAnualNInv As Double
            Dim iRentaGravableAnualNInvExtras As Double
            Dim iRentaGravableMensualNInv As Double
            Dim iRentaGravablePartesNInv As Double
            Dim iDiferenciaISRNInv As Double
            Dim iInpuestoNInvUnDia As Double
            Dim iImpuestoNInvPartes As Double, iImpuestoExtrasNInvPartes As Double
            Dim iImpuesto30 As Double
            Dim iImpuesto21 As Double
            Dim iRentaGravableMensualNInvExtras As Double


            ' The tax on the wage alone is the baseline that both marginal differences below are
            ' measured from.
            iImpuestoSueldoMensual.CalculoReglamento113_(iSueldoMensual)

            If CONCEPTOS("30").Reglamento = 86 Then
                ' A captured 51B supplies the concept 30 tax directly. Otherwise a captured 51D
                ' supplies its Cap1 only when its Cap3 is 1; with any other Cap3 the tax stays 0.
                If CONCEPTOS("51B").Capturado Then
                    iImpuesto30 = CONCEPTOS("51B").Cap1
                ElseIf CONCEPTOS("51D").Capturado Then
                    If CONCEPTOS("51D").Cap3 = 1 Then
                        iImpuesto30 = CONCEPTOS("51D").Cap1
                    End If
                Else
                    ' The taxable amount is the total less its exempt part. A monthly share of
                    ' 1/365 per day over 30 days is added to the wage.
                    iRentaGravableAnualNInv = CONCEPTOS("30").Total - CONCEPTOS("EX30").Total
                    iRentaGravableMensualNInv = iRentaGravableAnualNInv / 365 * iDiasMes
                    iPercepAnual = iSueldoMensual + iRentaGravableMensualNInv
                    iImpuestoTotInforme.CalculoReglamento113_(iPercepAnual)
                    iDiferenciaISRNInv = iImpuestoTotInforme.ISPT - iImpuestoSueldoMensual.ISPT
                    If iRentaGravableMensualNInv <> 0 Then
                        ' The marginal rate is the extra tax divided by the monthly share, applied
                        ' to the full taxable amount. For example, 36500 gives a share of 3000;
                        ' extra tax 450 gives rate 0.15 and a tax of 5475.
                        iInpuestoNInvUnDia = iDiferenciaISRNInv / iRentaGravableMensualNInv
                        iImpuesto30 = iRentaGravableAnualNInv * iInpuestoNInvUnDia
                    Else
                        iImpuesto30 = 0
                    End If

                End If
            Else
                '***************************************************************
                'OBTIENE EL MONTO DE IMPUESTO PARA LOS EXTRAS PAGADOS ESCLUSIVAMENTE EN NO INVASOR
                '***************************************************************
                iImpuesto30 = 0
            End If
            ' Concept 21 is handled the same way using EX21, but with no captured override.
            If CONCEPTOS("21").Reglamento = 86 Then
                iRentaGravableAnualNInvExtras = CONCEPTOS("21").Total - CONCEPTOS("EX21").Total
                iRentaGravableMensualNInvExtras = iRentaGravableAnualNInvExtras / 365 * iDiasMes
                iPercepAnualExtras = iSueldoMensual + iRentaGravableMensualNInvExtras
                iImpuestoDeducSemanal.CalculoReglamento113_(iPercepAnualExtras)
                iDiferenciaISRNInv = iImpuestoDeducSemanal.ISPT - iImpuestoSueldoMensual.ISPT
                If iRentaGravableMensualNInvExtras <> 0 Then
                    iInpuestoNInvUnDia = iDiferenciaISRNInv / iRentaGravableMensualNInvExtras
                    iImpuesto21 = iRentaGravableAnualNInvExtras * iInpuestoNInvUnDia
                Else
                    iImpuesto21 = 0
                End If

            Else
                iImpuesto21 = 0

            End If
            ' This overwrites any earlier 51B total.
            CONCEPTOS("51B").Total = iImpuesto30 + iImpuesto21
            ' In a period marked IsEspecial but not IsEspecial2, the ordinary tax concepts are
            ' cleared. This only takes effect if this method runs after the methods that set them.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                CONCEPTOS("51A").Total = 0
                CONCEPTOS("51").Total = 0
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("CLS_SOLRADOR.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Charges 51C on the PGR3 income at the average tax rate of a month's wage, unless 51C is
    ''' captured.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim iTasaImpuesto As Double = 0.0
        Dim iImpuestos_66 As New CLS_IMPUESTOS
        Try
            Dim iDiasDelMes As Integer
            Dim iSueldoMensual As Double
            Dim iPercepcionGravadaBase As Double
            Dim iImpuestoBasePGR3 As Double
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("51C")
            ' When captured, 51C takes the first non-zero capture value, and 0 if all are zero.
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                ' Uses the actual number of days (28 to 31) in the month of the period's start
                ' date, not a fixed 30.
                iDiasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                iSueldoMensual = mTRABAJADOR.SueldoDiario * iDiasDelMes

                iImpuestos_66.CalculoReglamento113_(iSueldoMensual)

                ' Average rate on the monthly wage. For example, a tax of 900 on 9000 gives 0.10,
                ' so PGR3 2000 gives 51C 200.
                iTasaImpuesto = iImpuestos_66.ISPT / iSueldoMensual
                iPercepcionGravadaBase = mCONCEPTOS("PGR3").Total
                iImpuestoBasePGR3 = iPercepcionGravadaBase * iTasaImpuesto
                CONCEPTO.Total = iImpuestoBasePGR3
            End If


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function
    'Proyección del Ajuste de ISPT 51B y 51D
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Only a captured 51D is changed; otherwise its total is left as it is.
        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("51D")

            If CONCEPTO.Capturado Then
                ' With Cap3 zero, Cap1 is charged here. With any other Cap3 only 0.01 is kept on
                ' 51D, and the Reglamento 86 method uses 51D Cap1 for concept 30 only when Cap3 is
                ' 1.
                If CONCEPTO.Cap3 = 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                Else
                    CONCEPTO.Total = 0.01
                End If
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function
    'Calcula el Ajuste anual de ISPT para trabajadores Eventuales
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Applies the first non-zero capture value to 51B regardless of Capturado, overwriting the
        ' computed total. If all are zero, the existing total is kept.
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If CONCEPTOS("51B").Cap1 <> 0 Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap1
            ElseIf CONCEPTOS("51B").Cap2 <> 0 Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap2
            ElseIf CONCEPTOS("51B").Cap3 <> 0 Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap3
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try

    End Function
    'DEVOLUCION DE CREDITO AJUSTE DE SUBSIDIO NEGATIVO
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' When 51C is captured, its total is Cap1 or 0. Otherwise each 51C balance in mSALDOS adds
        ' one installment to the total.
        Try
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If

            Else

                If Not mSALDOS Is Nothing Then
                    For Each saldo As CLS_SALDOS In mSALDOS
                        If saldo.ClaveConcepto = "51C" Then
                            ' If more than the installment remains, the installment is charged and
                            ' the rest stays owed. Otherwise the whole balance is charged and
                            ' nothing remains. For example, Saldo 500 and Descuento 200 charge 200
                            ' and leave 300; Saldo 150 charges 150 and leaves 0.
                            Dim iSaldoPorPagar As Double = saldo.Saldo - saldo.Descuento
                            With mCONCEPTOS("51C")
                                ' Adds onto the current 51C total, so several 51C balances, or a
                                ' total set earlier in the run, accumulate. The Saldo property,
                                ' however, keeps only the last balance's remainder.
                                .Total += IIf(iSaldoPorPagar > 0, saldo.Descuento, saldo.Saldo)
                            End With
                            mCONCEPTOS("51C").Saldo = IIf(iSaldoPorPagar > 0, iSaldoPorPagar, 0)
                        End If
                    Next
                End If

            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets 51E from the first non-zero capture value, regardless of Capturado. If all are zero,
    ''' the existing total is left unchanged.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("51E").Cap1 <> 0 Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap1

            ElseIf CONCEPTOS("51E").Cap2 <> 0 Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap2
            ElseIf CONCEPTOS("51E").Cap3 <> 0 Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap3

            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

End Class
