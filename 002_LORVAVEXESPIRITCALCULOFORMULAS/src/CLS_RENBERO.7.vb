' Computes one worker's payroll income-tax concepts for one period and stores every result in the
' Total (and, for some concepts, Saldo, Exento or Gravado) of CLS_CONCEPTO entries looked up by
' key in the concept collection; no method returns a value. The tax amounts come from bracket rows
' returned by CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113/114/115 for a monthly base, or from
' CLS_IMPUESTOS.CalculoReglamento113_ and its ISPT property. Captured data (Capturado with Cap1,
' Cap2, Cap3) replaces a computed total, usually taking the first nonzero of Cap1, Cap2 and Cap3.
' Several methods write the same keys (51, 51A, IMP1, CRED, 51B, 51C, 51D), so whichever runs last
' decides their final value. Each method catches its own exceptions and shows them in a message
' box instead of rethrowing.
Option Strict Off
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CTES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.IMPUESTOS

Partial Public Class CLS_RENBERO
    Implements I_FORMULARIO

    '****************************************************************************************************************************************************************************************************************************************************
    '****************************************************************** IMPUESTO SOBRE LA RENTA ********************************************************************************************************************************************************************
    '****************************************************************************************************************************************************************************************************************************************************


    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Projects the period's taxable pay (PGR1) to a monthly base and looks up the tax, subsidy
        ' and credit table rows for it. It then derives this period's share of tax (IMP1) and
        ' credit (CRED) and nets them into 51 when payable or 51A when negative. Captured values
        ' for 51 and 51A are applied last. Weekly periods count 7 days per sequence and every
        ' other category counts 15.
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim acumulado As Double
        Dim cuotaFija, cuotaFijaSub, cuotaFijaCr As Double

        Try

            Dim mLSR10 As Double
            Dim mLSR30 As Double
            Dim mLSR30_Semanal As Double
            Dim mLSR30_Quin As Double

            Dim mDiasSemana As Double
            Dim mDiasSemana_Mensual As Integer
            Dim mDiasSemana_Mensual_Antes As Integer

            Dim DiasSemana_Ajuste As Double = 0.0

            Dim isp As Double
            Dim subsidio As Double
            Dim credito As Double
            Dim diasTrabajados As Integer
            Dim ks As Double
            Dim isp_mensual As Double

            Dim isp_Antes As Double
            Dim subsidio_Antes As Double
            Dim credito_Antes As Double
            Dim isp_mensual_Antes As Double
            Dim ksMensual_Antes As Double

            Dim tTabla, tTablaSub, tTablaCre As CLS_TABLAS_IMPUESTOS
            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mDiasPeriodo As Double

            conceptos = mCONCEPTOS
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO
            ' manuales is not declared in this method, so this assignment stores the annual/manual
            ' collection in a variable that outlives the call and that the reads below rely on.
            manuales = mANUALES

            ' Counts the sequences left in the month, the current one included; e.g. SecuenciasMes
            ' 4 and SecuenciaActual 2 give 3. A current sequence beyond the month's count is
            ' clamped to 1.
            mDiasPeriodo = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
            If (mDiasPeriodo <= 0) Then mDiasPeriodo = 1

            ' Only the literal "SEMANAL" selects 7; "QUINCENAL" and any other category get 15.
            mDiasSemana_Mensual = IIf(mPERIODO.Categoria = "SEMANAL", 7, 15)    'DIAS DE LA SEMANA
            ' Days still to be paid after this period, used to project salary. With 3 sequences
            ' left in a weekly month: 3*7 = 21, minus this period's 7, gives 14. On the last
            ' sequence it becomes 7-7 = 0, and at month end it is 0 directly.
            DiasSemana_Ajuste = IIf(mPERIODO.IsMesFin, 0, (mDiasPeriodo) * mDiasSemana_Mensual)       'DIAS TRABAJADOS PARA EL CALCULO
            If (DiasSemana_Ajuste > 0) Then DiasSemana_Ajuste = DiasSemana_Ajuste - mDiasSemana_Mensual
            ' Days from this period to month end (21 in the example above). It is 0 at month end,
            ' so division by it only appears in the branches that run when the period is not the
            ' month end.
            mDiasSemana = IIf(mPERIODO.IsMesFin, 0, mDiasPeriodo * mDiasSemana_Mensual)       'DIAS TRABAJADOS REALES
            ' Days of the whole month in this scheme, e.g. 4 weekly sequences give 28; used only
            ' to prorate a negative 51A at month end.
            mDiasSemana_Mensual_Antes = mPERIODO.SecuenciasMes * mDiasSemana_Mensual    'DIAS DEL MES

            ' acumulado holds this period's day counts (DVIG+SEPD+DVAC). diasTrabajados adds the
            ' month's manual accumulations of the same concepts and is stored as an Integer, so
            ' fractional days are rounded.
            acumulado = (conceptos("DVIG").Total + conceptos("SEPD").Total + conceptos("DVAC").Total)
            diasTrabajados = acumulado + (manuales("DVIG").AcumuladoMensual + manuales("SEPD").AcumuladoMensual + manuales("DVAC").AcumuladoMensual)

            ' A captured PGR1 replaces the period total with Cap1 and is used as the monthly base
            ' as it stands, with no projection of the remaining days.
            If (conceptos("PGR1").Capturado) Then
                conceptos("PGR1").Total = conceptos("PGR1").Cap1
                mLSR10 = conceptos("PGR1").Total
            Else
                ' Monthly base = this period's PGR1 + PGR1 already paid this month + daily salary
                ' for the remaining days. E.g. 2000 + 2000 + 300*14 = 8200.
                mLSR10 = (conceptos("PGR1").Total + manuales("PGR1").AcumuladoMensual + (mTRABAJADOR.SueldoDiario * DiasSemana_Ajuste))
            End If

            ' The guard tests the PGR1 total, not the projected base; with no taxable pay this
            ' period, IMP1 and CRED are both set to 0 and no table is looked up.
            If (conceptos("PGR1").Total > 0) Then

                ' All three table rows are chosen by the same projected monthly base, so tax and
                ' credit always come from the same income bracket.
                tTabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mLSR10)
                tTablaSub = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mLSR10)
                tTablaCre = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mLSR10)

                'ISPT__________________________________________________________________________________________________________________
                If (conceptos("IMP1").Capturado) Then
                    conceptos("IMP1").Total = conceptos("IMP1").Cap1
                Else
                    ' Marginal bracket formula: (base - lower limit) * rate percent + fixed fee.
                    ' E.g. base 10000, lower limit 8000, rate 20, fee 500 gives 2000*0.20 + 500 =
                    ' 900.
                    isp_mensual = ((mLSR10 - tTabla.LimiteInferior) * (tTabla.Excedente / 100)) + tTabla.CuotaFija
                    ' Only SEMANAL and QUINCENAL periods compute IMP1; for any other category IMP1
                    ' keeps whatever total it already had.
                    If (mPERIODO.Categoria = "SEMANAL") Then
                        If (mPERIODO.IsMesFin) Then
                            If ((diasTrabajados + acumulado) = 0) Then
                                conceptos("IMP1").Total = 0
                            Else
                                ' At month end the period pays the whole month's tax minus the
                                ' IMP1 already withheld this month, so the month settles to the
                                ' table amount.
                                conceptos("IMP1").Total = isp_mensual - manuales("IMP1").AcumuladoMensual
                            End If
                        Else
                            If ((diasTrabajados + acumulado) = 0) Then
                                conceptos("IMP1").Total = 0
                            Else
                                ' Mid-month, the tax still owed is spread evenly over the
                                ' remaining days and this period takes its days' share: with 900
                                ' monthly, 300 withheld, 21 remaining days and 7 days this period,
                                ' IMP1 = 600/21*7 = 200.
                                conceptos("IMP1").Total = ((isp_mensual - manuales("IMP1").AcumuladoMensual) / mDiasSemana) * acumulado
                            End If
                        End If
                    End If
                    If (mPERIODO.Categoria = "QUINCENAL") Then
                        If (mPERIODO.IsMesFin) Then
                            If ((diasTrabajados + acumulado) = 0) Then
                                conceptos("IMP1").Total = 0
                            Else
                                conceptos("IMP1").Total = isp_mensual - manuales("IMP1").AcumuladoMensual
                            End If
                        Else
                            If ((diasTrabajados + acumulado) = 0) Then
                                conceptos("IMP1").Total = 0
                            Else
                                ' Unlike the weekly branch, the quincenal mid-month share is taken
                                ' from the full monthly tax without subtracting the IMP1 already
                                ' withheld.
                                conceptos("IMP1").Total = (isp_mensual / mDiasSemana) * acumulado
                            End If
                        End If
                    End If
                End If

                'CREDITO__________________________________________________________________________________________________________________
                If (conceptos("CRED").Capturado) Then
                    conceptos("CRED").Total = conceptos("CRED").Cap1
                Else
                    ' The credit is the fixed fee of the credit table row only; no marginal part
                    ' is added.
                    cuotaFijaCr = tTablaCre.CuotaFija
                    If (cuotaFijaCr > 0) Then
                        If (mPERIODO.Categoria = "SEMANAL") Then
                            If (mPERIODO.IsMesFin) Then
                                If ((diasTrabajados + acumulado) = 0) Then
                                    conceptos("CRED").Total = 0
                                Else
                                    conceptos("CRED").Total = cuotaFijaCr - manuales("CRED").AcumuladoMensual
                                End If
                            Else
                                If ((diasTrabajados + acumulado) = 0) Then
                                    conceptos("CRED").Total = 0
                                Else
                                    ' Same proration as IMP1: the credit still due this month is
                                    ' spread over the remaining days and multiplied by this
                                    ' period's days.
                                    conceptos("CRED").Total = ((cuotaFijaCr - manuales("CRED").AcumuladoMensual) / mDiasSemana) * acumulado
                                End If
                            End If
                        End If
                        If (mPERIODO.Categoria = "QUINCENAL") Then
                            If (mPERIODO.IsMesFin) Then
                                If ((diasTrabajados + acumulado) = 0) Then
                                    conceptos("CRED").Total = 0.0
                                Else
                                    conceptos("CRED").Total = cuotaFijaCr - manuales("CRED").AcumuladoMensual
                                End If
                            Else
                                If ((diasTrabajados + acumulado) = 0) Then
                                    conceptos("CRED").Total = 0.0
                                Else
                                    conceptos("CRED").Total = (cuotaFijaCr / mDiasSemana) * acumulado
                                End If
                            End If
                        End If
                    Else
                        ' When the bracket grants no credit, any credit already given this month
                        ' is reversed with a negative total of the same size.
                        conceptos("CRED").Total = 0
                        If (manuales("CRED").AcumuladoMensual > 0) Then conceptos("CRED").Total = manuales("CRED").AcumuladoMensual * -1
                    End If
                End If

            Else
                conceptos("IMP1").Total = 0
                conceptos("CRED").Total = 0
            End If

            'AJUSTE DEL IMPUESTO
            Dim mAjusteIMP As Double = conceptos("IMP1").Total - conceptos("CRED").Total
            ' A positive net tax goes to 51 and a negative one to 51A with its sign kept; a net of
            ' exactly 0 leaves both concepts with their previous totals.
            If (mAjusteIMP > 0.0) Then
                conceptos("51").Total = mAjusteIMP
                conceptos("51A").Total = 0
            ElseIf (mAjusteIMP < 0.0) Then
                conceptos("51").Total = 0
                conceptos("51A").Total = mAjusteIMP
            End If
            ' Before month end a negative balance is not paid out: 51 and 51A are cleared and CRED
            ' is capped at IMP1 so that tax and credit cancel for this period.
            If (mPERIODO.IsMesFin) = False And conceptos("51A").Total <> 0 Then
                conceptos("51").Total = 0
                conceptos("51A").Total = 0
                conceptos("CRED").Total = conceptos("IMP1").Total
            End If

            If (mPERIODO.IsMesFin) = True And conceptos("51A").Total < 0 Then
                ' At month end the negative balance is scaled by the days counted against the
                ' month's total days; e.g. -200 with 21 of 28 days gives -150.
                conceptos("51A").Total = ((conceptos("51A").Total / mDiasSemana_Mensual_Antes) _
                                            * (manuales("DVIG").AcumuladoMensual + manuales("SEPD").AcumuladoMensual + acumulado))
            End If

            '-----------------------------------------------------------------------
            '-----------------------------------------------------------------------
            If (conceptos("51").Capturado) Then
                ' The first nonzero capture among Cap1, Cap2 and Cap3 replaces the computed 51; if
                ' all three are zero the computed value stays. In either case 51A is cleared.
                If (conceptos("51").Cap1 <> 0) Then
                    conceptos("51").Total = conceptos("51").Cap1
                ElseIf (conceptos("51").Cap2 <> 0) Then
                    conceptos("51").Total = conceptos("51").Cap2
                ElseIf (conceptos("51").Cap3 <> 0) Then
                    conceptos("51").Total = conceptos("51").Cap3
                End If
                conceptos("51A").Total = 0
            End If
            '-----------------------------------------------------------------------
            '-----------------------------------------------------------------------
            If (conceptos("51A").Capturado) Then
                ' This check runs after the one for 51 and clears 51, so when both 51 and 51A are
                ' captured, 51A is the one kept.
                If (conceptos("51A").Cap1 <> 0) Then
                    conceptos("51A").Total = conceptos("51A").Cap1
                ElseIf (conceptos("51A").Cap2 <> 0) Then
                    conceptos("51A").Total = conceptos("51A").Cap2
                ElseIf (conceptos("51A").Cap3 <> 0) Then
                    conceptos("51A").Total = conceptos("51A").Cap3
                End If
                conceptos("51").Total = 0
            End If

        Catch ex As Exception
            ' Totals already written before the exception keep their values; the message names the
            ' worker's Clave.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes tax, subsidy and credit for the days of this period using a monthly base. That base
    ''' is the period's PGR1 divided by its days (DNOM+DPEND) and multiplied by a fixed days factor.
    ''' Each result is prorated back to the period's days. Captured values override each result, and
    ''' the net balance is split into 51 (payable) or 51A (non-positive).
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim acumulado As Double
        Dim cuotaFija, cuotaFijaSub, cuotaFijaCr As Double

        Try


            Dim mLSR10 As Double
            Dim mLSR30 As Double
            Dim subsidio, mDiasRemanentes As Double

            Dim mDiasMes As Integer
            Dim mDiasSemana As Integer
            Dim mDiasSemana_Mensual As Double

            Dim isp As Double
            Dim cred As Double
            Dim ks As Double
            Dim itramo As Double
            Dim itramoSub As Double
            Dim isp_mensual As Double
            Dim diasTrabajados As Double

            Dim tTabla, tTablaSub, tTablaCre As CLS_TABLAS_IMPUESTOS

            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            conceptos = mCONCEPTOS
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO

            mDiasSemana_Mensual = gPARAMS02.DiasProyecta
            mDiasSemana_Mensual = 30.4166
            ' acumulado is the period's days. E.g. PGR1 3000 over 7 days with the factor 30.4166
            ' gives a monthly base of about 13035.7.
            acumulado = conceptos("DNOM").Total + conceptos("DPEND").Total
            mLSR10 = conceptos("PGR1").Total / acumulado * mDiasSemana_Mensual


            ' A nonzero capture of PGR1 (Cap1 first, then Cap2, then Cap3) replaces the total and
            ' the monthly base is recomputed from it.
            If (conceptos("PGR1").Cap1 <> 0) Then
                conceptos("PGR1").Total = conceptos("PGR1").Cap1
                mLSR10 = conceptos("PGR1").Total / acumulado * mDiasSemana_Mensual
            ElseIf (conceptos("PGR1").Cap2 <> 0) Then
                conceptos("PGR1").Total = conceptos("PGR1").Cap2
                mLSR10 = conceptos("PGR1").Total / acumulado * mDiasSemana_Mensual
            ElseIf (conceptos("PGR1").Cap3 <> 0) Then
                conceptos("PGR1").Total = conceptos("PGR1").Cap3
                mLSR10 = conceptos("PGR1").Total / acumulado * mDiasSemana_Mensual
            End If
            ' Dividing a Double by zero days raises no exception, so the base is reset to 0 here
            ' before the tables are looked up.
            If (acumulado = 0) Then mLSR10 = 0


            tTabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mLSR10)
            tTablaSub = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mLSR10)
            tTablaCre = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mLSR10)

            mLSR30 = tTabla.LimiteInferior
            cuotaFija = tTabla.CuotaFija
            itramo = tTabla.Excedente / 100
            ' Same bracket formula as the projection method: (base - lower limit) * rate + fixed
            ' fee, giving a monthly amount.
            isp_mensual = ((mLSR10 - mLSR30) * itramo) + cuotaFija

            ' Converts the monthly tax back to this period: divided by the days factor and
            ' multiplied by the period's days.
            conceptos("IMP1").Total = isp_mensual / mDiasSemana_Mensual * acumulado
            ' Captures are checked only when IMP1 is flagged Capturado; if every Cap is 0 the
            ' computed amount stays.
            If (conceptos("IMP1").Capturado) Then
                If (conceptos("IMP1").Cap1 <> 0) Then
                    conceptos("IMP1").Total = conceptos("IMP1").Cap1
                ElseIf (conceptos("IMP1").Cap2 <> 0) Then
                    conceptos("IMP1").Total = conceptos("IMP1").Cap2
                ElseIf (conceptos("IMP1").Cap3 <> 0) Then
                    conceptos("IMP1").Total = conceptos("IMP1").Cap3
                End If
            End If

            mLSR30 = tTablaSub.LimiteInferior
            cuotaFijaSub = tTablaSub.CuotaFija
            itramoSub = tTablaSub.Excedente / 100
            ' The subsidy multiplies the base's excess over the subsidy row's lower limit by both
            ' the tax row's rate and the subsidy row's rate, adds the subsidy fee, and scales the
            ' result by FactorSubcidio.
            subsidio = ((((mLSR10 - mLSR30) * itramo * itramoSub) + cuotaFijaSub) * gPARAMS02.FactorSubcidio)

            conceptos("SUBS").Total = subsidio / mDiasSemana_Mensual * acumulado
            ' SUBN takes the part of the subsidy amount that FactorSubcidio removed, prorated the
            ' same way, so SUBS + SUBN equals the unfactored subsidy for the period.
            conceptos("SUBN").Total = (((((mLSR10 - mLSR30) * itramo * itramoSub) + cuotaFijaSub)) - subsidio) / mDiasSemana_Mensual * acumulado


            '----------------------------------------------------------------------------
            '----------------------------------------------------------------------------


            cuotaFijaCr = tTablaCre.CuotaFija
            ' The credit is the credit row's fixed fee prorated to the period's days. Unlike IMP1,
            ' it is replaced by any nonzero Cap without checking Capturado.
            conceptos("CRED").Total = cuotaFijaCr / mDiasSemana_Mensual * acumulado
            If (conceptos("CRED").Cap1 <> 0) Then
                conceptos("CRED").Total = conceptos("CRED").Cap1
            ElseIf (conceptos("CRED").Cap2 <> 0) Then
                conceptos("CRED").Total = conceptos("CRED").Cap2
            ElseIf (conceptos("CRED").Cap3 <> 0) Then
                conceptos("CRED").Total = conceptos("CRED").Cap3
            End If

            ' Net = tax - (subsidy + credit). Only a strictly positive net goes to 51; zero or
            ' negative goes to 51A with 51 cleared.
            Dim mAjusteISP As Double = conceptos("IMP1").Total - (conceptos("SUBS").Total + conceptos("CRED").Total)
            If (mAjusteISP > 0) Then
                conceptos("51").Total = mAjusteISP
                conceptos("51A").Total = 0
            Else
                conceptos("51").Total = 0
                conceptos("51A").Total = mAjusteISP
            End If

            ' 51 is overridden only when flagged Capturado.
            If (conceptos("51").Capturado) Then
                If (conceptos("51").Cap1 <> 0) Then
                    conceptos("51").Total = conceptos("51").Cap1
                ElseIf (conceptos("51").Cap2 <> 0) Then
                    conceptos("51").Total = conceptos("51").Cap2
                ElseIf (conceptos("51").Cap3 <> 0) Then
                    conceptos("51").Total = conceptos("51").Cap3
                End If
            End If

            ' 51A is overridden by any nonzero Cap without checking Capturado, and this step does
            ' not clear 51.
            If (conceptos("51A").Cap1 <> 0) Then
                conceptos("51A").Total = conceptos("51A").Cap1
            ElseIf (conceptos("51A").Cap2 <> 0) Then
                conceptos("51A").Total = conceptos("51A").Cap2
            ElseIf (conceptos("51A").Cap3 <> 0) Then
                conceptos("51A").Total = conceptos("51A").Cap3
            End If

        Catch ex As Exception
            ' On failure the message names the worker's Clave; totals set before the error remain.
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    '51 ISPT  AJUSTE

    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        ' Computes the extra tax on irregular payments (concepts 30, 08A, 21 and 29) flagged
        ' Reglamento 86, using an effective marginal rate. A 30-day share of the annual amount
        ' (amount/365*30) is added to a month of salary. The tax increase this causes, divided by
        ' that share, gives a rate that is applied to the whole amount. E.g. 7300 yields a 600
        ' share; if the tax rises by 90, the rate is 0.15 and the tax is 1095. The four results
        ' are summed into 51B.
        Dim mDIARIO As Double
        Dim mAnual1, mAnual2 As Double
        Dim cTotal As Double

        Dim cISP21 As Double
        Dim cISP08A As Double
        Dim cISP30 As Double
        Dim cISP29 As Double
        Dim cDias As Integer

        Dim factor As Double
        Dim cISP51B As Double
        Dim cTotBruto
        Dim cBaseGravable As Double
        Dim cTotExento As Double
        Dim cExento51B As Double
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim mBaseGravA As Double
        Dim mBaseGravD As Double
        Dim mReglamentoA As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim mReglamentoD As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim mReglamento As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim mBase, mBaseB As Double
        Dim mIsp, mIspB As Double
        Dim mFactor As Double
        Dim cDiasAguinaldo As Integer
        Dim mIspAguinaldo As Double


        Try


            conceptos = mCONCEPTOS
            cISP29 = 0
            cISP51B = 0
            cISP21 = 0
            ' Fixed month length used both for the baseline salary and for the 30-day share of
            ' each annual amount.
            cDias = 30


            mBaseGravA = mTRABAJADOR.SueldoDiario * cDias   '1*30
            ' Baseline tax on one month of daily salary; every concept's extra tax is measured
            ' against this same ISPT.
            mReglamentoA.CalculoReglamento113_(mBaseGravA)    'Tabla del Impuesto sobre la Renta


            If conceptos("30").Reglamento = 86 Then
                ' A captured 51B takes precedence for concept 30. Otherwise a captured 51D
                ' supplies the amount only when its Cap3 is 1; a captured 51D with any other Cap3
                ' leaves concept 30's tax at 0.
                If conceptos("51B").Capturado Then
                    cISP51B = conceptos("51B").Cap1 'DATO COMPLEMENTARIO CAPTURADO
                ElseIf conceptos("51D").Capturado Then
                    If conceptos("51D").Cap3 = 1 Then 'PREGUNTAR SI ES RENUMERACION ESPECIAL
                        cISP51B = conceptos("51D").Cap1
                    End If
                Else
                    ' Only the taxed part of concept 30 (total minus its exempt EX30) is used.
                    mAnual1 = conceptos("30").Total - conceptos("EX30").Total
                    mDiario = mAnual1 / 365 * cDias
                    mBaseGravD = mBaseGravA + mDiario  'Tabla del ISR
                    mReglamentoD.CalculoReglamento113_(mBaseGravD)

                    ' A share of 0 (no taxed amount) would divide by zero, so that case yields 0
                    ' instead of a rate.
                    mBaseB = mReglamentoD.ISPT - mReglamentoA.ISPT
                    If mDiario <> 0 Then
                        mFactor = mBaseB / mDiario
                        cISP51B = mAnual1 * mFactor 'Calculo del ISR Gratificacion Sin Agui
                    Else
                        cISP51B = 0
                    End If
                End If
            Else
                cISP51B = 0
            End If

            ' The 08A total is used whole, with no exempt part subtracted; the same CLS_IMPUESTOS
            ' instance is reused for 08A, 21 and 29, each call recomputing ISPT for its own base.
            If conceptos("08A").Reglamento = 86 Then
                mAnual2 = conceptos("08A").Total 'Aguinaldo
                mDiario = mAnual2 / 365 * cDias
                mBaseGravD = mBaseGravA + mDiario  'Tabla del ISR
                mReglamento.CalculoReglamento113_(mBaseGravD)
                mBaseB = mReglamento.ISPT - mReglamentoA.ISPT
                If mDiario <> 0 Then
                    mFactor = mBaseB / mDiario
                    mIspAguinaldo = mAnual2 * mFactor 'Calculo del ISR Aguinaldo
                Else
                    mIspAguinaldo = 0
                End If
            Else
                mIspAguinaldo = 0
            End If

            ' Concept 21 subtracts its exempt part EX21 before the share is taken.
            If conceptos("21").Reglamento = 86 Then
                mAnual1 = conceptos("21").Total - conceptos("EX21").Total 'VACACIONES
                mDiario = mAnual1 / 365 * cDias
                mBaseGravD = mBaseGravA + mDiario  'Tabla del ISR
                mReglamento.CalculoReglamento113_(mBaseGravD)
                mBaseB = mReglamento.ISPT - mReglamentoA.ISPT
                If mDiario <> 0 Then
                    mFactor = mBaseB / mDiario
                    cISP21 = mAnual1 * mFactor 'Calculo del ISR Vacaciones Sin Aguinal
                Else
                    cISP21 = 0
                End If
            Else
                cISP21 = 0
            End If

            ' Concept 29, like 08A, is taxed on its whole total.
            If conceptos("29").Reglamento = 86 Then
                mAnual2 = conceptos("29").Total
                mDiario = mAnual2 / 365 * cDias
                mBaseGravD = mBaseGravA + mDiario  'Tabla del ISR
                mReglamento.CalculoReglamento113_(mBaseGravD)
                mBaseB = mReglamento.ISPT - mReglamentoA.ISPT
                If mDiario <> 0 Then
                    mFactor = mBaseB / mDiario
                    cISP29 = mAnual2 * mFactor
                Else
                    cISP29 = 0
                End If
            Else
                cISP29 = 0
            End If



            ' A captured 51B uses Cap1 as it stands; otherwise the four taxes are summed and a
            ' negative sum is floored at 0.
            If conceptos("51B").Capturado Then
                conceptos("51B").Total = conceptos("51B").Cap1
            Else
                conceptos("51B").Total = cISP51B + cISP21 + cISP29 + mIspAguinaldo
                If conceptos("51B").Total < 0 Then
                    conceptos("51B").Total = 0
                End If
            End If

            ' For a period that is special but not special type 2, regular tax concepts 51A, 51,
            ' IMP1 and CRED are zeroed. That holds only if no formula run later writes them again.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                conceptos("51A").Total = 0
                conceptos("51").Total = 0
                conceptos("IMP1").Total = 0
                conceptos("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_RENBERO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try


    End Function


    'EL PTU
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        'DETERMINAR_ISR_PTU y PAGO_PROVICIONAL)

        Dim mDiaTrabaj As Integer
        ' Computes the tax on the profit-sharing payment (PGR3) into 51C at the effective rate of
        ' one month's salary. E.g. daily salary 300 in a 31-day month gives 9300; if its ISPT is
        ' 930, the rate is 0.10 and PGR3 of 5000 yields 500.
        Dim mDiario As Double
        Dim mFactor As Double = 0
        Dim mBrutoISR As Double
        Dim mISR_PTU As Double
        Dim conceptoPTU As CLS_CONCEPTO


        Dim mReglamento As CLS_IMPUESTOS = New CLS_IMPUESTOS

        Try

            conceptoPTU = mCONCEPTOS.Item("51C")
            ' A captured 51C takes the first nonzero of Cap1, Cap2 and Cap3, or 0 when all are
            ' zero; no table calculation runs in that case.
            If conceptoPTU.Capturado Then
                If conceptoPTU.Cap1 <> 0 Then
                    conceptoPTU.Total = conceptoPTU.Cap1
                ElseIf conceptoPTU.Cap2 <> 0 Then
                    conceptoPTU.Total = conceptoPTU.Cap2
                ElseIf conceptoPTU.Cap3 <> 0 Then
                    conceptoPTU.Total = conceptoPTU.Cap3
                Else
                    conceptoPTU.Total = 0
                End If
            Else

                ' The month length comes from the period's start date, so February months use 28
                ' or 29 days and other months 30 or 31.
                mDiaTrabaj = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                mDiario = mTRABAJADOR.SueldoDiario * mDiaTrabaj

                mReglamento.CalculoReglamento113_(mDiario)
                mFactor = mReglamento.ISPT / mDiario
                mBrutoISR = mCONCEPTOS("PGR3").Total
                mISR_PTU = mBrutoISR * mFactor
                conceptoPTU.Total = mISR_PTU

            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try


    End Function

    'REALMENTE NO SE USA DEBE IDENTIFICARSE
    '  AJUSTE_ANUAL()
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Only acts when 51D is captured: Cap3 equal to 0 puts Cap1 in the total, any other Cap3
        ' puts 0.01. An uncaptured 51D keeps its previous total.
        Try

            Dim c As CLS_CONCEPTO = mCONCEPTOS("51D")

            If c.Capturado Then
                If c.Cap3 = 0 Then
                    c.Total = c.Cap1
                Else
                    c.Total = 0.01
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function


    'AJUSTE_AL_SUBSIDIO
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'd_51B_AjusteISR

        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        ' Replaces the 51B total with the first nonzero of Cap1, Cap2 and Cap3, without checking
        ' Capturado; when all are 0 the existing total is kept.
        Dim c As CLS_CONCEPTO
        Try

            conceptos = mCONCEPTOS
            If (conceptos("51B").Cap1 <> 0) Then
                conceptos("51B").Total = conceptos("51B").Cap1
            ElseIf (conceptos("51B").Cap2 <> 0) Then
                conceptos("51B").Total = conceptos("51B").Cap2
            ElseIf (conceptos("51B").Cap3 <> 0) Then
                conceptos("51B").Total = conceptos("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try

    End Function


    'AJUSTE DE CREDITO
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        'd_RMA_DESC_CRED_INFONAV
        Try

            ' Fills 51C from captured data or from outstanding balances. Each balance entry keyed
            ' 51C adds its Descuento to the total while the balance exceeds it; otherwise it adds
            ' the remaining Saldo and leaves a Saldo of 0. E.g. Saldo 1000 with Descuento 300 adds
            ' 300 and leaves 700; Saldo 200 with Descuento 300 adds 200 and leaves 0.
            Dim saldoInfo As Double
            Dim mInfo As CLS_SALDOS
            ' A captured 51C uses Cap1, or 0 when Cap1 is 0; Cap2 and Cap3 are not read here.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' With no balance collection, the total is left unchanged.
                If mSALDOS IsNot Nothing Then
                    For Each mInfo In mSALDOS
                        If mInfo.ClaveConcepto = "51C" Then
                            saldoInfo = mInfo.Saldo - mInfo.Descuento
                            With mCONCEPTOS("51C")
                                ' The amount is added to the total it already holds rather than
                                ' replacing it, so several matching entries accumulate. The Saldo
                                ' written on the next line reflects only the last match.
                                .Total = .Total + IIf(saldoInfo > 0, mInfo.Descuento, mInfo.Saldo)
                            End With
                            mCONCEPTOS("51C").Saldo = IIf(saldoInfo > 0, saldoInfo, 0)
                        End If
                    Next
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function



    'td_17D_SUBS_AL_EMPLEO Complemento
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                            ByVal mPERIODO As CLS_PERIODO, _
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Sets 51E from the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado; with
        ' all three at 0 the total is left as it was.
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try

            conceptos = mCONCEPTOS
            If conceptos("51E").Cap1 <> 0 Then 'DATO COMPLEMENTARIO CAPTURADO(51E-Comp. sub. empleo)
                conceptos("51E").Total = conceptos("51E").Cap1
            ElseIf conceptos("51E").Cap2 <> 0 Then
                conceptos("51E").Total = conceptos("51E").Cap2
            ElseIf conceptos("51E").Cap3 <> 0 Then
                conceptos("51E").Total = conceptos("51E").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try

    End Function

    'PTU 51B  sin acumulado cancelado el acumulado
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' A captured 51B takes Cap1. Exento and Gravado are zeroed even when nothing is captured,
        ' so this amount never adds to exempt or taxed income.
        Try

            With mCONCEPTOS
                If .Item("51B").Capturado Then .Item("51B").Total = .Item("51B").Cap1
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try

    End Function


    'USO 51C  ISPT
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same pattern for 51C: Cap1 when captured, and exempt and taxed parts always zeroed.
        Try

            With mCONCEPTOS
                If .Item("51C").Capturado Then .Item("51C").Total = .Item("51C").Cap1
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try

    End Function


    'AJUSTE Y CREDITO AL EMPLEO DE AÑOS ANTERIORES
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same pattern for 51D: Cap1 when captured, and Exento and Gravado always set to 0.
        Try

            With mCONCEPTOS
                If .Item("51D").Capturado Then .Item("51D").Total = .Item("51D").Cap1
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same pattern for 51E: a captured Cap1 becomes the total, and its exempt and taxed parts are
    ''' always zeroed.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("51E").Capturado Then .Item("51E").Total = .Item("51E").Cap1
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Withholds a flat 10 percent of the 01A total into 51G, e.g. 5000 gives 500. No captured
    ''' value, day count or tax table is consulted, and 51G is overwritten on every run.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim cPguGravado As Double
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim mISP As Double
        Dim tTabla, tTablaSub, tTablaCre As CLS_TABLAS_IMPUESTOS
        Dim mDiasTrab As Integer
        Dim isp As Double
        Dim mDiaTrabaj As Integer

        Dim mManuales As CLS_COLLECTION_CONCEPTOS

        Dim cTotPercepEmpl As Double

        Try

            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            conceptos = mCONCEPTOS
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO
            mManuales = mANUALES

            Dim mISR As Double


            cPguGravado = mCONCEPTOS.Item("01A").Total
            mISR = cPguGravado * 0.1

            conceptos.Item("51G").Total = mISR

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same pattern for 51H: Cap1 when captured, and Exento and Gravado always cleared.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("51H").Capturado Then .Item("51H").Total = .Item("51H").Cap1
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try

    End Function

End Class
