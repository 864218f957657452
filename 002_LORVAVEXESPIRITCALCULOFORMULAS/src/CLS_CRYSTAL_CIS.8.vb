' Payroll withholding formulas that read and write concept entries in a collection keyed by code
' strings. They derive each entry's Total from tax tables (GetTablaImpuestos113/114/115 or
' CalculoReglamento113_), from the period's day counts and from month-to-date amounts. Captured
' values (Capturado, Cap1 to Cap3) override the computed result. Some formulas read totals that
' earlier steps in the same call have just written, such as IMP1 and CRED feeding 51 and 51A, so
' the order of steps inside each function matters. None of the functions returns a value.
' Exceptions are caught and shown in a message box, so any writes made before the failure stay in
' the collection.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_CIS
    Implements I_FORMULARIO

    ''' <summary>
    ''' Projects the month's income tax and employment credit from the current period's gross pay
    ''' plus the month-to-date accumulations held in mANUALES. It then spreads the monthly result
    ''' over the periods left, or settles it at month end.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim mSUELDO_bruto As Double
                Dim nCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim nPERIODO As CLS_PERIODO = mPERIODO
                Dim nANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mDiasProyeccion As Double
                'Dias Proyectados en Caso de que no Haya faltas ni ausencias
                mDiasProyeccion = nPERIODO.SecuenciasMes - nPERIODO.SecuenciaActual + 1
                ' A current sequence past the month's count would make the projection zero or
                ' negative, so it is held at one period.
                If mDiasProyeccion <= 0 Then mDiasProyeccion = 1
                ' Only the exact text SEMANAL gives 7 days. Every other category, including
                ' QUINCENAL, counts as 15.
                Dim mPeriodosMensuales As Integer = IIf(nPERIODO.Categoria = "SEMANAL", 7, 15)
                ' At month end nothing is projected. Otherwise the days left exclude the current
                ' period. With 3 weekly periods left this gives 21 days, less 7, which is 14.
                Dim mDiasTotalesMesProyectado As Double = IIf(nPERIODO.IsMesFin, 0, mDiasProyeccion * mPeriodosMensuales)
                If mDiasTotalesMesProyectado > 0 Then
                    mDiasTotalesMesProyectado -= mPeriodosMensuales
                End If
                ' The same projection keeps the current period's days (21 in the example above).
                ' It is the divisor for the non-month-end shares below and is never zero in those
                ' branches.
                Dim mDiasTotalesMesProyectado1 As Double = IIf(nPERIODO.IsMesFin, 0, mDiasProyeccion * mPeriodosMensuales)
                ' Days in the whole month, for example 4 weekly periods give 28. It is used only
                ' to prorate a negative 51A at month end.
                Dim mDiasMesTotales As Integer = nPERIODO.SecuenciasMes * mPeriodosMensuales
                'Fin Bloque de Dias para Mes
                'Bloque de Saldo a Favor a Compensar:Acumula Vacaciones x Periodo, Prima Dominical, Aguinaldo
                Dim mSA_FAVOR_MES As Double = nCONCEPTOS.Item("DVIG").Total + nCONCEPTOS.Item("SEPD").Total + nCONCEPTOS.Item("DVAC").Total
                ' Assigning to an Integer rounds the Double sum to a whole number. Both zero
                ' checks below test this value plus the current-period sum.
                Dim mSA_FAVOR_MES_TOTALES As Integer = mSA_FAVOR_MES + nANUALES.Item("DVIG").AcumuladoMensual + nANUALES.Item("SEPD").AcumuladoMensual + nANUALES.Item("DVAC").AcumuladoMensual
                'Bloque de Sueldo Bruto a Pagar
                If nCONCEPTOS.Item("PGR1").Capturado Then
                    nCONCEPTOS.Item("PGR1").Total = nCONCEPTOS.Item("PGR1").Cap1
                    mSUELDO_bruto = nCONCEPTOS.Item("PGR1").Total
                Else
                    mSUELDO_bruto = nCONCEPTOS.Item("PGR1").Total + nANUALES.Item("PGR1").AcumuladoMensual + (.SueldoDiario * mDiasTotalesMesProyectado)
                End If


                ' Tax and credit are only computed when the period has positive PGR1. Otherwise
                ' both are zeroed so that the 51/51A split below starts from zero.
                If nCONCEPTOS.Item("PGR1").Total > 0 Then
                    ' All three table rows are chosen by the same projected monthly gross, not by
                    ' the period amount.
                    Dim mIMPUESTO As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSUELDO_bruto)
                    Dim mSUBSIDIO As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSUELDO_bruto)
                    Dim mCREDITO_SALARIO_FAVOR As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSUELDO_bruto)
                    Dim LimiteInferior, CuotaFija, Excedente As Double
                    If nCONCEPTOS.Item("IMP1").Capturado Then
                        nCONCEPTOS.Item("IMP1").Total = nCONCEPTOS.Item("IMP1").Cap1
                    Else
                        With mIMPUESTO
                            LimiteInferior = .LimiteInferior
                            CuotaFija = .CuotaFija
                            Excedente = .Excedente / 100
                        End With
                        ' Tariff formula: the excess over the lower limit times the percentage
                        ' rate, plus the fixed fee. For example, gross 5100, lower limit 4000,
                        ' rate 10 and fee 300 give 1100 × 0.10 + 300 = 410.
                        Dim mIMP1 As Double = ((mSUELDO_bruto - LimiteInferior) * Excedente) + CuotaFija
                        ' Categories other than SEMANAL and QUINCENAL compute mIMP1 but never
                        ' write it, so IMP1 keeps its earlier total.
                        If nPERIODO.Categoria = "SEMANAL" Then
                            If nPERIODO.IsMesFin Then
                                ' At month end IMP1 is the month's tax less what the earlier
                                ' periods already withheld. It is zero when the favour-balance sum
                                ' is zero.
                                If (mSA_FAVOR_MES_TOTALES + mSA_FAVOR_MES) = 0 Then
                                    nCONCEPTOS.Item("IMP1").Total = 0
                                Else
                                    nCONCEPTOS.Item("IMP1").Total = (mIMP1 - nANUALES.Item("IMP1").AcumuladoMensual)
                                End If
                            Else
                                If (mSA_FAVOR_MES_TOTALES + mSA_FAVOR_MES) = 0 Then
                                    nCONCEPTOS.Item("IMP1").Total = 0
                                Else
                                    ' Before month end the remaining monthly tax is prorated. For
                                    ' example, (410 − 110) / 21 × 7 gives about 100.
                                    nCONCEPTOS.Item("IMP1").Total = (mIMP1 - nANUALES.Item("IMP1").AcumuladoMensual) / mDiasTotalesMesProyectado1 * mSA_FAVOR_MES
                                End If
                            End If
                        End If
                        If nPERIODO.Categoria = "QUINCENAL" Then
                            If nPERIODO.IsMesFin Then
                                If (mSA_FAVOR_MES_TOTALES + mSA_FAVOR_MES) = 0 Then
                                    nCONCEPTOS.Item("IMP1").Total = 0
                                Else
                                    nCONCEPTOS.Item("IMP1").Total = (mIMP1 - nANUALES.Item("IMP1").AcumuladoMensual)
                                End If
                            Else
                                If (mSA_FAVOR_MES_TOTALES + mSA_FAVOR_MES) = 0 Then
                                    nCONCEPTOS.Item("IMP1").Total = 0
                                Else
                                    ' Unlike the weekly branch, the quincenal share starts from
                                    ' the whole monthly tax without subtracting the month-to-date
                                    ' IMP1.
                                    nCONCEPTOS.Item("IMP1").Total = (mIMP1 / mDiasTotalesMesProyectado1 * mSA_FAVOR_MES)
                                End If
                            End If
                        End If
                    End If


                    If nCONCEPTOS.Item("CRED").Capturado Then
                        nCONCEPTOS.Item("CRED").Total = nCONCEPTOS.Item("CRED").Cap1
                    Else
                        ' The credit amount is the fixed fee of the row that table 115 returns for
                        ' the projected gross.
                        Dim ACREDITA_SALARIO_FAVOR = mCREDITO_SALARIO_FAVOR.CuotaFija
                        If ACREDITA_SALARIO_FAVOR > 0 Then
                            If nPERIODO.Categoria = "SEMANAL" Then
                                If nPERIODO.IsMesFin Then
                                    If (mSA_FAVOR_MES_TOTALES + mSA_FAVOR_MES) = 0 Then
                                        nCONCEPTOS.Item("CRED").Total = 0
                                    Else
                                        ' At month end the credit still owed is the monthly credit
                                        ' minus what was already credited this month. A larger
                                        ' accumulation makes it negative.
                                        nCONCEPTOS.Item("CRED").Total = (ACREDITA_SALARIO_FAVOR - nANUALES.Item("CRED").AcumuladoMensual)
                                    End If
                                Else
                                    If (mSA_FAVOR_MES_TOTALES + mSA_FAVOR_MES) = 0 Then
                                        nCONCEPTOS.Item("CRED").Total = 0
                                    Else
                                        nCONCEPTOS.Item("CRED").Total = (ACREDITA_SALARIO_FAVOR - nANUALES.Item("CRED").AcumuladoMensual) / mDiasTotalesMesProyectado1 * mSA_FAVOR_MES
                                    End If
                                End If
                            End If
                            If nPERIODO.Categoria = "QUINCENAL" Then
                                If nPERIODO.IsMesFin Then
                                    If (mSA_FAVOR_MES_TOTALES + mSA_FAVOR_MES) = 0 Then
                                        nCONCEPTOS.Item("CRED").Total = 0
                                    Else
                                        nCONCEPTOS.Item("CRED").Total = ACREDITA_SALARIO_FAVOR - nANUALES.Item("CRED").AcumuladoMensual
                                    End If
                                Else
                                    If (mSA_FAVOR_MES_TOTALES + mSA_FAVOR_MES) = 0 Then
                                        nCONCEPTOS.Item("CRED").Total = 0
                                    Else
                                        ' As with IMP1, the quincenal mid-month credit share
                                        ' ignores the month-to-date CRED.
                                        nCONCEPTOS.Item("CRED").Total = ACREDITA_SALARIO_FAVOR / mDiasTotalesMesProyectado1 * mSA_FAVOR_MES
                                    End If
                                End If
                            End If

                        Else
                            ' When the table gives no positive credit, CRED becomes the negative
                            ' of any credit already granted this month, which reverses it.
                            nCONCEPTOS.Item("CRED").Total = 0
                            If nANUALES.Item("CRED").AcumuladoMensual > 0 Then
                                nCONCEPTOS.Item("CRED").Total = nANUALES.Item("CRED").AcumuladoMensual * -1

                            End If

                        End If
                    End If
                    'Bloque de ProyecciÛn de Isr menos crÈdito
                Else
                    nCONCEPTOS.Item("IMP1").Total = 0
                    nCONCEPTOS.Item("CRED").Total = 0
                End If
                ' Net tax: a positive value goes to 51 and a negative value to 51A. An exact zero
                ' leaves both as they were before this call.
                Dim mProyecta51 = nCONCEPTOS.Item("IMP1").Total - nCONCEPTOS.Item("CRED").Total
                If mProyecta51 > 0 Then
                    nCONCEPTOS.Item("51").Total = mProyecta51
                    nCONCEPTOS.Item("51A").Total = 0
                ElseIf mProyecta51 < 0 Then
                    nCONCEPTOS.Item("51").Total = 0
                    nCONCEPTOS.Item("51A").Total = mProyecta51
                End If
                'Fin de Bloque de ProyecciÛn de Isr menos CrÈdito
                'Bloque final de Liquidaciones y finiquitos 
                If Not nPERIODO.IsMesFin And nCONCEPTOS.Item("51A").Total <> 0 Then
                    nCONCEPTOS.Item("51").Total = 0
                    nCONCEPTOS.Item("51A").Total = 0
                    nCONCEPTOS.Item("CRED").Total = nCONCEPTOS.Item("IMP1").Total
                End If
                If nPERIODO.IsMesFin And nCONCEPTOS.Item("51A").Total < 0 Then
                    ' At month end a negative 51A is prorated by days. For example, −280 / 28 × 21
                    ' gives −210. A zero month-day count makes the Double result infinite rather
                    ' than raising an error.
                    nCONCEPTOS.Item("51A").Total = (nCONCEPTOS.Item("51A").Total / mDiasMesTotales) * (nANUALES.Item("DVIG").AcumuladoMensual + nANUALES.Item("SEPD").AcumuladoMensual + mSA_FAVOR_MES)
                    'Fin dEl BLoque Final de Liquidaciones y Finiquitos
                End If

                ' A captured 51 takes the first non-zero of Cap1, Cap2 or Cap3, or keeps the
                ' computed value if all three are zero. It always clears 51A.
                If nCONCEPTOS.Item("51").Capturado Then
                    If nCONCEPTOS.Item("51").Cap1 <> 0 Then
                        nCONCEPTOS.Item("51").Total = nCONCEPTOS.Item("51").Cap1
                    ElseIf nCONCEPTOS.Item("51").Cap2 <> 0 Then
                        nCONCEPTOS.Item("51").Total = nCONCEPTOS.Item("51").Cap2
                    ElseIf nCONCEPTOS.Item("51").Cap3 <> 0 Then
                        nCONCEPTOS.Item("51").Total = nCONCEPTOS.Item("51").Cap3
                    End If
                    nCONCEPTOS.Item("51A").Total = 0
                End If

                ' This runs after the 51 override, so when both are captured 51A wins and 51 ends
                ' at zero.
                If nCONCEPTOS.Item("51A").Capturado Then
                    If nCONCEPTOS.Item("51A").Cap1 <> 0 Then
                        nCONCEPTOS.Item("51A").Total = nCONCEPTOS.Item("51A").Cap1
                    ElseIf nCONCEPTOS.Item("51A").Cap2 <> 0 Then
                        nCONCEPTOS.Item("51A").Total = nCONCEPTOS.Item("51A").Cap2
                    ElseIf nCONCEPTOS.Item("51A").Cap3 <> 0 Then
                        nCONCEPTOS.Item("51A").Total = nCONCEPTOS.Item("51A").Cap3
                    End If
                    nCONCEPTOS.Item("51").Total = 0
                End If


            End With
        Catch ex As Exception
            ' The message carries the worker's key. Totals written before the exception are not
            ' rolled back.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes period income tax, subsidy and credit by scaling the period's PGR1 to a month,
    ''' looking up the three tables, and scaling the results back by the same day ratio.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim CuotaFija, Dias As Double
                Dim nCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim nPERIODO As CLS_PERIODO = mPERIODO
                Dim mSueldoBruto As Double
                Dias = gPARAMS02.DiasProyecta
                Dias = 30.4166

                ' The period's day count is nomina days plus pending days. It is both the divisor
                ' when scaling up and the multiplier when scaling back.
                Dim mDiasMesDenom As Double = nCONCEPTOS.Item("DNOM").Total + nCONCEPTOS.Item("DPEND").Total
                ' For example, PGR1 1500 over 7 days times 30.4166 gives a monthly gross of about
                ' 6517.8.
                mSueldoBruto = nCONCEPTOS.Item("PGR1").Total / mDiasMesDenom * Dias
                ' The first non-zero capture replaces PGR1 and the monthly gross. This runs
                ' whether or not PGR1 is flagged as captured.
                If nCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                    nCONCEPTOS.Item("PGR1").Total = nCONCEPTOS.Item("PGR1").Cap1
                    mSueldoBruto = nCONCEPTOS.Item("PGR1").Total / mDiasMesDenom * Dias
                ElseIf nCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                    nCONCEPTOS.Item("PGR1").Total = nCONCEPTOS.Item("PGR1").Cap2
                    mSueldoBruto = nCONCEPTOS.Item("PGR1").Total / mDiasMesDenom * Dias
                ElseIf nCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                    nCONCEPTOS.Item("PGR1").Total = nCONCEPTOS.Item("PGR1").Cap3
                    mSueldoBruto = nCONCEPTOS.Item("PGR1").Total / mDiasMesDenom * Dias
                End If
                Dim mTablImpuesto As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSueldoBruto)
                Dim mTablIsubsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSueldoBruto)
                Dim mTablCredito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSueldoBruto)
                Dim LimiteInferior, LimiteInferior2, Excedente, Excedente2, mISPT, mSubsidioAjust As Double
                With mTablImpuesto
                    LimiteInferior = .LimiteInferior
                    CuotaFija = .CuotaFija
                    Excedente = CDbl(.Excedente) / 100
                End With
                mISPT = ((mSueldoBruto - LimiteInferior) * Excedente) + CuotaFija
                ' The monthly tax is scaled back to the period. For example, 600 / 30.4166 × 7
                ' gives about 138.08.
                nCONCEPTOS.Item("IMP1").Total = mISPT / Dias * mDiasMesDenom
                If nCONCEPTOS.Item("IMP1").Capturado Then
                    If nCONCEPTOS.Item("IMP1").Cap1 <> 0 Then
                        nCONCEPTOS.Item("IMP1").Total = nCONCEPTOS.Item("IMP1").Cap1
                    ElseIf nCONCEPTOS.Item("IMP1").Cap2 <> 0 Then
                        nCONCEPTOS.Item("IMP1").Total = nCONCEPTOS.Item("IMP1").Cap2
                    ElseIf nCONCEPTOS.Item("IMP1").Cap3 <> 0 Then
                        nCONCEPTOS.Item("IMP1").Total = nCONCEPTOS.Item("IMP1").Cap3
                    End If
                End If
                With mTablIsubsidio
                    LimiteInferior2 = .LimiteInferior
                    CuotaFija = .CuotaFija
                    Excedente2 = .Excedente / 100
                End With
                ' The subsidy applies both the 113 excess rate and the 114 rate to the excess over
                ' the 114 lower limit, adds the 114 fee, and scales the result by the global
                ' subsidy factor.
                mSubsidioAjust = ((mSueldoBruto - LimiteInferior2) * Excedente * Excedente2 + CuotaFija) * gPARAMS02.FactorSubcidio
                nCONCEPTOS.Item("SUBS").Total = mSubsidioAjust / Dias * mDiasMesDenom
                ' SUBN holds the unadjusted subsidy minus the adjusted part, scaled to the period.
                ' With a factor of 1 it is zero.
                nCONCEPTOS.Item("SUBN").Total = ((mSueldoBruto - LimiteInferior2) * Excedente * Excedente2 + CuotaFija - mSubsidioAjust) / Dias * mDiasMesDenom
                With mTablCredito
                    CuotaFija = .CuotaFija
                End With
                ' The credit is the table 115 fee prorated to the period. Non-zero captures
                ' override it without checking Capturado.
                nCONCEPTOS.Item("CRED").Total = CuotaFija / Dias * mDiasMesDenom
                If nCONCEPTOS.Item("CRED").Cap1 <> 0 Then
                    nCONCEPTOS.Item("CRED").Total = nCONCEPTOS.Item("CRED").Cap1

                ElseIf nCONCEPTOS.Item("CRED").Cap2 <> 0 Then
                    nCONCEPTOS.Item("CRED").Total = nCONCEPTOS.Item("CRED").Cap2

                ElseIf nCONCEPTOS.Item("CRED").Cap3 <> 0 Then
                    nCONCEPTOS.Item("CRED").Total = nCONCEPTOS.Item("CRED").Cap3

                End If

                ' Net tax is IMP1 minus subsidy and credit. A zero or negative net goes to 51A and
                ' 51 is zeroed.
                Dim mISR_neto = nCONCEPTOS.Item("IMP1").Total - (nCONCEPTOS.Item("SUBS").Total + nCONCEPTOS.Item("CRED").Total)
                If mISR_neto > 0 Then
                    nCONCEPTOS.Item("51").Total = mISR_neto
                    nCONCEPTOS.Item("51A").Total = 0
                Else
                    nCONCEPTOS.Item("51").Total = 0
                    nCONCEPTOS.Item("51A").Total = mISR_neto
                End If
                ' Unlike the projection method, a captured 51 here does not clear 51A.
                If nCONCEPTOS.Item("51").Capturado Then
                    If nCONCEPTOS.Item("51").Cap1 <> 0 Then
                        nCONCEPTOS.Item("51").Total = nCONCEPTOS.Item("51").Cap1

                    ElseIf nCONCEPTOS.Item("51").Cap2 <> 0 Then
                        nCONCEPTOS.Item("51").Total = nCONCEPTOS.Item("51").Cap2

                    ElseIf nCONCEPTOS.Item("51").Cap3 <> 0 Then
                        nCONCEPTOS.Item("51").Total = nCONCEPTOS.Item("51").Cap3

                    End If
                End If
                ' 51A captures apply without a Capturado check, so a leftover non-zero Cap value
                ' always wins.
                If nCONCEPTOS.Item("51A").Cap1 <> 0 Then
                    nCONCEPTOS.Item("51A").Total = nCONCEPTOS.Item("51A").Cap1

                ElseIf nCONCEPTOS.Item("51A").Cap2 <> 0 Then
                    nCONCEPTOS.Item("51A").Total = nCONCEPTOS.Item("51A").Cap2

                ElseIf nCONCEPTOS.Item("51A").Cap3 <> 0 Then
                    nCONCEPTOS.Item("51A").Total = nCONCEPTOS.Item("51A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Withholds tax on the concepts 30, 21 and 29 when each is flagged with Reglamento 86. The
    ''' method uses a marginal rate: the tax on a 30-day salary is compared with the tax after
    ''' adding a 30-day share of the concept, and the rate implied by the difference is applied to
    ''' the concept's whole taxable amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mImpuO As New CLS_IMPUESTOS
        Dim mImpu30 As New CLS_IMPUESTOS
        Dim mImpu21 As New CLS_IMPUESTOS
        Try
            Dim mCONCEPTOS_01 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mISPT, mISRS30, mISRS29, mISRS21, mISRS991, mISRS992 As Double
            mISRS29 = 0
            mISRS30 = 0
            mISRS21 = 0
            mISRS991 = 0
            Dim DiasProyectados As Integer = 30
            ' The baseline monthly income is the daily wage times 30. Its tax in mImpuO is the
            ' reference subtracted for every concept.
            Dim BaseSueldoMensual As Double = mTRABAJADOR.SueldoDiario * DiasProyectados  'sueldo mensualizado
            mImpuO.CalculoReglamento113_(BaseSueldoMensual)
            If mCONCEPTOS_01.Item("30").Reglamento = 86 Then
                ' A captured 51B takes precedence for concept 30. Otherwise a captured 51D is used
                ' only when its Cap3 is 1, and any other Cap3 leaves the amount at zero.
                If mCONCEPTOS_01.Item("51B").Capturado Then
                    mISRS30 = mCONCEPTOS_01.Item("51B").Cap1

                ElseIf mCONCEPTOS_01.Item("51D").Capturado Then
                    If mCONCEPTOS_01.Item("51D").Cap3 = 1 Then
                        'ESPECIAL
                        mISRS30 = mCONCEPTOS_01.Item("51D").Cap1
                    End If
                Else
                    ' Only the taxable part (the total less the EX30 exempt amount) is spread. For
                    ' example, 7300 / 365 × 30 gives 600 added to the base.
                    Dim mBase30 As Double = mCONCEPTOS_01.Item("30").Total - mCONCEPTOS_01.Item("EX30").Total
                    Dim mBaseDiaria As Double = mBase30 / 365 * DiasProyectados
                    Dim mTotalBASEISR As Double = BaseSueldoMensual + mBaseDiaria
                    mImpu30.CalculoReglamento113_(mTotalBASEISR)
                    Dim mImpDiferencia As Double = mImpu30.ISPT - mImpuO.ISPT
                    Dim mTasaImpuesto As Double
                    If mBaseDiaria <> 0 Then
                        ' The extra tax divided by the extra income gives the marginal rate. For
                        ' example, 120 / 600 is 0.2, and 7300 × 0.2 gives 1460.
                        mTasaImpuesto = mImpDiferencia / mBaseDiaria
                        mISRS30 = mBase30 * mTasaImpuesto
                    Else
                        mISRS30 = 0
                    End If
                End If
            Else
                mISRS30 = 0
            End If
            If mCONCEPTOS_01.Item("21").Reglamento = 86 Then
                ' Concept 21 follows the same marginal-rate steps, using EX21 as its exempt part.
                Dim mBase21 As Double = mCONCEPTOS_01.Item("21").Total - mCONCEPTOS_01.Item("EX21").Total
                Dim mBaseDiaria21 As Double = mBase21 / 365 * DiasProyectados
                Dim mTotalBASEISR21 As Double = BaseSueldoMensual + mBaseDiaria21
                mImpu21.CalculoReglamento113_(mTotalBASEISR21)
                Dim mImpDiferencia21 As Double = mImpu21.ISPT - mImpuO.ISPT
                Dim mTasaImpuesto21 As Double
                If mBaseDiaria21 <> 0 Then
                    mTasaImpuesto21 = mImpDiferencia21 / mBaseDiaria21
                    mISRS21 = mBase21 * mTasaImpuesto21
                Else

                    mISRS21 = 0
                End If
            Else

                mISRS21 = 0
            End If
            If mCONCEPTOS_01.Item("29").Reglamento = 86 Then
                ' Concept 29 is spread in full, with no exempt amount subtracted. It reuses
                ' mImpu21, whose earlier difference has already been taken.
                Dim mBase29 As Double = mCONCEPTOS_01.Item("29").Total
                Dim mBaseDiaria29 As Double = mBase29 / 365 * DiasProyectados
                Dim mTotalBASEISR29 As Double = BaseSueldoMensual + mBaseDiaria29
                mImpu21.CalculoReglamento113_(mTotalBASEISR29)
                Dim mImpDiferencia29 As Double = mImpu21.ISPT - mImpuO.ISPT
                Dim mTasaImpuesto29 As Double
                If mBaseDiaria29 <> 0 Then
                    mTasaImpuesto29 = mImpDiferencia29 / mBaseDiaria29
                    mISRS29 = mBase29 * mTasaImpuesto29
                Else
                    mISRS29 = 0
                End If

            Else
                mISRS29 = 0

            End If
            ' A captured 51B keeps its Cap1. Otherwise the three amounts are summed, and a
            ' negative sum is floored at zero.
            If mCONCEPTOS_01.Item("51B").Capturado Then
                mCONCEPTOS_01.Item("51B").Total = mCONCEPTOS_01.Item("51B").Cap1
            Else

                mCONCEPTOS_01.Item("51B").Total = mISRS30 + mISRS21 + mISRS29 + mISRS991
                If mCONCEPTOS_01.Item("51B").Total < 0 Then mCONCEPTOS_01.Item("51B").Total = 0
            End If
            ' Periods flagged IsEspecial but not IsEspecial2 carry no ordinary tax or credit, so
            ' those four totals are zeroed after 51B is set.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                mCONCEPTOS_01.Item("51A").Total = 0
                mCONCEPTOS_01.Item("51").Total = 0
                mCONCEPTOS_01.Item("IMP1").Total = 0
                mCONCEPTOS_01.Item("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_CIS.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51C on PGR3 at the worker's effective monthly rate, unless a captured value is
    ''' given.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mISPT_PORC As New CLS_IMPUESTOS
        Try
            Dim mCONCEPTO51 As CLS_CONCEPTO = mCONCEPTOS.Item("51C")
            ' A captured 51C takes the first non-zero Cap, or is set to zero when all three are
            ' zero.
            If mCONCEPTO51.Capturado Then
                If mCONCEPTO51.Cap1 <> 0 Then
                    mCONCEPTO51.Total = mCONCEPTO51.Cap1

                ElseIf mCONCEPTO51.Cap2 <> 0 Then
                    mCONCEPTO51.Total = mCONCEPTO51.Cap2
                ElseIf mCONCEPTO51.Cap3 <> 0 Then
                    mCONCEPTO51.Total = mCONCEPTO51.Cap3

                Else
                    mCONCEPTO51.Total = 0
                End If

            Else
                ' The month length comes from the period's start date. For example, a January
                ' start gives 31 days.
                Dim mDIAS_MES As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim mSBCALIFICADO As Double = mTRABAJADOR.SueldoDiario * mDIAS_MES
                mISPT_PORC.CalculoReglamento113_(mSBCALIFICADO)
                ' The effective rate is the total tax over the monthly salary. For example, 620 /
                ' 6200 is 0.1, so PGR3 3000 gives 300. A zero daily wage yields NaN rather than an
                ' exception.
                Dim mISPT_PORC_VALOR As Double = mISPT_PORC.ISPT / mSBCALIFICADO
                Dim mPGR2 As Double = mCONCEPTOS.Item("PGR3").Total
                Dim mISPT As Double = mPGR2 * mISPT_PORC_VALOR
                mCONCEPTO51.Total = mISPT

            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51D only when it is captured: Cap1 when Cap3 is zero, and a nominal 0.01 for any other
    ''' Cap3. When 51D is not captured its Total is left untouched.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO51D As CLS_CONCEPTO = mCONCEPTOS.Item("51D")
            If mCONCEPTO51D.Capturado Then
                If mCONCEPTO51D.Cap3 = 0 Then
                    mCONCEPTO51D.Total = mCONCEPTO51D.Cap1
                Else
                    mCONCEPTO51D.Total = 0.01
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overrides 51B with the first non-zero Cap regardless of Capturado. If all three are zero,
    ''' the existing total stays.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_01 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS_01.Item("51B").Cap1 <> 0 Then
                mCONCEPTOS_01.Item("51B").Total = mCONCEPTOS_01.Item("51B").Cap1

            ElseIf mCONCEPTOS_01.Item("51B").Cap2 <> 0 Then
                mCONCEPTOS_01.Item("51B").Total = mCONCEPTOS_01.Item("51B").Cap2

            ElseIf mCONCEPTOS_01.Item("51B").Cap3 <> 0 Then
                mCONCEPTOS_01.Item("51B").Total = mCONCEPTOS_01.Item("51B").Cap3

            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C from a captured Cap1, or zero when Cap1 is zero. Otherwise it draws down the stored
    ''' balances for 51C.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mISR_FAVOR As Double
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1

                Else
                    'Registro capturado sin Impote
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            ElseIf mSALDOS IsNot Nothing Then
                For Each mSALDO As CLS_SALDOS In mSALDOS
                    If mSALDO.ClaveConcepto = "51C" Then
                        ' What stays after this period's discount. For example, balance 500 with
                        ' discount 200 leaves 300.
                        mISR_FAVOR = mSALDO.Saldo - mSALDO.Descuento
                        Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("51C")
                        ' The total grows by the discount when some balance remains, or by the
                        ' whole balance when the discount covers it. For example, balance 150 with
                        ' discount 200 adds 150 and leaves 0.
                        mCONCEPTO.Total += IIf(mISR_FAVOR > 0, mSALDO.Descuento, mSALDO.Saldo)
                        ' With several 51C balance records, the totals accumulate but Saldo keeps
                        ' only the last record's remainder.
                        mCONCEPTOS.Item("51C").Saldo = IIf(mISR_FAVOR > 0, mISR_FAVOR, 0)
                    End If
                Next
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 51E takes the first non-zero Cap value whether or not it is captured. Otherwise it keeps its
    ''' total.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1

                ElseIf .Item("51E").Cap2 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap2

                ElseIf .Item("51E").Cap3 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap3

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51B takes Cap1 only when captured, and its exempt and taxed parts are always reset to zero.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                End If
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The same pattern for 51C: captured Cap1, then the exempt and taxed parts are cleared.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51D follows the same rule. Unlike d_51D_AjusteAnualIspt, Cap3 plays no part here.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51E keeps any non-captured total but always loses its exempt and taxed parts.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51E").Capturado Then
                    .Item("51E").Total = .Item("51E").Cap1
                End If
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Withholds a flat 10 percent of the 01A total as 51G. For example, 5000 gives 500. No capture
    ''' or table is consulted.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim Excedente, CuotaFija, LimiteInferior, Isr, MontoHonorarios As Double
                Dim nCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim nPeriodo As CLS_PERIODO = mPERIODO
                Dim nANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                MontoHonorarios = nCONCEPTOS.Item("01A").Total
                Isr = MontoHonorarios * 0.1
                nCONCEPTOS.Item("51G").Total = Isr

            End With

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51H takes Cap1 only when captured, and its exempt and taxed split is always cleared.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51H").Capturado Then
                    .Item("51H").Total = .Item("51H").Cap1
                End If
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

End Class
