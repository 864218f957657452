' Computes per-worker withholding totals for a payroll period in several variants. Each variant
' reads and writes entries of a concept collection keyed by codes such as "PGR1", "IMP1", "CRED",
' "51" and "51A". The tax variants derive a base from PGR1, sometimes projected or scaled using
' day counts and the month-to-date accumulations of a second collection. They look up bracket
' rows, set IMP1 to the excess over the lower limit times the percentage plus the fixed fee, and
' take CRED from a further fee. IMP1 minus CRED is then split into 51 when positive or 51A when
' negative, and captured values override computed totals. The remaining methods set the adjustment
' concepts 51B, 51C and 51D. No method returns a value, so results travel only through the mutated
' collections. Every method shows caught exceptions in a message box instead of rethrowing.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_VELNOTRO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Simplest variant: IMP1 and CRED come straight from the current PGR1 total through the table
    ''' named by the period, with no day proration or month accumulations.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim lConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPeriodo As CLS_PERIODO = mPERIODO
            Dim mSBC As Double
            mSBC = lConceptos("PGR1").Total
            Dim mIMP1 As Double = 0
            Dim mSubsidio As Double = 0
            ' When PGR1 is zero or negative, IMP1 and CRED become 0, so the net is 0. Neither
            ' branch of the split below runs, and 51 and 51A keep whatever totals they held before
            ' this call.
            If mSBC > 0 Then
                ' The period's table name is trimmed before use, so padded names from storage
                ' still match.
                mIMP1 = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mSBC)
                mSubsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mSBC)
            End If
            lConceptos("IMP1").Total = mIMP1
            lConceptos("CRED").Total = mSubsidio
            ' Example: IMP1 500 and CRED 200 give 51 = 300 and 51A = 0. IMP1 100 and CRED 250 give
            ' 51 = 0 and 51A = -150, so 51A stores the balance as a negative number.
            Dim mImpuesto As Double = lConceptos("IMP1").Total - lConceptos("CRED").Total
            If mImpuesto > 0 Then
                lConceptos("51").Total = mImpuesto : lConceptos("51A").Total = 0
            ElseIf mImpuesto < 0 Then
                lConceptos("51").Total = 0 : lConceptos("51A").Total = mImpuesto
            End If
            ' A captured 51 zeroes 51A and takes the first nonzero of Cap1, Cap2, Cap3. If all
            ' three are 0, the computed 51 total stays.
            If lConceptos("51").Capturado Then
                lConceptos("51A").Total = 0
                If lConceptos("51").Cap1 <> 0 Then
                    lConceptos("51").Total = lConceptos("51").Cap1
                ElseIf lConceptos("51").Cap2 <> 0 Then
                    lConceptos("51").Total = lConceptos("51").Cap2
                ElseIf lConceptos("51").Cap3 <> 0 Then
                    lConceptos("51").Total = lConceptos("51").Cap3
                End If
            End If
            ' This check runs after the one for 51, so when both are captured 51A wins and 51 ends
            ' as 0.
            If lConceptos("51A").Capturado Then
                lConceptos("51").Total = 0
                If lConceptos("51A").Cap1 <> 0 Then
                    lConceptos("51A").Total = lConceptos("51A").Cap1
                ElseIf lConceptos("51A").Cap2 <> 0 Then
                    lConceptos("51A").Total = lConceptos("51A").Cap2
                ElseIf lConceptos("51A").Cap3 <> 0 Then
                    lConceptos("51A").Total = lConceptos("51A").Cap3
                End If
            End If
        Catch ex As Exception
            ' The error is only displayed with the worker's Clave. Totals written before the
            ' failure remain as they are.
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_SegunTabla (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Day-weighted variant: at month end it taxes the accumulated month; otherwise it projects the
    ''' period's income over gPARAMS02.DiasProyecta days and prorates the result back to the days
    ''' worked.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim lConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPeriodo As CLS_PERIODO = mPERIODO
            Dim lAnuales As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim mSBC As Double
            Dim lsumimp1 As Double
            Dim lsumimp2 As Double
            Dim lsumimp3 As Double
            Dim lLimInf As Double
            Dim lCuotaFija As Double
            Dim lPorExced As Double
            Dim lTotExced As Double
            Dim lTotCuotaFija2 As Double

            Dim mValor As Double
            Dim dTrab As DataTable
            Dim lVaca As Double
            Dim lDias As Double
            Dim mImpuesto As Double
            Dim mDias As Double = gPARAMS02.DiasProyecta

            Dim lDNOMC1 As Double
            Dim lDNOMA1 As Double
            Dim lDNOM1 As Double

            ' Current-period days are DVIG + SEPD + DPEND + DVAC + DIASC minus DAUS. lDNOMC1
            ' drives both the projection and the proration below.
            lDNOMC1 = lConceptos("DVIG").Total + lConceptos("SEPD").Total + lConceptos("DPEND").Total + lConceptos("DVAC").Total + lConceptos("DIASC").Total
            lDNOMC1 = lDNOMC1 - lConceptos("DAUS").Total
            lDNOMA1 = lAnuales("DVIG").AcumuladoMensual + lAnuales("SEPD").AcumuladoMensual + lAnuales("DPEND").AcumuladoMensual + lAnuales("DVAC").AcumuladoMensual + lAnuales("DIASC").AcumuladoMensual
            lDNOMA1 = lDNOMA1 - lAnuales("DAUS").AcumuladoMensual
            lDNOM1 = lDNOMC1 + lDNOMA1

            ' Only a positive PGR1 total computes tax. Otherwise IMP1, SUBS and CRED are all set
            ' to 0.
            If lConceptos("PGR1").Total > 0 Then
                'calcularImpuestos
                If lPeriodo.IsMesFin Then
                    ' IIf evaluates both arguments, but Double division by zero yields infinity or
                    ' NaN instead of throwing, and the guard discards that value. Example, not
                    ' month end: PGR1_anterior 3000, current PGR1 3500, 15 days, DiasProyecta 30
                    ' gives (6500 / 15) * 30 = 13000.
                    mSBC = IIf(lDNOMC1 > 0, lAnuales("PGR1").AcumuladoMensual + lConceptos("PGR1").Total, 0)
                Else
                    mSBC = IIf(lDNOMC1 > 0, (mT.PGR1_anterior + lConceptos("PGR1").Total) / lDNOMC1 * mDias, 0)
                End If
                ' The first nonzero of Cap1, Cap2, Cap3 replaces both the stored PGR1 and the
                ' base, with no projection. This is checked whether or not PGR1 is flagged
                ' Capturado.
                If lConceptos("PGR1").Cap1 <> 0 Then
                    lConceptos("PGR1").Total = lConceptos("PGR1").Cap1
                    mSBC = lConceptos("PGR1").Total
                ElseIf lConceptos("PGR1").Cap2 <> 0 Then
                    lConceptos("PGR1").Total = lConceptos("PGR1").Cap2
                    mSBC = lConceptos("PGR1").Total
                ElseIf lConceptos("PGR1").Cap3 <> 0 Then
                    lConceptos("PGR1").Total = lConceptos("PGR1").Cap3
                    mSBC = lConceptos("PGR1").Total
                End If
                ' Every lookup uses the same base. mTI1 supplies the bracket for IMP1 and mTI3 the
                ' fixed fee for CRED.
                Dim mTI1 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSBC)
                Dim mTI2 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSBC)
                Dim mTI3 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSBC)
                lLimInf = mTI1.LimiteInferior
                lsumimp2 = mTI1.CuotaFija
                lPorExced = mTI1.Excedente / 100
                ' Example: base 13000, lower limit 10000, Excedente 20 gives 3000 * 0.20 = 600,
                ' plus a fixed fee of 1000, so the tax is 1600.
                lTotExced = (mSBC - lLimInf) * lPorExced
                mImpuesto = lTotExced + lsumimp2
                ' At month end, the IMP1 already accumulated this month is subtracted, so this
                ' period carries the remainder. Otherwise the projected tax is prorated to the
                ' days worked, e.g. 1600 / 30 * 15 = 800.
                If lPeriodo.IsMesFin Then
                    mImpuesto = mImpuesto - lAnuales("IMP1").AcumuladoMensual
                Else
                    mImpuesto = mImpuesto / mDias * lDNOMC1
                End If
                lConceptos("IMP1").Total = mImpuesto
                ' A captured IMP1 takes Cap1 even when Cap1 is 0. Cap2 and Cap3 are not consulted
                ' here.
                If lConceptos("IMP1").Capturado Then
                    lConceptos("IMP1").Total = lConceptos("IMP1").Cap1
                End If
                lConceptos("SUBS").Total = 0

                ' At month end, the accumulated CRED is subtracted and the remainder is scaled by
                ' current days over the period's Dias. Otherwise the fee is prorated over the
                ' projection days like IMP1.
                lTotCuotaFija2 = mTI3.CuotaFija
                If lPeriodo.IsMesFin Then
                    lTotCuotaFija2 = lTotCuotaFija2 - lAnuales("CRED").AcumuladoMensual
                    lTotCuotaFija2 = lTotCuotaFija2 / lPeriodo.Dias * lDNOMC1
                Else
                    lTotCuotaFija2 = lTotCuotaFija2 / mDias * lDNOMC1
                End If
                lConceptos("CRED").Total = lTotCuotaFija2
                If lConceptos("CRED").Capturado Then
                    lConceptos("CRED").Total = lConceptos("CRED").Cap1
                End If

            Else
                lConceptos("IMP1").Total = 0
                lConceptos("SUBS").Total = 0
                lConceptos("CRED").Total = 0
            End If
            ' A net of exactly 0 matches neither branch, leaving 51 and 51A unchanged.
            lsumimp3 = lConceptos("IMP1").Total - lConceptos("CRED").Total
            'calculo de impuesto a cargo y a favor
            If lsumimp3 > 0 Then
                lConceptos("51").Total = lsumimp3 : lConceptos("51A").Total = 0
            ElseIf lsumimp3 < 0 Then
                lConceptos("51").Total = 0 : lConceptos("51A").Total = lsumimp3
            End If

            'end
            'added 28/10/07
            If lConceptos("51").Capturado Then
                lConceptos("51").Total = lConceptos("51").Cap1
                lConceptos("51A").Total = 0
            End If
            If lConceptos("51A").Capturado Then
                lConceptos("51").Total = 0
                lConceptos("51A").Total = lConceptos("51A").Cap1
            End If
            'end added
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51_ISR_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projection variant: the current PGR1 is assumed to repeat for each remaining period of the
    ''' month. The tax on that projected month, less what was already withheld, is spread evenly
    ''' over the remaining periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim lConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPeriodo As CLS_PERIODO = mPERIODO
            Dim lAnuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mSBC As Double
            Dim lsumimp2 As Double
            Dim lsumimp3 As Double
            Dim lLimInf As Double
            Dim lPorExced As Double
            Dim lTotExced As Double
            Dim lTotCuotaFija2 As Double

            Dim lPeriodosRestantes As Integer
            ' Example: SecuenciasMes 4 and SecuenciaActual 2 give 3 remaining periods, counting
            ' the current one. The clamp to 1 keeps the divisions below finite and the multiplier
            ' positive.
            lPeriodosRestantes = lPeriodo.SecuenciasMes - lPeriodo.SecuenciaActual + 1
            If lPeriodosRestantes <= 0 Then lPeriodosRestantes = 1
            ' A captured PGR1 uses Cap1 as the full monthly base, with no projection or
            ' accumulation added.
            If lConceptos("PGR1").Capturado Then
                lConceptos("PGR1").Total = lConceptos("PGR1").Cap1
                mSBC = lConceptos("PGR1").Total
            Else
                ' Example: current PGR1 2000, 3 remaining periods and 2000 accumulated give a base
                ' of 8000.
                mSBC = lConceptos("PGR1").Total * lPeriodosRestantes + lAnuales("PGR1").AcumuladoMensual
            End If

            ' This test reads PGR1 after any capture override, so a captured Cap1 of 0 zeroes the
            ' tax concepts.
            If lConceptos("PGR1").Total > 0 Then
                Dim mTI1 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSBC)
                Dim mTI2 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSBC)
                Dim mTI3 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSBC)
                'calcularImpuestos
                If lConceptos("IMP1").Capturado Then
                    lConceptos("IMP1").Total = lConceptos("IMP1").Cap1
                Else
                    lLimInf = mTI1.LimiteInferior
                    lsumimp2 = mTI1.CuotaFija
                    lPorExced = mTI1.Excedente / 100
                    lTotExced = (mSBC - lLimInf) * lPorExced
                    lsumimp2 = lTotExced + lsumimp2
                    ' Monthly tax on the projected base minus IMP1 already accumulated this month.
                    ' Example: tax 900 and accumulated 300 leave 600, which is divided by 3
                    ' periods below, giving 200.
                    lConceptos("IMP1").Total = (lsumimp2 - lAnuales("IMP1").AcumuladoMensual)
                End If

                'end calcular impuestos
                'calcular subsidio
                If lConceptos("CRED").Capturado Then
                    lConceptos("CRED").Total = lConceptos("CRED").Cap1
                Else
                    lTotCuotaFija2 = mTI3.CuotaFija
                    lConceptos("CRED").Total = (lTotCuotaFija2 - lAnuales("CRED").AcumuladoMensual)
                End If
                ' The division also applies to captured IMP1 and CRED, so a captured Cap1 is
                ' spread over the remaining periods as well.
                lConceptos("IMP1").Total = lConceptos("IMP1").Total / lPeriodosRestantes
                lConceptos("CRED").Total = lConceptos("CRED").Total / lPeriodosRestantes

            Else
                lConceptos("IMP1").Total = 0
                lConceptos("CRED").Total = 0
                lConceptos("SUBS").Total = 0
            End If
            lsumimp3 = lConceptos("IMP1").Total - lConceptos("CRED").Total
            'calculo de impuesto a cargo y a favor
            If lsumimp3 > 0 Then
                lConceptos("51").Total = lsumimp3 : lConceptos("51A").Total = 0
            ElseIf lsumimp3 < 0 Then
                lConceptos("51").Total = 0 : lConceptos("51A").Total = lsumimp3
            End If

            'end
            'added 28/10/07
            If lConceptos("51").Capturado Then
                If lConceptos("51").Cap1 <> 0 Then
                    lConceptos("51").Total = lConceptos("51").Cap1
                ElseIf lConceptos("51").Cap2 <> 0 Then
                    lConceptos("51").Total = lConceptos("51").Cap2
                ElseIf lConceptos("51").Cap3 <> 0 Then
                    lConceptos("51").Total = lConceptos("51").Cap3
                End If
                lConceptos("51A").Total = 0
            End If
            If lConceptos("51A").Capturado Then
                If lConceptos("51A").Cap1 <> 0 Then
                    lConceptos("51A").Total = lConceptos("51A").Cap1
                ElseIf lConceptos("51A").Cap2 <> 0 Then
                    lConceptos("51A").Total = lConceptos("51A").Cap2
                ElseIf lConceptos("51A").Cap3 <> 0 Then
                    lConceptos("51A").Total = lConceptos("51A").Cap3
                End If
                lConceptos("51").Total = 0
            End If
            'end added
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_Proyecta (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Projection variant that estimates the rest of the month from the worker's SueldoDiario. It
    ''' prorates tax and credit by days worked, with separate SEMANAL and QUINCENAL rules, and
    ''' rescales a month-end 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim lConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPeriodo As CLS_PERIODO = mPERIODO
            Dim lAnuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mSBC As Double
            Dim lsumimp2 As Double
            Dim lsumimp3 As Double
            Dim lLimInf As Double
            Dim lPorExced As Double
            Dim lTotExced As Double
            Dim lTotCuotaFija2 As Double
            Dim mPeriodosRestantes As Double
            Dim mDiasProyectados As Double
            Dim mProyectadosDN As Double
            Dim mAcumuladoDN As Integer
            Dim lDNOMC1 As Double
            Dim mDiasMensuales As Integer

            mPeriodosRestantes = lPeriodo.SecuenciasMes - lPeriodo.SecuenciaActual + 1
            If mPeriodosRestantes <= 0 Then mPeriodosRestantes = 1
            ' Any category other than SEMANAL counts 15 days per period.
            mDiasMensuales = IIf(lPeriodo.Categoria = "SEMANAL", 7, 15)
            ' Example, SEMANAL with 4 sequences at sequence 2: 3 remaining periods give 21 days.
            ' mDiasProyectados drops the current period, leaving 14, while mProyectadosDN keeps 21
            ' as the proration divisor. Both are 0 at month end.
            mDiasProyectados = IIf(lPeriodo.IsMesFin, 0, mPeriodosRestantes * mDiasMensuales)
            If mDiasProyectados > 0 Then mDiasProyectados -= mDiasMensuales
            mProyectadosDN = IIf(lPeriodo.IsMesFin, 0, mPeriodosRestantes * mDiasMensuales)
            ' From here on mDiasMensuales holds the month's days, e.g. 4 * 7 = 28. Only the
            ' month-end 51A rescaling reads it.
            mDiasMensuales = lPeriodo.SecuenciasMes * mDiasMensuales
            lDNOMC1 = lConceptos("DVIG").Total + lConceptos("SEPD").Total + lConceptos("DVAC").Total
            ' mAcumuladoDN is an Integer, so fractional day sums are rounded on assignment. It
            ' feeds only the zero-day tests below.
            mAcumuladoDN = lDNOMC1 + lAnuales("DVIG").AcumuladoMensual + lAnuales("SEPD").AcumuladoMensual + lAnuales("DVAC").AcumuladoMensual
            If lConceptos("PGR1").Capturado Then
                lConceptos("PGR1").Total = lConceptos("PGR1").Cap1
                mSBC = lConceptos("PGR1").Total
            Else
                ' Example: current PGR1 1750, accumulated 1750 and SueldoDiario 250 over 14
                ' projected days give 1750 + 1750 + 3500 = 7000.
                mSBC = lConceptos("PGR1").Total + lAnuales("PGR1").AcumuladoMensual + mT.SueldoDiario * mDiasProyectados
            End If
            If lConceptos("PGR1").Total > 0 Then
                Dim mTI1 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSBC)
                Dim mTI2 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSBC)
                Dim mTI3 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSBC)
                'calcularImpuestos
                If lConceptos("IMP1").Capturado Then
                    lConceptos("IMP1").Total = lConceptos("IMP1").Cap1
                Else
                    lLimInf = mTI1.LimiteInferior
                    lsumimp2 = mTI1.CuotaFija : lPorExced = mTI1.Excedente / 100
                    lTotExced = (mSBC - lLimInf) * lPorExced
                    lsumimp2 = lTotExced + lsumimp2
                    ' IMP1 is written only for the SEMANAL and QUINCENAL categories. For any other
                    ' category it keeps its prior total. A zero day total forces IMP1 to 0.
                    If lPeriodo.Categoria = "SEMANAL" Then
                        If lPeriodo.IsMesFin Then
                            If (mAcumuladoDN + lDNOMC1) = 0 Then lConceptos("IMP1").Total = 0 Else lConceptos("IMP1").Total = (lsumimp2 - lAnuales("IMP1").AcumuladoMensual)
                        Else
                            ' SEMANAL mid-month example: tax 700 less 100 accumulated, over 21
                            ' projected days, times 7 current days, gives 600 / 21 * 7 = 200.
                            If (mAcumuladoDN + lDNOMC1) = 0 Then lConceptos("IMP1").Total = 0 Else lConceptos("IMP1").Total = (lsumimp2 - lAnuales("IMP1").AcumuladoMensual) / mProyectadosDN * lDNOMC1
                        End If
                    End If
                    If lPeriodo.Categoria = "QUINCENAL" Then
                        If lPeriodo.IsMesFin Then
                            If (mAcumuladoDN + lDNOMC1) = 0 Then lConceptos("IMP1").Total = 0 Else lConceptos("IMP1").Total = (lsumimp2 - lAnuales("IMP1").AcumuladoMensual)
                        Else
                            ' Unlike SEMANAL, the QUINCENAL mid-month formula prorates the full
                            ' tax without subtracting the IMP1 accumulated this month.
                            If (mAcumuladoDN + lDNOMC1) = 0 Then lConceptos("IMP1").Total = 0 Else lConceptos("IMP1").Total = lsumimp2 / mProyectadosDN * lDNOMC1
                        End If
                    End If
                End If
                'end calcular impuestos
                'calcular subsidio
                If lConceptos("CRED").Capturado Then
                    lConceptos("CRED").Total = lConceptos("CRED").Cap1
                Else
                    lTotCuotaFija2 = mTI3.CuotaFija
                    ' When the credit table gives no positive fee, CRED becomes the negative of
                    ' any positive accumulated CRED. The net below then grows by that amount.
                    If lTotCuotaFija2 > 0 Then
                        If lPeriodo.Categoria = "SEMANAL" Then
                            If lPeriodo.IsMesFin Then
                                If (mAcumuladoDN + lDNOMC1) = 0 Then lConceptos("CRED").Total = 0 Else lConceptos("CRED").Total = (lTotCuotaFija2 - lAnuales("CRED").AcumuladoMensual)
                            Else
                                If (mAcumuladoDN + lDNOMC1) = 0 Then lConceptos("CRED").Total = 0 Else lConceptos("CRED").Total = (lTotCuotaFija2 - lAnuales("CRED").AcumuladoMensual) / mProyectadosDN * lDNOMC1
                            End If
                        End If
                        If lPeriodo.Categoria = "QUINCENAL" Then
                            If lPeriodo.IsMesFin Then
                                If (mAcumuladoDN + lDNOMC1) = 0 Then lConceptos("CRED").Total = 0 Else lConceptos("CRED").Total = (lTotCuotaFija2 - lAnuales("CRED").AcumuladoMensual)
                            Else
                                If (mAcumuladoDN + lDNOMC1) = 0 Then lConceptos("CRED").Total = 0 Else lConceptos("CRED").Total = lTotCuotaFija2 / mProyectadosDN * lDNOMC1
                            End If
                        End If
                    Else
                        lConceptos("CRED").Total = 0
                        If lAnuales("CRED").AcumuladoMensual > 0 Then lConceptos("CRED").Total = (lAnuales("CRED").AcumuladoMensual * -1)
                    End If
                End If
                'end calcular subsidio
            Else
                lConceptos("IMP1").Total = 0
                lConceptos("CRED").Total = 0
            End If
            ' A net of exactly 0 leaves 51 and 51A as they were.
            lsumimp3 = lConceptos("IMP1").Total - lConceptos("CRED").Total
            'calculo de impuesto a cargo y a favor
            If lsumimp3 > 0 Then
                lConceptos("51").Total = lsumimp3 : lConceptos("51A").Total = 0
            ElseIf lsumimp3 < 0 Then
                lConceptos("51").Total = 0 : lConceptos("51A").Total = lsumimp3
            End If


            ' Mid-month, any nonzero 51A is cancelled. Both 51 and 51A are zeroed, and CRED is set
            ' equal to IMP1 so the recorded net is 0.
            If Not lPeriodo.IsMesFin And lConceptos("51A").Total <> 0 Then
                lConceptos("51").Total = 0
                lConceptos("51A").Total = 0
                lConceptos("CRED").Total = lConceptos("IMP1").Total
            End If
            ' Example at month end: 51A -120, 28 month days, 14 accumulated DVIG + SEPD days plus
            ' 7 current gives -120 / 28 * 21 = -90.
            If lPeriodo.IsMesFin And lConceptos("51A").Total < 0 Then
                lConceptos("51A").Total = lConceptos("51A").Total / mDiasMensuales * (lAnuales("DVIG").AcumuladoMensual + lAnuales("SEPD").AcumuladoMensual + lDNOMC1)
            End If

            'end
            'added 28/10/07
            If lConceptos("51").Capturado Then
                If lConceptos("51").Cap1 <> 0 Then
                    lConceptos("51").Total = lConceptos("51").Cap1
                ElseIf lConceptos("51").Cap2 <> 0 Then
                    lConceptos("51").Total = lConceptos("51").Cap2
                ElseIf lConceptos("51").Cap3 <> 0 Then
                    lConceptos("51").Total = lConceptos("51").Cap3
                End If
                lConceptos("51A").Total = 0
            End If
            If lConceptos("51A").Capturado Then
                If lConceptos("51A").Cap1 <> 0 Then
                    lConceptos("51A").Total = lConceptos("51A").Cap1
                ElseIf lConceptos("51A").Cap2 <> 0 Then
                    lConceptos("51A").Total = lConceptos("51A").Cap2
                ElseIf lConceptos("51A").Cap3 <> 0 Then
                    lConceptos("51A").Total = lConceptos("51A").Cap3
                End If
                lConceptos("51").Total = 0
            End If
            'end added
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Variant that scales the current PGR1 to a fixed-length month by days paid, and prorates the
    ''' monthly amounts back. Besides IMP1 and CRED, it sets SUBS and SUBN.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim lConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPeriodo As CLS_PERIODO = mPERIODO
            Dim mSBC As Double
            Dim lsumimp1 As Double
            Dim lsumimp2 As Double
            Dim lsumimp3 As Double
            Dim lLimInf As Double
            Dim lCuotaFija As Double
            Dim lPorExced As Double
            Dim lTotExced As Double
            Dim lTotCuotaFija2 As Double
            Dim lTotCuotaFija3 As Double
            Dim mValor As Double
            Dim dTrab As DataTable
            Dim mDias As Double = gPARAMS02.DiasProyecta
            ' The constant assigned here is the divisor used throughout, replacing the
            ' DiasProyecta value read on the previous line.
            mDias = 30.4166
            Dim lDNOMC1 As Double
            ' Days paid are DNOM + DPEND. When they are 0, the base is 0 and every prorated amount
            ' below becomes 0.
            lDNOMC1 = lConceptos("DNOM").Total + lConceptos("DPEND").Total

            ' The first nonzero capture overrides PGR1 whether or not it is flagged Capturado.
            If lConceptos("PGR1").Cap1 <> 0 Then
                lConceptos("PGR1").Total = lConceptos("PGR1").Cap1
            ElseIf lConceptos("PGR1").Cap2 <> 0 Then
                lConceptos("PGR1").Total = lConceptos("PGR1").Cap2
            ElseIf lConceptos("PGR1").Cap3 <> 0 Then
                lConceptos("PGR1").Total = lConceptos("PGR1").Cap3
            End If
            ' Example: PGR1 3000 over 15 days gives 200 * 30.4166 = 6083.32 as the base.
            mSBC = IIf(lDNOMC1 <> 0, (lConceptos("PGR1").Total / lDNOMC1) * mDias, 0)

            Dim mTI1 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSBC)
            Dim mTI2 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSBC)
            Dim mTI3 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSBC)

            'calcularImpuestos

            lLimInf = mTI1.LimiteInferior
            lsumimp2 = mTI1.CuotaFija
            lPorExced = mTI1.Excedente / 100

            lTotExced = (mSBC - lLimInf) * lPorExced
            lsumimp1 = lTotExced + lsumimp2

            ' The monthly tax is prorated to days paid. For example, a monthly tax of 608.33 over
            ' 15 days gives 300.
            lConceptos("IMP1").Total = ((lsumimp1 / mDias) * lDNOMC1)

            If lConceptos("IMP1").Capturado Then
                If lConceptos("IMP1").Cap1 <> 0 Then
                    lConceptos("IMP1").Total = lConceptos("IMP1").Cap1
                ElseIf lConceptos("IMP1").Cap2 <> 0 Then
                    lConceptos("IMP1").Total = lConceptos("IMP1").Cap2
                ElseIf lConceptos("IMP1").Cap3 <> 0 Then
                    lConceptos("IMP1").Total = lConceptos("IMP1").Cap3
                End If
            End If

            'end calcular impuestos

            'calcular subsidio
            Dim lLimI As Double
            Dim lPor As Double
            lLimI = mTI2.LimiteInferior
            lTotCuotaFija2 = mTI2.CuotaFija
            lPor = mTI2.Excedente / 100
            Dim lSubsidio As Double
            ' The subsidy uses mTI2's lower limit, fee and percentage, together with the mTI1
            ' percentage still in lPorExced, scaled by gPARAMS02.FactorSubcidio. SUBN gets the
            ' unscaled remainder. With factor 0.8 and a full amount of 100 per month, SUBS takes
            ' 80 and SUBN 20, both before proration.
            lSubsidio = ((((mSBC - lLimI) * lPorExced * lPor) + lTotCuotaFija2) * gPARAMS02.FactorSubcidio)
            lConceptos("SUBS").Total = (lSubsidio / mDias) * lDNOMC1
            lConceptos("SUBN").Total = (((((mSBC - lLimI) * lPorExced * lPor) + lTotCuotaFija2) - lSubsidio) / mDias) * lDNOMC1

            lTotCuotaFija3 = mTI3.CuotaFija
            ' CRED is prorated like IMP1, and a nonzero capture overrides it whether or not it is
            ' flagged Capturado.
            lConceptos("CRED").Total = (lTotCuotaFija3 / mDias) * lDNOMC1
            If lConceptos("CRED").Cap1 <> 0 Then
                lConceptos("CRED").Total = lConceptos("CRED").Cap1
            ElseIf lConceptos("CRED").Cap2 <> 0 Then
                lConceptos("CRED").Total = lConceptos("CRED").Cap2
            ElseIf lConceptos("CRED").Cap3 <> 0 Then
                lConceptos("CRED").Total = lConceptos("CRED").Cap3
            End If
            'end calcular subsidio

            lsumimp3 = lConceptos("IMP1").Total - (lConceptos("SUBS").Total + lConceptos("CRED").Total)
            'calculo de impuesto a cargo y a favor
            If lsumimp3 > 0 Then
                lConceptos("51").Total = lsumimp3 : lConceptos("51A").Total = 0
            Else
                lConceptos("51").Total = 0 : lConceptos("51A").Total = lsumimp3
            End If
            'end
            'added 28/10/07
            If lConceptos("51").Capturado Then
                If lConceptos("51").Cap1 <> 0 Then
                    lConceptos("51").Total = lConceptos("51").Cap1
                ElseIf lConceptos("51").Cap2 <> 0 Then
                    lConceptos("51").Total = lConceptos("51").Cap2
                ElseIf lConceptos("51").Cap3 <> 0 Then
                    lConceptos("51").Total = lConceptos("51").Cap3
                End If
            End If
            ' The 51A override ignores the Capturado flag, and neither override zeroes the other
            ' concept, so 51 and 51A can both end nonzero.
            If lConceptos("51A").Cap1 <> 0 Then
                lConceptos("51A").Total = lConceptos("51A").Cap1
            ElseIf lConceptos("51A").Cap2 <> 0 Then
                lConceptos("51A").Total = lConceptos("51A").Cap2
            ElseIf lConceptos("51A").Cap3 <> 0 Then
                lConceptos("51A").Total = lConceptos("51A").Cap3
            End If
            'end added
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_SA_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the 51B adjustment for concepts 30, 21 and 29 when each is flagged Reglamento 86.
    ''' It applies the marginal tax rate caused by adding a 30-day share of the concept to a 30-day
    ''' salary base.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Regla  86
        Dim cT86 As New CLS_IMPUESTOS
        Dim cT87 As New CLS_IMPUESTOS
        Dim cT88 As New CLS_IMPUESTOS
        Try
            Dim lConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mDias As Integer = 30
            ' cT86 holds the ISPT on salary alone, the reference that each concept's tax is
            ' compared against.
            Dim lImponibleA As Double = mTRABAJADOR.SueldoDiario * mDias
            cT86.CalculoReglamento113_(lImponibleA)


            Dim lx86A As Double
            Dim lx86B As Double
            Dim lx87A As Double
            Dim lx87B As Double
            Dim lx87C As Double
            Dim lx88C As Double
            Dim lTL As Double
            Dim lTfaco As Double
            Dim lTotAjuste86 As Double
            Dim lTotAjuste87 As Double
            Dim lTotAjuste88 As Double
            ' For concept 30, a captured 51B takes Cap1 first. Next, a captured 51D with Cap3 = 1
            ' supplies its Cap1. Only otherwise is the adjustment computed.
            If lConceptos("30").Reglamento = 86 Then
                If lConceptos("51B").Capturado Then
                    lTotAjuste86 = lConceptos("51B").Cap1
                ElseIf lConceptos("51D").Capturado Then
                    If lConceptos("51D").Cap3 = 1 Then
                        lTotAjuste86 = lConceptos("51D").Cap1
                    End If
                Else
                    ' Example: concept 30 total 7300 with no EX30 gives 7300 / 365 * 30 = 600.
                    ' With a base of 9000, the tax on 9600 minus the tax on 9000 is, say, 120. The
                    ' rate is then 120 / 600 = 0.2 and the adjustment 7300 * 0.2 = 1460.
                    lx86A = lConceptos("30").Total - lConceptos("EX30").Total
                    lx86B = (lx86A / 365) * mDias
                    lx87C = lImponibleA + lx86B
                    cT87.CalculoReglamento113_(lx87C)

                    lTfaco = cT87.ISPT - cT86.ISPT
                    ' When the 30-day share is 0, the rate cannot be formed, so the adjustment is
                    ' 0.
                    If lx86B <> 0 Then
                        lTL = lTfaco / lx86B
                        lTotAjuste86 = lx86A * lTL
                    Else
                        lTotAjuste86 = 0
                    End If
                End If
            Else
                lTotAjuste86 = 0
            End If
            ' Same computation for concept 21 with EX21 as its exempt part.
            If lConceptos("21").Reglamento = 86 Then
                lx87A = lConceptos("21").Total - lConceptos("EX21").Total
                lx87B = (lx87A / 365) * mDias
                lx88C = lImponibleA + lx87B
                cT88.CalculoReglamento113_(lx88C)

                lTfaco = cT88.ISPT - cT86.ISPT
                If lx87B <> 0 Then
                    lTL = lTfaco / lx87B
                    lTotAjuste87 = lx87A * lTL
                Else
                    lTotAjuste87 = 0
                End If
            Else
                lTotAjuste87 = 0
            End If
            ' Concept 29 has no exempt amount subtracted. It reuses cT88 and the lx87 variables,
            ' which is possible because the concept 21 result is already stored in lTotAjuste87.
            If lConceptos("29").Reglamento = 86 Then
                lx87A = lConceptos("29").Total
                lx87B = (lx87A / 365) * mDias
                lx88C = lImponibleA + lx87B
                cT88.CalculoReglamento113_(lx88C)

                lTfaco = cT88.ISPT - cT86.ISPT
                If lx87B <> 0 Then
                    lTL = lTfaco / lx87B
                    lTotAjuste88 = lx87A * lTL
                Else
                    lTotAjuste88 = 0
                End If
            Else
                lTotAjuste88 = 0
            End If
            If lConceptos("51B").Capturado Then
                lConceptos("51B").Total = lConceptos("51B").Cap1
            Else
                ' Negative sums are clamped to 0, so 51B never stores a negative computed
                ' adjustment.
                lConceptos("51B").Total = lTotAjuste86 + lTotAjuste87 + lTotAjuste88
                If lConceptos("51B").Total < 0 Then lConceptos("51B").Total = 0
            End If

            ' These zeros overwrite whatever a tax variant computed, so they take effect only if
            ' this method runs after it.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then 'SI ES LIQUIDACION NORMAL AUTOMATICO
                lConceptos("51A").Total = 0  'Pago a Favor
                lConceptos("51").Total = 0   'Pago a Cargo
                lConceptos("IMP1").Total = 0 'Impuesto
                lConceptos("CRED").Total = 0 'Credito al Salario
            End If

        Catch ex As Exception
            ' Unlike the tax variants, this message does not include the worker's Clave.
            System.Windows.Forms.MessageBox.Show("d__REGLAMENTO_86_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 51C from its first nonzero capture, or to 0 when captured with all caps 0. Otherwise it
    ''' applies the effective tax rate of a calendar-month salary to the PGR3 total.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim Porcent As Double = 0
        Dim mT1 As New CLS_IMPUESTOS
        Try
            Dim mConcepto = mCONCEPTOS("51C")
            Dim lDias As Integer
            Dim lBimp As Double
            Dim lPgr3 As Double
            Dim Total As Double

            If mConcepto.Capturado Then
                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf mConcepto.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mConcepto.Cap3 <> 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            Else


                ' The day count of the month containing FechaInicial, e.g. 29 for a leap-year
                ' February.
                lDias = Date.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))

                lBimp = mTRABAJADOR.SueldoDiario * lDias

                mT1.CalculoReglamento113_(lBimp)


                ' Example: SueldoDiario 300 over 30 days gives 9000. An ISPT of 900 makes the rate
                ' 0.10, so a PGR3 of 2000 gives 51C = 200.
                Porcent = mT1.ISPT / lBimp
                lPgr3 = mCONCEPTOS("PGR3").Total
                Total = lPgr3 * Porcent
                mConcepto.Total = Total
            End If


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51xx_REGLAMENTO_79_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 51D only when it is captured: Cap1 when Cap3 is 0, otherwise 0.01. When 51D is not
    ''' captured its total stays untouched. Cap3 = 1 is also what makes d_51x_REGLAMENTO_86_ take
    ''' the 51D Cap1 as the concept 30 adjustment.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mConcepto = mCONCEPTOS("51D")
            If mConcepto.Capturado Then
                If mConcepto.Cap3 = 0 Then mConcepto.Total = mConcepto.Cap1 Else mConcepto.Total = 0.01
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the first nonzero of Cap1, Cap2, Cap3 into 51B without checking Capturado. When all
    ''' three are 0, the existing total stays.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Not lConceptos("51B").Cap1 = 0 Then
                lConceptos("51B").Total = lConceptos("51B").Cap1
            ElseIf Not lConceptos("51B").Cap2 = 0 Then
                lConceptos("51B").Total = lConceptos("51B").Cap2
            ElseIf Not lConceptos("51B").Cap3 = 0 Then
                lConceptos("51B").Total = lConceptos("51B").Cap3
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51B_AJUSTE_ISPT_() : " + ex.Message)
        End Try
    End Function

End Class
