' Computes a worker's per-period tax withholding concepts (51, 51A, 51B, 51C, 51D, 51E and their
' inputs IMP1, CRED, SUBS, SUBN) by reading concept totals, monthly accumulations and balances,
' and writing results back into the Total, Saldo, Exento and Gravado fields of the shared concept
' collection. Tax amounts come from the CLS_TABLAS_IMPUESTOS and CLS_IMPUESTOS table lookups,
' using a lower limit, a fixed fee and a percentage applied to the excess. After a method computes
' its figures, captured values in Cap1, Cap2 or Cap3 override them. The methods read totals such
' as PGR1, PGR3, DVIG, DNOM and 30 as already computed. Every method catches its own exceptions
' and shows them in a MessageBox, so the caller never sees a failure and the collection can be
' left partly updated.
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT.Modules.MOD_LOGIC
Imports LORVAVEX.Data.MOD_LOGIC


Partial Public Class CLS_TORRELIX : Implements I_FORMULARIO

    ''' <summary>
    ''' Projects the month's taxable base from the current period, computes the monthly tax and
    ''' credit, and subtracts what was already withheld this month. It then spreads the remainder
    ''' evenly over the sequences left in the month and nets the two into 51 (tax due) or 51A
    ''' (balance in favour). The function sets no return value.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                 , ByVal mPERIODO As CLS_PERIODO _
                                                 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                 , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Counts the remaining sequences including the current one. For example, SecuenciasMes
            ' 4 with SecuenciaActual 2 gives 3. Clamping to 1 keeps the divisions on IMP1 and CRED
            ' further down from ever dividing by zero.
            Dim mSECUENCIAS As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
            If (mSECUENCIAS <= 0) Then
                mSECUENCIAS = 1
            End If


            Dim BaseGrabada_Ordinaria As Double
            Dim BaseGrabada_Especial As Double

            Dim mImpuestoReal As Double


            'OBTENER LOS TOTALES
            If (mCONCEPTOS("PGR1").Capturado = True) Then
                ' A captured PGR1 is taken as the whole monthly base as it stands, with no
                ' projection over remaining sequences and no month accumulation added.
                mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1

                BaseGrabada_Ordinaria = mCONCEPTOS("PGR1").Total
            Else
                ' The projection assumes each remaining sequence earns the same as this one. For
                ' example, a Total of 1000 over 3 sequences plus 2000 already accumulated gives a
                ' base of 5000.
                BaseGrabada_Ordinaria = mCONCEPTOS("PGR1").Total * mSECUENCIAS + mANUALES("PGR1").AcumuladoMensual


            End If

            ' The gate tests this period's PGR1 total, not the projected base. A period with no
            ' taxable income therefore zeroes the tax even if earlier periods of the month had
            ' some.
            If (mCONCEPTOS("PGR1").Total > 0) Then


                Dim mTablasImpuesto As CLS_TABLAS_IMPUESTOS
                Dim mTablasImpuestoSEF As CLS_TABLAS_IMPUESTOS
                Dim mTablasImpuestoSSC As CLS_TABLAS_IMPUESTOS

                ' All three lookups are keyed on the same monthly base. Table 113 supplies the tax
                ' bracket and table 115 supplies the credit, whose fixed fee is used as the full
                ' credit amount.
                mTablasImpuesto = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGrabada_Ordinaria)
                mTablasImpuestoSEF = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGrabada_Ordinaria)
                mTablasImpuestoSSC = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGrabada_Ordinaria)

                If (mCONCEPTOS("IMP1").Capturado = True) Then
                    mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1
                Else
                    Dim LimiteInferior As Double
                    Dim Excedente As Double
                    Dim CuotaFija As Double


                    LimiteInferior = mTablasImpuesto.LimiteInferior
                    CuotaFija = mTablasImpuesto.CuotaFija
                    Excedente = mTablasImpuesto.Excedente / 100

                    Dim mISPT As Double
                    ' Uses the bracket formula: the amount over the lower limit times the
                    ' percentage, plus the fixed fee. For example, a base of 5000 with a limit of
                    ' 4000, a rate of 10 and a fee of 200 gives 1000 × 0.10 + 200 = 300.
                    mISPT = ((BaseGrabada_Ordinaria - LimiteInferior) * Excedente) + CuotaFija
                    ' Subtracting the month's already withheld IMP1 leaves only what remains to be
                    ' withheld in this and later sequences.
                    mCONCEPTOS("IMP1").Total = (mISPT) - mANUALES("IMP1").AcumuladoMensual

                End If

                If (mCONCEPTOS("CRED").Capturado = True) Then
                    mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1
                Else
                    Dim mSAF As Double
                    mSAF = mTablasImpuestoSSC.CuotaFija
                    ' The credit is handled like the tax: the monthly credit less the credit
                    ' already applied this month.
                    mCONCEPTOS("CRED").Total = mSAF - mANUALES("CRED").AcumuladoMensual
                End If


                ' The division is applied after the captured branches as well, so a captured Cap1
                ' for IMP1 or CRED is also split across the remaining sequences.
                mCONCEPTOS("IMP1").Total = (mCONCEPTOS("IMP1").Total) / mSECUENCIAS
                mCONCEPTOS("CRED").Total = (mCONCEPTOS("CRED").Total) / mSECUENCIAS

            Else
                ' Only this branch resets SUBS; the taxable branch above never touches it.
                mCONCEPTOS("IMP1").Total = 0
                mCONCEPTOS("CRED").Total = 0
                mCONCEPTOS("SUBS").Total = 0
            End If


            '' CALCULO DEL ISPT REAL
            mImpuestoReal = mCONCEPTOS("IMP1").Total - mCONCEPTOS("CRED").Total
            ' A positive net goes to 51 and a negative net to 51A. A net of exactly zero enters
            ' neither branch, so 51 and 51A keep whatever totals they held before this call.
            If (mImpuestoReal > 0) Then
                mCONCEPTOS("51").Total = mImpuestoReal
                mCONCEPTOS("51A").Total = 0
            Else
                If (mImpuestoReal < 0) Then
                    mCONCEPTOS("51").Total = 0
                    mCONCEPTOS("51A").Total = mImpuestoReal
                End If
            End If

            'MENORIA
            If (mCONCEPTOS("51").Capturado = True) Then
                ' Uses the first non-zero of Cap1, Cap2, Cap3. If all three are zero, the computed
                ' 51 stays, but 51A is still cleared.
                If (mCONCEPTOS("51").Cap1 <> 0) Then
                    mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1
                ElseIf (mCONCEPTOS("51").Cap2 <> 0) Then
                    mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap2
                ElseIf (mCONCEPTOS("51").Cap3 <> 0) Then
                    mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap3
                End If
                mCONCEPTOS("51A").Total = 0
            End If

            'SALDO A FAVOR 
            If (mCONCEPTOS("51A").Capturado = True) Then
                ' This block runs after the 51 block, so when both concepts are captured, 51A
                ' keeps its captured value and 51 ends at zero.
                If (mCONCEPTOS("51A").Cap1 <> 0) Then
                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1
                ElseIf (mCONCEPTOS("51A").Cap2 <> 0) Then
                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap2
                ElseIf (mCONCEPTOS("51A").Cap3 <> 0) Then
                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap3
                End If
                mCONCEPTOS("51").Total = 0
            End If


        Catch ex As Exception
            ' The worker's Clave identifies the failing employee. The exception stops here, and
            ' any totals already written stay in place.
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the monthly tax and credit on a base that adds projected salary for future periods,
    ''' then prorates them to the days actually counted in this period (DVIG, SEPD, DVAC). Weekly
    ''' and fortnightly categories are treated differently, and negative results are held back until
    ''' month end.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                 , ByVal mPERIODO As CLS_PERIODO _
                                                 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                 , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            ' The count is a Double here, so it feeds the day products directly, but it still
            ' never falls below 1.
            Dim mSECUENCIAS As Double = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
            If (mSECUENCIAS <= 0) Then
                mSECUENCIAS = 1
            End If


            Dim BaseGrabada_Ordinaria As Double
            Dim BaseGrabada_Especial As Double

            Dim mImpuestoReal As Double

            Dim mDiasPagados As Double
            Dim mDias As Double
            Dim mDiasAcumulados As Integer
            Dim mDias2 As Integer
            Dim mDias3 As Integer
            Dim mDiasPagados2 As Double

            'CONSIDERA INCIDENCIAS (VACACIONES O INCAPACIDADES O SUSPENSIONES
            mDias2 = IIf(mPERIODO.Categoria = "SEMANAL", 7, 15)
            ' Counts the days of future periods excluding the current one, and is zero in the
            ' month's last period. For example, weekly with 3 remaining sequences gives 21 − 7 =
            ' 14 days.
            mDiasPagados = IIf(mPERIODO.IsMesFin = True, 0, mSECUENCIAS * mDias2)
            If (mDiasPagados > 0) Then
                mDiasPagados -= mDias2
            End If


            ' Same product but keeping the current period: 21 days in the example above. It is
            ' used as the divisor for proration and is zero only at month end, where the month-end
            ' branches do not divide by it.
            mDiasPagados2 = IIf(mPERIODO.IsMesFin = True, 0, mSECUENCIAS * mDias2)
            ' The full month's days in period units, for example 4 × 7 = 28. It is used only for
            ' the month-end proration of 51A.
            mDias3 = (mPERIODO.SecuenciasMes * mDias2)

            ' mDias holds this period's counted days. mDiasAcumulados also adds the month's
            ' accumulated days and, being an Integer, rounds a fractional sum.
            mDias = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DVAC").Total
            mDiasAcumulados = mDias + mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual

            'OBTENER LOS TOTALES
            If (mCONCEPTOS("PGR1").Capturado = True) Then
                mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1

                BaseGrabada_Ordinaria = mCONCEPTOS("PGR1").Total
            Else
                ' Builds the monthly base from this period's taxable amount, the month's
                ' accumulated amount, and the daily salary over future days. For example, 1000 +
                ' 2000 + 300 × 14 = 7200. At month end the salary term is zero.
                BaseGrabada_Ordinaria = mCONCEPTOS("PGR1").Total + mANUALES("PGR1").AcumuladoMensual + mTRABAJADOR.SueldoDiario * mDiasPagados


            End If

            If (mCONCEPTOS("PGR1").Total > 0) Then


                Dim mTablasImpuesto As CLS_TABLAS_IMPUESTOS
                Dim mTablasImpuestoSEF As CLS_TABLAS_IMPUESTOS
                Dim mTablasImpuestoSSC As CLS_TABLAS_IMPUESTOS

                mTablasImpuesto = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGrabada_Ordinaria)
                mTablasImpuestoSEF = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGrabada_Ordinaria)
                mTablasImpuestoSSC = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGrabada_Ordinaria)

                If (mCONCEPTOS("IMP1").Capturado = True) Then
                    mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1
                Else
                    Dim LimiteInferior As Double
                    Dim Excedente As Double
                    Dim CuotaFija As Double


                    LimiteInferior = mTablasImpuesto.LimiteInferior
                    CuotaFija = mTablasImpuesto.CuotaFija
                    Excedente = mTablasImpuesto.Excedente / 100

                    Dim mISPT As Double
                    mISPT = ((BaseGrabada_Ordinaria - LimiteInferior) * Excedente) + CuotaFija

                    ' Any Categoria other than SEMANAL or QUINCENAL matches no branch, so IMP1
                    ' keeps its previous total when it is not captured.
                    If (mPERIODO.Categoria = "SEMANAL") Then
                        If (mPERIODO.IsMesFin = True) Then
                            ' A worker with no counted days this period or earlier in the month
                            ' gets no tax.
                            If (mDiasAcumulados + mDias = 0) Then
                                mCONCEPTOS("IMP1").Total = 0
                            Else
                                mCONCEPTOS("IMP1").Total = mISPT - mANUALES("IMP1").AcumuladoMensual
                            End If
                        Else
                            If (mDiasAcumulados + mDias = 0) Then
                                mCONCEPTOS("IMP1").Total = 0
                            Else
                                ' Spreads the remaining monthly tax over the remaining days and
                                ' charges this period's days. For example, (300 − 100) / 21 × 7 ≈
                                ' 66.67.
                                mCONCEPTOS("IMP1").Total = (mISPT - mANUALES("IMP1").AcumuladoMensual) / mDiasPagados2 * mDias
                            End If
                        End If
                    ElseIf (mPERIODO.Categoria = "QUINCENAL") Then
                        ' Fortnightly periods follow the same shape as weekly ones, except in the
                        ' non-final proration.
                        If (mPERIODO.IsMesFin = True) Then

                            If (mDiasAcumulados + mDias = 0) Then
                                mCONCEPTOS("IMP1").Total = 0
                            Else
                                mCONCEPTOS("IMP1").Total = mISPT - mANUALES("IMP1").AcumuladoMensual
                            End If
                        Else
                            If (mDiasAcumulados + mDias = 0) Then
                                mCONCEPTOS("IMP1").Total = 0
                            Else
                                ' Unlike the weekly case, the month's already withheld IMP1 is not
                                ' subtracted before prorating.
                                mCONCEPTOS("IMP1").Total = (mISPT) / mDiasPagados2 * mDias
                            End If
                        End If
                    End If
                End If

                If (mCONCEPTOS("CRED").Capturado = True) Then
                    mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1
                Else

                    Dim mSAF As Double
                    mSAF = mTablasImpuestoSSC.CuotaFija

                    ' A positive credit is prorated exactly like IMP1, including the difference
                    ' between weekly and fortnightly periods. Other categories leave CRED
                    ' unchanged.
                    If (mSAF > 0) Then
                        If (mPERIODO.Categoria = "SEMANAL") Then
                            If (mPERIODO.IsMesFin = True) Then
                                If (mDiasAcumulados + mDias = 0) Then
                                    mCONCEPTOS("CRED").Total = 0
                                Else
                                    mCONCEPTOS("CRED").Total = mSAF - mANUALES("CRED").AcumuladoMensual
                                End If
                            Else
                                If (mDiasAcumulados + mDias = 0) Then
                                    mCONCEPTOS("CRED").Total = 0
                                Else
                                    mCONCEPTOS("CRED").Total = (mSAF - mANUALES("CRED").AcumuladoMensual) / mDiasPagados2 * mDias
                                End If
                            End If
                        End If

                        If (mPERIODO.Categoria = "QUINCENAL") Then
                            If (mPERIODO.IsMesFin = True) Then
                                If (mDiasAcumulados + mDias = 0) Then
                                    mCONCEPTOS("CRED").Total = 0
                                Else
                                    mCONCEPTOS("CRED").Total = mSAF - mANUALES("CRED").AcumuladoMensual
                                End If
                            Else

                                If (mDiasAcumulados + mDias = 0) Then
                                    mCONCEPTOS("CRED").Total = 0
                                Else
                                    mCONCEPTOS("CRED").Total = (mSAF) / mDiasPagados2 * mDias

                                End If
                            End If
                        End If

                    Else
                        ' With no credit in the current bracket, any credit already granted this
                        ' month is reversed as a negative amount. For example, an accumulated 50
                        ' becomes −50.
                        mCONCEPTOS("CRED").Total = 0

                        If (mANUALES("CRED").AcumuladoMensual > 0) Then
                            mCONCEPTOS("CRED").Total = mANUALES("CRED").AcumuladoMensual * -1
                        End If

                    End If

                End If

            Else
                mCONCEPTOS("IMP1").Total = 0
                mCONCEPTOS("CRED").Total = 0
            End If


            '' CALCULO DEL ISPT REAL
            mImpuestoReal = mCONCEPTOS("IMP1").Total - mCONCEPTOS("CRED").Total
            ' The split mirrors d_51_ISPT_Proyecta: zero leaves 51 and 51A untouched.
            If (mImpuestoReal > 0) Then
                mCONCEPTOS("51").Total = mImpuestoReal
                mCONCEPTOS("51A").Total = 0
            Else
                If (mImpuestoReal < 0) Then
                    mCONCEPTOS("51").Total = 0
                    mCONCEPTOS("51A").Total = mImpuestoReal
                End If
            End If

            'si se proyectan varios días, que lo deje en las ultimas sec
            If (mPERIODO.IsMesFin = False And mCONCEPTOS("51A").Total <> 0) Then
                ' Before month end, a net in favour is suppressed by zeroing both outputs and
                ' setting CRED equal to IMP1, so IMP1 − CRED is zero for this period.
                mCONCEPTOS("51").Total = 0
                mCONCEPTOS("51A").Total = 0
                mCONCEPTOS("CRED").Total = mCONCEPTOS("IMP1").Total
            End If

            If (mPERIODO.IsMesFin = True And mCONCEPTOS("51A").Total < 0) Then
                ' At month end, a negative 51A is scaled by the days worked over the month's days.
                ' For example, −280 / 28 × (14 + 7) = −210. Accumulated DVAC is not in the
                ' numerator, although this period's DVAC is included through mDias.
                mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Total / mDias3 * (mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mDias)
            End If

            'MENORIA
            If (mCONCEPTOS("51").Capturado = True) Then
                ' Capture handling matches d_51_ISPT_Proyecta: first non-zero capture wins, and
                ' 51A is captured last, so it prevails.
                If (mCONCEPTOS("51").Cap1 <> 0) Then
                    mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1
                ElseIf (mCONCEPTOS("51").Cap2 <> 0) Then
                    mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap2
                ElseIf (mCONCEPTOS("51").Cap3 <> 0) Then
                    mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap3
                End If
                mCONCEPTOS("51A").Total = 0
            End If

            'SALDO A FAVOR 
            If (mCONCEPTOS("51A").Capturado = True) Then
                If (mCONCEPTOS("51A").Cap1 <> 0) Then
                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1
                ElseIf (mCONCEPTOS("51A").Cap2 <> 0) Then
                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap2
                ElseIf (mCONCEPTOS("51A").Cap3 <> 0) Then
                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap3
                End If
                mCONCEPTOS("51").Total = 0
            End If


        Catch ex As Exception
            ' Errors are reported with the worker's Clave and swallowed.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Annualizes nothing; instead it scales the period's PGR1 to a fixed day basis, computes tax,
    ''' subsidy and credit on that base, and scales each back to the period's days. It then nets
    ''' IMP1 against SUBS plus CRED into 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                       , ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'para considerar vacaciones proporcionales************************************************************************

            Dim mDiasAnuales As Double = gPARAMS02.DiasProyecta
            ' The value assigned here replaces gPARAMS02.DiasProyecta, so every scaling below uses
            ' 30.4166.
            mDiasAnuales = 30.4166

            ' Period days come from DNOM plus DPEND. With Double arithmetic, zero days yields
            ' infinity or NaN rather than an exception.
            Dim mDiasPeriodo As Double = (mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total)
            Dim mBaseGrabada As Double = (mCONCEPTOS("PGR1").Total / mDiasPeriodo * mDiasAnuales)

            ' A non-zero capture replaces PGR1.Total and the base is recomputed from it. For
            ' example, 3000 over 15 days gives 3000 / 15 × 30.4166 ≈ 6083.32.
            If (mCONCEPTOS("PGR1").Cap1 <> 0) Then
                mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1
                mBaseGrabada = (mCONCEPTOS("PGR1").Total / mDiasPeriodo * mDiasAnuales)

            ElseIf (mCONCEPTOS("PGR1").Cap2 <> 0) Then
                mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap2
                mBaseGrabada = (mCONCEPTOS("PGR1").Total / mDiasPeriodo * mDiasAnuales)

            ElseIf (mCONCEPTOS("PGR1").Cap3 <> 0) Then
                mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap3
                mBaseGrabada = (mCONCEPTOS("PGR1").Total / mDiasPeriodo * mDiasAnuales)
            End If
            '************************************************************************************************************************************
            'MENSUAL DE ACUERDO AL NUMERO DE DIAS
            Dim mTablasImpuesto As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBaseGrabada)
            Dim mTablasImpuestoSEF As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBaseGrabada)
            Dim mTablasImpuestoSSC As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBaseGrabada)

            Dim mLimiteInferior As Double
            Dim mCuotaFija As Double
            Dim mExcedente As Double
            Dim mExcedenteSEF As Double

            ' The bracket values from table 113 give the tax; mExcedente is reused below in the
            ' subsidy formula.
            mLimiteInferior = mTablasImpuesto.LimiteInferior
            mCuotaFija = mTablasImpuesto.CuotaFija
            mExcedente = mTablasImpuesto.Excedente / 100

            Dim mISPT As Double
            mISPT = ((mBaseGrabada - mLimiteInferior) * mExcedente) + mCuotaFija
            ' Scales the tax back to the period. For example, a tax of 500 over 15 days gives 500
            ' / 30.4166 × 15 ≈ 246.58. Captures then override it.
            mCONCEPTOS("IMP1").Total = (mISPT / mDiasAnuales) * mDiasPeriodo
            If (mCONCEPTOS("IMP1").Capturado = True) Then
                If (mCONCEPTOS("IMP1").Cap1 <> 0) Then
                    mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1
                ElseIf (mCONCEPTOS("IMP1").Cap2 <> 0) Then
                    mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap2
                ElseIf (mCONCEPTOS("IMP1").Cap3 <> 0) Then
                    mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap3
                End If
            End If

            mLimiteInferior = mTablasImpuestoSEF.LimiteInferior
            mCuotaFija = mTablasImpuestoSEF.CuotaFija
            mExcedenteSEF = mTablasImpuestoSEF.Excedente / 100

            Dim mSEF As Double
            Dim mSEFN As Double
            ' The subsidy applies table 114's rate on top of table 113's rate to the excess over
            ' table 114's limit, adds table 114's fee, and then takes the FactorSubcidio share.
            ' SUBN below receives the rest, so SUBS + SUBN equals the unfactored amount.
            mSEF = (((mBaseGrabada - mLimiteInferior) * mExcedente * mExcedenteSEF) + mCuotaFija) * gPARAMS02.FactorSubcidio
            mSEFN = (((mBaseGrabada - mLimiteInferior) * mExcedente * mExcedenteSEF) + mCuotaFija) - mSEF
            mCONCEPTOS("SUBS").Total = (mSEF / mDiasAnuales) * mDiasPeriodo
            mCONCEPTOS("SUBN").Total = (mSEFN / mDiasAnuales) * mDiasPeriodo

            Dim mCuotaFijaSSC As Double
            mCuotaFijaSSC = mTablasImpuestoSSC.CuotaFija
            ' The credit is table 115's fixed fee prorated to the period. Non-zero captures
            ' replace it even when Capturado is False.
            mCONCEPTOS("CRED").Total = (mCuotaFijaSSC / mDiasAnuales) * mDiasPeriodo
            If (mCONCEPTOS("CRED").Cap1 <> 0) Then
                mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1
            ElseIf (mCONCEPTOS("CRED").Cap2 <> 0) Then
                mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap2
            ElseIf (mCONCEPTOS("CRED").Cap3 <> 0) Then
                mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap3
            End If

            Dim mRESULTADO As Double
            ' The subsidy and credit are both subtracted from the tax before deciding the split.
            mRESULTADO = mCONCEPTOS("IMP1").Total - (mCONCEPTOS("SUBS").Total + mCONCEPTOS("CRED").Total)

            If (mRESULTADO > 0) Then
                mCONCEPTOS("51").Total = mRESULTADO
                mCONCEPTOS("51A").Total = 0

            Else
                ' Here a zero result takes this branch, so both 51 and 51A end at zero rather than
                ' keeping older values.
                mCONCEPTOS("51").Total = 0
                mCONCEPTOS("51A").Total = mRESULTADO
            End If


            'MENORIA
            If (mCONCEPTOS("51").Capturado = True) Then
                If (mCONCEPTOS("51").Cap1 <> 0) Then
                    mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1
                ElseIf (mCONCEPTOS("51").Cap2 <> 0) Then
                    mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap2
                ElseIf (mCONCEPTOS("51").Cap3 <> 0) Then
                    mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap3
                End If
            End If

            'SALDO A FAVOR 
            If (mCONCEPTOS("51A").Cap1 <> 0) Then
                ' Unlike 51, this override runs without checking Capturado and does not zero 51,
                ' so both concepts can end non-zero.
                mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1
            ElseIf (mCONCEPTOS("51A").Cap2 <> 0) Then
                mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap2
            ElseIf (mCONCEPTOS("51A").Cap3 <> 0) Then
                mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes withholding for the concepts 30, 21 and 29 when each is flagged Reglamento 86. Each
    ''' taxable amount is spread to a monthly slice, and the marginal rate of that slice on top of
    ''' the salary's tax is applied to the whole amount. The sum goes to 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' ISPT1 holds the tax on salary alone and serves as the reference for every difference.
        ' ISPT2 serves concept 30, and ISPT1_5 is reused for 21 and then 29.
        Dim ISPT1 As New CLS_IMPUESTOS
        Dim ISPT2 As New CLS_IMPUESTOS
        Dim ISPT1_5 As New CLS_IMPUESTOS
        Try


            Dim mBaseSueldo As Double
            Dim mBase30 As Double
            Dim mBase21 As Double
            Dim mBase29 As Double

            Dim IMPS1 As Double
            Dim IMPS_30 As Double
            Dim IMPS_21 As Double
            Dim IMPS_29 As Double


            Dim E1_1 As Double
            Dim E1_2 As Double
            Dim MCD As Double
            Dim MBD As Double
            Dim MIMP As Double
            Dim EF As Double


            IMPS_30 = 0
            IMPS_21 = 0

            ' All monthly figures use 30 days, both for the salary base and for spreading each
            ' amount.
            Const DiasReglamento As Integer = 30


            '*******************************************************************************************************
            ' OBTIENE EL IMPUESTO DEL SUELDO .....
            mBaseSueldo = mTRABAJADOR.SueldoDiario * DiasReglamento
            ' Gives the baseline tax that the marginal differences below subtract.
            ISPT1.CalculoReglamento113_(mBaseSueldo)

            '******************************************************************************************************
            ' OBTIENE EL IMPUESTO DE PGR (30)

            If mCONCEPTOS("30").Reglamento = 86 Then

                ' A captured 51B supplies concept 30's share directly. A captured 51D supplies it
                ' only when 51D's Cap3 is 1; any other Cap3 leaves the share at zero.
                If mCONCEPTOS("51B").Capturado Then

                    IMPS_30 = mCONCEPTOS("51B").Cap1

                ElseIf mCONCEPTOS("51D").Capturado Then
                    If mCONCEPTOS("51D").Cap3 = 1 Then
                        IMPS_30 = mCONCEPTOS("51D").Cap1
                    End If

                Else
                    ' Only the non-exempt part, 30 less EX30, is taxed.
                    mBase30 = mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total

                    ' The amount is spread as a monthly slice: for example, 7300 / 365 × 30 = 600.
                    ' The salary plus this slice is then taxed.
                    E1_1 = mBase30 / 365 * DiasReglamento
                    MBD = mBaseSueldo + E1_1

                    ISPT2.CalculoReglamento113_(MBD)

                    'IMPUESTO 30 (CONCEPTOS IMPUESTABLES)
                    MIMP = ISPT2.ISPT - ISPT1.ISPT
                    'FACTOR IMPUESTO 30
                    If E1_1 <> 0 Then
                        ' Gives the marginal rate on the slice, applied to the full taxable
                        ' amount. For example, a 90 tax increase on a 600 slice gives 0.15, and
                        ' 7300 × 0.15 = 1095. A zero slice skips the division.
                        IMPS1 = MIMP / E1_1
                        'RETENCION 30
                        IMPS_30 = mBase30 * IMPS1
                    Else
                        IMPS_30 = 0
                    End If
                End If

            Else
                IMPS_30 = 0

            End If

            '************************************************************
            'SI AJUSTA AGUINALDO
            'mBase21
            If mCONCEPTOS("21").Reglamento = 86 Then

                mBase21 = mCONCEPTOS("21").Total - mCONCEPTOS("EX21").Total
                E1_2 = mBase21 / 365 * DiasReglamento
                MCD = mBaseSueldo + E1_2

                ' Concept 21 repeats the method with its own exemption, EX21, removed.
                ISPT1_5.CalculoReglamento113_(MCD)
                MIMP = ISPT1_5.ISPT - ISPT1.ISPT

                If E1_2 <> 0 Then
                    IMPS1 = MIMP / E1_2
                    IMPS_21 = mBase21 * IMPS1
                Else
                    IMPS_21 = 0
                End If

            Else
                IMPS_21 = 0
            End If


            '**************************************************
            'mBase 29
            If mCONCEPTOS("29").Reglamento = 86 Then

                ' Concept 29 is taken in full, with no exempt part subtracted.
                mBase29 = mCONCEPTOS("29").Total
                E1_2 = mBase29 / 365 * DiasReglamento
                MCD = mBaseSueldo + E1_2

                ISPT1_5.CalculoReglamento113_(MCD)
                MIMP = ISPT1_5.ISPT - ISPT1.ISPT


                If E1_2 <> 0 Then
                    IMPS1 = MIMP / E1_2
                    IMPS_29 = mBase29 * IMPS1
                Else
                    IMPS_29 = 0
                End If
            Else
                IMPS_29 = 0

            End If

            '**************************************************

            If mCONCEPTOS("51B").Capturado Then
                mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap1
            Else
                ' A negative sum, which can occur when a concept's base is negative, is floored at
                ' zero. A captured 51B bypasses both the sum and the floor.
                mCONCEPTOS("51B").Total = IMPS_30 + IMPS_21 + IMPS_29
                If mCONCEPTOS("51B").Total < 0 Then
                    mCONCEPTOS("51B").Total = 0
                End If

            End If

            ' Periods flagged IsEspecial but not IsEspecial2 carry only this method's 51B, so the
            ' ordinary tax outputs are cleared.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                'Si ES ESPECIAL 
                mCONCEPTOS("51A").Total = 0
                mCONCEPTOS("51").Total = 0

                mCONCEPTOS("IMP1").Total = 0
                mCONCEPTOS("CRED").Total = 0

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_TORRELIX.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 51C either from a capture or by applying the salary's average tax rate to PGR3.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                    , ByVal mPERIODO As CLS_PERIODO _
                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    , ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim objImpuestos As New CLS_IMPUESTOS
        Try
            Dim mConcepto As CLS_CONCEPTO = mCONCEPTOS("51C")

            ' If Capturado is set but all three captures are zero, 51C becomes zero rather than
            ' being computed.
            If mConcepto.Capturado = True Then
                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf (mConcepto.Cap2 <> 0) Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf (mConcepto.Cap3 <> 0) Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            Else
                ' The month length comes from the period's start date, so February in a leap year
                ' uses 29 days.
                Dim nDAYS As Integer = System.DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
                Dim mBaseSueldo As Double = mTRABAJADOR.SueldoDiario * nDAYS

                'OBTIENE punto de ISPT
                objImpuestos.CalculoReglamento113_(mBaseSueldo)
                ' The average rate is tax divided by the base. A zero daily salary makes this 0 /
                ' 0, which is NaN in Double arithmetic.
                Dim mXPunto As Double = objImpuestos.ISPT / mBaseSueldo


                Dim mConceptoGravado As Double
                Dim mRetencion As Double

                mConceptoGravado = mCONCEPTOS("PGR3").Total
                ' For example, a rate of 0.12 on a PGR3 of 2000 gives a retention of 240.
                mRetencion = mConceptoGravado * mXPunto
                mConcepto.Total = mRetencion

            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured 51D is set. A Cap3 of zero takes Cap1; any other Cap3 sets the fixed 0.01.
    ''' In d_51x_REGLAMENTO_86_, a Cap3 of 1 instead routes 51D's Cap1 into 51B.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                        , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mConcepto As CLS_CONCEPTO = mCONCEPTOS("51D")
            If mConcepto.Capturado Then
                If mConcepto.Cap3 = 0 Then
                    mConcepto.Total = mConcepto.Cap1
                Else
                    mConcepto.Total = 0.01
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies the first non-zero capture to 51B whether or not Capturado is set. When all captures
    ''' are zero, the existing Total is left as is.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If (mCONCEPTOS_("51B").Cap1 <> 0) Then
                mCONCEPTOS_("51B").Total = mCONCEPTOS_("51B").Cap1
            ElseIf (mCONCEPTOS_("51B").Cap2 <> 0) Then
                mCONCEPTOS_("51B").Total = mCONCEPTOS_("51B").Cap2
            ElseIf (mCONCEPTOS_("51B").Cap3 <> 0) Then
                mCONCEPTOS_("51B").Total = mCONCEPTOS_("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try


    End Function

    '*************************************************    
    'AJUSTE CREDITIVO ******************************************************
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Sets 51C from a capture or draws it from the worker's 51C balances, updating the
        ' remaining Saldo.
        Try
            ' Only Cap1 is considered here, unlike the other 51C method, which also checks Cap2
            ' and Cap3.
            If (mCONCEPTOS("51C").Capturado = True) Then
                If (mCONCEPTOS("51C").Cap1 <> 0) Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' With no balances collection, 51C is left unchanged.
                If (Not mSALDOS Is Nothing) Then
                    Dim mConcepto As CLS_CONCEPTO
                    Dim mSald As CLS_SALDOS


                    For Each mSald In mSALDOS
                        If mSald.ClaveConcepto = "51C" Then
                            ' For example, Saldo 500 with Descuento 200 gives a net of 300: Total
                            ' grows by 200 and Saldo becomes 300. Saldo 150 with Descuento 200
                            ' adds the remaining 150 and leaves Saldo at 0.
                            Dim mSaldoNeto As Double = mSald.Saldo - mSald.Descuento

                            mConcepto = mCONCEPTOS.Item("51C")
                            ' Total is accumulated rather than assigned, so it adds to any prior
                            ' value. With several matching balances, each adds to Total, but Saldo
                            ' reflects only the last one.
                            mConcepto.Total += IIf(mSaldoNeto > 0, mSald.Descuento, mSald.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(mSaldoNeto > 0, mSaldoNeto, 0)
                        End If
                    Next

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try


    End Function

    ' ****************************************************************
    'Retenciones
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Applies the first non-zero capture to 51E regardless of Capturado; otherwise the Total
        ' stays as computed elsewhere.
        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS_("51E").Cap1 <> 0 Then
                mCONCEPTOS_("51E").Total = mCONCEPTOS_("51E").Cap1
            ElseIf mCONCEPTOS_("51E").Cap2 <> 0 Then
                mCONCEPTOS_("51E").Total = mCONCEPTOS_("51E").Cap2
            ElseIf mCONCEPTOS_("51E").Cap3 <> 0 Then
                mCONCEPTOS_("51E").Total = mCONCEPTOS_("51E").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try

    End Function

    '*************************************************    
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                              , ByVal mPERIODO As CLS_PERIODO _
                                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                              , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                              , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Sets 51B from Cap1 when captured and always clears its exempt and taxed parts.
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A captured Cap1 of zero still overwrites Total with zero.
            If (mCONCEPTOS_("51B").Capturado = True) Then
                mCONCEPTOS_("51B").Total = mCONCEPTOS_("51B").Cap1
            End If
            ' The zeroing runs whether or not 51B was captured.
            mCONCEPTOS_("51B").Exento = 0
            mCONCEPTOS_("51B").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same pattern for 51C: a captured Cap1 replaces Total, and Exento and Gravado are always set
    ''' to zero.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                   , ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                   , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                   , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If (mCONCEPTOS_("51C").Capturado = True) Then
                mCONCEPTOS_("51C").Total = mCONCEPTOS_("51C").Cap1
            End If
            mCONCEPTOS_("51C").Exento = 0
            mCONCEPTOS_("51C").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern for 51D: a captured Cap1 replaces Total, and Exento and Gravado are always set
    ''' to zero, unlike d_51D_AjusteAnualIspt, which consults Cap3.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If (mCONCEPTOS_("51D").Capturado = True) Then
                mCONCEPTOS_("51D").Total = mCONCEPTOS_("51D").Cap1
            End If
            mCONCEPTOS_("51D").Exento = 0
            mCONCEPTOS_("51D").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try


    End Function


End Class
