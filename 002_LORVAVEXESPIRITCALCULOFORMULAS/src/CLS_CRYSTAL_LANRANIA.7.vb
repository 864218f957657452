' Computes deduction-side payroll concepts 51J through 55 for one worker and period, working in
' place on the shared mCONCEPTOS collection keyed by concept code. Each method reads totals that
' other concept formulas have already written and writes its own Total, so call order matters: 51F
' reads 51J, 53D reads 53, 55 reads 52 and the 51 family, and d_52A only overrides what d_52_Imss
' left in 52A. Throughout, a Capturado concept takes its manually entered Cap1 in place of the
' formula. Every method catches its own exceptions, shows them in a message box and returns
' normally, so the run continues with whatever totals were already set.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Data
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO
    ''' <summary>
    ''' Sets 51J to its captured Cap1 when captured, otherwise derives it from concept 01A, and
    ''' always clears Exento and Gravado so 51J adds nothing to either split.
    ''' </summary>
    Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    ' The formula result is negative: with 01A at 1000 it gives 1000 * 0.16 * -1 =
                    ' -160. Concept 01A must already hold its total for this to be meaningful.
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives 51F from 51J, so d_51J_IVA_CAUSADO_HONORARIOS_ must run first in the same pass;
    ''' Exento and Gravado are cleared as in 51J.
    ''' </summary>
    Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' Two thirds of 51J with the sign flipped: a 51J of -160 gives -160 / 3 * 2 *
                    ' -1 = 106.67, so 51F comes out positive when 51J is negative.
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
                End If
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds concept 52 as the sum of five rate-based parts, each applied to a salary base and a
    ''' day count derived from the period's day concepts, and puts the PF plus Psind part into 52A
    ''' as well. A captured 52 short-circuits everything, and a worker whose daily salary is under
    ''' the threshold gets 52 set to 0.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DiasCotiza As Integer
        Dim iDiasMes As Integer
        Dim iDiasMesQuin As Integer
        Dim DiasACotizar As Integer
        Dim DiasSinInca As Integer
        Dim DNOCO As Integer
        Dim iTemp As Integer
        Dim DiasACotizarVEJCES As Integer
        Dim DiasACotizarVIVA As Integer
        Dim DiasACotizarRETI As Integer
        Dim DiasACotizarAAF As Integer
        Dim DiasACotizarCV As Integer
        Dim DiasACotizarCF As Integer
        Dim Dvig As Integer
        Dim Dpend As Integer
        Dim DAUS As Integer


        Dim iDiasCotVEJCES As Integer
        Dim iDiasCotVIVA As Integer
        Dim iDiasCotRETI As Integer
        Dim iDiasCotAAF As Integer

        Dim Psind As Double
        Dim PF As Double

        Dim Tot5 As Double
        Dim Tot6 As Double
        Dim Tot7 As Double
        Dim Tot8 As Double

        Dim FactorContrato As Double
        Dim TasaFactor As Double
        Dim SDT As Double
        Dim SM As Double
        Dim SBC As Double

        Dim PORCI As Double
        Dim PORCP As Double
        Dim PORCPC As Double
        Dim PORCPP As Double
        Dim PORCC As Double
        Dim iPORCC As Integer
        Dim PORCV As Double
        Dim iPORCV As Integer
        Dim PorcAAF As Double

        Dim TOPE0 As Double
        Dim TOPE25 As Integer
        Dim TOPE375 As Integer


        Dim TmpPERIODOS As Double
        Dim TmpSBC As Double
        Dim TmpVEJCES As Double
        Dim PorcVIVAPATR As Double
        Dim PorcRETIPATR As Double
        Dim PorcAAFPATR As Double

        Dim Rows As DataRow()
        Dim Row As DataRow
        Dim TmpSM As Double = 0
        Dim DiasMesValesDespensa As Double
        Dim SM_UMA_AAF As Double = 0

        Try
            With mCONCEPTOS

                ' Both the AAF base and TmpSM take the daily UMA, so every cap and the three-times
                ' floor below are measured in UMA units.
                SM_UMA_AAF = gPARAMS02.UMA_Diario
                TmpSM = gPARAMS02.UMA_Diario

                iDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))


                iDiasCotVEJCES = mANUALES("DAUS").AcumuladoMensual
                iDiasCotVEJCES = iDiasCotVEJCES - (mANUALES("DINCAP").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual)
                If iDiasMesQuin >= 7 Then
                    iDiasCotVEJCES = iDiasCotVEJCES - 7
                Else
                    iDiasCotVEJCES = 0
                End If


                ' DAUS is reduced by the DINCAP, DIASM and DIAST day totals; the result feeds
                ' iDiasCotVIVA and, subtracted again, the AAF and CV day counts.
                DAUS = .Item("DAUS").Total
                DAUS = DAUS - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                iDiasCotVIVA = iDiasCotVEJCES + DAUS
                iDiasCotVIVA = IIf(iDiasCotVIVA < 0, 0, iDiasCotVIVA)
                ' Dvig combines DVIG and DPEND, and is also the divisor of PROMVAR below, so a
                ' zero Dvig yields an infinite or undefined PROMVAR rather than an exception.
                Dvig = .Item("DVIG").Total + .Item("DPEND").Total
                iTemp = 0

                ' One extra day is added only when every condition holds: the month has 31 days,
                ' the period category starts with Q or M, the period closes the month, the
                ' worker's CategoriaFactor is C and PagoConfianza is on. VB And evaluates every
                ' operand, so none of these reads is skipped.
                If (iDiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M")) And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                    iTemp = 1
                End If


                Dim mConcepto As CLS_CONCEPTO = mCONCEPTOS("52")
                Dvig = Dvig + iTemp

                ' RETI, VEJCES and VIVA share one day count: Dvig minus DINCAP, DIASM and DIAST.
                ' For example Dvig 15 with 2 DINCAP days gives 13.
                DiasACotizarRETI = Dvig - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                DiasACotizarVEJCES = Dvig - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                DiasACotizarVIVA = Dvig - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                ' AAF and CV additionally subtract the net DAUS days, so with Dvig 15, DAUS net 3
                ' and 2 DINCAP days they get 10 while RETI gets 13.
                DiasACotizarAAF = Dvig - DAUS - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                DiasACotizarCV = Dvig - DAUS - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)


                ' Negative day counts are floored at 0 so no rate part below can turn negative
                ' through its day factor.
                DiasACotizarRETI = IIf(DiasACotizarRETI < 0, 0, DiasACotizarRETI)
                DiasACotizarVEJCES = IIf(DiasACotizarVEJCES < 0, 0, DiasACotizarVEJCES)
                DiasACotizarVIVA = IIf(DiasACotizarVIVA < 0, 0, DiasACotizarVIVA)

                DiasACotizarAAF = IIf(DiasACotizarAAF < 0, 0, DiasACotizarAAF)
                DiasACotizarCV = IIf(DiasACotizarCV < 0, 0, DiasACotizarCV)


                ' A captured 52 takes Cap1, else Cap2, else Cap3, else 0, whichever is first
                ' nonzero.
                If mConcepto.Capturado Then
                    If mConcepto.Cap1 <> 0 Then
                        mConcepto.Total = mConcepto.Cap1
                        ' Only the Cap1 case also adds the captured amount to DNOM's total; Cap2
                        ' and Cap3 leave DNOM alone.
                        .Item("DNOM").Total = .Item("DNOM").Total + mConcepto.Cap1
                    ElseIf mConcepto.Cap2 <> 0 Then
                        mConcepto.Total = mConcepto.Cap2
                    ElseIf mConcepto.Cap3 <> 0 Then
                        mConcepto.Total = mConcepto.Cap3
                    Else
                        mConcepto.Total = 0
                    End If
                    ' Leaving here skips the formula entirely, so 52A keeps whatever it held
                    ' before this call.
                    Exit Function
                End If
                ' Workers paid below SalarioMinimoDf times 1.0452 get 52 set to 0 and 52A is left
                ' unchanged.
                If mTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    'Anteriormente multiplicaba 1.0452 * DVAC y ahora se remplazo por 365
                    .Item("52").Total = 0

                Else

                    Dim DVAC As Double = .Item("DVAC").Total
                    Dim ACR14 As Double = .Item("21").Total
                    'Cambiamos a tomar el aguinaldo total

                    Dim PRIMA_VACACIONES As Double = .Item("30").Total

                    ' Tot5 spreads DVAC times the concept 21 amount plus the concept 30 amount
                    ' over 365 days.
                    Tot5 = ((DVAC * ACR14) + PRIMA_VACACIONES) / 365

                    Dim PROMVAR As Double
                    PROMVAR = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / Dvig
                    SBC = mTRABAJADOR.SueldoIntegrado

                    ' Picks the rate row with the latest FECHA not after the current moment; when
                    ' no row qualifies all rates stay 0 and so do all five parts.
                    Rows = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                    If Rows.Length > 0 Then

                        Row = Rows(0)

                        ' Each rate column falls back to 0 when null, so a missing column value
                        ' silences only its own part.
                        PORCC = IIf(Not IsDBNull(Row("cpt")), Row("cpt"), 0)
                        PORCP = IIf(Not IsDBNull(Row("pdt")), Row("pdt"), 0)
                        PORCPC = IIf(Not IsDBNull(Row("crpt")), Row("crpt"), 0)
                        PORCPP = IIf(Not IsDBNull(Row("ivt")), Row("ivt"), 0)
                        PORCV = IIf(Not IsDBNull(Row("cvt")), Row("cvt"), 0)
                        iPORCC = IIf(Not IsDBNull(Row("cvst")), Row("cvst"), 0)
                        iPORCV = IIf(Not IsDBNull(Row("ivst")), Row("ivst"), 0)
                    End If
                    ' Only the salary above three UMA is charged: SBC 500, UMA 100, PORCC 1 and 13
                    ' days give (500 - 300) * 0.01 * 13 = 26; a SBC under three UMA is floored to
                    ' 0.
                    Tot6 = (SBC - (TmpSM * 3)) * (PORCC / 100) * DiasACotizarRETI
                    If Tot6 < 0 Then Tot6 = 0
                    ' Tot7 and Tot8 apply their rates to the full SBC with no cap, over the VEJCES
                    ' and VIVA day counts.
                    Tot7 = (SBC * (PORCP / 100) * DiasACotizarVEJCES)
                    Tot8 = (SBC * (PORCPC / 100) * DiasACotizarVIVA)
                    ' PF uses the lesser of SueldoIntegrado and iPORCV times UMA as its daily
                    ' base, times PORCPP percent, over the AAF days.
                    If mTRABAJADOR.SueldoIntegrado >= (iPORCV * TmpSM) Then
                        PF = (TmpSM * iPORCV * (PORCPP / 100)) * DiasACotizarAAF
                    Else
                        PF = (mTRABAJADOR.SueldoIntegrado * (PORCPP / 100)) * DiasACotizarAAF
                    End If

                    ' Psind caps its base at iPORCC times UMA and applies PORCV percent over the
                    ' CV days.
                    If mTRABAJADOR.SueldoIntegrado >= (iPORCC * TmpSM) Then
                        Psind = (TmpSM * iPORCC * (PORCV / 100)) * DiasACotizarCV
                    Else
                        Psind = (mTRABAJADOR.SueldoIntegrado * (PORCV / 100)) * DiasACotizarCV
                    End If


                    If Tot6 < 0 Then Tot6 = 0

                    ' 52 is the sum of all five parts, and 52A repeats the PF plus Psind share so
                    ' later readers of 52A see that subset.
                    .Item("52").Total = (Tot6 + Tot7 + Tot8 + PF + Psind)
                    .Item("52A").Total = (PF + Psind)

                End If
            End With
        Catch ex As Exception
            ' The exception is only shown, so 52 and 52A may be left at values from before the
            ' failure.
            Windows.Forms.MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Prepares the same day counts as d_52_Imss with different rules, and in its captured case
    ''' sets 52 exactly as d_52_Imss does.
    ''' </summary>
    Function d_52_Imss_Especial(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DiasCotiza As Integer
        Dim iDiasMes As Integer
        Dim iDiasMesQuin As Integer
        Dim DiasACotizar As Integer
        Dim DiasSinInca As Integer
        Dim DNOCO As Integer
        Dim iTemp As Integer
        Dim DiasACotizarVEJCES As Integer
        Dim DiasACotizarVIVA As Integer
        Dim DiasACotizarRETI As Integer
        Dim DiasACotizarAAF As Integer
        Dim DiasACotizarCV As Integer
        Dim DiasACotizarCF As Integer
        Dim Dvig As Integer
        Dim Dpend As Integer
        Dim DAUS As Integer


        Dim iDiasCotVEJCES As Integer
        Dim iDiasCotVIVA As Integer
        Dim iDiasCotRETI As Integer
        Dim iDiasCotAAF As Integer

        Dim Psind As Double
        Dim PF As Double

        Dim Tot5 As Double
        Dim Tot6 As Double
        Dim Tot7 As Double
        Dim Tot8 As Double

        Dim FactorContrato As Double
        Dim TasaFactor As Double
        Dim SDT As Double
        Dim SM As Double
        Dim SBC As Double

        Dim PORCI As Double
        Dim PORCP As Double
        Dim PORCPC As Double
        Dim PORCPP As Double
        Dim PORCC As Double
        Dim iPORCC As Integer
        Dim PORCV As Double
        Dim iPORCV As Integer
        Dim PorcAAF As Double

        Dim TOPE0 As Double
        Dim TOPE25 As Integer
        Dim TOPE375 As Integer


        Dim TmpPERIODOS As Double
        Dim TmpSBC As Double
        Dim TmpVEJCES As Double
        Dim PorcVIVAPATR As Double
        Dim PorcRETIPATR As Double
        Dim PorcAAFPATR As Double

        Dim Rows As DataRow()
        Dim Row As DataRow
        Dim TmpSM As Double


        Dim DiasMesValesDespensa As Double


        Try
            With mCONCEPTOS
                ' Here TmpSM is the SalarioMinimoDf parameter and TmpSBC comes from
                ' GetSalarioMinimo_, whereas d_52_Imss takes both UMA values.
                TmpSM = gPARAMS02.SalarioMinimoDf
                TmpSBC = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                iDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                iDiasCotVEJCES = mANUALES("DAUS").AcumuladoMensual
                iDiasCotVEJCES = iDiasCotVEJCES - (mANUALES("DINCAP").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual)
                If iDiasMesQuin >= 7 Then
                    iDiasCotVEJCES = iDiasCotVEJCES - 7
                Else
                    iDiasCotVEJCES = 0
                End If


                DAUS = .Item("DAUS").Total
                DAUS = DAUS - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                iDiasCotVIVA = iDiasCotVEJCES + DAUS
                iDiasCotVIVA = IIf(iDiasCotVIVA < 0, 0, iDiasCotVIVA)
                Dvig = .Item("DVIG").Total + .Item("DPEND").Total
                iTemp = 0
                ' Unlike d_52_Imss, only a Q category qualifies and the worker test uses the first
                ' letter of the trimmed TipoTrabajador.
                If (iDiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q") And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    iTemp = 1
                End If


                Dim mConcepto As CLS_CONCEPTO = mCONCEPTOS("52")


                ' Here DAUS net days are added to Dvig for RETI, VEJCES and VIVA, and iTemp is
                ' added directly; Dvig 15, DAUS net 3, 2 DINCAP days and iTemp 1 give 17.
                DiasACotizarRETI = Dvig + DAUS - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total) + iTemp
                DiasACotizarVEJCES = Dvig + DAUS - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total) + iTemp
                DiasACotizarVIVA = Dvig + DAUS - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total) + iTemp

                ' AAF and CV leave DAUS out: the same inputs give 15 - 2 + 1 = 14.
                DiasACotizarAAF = Dvig - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total) + iTemp
                DiasACotizarCV = Dvig - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total) + iTemp


                DiasACotizarRETI = IIf(DiasACotizarRETI < 0, 0, DiasACotizarRETI)
                DiasACotizarVEJCES = IIf(DiasACotizarVEJCES < 0, 0, DiasACotizarVEJCES)
                DiasACotizarVIVA = IIf(DiasACotizarVIVA < 0, 0, DiasACotizarVIVA)

                DiasACotizarAAF = IIf(DiasACotizarAAF < 0, 0, DiasACotizarAAF)
                DiasACotizarCV = IIf(DiasACotizarCV < 0, 0, DiasACotizarCV)


                ' Same Cap1, Cap2, Cap3 precedence as d_52_Imss, with only Cap1 added to DNOM.
                If mConcepto.Capturado Then
                    If mConcepto.Cap1 <> 0 Then
                        mConcepto.Total = mConcepto.Cap1
                        .Item("DNOM").Total = .Item("DNOM").Total + mConcepto.Cap1
                    ElseIf mConcepto.Cap2 <> 0 Then
                        mConcepto.Total = mConcepto.Cap2
                    ElseIf mConcepto.Cap3 <> 0 Then
                        mConcepto.Total = mConcepto.Cap3
                    Else
                        mConcepto.Total = 0
                    End If




                    Exit Function
                End If

            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 52A takes Cap1; otherwise the total already in 52A, such as the PF plus Psind
    ''' share from d_52_Imss, is kept.
    ''' </summary>
    Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCpts = mCONCEPTOS
            If mCpts("52A").Capturado Then
                mCpts("52A").Total = mCpts("52A").Cap1
            End If
            ' Exento and Gravado are cleared whether or not 52A was captured.
            mCpts("52A").Exento = 0
            mCpts("52A").Gravado = 0
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 52D changes its total only when captured, keeping any prior value otherwise, and always has
    ''' its Exento and Gravado cleared.
    ''' </summary>
    Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCpts = mCONCEPTOS
            If mCpts("52D").Capturado Then
                mCpts("52D").Total = mCpts("52D").Cap1
            End If
            mCpts("52D").Exento = 0
            mCpts("52D").Gravado = 0
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps 53 and 45 in step: a captured value is written to both, otherwise 53 copies 45.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    ' Writing Cap1 into 45 overwrites whatever concept 45 held, so code that reads
                    ' 45 afterwards, such as PROMVAR in d_52_Imss, sees the captured amount.
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total

                End If

            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 53A follows the same pattern as 52A: Cap1 when captured, prior total otherwise, and both
    ''' splits always cleared.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCpts = mCONCEPTOS
            If mCpts("53A").Capturado Then
                mCpts("53A").Total = mCpts("53A").Cap1
            End If
            mCpts("53A").Exento = 0
            mCpts("53A").Gravado = 0
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 53B changes; otherwise its total is left as is, and its splits are not
    ''' touched.
    ''' </summary>
    Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as 53B: 53C takes Cap1 when captured and is otherwise left unchanged.
    ''' </summary>
    Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Derives 53D from 53, so d_53_VALES_DESPENSA_ must run first for the formula to see the
    ''' current 53.
    ''' </summary>
    Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                Else
                    ' A 53 of 2000 gives 2000 * 0.001 = 2.
                    .Item("53D").Total = .Item("53").Total * 0.001
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 54 and 54A together, either from a nonzero captured Cap1 or by copying concept 42.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    ' A captured 54 with Cap1 equal to 0 changes neither 54 nor 54A, so their
                    ' earlier totals remain.
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total

                    ' For cheque payrolls the copied amounts are replaced with 0, but a captured
                    ' value is never zeroed because this check sits only in the formula branch.
                    If mPERIODO.TipoNomina = TIPO_NOMINA.CHEQUE Then
                        .Item("54").Total = 0
                        .Item("54A").Total = 0
                    End If

                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 54D is set only from a captured Cap1; otherwise its prior total stays.
    ''' </summary>
    Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses a captured 55 directly, otherwise delegates the amount to
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia using totals already computed this period.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    Dim SubsidioEmpleado As Double = 0
                    ' The subsidy passed on is the sum of 51, 51B and 51C, so those concepts must
                    ' be computed before this method.
                    SubsidioEmpleado = .Item("51").Total + .Item("51B").Total + .Item("51C").Total
                    mTRABAJADOR.LoadKardexBasico()


                    ' LoadKardexBasico runs first on the worker; the call then receives PERC as
                    ' the perceptions total, the subsidy sum, 51A, 52 and five trailing zeros.
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania _
                                                                                                , mTRABAJADOR.Clave _
                                                                                                , mPERIODO.TipoNomina _
                                                                                                , mPERIODO.Clave _
                                                                                                , .Item("PERC").Total _
                                                                                                , SubsidioEmpleado _
                                                                                                , .Item("51A").Total _
                                                                                                , .Item("52").Total _
                                                                                                , 0, 0, 0, 0, 0)

                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function


End Class
