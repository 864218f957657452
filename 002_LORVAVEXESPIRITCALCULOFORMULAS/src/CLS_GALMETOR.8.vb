' Computes payroll deduction concepts for one worker and period by reading and writing entries of
' a shared concept collection keyed by codes such as "51J" or "52". Each method first checks
' whether the concept was captured by hand and, if so, takes its Total from a captured value;
' otherwise it derives the Total from other concepts' totals, global parameters or a rate table,
' or leaves it untouched. Several results feed one another: 51F reads 51J, which reads 01A; 53D
' reads 53; 55 reads 52 and PERC. Those sources must be computed before their readers. Each method
' catches its own exceptions and shows them in a message box, so a failure leaves any totals
' already written in place and the caller continues.
Imports System.Windows.Forms

Partial Public Class CLS_GALMETOR
    Implements I_FORMULARIO


#Region " ESPECIFICO / TIPO DE CALCULO "
    ''' <summary>
    ''' When captured, Cap1 becomes the Total; otherwise the existing Total is kept. Exento and
    ''' Gravado are zeroed in both cases, so this concept never contributes an exempt or taxable
    ''' part.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            moCONCEPTOS = mCONCEPTOS

            If moCONCEPTOS.Item("51I").Capturado Then
                moCONCEPTOS.Item("51I").Total = moCONCEPTOS.Item("51I").Cap1
            End If

            moCONCEPTOS.Item("51I").Exento = 0
            moCONCEPTOS.Item("51I").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try

    End Function

    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            moCONCEPTOS = mCONCEPTOS

            If moCONCEPTOS.Item("51J").Capturado Then
                moCONCEPTOS.Item("51J").Total = moCONCEPTOS.Item("51J").Cap1
            Else
                ' Without a capture the amount is 16% of concept 01A, stored as a negative value;
                ' for example, an 01A total of 10,000 gives -1,600. 01A must already hold its
                ' final total.
                moCONCEPTOS.Item("51J").Total = moCONCEPTOS.Item("01A").Total * 0.16# * -1
            End If

            moCONCEPTOS.Item("51J").Exento = 0
            moCONCEPTOS.Item("51J").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try

    End Function

    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            moCONCEPTOS = mCONCEPTOS

            If moCONCEPTOS.Item("51F").Capturado Then
                moCONCEPTOS.Item("51F").Total = moCONCEPTOS.Item("51F").Cap1
            Else
                ' Two thirds of the 51J total with the sign flipped. A computed 51J of -1,600
                ' becomes 1,066.67 here, so this must run after d_51J_IVA_CAUSADO_HONORARIOS_.
                moCONCEPTOS.Item("51F").Total = moCONCEPTOS.Item("51J").Total / 3 * 2 * -1
            End If

            moCONCEPTOS.Item("51F").Exento = 0
            moCONCEPTOS.Item("51F").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try

    End Function

    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim ldbDAUS As Integer, ldbDIAST As Integer,
        ldbDVEN As Integer, lblnAjusteAntiguedad7dias As Integer, moCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ldblEXCADM As Double

        Try
            moCONCEPTOS = mCONCEPTOS
            Dim moPERIODO As CLS_PERIODO = mPERIODO
            Dim moTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim moANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim ldblUMA As Double
            Dim ldblUMA_Act As Double

            ldblUMA_Act = gPARAMS02.UMA_Diario 'UMA por que Imss tope UMA
            ldblUMA = gPARAMS02.UMA_Diario

            Dim ldbDAUSItoBE As Integer,
            ldbDIASMItoBE As Integer, ldblBE As Double,
            ldblEXCG As Double
            Dim ldblUMA_Ant As Double

            Dim ldbDMES As Integer
            ' Number of days in the month of the period's start date; it is only used to decide
            ' the one-day adjustment below.
            ldbDMES = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ldbDAUSItoBE = moANUALES.Item("DAUS").AcumuladoMensual

            ' Accumulated monthly days from the annual collection, minus the accumulated DINCAP,
            ' DIASM and DIAST days.
            ldbDAUSItoBE -= (moANUALES.Item("DINCAP").AcumuladoMensual + moANUALES.Item("DIASM").AcumuladoMensual + moANUALES.Item("DIAST").AcumuladoMensual)

            If ldbDAUS >= 7 Then
                ldbDAUSItoBE -= 7
            Else
                ldbDAUSItoBE = 0
            End If


            ' ldbDIAST is reused here as this period's DAUS minus its DINCAP, DIASM and DIAST
            ' days. It is later subtracted again from the effective-day counts.
            ldbDIAST = moCONCEPTOS.Item("DAUS").Total
            ldbDIAST -= (moCONCEPTOS.Item("DINCAP").Total + moCONCEPTOS.Item("DIASM").Total + moCONCEPTOS.Item("DIAST").Total)

            ldbDVEN = ldbDAUSItoBE + ldbDIAST

            ldbDVEN = IIf(ldbDVEN < 0, 0, ldbDVEN)

            Dim ldbDIASVAC As Integer, ldbDIAEFECTD As Integer,
                ldbDIAIMSSD_BE As Integer, ldbDIAIMSSD As Integer,
            ldbDIASAGUI As Integer, ldbDIAEFECTD_CV As Integer

            ' The base day count for every contribution branch is DVIG plus DPEND.
            ldbDIASVAC = moCONCEPTOS.Item("DVIG").Total + moCONCEPTOS.Item("DPEND").Total

            Dim lbdProporcional As Integer

            lblnAjusteAntiguedad7dias = 0

            ' Adds one extra day only when all of these hold: the month has 31 days, the period
            ' category starts with Q or M, the period closes the month, the worker's category
            ' factor is "C", and the PagoConfianza parameter is on.
            If ldbDMES = 31 _
               And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") _
               And mPERIODO.IsMesFin = True _
               And moTRABAJADOR.CategoriaFactor = "C" _
               And gPARAMS02.PagoConfianza = True Then

                lblnAjusteAntiguedad7dias = 1
            End If

            Dim moFALT As CLS_CONCEPTO = mCONCEPTOS.Item("52")

            ldbDIASVAC += lblnAjusteAntiguedad7dias

            ' Each branch day count starts from the base days less DINCAP, DIASM and DIAST. The
            ' two effective-day counts also subtract ldbDIAST. Example: DVIG 15 plus the extra day
            ' gives 16; with DINCAP 2 this yields 14. If this period's DAUS is 3, ldbDIAST is 1,
            ' so the effective days are 13.
            ldbDIAIMSSD_BE = ldbDIASVAC - (moCONCEPTOS.Item("DINCAP").Total + moCONCEPTOS.Item("DIASM").Total + moCONCEPTOS.Item("DIAST").Total)
            ldbDIAIMSSD = ldbDIASVAC - (moCONCEPTOS.Item("DINCAP").Total + moCONCEPTOS.Item("DIASM").Total + moCONCEPTOS.Item("DIAST").Total)
            ldbDIASAGUI = ldbDIASVAC - (moCONCEPTOS.Item("DINCAP").Total + moCONCEPTOS.Item("DIASM").Total + moCONCEPTOS.Item("DIAST").Total)
            ldbDIAEFECTD = ldbDIASVAC - ldbDIAST - (moCONCEPTOS.Item("DINCAP").Total + moCONCEPTOS.Item("DIASM").Total + moCONCEPTOS.Item("DIAST").Total)
            ldbDIAEFECTD_CV = ldbDIASVAC - ldbDIAST - (moCONCEPTOS.Item("DINCAP").Total + moCONCEPTOS.Item("DIASM").Total + moCONCEPTOS.Item("DIAST").Total)

            'Bug # 8871
            ldbDIAIMSSD_BE = IIf(ldbDIAIMSSD_BE < 0, 0, ldbDIAIMSSD_BE)
            ' Any negative day count is clamped to 0, so that branch contributes nothing rather
            ' than a negative amount.
            ldbDIAIMSSD = IIf(ldbDIAIMSSD < 0, 0, ldbDIAIMSSD)
            ldbDIASAGUI = IIf(ldbDIASAGUI < 0, 0, ldbDIASAGUI)
            ldbDIAEFECTD = IIf(ldbDIAEFECTD < 0, 0, ldbDIAEFECTD)
            ldbDIAEFECTD_CV = IIf(ldbDIAEFECTD_CV < 0, 0, ldbDIAEFECTD_CV)

            ' A captured value is taken from the first nonzero of Cap1, Cap2 and Cap3, in that
            ' order, or 0 if all are zero. Only a Cap1 value is also added to the DNOM total.
            If moFALT.Capturado Then
                If moFALT.Cap1 <> 0 Then
                    moFALT.Total = moFALT.Cap1
                    mCONCEPTOS.Item("DNOM").Total += moFALT.Cap1
                ElseIf moFALT.Cap2 <> 0 Then
                    moFALT.Total = moFALT.Cap2
                ElseIf moFALT.Cap3 <> 0 Then
                    moFALT.Total = moFALT.Cap3
                Else
                    moFALT.Total = 0
                End If

            Else
                ' Workers whose daily salary is below the minimum wage times 1.0452 get a 0 total.
                ' In this branch 52A is not written.
                If moTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    moCONCEPTOS.Item("52").Total = 0
                Else
                    Dim ldblVacDiario As Double
                    Dim ldblDIASVAC28 As Double
                    Dim ldblSD As Double

                    ldblVacDiario = (moCONCEPTOS.Item("DVAC").Total * moCONCEPTOS.Item("21").Total + moCONCEPTOS.Item("30").Total) / 365

                    ldblDIASVAC28 = (moCONCEPTOS.Item("10").Total + moCONCEPTOS.Item("19").Total + moCONCEPTOS.Item("18").Total +
                                     moCONCEPTOS.Item("17").Total + moCONCEPTOS.Item("45").Total) / ldbDIASVAC

                    ldblSD = moTRABAJADOR.SueldoIntegrado

                    Dim ldblCPT As Double
                    Dim ldblPDT As Double,
                    ldblCRPT As Double, ldblIVT As Double, lbdblCVT As Double
                    Dim lintCVST As Integer, lintIVST As Integer
                    Dim ldrIMSS() As DataRow
                    Dim ldrIMSSx As DataRow

                    ' Picks the rate row with the latest FECHA that is not after the current
                    ' moment. If no row matches, every rate and salary-cap multiplier stays 0, and
                    ' each contribution below comes out 0.
                    ldrIMSS = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                    If ldrIMSS.Length > 0 Then
                        ldrIMSSx = ldrIMSS(0)

                        ' A null column is read as 0. The values are percentages and UMA
                        ' multipliers used by the formulas below.
                        ldblCPT = IIf(Not IsDBNull(ldrIMSSx.Item("cpt")), ldrIMSSx.Item("cpt"), 0)
                        ldblPDT = IIf(Not IsDBNull(ldrIMSSx.Item("pdt")), ldrIMSSx.Item("pdt"), 0)
                        ldblCRPT = IIf(Not IsDBNull(ldrIMSSx.Item("crpt")), ldrIMSSx.Item("crpt"), 0)
                        ldblIVT = IIf(Not IsDBNull(ldrIMSSx.Item("ivt")), ldrIMSSx.Item("ivt"), 0)
                        lbdblCVT = IIf(Not IsDBNull(ldrIMSSx.Item("cvt")), ldrIMSSx.Item("cvt"), 0)
                        lintCVST = IIf(Not IsDBNull(ldrIMSSx.Item("cvst")), ldrIMSSx.Item("cvst"), 0)
                        lintIVST = IIf(Not IsDBNull(ldrIMSSx.Item("ivst")), ldrIMSSx.Item("ivst"), 0)
                    End If

                    ' This contribution applies only to the integrated salary above three daily
                    ' UMA, over the ldbDIAIMSSD_BE days. Example: salary 500, UMA 100, rate 1.1
                    ' and 14 days give (500 - 300) * 0.011 * 14 = 30.8. A salary under three UMA
                    ' would go negative and is clamped to 0 next.
                    ldblCPT = (ldblSD - ldblUMA_Act * 3) * (ldblCPT / 100) * ldbDIAIMSSD_BE


                    If ldblCPT < 0 Then ldblCPT = 0
                    ' These two contributions apply the full integrated salary over their own day
                    ' counts, with no cap.
                    ldblPDT = ldblSD * (ldblPDT / 100) * ldbDIAIMSSD
                    ldblCRPT = ldblSD * (ldblCRPT / 100) * ldbDIASAGUI
                    ' The salary base is capped at lintIVST times the UMA. With ivst 25 and UMA
                    ' 100 the cap is 2,500, so a salary of 3,000 is charged on 2,500 while a
                    ' salary of 2,000 is charged on 2,000.
                    If moTRABAJADOR.SueldoIntegrado >= (lintIVST * ldblUMA_Act) Then
                        ldblIVT = ldblUMA_Act * lintIVST * (ldblIVT / 100) * ldbDIAEFECTD
                    Else
                        ldblIVT = moTRABAJADOR.SueldoIntegrado * (ldblIVT / 100) * ldbDIAEFECTD
                    End If
                    ' Same cap rule as above, using lintCVST and the CV effective days.
                    If moTRABAJADOR.SueldoIntegrado >= (lintCVST * ldblUMA_Act) Then
                        lbdblCVT = ldblUMA_Act * lintCVST * (lbdblCVT / 100) * ldbDIAEFECTD_CV
                    Else
                        lbdblCVT = moTRABAJADOR.SueldoIntegrado * (lbdblCVT / 100) * ldbDIAEFECTD_CV
                    End If

                    If ldblCPT < 0 Then ldblCPT = 0


                    ' The deduction is the sum of the five contributions. The IV and CV parts are
                    ' also stored in 52A, which d_52A_IMSS_CESENTIA_VEJEZ_ then only replaces when
                    ' 52A is captured. d_52 must run first, or it will overwrite a captured 52A.
                    moCONCEPTOS.Item("52").Total = ldblCPT + ldblPDT + ldblCRPT + ldblIVT + lbdblCVT

                    moCONCEPTOS.Item("52A").Total = ldblIVT + lbdblCVT

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function

    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            moCONCEPTOS = mCONCEPTOS

            ' A captured Cap1 replaces the 52A value written by d_52_Imss. Exento and Gravado are
            ' zeroed in every case.
            If moCONCEPTOS.Item("52A").Capturado Then
                moCONCEPTOS.Item("52A").Total = moCONCEPTOS.Item("52A").Cap1
            End If

            moCONCEPTOS.Item("52A").Exento = 0
            moCONCEPTOS.Item("52A").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try

    End Function

    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            moCONCEPTOS = mCONCEPTOS

            ' Only a captured Cap1 sets the total; otherwise it is left as is. Exento and Gravado
            ' are always zeroed.
            If moCONCEPTOS.Item("52D").Capturado Then
                moCONCEPTOS.Item("52D").Total = moCONCEPTOS.Item("52D").Cap1
            End If

            moCONCEPTOS.Item("52D").Exento = 0
            moCONCEPTOS.Item("52D").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try

    End Function

    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            moCONCEPTOS = mCONCEPTOS

            Dim moTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim moPERIODO As CLS_PERIODO = mPERIODO

            ' A captured amount is written to both 53 and 45, so the two stay equal either way.
            ' Without a capture, 53 simply mirrors the current 45 total.
            If moCONCEPTOS.Item("53").Capturado Then
                moCONCEPTOS.Item("53").Total = moCONCEPTOS.Item("53").Cap1
                moCONCEPTOS.Item("45").Total = moCONCEPTOS.Item("53").Cap1
            Else
                moCONCEPTOS.Item("53").Total = moCONCEPTOS.Item("45").Total

            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            moCONCEPTOS = mCONCEPTOS

            ' A captured Cap1 becomes the total; otherwise it is unchanged. Exento and Gravado are
            ' zeroed regardless.
            If moCONCEPTOS.Item("53A").Capturado Then
                moCONCEPTOS.Item("53A").Total = moCONCEPTOS.Item("53A").Cap1
            End If

            moCONCEPTOS.Item("53A").Exento = 0
            moCONCEPTOS.Item("53A").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try

    End Function

    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            moCONCEPTOS = mCONCEPTOS

            Dim moPERIODO As CLS_PERIODO = mPERIODO
            Dim moTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            ' Only a captured value changes this concept. Unlike several other methods, Exento and
            ' Gravado are not touched here.
            If moCONCEPTOS.Item("53B").Capturado Then
                moCONCEPTOS.Item("53B").Total = moCONCEPTOS.Item("53B").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try

    End Function

    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            moCONCEPTOS = mCONCEPTOS

            Dim moPERIODO As CLS_PERIODO = mPERIODO
            Dim moTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            ' Only a captured value changes this concept. Exento and Gravado are left as they are.
            If moCONCEPTOS.Item("53C").Capturado Then
                moCONCEPTOS.Item("53C").Total = moCONCEPTOS.Item("53C").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try

    End Function

    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim moPERIODO As CLS_PERIODO
        Dim moTRABAJADOR As CLS_TRABAJADORc

        Try

            moCONCEPTOS = mCONCEPTOS
            moTRABAJADOR = mTRABAJADOR
            moPERIODO = mPERIODO

            If moCONCEPTOS.Item("53D").Capturado Then
                moCONCEPTOS.Item("53D").Total = moCONCEPTOS.Item("53D").Cap1
            Else

                ' Without a capture, a total is set only for company "002" at month end with
                ' TipoFactor SPA, SNA or SMB; every other worker keeps the existing 53D total. The
                ' total is 0.1% of concept 53, so 2,000 gives 2, and 53 must already be final.
                If moTRABAJADOR.ClaveCompania.Trim = "002" And
               moPERIODO.IsMesFin = True And
               (moTRABAJADOR.TipoFactor.Trim = "SPA" Or moTRABAJADOR.TipoFactor.Trim = "SNA" Or moTRABAJADOR.TipoFactor.Trim = "SMB") Then
                    moCONCEPTOS.Item("53D").Total = moCONCEPTOS.Item("53").Total * 0.001
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim moPERIODO As CLS_PERIODO

        Try
            moCONCEPTOS = mCONCEPTOS
            moPERIODO = mPERIODO

            ' A captured Cap1 of 0 leaves both 54 and 54A untouched; a nonzero Cap1 sets both to
            ' that value.
            If moCONCEPTOS.Item("54").Capturado Then
                If moCONCEPTOS.Item("54").Cap1 <> 0 Then
                    moCONCEPTOS.Item("54").Total = moCONCEPTOS.Item("54").Cap1
                    moCONCEPTOS.Item("54A").Total = moCONCEPTOS.Item("54").Cap1
                End If
            Else
                ' Without a capture, both 54 and 54A copy the 42 total, then both are zeroed again
                ' when the payroll type is 6.
                moCONCEPTOS.Item("54").Total = moCONCEPTOS.Item("42").Total
                moCONCEPTOS.Item("54A").Total = moCONCEPTOS.Item("42").Total

                ' BUG # 1347
                If moPERIODO.TipoNomina = 6 Then
                    moCONCEPTOS.Item("54").Total = 0
                    moCONCEPTOS.Item("54A").Total = 0
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            moCONCEPTOS = mCONCEPTOS

            Dim moPERIODO As CLS_PERIODO = mPERIODO
            Dim moTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If moCONCEPTOS.Item("54D").Capturado Then
                moCONCEPTOS.Item("54D").Total = moCONCEPTOS.Item("54D").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        ' Bug 2253

        Dim ldblPAL As Double

        Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim moPERIODO As CLS_PERIODO
        Dim moTRABAJADOR As CLS_TRABAJADORc

        Try

            moTRABAJADOR = mTRABAJADOR
            moCONCEPTOS = mCONCEPTOS
            moPERIODO = mPERIODO


            If moCONCEPTOS.Item("55").Capturado Then
                moCONCEPTOS.Item("55").Total = moCONCEPTOS.Item("55").Cap1
            Else

                ' The 51, 51B and 51C totals are combined into one amount and passed as a single
                ' argument to the pension calculation.
                ldblPAL = moCONCEPTOS.Item("51").Total +
                          moCONCEPTOS.Item("51B").Total +
                          moCONCEPTOS.Item("51C").Total

                ' Called each time the pension is computed rather than captured, before the shared
                ' calculation is invoked.
                moTRABAJADOR.LoadKardexBasico()

                ' The pension amount comes from the shared calculation, using the worker and
                ' period keys, the PERC total, the combined 51 group, 51A and the 52 total, with
                ' the remaining arguments fixed at 0. PERC and 52 must be final before this runs.
                moCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(moTRABAJADOR.ClaveCompania, moTRABAJADOR.Clave, moPERIODO.TipoNomina, moPERIODO.Clave, moCONCEPTOS.Item("PERC").Total,
                                                                                      ldblPAL, moCONCEPTOS.Item("51A").Total, moCONCEPTOS.Item("52").Total,
                                                                                       0, 0, 0, 0, 0)


            End If


        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function


#End Region

End Class
