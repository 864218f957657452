' Computes one worker's tax-related payroll concepts for one period, reading and writing Total,
' Cap1 to Cap3, Capturado, Exento, Gravado and Saldo on a concept collection keyed by string
' codes. Every routine changes the passed collection in place, so callers see the results through
' the shared reference, and none assigns a return value. The two projection routines look up
' brackets with CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113/114/115 and apply (income −
' LimiteInferior) × Excedente% + CuotaFija. They then net IMP1 against CRED (and SUBS) into a
' positive 51 or a negative 51A. The reglamento routines derive an effective rate from
' CLS_IMPUESTOS.CalculoReglamento113_ on a monthly salary, and the small routines mostly let
' captured values override Total. Each routine catches every exception and shows it in a
' MessageBox instead of rethrowing, so a failure leaves the concepts partly updated.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.FUNC
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Projects a monthly tax for SEMANAL and QUINCENAL periods. Periods before the month end each
    ''' take a share of it, and the month-end period takes the monthly figure minus what mANUALES
    ''' has already accumulated. mANUALES must supply month-to-date AcumuladoMensual for PGR1, IMP1,
    ''' CRED, DVIG, SEPD and DVAC. IMP1 and CRED are then netted into 51 or 51A, and captured values
    ''' for PGR1, IMP1, CRED, 51 and 51A take precedence over computed ones.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim wTrabajador As CLS_TRABAJADORc
        Dim wConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mAcumulado As CLS_COLLECTION_CONCEPTOS

        Dim wIngresoOrdinario As Double
        Dim ws As CLS_TABLAS_IMPUESTOS
        Dim wsIMSS As CLS_TABLAS_IMPUESTOS
        Dim wdIMSS As CLS_TABLAS_IMPUESTOS
        Dim wLiquido As Double
        Dim wISPT As Double

        Dim wPeriodo As CLS_PERIODO

        Dim wSecuenciasRestantes As Double
        Dim wFactorDiasMes As Integer

        Dim wValor_A As Double
        Dim wValor_B As Double
        Dim wPorcentaje As Double

        Dim wDiasLaborados As Double
        Dim wDiasTrabajadosPagados As Double
        Dim wFactorVig_Pend_Reparto As Double
        Dim wMesTrabajadores As Integer

        Dim wCotizados As Integer

        Try

            wTrabajador = mTRABAJADOR
            wConceptos = mCONCEPTOS
            wPeriodo = mPERIODO
            mAcumulado = mANUALES

            ' Counts the periods left in the month, including the current one. For example,
            ' SecuenciasMes 4 and SecuenciaActual 2 give 3. The clamp keeps the count at least 1
            ' when the current sequence is past the month's count.
            wSecuenciasRestantes = wPeriodo.SecuenciasMes - wPeriodo.SecuenciaActual + 1
            If wSecuenciasRestantes <= 0 Then wSecuenciasRestantes = 1

            ' Any category other than "SEMANAL" is treated as 15-day periods here. However, the
            ' IMP1 and CRED branches below act only for "SEMANAL" and "QUINCENAL", so for other
            ' categories those Totals keep their incoming values.
            wFactorDiasMes = IIf(wPeriodo.Categoria = "SEMANAL", 7, 15)

            ' Future salary days exclude the current period, which is why one period is taken off
            ' next. For example, 3 weekly periods left give 21, then 14. At month end the value is
            ' 0, so no future salary is projected.
            wDiasTrabajadosPagados = IIf(wPeriodo.IsMesFin, 0, wSecuenciasRestantes * wFactorDiasMes)
            If (wDiasTrabajadosPagados > 0) Then
                wDiasTrabajadosPagados -= wFactorDiasMes
            End If
            ' Unlike the value above, this keeps the current period, so 3 remaining weekly periods
            ' give 21. Outside month end it is at least 7 or 15 because of the clamp, so the
            ' divisions by it below never divide by zero; at month end it is 0 but only the
            ' month-end branches run.
            wDiasLaborados = IIf(wPeriodo.IsMesFin, 0, wSecuenciasRestantes * wFactorDiasMes)
            ' Days in the month as this code counts them: 4 weekly periods give 28, and 2 periods
            ' of 15 give 30. It is used only to prorate 51A at month end.
            wMesTrabajadores = wPeriodo.SecuenciasMes * wFactorDiasMes

            ' Sums the current period's DVIG, SEPD and DVAC Totals. The non-month-end branches
            ' multiply by it to give this period its share of the remaining monthly amount.
            wFactorVig_Pend_Reparto = wConceptos("DVIG").Total + wConceptos("SEPD").Total + wConceptos("DVAC").Total

            ' Adds the month's accumulated DVIG, SEPD and DVAC to the current ones. Assigning to
            ' an Integer rounds the sum. The checks below treat a zero combined value as no days,
            ' which sets IMP1 and CRED to 0.
            wCotizados = (wFactorVig_Pend_Reparto + mAcumulado("DVIG").AcumuladoMensual +
                          mAcumulado("SEPD").AcumuladoMensual + mAcumulado("DVAC").AcumuladoMensual)

            ' A captured PGR1 puts Cap1 into Total and takes it directly as the projected monthly
            ' income, without adding any accumulation or future salary.
            If wConceptos("PGR1").Capturado Then
                wConceptos("PGR1").Total = wConceptos("PGR1").Cap1
                wIngresoOrdinario = wConceptos("PGR1").Total
            Else
                ' Projected monthly income is the current PGR1 plus the month's accumulated PGR1
                ' plus salary for the remaining future days. For example, 1,000 + 2,000 + 150 × 14
                ' = 5,100.
                wIngresoOrdinario = wConceptos("PGR1").Total + mAcumulado("PGR1").AcumuladoMensual + wTrabajador.SueldoDiario * wDiasTrabajadosPagados
            End If

            ' The gate tests this period's PGR1.Total, not the projected income. A period without
            ' PGR1 therefore gets IMP1 and CRED set to 0 in the Else branch, even if earlier
            ' periods had income.
            If wConceptos("PGR1").Total > 0 Then

                'BUSCAMOS LA TABLA PARA EL IMPUESTO Y EL CREDITO
                'LA SUMA DE IMPUESTO MENOS CREDITO -> RESULTA QUE SI ES <0 LLEVA AL AREA SUBSIDIO
                ws = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(wIngresoOrdinario)
                wsIMSS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(wIngresoOrdinario)
                wdIMSS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(wIngresoOrdinario)

                '*** CALCULO SEGUN REGLAMENTO 113
                If wConceptos("IMP1").Capturado Then
                    wConceptos("IMP1").Total = wConceptos("IMP1").Cap1
                Else
                    ' Applies the bracket: the excess over LimiteInferior times Excedente percent,
                    ' plus CuotaFija. For example, income 5,100 with a bracket of 4,000, 10 and
                    ' 200 gives 1,100 × 0.10 + 200 = 310 as the monthly tax.
                    wValor_A = ws.LimiteInferior
                    wValor_B = ws.CuotaFija
                    wPorcentaje = ws.Excedente / 100
                    wISPT = ((wIngresoOrdinario - wValor_A) * wPorcentaje) + wValor_B
                    ' Month end charges the monthly tax minus the IMP1 already accumulated.
                    ' Earlier periods spread the not-yet-accumulated tax over the remaining days
                    ' and charge this period's days. For example, (310 − 100) / 21 × 7 = 70.
                    If wPeriodo.Categoria = "SEMANAL" Then
                        If wPeriodo.IsMesFin Then
                            If (wCotizados + wFactorVig_Pend_Reparto) = 0 Then
                                wConceptos("IMP1").Total = 0
                            Else
                                wConceptos("IMP1").Total = wISPT - mAcumulado("IMP1").AcumuladoMensual
                            End If
                        Else
                            If (wCotizados + wFactorVig_Pend_Reparto) = 0 Then
                                wConceptos("IMP1").Total = 0
                            Else
                                wConceptos("IMP1").Total = ((wISPT - mAcumulado("IMP1").AcumuladoMensual) / wDiasLaborados) * wFactorVig_Pend_Reparto
                            End If
                        End If
                    End If
                    ' The QUINCENAL branches mirror the weekly ones, except that outside month end
                    ' the full monthly tax is spread and the accumulated IMP1 is not subtracted.
                    ' For example, 310 / 30 × 15 = 155.
                    If wPeriodo.Categoria = "QUINCENAL" Then
                        If wPeriodo.IsMesFin Then
                            If (wCotizados + wFactorVig_Pend_Reparto) = 0 Then
                                wConceptos("IMP1").Total = 0
                            Else
                                wConceptos("IMP1").Total = wISPT - mAcumulado("IMP1").AcumuladoMensual
                            End If
                        Else
                            If (wCotizados + wFactorVig_Pend_Reparto) = 0 Then
                                wConceptos("IMP1").Total = 0
                            Else
                                wConceptos("IMP1").Total = (wISPT / wDiasLaborados) * wFactorVig_Pend_Reparto
                            End If

                        End If
                    End If
                End If
                '*** CREDITO **************************************************
                If wConceptos("CRED").Capturado Then
                    wConceptos("CRED").Total = wConceptos("CRED").Cap1
                Else
                    ' The credit uses CuotaFija from the third table, selected by the same
                    ' projected income, and follows the same month-end and proration rules as IMP1
                    ' within each category.
                    wValor_A = wdIMSS.CuotaFija
                    If wValor_A > 0 Then
                        If wPeriodo.Categoria = "SEMANAL" Then
                            If wPeriodo.IsMesFin Then
                                If (wCotizados + wFactorVig_Pend_Reparto) = 0 Then
                                    wConceptos("CRED").Total = 0
                                Else
                                    wConceptos("CRED").Total = wValor_A - mAcumulado("CRED").AcumuladoMensual
                                End If
                            Else
                                If (wCotizados + wFactorVig_Pend_Reparto) = 0 Then
                                    wConceptos("CRED").Total = 0
                                Else
                                    wConceptos("CRED").Total = ((wValor_A - mAcumulado("CRED").AcumuladoMensual) / wDiasLaborados) * wFactorVig_Pend_Reparto
                                End If
                            End If
                        End If
                        If wPeriodo.Categoria = "QUINCENAL" Then
                            If wPeriodo.IsMesFin Then
                                If (wCotizados + wFactorVig_Pend_Reparto) = 0 Then
                                    wConceptos("CRED").Total = 0
                                Else
                                    wConceptos("CRED").Total = wValor_A - mAcumulado("CRED").AcumuladoMensual
                                End If
                            Else
                                If (wCotizados + wFactorVig_Pend_Reparto) = 0 Then
                                    wConceptos("CRED").Total = 0
                                Else
                                    wConceptos("CRED").Total = (wValor_A / wDiasLaborados) * wFactorVig_Pend_Reparto
                                End If

                            End If

                        End If
                    Else
                        ' When the table gives no positive credit, CRED is cleared, and any credit
                        ' already accumulated this month is reversed. For example, an accumulated
                        ' 80 becomes −80 here.
                        wConceptos("CRED").Total = 0
                        If mAcumulado("CRED").AcumuladoMensual > 0 Then
                            wConceptos("CRED").Total = (mAcumulado("CRED").AcumuladoMensual * -1)
                        End If
                    End If

                End If

            Else
                ' Without PGR1 in this period both IMP1 and CRED are set to 0, so the netting
                ' below sees 0 and leaves 51 and 51A untouched.
                wConceptos("IMP1").Total = 0
                wConceptos("CRED").Total = 0
            End If

            '***** Iguala El 51
            wLiquido = wConceptos("IMP1").Total - wConceptos("CRED").Total

            ' A positive net goes to 51 and a negative one to 51A. When the net is exactly 0,
            ' neither branch runs, and 51 and 51A keep their incoming values.
            If wLiquido > 0 Then
                wConceptos("51").Total = wLiquido
                wConceptos("51A").Total = 0
            ElseIf wLiquido < 0 Then
                wConceptos("51").Total = 0
                wConceptos("51A").Total = wLiquido
            End If

            ' Before month end a negative net is not paid out. 51 and 51A are cleared, and CRED is
            ' set equal to IMP1 so the period nets to zero, which leaves the difference to the
            ' month-end calculation.
            If (Not wPeriodo.IsMesFin) And (wConceptos("51A").Total <> 0) Then
                wConceptos("51").Total = 0
                wConceptos("51A").Total = 0
                wConceptos("CRED").Total = wConceptos("IMP1").Total
            End If
            ' At month end a negative 51A is prorated by days: divided by the month's days and
            ' multiplied by the accumulated DVIG and SEPD plus this period's three-concept sum.
            ' For example, −60 / 28 × 14 = −30.
            If (wPeriodo.IsMesFin) And (wConceptos("51A").Total < 0) Then
                wConceptos("51A").Total = (wConceptos("51A").Total / wMesTrabajadores) * (mAcumulado("DVIG").AcumuladoMensual + mAcumulado("SEPD").AcumuladoMensual + wFactorVig_Pend_Reparto)
            End If

            ' A captured 51 takes its first nonzero Cap and clears 51A even when all Caps are
            ' zero. A captured 51A is handled after it, so if both are captured, 51A wins and 51
            ' ends at 0.
            If wConceptos("51").Capturado Then
                If wConceptos("51").Cap1 <> 0 Then
                    wConceptos("51").Total = wConceptos("51").Cap1
                ElseIf wConceptos("51").Cap2 <> 0 Then
                    wConceptos("51").Total = wConceptos("51").Cap2
                ElseIf wConceptos("51").Cap3 <> 0 Then
                    wConceptos("51").Total = wConceptos("51").Cap3
                End If
                wConceptos("51A").Total = 0
            End If
            If wConceptos("51A").Capturado Then
                If wConceptos("51A").Cap1 <> 0 Then
                    wConceptos("51A").Total = wConceptos("51A").Cap1
                ElseIf wConceptos("51A").Cap2 <> 0 Then
                    wConceptos("51A").Total = wConceptos("51A").Cap2
                ElseIf wConceptos("51A").Cap3 <> 0 Then
                    wConceptos("51A").Total = wConceptos("51A").Cap3
                End If
                wConceptos("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & wTrabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Converts the period's PGR1 into a monthly income and applies the three bracket tables to it.
    ''' The monthly tax, subsidy and credit are then scaled back to the period's days in DNOM plus
    ''' DPEND and netted into 51 or 51A. The function does not use accumulated month-to-date values.
    ''' Nonzero Cap values on PGR1, CRED and 51A override computed Totals whether or not those
    ''' concepts are marked Capturado.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim wTrabajador As CLS_TRABAJADORc
        Dim wConceptos As CLS_COLLECTION_CONCEPTOS
        Dim wIngresoOrdinario As Double
        Dim wPrecargoIMSS As Double
        Dim ws As CLS_TABLAS_IMPUESTOS
        Dim wsIMSS As CLS_TABLAS_IMPUESTOS
        Dim wdIMSS As CLS_TABLAS_IMPUESTOS
        Dim wLiquido As Double
        Dim wISPT As Double
        Dim wPeriodo As CLS_PERIODO
        Dim wDiasMes As Double
        Dim wDiasLaborados As Double
        Dim wFactorVig_Pend_Reparto As Double
        Dim wFactorReparto As Double
        Dim wSubsidioDiario As Double
        Dim dtAjusteNomina As DataTable
        Dim wValor_A As Double
        Dim wValor_B As Double

        Dim wPorcentaje As Double
        Dim wPorcentaje1 As Double

        Try

            wTrabajador = mTRABAJADOR
            wConceptos = mCONCEPTOS
            wPeriodo = mPERIODO

            wDiasMes = gPARAMS02.DiasProyecta


            ' This day count both projects period income to a month and scales each monthly amount
            ' back to the period; for example, 1,500 over 15 days projects to 3,041.66 a month.
            wDiasMes = 30.4166

            ' When this sum is zero, the projected monthly income is taken as zero.
            wDiasLaborados = wConceptos("DNOM").Total + wConceptos("DPEND").Total


            ' The first nonzero Cap replaces PGR1 even when Capturado is false.
            If wConceptos("PGR1").Cap1 <> 0 Then
                wConceptos("PGR1").Total = wConceptos("PGR1").Cap1
            ElseIf wConceptos("PGR1").Cap2 <> 0 Then
                wConceptos("PGR1").Total = wConceptos("PGR1").Cap2
            ElseIf wConceptos("PGR1").Cap3 <> 0 Then
                wConceptos("PGR1").Total = wConceptos("PGR1").Cap3
            End If
            ' Income is projected from PGR1 after any capture above. For example, 1,500 over
            ' 15 days gives 1,500 / 15 × 30.4166 = 3,041.66 as monthly income.
            wIngresoOrdinario = If(wDiasLaborados = 0, 0, wConceptos("PGR1").Total / wDiasLaborados * wDiasMes)
            ' The first table gives the tax bracket, the second drives the subsidy, and the third
            ' supplies the credit as its CuotaFija, all selected by the same projected income.
            ws = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(wIngresoOrdinario)
            wsIMSS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(wIngresoOrdinario)
            wdIMSS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(wIngresoOrdinario)

            wValor_A = ws.LimiteInferior
            wValor_B = ws.CuotaFija
            wPorcentaje = ws.Excedente / 100
            wISPT = ((wIngresoOrdinario - wValor_A) * wPorcentaje) + wValor_B
            ' The monthly tax is returned to period scale. For example, a monthly 300 over 15 days
            ' gives 300 / 30.4166 × 15 ≈ 147.95. With no days the income is 0 and the result uses
            ' the lowest bracket's values times zero days, so it is 0.
            wConceptos("IMP1").Total = wISPT / wDiasMes * wDiasLaborados

            ' Unlike PGR1, CRED and 51A, IMP1 uses a captured value only when Capturado is set,
            ' and then takes the first nonzero Cap. If all Caps are zero, the computed tax stays.
            If wConceptos("IMP1").Capturado Then
                If wConceptos("IMP1").Cap1 <> 0 Then
                    wConceptos("IMP1").Total = wConceptos("IMP1").Cap1
                ElseIf wConceptos("IMP1").Cap2 <> 0 Then
                    wConceptos("IMP1").Total = wConceptos("IMP1").Cap2
                ElseIf wConceptos("IMP1").Cap3 <> 0 Then
                    wConceptos("IMP1").Total = wConceptos("IMP1").Cap3
                End If

            End If

            ' SUBSIDIO ****************************************
            wValor_A = wsIMSS.LimiteInferior
            ' wValor_A and wValor_B are reused here for the second table's limit and fixed amount,
            ' replacing the first table's values read above.
            wValor_B = wsIMSS.CuotaFija

            wPorcentaje1 = wsIMSS.Excedente / 100


            ' The subsidy base multiplies the excess by both the first table's rate, still held in
            ' wPorcentaje, and the second table's rate. It adds CuotaFija and then applies
            ' gPARAMS02.FactorSubcidio. For example, a base of 100 with factor 0.8 gives 80.
            wSubsidioDiario = (((wIngresoOrdinario - wValor_A) * wPorcentaje * wPorcentaje1) + wValor_B) * gPARAMS02.FactorSubcidio

            wConceptos("SUBS").Total = wSubsidioDiario / wDiasMes * wDiasLaborados
            ' SUBN receives the part of the same base that the factor leaves out, so SUBS + SUBN
            ' equals the unfactored base scaled to the period. In the example above, 20 / 30.4166
            ' × days.
            wConceptos("SUBN").Total = (((wIngresoOrdinario - wValor_A) * wPorcentaje * wPorcentaje1) + wValor_B - wSubsidioDiario) / wDiasMes * wDiasLaborados


            '*** CREDITO **************************************************
            wValor_A = wdIMSS.CuotaFija

            ' The credit is the third table's CuotaFija scaled to the period. The Cap overrides
            ' below apply without checking Capturado.
            wConceptos("CRED").Total = wValor_A / wDiasMes * wDiasLaborados

            If wConceptos("CRED").Cap1 <> 0 Then
                wConceptos("CRED").Total = wConceptos("CRED").Cap1
            ElseIf wConceptos("CRED").Cap2 <> 0 Then
                wConceptos("CRED").Total = wConceptos("CRED").Cap2
            ElseIf wConceptos("CRED").Cap3 <> 0 Then
                wConceptos("CRED").Total = wConceptos("CRED").Cap3
            End If

            '*** Iguala El 51

            wLiquido = wConceptos("IMP1").Total - (wConceptos("SUBS").Total + wConceptos("CRED").Total)


            ' The net subtracts SUBS and CRED but not SUBN. A net of exactly 0 takes the Else
            ' branch, so both 51 and 51A become 0. For example, 150 − (40 + 120) = −10 goes to
            ' 51A.
            If wLiquido > 0 Then
                wConceptos("51").Total = wLiquido
                wConceptos("51A").Total = 0
            Else
                wConceptos("51").Total = 0
                wConceptos("51A").Total = wLiquido

            End If

            ' A captured 51 replaces its Total but, unlike the projection routine, does not clear
            ' 51A, so both can be nonzero afterwards.
            If wConceptos("51").Capturado Then
                If wConceptos("51").Cap1 <> 0 Then
                    wConceptos("51").Total = wConceptos("51").Cap1
                ElseIf wConceptos("51").Cap2 <> 0 Then
                    wConceptos("51").Total = wConceptos("51").Cap2
                ElseIf wConceptos("51").Cap3 <> 0 Then
                    wConceptos("51").Total = wConceptos("51").Cap3
                End If

            End If

            If wConceptos("51A").Cap1 <> 0 Then
                wConceptos("51A").Total = wConceptos("51A").Cap1
            ElseIf wConceptos("51A").Cap2 <> 0 Then
                wConceptos("51A").Total = wConceptos("51A").Cap2
            ElseIf wConceptos("51A").Cap3 <> 0 Then
                wConceptos("51A").Total = wConceptos("51A").Cap3
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & wTrabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes 51B as the tax attributable to concept 30 and concept 21 when their Reglamento is
    ''' 86. Each lump sum is spread to a 30-day month, the extra monthly tax it causes is measured,
    ''' and that marginal rate is applied to the whole lump sum. In special periods that are not
    ''' also IsEspecial2, the routine then clears 51, 51A, IMP1 and CRED.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim wConceptos As CLS_COLLECTION_CONCEPTOS
        Dim wDias As Integer
        Dim wIsptDiferencia As Double
        Dim wFactor As Double
        Dim wISPT_AguinaldoAnterior As Double
        Dim wISPT_VacAnterior As Double
        Dim wIngresoOrdinario As Double
        Dim wAguinaldoConLiquidacion As Double
        Dim wVacacionesConLiquidacion As Double

        Dim I113FromTotal As New CLS_IMPUESTOS
        Dim I113FromAguinaldo As New CLS_IMPUESTOS
        Dim I113FromNoVacaciones As New CLS_IMPUESTOS

        Dim wIngresoOrdinarioConAguinaldo As Double
        Dim wAguinaldoMensual As Double
        Dim wIngresoOrdinarioSinVacaciones As Double
        Dim wVacacionesMensual As Double

        Try
            wConceptos = mCONCEPTOS
            wDias = 30

            ' The base is always 30 days of SueldoDiario, independent of the period's actual
            ' length; the extra tax from each lump sum is measured against the ISPT of this base.
            wIngresoOrdinario = (mTRABAJADOR.SueldoDiario * wDias)

            'Calculo SIN Aguinaldo ni vacaciones y comparo con Liquidacion
            'Calculo del ISPT Ordinario 
            I113FromTotal.CalculoReglamento113_(wIngresoOrdinario)
            ' A captured 51B uses its Cap1 directly. Otherwise a captured 51D supplies Cap1 only
            ' when its Cap3 is 1; any other Cap3 leaves the aguinaldo part at 0. Only when neither
            ' is captured is it computed.
            If wConceptos("30").Reglamento = 86 Then

                If wConceptos("51B").Capturado Then
                    wISPT_AguinaldoAnterior = wConceptos("51B").Cap1
                ElseIf wConceptos("51D").Capturado Then
                    If wConceptos("51D").Cap3 = 1 Then
                        wISPT_AguinaldoAnterior = wConceptos("51D").Cap1
                    End If
                Else


                    ' The net amount is concept 30 minus EX30, spread as 30/365 of it per month.
                    ' For example, 3,650 gives 300 a month added to a 9,000 base.
                    wAguinaldoConLiquidacion = wConceptos("30").Total - wConceptos("EX30").Total
                    wAguinaldoMensual = (wAguinaldoConLiquidacion / 365 * wDias)
                    wIngresoOrdinarioConAguinaldo = wIngresoOrdinario + wAguinaldoMensual

                    'Calculo de  ISPT incluyendo de aguinaldo
                    I113FromAguinaldo.CalculoReglamento113_(wIngresoOrdinarioConAguinaldo)

                    'ISPT Correspondiente al Aguinaldo
                    wIsptDiferencia = I113FromAguinaldo.ISPT - I113FromTotal.ISPT

                    ' The marginal rate is the extra tax divided by the monthly portion. For
                    ' example, 45 / 300 = 0.15, applied to the full 3,650 gives 547.50. The guard
                    ' avoids dividing by a zero monthly portion.
                    If wAguinaldoMensual <> 0 Then
                        wFactor = wIsptDiferencia / wAguinaldoMensual
                        wISPT_AguinaldoAnterior = (wAguinaldoConLiquidacion * wFactor)
                    Else
                        wISPT_AguinaldoAnterior = 0
                    End If
                End If
            Else
                wISPT_AguinaldoAnterior = 0

            End If

            ' Concept 21 follows the same marginal method as concept 30, minus EX21, but has no
            ' captured shortcut, so it is always computed when its Reglamento is 86.
            If wConceptos("21").Reglamento = 86 Then
                wVacacionesConLiquidacion = mCONCEPTOS("21").Total - mCONCEPTOS("EX21").Total
                wVacacionesMensual = (wVacacionesConLiquidacion / 365 * wDias)
                wIngresoOrdinarioSinVacaciones = wIngresoOrdinario + wVacacionesMensual

                'Calculo de  ISPT incluyendo de Vacaciones
                I113FromNoVacaciones.CalculoReglamento113_(wIngresoOrdinarioSinVacaciones)

                'ISPT Correspondiente a las Vacaciones
                wIsptDiferencia = I113FromNoVacaciones.ISPT - I113FromTotal.ISPT

                If wVacacionesMensual <> 0 Then
                    wFactor = wIsptDiferencia / wVacacionesMensual

                    wISPT_VacAnterior = (wVacacionesConLiquidacion * wFactor)
                Else
                    wISPT_VacAnterior = 0
                End If
            Else
                wISPT_VacAnterior = 0
            End If

            ' The two parts are added and clamped at zero, so a negative marginal difference never
            ' produces a negative 51B.
            wConceptos("51B").Total = wISPT_AguinaldoAnterior + wISPT_VacAnterior

            If wConceptos("51B").Total < 0 Then
                wConceptos("51B").Total = 0
            End If

            ' These zeros hold only for the concepts as they stand when this runs. A routine that
            ' computes 51, 51A, IMP1 or CRED after this one in the same period would overwrite
            ' them.
            If (mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2) Then
                wConceptos("51A").Total = 0
                wConceptos("51").Total = 0
                wConceptos("IMP1").Total = 0
                wConceptos("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets 51C either from captured values or as PGR3 times an effective tax rate. The rate is the
    ''' ISPT on a calendar month of salary divided by that monthly salary.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim wSueldoDiario As Double
        Dim wDias As Integer
        Dim wISRPorc As Double = 0.0
        Dim wPGR3 As Double
        Dim wISRPagoSeparacion As Double
        Dim I113 As New CLS_IMPUESTOS
        Dim mCON As CLS_CONCEPTO

        Try

            mCON = mCONCEPTOS("51C") 'ISR

            ' A captured 51C takes the first nonzero Cap; if all three are zero it is set to 0
            ' instead of being computed.
            If mCON.Capturado Then
                If mCON.Cap1 <> 0 Then
                    mCON.Total = mCON.Cap1
                ElseIf mCON.Cap2 <> 0 Then
                    mCON.Total = mCON.Cap2
                ElseIf mCON.Cap3 <> 0 Then
                    mCON.Total = mCON.Cap3
                Else
                    mCON.Total = 0
                End If
            Else

                ' The month length comes from FechaInicial, so a period starting in February uses
                ' 28 or 29 days and one in March uses 31.
                wDias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                wSueldoDiario = mTRABAJADOR.SueldoDiario * wDias

                I113.CalculoReglamento113_(wSueldoDiario)

                ' The effective rate is the whole monthly ISPT divided by the monthly salary. For
                ' example, 930 / 9,300 = 10 %, so a PGR3 of 20,000 gives 2,000. With a zero
                ' SueldoDiario this Double division does not raise an exception, so the Catch is
                ' not reached.
                wISRPorc = (I113.ISPT / wSueldoDiario)
                wPGR3 = mCONCEPTOS("PGR3").Total
                wISRPagoSeparacion = (wPGR3 * wISRPorc)

                mCON.Total = wISRPagoSeparacion
            End If


        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51D with Cap3 equal to 0 takes Cap1 as its Total. Any other Cap3 sets the Total
    ''' to 0.01. When 51D is not captured its Total is left unchanged. The routine that derives 51B
    ''' reads 51D's Cap3 = 1 case and uses its Cap1 there.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCON As CLS_CONCEPTO

        Try

            mCON = mCONCEPTOS("51D")
            If mCON.Capturado Then
                If mCON.Cap3 = 0 Then
                    mCON.Total = mCON.Cap1
                Else
                    mCON.Total = 0.01
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Replaces 51B with its first nonzero Cap regardless of Capturado. With all Caps zero the
    ''' incoming Total, for example one set by the reglamento 86 routine, is kept.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim wConceptos As CLS_COLLECTION_CONCEPTOS

        Try
            wConceptos = mCONCEPTOS
            If wConceptos("51B").Cap1 <> 0 Then
                wConceptos("51B").Total = wConceptos("51B").Cap1
            ElseIf wConceptos("51B").Cap2 <> 0 Then
                wConceptos("51B").Total = wConceptos("51B").Cap2
            ElseIf wConceptos("51B").Cap3 <> 0 Then
                wConceptos("51B").Total = wConceptos("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured 51C takes Cap1, or 0 when Cap1 is zero. Otherwise each balance entry for 51C pays
    ''' its scheduled discount, or only what is left when the balance does not exceed it. With no
    ''' balance collection nothing changes.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim wValor As Double
        Dim wSaldo As CLS_SALDOS


        Try

            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            ElseIf Not mSALDOS Is Nothing Then
                For Each wSaldo In mSALDOS
                    If wSaldo.ClaveConcepto = "51C" Then

                        ' For example, Saldo 500 and Descuento 200 add 200 and leave a Saldo of
                        ' 300. Saldo 150 and Descuento 200 add 150 and leave 0. When both are
                        ' equal, the whole balance is added and 0 remains.
                        wValor = wSaldo.Saldo - wSaldo.Descuento

                        ' The amount is added to the existing Total rather than replacing it, so
                        ' several 51C entries accumulate. The concept's Saldo, however, keeps only
                        ' the last matching entry's remainder.
                        mCONCEPTOS("51C").Total += IIf(wValor > 0, wSaldo.Descuento, wSaldo.Saldo)

                        mCONCEPTOS("51C").Saldo = IIf(wValor > 0, wValor, 0)

                    End If
                Next

            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Like the 51B adjustment, the first nonzero Cap replaces 51E's Total without checking
    ''' Capturado, and all-zero Caps leave the Total unchanged.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim wConceptos As CLS_COLLECTION_CONCEPTOS

        Try
            wConceptos = mCONCEPTOS
            If wConceptos("51E").Cap1 <> 0 Then
                wConceptos("51E").Total = wConceptos("51E").Cap1
            ElseIf wConceptos("51E").Cap2 <> 0 Then
                wConceptos("51E").Total = wConceptos("51E").Cap2
            ElseIf wConceptos("51E").Cap3 <> 0 Then
                wConceptos("51E").Total = wConceptos("51E").Cap3
            End If


        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When 51B is captured its Cap1 becomes the Total, even if Cap1 is zero. Exento and Gravado
    ''' are set to 0 in every case, so the concept is never split into exempt and taxable parts.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim wConceptos As CLS_COLLECTION_CONCEPTOS

        Try
            wConceptos = mCONCEPTOS
            If wConceptos("51B").Capturado Then wConceptos("51B").Total = wConceptos("51B").Cap1
            wConceptos("51B").Exento = 0
            wConceptos("51B").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for 51C: captured Cap1 replaces the Total, and Exento and Gravado are always
    ''' set to 0.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim wConceptos As CLS_COLLECTION_CONCEPTOS

        Try
            wConceptos = mCONCEPTOS
            If wConceptos("51C").Capturado Then wConceptos("51C").Total = wConceptos("51C").Cap1
            wConceptos("51C").Exento = 0
            wConceptos("51C").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for 51D. Unlike the annual-adjustment routine above, a captured Cap3 has no
    ''' effect here, and Cap1 is copied as is.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim wConceptos As CLS_COLLECTION_CONCEPTOS

        Try
            wConceptos = mCONCEPTOS
            If wConceptos("51D").Capturado Then wConceptos("51D").Total = wConceptos("51D").Cap1
            wConceptos("51D").Exento = 0
            wConceptos("51D").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for 51E, copying only Cap1 when it is captured, even when Cap1 is zero, and
    ''' clearing Exento and Gravado.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim wConceptos As CLS_COLLECTION_CONCEPTOS

        Try
            wConceptos = mCONCEPTOS
            If wConceptos("51E").Capturado Then wConceptos("51E").Total = wConceptos("51E").Cap1
            wConceptos("51E").Exento = 0
            wConceptos("51E").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 51G to a flat 10 % of 01A's Total, for example 5,000 gives 500. Captured values are not
    ''' consulted, and 51G's Exento and Gravado are left as they were.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim wTrabajador As CLS_TRABAJADORc
        Dim wConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mAcumulado As CLS_COLLECTION_CONCEPTOS
        Dim wHonorarios As Double
        Dim wLiquido As Double
        Dim wISR As Double
        Dim wPeriodo As CLS_PERIODO
        Dim wDiasMes As Double
        Dim wDiasLaborados As Double
        Dim wFactorVig_Pend_Reparto As Double

        Dim wIsptRetenidoMensual As Double
        Dim wValor As Double
        Dim wValor_A As Double
        Dim wValor_B As Double

        Try
            wTrabajador = mTRABAJADOR
            wConceptos = mCONCEPTOS
            wPeriodo = mPERIODO
            mAcumulado = mANUALES

            wHonorarios = wConceptos("01A").Total
            wISR = wHonorarios * 0.1
            wConceptos("51G").Total = wISR

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 51H: captured Cap1 replaces the Total, and Exento and Gravado are always
    ''' set to 0.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim wConceptos As CLS_COLLECTION_CONCEPTOS

        Try
            wConceptos = mCONCEPTOS
            If wConceptos("51H").Capturado Then wConceptos("51H").Total = wConceptos("51H").Cap1
            wConceptos("51H").Exento = 0
            wConceptos("51H").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for 51I: captured Cap1 replaces the Total, and Exento and Gravado are always
    ''' set to 0.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim wConceptos As CLS_COLLECTION_CONCEPTOS

        Try
            wConceptos = mCONCEPTOS
            If wConceptos("51I").Capturado Then wConceptos("51I").Total = wConceptos("51I").Cap1
            wConceptos("51I").Exento = 0
            wConceptos("51I").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

End Class
