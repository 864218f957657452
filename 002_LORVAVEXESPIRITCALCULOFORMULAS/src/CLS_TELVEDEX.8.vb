' Computes the totals of payroll deduction concepts for one worker and period, each method reading
' and writing entries of the shared concepts collection by key, such as "51B", "52" or "56". Most
' methods follow one pattern: when a concept is marked captured, its total comes from the captured
' values Cap1 to Cap3; otherwise it is derived from other concepts' totals, balances, rate tables
' or the global parameters in gPARAMS02. Call order matters because totals feed each other: 53
' reads or overwrites 45, 54 reads 42, 55 reads 52, and 53A, 53B and 55A add into PGR1. Each
' method catches its own errors and shows them in a message box.
#Region "Imports"

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

#End Region

Partial Public Class CLS_TELVEDEX : Implements I_FORMULARIO

#Region "Percepciones"

    ''' <summary>
    ''' Sets concept 51D only when it is captured: a zero Cap3 takes Cap1 as the total, while any
    ''' nonzero Cap3 forces a total of 0.01, so Cap1 = 250 with Cap3 = 1 gives 0.01. When not
    ''' captured, the total is left as it was.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim oConcepto As CLS_CONCEPTO = mCONCEPTOS.Item("51D")
            If oConcepto.Capturado = True Then
                If oConcepto.Cap3 = 0 Then
                    oConcepto.Total = oConcepto.Cap1
                Else
                    oConcepto.Total = 0.01
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the total of 51B, whatever the captured
    ''' flag says. For example, Cap1 = 0, Cap2 = 150 and Cap3 = 80 give 150. When all three are
    ''' zero, the existing total is kept.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 51C comes either from its captured Cap1 or from the pending balances recorded for
    ''' 51C, with each balance adding at most its per-period discount to the total.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS

                ' A captured entry overrides the balances completely: the total becomes Cap1 (or 0
                ' when Cap1 is zero) and the method returns before any balance is read.
                If .Item("51C").Capturado Then
                    If .Item("51C").Cap1 <> 0 Then
                        .Item("51C").Total = .Item("51C").Cap1
                    Else
                        .Item("51C").Total = 0
                    End If
                    Exit Function
                End If

                ' With no balance collection, or no balance row keyed "51C", nothing is added and
                ' the total keeps its prior value.
                If mSALDOS IsNot Nothing Then
                    Dim SALDO As Double
                    For Each oSaldo As CLS_SALDOS In mSALDOS
                        If oSaldo.ClaveConcepto = "51C" Then

                            ' SALDO is what would remain of this balance after this period's
                            ' discount is taken.
                            SALDO = (oSaldo.Saldo - oSaldo.Descuento)

                            With mCONCEPTOS.Item("51C")
                                ' A positive remainder charges the full discount and keeps the
                                ' remainder as the new balance; otherwise only what is left is
                                ' charged and the balance drops to zero. So Saldo 500 with
                                ' Descuento 200 charges 200 and leaves 300, while Saldo 150 with
                                ' Descuento 200 charges 150 and leaves 0. Because Total uses +=,
                                ' several matching rows add up, but the Saldo field keeps only the
                                ' remainder of the last one.
                                .Total += IIf(SALDO > 0, oSaldo.Descuento, oSaldo.Saldo)
                            End With
                            mCONCEPTOS.Item("51C").Saldo = IIf(SALDO > 0, SALDO, 0)

                        End If
                    Next
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same first-nonzero rule as 51B to 51E: Cap1, then Cap2, then Cap3. The total is
    ''' left untouched when all three are zero.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Computes concept 52 as the sum of five contribution terms. Each term is a percentage of the
    ''' worker's integrated salary (capped, or reduced by a floor, in some terms) times a count of
    ''' days. The percentages come from the latest dbPORCIMSS row in effect at the period start. A
    ''' captured Cap1 overrides the computation, and workers whose daily salary is at or below
    ''' SalarioMinimoDf get zero.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mDESCUENTOS As CLS_COLLECTION_CONCEPTOS
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mPeriodo02 As CLS_PERIODO

            With mCONCEPTOS
                mDESCUENTOS = mCONCEPTOS
                mPeriodo02 = mPERIODO
            End With


            Dim nDAUS As Double                                                     'dias ausentismo
            Dim DAUS As Double
            Dim nFALTIMSS As Double
            Dim DIASC As Double
            Dim DIASNOCOMPUTABLES As Double

            Dim DiasComputablesSC_MI As Double
            Dim DiasComputablesSC_Ent As Double
            Dim DiasComputablesSC_SeCont As Double
            Dim DiasComputablesSC_MI1 As Double
            Dim DiasComputablesSC_Ent1 As Double
            Dim DiasNoComputablesTOTAL As Double
            Dim SumaDiasMaternidadLic As Double
            Dim DiasComputablesTotal As Double

            Dim mRg_Porc() As DataRow
            Dim nPorcDedTope As Double
            Dim nPorcIP_SUPERA_TOPE As Double
            Dim nPorcGUARDERIA As Double
            Dim nPorcGUARDERIA_IP As Double
            Dim nPorcINVALIDEZ As Double
            Dim SMP As Integer
            Dim SMT As Integer

            Dim nUMA As Double
            Dim nUMA01 As Double
            Dim SDIBase As Double
            Dim DSDBC_ENTEROS As Double
            Dim SDIBC_SIN_DSDB As Double

            Dim IPP As Double
            Dim IMSS_IP As Double
            Dim IMSS_INVALIDEZ As Double
            Dim IMSSEyM02 As Double
            Dim IMSSEyM As Double

            ' nUMA is the daily UMA parameter. It serves both as the unit of the floor deducted in
            ' IPP and as the unit of the SMT and SMP caps.
            nUMA = gPARAMS02.UMA_Diario
            nUMA01 = gPARAMS02.UMA_Diario


            ' DIASMES is the number of days in the month of the period start.
            Dim DIASMES As Double = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            DAUS = mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASP").AcumuladoMensual
            DAUS -= mANUALES.Item("DINCAP").AcumuladoMensual + mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual
            If nFALTIMSS >= 7 Then
                DAUS -= 7
            Else
                DAUS = 0
            End If


            DIASC = mCONCEPTOS.Item("DAUS").Total
            nDAUS = DAUS + DIASC


            nDAUS = IIf(nDAUS < 0, 0, nDAUS)

            ' DIASNOCOMPUTABLES sums the period's day concepts DVIG, DVAC, DPEND, DIASC, SEPD,
            ' DFXV and DPXP. It is the base count from which every day count used in the five
            ' terms is derived.
            DIASNOCOMPUTABLES = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DFXV").Total + mCONCEPTOS.Item("DPXP").Total

            ' PAGO SEMANA DE Confianza
            Dim PPSC As Double = 0

            '' pago de semana confianza
            If DIASMES = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin() = True And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then PPSC = 1

            mCONCEPTO = mCONCEPTOS.Item("52")

            ' Each of the three SC day counts removes the DINCAP, DIASM and DIAST days from the
            ' base; they are equal and feed IPP, IMSS_IP and IMSS_INVALIDEZ respectively. For
            ' example, a base of 15 with 3 DINCAP days gives 12.
            DiasComputablesSC_MI = DIASNOCOMPUTABLES - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
            DiasComputablesSC_Ent = DIASNOCOMPUTABLES - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
            DiasComputablesSC_SeCont = DIASNOCOMPUTABLES - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)

            ' The two counts ending in 1 also remove DIASC, which at this point holds the total of
            ' the DAUS concept read above, not the DIASC concept. With a base of 15, DAUS 2 and
            ' DINCAP 3, they give 10, and they feed the two capped terms.
            DiasComputablesSC_MI1 = DIASNOCOMPUTABLES - DIASC - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
            DiasComputablesSC_Ent1 = DIASNOCOMPUTABLES - DIASC - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)


            ' A captured concept takes Cap1 directly and skips every rate lookup.
            If mCONCEPTO.Capturado = True Then
                mCONCEPTO.Total = mCONCEPTO.Cap1
            Else
                ' At or below the minimum-salary parameter no contribution is computed: 52 is set
                ' to 0 and 52A is left as it was.
                If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mCONCEPTOS.Item("52").Total = 0
                Else
                    DSDBC_ENTEROS = (mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("30").Total) / 365
                    SDIBC_SIN_DSDB = (mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + mCONCEPTOS.Item("18").Total + mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total) / DIASNOCOMPUTABLES

                    SDIBase = mTRABAJADOR.SueldoIntegrado

                    ' The FECHA filter plus the descending sort make row 0 the most recent rate
                    ' row dated on or before the period start. The date is written MM/dd/yyyy in
                    ' the invariant culture because DataTable expressions read #...# date literals
                    ' in that form. If no row qualifies, every percentage and cap stays 0, so the
                    ' computed total is 0.
                    mRg_Porc = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    If mRg_Porc.Length > 0 Then
                        With mRg_Porc(0)
                            ' A null column falls back to 0, which makes the matching term zero
                            ' instead of raising an error.
                            nPorcDedTope = IIf(Not IsDBNull(.Item("cpt")), .Item("cpt"), 0)         'PORCENTAJE DEDUCION TOPE
                            nPorcIP_SUPERA_TOPE = IIf(Not IsDBNull(.Item("pdt")), .Item("pdt"), 0) 'PORCENTAJE DEDUCCION IP CUANDO SUPERA EL TOPE
                            nPorcGUARDERIA = IIf(Not IsDBNull(.Item("crpt")), .Item("crpt"), 0)   'PORCENTAJE DEDUCCION GUARDERIAS
                            nPorcGUARDERIA_IP = IIf(Not IsDBNull(.Item("ivt")), .Item("ivt"), 0)  'PORCENTAJE DEDUCCION IP
                            nPorcINVALIDEZ = IIf(Not IsDBNull(.Item("cvt")), .Item("cvt"), 0)    'PORCENTAJE DEDUCCION INVALIDEZ

                            ' SMP and SMT are Integer, so the table values are converted to whole
                            ' numbers of UMAs before they serve as caps.
                            SMP = IIf(Not IsDBNull(.Item("cvst")), .Item("cvst"), 0)              'SALARIO MINIMO PATRON
                            SMT = IIf(Not IsDBNull(.Item("ivst")), .Item("ivst"), 0)              'SALARIO MINIMO TOPE
                        End With
                    End If

                    DiasNoComputablesTOTAL = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("SEPD").Total + PPSC + mCONCEPTOS.Item("DFXV").Total + mCONCEPTOS.Item("DPXP").Total
                    SumaDiasMaternidadLic = mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total

                    If mPeriodo02.Categoria = "QUINCENAL" And SumaDiasMaternidadLic >= 15 Then DiasNoComputablesTOTAL = DiasNoComputablesTOTAL - PPSC

                    DiasComputablesTotal = (mCONCEPTOS.Item("DAUS").Total - SumaDiasMaternidadLic)

                    DiasNoComputablesTOTAL = IIf(DiasNoComputablesTOTAL <= 0, 0, DiasNoComputablesTOTAL)
                    SumaDiasMaternidadLic = IIf(SumaDiasMaternidadLic <= 0, 0, SumaDiasMaternidadLic)
                    DiasComputablesTotal = IIf(DiasComputablesTotal <= 0, 0, DiasComputablesTotal)

                    If DiasNoComputablesTOTAL < SumaDiasMaternidadLic + DiasComputablesTotal Then SumaDiasMaternidadLic = 0

                    ' IPP charges only the part of the integrated salary above three UMAs. For
                    ' example, SDI 500, UMA 100, cpt 0.4 and 15 days give (500 - 300) * 0.004 * 15
                    ' = 12. Below three UMAs the result would be negative, so it is clamped to 0.
                    IPP = (SDIBase - nUMA * 3) * (nPorcDedTope / 100) * DiasComputablesSC_MI
                    If IPP < 0 Then IPP = 0
                    ' These two terms apply their percentages to the whole integrated salary, with
                    ' no cap.
                    IMSS_IP = SDIBase * (nPorcIP_SUPERA_TOPE / 100) * DiasComputablesSC_Ent
                    IMSS_INVALIDEZ = SDIBase * (nPorcGUARDERIA / 100) * DiasComputablesSC_SeCont

                    ' The base is capped at SMT UMAs. With SMT 25 and UMA 100, an integrated
                    ' salary of 3000 is charged on 2500, while one of 2000 is charged on 2000.
                    If mTRABAJADOR.SueldoIntegrado >= SMT * nUMA Then
                        IMSSEyM02 = nUMA * SMT * (nPorcGUARDERIA_IP / 100) * DiasComputablesSC_MI1
                    Else
                        IMSSEyM02 = mTRABAJADOR.SueldoIntegrado * (nPorcGUARDERIA_IP / 100) * DiasComputablesSC_MI1
                    End If

                    ' Applies the same cap using SMP and the cvt percentage, over the day count
                    ' that excludes DAUS days.
                    If mTRABAJADOR.SueldoIntegrado >= SMP * nUMA Then
                        IMSSEyM = nUMA * SMP * (nPorcINVALIDEZ / 100) * DiasComputablesSC_Ent1
                    Else
                        IMSSEyM = mTRABAJADOR.SueldoIntegrado * (nPorcINVALIDEZ / 100) * DiasComputablesSC_Ent1
                    End If

                    If IPP < 0 Then IPP = 0

                    ' 52A is zeroed on this computed path only; the captured and below-minimum
                    ' paths leave it unchanged.
                    mCONCEPTOS.Item("52").Total = IPP + IMSS_IP + IMSS_INVALIDEZ + IMSSEyM02 + IMSSEyM
                    mCONCEPTOS.Item("52A").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Keeps concepts 53 and 45 equal. A captured Cap1 is written to both, overwriting 45 for
    ''' anything that reads it later. Otherwise 53 copies the current total of 45, so 45 must
    ''' already be computed.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("53").Capturado = True Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' A captured Cap1 replaces the total. In every case the total, whether captured or already
    ''' present, is added to PGR1 and booked as fully taxable (Exento 0, Gravado equal to Total).
    ''' Because PGR1 accumulates, running this method twice in one calculation adds the amount
    ''' twice.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then .Item("53A").Total = .Item("53A").Cap1
                .Item("PGR1").Total += .Item("53A").Total
                .Item("53A").Exento = 0
                .Item("53A").Gravado = .Item("53A").Total - .Item("53A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as 53A for 53B: an optional captured Cap1, then the total is added
    ''' into PGR1 and booked as fully taxable.
    ''' </summary>
    Public Function d_53B_C_SINDICAL_ORDINARIA(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then .Item("53B").Total = .Item("53B").Cap1
                .Item("PGR1").Total += .Item("53B").Total
                .Item("53B").Exento = 0
                .Item("53B").Gravado = .Item("53B").Total - .Item("53B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_C_SINDICAL_ORDINARIA : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured entry changes 53C, taking Cap1; otherwise its total is left as it was.
    ''' </summary>
    Public Function d_53C_CUOTASINDPRODEFUNCION(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPERIODO02 As CLS_PERIODO
                Dim mTRABAJADOR02 As CLS_TRABAJADORc

                mTRABAJADOR02 = mTRABAJADOR
                mPERIODO02 = mPERIODO

                If .Item("53C").Capturado Then .Item("53C").Total = .Item("53C").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_CUOTASINDPRODEFUNCION : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 54 and its companion 54A always receive the same value. A captured entry with a zero
    ''' Cap1 returns without touching either, and a nonzero Cap1 goes to both. An uncaptured entry
    ''' copies the total of 42, which must be computed first.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 = 0 Then
                        Exit Function
                    Else
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 55 is either the captured Cap1 or the result of
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia. That call receives the company, worker and period
    ''' keys, the payroll type, and the current totals of PERC, 51, 51A and 52, followed by five
    ''' zero amounts, so those four concepts must be computed before this one.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mPERIODO02 As CLS_PERIODO
                Dim mTRABAJADOR02 As CLS_TRABAJADORc

                mTRABAJADOR02 = mTRABAJADOR

                mPERIODO02 = mPERIODO

                If .Item("55").Capturado = True Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    ' LoadKardexBasico is called on the worker before the calculation, and only on
                    ' the uncaptured path.
                    mTRABAJADOR02.LoadKardexBasico()

                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR02.ClaveCompania, _
                                                                               mTRABAJADOR02.Clave, _
                                                                               mPERIODO02.TipoNomina, _
                                                                               mPERIODO02.Clave, _
                                                                               .Item("PERC").Total, _
                                                                               .Item("51").Total, _
                                                                               .Item("51A").Total, _
                                                                               .Item("52").Total, _
                                                                               0, _
                                                                               0, _
                                                                               0, _
                                                                               0, _
                                                                               0)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same captured-then-accumulate pattern as 53A: the 55A total is added to PGR1 and
    ''' booked as fully taxable.
    ''' </summary>
    Public Function d_55A_PENSION_ALIMENTICIA2(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("55A").Capturado = True Then .Item("55A").Total = .Item("55A").Cap1
                .Item("PGR1").Total += .Item("55A").Total

                .Item("55A").Exento = 0
                .Item("55A").Gravado = .Item("55A").Total - .Item("55A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("d_55A_PENSION_ALIMENTICIA2 : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Computes concept 56 from captured values or from the worker's credit settings. On the
    ''' uncaptured path, a movement type of 1 gives 0. Otherwise credit types 1 to 4 charge a
    ''' percentage, a fixed amount, or a multiple of a daily base, each scaled by a count of charged
    ''' days. Any other credit type leaves the total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim nINFO As Double
            Dim mPERIODO02 As CLS_PERIODO
            Dim mANUALES02 As CLS_COLLECTION_CONCEPTOS
            Dim nDeterminaDescuentosInfo As Double = 0
            Dim rgFaltas02() As DataRow
            Dim mRg02() As DataRow
            Dim n_DiasTope As Double
            Dim mTRABAJADOR02 As CLS_TRABAJADORc
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim n_DiasInfo As Double
            Dim nDIASC As Integer
            Dim n_UMA_Diario As Double
            Dim n_rap_smdf_diario As Double
            Dim nADDITION As Double

            mPERIODO02 = mPERIODO
            mANUALES02 = mANUALES
            mTRABAJADOR02 = mTRABAJADOR

            ' n_DiasTope starts as the number of days in the month of the period start. On the
            ' computed path it is replaced by the worker's DiasTopeInfonavit.
            n_DiasTope = DateTime.DaysInMonth(mPERIODO02.FechaInicial.Year, mPERIODO02.FechaInicial.Month)
            mCONCEPTO = mCONCEPTOS.Item("56")

            ' Unlike 56A, a captured entry with all three values zero sets the total to 0 instead
            ' of keeping the old total.
            If mCONCEPTO.Capturado = True Then
                If mCONCEPTO.Cap1 <> 0 Then                       'Valor Infonavit
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then               'Cuota
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then               'Porcentaje
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        Dim n_D_Faltas As String

                        ' In proportional mode the charged days are the worker's own day count
                        ' plus DFXV, minus one day per absence row of type F, O, P, R or S and per
                        ' incapacity row of type I, M or T dated from the credit start to the
                        ' period end. The result is floored at 0, so 15 days with 2 absences and 1
                        ' incapacity row give 12.
                        If mTRABAJADOR.InfonavitProporcional = True Then
                            n_DiasInfo = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS.Item("DFXV").Total
                            n_D_Faltas = "(cve146='" & mTRABAJADOR02.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR02.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO02.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            rgFaltas02 = gdtFALTAS.Select(n_D_Faltas)
                            nDIASC = rgFaltas02.Length

                            n_D_Faltas = "(CLAVE_TRABAJADOR='" & mTRABAJADOR02.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR02.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO02.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            rgFaltas02 = gdtINCAPACIDADES.Select(n_D_Faltas)
                            nDIASC += rgFaltas02.Length

                            n_DiasInfo -= nDIASC

                            If n_DiasInfo <= 0 Then n_DiasInfo = 0

                        Else
                            ' Otherwise the days are the period's DVIG, DVAC, DIASC, DPEND, SEPD
                            ' and DFXV totals minus the DAUS and DINCAP totals, with no floor
                            ' applied.
                            n_DiasInfo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + _
                                         mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DFXV").Total

                            n_DiasInfo -= mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DINCAP").Total

                        End If

                        n_DiasTope = mTRABAJADOR.DiasTopeInfonavit

                        ' Types 1 and 4 charge a percentage of the integrated salary for each
                        ' charged day.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                            If mTRABAJADOR02.FechaOtorgamiento <= "30/1/1998" Then
                                n_UMA_Diario = gPARAMS02.UMA_Diario
                                ' n_rap_smdf_diario is the integrated salary expressed in UMAs.
                                ' The table row whose range holds it (lower bound exclusive, upper
                                ' bound inclusive) supplies the percentage from its 20%, 25% or
                                ' 30% column according to ValorCredito; any other ValorCredito is
                                ' used as the percentage itself. If no row matches, the percentage
                                ' stays 0 and so does the total.
                                n_rap_smdf_diario = mTRABAJADOR02.SueldoIntegrado / n_UMA_Diario
                                mRg02 = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & n_rap_smdf_diario & " AND Rango_superior >= " & n_rap_smdf_diario)
                                If mRg02.Length > 0 Then

                                    If mTRABAJADOR02.ValorCredito = 20 Then
                                        nDeterminaDescuentosInfo = mRg02(0).Item("20%")
                                    ElseIf mTRABAJADOR02.ValorCredito = 25 Then
                                        nDeterminaDescuentosInfo = mRg02(0).Item("25%")
                                    ElseIf mTRABAJADOR02.ValorCredito = 30 Then
                                        nDeterminaDescuentosInfo = mRg02(0).Item("30%")
                                    Else
                                        nDeterminaDescuentosInfo = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                ' Outside the dated branch, ValorCredito is taken directly as the
                                ' percentage.
                                nDeterminaDescuentosInfo = mTRABAJADOR.ValorCredito
                            End If

                            ' For example, a percentage of 20, an integrated salary of 400 and 15
                            ' days give 20 * 400 * 15 / 100 = 1200.
                            mCONCEPTO.Total = ((nDeterminaDescuentosInfo * (mTRABAJADOR.SueldoIntegrado * n_DiasInfo)) / 100)
                            nINFO = mTRABAJADOR.SueldoIntegrado * n_DiasTope * (nDeterminaDescuentosInfo / 100)

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 spreads the fixed ValorCredito over n_DiasTope days. For
                            ' example, 3000 over 30 days, charged for 15 days, gives 1500.
                            mCONCEPTO.Total = ((mTRABAJADOR.ValorCredito / n_DiasTope) * n_DiasInfo)
                            nINFO = mTRABAJADOR.ValorCredito
                            nINFO = (nINFO / 30) * n_DiasTope

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' Type 3 takes the daily UMA when Aplica_Uma is "SI" and the minimum
                            ' salary otherwise, multiplies it by ValorCredito and by 2, and
                            ' spreads the result over the period's Dias_Bim. For example, base
                            ' 100, ValorCredito 10, Dias_Bim 61 and 15 days give 2000 / 61 * 15,
                            ' about 491.80.
                            nADDITION = IIf(mTRABAJADOR02.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            mCONCEPTO.Total = ((nADDITION * mTRABAJADOR.ValorCredito * 2) / mPERIODO02.Dias_Bim) * n_DiasInfo
                            nINFO = nADDITION * mTRABAJADOR.ValorCredito
                            nINFO = (nINFO / 30) * n_DiasTope
                        End If
                    End If
                Else
                    ' A movement type of 1 zeroes the total whatever the credit type.
                    mCONCEPTO.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first-nonzero rule of 51B to 56A, reading Cap1, then Cap2, then Cap3 whatever
    ''' the captured flag says. The total is left untouched when all three are zero.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then                       'Valor Infonavit
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then               'Cuota
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then               'Porcentaje
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

#End Region


End Class
