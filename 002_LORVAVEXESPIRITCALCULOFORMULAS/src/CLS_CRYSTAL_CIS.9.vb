' Computes payroll deduction concepts for one worker and period by writing Total, and sometimes
' Exento and Gravado, on entries of the shared mCONCEPTOS collection, keyed by concept code. Every
' method has the same shape: a captured entry takes its typed value from Cap1 (d_52 also falls
' back to Cap2 and Cap3), and an uncaptured one is either derived from other concepts' Totals or
' left alone. The methods read Totals that other methods write, so call order matters: 51J before
' 51F, 52 before 52A, 45 before 53, 53 before 53D, 42 before 54, and 51, 51B, 51C, 51A, 52 and
' PERC before 55. Results leave only through the concept objects. Any exception is shown in a
' message box and swallowed, so whatever was assigned before it stays.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.CALCULOS_BASE

Partial Public Class CLS_CRYSTAL_CIS : Implements I_FORMULARIO


#Region "Propiedades"

    ''' <summary>
    ''' Only a captured value is applied; an uncaptured 51I keeps whatever Total it already holds.
    ''' Exento and Gravado are zeroed in both cases.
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
            ' The error is shown, not rethrown, so the caller goes on to the next concept with any
            ' Total already set here left in place; every method below handles errors the same
            ' way.
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try

    End Function

    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    ' An uncaptured 51J is 16% of 01A's Total, stored negative: 01A = 10,000 gives
                    ' 51J = -1,600.
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If

                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try

    End Function

    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' Two thirds of 51J with the sign flipped, so d_51J must already have run: 51J
                    ' = -1,600 gives 51F = 1,066.67, a positive amount.
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
                End If

                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "IMSS"
    ''' <summary>
    ''' Builds concept 52 from five rate-based parts, using day counts from the concepts collection
    ''' and the newest applicable row of dbPORCIMSS. It also overwrites 52A with the two
    ''' salary-capped parts.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Totalespeciedias As Integer
            Dim Totalespeciedias1 As Integer
            Dim TOTALespeciesubs As Integer
            Dim totalespeciedeterminada As Integer
            Dim TOTALespeciedinero As Integer
            Dim totalespeciedineroNeto As Integer
            Dim DiasMes As Integer
            Dim AjusteDiasComplementarios As Integer
            Dim TOTALDIASIMSSPREV As Integer

            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODO1 As CLS_PERIODO
            Dim mTRABAJADOR1 As CLS_TRABAJADORc
            Dim mANUALES1 As CLS_COLLECTION_CONCEPTOS


            Dim pctDinero As Double
            Dim pctPDT As Double
            Dim pctPDT_p As Double
            Dim pctDinero_p As Double
            Dim pctSBC As Double
            Dim pctIVCM As Integer
            Dim pctIVCM_p As Integer
            Dim MONTO_EXCEDENTE As Double
            Dim MONTO_PDT As Double
            Dim MONTO_PDT_P As Double
            Dim MONTO_DINERO As Double
            Dim MONTO_IVCM As Double
            Dim resultado_specie_dias As Integer
            Dim resultado_specie_dinero As Integer
            Dim resultado_compdinero As Integer
            Dim resultado_IVCM As Integer

            Dim filasIMSS() As DataRow
            Dim filaIMSS As DataRow

            Dim SBC As Double
            Dim UMA_Mensual As Double
            Dim UMA_Diario As Double

            Dim PROMEDIO_VARIABLE_DIARIO As Double

            Dim Inasistencias As Integer
            Dim Prima_Vacacional As Double

            Dim FaltaEnelMes As Integer

            '---Asignacion a Objecto de Concepto a procesar
            With mCONCEPTOS
                mCONCEPTOS1 = mCONCEPTOS
                mPERIODO1 = mPERIODO
                mTRABAJADOR1 = mTRABAJADOR
                mANUALES1 = mANUALES
                UMA_Diario = gPARAMS02.UMA_Diario
                UMA_Mensual = gPARAMS02.UMA_Diario
                ' DiasMes is the length of the month containing the period's start date and is
                ' used only in the 31-day check below.
                DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Totalespeciedias = mANUALES("DAUS").AcumuladoMensual
                Totalespeciedias = Totalespeciedias - (mANUALES("DINCAP").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual)
                If Inasistencias >= 7 Then
                    Totalespeciedias = Totalespeciedias - 7
                Else
                    Totalespeciedias = 0
                End If

                ' Totalespeciedias1 is this period's DAUS days less its DINCAP, DIASM and DIAST
                ' days; it is later subtracted again from the day count used by the two capped
                ' parts.
                Totalespeciedias1 = mCONCEPTOS1("DAUS").Total
                Totalespeciedias1 = Totalespeciedias1 - (mCONCEPTOS1("DINCAP").Total + mCONCEPTOS1("DIASM").Total + mCONCEPTOS1("DIAST").Total)
                TOTALDIASIMSSPREV = Totalespeciedias + Totalespeciedias1

                TOTALDIASIMSSPREV = IIf(TOTALDIASIMSSPREV < 0, 0, TOTALDIASIMSSPREV)

                ' The base day count is this period's DVIG plus DPEND days.
                TOTALespeciedinero = mCONCEPTOS1("DVIG").Total + mCONCEPTOS1("DPEND").Total

                AjusteDiasComplementarios = 0
                ' One extra day is added only when all five conditions hold: a 31-day month, a
                ' period category whose first character is Q or M, IsMesFin set, CategoriaFactor
                ' "C", and gPARAMS02.PagoConfianza true.
                If DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True And mTRABAJADOR1.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                    AjusteDiasComplementarios = 1
                End If

                With mCONCEPTOS("52")

                    TOTALespeciedinero += AjusteDiasComplementarios

                    ' The three net counts are identical: the base days less DINCAP, DIASM and
                    ' DIAST. For example, DVIG 15 plus the extra day gives 16, and DINCAP 1 leaves
                    ' 15.
                    totalespeciedineroNeto = TOTALespeciedinero - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)

                    TOTALespeciesubs = TOTALespeciedinero - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
                    totalespeciedeterminada = TOTALespeciedinero - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)

                    ' These two counts also subtract Totalespeciedias1. Continuing the example,
                    ' DAUS 2 gives Totalespeciedias1 = 2 - 1 = 1, so each count is 16 - 1 - 1 =
                    ' 14.
                    resultado_compdinero = TOTALespeciedinero - Totalespeciedias1 - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
                    resultado_IVCM = TOTALespeciedinero - Totalespeciedias1 - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)

                    ' Each count is clamped at 0, so a period with more excluded days than paid
                    ' days yields zero parts instead of negative ones.
                    totalespeciedineroNeto = IIf(totalespeciedineroNeto < 0, 0, totalespeciedineroNeto)
                    TOTALespeciesubs = IIf(TOTALespeciesubs < 0, 0, TOTALespeciesubs)
                    totalespeciedeterminada = IIf(totalespeciedeterminada < 0, 0, totalespeciedeterminada)
                    resultado_compdinero = IIf(resultado_compdinero < 0, 0, resultado_compdinero)
                    resultado_IVCM = IIf(resultado_IVCM < 0, 0, resultado_IVCM)

                    ' For a captured 52, the first nonzero of Cap1, Cap2 and Cap3 wins, and only a
                    ' Cap1 value is also added to DNOM. If all three are zero, the Total is 0. 52A
                    ' is not touched on this path.
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                            mCONCEPTOS("DNOM").Total += .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    ElseIf mTRABAJADOR1.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                        mCONCEPTOS("52").Total = 0
                    Else
                        Prima_Vacacional = (mCONCEPTOS("DVAC").Total * mCONCEPTOS("21").Total + mCONCEPTOS("30").Total) / 365
                        PROMEDIO_VARIABLE_DIARIO = (mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / TOTALespeciedinero
                        SBC = mTRABAJADOR1.SueldoIntegrado

                        ' This takes the newest rate row dated no later than the period's start.
                        ' With no such row every rate stays 0, and all five parts come out 0.
                        filasIMSS = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                        If filasIMSS.Length > 0 Then
                            filaIMSS = filasIMSS(0)
                            ' Each rate column maps DBNull to 0. cvst and ivst act as multiples of
                            ' UMA_Diario that cap the salary base. The other columns are
                            ' percentages and are divided by 100 below.
                            pctSBC = IIf(Not IsDBNull(filaIMSS.Item("cpt")), filaIMSS.Item("cpt"), 0)
                            pctPDT_p = IIf(Not IsDBNull(filaIMSS.Item("pdt")), filaIMSS.Item("pdt"), 0)
                            pctPDT = IIf(Not IsDBNull(filaIMSS.Item("crpt")), filaIMSS.Item("crpt"), 0)
                            pctDinero_p = IIf(Not IsDBNull(filaIMSS.Item("ivt")), filaIMSS.Item("ivt"), 0)
                            pctDinero = IIf(Not IsDBNull(filaIMSS.Item("cvt")), filaIMSS.Item("cvt"), 0)
                            pctIVCM = IIf(Not IsDBNull(filaIMSS.Item("cvst")), filaIMSS.Item("cvst"), 0)
                            pctIVCM_p = IIf(Not IsDBNull(filaIMSS.Item("ivst")), filaIMSS.Item("ivst"), 0)
                        End If

                        ' The excess part charges only the SBC above three daily UMAs. SBC 500,
                        ' UMA 100, cpt 1.1 and 15 days give (500 - 300) × 0.011 × 15 = 33. An SBC
                        ' under 300 would give a negative amount, which is clamped to 0.
                        MONTO_EXCEDENTE = (SBC - UMA_Diario * 3) * (pctSBC / 100) * totalespeciedineroNeto

                        If MONTO_EXCEDENTE < 0 Then
                            MONTO_EXCEDENTE = 0
                        End If

                        ' Both PDT parts apply to the full SBC over the same net day count, with
                        ' separate rates. SBC 500, a rate of 0.25 and 15 days give 18.75.
                        MONTO_PDT = SBC * (pctPDT_p / 100) * TOTALespeciesubs
                        MONTO_PDT_P = SBC * (pctPDT / 100) * totalespeciedeterminada

                        ' The salary base is capped at ivst UMAs. With ivst 25 and UMA 100 the cap
                        ' is 2,500, so SueldoIntegrado 3,000 uses 2,500 and 2,000 uses 2,000. The
                        ' base is then multiplied by ivt/100 and resultado_compdinero days.
                        If mTRABAJADOR1.SueldoIntegrado >= pctIVCM_p * UMA_Diario Then
                            MONTO_DINERO = (UMA_Diario) * pctIVCM_p * (pctDinero_p / 100) * resultado_compdinero
                        Else
                            MONTO_DINERO = (mTRABAJADOR1.SueldoIntegrado) * (pctDinero_p / 100) * resultado_compdinero
                        End If

                        ' Same capping scheme, with cvst as the UMA multiple and cvt as the
                        ' percentage, over the same reduced day count.
                        If mTRABAJADOR1.SueldoIntegrado >= pctIVCM * UMA_Diario Then
                            MONTO_IVCM = (UMA_Diario) * pctIVCM * (pctDinero / 100) * resultado_IVCM
                        Else
                            MONTO_IVCM = (mTRABAJADOR1.SueldoIntegrado) * (pctDinero / 100) * resultado_IVCM
                        End If

                        If MONTO_EXCEDENTE < 0 Then
                            MONTO_EXCEDENTE = 0
                        End If

                        ' 52 is the sum of all five parts, while 52A receives only the two capped
                        ' ones. A captured 52A therefore survives only if d_52A runs after this
                        ' method.
                        mCONCEPTOS("52").Total = MONTO_EXCEDENTE + MONTO_PDT + MONTO_PDT_P + MONTO_DINERO + MONTO_IVCM

                        mCONCEPTOS("52A").Total = MONTO_DINERO + MONTO_IVCM

                    End If

                End With

            End With


        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured Cap1 replaces the 52A value that d_52 wrote; Exento and Gravado are zeroed
    ''' either way.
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
    ''' 52D is never derived; only a captured Cap1 sets its Total, and Exento and Gravado are always
    ''' zeroed.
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
#End Region

    ''' <summary>
    ''' A captured 53 writes Cap1 to both 53 and 45, so later readers of 45 see the captured amount.
    ''' Otherwise 53 mirrors 45's Total. Exento and Gravado are left as they are.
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
    ''' 53A takes only a captured Cap1; an uncaptured one keeps its prior Total, and Exento and
    ''' Gravado are zeroed.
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
    ''' 53B takes only a captured Cap1. Otherwise its Total, Exento and Gravado are left unchanged.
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
    ''' 53C follows the same captured-only rule as 53B and does not touch Exento or Gravado.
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


    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                With mTRABAJADOR
                    With mPERIODO


                        If mCONCEPTOS.Item("53D").Capturado Then
                            mCONCEPTOS.Item("53D").Total = mCONCEPTOS.Item("53D").Cap1
                        Else
                            ' An uncaptured 53D is computed only for company "002" at month end
                            ' with TipoFactor SPA, SNA or SMB, as 0.1% of 53: 53 = 1,000 gives 1.
                            ' In every other case its Total is left unchanged. Because it reads
                            ' 53, it must run after d_53.
                            If mTRABAJADOR.ClaveCompania.Trim = "002" And .IsMesFin = True And (mTRABAJADOR.TipoFactor.Trim = "SPA" Or mTRABAJADOR.TipoFactor.Trim = "SNA" Or mTRABAJADOR.TipoFactor.Trim = "SMB") Then
                                mCONCEPTOS.Item("53D").Total = mCONCEPTOS("53").Total * 0.001


                            End If
                        End If


                    End With
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                With mPERIODO

                    ' A captured 54 with a nonzero Cap1 sets both 54 and 54A. A captured one with
                    ' Cap1 = 0 leaves both unchanged, and Cap2 and Cap3 are ignored.
                    If mCONCEPTOS.Item("54").Capturado Then
                        If mCONCEPTOS.Item("54").Cap1 <> 0 Then
                            mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("54").Cap1
                            mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("54").Cap1
                        End If
                    Else

                        ' An uncaptured 54 copies 42's Total into 54 and 54A. TipoNomina 6 then
                        ' zeroes both, so the order of these assignments matters.
                        mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("42").Total
                        mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("42").Total
                        If .TipoNomina = 6 Then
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

    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim BASEPA As Double
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    With mPERIODO

                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else

                            ' The base amount is the sum of the 51, 51B and 51C Totals.
                            BASEPA = mCONCEPTOS.Item("51").Total + mCONCEPTOS.Item("51B").Total + mCONCEPTOS.Item("51C").Total

                            ' LoadKardexBasico is called on the worker before the shared
                            ' CalculaPensionAlimenticia. That call receives PERC's Total, the
                            ' base, 51A and 52, so 52 must already be computed; the last five
                            ' arguments are passed as 0.
                            mTRABAJADOR.LoadKardexBasico()
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, .TipoNomina, .Clave, mCONCEPTOS("PERC").Total, BASEPA,
                                                                                     mCONCEPTOS("51A").Total, mCONCEPTOS("52").Total, 0, 0, 0, 0, 0)

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function
End Class
