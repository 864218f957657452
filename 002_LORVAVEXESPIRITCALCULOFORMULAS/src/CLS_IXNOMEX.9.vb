' Computes payroll deduction concepts for one worker and one period, each method reading and
' writing entries of the shared concept collection by code such as "51F" or "52". Most methods
' follow one pattern: a captured concept takes its Total from Cap1, otherwise it is derived from
' other concepts' Totals or left as it was, and many then zero Exento and Gravado. Methods read
' Totals that others write (51F reads 51J, 53D reads 53, 55 reads 51 and 52), so the caller must
' run them in dependency order. d_52_Imss is the one long calculation, combining day counts,
' global parameters and a dated rate table. Errors are shown in a message box and not rethrown, so
' a failing method may leave its concepts partly written and still return normally.
Imports System.Windows.Forms

Partial Public Class CLS_IXNOMEX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Passes a captured amount through from Cap1. When 51E is not captured, Total keeps whatever
    ''' value it already had. Exento and Gravado are zeroed in both cases, so this concept adds
    ''' nothing to the exempt or taxable split.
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
            ' The error is shown with the method name prefixed and is not rethrown, so control
            ' returns to the caller as if the method had completed.
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 51G to a flat ten percent of 01A's Total, e.g. 01A = 8,000 gives 51G = 800. Unlike its
    ''' neighbours it does not check Capturado and leaves Exento and Gravado unchanged.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        With mANUALES
                            ' 01A must already hold this period's Total, so this runs after the
                            ' method that fills 01A.
                            Dim mINGRESO = mCONCEPTOS.Item("01A").Total
                            Dim mRETENCION = mINGRESO * 0.1

                            mCONCEPTOS.Item("51G").Total = mRETENCION

                        End With

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-only pattern as d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_, applied to 51H.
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
    ''' <summary>
    ''' Same captured-only pattern, applied to 51I.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51I").Capturado Then
                    .Item("51I").Total = .Item("51I").Cap1
                End If
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Unlike the captured-only methods, an uncaptured 51J is derived as a negative amount equal to
    ''' 16 percent of 01A's Total, e.g. 01A = 10,000 gives 51J = -1,600.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    .Item("51J").Total = .Item("01A").Total * 0.16 * (-1)

                End If
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0


            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Depends on d_51J_IVA_CAUSADO_HONORARIOS_ having run first, because the uncaptured value is
    ''' derived from 51J's Total.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else

                    ' Two thirds of 51J with the sign flipped, e.g. 51J = -1,600 gives -1,600 / 3
                    ' * 2 * -1 = 1,066.67, turning the negative 51J into a positive amount.
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * (-1)

                End If
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out the worker's IMSS deduction (concept 52) and its capped portion (52A) from the
    ''' dbPORCIMSS rate row in force at the start of the period.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Results are written to concepts 52 and 52A; the function returns no value.
        Try


            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        With mANUALES
                            Dim mSueldoDiario_UMA As Double
                            Dim mSueldoDiario_UMA_X3 As Double
                            Dim mDIMSS_EYM As Integer
                            Dim mDIMSS_EYM_Adic As Integer
                            Dim mDIMSS_EYM_SinAdic As Integer

                            Dim mSBC As Double
                            Dim mImss_EyM As Double
                            Dim mImss_Pat As Double
                            Dim mImss_GuarInfP As Double
                            Dim mImss_RTraj As Double
                            Dim mIMSS As Double
                            Dim mEyMInc As Double
                            Dim mConcChecador As Integer
                            Dim mIMSS_ADIC As Integer
                            Dim mDIAS_PAGO As Integer
                            Dim mDiasCalendario As Integer
                            Dim mDiasMes As Integer
                            Dim mPAGO_CONFIANZA As Integer

                            Dim mINF As String

                            Dim mPrem_Riesg_Puesto As Double

                            Dim mTablaImss As System.Data.DataRow()
                            Dim mCnfImss As System.Data.DataRow

                            Dim mTMP_ImssPat As Integer

                            Dim mConceptoDesc As CLS_CONCEPTO

                            Dim mEy_Imss_Pat As Double, mPRima_Riesg_Trab As Double, mInv_Vida_Imss_Pat As Double
                            Dim mInv_Vid_Imss_Trab As Double, mVejez_Cesantia_Pat As Double
                            Dim mCCIS As Integer, mImss_Adicional As Integer

                            ' Both UMA variables take the global daily UMA; the three-UMA
                            ' threshold is formed later by multiplying by 3.
                            mSueldoDiario_UMA = gPARAMS02.UMA_Diario
                            mSueldoDiario_UMA_X3 = gPARAMS02.UMA_Diario

                            ' Calendar days in the month that contains the period's start date,
                            ' e.g. 31 for a period starting in January; only the 31-day case is
                            ' tested below.
                            mDiasCalendario = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            mDIMSS_EYM = (.Item("DAUS").AcumuladoMensual)
                            mDIMSS_EYM = mDIMSS_EYM - (.Item("DINCAP").AcumuladoMensual + .Item("DIASM").AcumuladoMensual + .Item("DIAST").AcumuladoMensual)


                            If mDIMSS_EYM_Adic >= 7 Then
                                mDIMSS_EYM = mDIMSS_EYM - 7
                            Else
                                mDIMSS_EYM = 0
                            End If
                            ' mDIAS_PAGO is this period's DAUS Total minus DINCAP, DIASM and
                            ' DIAST, e.g. DAUS 16 and DINCAP 2 give 14. It is subtracted again
                            ' below when counting mIMSS_ADIC and mDIMSS_EYM.
                            mDIAS_PAGO = (mCONCEPTOS.Item("DAUS").Total)
                            mDIAS_PAGO = mDIAS_PAGO - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)

                            mDIMSS_EYM_SinAdic = mDIMSS_EYM + mDIAS_PAGO
                            mDIMSS_EYM_SinAdic = IIf(mDIMSS_EYM_SinAdic < 0, 0, mDIMSS_EYM_SinAdic)


                            ' The base day count is DVIG plus DPEND, plus one extra day when the
                            ' rule below applies.
                            mDiasMes = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total)
                            mPAGO_CONFIANZA = 0

                            ' The extra day is added only when all five conditions hold: the month
                            ' has 31 days, the period category's first character is Q or M, the
                            ' period is month-end, the worker's CategoriaFactor is C and the
                            ' global PagoConfianza flag is on.
                            If mDiasCalendario = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                mPAGO_CONFIANZA = 1
                            End If

                            mConceptoDesc = mCONCEPTOS.Item("52")
                            mDiasMes = (mDiasMes + mPAGO_CONFIANZA)

                            ' These three counts hold the same number, mDiasMes less DINCAP, DIASM
                            ' and DIAST, kept apart because each multiplies a different quota
                            ' part. E.g. DVIG 30, DPEND 0, the extra day and DINCAP 2 give 31 - 2
                            ' = 29.
                            mDIMSS_EYM_SinAdic = (mDiasMes - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total))
                            mDIMSS_EYM_Adic = (mDiasMes - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total))
                            mConcChecador = (mDiasMes - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total))

                            ' These two also subtract mDIAS_PAGO; continuing the example with
                            ' mDIAS_PAGO 14 gives 31 - 14 - 2 = 15.
                            mIMSS_ADIC = (mDiasMes - mDIAS_PAGO - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total))
                            mDIMSS_EYM = (mDiasMes - mDIAS_PAGO - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total))

                            ' Every day count is floored at zero, so when the subtracted days
                            ' exceed the counted days the quota parts come out zero rather than
                            ' negative.
                            mDIMSS_EYM_SinAdic = IIf(mDIMSS_EYM_SinAdic < 0, 0, mDIMSS_EYM_SinAdic)
                            mDIMSS_EYM_Adic = IIf(mDIMSS_EYM_Adic < 0, 0, mDIMSS_EYM_Adic)
                            mConcChecador = IIf(mConcChecador < 0, 0, mConcChecador)
                            mIMSS_ADIC = IIf(mIMSS_ADIC < 0, 0, mIMSS_ADIC)
                            mDIMSS_EYM = IIf(mDIMSS_EYM < 0, 0, mDIMSS_EYM)

                            ' A captured 52 takes the first nonzero of Cap1, Cap2 and Cap3, or 0
                            ' when all three are zero. The formula is then skipped and 52A is left
                            ' as it was.
                            If mConceptoDesc.Capturado Then
                                If mConceptoDesc.Cap1 <> 0 Then
                                    mConceptoDesc.Total = mConceptoDesc.Cap1
                                ElseIf mConceptoDesc.Cap2 <> 0 Then
                                    mConceptoDesc.Total = mConceptoDesc.Cap2

                                ElseIf mConceptoDesc.Cap3 <> 0 Then
                                    mConceptoDesc.Total = mConceptoDesc.Cap3

                                Else
                                    mConceptoDesc.Total = 0

                                End If
                            Else
                                ' A worker whose daily wage is below the global minimum wage times
                                ' 1.0452 gets 52 = 0, and 52A is not touched on this path. E.g. a
                                ' minimum of 200 gives a cutoff of 209.04.
                                If mTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                                    mCONCEPTOS.Item("52").Total = 0
                                Else

                                    mEyMInc = (mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("30").Total) / 365

                                    mPrem_Riesg_Puesto = (mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + mCONCEPTOS.Item("18").Total + mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total) / mDiasMes
                                    ' The same SueldoIntegrado value feeds mSBC and the cap
                                    ' comparisons further down.
                                    mSBC = mTRABAJADOR.SueldoIntegrado

                                    ' The rate row is the newest one with FECHA on or before the
                                    ' period's start date. If no row
                                    ' matches, every rate stays 0 and every part of 52 comes out
                                    ' 0.
                                    mTablaImss = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                                    ' Only the first row is used, which after the FECHA DESC sort
                                    ' is the latest dated one.
                                    If mTablaImss.Length > 0 Then
                                        mCnfImss = mTablaImss(0)

                                        ' Each DBNull column reads as 0, so a missing rate zeroes
                                        ' only its own part. Five columns are percentages and are
                                        ' divided by 100 where used; cvst and ivst are UMA
                                        ' multiples used as wage caps and are stored in Integer
                                        ' variables.
                                        mEy_Imss_Pat = IIf(IsDBNull(mCnfImss.Item("cpt")) = False, mCnfImss.Item("cpt"), 0)
                                        mPRima_Riesg_Trab = IIf(IsDBNull(mCnfImss.Item("pdt")) = False, mCnfImss.Item("pdt"), 0)
                                        mInv_Vida_Imss_Pat = IIf(IsDBNull(mCnfImss.Item("crpt")) = False, mCnfImss.Item("crpt"), 0)
                                        mInv_Vid_Imss_Trab = IIf(IsDBNull(mCnfImss.Item("ivt")) = False, mCnfImss.Item("ivt"), 0)
                                        mVejez_Cesantia_Pat = IIf(IsDBNull(mCnfImss.Item("cvt")) = False, mCnfImss.Item("cvt"), 0)
                                        mCCIS = IIf(IsDBNull(mCnfImss.Item("cvst")) = False, mCnfImss.Item("cvst"), 0)
                                        mImss_Adicional = IIf(IsDBNull(mCnfImss.Item("ivst")) = False, mCnfImss.Item("ivst"), 0)

                                    End If

                                    ' Only the part of SBC above three daily UMA is charged. E.g.
                                    ' SBC 500, UMA 100 and a rate of 0.4 give (500 - 300) * 0.004
                                    ' = 0.80 per day, or 23.20 over 29 days. An SBC at or below
                                    ' 300 gives a negative value, which is clamped to 0.
                                    mImss_EyM = ((mSBC - (mSueldoDiario_UMA * 3)) * (mEy_Imss_Pat / 100)) * mDIMSS_EYM_SinAdic

                                    If mImss_EyM < 0 Then
                                        mImss_EyM = 0
                                    End If

                                    ' These two parts are charged on the whole SBC, e.g. SBC 500
                                    ' at 0.625 percent over 29 days gives 90.625.
                                    mImss_Pat = (mSBC * (mPRima_Riesg_Trab / 100)) * mDIMSS_EYM_Adic
                                    mImss_GuarInfP = (mSBC * (mInv_Vida_Imss_Pat / 100)) * mConcChecador

                                    ' The ivt part caps the wage at mImss_Adicional daily UMAs
                                    ' over mIMSS_ADIC days. E.g. a cap of 25 with UMA 100 gives a
                                    ' ceiling of 2,500, so a SueldoIntegrado of 3,000 is charged
                                    ' on 2,500 while 1,800 is charged as is.
                                    If mTRABAJADOR.SueldoIntegrado >= mImss_Adicional * mSueldoDiario_UMA Then
                                        mImss_RTraj = mSueldoDiario_UMA * mImss_Adicional * (mInv_Vid_Imss_Trab / 100) * mIMSS_ADIC

                                    Else
                                        mImss_RTraj = mTRABAJADOR.SueldoIntegrado * (mInv_Vid_Imss_Trab / 100) * mIMSS_ADIC

                                    End If

                                    ' The cvt part uses the same capping, with mCCIS as the UMA
                                    ' multiple, over mDIMSS_EYM days. If no rate row matched, both
                                    ' caps are 0, so the first branch is taken and the result is
                                    ' 0.
                                    If mTRABAJADOR.SueldoIntegrado >= mCCIS * mSueldoDiario_UMA Then
                                        mIMSS = mSueldoDiario_UMA * mCCIS * (mVejez_Cesantia_Pat / 100) * mDIMSS_EYM

                                    Else
                                        mIMSS = mTRABAJADOR.SueldoIntegrado * (mVejez_Cesantia_Pat / 100) * mDIMSS_EYM

                                    End If

                                    If mImss_EyM < 0 Then
                                        mImss_EyM = 0
                                    End If

                                    ' 52 is the sum of all five parts. 52A repeats only the two
                                    ' capped parts, and d_52A_IMSS_CESENTIA_VEJEZ_ may replace it
                                    ' with a captured amount.
                                    mCONCEPTOS.Item("52").Total = mImss_EyM + mImss_Pat + mImss_GuarInfP + mImss_RTraj + mIMSS
                                    mCONCEPTOS.Item("52A").Total = mImss_RTraj + mIMSS

                                End If
                            End If


                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This replaces the 52A value from d_52_Imss only when 52A is captured. Run after d_52_Imss, a
    ''' captured Cap1 is final. Run before it, d_52_Imss overwrites 52A unless 52 was captured or
    ''' the wage fell below the threshold.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52A").Capturado Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0


            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only pattern for 52D: its value comes from Cap1 or is the Total it already held,
    ''' and Exento and Gravado are always zeroed.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52D").Capturado Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0


            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Links 53 with concept 45 in both directions. A captured Cap1 is written to both, so later
    ''' readers of 45 see the captured amount; otherwise 53 copies 45's Total, so 45 must be
    ''' computed first. Exento and Gravado are not touched.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("53").Capturado Then

                            mCONCEPTOS.Item("53").Total = mCONCEPTOS.Item("53").Cap1
                            mCONCEPTOS.Item("45").Total = mCONCEPTOS.Item("53").Cap1

                        Else
                            mCONCEPTOS.Item("53").Total = mCONCEPTOS.Item("45").Total
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-only pattern for 53A, with Exento and Gravado zeroed.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0


            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 53B changes only when captured; otherwise it keeps its Total, and Exento and Gravado are
    ''' left alone.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        If mCONCEPTOS.Item("53B").Capturado Then
                            mCONCEPTOS.Item("53B").Total = mCONCEPTOS.Item("53B").Cap1

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same handling as d_53B_CUOTA_SINDICAL_DEFUNCION_, applied to 53C.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        If mCONCEPTOS.Item("53C").Capturado Then
                            mCONCEPTOS.Item("53C").Total = mCONCEPTOS.Item("53C").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads 53, so d_53_VALES_DESPENSA_ must run first. An uncaptured 53D is derived only for
    ''' company 002 in a month-end period with TipoFactor SPA, SNA or SMB, compared after Trim, as
    ''' one thousandth of 53's Total, e.g. 53 = 1,500 gives 1.50. In every other case Total is left
    ''' unchanged.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("53D").Capturado Then
                            mCONCEPTOS.Item("53D").Total = mCONCEPTOS.Item("53D").Cap1
                        ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And (mTRABAJADOR.TipoFactor.Trim = "SPA" Or mTRABAJADOR.TipoFactor.Trim = "SNA" Or mTRABAJADOR.TipoFactor.Trim = "SMB") Then
                            mCONCEPTOS.Item("53D").Total = mCONCEPTOS.Item("53").Total * 0.001
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The parameter order differs from most methods here, with mSALDOS before mANUALES. 54 and 54A
    ''' are always set together to the same amount.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    If mCONCEPTOS.Item("54").Capturado Then

                        ' A captured 54 whose Cap1 is 0 leaves both 54 and 54A unchanged rather
                        ' than setting them to zero.
                        If mCONCEPTOS.Item("54").Cap1 <> 0 Then
                            mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("54").Cap1
                            mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("54").Cap1
                        End If

                    Else

                        ' Uncaptured 54 and 54A mirror 42's Total, so 42 must be computed first;
                        ' the TipoNomina check that follows can then zero both.
                        mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("42").Total
                        mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("42").Total
                        If .TipoNomina = 6 Then 'Direccion de recursos humanos: Suspendio Fondo de Ahorro
                            mCONCEPTOS.Item("54").Total = 0
                            mCONCEPTOS.Item("54A").Total = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only: 54D takes Cap1 and otherwise keeps the Total it held.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        If mCONCEPTOS.Item("54D").Capturado Then
                            mCONCEPTOS.Item("54D").Total = mCONCEPTOS.Item("54D").Cap1

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The uncaptured amount is computed from the Totals of PERC, 51, 51A, 51B, 51C and 52, so
    ''' those must already be final when this runs.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            Dim mISRNOhon As Double
                            ' mISRNOhon sums 51, 51B and 51C; 51A is passed to the calculation as
                            ' a separate argument.
                            mISRNOhon = mCONCEPTOS.Item("51").Total + mCONCEPTOS.Item("51B").Total + mCONCEPTOS.Item("51C").Total
                            ' LoadKardexBasico is called on the worker just before
                            ' CalculaPensionAlimenticia. That call receives the company, worker
                            ' key, payroll type and period key along with the amounts, and its
                            ' five trailing arguments are passed as 0.
                            mTRABAJADOR.LoadKardexBasico()
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, mCONCEPTOS.Item("PERC").Total, mISRNOhon, mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total, 0, 0, 0, 0, 0)

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function


End Class
