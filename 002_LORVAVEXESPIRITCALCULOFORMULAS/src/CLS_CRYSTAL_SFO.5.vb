' Calculates payroll concepts for one worker and one period: food vouchers and their complement,
' disability subsidy, net-pay adjustment, a reimbursement, and the withholding tax in three
' variants. Each formula reads day counters (DVIG, DVAC, SEPD, DPEND, DAUS, DIASO, DIASC),
' captured values Cap1 to Cap3, and month-to-date AcumuladoMensual figures from the annual
' collection. It then writes Total, Exento and Gravado back into the shared concept collection.
' PGR1 serves as the running taxable base: several perceptions add to it, and the tax functions
' read it, so they must run after those perceptions. Any exception is caught and shown in a
' MessageBox, and the function returns Nothing.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SFO
    Implements I_FORMULARIO

#Region "Formulas"
    ''' <summary>
    ''' Computes food vouchers (concept 45) from worker category, company key and factor type, caps
    ''' them, and mirrors the result into exempt concept 49; PGR1 is not touched here.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Cpt As CLS_COLLECTION_CONCEPTOS, cptSystem As CLS_COLLECTION_CONCEPTOS
            Dim DiasHechos As Double, AcumValesDespensa As Double, DiasEmpresa As Double, ValesDespensa As Double, AC_CompValesDespensa As Double, DiasDelMes As Integer
            Dim ValesDespensa_OTR As Double, DiasLaboradosTotalesAcum As Double, ValesDespensaDiarioCT_AC As Double, RegPatEmp As String
            Dim ValesDespensaDiarioCT As Double, ValesDespensaEXCE_AC As Double, ValesDespensaEXCE As Double, ValesDespensaDiario As Double
            Dim ValesDespensaDiarioSP As Double, AC_ValesDespensaEXCE As Double
            Dim Comp_ValesDespensa As Double = 0
            Dim ValesDespensaOrden As Double
            Dim ValesDespensaMaximoOrd As Double
            Dim ValesDespensaMaximo As Double
            Dim Periodo As CLS_PERIODO
            Dim Trabajador As CLS_TRABAJADORc
            Dim mCPT As CLS_COLLECTION_CONCEPTOS
            Dim mManu As CLS_COLLECTION_CONCEPTOS

            p_45_ValesDespensa = Nothing
            Periodo = mPERIODO
            Trabajador = mTRABAJADOR
            cptSystem = mCONCEPTOS
            mManu = mANUALES
            Cpt = mCONCEPTOS
            ' Days worked in the period are vigentes plus vacation, SEPD and DPEND, less absences
            ' net of DIASO; e.g. 15+0+0+0-(2-1) = 14.
            DiasHechos = Cpt.Item("DVIG").Total + Cpt.Item("DVAC").Total + Cpt.Item("SEPD").Total + Cpt.Item("DPEND").Total
            DiasHechos = DiasHechos - (Cpt.Item("DAUS").Total - Cpt.Item("DIASO").Total)
            ' For a hire inside the period the counter figure is replaced, not adjusted, by
            ' calendar days from hire to period end inclusive; hired on the 10th with the period
            ' ending the 15th gives 5+1 = 6, so absences are ignored.
            If mTRABAJADOR.FechaIngreso >= Periodo.FechaInicial And mTRABAJADOR.FechaIngreso <= Periodo.FechaFinal Then
                DiasHechos = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, Periodo.FechaFinal) + 1
            End If

            ' Same day arithmetic over month-to-date accumulations; DiasEmpresa is then the days
            ' for the whole month so far including this period, used by the month-end company
            ' rules.
            AcumValesDespensa = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
            AcumValesDespensa = AcumValesDespensa - (mANUALES("DAUS").AcumuladoMensual - mANUALES("DIASO").AcumuladoMensual)
            DiasEmpresa = DiasHechos + AcumValesDespensa
            DiasDelMes = DateTime.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))
            ' Daily cap base is the UMA only when Aplica_Uma is exactly "SI", otherwise
            ' SalarioMinimoDf.
            ValesDespensaMaximoOrd = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Cap is the base times 15 days plus DPEND; with base 100 and DPEND 0 the cap is 1500.
            ValesDespensaMaximo = ValesDespensaMaximoOrd * (15 + Cpt.Item("DPEND").Total)
            ValesDespensa = 0

            ' A captured Cap1 overrides every rule below, but it still goes through the cap at the
            ' end.
            If Cpt.Item("45").Capturado Then
                If Not Cpt.Item("45").Cap1 = 0 Then ValesDespensa = Cpt.Item("45").Cap1 Else ValesDespensa = 0
            Else
                'Valecitos
                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    ' Category S outside the five listed companies uses a percentage of pay:
                    ' SueldoDiario × DiasHechos × ValesDespensaSp, e.g. 300 × 14 × 0.1 = 420.
                    If mTRABAJADOR.ClaveCompania.Trim <> "009" And mTRABAJADOR.ClaveCompania.Trim <> "012" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "006" Then
                        ValesDespensaDiarioSP = gPARAMS02.ValesDespensaSp
                        ValesDespensa = mTRABAJADOR.SueldoDiario * DiasHechos * ValesDespensaDiarioSP
                    Else
                        ' Company 009 gets a fixed monthly amount by factor type, prorated by
                        ' calendar days: 135/30×14 = 63; any other factor type leaves 0.
                        If mTRABAJADOR.ClaveCompania.Trim = "009" And mTRABAJADOR.TipoFactor.Trim = "SPB" Then ValesDespensa = 135 / DiasDelMes * DiasHechos
                        If mTRABAJADOR.ClaveCompania.Trim = "009" And mTRABAJADOR.TipoFactor.Trim = "SNB" Then ValesDespensa = 350 / DiasDelMes * DiasHechos

                        ' Company 012 prorates ValesDespensaSc over Periodo.Dias, and adds DIASO
                        ' again on top of DiasHechos.
                        If mTRABAJADOR.ClaveCompania.Trim = "012" Then ValesDespensa = gPARAMS02.ValesDespensaSc / Periodo.Dias * (DiasHechos + Cpt.Item("DIASO").Total)
                        If mTRABAJADOR.ClaveCompania.Trim = "006" And Periodo.IsMesFin Then
                            ' Company 006 pays only in the closing period of the month: 250 minus
                            ' what concept 45 already paid this month, prorated over the month;
                            ' 250-100 = 150, and 150/30×30 = 150.
                            ValesDespensaDiarioSP = 250 - mANUALES("45").AcumuladoMensual
                            ' DiasEmpresa already counts the DIASO days of the period and the month.
                            ValesDespensa = ValesDespensaDiarioSP / DiasDelMes * DiasEmpresa
                        End If

                        ' Company 002 pays a flat amount at month end; SPA qualifies at exactly 21
                        ' days, SNA needs more than 21. Companies 002, 003 and 006 get 0 in other
                        ' periods.
                        If mTRABAJADOR.ClaveCompania.Trim = "002" And Periodo.IsMesFin And mTRABAJADOR.TipoFactor.Trim = "SPA" And DiasEmpresa >= 21 Then ValesDespensa = 440
                        If mTRABAJADOR.ClaveCompania.Trim = "002" And Periodo.IsMesFin And mTRABAJADOR.TipoFactor.Trim = "SNA" And DiasEmpresa > 21 Then ValesDespensa = 470
                        If mTRABAJADOR.ClaveCompania.Trim = "003" And Periodo.IsMesFin Then ValesDespensa = 530 / DiasDelMes * DiasEmpresa
                    End If
                Else
                    'Valecitos
                    If mTRABAJADOR.ClaveCompania.Trim <> "009" Then
                        ValesDespensaDiarioCT = gPARAMS02.ValesDespensaCp
                        ValesDespensa = mTRABAJADOR.SueldoDiario * (DiasHechos + Cpt.Item("DIASO").Total) * ValesDespensaDiarioCT
                    ElseIf mTRABAJADOR.ClaveCompania.Trim = "009" Then
                        ValesDespensa = mTRABAJADOR.SueldoDiario * 0.08 * DiasHechos
                    End If
                End If
            End If
            ' The cap applies to every path, captured values included.
            If ValesDespensa > ValesDespensaMaximo Then ValesDespensa = ValesDespensaMaximo

            Cpt.Item("45").Total = ValesDespensa

            'CALCULO EXCENTO
            Comp_ValesDespensa = IIf(Cpt.Item("45").Total <= ValesDespensaMaximo, Cpt.Item("45").Total, ValesDespensaMaximo)

            ' Because Total was already capped, the IIf above always yields Total, so 49 carries
            ' the whole amount as exempt and 45 Gravado comes out 0.
            Cpt.Item("49").Total = Comp_ValesDespensa
            Cpt.Item("49").Exento = Comp_ValesDespensa
            Cpt.Item("45").Gravado = Cpt.Item("45").Total - Cpt.Item("49").Exento

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Voucher complement (concept 45A): paid only when captured, prorated by days worked, fully
    ''' taxable and added to PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Cpt As CLS_COLLECTION_CONCEPTOS, cptSystem As CLS_COLLECTION_CONCEPTOS
            Dim DiasHechos As Double, AcumValesDespensa As Double, DiasEmpresa As Double, Comp_ValesDespensa As Double
            Dim Comp_ValesDespensa_OTR As Double, DiasDelMes As Integer, DiasEmpresaObrero As Double, DiasHechosObrero As Double, AC_CompValesDespensa As Double
            Dim DiasLaboradosTotales As Double, DiasLaboradosTotalesAcum As Double, Valescine As Double = 0
            Dim Periodo As CLS_PERIODO
            Dim Trabajador As CLS_TRABAJADORc
            Dim mCPT As CLS_COLLECTION_CONCEPTOS
            Dim mManu As CLS_COLLECTION_CONCEPTOS
            Dim salmin As Double

            p_45A_ComplementoVales = Nothing
            cptSystem = mCONCEPTOS
            Trabajador = mTRABAJADOR
            mManu = mANUALES
            Cpt = mCONCEPTOS
            Periodo = mPERIODO

            ' Reset first so an uncaptured worker ends with 0 rather than a value left from an
            ' earlier run.
            Cpt.Item("45A").Total = 0
            Trabajador.LoadKardexBasico()

            DiasDelMes = DateTime.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))
            DiasHechos = Cpt.Item("DVIG").Total + Cpt.Item("DVAC").Total + Cpt.Item("SEPD").Total + Cpt.Item("DPEND").Total
            ' Same arithmetic as the voucher formula: absences subtracted, DIASO added back.
            DiasHechos = DiasHechos - Cpt.Item("DAUS").Total + Cpt.Item("DIASO").Total
            AcumValesDespensa = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
            AcumValesDespensa = AcumValesDespensa - mANUALES("DAUS").AcumuladoMensual + mANUALES("DIASO").AcumuladoMensual
            DiasEmpresa = DiasHechos + AcumValesDespensa
            salmin = GetSalarioMinimo_(mTRABAJADOR, Periodo)

            Valescine = salmin * DiasHechos
            Valescine = Math.Round(Valescine, 0)
            ' Cap1 is a monthly amount. Category C prorates over a fixed 30-day month, others over
            ' the real month length; with Cap1 600 and 15 days, C gives 300 and a 28-day month
            ' gives 321.43.
            If Cpt.Item("45A").Capturado Then
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    Cpt.Item("45A").Total = Cpt.Item("45A").Cap1 / 30 * DiasHechos
                Else
                    Cpt.Item("45A").Total = Cpt.Item("45A").Cap1 / DiasDelMes * DiasHechos
                End If
            End If
            ' Adding to PGR1 is what makes this concept reach the tax base read by the d_51
            ' functions.
            Cpt.Item("PGR1").Total = Cpt.Item("PGR1").Total + Cpt.Item("45A").Total
            Cpt.Item("45A").Exento = 0
            Cpt.Item("45A").Gravado = Cpt.Item("45A").Total - Cpt.Item("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Disability subsidy (concept 46); computed only when the Subsidio_Incap parameter is
    ''' non-zero, otherwise left untouched.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Exento de Impuestos
        'Gravado de Cuotas Seguro Social
        Try
            Dim Cpt As CLS_COLLECTION_CONCEPTOS
            p_46_SUBSIDIO_POR_INCAP_ = Nothing
            Cpt = mCONCEPTOS
            With mTRABAJADOR
                ' With all three captures at zero, Total keeps whatever it already held, and the
                ' Exento/Gravado split below still runs on it.
                If gPARAMS02.Subsidio_Incap <> 0 Then
                    ' The first non-zero capture wins: Cap1 is days at 40% of daily salary
                    ' (200×0.4×3 = 240), Cap2 is days at full daily salary, and Cap3 is a fixed
                    ' amount.
                    If Not Cpt.Item("46").Cap1 = 0 Then
                        Cpt.Item("46").Total = .SueldoDiario * 0.4 * Cpt.Item("46").Cap1
                    ElseIf Not Cpt.Item("46").Cap2 = 0 Then
                        Cpt.Item("46").Total = .SueldoDiario * Cpt.Item("46").Cap2
                    ElseIf Not Cpt.Item("46").Cap3 = 0 Then
                        Cpt.Item("46").Total = Cpt.Item("46").Cap3
                    End If

                    ' Parameter value 1 makes the whole amount taxable; any other non-zero value
                    ' makes it fully exempt. Nothing is added to PGR1.
                    Cpt.Item("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, Cpt.Item("46").Total)
                    Cpt.Item("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, Cpt.Item("46").Total, 0)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net-pay adjustment (concept 50): the first non-zero of Cap1, Cap2 or Cap3 becomes Total,
    ''' which is fully taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Cpt As CLS_COLLECTION_CONCEPTOS, Ausentismo As Double, DiasEmpresa As Double, DiasDelMes As Integer
            Dim AjusteNetAnt As Double
            p_50_AJUSTE_SUELDOS_NETOS_ = Nothing
            Cpt = mCONCEPTOS


            ' If all captures are zero, Total keeps its prior value, and that value is still added
            ' to PGR1 below.
            If Not Cpt.Item("50").Cap1 = 0 Then
                Cpt.Item("50").Total = Cpt.Item("50").Cap1
            ElseIf Not Cpt.Item("50").Cap2 = 0 Then
                Cpt.Item("50").Total = Cpt.Item("50").Cap2
            ElseIf Not Cpt.Item("50").Cap3 = 0 Then
                Cpt.Item("50").Total = Cpt.Item("50").Cap3
            End If

            ' Runs on every call, so calling this twice in the same calculation adds the amount to
            ' PGR1 twice.
            Cpt.Item("PGR1").Total = Cpt.Item("PGR1").Total + Cpt.Item("50").Total
            Cpt.Item("50").Exento = 0
            Cpt.Item("50").Gravado = Cpt.Item("50").Total - Cpt.Item("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reimbursement concept 56B follows the same capture-priority pattern as concept 50 and is
    ''' fully taxable.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Cpt As CLS_COLLECTION_CONCEPTOS
            p_56B_RembolsoInfonavit = Nothing
            Cpt = mCONCEPTOS
            If Not Cpt.Item("56B").Cap1 = 0 Then
                Cpt.Item("56B").Total = Cpt.Item("56B").Cap1
            ElseIf Not Cpt.Item("56B").Cap2 = 0 Then
                Cpt.Item("56B").Total = Cpt.Item("56B").Cap2
            ElseIf Not Cpt.Item("56B").Cap3 = 0 Then
                Cpt.Item("56B").Total = Cpt.Item("56B").Cap3
            End If
            ' Feeds PGR1 so the tax formulas include this amount; it must run before them.
            Cpt.Item("PGR1").Total = Cpt.Item("PGR1").Total + Cpt.Item("56B").Total
            Cpt.Item("56B").Exento = 0
            Cpt.Item("56B").Gravado = Cpt.Item("56B").Total - Cpt.Item("56B").Exento
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the tax attributable to special payments flagged with Reglamento 86 (concepts 08A,
    ''' 31, 31A) by a marginal-rate method, storing the result in 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Impuestos Obrero - Patronales, Aplicacion Reglamento 86
        Try
            Dim Cpt As CLS_COLLECTION_CONCEPTOS, Base As Double, TablaImpuesto As CLS_TABLAS_IMPUESTOS
            Dim TablaSubsidio As CLS_TABLAS_IMPUESTOS, DiasDelMes As Integer, SueldoDiarioNormalMensual As Double, IsptSadBase As Double
            Dim IMSS_Paga As Double = 0, Isr_EmpPaga As Double = 0
            Dim PorcentajeParaExcento As Double, IsptDerLey As Double, IsptSinExe As Double, DiferenciaIspt As Double
            Dim ISPT_Tb23 As CLS_IMPUESTOS = New CLS_IMPUESTOS, ISPT_TB24 As CLS_IMPUESTOS = New CLS_IMPUESTOS, ISPT_TB25 As CLS_IMPUESTOS = New CLS_IMPUESTOS
            Dim IsaLey_mas_PTU As Double, PtuFactor As Double, IsrPtuGrav As Double, SumaTotal_GravPtu As Double
            Dim SumaTotal_GrabIsrPtu As Double

            d_51x_REGLAMENTO_86_PTU_ = Nothing
            Cpt = mCONCEPTOS

            DiasDelMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' Monthly ordinary salary uses a fixed 30 days regardless of DiasDelMes.
            SueldoDiarioNormalMensual = mTRABAJADOR.SueldoDiario * 30
            SumaTotal_GrabIsrPtu = 0
            SumaTotal_GravPtu = 0
            ' Tax on ordinary salary alone is the baseline; each concept's extra tax is measured
            ' against it.
            ISPT_Tb23.CalculoReglamento113_(SueldoDiarioNormalMensual)
            ' A captured 51B uses Cap1 directly and skips the whole calculation.
            If Cpt.Item("51B").Capturado = True Then
                Cpt.Item("51B").Total = Cpt.Item("51B").Cap1
            Else
                ' Only concepts flagged with Reglamento 86 contribute; others add 0.
                If Cpt.Item("08A").Reglamento = 86 Then
                    IsaLey_mas_PTU = Cpt.Item("08A").Total
                    ' Spreads the payment to a monthly equivalent: 3650/365×30.4 = 304.
                    PtuFactor = IsaLey_mas_PTU / 365 * 30.4
                    IsptSadBase = SueldoDiarioNormalMensual + PtuFactor
                    ISPT_TB24.CalculoReglamento113_(IsptSadBase)
                    ' Tax on salary plus that monthly share minus tax on salary alone gives the
                    ' marginal tax. Dividing it by the share gives an effective rate, applied to
                    ' the full payment: a difference of 30 on 304 gives a rate of about 0.0987,
                    ' and 3650 × that ≈ 360.2. A zero share yields 0 and avoids dividing by zero.
                    DiferenciaIspt = ISPT_TB24.ISPT - ISPT_Tb23.ISPT
                    If PtuFactor <> 0 Then
                        PorcentajeParaExcento = DiferenciaIspt / PtuFactor
                        IsrPtuGrav = IsaLey_mas_PTU * PorcentajeParaExcento
                    Else
                        IsrPtuGrav = 0
                    End If
                Else
                    IsrPtuGrav = 0
                End If

                ' For concept 31 only the part above its exempt portion EX31 is used. ISPT_TB24 is
                ' recalculated before each read, so reusing it across concepts is harmless.
                If Cpt.Item("31").Reglamento = 86 Then
                    IsaLey_mas_PTU = Cpt.Item("31").Total - Cpt.Item("EX31").Total
                    PtuFactor = IsaLey_mas_PTU / 365 * 30.4
                    IsptSadBase = SueldoDiarioNormalMensual + PtuFactor
                    ISPT_TB24.CalculoReglamento113_(IsptSadBase)
                    DiferenciaIspt = ISPT_TB24.ISPT - ISPT_Tb23.ISPT
                    If PtuFactor <> 0 Then
                        PorcentajeParaExcento = DiferenciaIspt / PtuFactor
                        SumaTotal_GrabIsrPtu = SumaTotal_GrabIsrPtu + (IsaLey_mas_PTU * PorcentajeParaExcento)
                    Else
                        SumaTotal_GrabIsrPtu = SumaTotal_GrabIsrPtu + 0
                    End If
                Else
                    SumaTotal_GrabIsrPtu = SumaTotal_GrabIsrPtu + 0
                End If

                ' Concept 31A uses its full Total.
                If Cpt.Item("31A").Reglamento = 86 Then
                    IsaLey_mas_PTU = Cpt.Item("31A").Total
                    PtuFactor = IsaLey_mas_PTU / 365 * 30.4
                    IsptSadBase = SueldoDiarioNormalMensual + PtuFactor
                    ISPT_TB24.CalculoReglamento113_(IsptSadBase)
                    DiferenciaIspt = ISPT_TB24.ISPT - ISPT_Tb23.ISPT
                    If PtuFactor <> 0 Then
                        PorcentajeParaExcento = DiferenciaIspt / PtuFactor
                        SumaTotal_GrabIsrPtu = SumaTotal_GrabIsrPtu + (IsaLey_mas_PTU * PorcentajeParaExcento)
                    Else
                        SumaTotal_GrabIsrPtu = SumaTotal_GrabIsrPtu + 0
                    End If
                Else
                    SumaTotal_GrabIsrPtu = SumaTotal_GrabIsrPtu + 0
                End If

                ' The three contributions are summed and clamped at 0, so a negative marginal
                ' difference cannot reduce other taxes.
                Cpt.Item("51B").Total = SumaTotal_GrabIsrPtu + IsrPtuGrav
                If Cpt.Item("51B").Total < 0 Then
                    Cpt.Item("51B").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Withholding from a single table lookup on this period's PGR1, with no accumulation or
    ''' projection; the table is chosen by the period's Tabla_Ispt name.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc = Nothing
        Try
            Dim Cpt As CLS_COLLECTION_CONCEPTOS, CodigoImpuesto As Integer, PeriodoMes As Integer
            Dim ISPT_Proyectado As Double, TotalGravado As Double, Isc_OBRERO As Double, impuestoSegunTabla As Double, subsidioSegunTabla As Double
            Dim Periodo As CLS_PERIODO
            d_51_ISPT_SegunTabla = Nothing
            Trabajador = mTRABAJADOR

            Periodo = mPERIODO
            Cpt = mCONCEPTOS

            TotalGravado = Cpt.Item("PGR1").Total

            impuestoSegunTabla = 0
            subsidioSegunTabla = 0
            ' With no positive taxable base, both tax and subsidy are zero.
            If TotalGravado > 0 Then
                impuestoSegunTabla = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, TotalGravado)
                subsidioSegunTabla = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, TotalGravado)
            End If

            Cpt.Item("IMP1").Total = impuestoSegunTabla
            Cpt.Item("CRED").Total = subsidioSegunTabla

            ' Net tax decides the output concept: positive goes to 51, and negative goes to 51A
            ' still as a negative number. An exact 0 leaves both 51 and 51A with their previous
            ' values.
            Isc_OBRERO = Cpt.Item("IMP1").Total - Cpt.Item("CRED").Total

            ' The two concepts are mutually exclusive: setting one zeroes the other.
            If Isc_OBRERO > 0 Then
                Cpt.Item("51").Total = Isc_OBRERO
                Cpt.Item("51A").Total = 0
            ElseIf Isc_OBRERO < 0 Then
                Cpt.Item("51").Total = 0
                Cpt.Item("51A").Total = Isc_OBRERO
            End If

            ' A captured 51 takes the first non-zero capture and zeroes 51A. If every capture is
            ' 0, the computed 51 stays.
            If Cpt.Item("51").Capturado = True Then
                Cpt.Item("51A").Total = 0
                If Not Cpt.Item("51").Cap1 = 0 Then
                    Cpt.Item("51").Total = Cpt.Item("51").Cap1
                ElseIf Not Cpt.Item("51").Cap2 = 0 Then
                    Cpt.Item("51").Total = Cpt.Item("51").Cap2
                ElseIf Not Cpt.Item("51").Cap3 = 0 Then
                    Cpt.Item("51").Total = Cpt.Item("51").Cap3
                End If
            End If

            ' Checked after 51, so when both are captured 51A wins and 51 ends at 0.
            If Cpt.Item("51A").Capturado = True Then
                Cpt.Item("51").Total = 0
                If Not Cpt.Item("51A").Cap1 = 0 Then
                    Cpt.Item("51A").Total = Cpt.Item("51A").Cap1
                ElseIf Not Cpt.Item("51A").Cap2 = 0 Then
                    Cpt.Item("51A").Total = Cpt.Item("51A").Cap2
                ElseIf Not Cpt.Item("51A").Cap3 = 0 Then
                    Cpt.Item("51A").Total = Cpt.Item("51A").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Withholding that accumulates the month at its closing period or projects a full month
    ''' otherwise, using rows from tables 113 and 115.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc = Nothing
        Try
            Dim Cpt As CLS_COLLECTION_CONCEPTOS, CodigoImpuesto As Double
            Dim DiasHechos As Double, Impuesto_Proyectado As Double, Impuesto As Double, Subsidio As Double
            Dim ISR_Proyectado As Double, TotalGravado As Double, Isc_OBRERO As Double, Dias_Proyecta As Double
            Dim AcumGrav As Double, AcumDiasHechos As Double, CtMILIMSS As Double, TablaImpuesto As CLS_TABLAS_IMPUESTOS
            Dim Tb23 As DataTable
            Dim Tb33 As CLS_TABLAS_IMPUESTOS, TablaSubsidio As CLS_TABLAS_IMPUESTOS
            Dim Tb35 As CLS_TABLAS_IMPUESTOS
            Dim Cpt_System As CLS_COLLECTION_CONCEPTOS, Periodo As CLS_PERIODO
            Dim mManu As CLS_COLLECTION_CONCEPTOS
            Dim ACUMdiasIMSS As Double, ACUMCtDiasIMSS As Double, AcumGravSP As Double, SueldoDiarioNormalMensual As Double
            Dim CTDiasIMSS As Double, ISPT_Proyectas As Double

            d_51_ISPT_ = Nothing
            Trabajador = mTRABAJADOR
            Cpt = mCONCEPTOS
            Periodo = mPERIODO
            mManu = mANUALES
            Dias_Proyecta = gPARAMS02.DiasProyecta

            ' Period days here include DIASC and exclude DIASO, unlike the voucher formulas.
            AcumDiasHechos = Cpt.Item("DVIG").Total + Cpt.Item("SEPD").Total + Cpt.Item("DPEND").Total + Cpt.Item("DVAC").Total + Cpt.Item("DIASC").Total
            AcumDiasHechos = AcumDiasHechos - Cpt.Item("DAUS").Total
            ACUMdiasIMSS = mManu.Item("DVIG").AcumuladoMensual + mManu.Item("SEPD").AcumuladoMensual + mManu.Item("DPEND").AcumuladoMensual + mManu.Item("DVAC").AcumuladoMensual + mManu.Item("DIASC").AcumuladoMensual
            ACUMdiasIMSS = ACUMdiasIMSS - mManu.Item("DAUS").AcumuladoMensual
            DiasHechos = AcumDiasHechos + ACUMdiasIMSS

            If Cpt.Item("PGR1").Total > 0 Then
                ' At month end the base is the month-to-date PGR1 plus this period. Otherwise it
                ' projects: (PGR1_anterior + PGR1)/days × DiasProyecta, e.g. (0+3000)/15×30.4 =
                ' 6080. Zero or negative days give a base of 0.
                If Periodo.IsMesFin Then
                    AcumGrav = IIf(AcumDiasHechos > 0, mANUALES("PGR1").AcumuladoMensual + Cpt.Item("PGR1").Total, 0)
                Else
                    AcumGrav = IIf(AcumDiasHechos > 0, ((Trabajador.PGR1_anterior + Cpt.Item("PGR1").Total) / AcumDiasHechos) * Dias_Proyecta, 0)
                End If

                ' A non-zero capture replaces both the period total and the accumulated base, so
                ' the captured figure is taxed as if it were the monthly amount.
                If Not Cpt.Item("PGR1").Cap1 = 0 Then
                    Cpt.Item("PGR1").Total = Cpt.Item("PGR1").Cap1
                    AcumGrav = Cpt.Item("PGR1").Total
                ElseIf Not Cpt.Item("PGR1").Cap2 = 0 Then
                    Cpt.Item("PGR1").Total = Cpt.Item("PGR1").Cap2
                    AcumGrav = Cpt.Item("PGR1").Total
                ElseIf Not Cpt.Item("PGR1").Cap3 = 0 Then
                    Cpt.Item("PGR1").Total = Cpt.Item("PGR1").Cap3
                    AcumGrav = Cpt.Item("PGR1").Total
                End If

                ' Table rows are picked by the base; Excedente is a percent and is converted to a
                ' fraction.
                Tb35 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(AcumGrav)
                Tb33 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(AcumGrav)
                TablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(AcumGrav)

                AcumGravSP = Tb35.LimiteInferior
                CtMILIMSS = Tb35.CuotaFija
                CodigoImpuesto = Tb35.Excedente / 100

                ' Tax is (base - lower limit) × rate + fixed fee; base 6080, limit 5000, rate 10%,
                ' fee 300 gives 408.
                Impuesto_Proyectado = ((AcumGrav - AcumGravSP) * CodigoImpuesto) + CtMILIMSS ' ---------> POR ISPT
                ' At month end the tax already withheld this month is subtracted. Otherwise the
                ' projected monthly tax is scaled back to the period: 408/30.4×15 = 201.32.
                If Periodo.IsMesFin Then
                    Impuesto_Proyectado = Impuesto_Proyectado - mANUALES("IMP1").AcumuladoMensual
                Else
                    Impuesto_Proyectado = (Impuesto_Proyectado / Dias_Proyecta) * AcumDiasHechos
                End If
                Cpt.Item("IMP1").Total = Impuesto_Proyectado
                If Cpt.Item("IMP1").Capturado Then Cpt.Item("IMP1").Total = Cpt.Item("IMP1").Cap1

                Cpt.Item("SUBS").Total = 0

                ' The subsidy from table 115 is reduced at month end by credit already given, then
                ' prorated by Periodo.Dias; otherwise it is prorated from the projection days.
                CTDiasIMSS = TablaSubsidio.CuotaFija
                If Periodo.IsMesFin Then
                    CTDiasIMSS = CTDiasIMSS - mANUALES("CRED").AcumuladoMensual
                    CTDiasIMSS = CTDiasIMSS / Periodo.Dias * AcumDiasHechos
                Else
                    CTDiasIMSS = (CTDiasIMSS / Dias_Proyecta) * AcumDiasHechos
                End If

                Cpt.Item("CRED").Total = CTDiasIMSS
                If Cpt.Item("CRED").Capturado Then Cpt.Item("CRED").Total = Cpt.Item("CRED").Cap1
            Else
                Cpt.Item("IMP1").Total = 0
                Cpt.Item("SUBS").Total = 0
                Cpt.Item("CRED").Total = 0
            End If

            ' Same netting into 51/51A as the table variant, but captures here use only Cap1, so a
            ' captured concept with Cap1 = 0 forces 0.
            Isc_OBRERO = Cpt.Item("IMP1").Total - Cpt.Item("CRED").Total

            If Isc_OBRERO > 0 Then
                Cpt.Item("51").Total = Isc_OBRERO
                Cpt.Item("51A").Total = 0
            ElseIf Isc_OBRERO < 0 Then
                Cpt.Item("51").Total = 0
                Cpt.Item("51A").Total = Isc_OBRERO
            End If

            ' 51A is checked last, so it overrides 51 when both are captured.
            If Cpt.Item("51").Capturado Then
                Cpt.Item("51").Total = Cpt.Item("51").Cap1
                Cpt.Item("51A").Total = 0
            End If

            If Cpt.Item("51A").Capturado = True Then
                Cpt.Item("51").Total = 0
                Cpt.Item("51A").Total = Cpt.Item("51A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Withholding that projects the rest of the month by assuming the same taxable pay in every
    ''' remaining period, then spreads the month's outstanding tax and subsidy over those periods.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc = Nothing
        Try
            Dim Cpt As CLS_COLLECTION_CONCEPTOS, CodigoImpuesto As Integer, PeriodoMes As Double
            Dim DiasHechos As Double, Impuesto_Proyectado As Double, Impuesto As Double, Subsidio As Double
            Dim ISR_Proyectado As Double, TotalGravado As Double, Isc_OBRERO As Double, Dias_Proyecta As Double
            Dim AcumGrav As Double, Tb23 As CLS_TABLAS_IMPUESTOS, Tb24 As CLS_TABLAS_IMPUESTOS
            Dim Tb25 As CLS_TABLAS_IMPUESTOS, Respuesta As Double
            Dim Cpt_System As CLS_COLLECTION_CONCEPTOS, TotalImpuesto As Double, salmin100 As Double
            Dim Periodo As CLS_PERIODO, Components As Integer, vacdias As Double
            Dim mANUAL As CLS_COLLECTION_CONCEPTOS

            d_51_ISPT_Proyecta = Nothing
            Trabajador = mTRABAJADOR
            Cpt = mCONCEPTOS
            Periodo = mPERIODO
            mANUAL = mANUALES
            ' Remaining periods including the current one: with 2 periods per month, period 1
            ' gives 2 and period 2 gives 1. Values at or below zero are forced to 1 so the later
            ' division is safe.
            Components = Periodo.SecuenciasMes - Periodo.SecuenciaActual + 1
            If Components <= 0 Then Components = 1

            ' Uncaptured: current PGR1 × remaining periods + month-to-date PGR1, e.g. 3000×2+0 =
            ' 6000. A captured Cap1 is used as the whole monthly base.
            If Cpt.Item("PGR1").Capturado Then
                Cpt.Item("PGR1").Total = Cpt.Item("PGR1").Cap1
                AcumGrav = Cpt.Item("PGR1").Total
            Else
                AcumGrav = (Cpt.Item("PGR1").Total * Components) + mANUAL.Item("PGR1").AcumuladoMensual 'ANUAL (PGR)
            End If


            If Cpt.Item("PGR1").Total > 0 Then
                ' The check above uses Total after any capture override, so a captured 0 gives no
                ' tax.
                Tb23 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(AcumGrav)
                Tb24 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(AcumGrav)
                Tb25 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(AcumGrav)

                ' Tax on the projected monthly base minus what the month already withheld; the 115
                ' row's fixed amount, less credit already given, is the subsidy.
                If Cpt.Item("IMP1").Capturado = True Then
                    Cpt.Item("IMP1").Total = Cpt.Item("IMP1").Cap1
                Else
                    Respuesta = Tb23.LimiteInferior
                    TotalImpuesto = Tb23.CuotaFija
                    PeriodoMes = Tb23.Excedente / 100
                    Impuesto_Proyectado = ((AcumGrav - Respuesta) * PeriodoMes) + TotalImpuesto ' ---------> POR ISPT
                    Cpt.Item("IMP1").Total = Impuesto_Proyectado - mANUAL.Item("IMP1").AcumuladoMensual 'MENSUAL
                End If
                If Cpt.Item("CRED").Capturado = True Then
                    Cpt.Item("CRED").Total = Cpt.Item("CRED").Cap1
                Else
                    Subsidio = Tb25.CuotaFija
                    Cpt.Item("CRED").Total = Subsidio - mANUAL.Item("CRED").AcumuladoMensual 'MENSUAL
                End If

                ' Divides for both computed and captured values: a captured IMP1 of 400 with 2
                ' remaining periods ends as 200.
                Cpt.Item("IMP1").Total = Cpt.Item("IMP1").Total / Components
                Cpt.Item("CRED").Total = Cpt.Item("CRED").Total / Components
            Else
                Cpt.Item("IMP1").Total = 0
                Cpt.Item("CRED").Total = 0
                Cpt.Item("SUBS").Total = 0
            End If

            ' Same netting as the other tax variants; an exact 0 leaves 51 and 51A unchanged.
            Isc_OBRERO = Cpt.Item("IMP1").Total - Cpt.Item("CRED").Total
            If Isc_OBRERO > 0 Then
                Cpt.Item("51").Total = Isc_OBRERO
                Cpt.Item("51A").Total = 0
            ElseIf Isc_OBRERO < 0 Then
                Cpt.Item("51").Total = 0
                Cpt.Item("51A").Total = Isc_OBRERO
            End If

            ' Captures take the first non-zero of Cap1 to Cap3. 51A is checked last and wins when
            ' both are captured.
            If Cpt.Item("51").Capturado = True Then
                If Not Cpt.Item("51").Cap1 = 0 Then
                    Cpt.Item("51").Total = Cpt.Item("51").Cap1
                ElseIf Not Cpt.Item("51").Cap2 = 0 Then
                    Cpt.Item("51").Total = Cpt.Item("51").Cap2
                ElseIf Not Cpt.Item("51").Cap3 = 0 Then
                    Cpt.Item("51").Total = Cpt.Item("51").Cap3
                End If
                Cpt.Item("51A").Total = 0
            End If

            If Cpt.Item("51A").Capturado = True Then
                If Not Cpt.Item("51A").Cap1 = 0 Then
                    Cpt.Item("51A").Total = Cpt.Item("51A").Cap1
                ElseIf Not Cpt.Item("51A").Cap2 = 0 Then
                    Cpt.Item("51A").Total = Cpt.Item("51A").Cap2
                ElseIf Not Cpt.Item("51A").Cap3 = 0 Then
                    Cpt.Item("51A").Total = Cpt.Item("51A").Cap3
                End If
                Cpt.Item("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

End Class
