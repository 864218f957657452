' Procedures that fill payroll deduction concepts for one worker and period by reading and writing
' entries of the shared concept collection, keyed by concept code. Most follow one pattern: a
' captured concept takes its first captured amount (Cap1) as its total, and otherwise it is
' derived from other concepts' totals. Because formulas read totals that sibling procedures write,
' the caller must run them in dependency order: 01A before 51G and 51J, 51J before 51F, 52 before
' 52A and 55, 45 before 53, 53 before 53D, and 42 before 54. Every procedure catches its own
' exceptions and shows them in a message box, so a failure leaves the concepts it has already
' written in place and the run continues.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_RECIBOS_DB
Imports LORVAVEX.ESPIRIT.MOD_CRYSTAL
Imports System.Data
Imports LORVAVEX.ESPIRIT.Calculos

Partial Public Class CLS_TORRELIX
    Implements I_FORMULARIO


    Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            conceptos = mCONCEPTOS

            ' A captured value replaces the total; otherwise the total already stored in 51E is
            ' kept unchanged. Exempt and taxable parts are cleared in both cases.
            If conceptos("51E").Capturado Then
                conceptos("51E").Total = conceptos("51E").Cap1
            End If

            conceptos("51E").Exento = 0.0
            conceptos("51E").Gravado = 0.0
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                ' 01A must already be computed, because its total is the base here; this procedure
                ' has no captured-value path, so 51G is always recomputed.
                Dim totPercepciones As Double = conceptos("01A").Total

                ' Ten percent of the base, for example 10000 in 01A gives 1000 in 51G.
                Dim totConcepto As Double = totPercepciones * 0.1
                conceptos("51G").Total = totConcepto
            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            conceptos = mCONCEPTOS

            ' Same pattern as 51E: a captured value sets the total, an uncaptured concept keeps
            ' its current total, and exempt and taxable are always zeroed.
            If conceptos("51H").Capturado Then
                conceptos("51H").Total = conceptos("51H").Cap1
            End If

            conceptos("51H").Exento = 0.0
            conceptos("51H").Gravado = 0.0
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            conceptos = mCONCEPTOS

            ' Same pattern as 51E and 51H, applied to concept 51I.
            If conceptos("51I").Capturado Then
                conceptos("51I").Total = conceptos("51I").Cap1
            End If

            conceptos("51I").Exento = 0.0
            conceptos("51I").Gravado = 0.0
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            conceptos = mCONCEPTOS

            If conceptos("51J").Capturado Then
                conceptos("51J").Total = conceptos("51J").Cap1
            Else
                ' Without a capture, 16% of 01A is stored as a negative amount, for example 10000
                ' in 01A gives -1600.
                conceptos("51J").Total = conceptos("01A").Total * 0.16 * -1
            End If

            conceptos("51J").Exento = 0.0
            conceptos("51J").Gravado = 0.0
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            conceptos = mCONCEPTOS

            If conceptos("51F").Capturado Then
                conceptos("51F").Total = conceptos("51F").Cap1
            Else
                ' Two thirds of 51J with the sign flipped, so 51J must be calculated first; for
                ' example -1600 in 51J gives 1066.67 here.
                conceptos("51F").Total = conceptos("51J").Total / 3 * 2 * -1
            End If

            conceptos("51F").Exento = 0.0
            conceptos("51F").Gravado = 0.0
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim diascot As Integer
            Dim ExcedenteP As Double, ExcedenteC As Double, RiesgoT As Double, InvalidezVidaT As Double, GuarderiasT As Double
            Dim dias As Integer, diasadic As Integer, diasP As Integer, diasC As Integer, diasR As Integer, diasE As Integer, diasI As Integer, diasV As Integer
            Dim TopeCVST As Integer, TopeIVST As Integer
            Dim IBCGlobal As Double
            Dim porEP As Double, porEC As Double, porRT As Double, porIV As Double, porGR As Double
            Dim PorcentajesIMSS As DataRow()
            Dim PorcentajesIMSSf As DataRow
            Dim PrimaVacSalarioDiario As Double
            Dim SumaOtrasPercepciones As Double
            Dim DiasMes As Integer
            Dim SalarioDiarioEx As Double
            Dim SalarioDiarioInt As Double
            ' Both base salaries are the daily UMA from the global parameters; they set the
            ' threshold for the excess contribution and the caps in the rate table.
            SalarioDiarioEx = gPARAMS02.UMA_Diario
            SalarioDiarioInt = gPARAMS02.UMA_Diario
            ' The month length of the period's start date is only used to decide whether an extra
            ' contribution day is added.
            DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            dias = ANUALES("DAUS").AcumuladoMensual
            dias = dias - (ANUALES("DINCAP").AcumuladoMensual + ANUALES("DIASM").AcumuladoMensual + ANUALES("DIAST").AcumuladoMensual)
            If diascot >= 7 Then dias -= 7 Else dias = 0

            ' Period days come from the DAUS total minus incapacity (DINCAP) and the DIASM and
            ' DIAST day counts.
            diasP = conceptos("DAUS").Total
            diasP = diasP - (conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total)
            diasC = dias + diasP
            diasC = IIf(diasC < 0, 0, diasC)
            ' Contribution days for this period are the sum of the DVIG and DPEND totals.
            Dim DiasPC As Integer : DiasPC = conceptos("DVIG").Total + conceptos("DPEND").Total
            Dim DiasAdicionales As Integer = 0
            ' One extra day is added only when the start month has 31 days, the period category
            ' starts with Q or M, the period closes the month, the worker's factor category is C
            ' and the confidence-pay parameter is on.
            If DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And
                mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                DiasAdicionales = 1
            End If

            Dim concepto52 As CLS_CONCEPTO = mCONCEPTOS("52")

            DiasPC += DiasAdicionales
            ' Each branch's day count is the contribution days minus incapacity, DIASM and DIAST;
            ' dias and diasV additionally subtract diasP. For example 15 days plus 1 extra, with 2
            ' incapacity days, gives 14 for diasE, diasR and diasI.
            diasE = DiasPC - (conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total)
            diasR = DiasPC - (conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total)
            diasI = DiasPC - (conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total)
            dias = DiasPC - diasP - (conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total)
            diasV = DiasPC - diasP - (conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total)

            ' Negative day counts are clamped to zero so that absences exceeding the period never
            ' produce a negative contribution.
            diasE = IIf(diasE < 0, 0, diasE)
            diasR = IIf(diasR < 0, 0, diasR)
            diasI = IIf(diasI < 0, 0, diasI)
            dias = IIf(dias < 0, 0, dias)
            diasV = IIf(diasV < 0, 0, diasV)
            'PCF
            If concepto52.Capturado Then
                If concepto52.Cap1 <> 0 Then
                    concepto52.Total = concepto52.Cap1

                    mCONCEPTOS("DNOM").Total += concepto52.Cap1
                ElseIf concepto52.Cap2 <> 0 Then
                    concepto52.Total = concepto52.Cap2

                ElseIf concepto52.Cap3 <> 0 Then
                    concepto52.Total = concepto52.Cap3

                Else
                    concepto52.Total = 0
                    Exit Function
                End If

            Else
                ' Workers below the threshold get a zero 52 and leave early, so 52A is not written
                ' for them; for example a minimum wage of 200 gives a threshold of 209.04.
                If mTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then 'SMD y el 1.0452 cuota IMSS
                    conceptos("52").Total = 0
                    Exit Function
                End If
                PrimaVacSalarioDiario = ((conceptos("DVAC").Total * conceptos("21").Total) + conceptos("30").Total) / 365

                SumaOtrasPercepciones = (conceptos("10").Total + conceptos("19").Total + conceptos("18").Total + conceptos("17").Total + conceptos("45").Total) / DiasPC
                ' The integrated daily salary is the base for every branch below.
                IBCGlobal = mTRABAJADOR.SueldoIntegrado
                ' The newest rate row dated up to the period's start date is used. If the table has no such row,
                ' every rate and cap stays zero, and the computed total is zero.
                PorcentajesIMSS = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                If PorcentajesIMSS.Length > 0 Then
                    PorcentajesIMSSf = PorcentajesIMSS(0)
                    porEP = IIf(Not IsDBNull(PorcentajesIMSSf("cpt")), PorcentajesIMSSf("cpt"), 0)
                    porEC = IIf(Not IsDBNull(PorcentajesIMSSf("pdt")), PorcentajesIMSSf("pdt"), 0)
                    porRT = IIf(Not IsDBNull(PorcentajesIMSSf("crpt")), PorcentajesIMSSf("crpt"), 0)
                    porIV = IIf(Not IsDBNull(PorcentajesIMSSf("ivt")), PorcentajesIMSSf("ivt"), 0)
                    porGR = IIf(Not IsDBNull(PorcentajesIMSSf("cvt")), PorcentajesIMSSf("cvt"), 0)
                    TopeCVST = IIf(Not IsDBNull(PorcentajesIMSSf("cvst")), PorcentajesIMSSf("cvst"), 0)
                    TopeIVST = IIf(Not IsDBNull(PorcentajesIMSSf("ivst")), PorcentajesIMSSf("ivst"), 0)
                End If
                ' Only the part of the integrated salary above three daily UMAs pays this rate,
                ' and a result below zero is floored at zero; for example 500 integrated, 100 UMA
                ' and 1.1% give 2.2 per day, or 33 over 15 days.
                ExcedenteP = ((IBCGlobal - (SalarioDiarioEx * 3)) * (porEP / 100)) * diasE
                If ExcedenteP < 0 Then ExcedenteP = 0
                ' These two branches apply their rate to the full integrated salary with no cap.
                ExcedenteC = (IBCGlobal * (porEC / 100)) * diasR
                RiesgoT = (IBCGlobal * (porRT / 100)) * diasI
                ' The base is capped at TopeIVST times the UMA; for example a cap of 25 with a UMA
                ' of 100 limits the base to 2500, so a 3000 integrated salary contributes on 2500.
                If mTRABAJADOR.SueldoIntegrado >= (TopeIVST * SalarioDiarioEx) Then
                    GuarderiasT = (SalarioDiarioEx * TopeIVST) * (porIV / 100) * dias
                Else
                    GuarderiasT = (mTRABAJADOR.SueldoIntegrado * (porIV / 100)) * dias
                End If
                ' Same capping as above, using the TopeCVST multiple and the porGR rate over diasV
                ' days.
                If mTRABAJADOR.SueldoIntegrado >= (TopeCVST * SalarioDiarioEx) Then
                    InvalidezVidaT = (SalarioDiarioEx * TopeCVST) * (porGR / 100) * diasV
                Else
                    InvalidezVidaT = (mTRABAJADOR.SueldoIntegrado * (porGR / 100)) * diasV
                End If
                If ExcedenteP < 0 Then ExcedenteP = 0
                ' The total is the sum of the five branches, and 52A receives only the two capped
                ' branches; d_52A later keeps this amount unless 52A is captured.
                conceptos("52").Total = ExcedenteP + ExcedenteC + RiesgoT + GuarderiasT + InvalidezVidaT
                conceptos("52A").Total = GuarderiasT + InvalidezVidaT
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            conceptos = mCONCEPTOS

            ' A captured 52A overrides the portion written by d_52, so this must run after it.
            If conceptos("52A").Capturado Then
                conceptos("52A").Total = conceptos("52A").Cap1
            End If

            conceptos("52A").Exento = 0.0
            conceptos("52A").Gravado = 0.0
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            conceptos = mCONCEPTOS

            ' Same capture pattern as the other concepts, applied to 52D.
            If conceptos("52D").Capturado Then
                conceptos("52D").Total = conceptos("52D").Cap1
            End If

            conceptos("52D").Exento = 0.0
            conceptos("52D").Gravado = 0.0
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            conceptos = mCONCEPTOS

            With mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO

                ' A captured amount is also copied into 45, so any later reader of 45 sees the
                ' captured value; without a capture 53 mirrors the current 45 total.
                If conceptos("53").Capturado Then
                    conceptos("53").Total = conceptos("53").Cap1
                    conceptos("45").Total = conceptos("53").Cap1
                Else
                    conceptos("53").Total = conceptos("45").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function


    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            conceptos = mCONCEPTOS

            ' Same capture pattern, applied to concept 53A.
            If conceptos("53A").Capturado Then
                conceptos("53A").Total = conceptos("53A").Cap1
            End If

            conceptos("53A").Exento = 0.0
            conceptos("53A").Gravado = 0.0
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            conceptos = mCONCEPTOS

            With mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO


                ' Unlike most procedures here, exempt and taxable are left untouched and an
                ' uncaptured 53B keeps its existing total.
                If conceptos("53B").Capturado Then
                    conceptos("53B").Total = conceptos("53B").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            conceptos = mCONCEPTOS

            With mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO

                ' Same as 53B: only a capture changes the total, and exempt and taxable are not
                ' cleared.
                If conceptos("53C").Capturado Then
                    conceptos("53C").Total = conceptos("53C").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            conceptos = mCONCEPTOS

            With mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO

                If conceptos("53D").Capturado Then
                    conceptos("53D").Total = conceptos("53D").Cap1
                Else
                    ' Without a capture, a total is set only for company 002 at month end with
                    ' factor type SPA, SNA or SMB (trimmed before comparing); otherwise 53D keeps
                    ' its current total.
                    If .ClaveCompania.Trim = "002" And PERIODO.IsMesFin And (.TipoFactor.Trim = "SPA" Or .TipoFactor.Trim = "SNA" Or .TipoFactor.Trim = "SMB") Then
                        ' One thousandth of 53, so 53 must already be set; for example 2000 in 53
                        ' gives 2.
                        conceptos("53D").Total = conceptos("53").Total * 0.001
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            conceptos = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            ' A captured 54 with a zero Cap1 leaves both 54 and 54A as they were.
            If conceptos("54").Capturado Then
                If conceptos("54").Cap1 <> 0 Then
                    conceptos("54").Total = conceptos("54").Cap1
                    conceptos("54A").Total = conceptos("54").Cap1
                End If
            Else
                ' Without a capture, 54 and its companion 54A both mirror the 42 total, so 42 must
                ' be computed first.
                conceptos("54").Total = conceptos("42").Total
                conceptos("54A").Total = conceptos("42").Total

                ' Payroll type 6 overrides the copied amounts with zero for both concepts.
                If PERIODO.TipoNomina = 6 Then
                    conceptos("54").Total = 0
                    conceptos("54A").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            conceptos = mCONCEPTOS

            With mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO

                If conceptos("54D").Capturado Then
                    conceptos("54D").Total = conceptos("54D").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            Dim totGravadoMensual As Double
            With mTRABAJADOR
                conceptos = mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO

                If conceptos("55").Capturado Then
                    conceptos("55").Total = conceptos("55").Cap1
                Else
                    ' The monthly taxable base passed on is the sum of the 51, 51B and 51C totals.
                    totGravadoMensual = conceptos("51").Total + conceptos("51B").Total + conceptos("51C").Total

                    ' The worker's basic kardex is loaded before the calculation, which receives
                    ' the worker's company and key, the period's payroll type and key, the PERC
                    ' total, the taxable base and the 51A and 52 totals, so 52 must be calculated
                    ' first.
                    .LoadKardexBasico()
                    conceptos("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(.ClaveCompania, .Clave, PERIODO.TipoNomina, PERIODO.Clave, conceptos("PERC").Total, totGravadoMensual,
                                                                conceptos("51A").Total, conceptos("52").Total, 0, 0, 0, 0, 0)
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

End Class
