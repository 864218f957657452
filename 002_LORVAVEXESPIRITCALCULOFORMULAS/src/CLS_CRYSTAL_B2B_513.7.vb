' Computes the payroll deduction concepts from 52 through 56B for one worker and period. Each
' function reads and writes Total (and sometimes Exento and Gravado) on entries of the shared
' mCONCEPTOS collection, keyed by concept code. A captured entry (Capturado) takes its value from
' Cap1, or from the first nonzero of Cap1..Cap3; otherwise a formula fills it. Some formulas read
' totals that other functions write, so call order matters: d_52_Imss fills 52 and 52A before
' d_52A_… and d_55_…, and 45 must be set before d_53_…, which runs before d_53D_…. Each function
' catches its own exceptions, shows them in a message box and returns no value.
Imports MinetraCore
Imports MinetraLogic

Partial Public Class CLS_CRYSTAL_B2B_513
    Implements I_FORMULARIO

#Region "FUNCIONES Y SUBS"
    ''' <summary>
    ''' Computes concept 52 as the sum of five contributions, each a daily salary times a rate from
    ''' dbPORCIMSS times a day count. It also stores the two capped contributions in 52A. Day counts
    ''' come from DVIG and DPEND, less incapacity-type days (DINCAP, DIASM, DIAST).
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Dim lCONCEPTO As CLS_CONCEPTO

        Dim sTipoCred As String
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lPERIODO As CLS_PERIODO
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lANUALES As CLS_COLLECTION_CONCEPTOS
        Dim dr() As DataRow
        Dim rw As DataRow
        Dim PCT_PATRON As Double
        Dim LMT_SUP_E1 As Double
        Dim LMT_SUP_P1 As Double
        Dim LMT_SUP_P2 As Double
        Dim LMT_SUP_ENF_VID_COP_SAL_ As Double
        Dim CTRIB As Integer
        Dim ACTE1, PCTG_MENS_EENF_VSM As Double
        Dim AARP1, AARG_MENS_EENF_VSM As Double
        Dim AARP2, UMA_o_SMD As Double
        Dim TOPE_SMD As Integer
        Dim TOPE_GMA As Integer

        Dim SMdf As Double
        Dim AplicaBono As Double

        Dim mes As Integer
        Dim dias1 As Integer

        Dim Dias_Mes As Integer
        Dim DiasPeriodo As Integer
        Dim DiasCalculoIMSS As Integer
        Dim sumaDiasIMSS As Integer
        Dim Dias_Basico As Integer
        Dim Dias_Basico_Solo_IMSS As Integer
        Dim Dias_A_Pagar As Integer
        Dim Dias_A_Pagar_seguro_desempeño As Integer
        Dim Dias_A_Pagar_Cesantia_Vejez As Integer

        Dim diasMesPeriodo, DiasTrabaj_PeriodoAño As Integer

        Try
            'IMSS Integrado
            lCONCEPTOS = mCONCEPTOS
            lPERIODO = mPERIODO
            lTRABAJADOR = mTRABAJADOR
            lANUALES = mANUALES

            ' When concept 52 has AplicaUma = "SI", the daily UMA is the reference unit; otherwise
            ' the daily minimum wage is. Both variables get the same value, and UMA_o_SMD is the
            ' one the excess and cap formulas below use.
            SMdf = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            UMA_o_SMD = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Calendar days in the month of the period start. Only the 31-day test for the extra
            ' day reads it.
            Dias_Mes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))


            DiasPeriodo = lANUALES("DAUS").AcumuladoMensual
            DiasPeriodo = DiasPeriodo - (lANUALES("DINCAP").AcumuladoMensual + lANUALES("DIASM").AcumuladoMensual + lANUALES("DIAST").AcumuladoMensual)
            If Not diasMesPeriodo < 7 Then
                DiasPeriodo = DiasPeriodo - 7
            Else
                DiasPeriodo = 0
            End If


            Dim Dias_No_Pagados As Integer
            ' Days of this period recorded under DAUS, less the incapacity-type days. This figure
            ' reduces only the day counts of the two capped contributions.
            Dias_No_Pagados = mCONCEPTOS("DAUS").Total
            Dias_No_Pagados = Dias_No_Pagados - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)

            DiasTrabaj_PeriodoAño = DiasPeriodo + Dias_No_Pagados
            DiasTrabaj_PeriodoAño = IIf(DiasTrabaj_PeriodoAño < 0, 0, DiasTrabaj_PeriodoAño)

            ' Base day count for all five contributions, before the extra day and the deductions
            ' below.
            DiasCalculoIMSS = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total

            sumaDiasIMSS = 0
            ' Adds one day when all of these hold: a 31-day month, a period category starting with
            ' Q or M, a month-end period, a worker with factor category "C", PagoConfianza on, and
            ' operation "N". For example, 15 DVIG days become 16.
            If Dias_Mes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True And lTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And operacion = "N" Then
                sumaDiasIMSS = 1
            End If

            lCONCEPTO = mCONCEPTOS("52")


            DiasCalculoIMSS = DiasCalculoIMSS + sumaDiasIMSS

            ' Worked example: 16 base days, DINCAP 2, DIASM and DIAST 0, and Dias_No_Pagados 1.
            ' That gives 14 days for Dias_Basico, Dias_Basico_Solo_IMSS and Dias_A_Pagar, and 13
            ' for the two capped day counts.
            Dias_Basico = DiasCalculoIMSS - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
            Dias_Basico_Solo_IMSS = DiasCalculoIMSS - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)

            Dias_A_Pagar = DiasCalculoIMSS - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
            Dias_A_Pagar_seguro_desempeño = DiasCalculoIMSS - Dias_No_Pagados - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
            Dias_A_Pagar_Cesantia_Vejez = DiasCalculoIMSS - Dias_No_Pagados - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)

            ' Negative day counts are floored at 0, so large incapacity totals yield a zero
            ' contribution instead of a negative one.
            Dias_Basico = IIf(Dias_Basico < 0, 0, Dias_Basico)
            Dias_Basico_Solo_IMSS = IIf(Dias_Basico_Solo_IMSS < 0, 0, Dias_Basico_Solo_IMSS)
            Dias_A_Pagar = IIf(Dias_A_Pagar < 0, 0, Dias_A_Pagar)
            Dias_A_Pagar_seguro_desempeño = IIf(Dias_A_Pagar_seguro_desempeño < 0, 0, Dias_A_Pagar_seguro_desempeño)
            Dias_A_Pagar_Cesantia_Vejez = IIf(Dias_A_Pagar_Cesantia_Vejez < 0, 0, Dias_A_Pagar_Cesantia_Vejez)

            With lCONCEPTO
                ' A captured 52 takes the first nonzero of Cap1, Cap2, Cap3, else 0. In that case
                ' 52A is not touched here.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                        ' Only a Cap1 capture is also added to the DNOM total; Cap2 and Cap3
                        ' captures are not.
                        mCONCEPTOS("DNOM").Total += .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else


                    ' Workers whose daily salary is below 1.0452 times the minimum wage get 52 =
                    ' 0. This check uses SalarioMinimoDf even when the UMA flag is on; for
                    ' example, a minimum of 200 gives a threshold of 209.04. In this branch 52A is
                    ' left unchanged.
                    If lTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                        mCONCEPTOS("52").Total = 0
                    Else
                        Dim AplicaPrima As Double

                        AplicaPrima = ((mCONCEPTOS("DVAC").Total * mCONCEPTOS("21").Total) + mCONCEPTOS("30").Total) / 365

                        AplicaBono = (mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / DiasCalculoIMSS


                        Dim SueldoDiarioIntegrado_900 As Double
                        SueldoDiarioIntegrado_900 = lTRABAJADOR.SueldoIntegrado
                        ' The rates come from the newest dbPORCIMSS row whose FECHA is not later
                        ' than the period's start. If no row matches, every rate and cap stays
                        ' zero, and "52" comes out zero.
                        dr = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                        If dr.Length > 0 Then
                            rw = dr(0)
                            PCT_PATRON = IIf(Not IsDBNull(rw("cpt")), rw("cpt"), 0)
                            LMT_SUP_E1 = IIf(Not IsDBNull(rw("pdt")), rw("pdt"), 0)
                            LMT_SUP_P1 = IIf(Not IsDBNull(rw("crpt")), rw("crpt"), 0)
                            LMT_SUP_P2 = IIf(Not IsDBNull(rw("ivt")), rw("ivt"), 0)
                            LMT_SUP_ENF_VID_COP_SAL_ = IIf(Not IsDBNull(rw("cvt")), rw("cvt"), 0)
                            CTRIB = IIf(Not IsDBNull(rw("cvst")), rw("cvst"), 0)
                            TOPE_GMA = IIf(Not IsDBNull(rw("ivst")), rw("ivst"), 0)

                        End If

                        'calculo imss
                        ACTE1 = ((SueldoDiarioIntegrado_900 - UMA_o_SMD * 3) * (PCT_PATRON / 100)) * Dias_Basico
                        ' ACTE1 applies PCT_PATRON only to the integrated salary above three
                        ' reference units, times Dias_Basico. Example: SDI 500, unit 100, 0.40%
                        ' and 14 days give (500−300)×0.004×14 = 11.2. Below three units the
                        ' product is negative and is clamped to 0.
                        If ACTE1 < 0 Then ACTE1 = 0

                        ' A flat percentage of the full integrated salary per basic day, with no
                        ' cap or excess threshold.
                        AARP1 = (SueldoDiarioIntegrado_900 * (LMT_SUP_E1 / 100)) * Dias_Basico_Solo_IMSS

                        ' Same shape as AARP1, with the crpt rate and Dias_A_Pagar.
                        AARP2 = SueldoDiarioIntegrado_900 * (LMT_SUP_P1 / 100) * Dias_A_Pagar

                        ' The salary base is capped at TOPE_GMA reference units. Example: TOPE_GMA
                        ' 25 and unit 100 give a cap of 2500, so an SDI of 3000 is charged as 2500
                        ' while an SDI of 2000 is charged as 2000.
                        If lTRABAJADOR.SueldoIntegrado >= TOPE_GMA * UMA_o_SMD Then
                            PCTG_MENS_EENF_VSM = UMA_o_SMD * TOPE_GMA * (LMT_SUP_P2 / 100) * Dias_A_Pagar_seguro_desempeño
                        Else
                            PCTG_MENS_EENF_VSM = lTRABAJADOR.SueldoIntegrado * (LMT_SUP_P2 / 100) * Dias_A_Pagar_seguro_desempeño

                        End If
                        ' Same cap logic as above, with CTRIB units as the ceiling and the cvt
                        ' rate.
                        If lTRABAJADOR.SueldoIntegrado >= CTRIB * UMA_o_SMD Then
                            AARG_MENS_EENF_VSM = UMA_o_SMD * CTRIB * (LMT_SUP_ENF_VID_COP_SAL_ / 100) * Dias_A_Pagar_Cesantia_Vejez
                        Else
                            AARG_MENS_EENF_VSM = lTRABAJADOR.SueldoIntegrado * (LMT_SUP_ENF_VID_COP_SAL_ / 100) * Dias_A_Pagar_Cesantia_Vejez
                        End If

                        If ACTE1 < 0 Then ACTE1 = 0

                        ' 52 is the sum of all five parts. With no matching rate row every part is
                        ' 0 because every rate is 0.
                        mCONCEPTOS("52").Total = ACTE1 + AARP1 + AARP2 + PCTG_MENS_EENF_VSM + AARG_MENS_EENF_VSM

                        ' 52A keeps only the two capped parts. d_52A_IMSS_CESENTIA_VEJEZ_ later
                        ' keeps this value unless 52A is captured.
                        mCONCEPTOS("52A").Total = PCTG_MENS_EENF_VSM + AARG_MENS_EENF_VSM

                    End If
                End If
            End With
        Catch ex As Exception
            ' The error is shown and swallowed. Concepts assigned before the failure keep their
            ' values, and the caller receives no indication besides the message.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Leaves the 52A total computed by d_52_Imss unless 52A is captured, in which case Cap1
    ''' replaces it.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52A").Capturado Then .Item("52A").Total = .Item("52A").Cap1

                ' Exento and Gravado are reset to 0 on every call, whether or not the concept is
                ' captured.
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 52A: a captured Cap1 overrides the total, and the exempt and taxable parts
    ''' are zeroed.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52D").Capturado Then .Item("52D").Total = .Item("52D").Cap1

                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vouchers concept 53 and concept 45 are kept equal, in whichever direction the capture
    ''' decides.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim c As CLS_TRABAJADORc
                c = mTRABAJADOR
                Dim p As CLS_PERIODO
                p = mPERIODO
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    ' A captured amount is mirrored into 45, so later readers of 45 see the
                    ' captured figure.
                    .Item("45").Total = .Item("53").Cap1
                Else
                    ' Without a capture, 53 copies 45, so 45 must already hold its final value for
                    ' this period.
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-and-zero pattern as 52A and 52D.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then .Item("53A").Total = .Item("53A").Cap1

                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets 53B. Otherwise Total and the exempt and taxable parts keep
    ''' whatever they held.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim p As CLS_PERIODO
                p = mPERIODO
                Dim t As CLS_TRABAJADORc
                t = mTRABAJADOR
                If .Item("53B").Capturado Then .Item("53B").Total = .Item("53B").Cap1


            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as 53B for concept 53C: the total changes only when captured.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim p As CLS_PERIODO
                p = mPERIODO
                Dim tr As CLS_TRABAJADORc
                tr = mTRABAJADOR
                If .Item("53C").Capturado Then .Item("53C").Total = .Item("53C").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives 53D from the 53 total, so it needs d_53_VALES_DESPENSA_ to have run first.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim c As CLS_TRABAJADORc
                c = mTRABAJADOR
                Dim p As CLS_PERIODO
                p = mPERIODO
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                Else
                    ' The formula applies only to company "002" on a month-end period for factor
                    ' types SPA, SNA or SMB. For every other worker an uncaptured 53D keeps its
                    ' previous total.
                    If c.ClaveCompania.Trim = "002" And p.IsMesFin = True And (c.TipoFactor.Trim = "SPA" Or c.TipoFactor.Trim = "SNA" Or c.TipoFactor.Trim = "SMB") Then
                        ' One per thousand of 53. For example, a 53 of 2000 gives a 53D of 2.
                        .Item("53D").Total = .Item("53").Total * 0.001
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 54 and its companion 54A with the same amount.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim periodo As CLS_PERIODO
                periodo = mPERIODO
                If .Item("54").Capturado Then
                    ' A capture with Cap1 = 0 changes neither 54 nor 54A.
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' Without a capture, both take the 42 total, so 42 must be computed first.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    ' Payroll type 6 overrides the copy and sets both to 0.
                    If periodo.TipoNomina = 6 Then
                        .Item("54").Total = 0
                        .Item("54A").Total = 0
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only a captured Cap1 sets 54D; otherwise it is left unchanged.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim p As CLS_PERIODO
                p = mPERIODO
                Dim t As CLS_TRABAJADORc
                t = mTRABAJADOR
                If .Item("54D").Capturado Then .Item("54D").Total = .Item("54D").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 55 from totals already in the collection, so 51, 51A, 51B, 51C, 52, PERC and NOGR
    ''' must be final before this runs.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Pensión Alimenticia
            Dim TOPE_RIESGO_TRAB_OTORGAM As Double
            Dim t As CLS_TRABAJADORc
            t = mTRABAJADOR
            With mCONCEPTOS
                Dim p As CLS_PERIODO
                p = mPERIODO
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    Dim retdeAlimenticia As Double
                    ' 51, 51B and 51C are added into one figure and passed as a single argument.
                    ' 51A goes separately.
                    retdeAlimenticia = .Item("51").Total + .Item("51B").Total + .Item("51C").Total

                    ' LoadKardexBasico is called on the worker before the shared calculation reads
                    ' it.
                    t.LoadKardexBasico()
                    ' The six zero arguments are passed as literal zeros. The result replaces the
                    ' 55 total outright.
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(t.ClaveCompania, t.Clave, p.TipoNomina, p.Clave, .Item("PERC").Total, retdeAlimenticia, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 56 from the worker's credit type, credit value and a count of days.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim lCONCEPTO As CLS_CONCEPTO

        'variables para calculo de INFONAVIT
        Dim PorcDescInf As Double
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lPERIODO As CLS_PERIODO
        Dim lANUALES As CLS_COLLECTION_CONCEPTOS
        Dim SMDf As Double
        Dim MONTO_INFONAVIT As Double
        Dim Dias_Mes As Double
        Dim SalMin As Double
        Dim SalMin_UMA As Double
        Dim VSM As Double
        Dim SumarDiasPrimaDominical As Integer


        PorcDescInf = 0

        Try
            lPERIODO = mPERIODO
            lANUALES = mANUALES
            lTRABAJADOR = mTRABAJADOR

            ' Workers with factor category "C" use a fixed 30-day month; all others use the
            ' calendar days of the period's start month.
            Dias_Mes = IIf(lTRABAJADOR.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(lPERIODO.FechaInicial.Year, lPERIODO.FechaInicial.Month))
            SumarDiasPrimaDominical = 0

            ' Same extra-day rule as in d_52_Imss, but without the operation test. It adds one day
            ' only in the non-proportional day count.
            If DateTime.DaysInMonth(lPERIODO.FechaInicial.Year, lPERIODO.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True And lTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                SumarDiasPrimaDominical = 1
            End If

            lCONCEPTO = mCONCEPTOS("56")


            ' A captured 56 takes the first nonzero of Cap1, Cap2, Cap3, else 0.
            If lCONCEPTO.Capturado Then
                If lCONCEPTO.Cap1 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap1
                ElseIf lCONCEPTO.Cap2 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap2
                ElseIf lCONCEPTO.Cap3 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap3
                Else
                    lCONCEPTO.Total = 0
                End If
            Else

                ' Tipo_mov_infonavit = 1 forces 56 to 0 (see the Else branch).
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                    ' Credit types other than 1 to 4 leave the 56 total as it was.
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        Dim asis As Double
                        ' Proportional credits start from DiasCalculoInfonavit and subtract one
                        ' day for each absence or incapacity row dated from the credit start to
                        ' the period end.
                        If mTRABAJADOR.InfonavitProporcional = True Then
                            asis = mTRABAJADOR.DiasCalculoInfonavit
                            Dim faltas1 As Integer
                            Dim tipomovimiento As DataRow()
                            Dim sql_Sueldosant As String = "(cve146='" & lTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(lTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(lPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            tipomovimiento = MOD_TABLAS.gdtFALTAS.Select(sql_Sueldosant)
                            ' Counts rows, not days: each matching absence row of type F, O, P, R
                            ' or S subtracts one.
                            faltas1 = tipomovimiento.Length


                            sql_Sueldosant = "(CLAVE_TRABAJADOR='" & lTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(lTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(lPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            tipomovimiento = MOD_TABLAS.gdtINCAPACIDADES.Select(sql_Sueldosant)
                            ' Incapacity rows of type I, M or T are added to the same count.
                            faltas1 = faltas1 + tipomovimiento.Length

                            asis = asis - faltas1

                            ' A count larger than the available days yields 0 days instead of a
                            ' negative deduction.
                            If asis <= 0 Then asis = 0
                        Else
                            ' Non-proportional credits use the paid days of this period (DNOM,
                            ' DVAC, DIASC, DPEND, SEPD) plus the possible extra day.
                            asis = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            asis = asis + SumarDiasPrimaDominical
                        End If

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' Credits granted on or before that date look up their percentage in a
                            ' salary band table. Later credits use ValorCredito directly as the
                            ' percentage.
                            If lTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                SalMin_UMA = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                ' VSM expresses the integrated salary in reference units (UMA or
                                ' minimum wage, per the 56 flag). For example, 400 over 100 gives
                                ' 4.
                                VSM = lTRABAJADOR.SueldoIntegrado / SalMin_UMA
                                Dim drr() As DataRow
                                ' Picks the band where Rango_inferior < VSM ≤ Rango_superior. If
                                ' no band matches, PorcDescInf stays 0 and 56 comes out 0.
                                drr = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & VSM & " AND Rango_superior >= " & VSM)
                                If drr.Length > 0 Then
                                    If lTRABAJADOR.ValorCredito = 20 Then
                                        PorcDescInf = drr(0).Item("20%")
                                    ElseIf lTRABAJADOR.ValorCredito = 25 Then
                                        PorcDescInf = drr(0).Item("25%")
                                    ElseIf lTRABAJADOR.ValorCredito = 30 Then
                                        PorcDescInf = drr(0).Item("30%")
                                    Else
                                        ' A ValorCredito other than 20, 25 or 30 is taken as the
                                        ' percentage itself.
                                        PorcDescInf = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                PorcDescInf = mTRABAJADOR.ValorCredito
                            End If
                            ' Percentage of integrated salary times days. For example, 25% × 400 ×
                            ' 15 days / 100 = 1500.
                            lCONCEPTO.Total = PorcDescInf * (mTRABAJADOR.SueldoIntegrado * asis) / 100

                            MONTO_INFONAVIT = mTRABAJADOR.SueldoIntegrado * Dias_Mes * (PorcDescInf / 100)

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then

                            ' ValorCredito is prorated over the month. For example, 3000 / 30 × 15
                            ' = 1500, or 3000 / 31 × 15 for a non-"C" worker in a 31-day month.
                            lCONCEPTO.Total = mTRABAJADOR.ValorCredito / Dias_Mes * asis
                            MONTO_INFONAVIT = mTRABAJADOR.ValorCredito
                            MONTO_INFONAVIT = MONTO_INFONAVIT / 30 * Dias_Mes


                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            Dim FactorSubsidio As Double

                            ' A positive FactorSubcidio takes precedence over the UMA or
                            ' minimum-wage unit as the multiplier.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                FactorSubsidio = gPARAMS02.FactorSubcidio
                                ' A bimonthly amount (multiplier × ValorCredito × 2) spread over
                                ' Dias_Bim and charged for the counted days.
                                lCONCEPTO.Total = FactorSubsidio * mTRABAJADOR.ValorCredito * 2 / lPERIODO.Dias_Bim * asis
                                MONTO_INFONAVIT = FactorSubsidio * mTRABAJADOR.ValorCredito
                                MONTO_INFONAVIT = MONTO_INFONAVIT / 30 * Dias_Mes
                            Else
                                SalMin = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                ' Example: unit 100, ValorCredito 20, Dias_Bim 61, 15 days gives
                                ' 100×20×2/61×15 ≈ 983.6.
                                lCONCEPTO.Total = SalMin * mTRABAJADOR.ValorCredito * 2 / lPERIODO.Dias_Bim * asis

                                MONTO_INFONAVIT = SalMin * mTRABAJADOR.ValorCredito
                                MONTO_INFONAVIT = MONTO_INFONAVIT / 30 * Dias_Mes
                            End If


                        End If


                    End If
                Else
                    ' With Tipo_mov_infonavit = 1, no deduction is taken even if a credit type is
                    ' set.
                    lCONCEPTO.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only a captured Cap1 sets 56B; otherwise it keeps its current total.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim p As CLS_PERIODO
                p = mPERIODO
                Dim t As CLS_TRABAJADORc
                t = mTRABAJADOR
                If .Item("56B").Capturado Then .Item("56B").Total = .Item("56B").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' No Capturado check is made: the first nonzero of Cap1, Cap2, Cap3 becomes the total. When
    ''' all three are 0 the total is left unchanged.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
#End Region

End Class
