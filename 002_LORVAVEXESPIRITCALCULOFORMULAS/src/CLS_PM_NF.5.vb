' Computes the values of payroll concepts for one worker and one period. Each method reads entries
' of a concept collection keyed by short codes and writes back into those same objects, and some
' methods also read month-to-date figures from a second collection through AcumuladoMensual.
' Several results feed later methods: p_45_ValesDespensa fills "45" and adds to "PSGR", which
' d_53_VALES_DESPENSA_ and d_51_ISPT_ then read. d_51D_AjusteAnualIspt moves a captured "51D"
' amount into "890Z" or "590Z". A captured value (Capturado with Cap1) replaces the computed one.
' Errors are shown in a message box, and any values written before the error stay.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Data.SqlClient
Imports MinetraLogic.Fechas

Partial Public Class CLS_PM_NF
    Implements I_FORMULARIO

    ''' <summary>
    ''' Works out an amount from either the captured Cap1 or the gPARAMS02 settings for the worker's
    ''' category. A computed amount is capped by VMAX, and the exempt part is capped by UMAX. The
    ''' method writes "45", "49" and the "45" exempt value, and adds the taxable remainder to "PSGR"
    ''' with +=, so it relies on one call per calculation of the collection.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim aCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim DIAS_VALES As Double
            ' The days basis is the sum of six day concepts, less "DAUS" net of "DIASO". For
            ' example, DVIG 15 with DAUS 2 and DIASO 1 gives 15 - (2 - 1) = 14.
            DIAS_VALES = gCONCEPTOS("DVIG").Total + gCONCEPTOS("DVAC").Total + gCONCEPTOS("SEPD").Total + gCONCEPTOS("DPEND").Total + gCONCEPTOS("DVAA").Total + gCONCEPTOS("SEPVA").Total

            '20110421
            DIAS_VALES = DIAS_VALES - (gCONCEPTOS("DAUS").Total - gCONCEPTOS("DIASO").Total)

            ' A worker hired inside the period gets the inclusive count from hire date to period
            ' end instead, which discards the absence deduction above. For example, a hire on day
            ' 10 with the period ending on day 15 gives DateDiff 5 + 1 = 6.
            If TRABAJADOR.FechaIngreso >= gPERIODO.FechaInicial And TRABAJADOR.FechaIngreso <= gPERIODO.FechaFinal Then
                DIAS_VALES = DateDiff(DateInterval.Day, TRABAJADOR.FechaIngreso, gPERIODO.FechaFinal) + 1
            End If

            Dim SM As Double
            Dim VMAX As Double
            Dim UMAX As Double
            Dim MONTO As Double
            Dim EXENTO As Double
            Dim TOTAL As Double
            Dim UMA As Double

            Dim DIAS_MES As Integer

            ' The days of the month come from the period's start date, so a period starting in a
            ' 31-day month divides by 31 even if it ends in the next month.
            DIAS_MES = Date.DaysInMonth(Year(gPERIODO.FechaInicial), Month(gPERIODO.FechaInicial))

            ' IIf evaluates both branches. Only the exact string "SI" selects the UMA; any other
            ' value falls back to SalarioMinimoDf.
            SM = IIf(gCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' This uses the separate boolean Exento_UMA, so the exemption base can differ from the
            ' cap base chosen above. mCONCEPTOS and gCONCEPTOS are the same collection.
            UMA = IIf(mCONCEPTOS("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' VMAX starts as a 30.4-day monthly amount, then is turned into a daily rate and
            ' multiplied by a day set that includes "DNOM" and "DIASO". That set differs from
            ' DIAS_VALES.
            VMAX = SM * 30.4

            ' For example, SM 100 gives 3040; with DIAS_MES 30 and 15 counted days, VMAX = 3040 /
            ' 30 * 15 = 1520.
            VMAX = (VMAX / DIAS_MES) * (gCONCEPTOS("DNOM").Total + gCONCEPTOS("DVAC").Total + gCONCEPTOS("SEPD").Total + gCONCEPTOS("DPEND").Total + gCONCEPTOS("DIASO").Total + gCONCEPTOS("DVAA").Total + gCONCEPTOS("SEPVA").Total)

            ' UMAX is a 30-day exempt ceiling, reduced by the "EX49" already accumulated this
            ' month and clamped at zero. With UMA 100 it starts at 3000; an accumulated 2500
            ' leaves 500, and 3200 gives -200, which becomes 0.
            UMAX = UMA * 30

            '20110422
            UMAX = UMAX - aCONCEPTOS("EX49").AcumuladoMensual

            ' Clamping keeps EXENTO from going negative once the month's exemption is used up.
            UMAX = IIf(UMAX <= 0, 0, UMAX)

            MONTO = 0
            ' Concepts "01" plus "02" form the base that the percentage parameters multiply.
            TOTAL = gCONCEPTOS("01").Total + gCONCEPTOS("02").Total

            ' A captured amount is taken as is, with no VMAX cap; only the exempt part is limited
            ' to UMAX.
            If gCONCEPTOS("45").Capturado Then
                MONTO = gCONCEPTOS("45").Cap1
                If MONTO > UMAX Then
                    EXENTO = UMAX
                Else
                    EXENTO = MONTO
                End If
            Else

                ' Category "C" (after Trim) uses the Cp/Cc pair and every other category uses
                ' Sp/Sc. The percentage applies only when it alone is positive, and the fixed
                ' amount only when it alone is positive. If both are zero or both are positive,
                ' MONTO stays 0 and nothing is written.
                If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                    If gPARAMS02.ValesDespensaCp > 0 And gPARAMS02.ValesDespensaCc = 0 Then
                        MONTO = TOTAL * gPARAMS02.ValesDespensaCp
                    ElseIf gPARAMS02.ValesDespensaCp = 0 And gPARAMS02.ValesDespensaCc > 0 Then
                        ' The fixed monthly amount is prorated by days. For example, Cc 1000 with
                        ' DIAS_MES 30 and DIAS_VALES 15 gives 500. A percentage Cp of 0.1 on a
                        ' TOTAL of 4000 gives 400.
                        MONTO = gPARAMS02.ValesDespensaCc / DIAS_MES * DIAS_VALES
                    End If
                Else
                    If gPARAMS02.ValesDespensaSp > 0 And gPARAMS02.ValesDespensaSc = 0 Then
                        MONTO = TOTAL * gPARAMS02.ValesDespensaSp
                    ElseIf gPARAMS02.ValesDespensaSp = 0 And gPARAMS02.ValesDespensaSc > 0 Then
                        MONTO = gPARAMS02.ValesDespensaSc / DIAS_MES * DIAS_VALES
                    End If
                End If

                ' The proportional VMAX cap applies only to computed amounts.
                If MONTO > VMAX Then
                    MONTO = VMAX
                End If

                ' EXENTO is the smaller of MONTO and the remaining UMAX.
                If MONTO > UMAX Then
                    EXENTO = UMAX
                Else
                    EXENTO = MONTO
                End If
            End If

            ' Zero or negative amounts leave "45", "49" and "PSGR" untouched. For example, MONTO
            ' 1520 with EXENTO 500 sets "45" to 1520 and "49" to 500, and adds 1020 to "PSGR".
            If MONTO > 0 Then
                gCONCEPTOS("45").Total = MONTO
                gCONCEPTOS("49").Total = EXENTO

                gCONCEPTOS("45").Exento = EXENTO
                gCONCEPTOS("PSGR").Total += (gCONCEPTOS("45").Total - gCONCEPTOS("45").Exento)
            End If

        Catch ex As Exception
            ' The message carries the worker's Clave so the failing employee can be found in a
            ' batch run.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured value becomes fully taxable. Otherwise the amount is half the monthly salary less
    ''' the "01" total, and its exempt part is capped at 450 daily UMAs. Gravado is assigned only in
    ''' the captured branch.
    ''' </summary>
    Public Function p_45P_Prevision_Social(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim aCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim SM As Double
            Dim UMA As Double
            Dim UMAX As Double
            Dim MONTO As Double
            Dim EXENTO As Double
            Dim TOTAL As Double

            SM = IIf(gCONCEPTOS("45P").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            UMA = gPARAMS02.UMA_Diario

            ' For example, a daily UMA of 100 gives a cap of 100 * 30 * 15 = 45000.
            UMAX = UMA * 30 * 15

            MONTO = 0
            EXENTO = 0
            TOTAL = 0

            If gCONCEPTOS("45P").Capturado Then
                gCONCEPTOS("45P").Total = gCONCEPTOS("45P").Cap1
                gCONCEPTOS("45P").Exento = 0
                gCONCEPTOS("45P").Gravado = gCONCEPTOS("45P").Total
            Else
                ' For example, SueldoMensual 20000 with "01" at 8000 gives 10000 - 8000 = 2000,
                ' all of it exempt under the cap. If "01" exceeds half the salary, both Total and
                ' Exento become negative.
                If gCONCEPTOS("01").Total > 0 And TRABAJADOR.SueldoMensual > 0 Then

                    gCONCEPTOS("45P").Total = (TRABAJADOR.SueldoMensual / 2) - gCONCEPTOS("01").Total

                    If gCONCEPTOS("45P").Total > UMAX Then
                        gCONCEPTOS("45P").Exento = UMAX
                    Else
                        gCONCEPTOS("45P").Exento = gCONCEPTOS("45P").Total
                    End If

                    ' "51" and "52" are added after the exempt part is fixed, so they never count
                    ' as exempt. "51" holds whatever an earlier ISR method wrote into it.
                    gCONCEPTOS("45P").Total += (gCONCEPTOS("51").Total + gCONCEPTOS("52").Total)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_45P_Prevision_Social (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Whether captured or carried over, the total is treated as fully taxable: Exento is forced to
    ''' 0 and Gravado equals Total.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            If gCONCEPTOS("46").Capturado Then
                gCONCEPTOS("46").Total = gCONCEPTOS("46").Cap1
            End If

            gCONCEPTOS("46").Exento = 0
            gCONCEPTOS("46").Gravado = gCONCEPTOS("46").Total - gCONCEPTOS("46").Exento

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When "890Z" is not captured, its Total is left as it is, including a value placed there by
    ''' d_51D_AjusteAnualIspt.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If gCONCEPTOS("890Z").Capturado Then
                gCONCEPTOS("890Z").Total = gCONCEPTOS("890Z").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When "590Z" is not captured, its Total is left as it is, including a value placed there by
    ''' d_51D_AjusteAnualIspt.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If gCONCEPTOS("590Z").Capturado Then
                gCONCEPTOS("590Z").Total = gCONCEPTOS("590Z").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The total is always fully taxable, with Exento 0 and Gravado equal to Total.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If gCONCEPTOS("50").Capturado Then
                gCONCEPTOS("50").Total = gCONCEPTOS("50").Cap1
            End If

            gCONCEPTOS("50").Exento = 0
            gCONCEPTOS("50").Gravado = gCONCEPTOS("50").Total - gCONCEPTOS("50").Exento
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A capture overwrites both "53" and "45" with the same Cap1. Otherwise "53" mirrors the "45"
    ''' total, so p_45_ValesDespensa must run first for the mirror to hold the computed amount.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            If gCONCEPTOS("53").Capturado Then
                gCONCEPTOS("53").Total = gCONCEPTOS("53").Cap1
                gCONCEPTOS("45").Total = gCONCEPTOS("53").Cap1
            Else
                gCONCEPTOS("53").Total = gCONCEPTOS("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds a monthly taxable base from "PGR1" plus "PSGR", applies table 113 to get "IMP1" and
    ''' takes the table 115 cuota fija as "CRED". Their difference goes to "51" when positive or
    ''' "51A" when negative. At month end it uses the month's actual accumulated amounts less what
    ''' was already recorded. In other periods it projects to Dias_Proyecta days and prorates back
    ''' to the counted days.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            Dim aCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim dt As DataTable
            Dim Limite_Inferior As Double
            Dim Cuota_Fija As Double
            Dim Excedente As Double
            Dim isr As Double

            Dim Dias_Proyecta As Double
            Dim BaseGravable As Double
            Dim ImssCesantiaMes As Double
            Dim ImssCesantiaMesNorm As Double

            Dim BaseGravableNorm As Double
            Dim isr_proyecta_norm As Double
            Dim isr_extra As Double
            Dim ISR_Extra_Norm As Double

            Dim limite_busq_prim As Double
            Dim max_bas_gra_men As Double
            Dim cuotaf_base_grav_men As Double

            Dim Impuesto_mensual As Double
            Dim ISR_Anual_A As Double
            Dim ISR_Mensual As Double
            Dim SubsIsr_Anual As Double
            Dim ISR_Anual_B As Double
            Dim SubsIsr_Mensual As Double
            Dim Impuesto_ajustado As Double
            Dim SubsidioCorregido As Double
            Dim ISRAjustUltMes As Double
            Dim RemanenteMensSumaDias As Double
            Dim SGPerciceptMens As Double
            Dim AjusteISR As Double
            Dim SuperavitSubMens As Double

            Dim tablaISR113 As CLS_TABLAS_IMPUESTOS
            Dim tablaISR114 As CLS_TABLAS_IMPUESTOS
            Dim tablaISR115 As CLS_TABLAS_IMPUESTOS

            Dim VALOR As Double
            Dim isr_proyecta As Double

            '<<<<<<<<<<<<<<<<<<<<<<<< BASE GRAVABLE IMPUESTO MENSUAL >>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>

            Dim DVIGnor As Double

            Dim DsinSEPD As Double
            Dim DVIG_SIN_SEP_PEND_VAC As Double
            Dim Dias_Base_Gravable As Double

            Dim DsinSEPDacu As Double
            Dim DVIG_SIN_SEP_PEND_VACacu As Double
            Dim DVIG_SIN_SEP_PEND_VACtot As Double 'DVIG normal + DVIG Acumulado


            Dim VAL1C As Double

            Dim PRIM_DOM As Double

            Dim DOMI_TRAB As Double

            Dim limite_busq_prim_norm As Double
            Dim cuotaf_base_grav_tab_norm As Double


            Dim ISR1 As Double
            Dim ISR2 As Double

            Dim RcuotaF As Double

            Dim Aus As Double
            Dim DIASO As Double

            Dim PGR1 As Double
            Dim PSGR As Double
            Dim Ptotmensual As Double


            ' Dias_Proyecta is the monthly day count that both projection and proration divide by.
            Dias_Proyecta = gPARAMS02.DiasProyecta

            ' The counted days are the current period's day concepts less "DAUS", plus the same
            ' sum from the month-to-date accumulators. The total is the divisor and multiplier
            ' used in every proration below.
            DsinSEPD = gCONCEPTOS("DVIG").Total + gCONCEPTOS("SEPD").Total + gCONCEPTOS("DPEND").Total + gCONCEPTOS("DVAC").Total + gCONCEPTOS("DIASC").Total + gCONCEPTOS("DVAA").Total + gCONCEPTOS("SEPVA").Total
            DsinSEPD = DsinSEPD - gCONCEPTOS("DAUS").Total
            DsinSEPDacu = aCONCEPTOS("DVIG").AcumuladoMensual + aCONCEPTOS("SEPD").AcumuladoMensual + aCONCEPTOS("DPEND").AcumuladoMensual + aCONCEPTOS("DVAC").AcumuladoMensual + aCONCEPTOS("DIASC").AcumuladoMensual + aCONCEPTOS("DVAA").AcumuladoMensual + aCONCEPTOS("SEPVA").AcumuladoMensual
            DsinSEPDacu = DsinSEPDacu - aCONCEPTOS("DAUS").AcumuladoMensual
            DVIG_SIN_SEP_PEND_VACtot = DsinSEPD + DsinSEPDacu

            'primas dominicales
            PRIM_DOM = 0

            ''0110(+) Salario Base

            If gCONCEPTOS("PGR1").Total > 0 Then

                ' At month end the base is the month's accumulated plus current "PGR1" and "PSGR".
                ' Otherwise the current amounts are turned into a daily rate over all counted days
                ' and scaled to Dias_Proyecta. For example, 5000 + 1000 over 15 days with
                ' Dias_Proyecta 30.4 gives 6000 / 15 * 30.4 = 12160.
                If gPERIODO.IsMesFin Then
                    Ptotmensual = aCONCEPTOS("PGR1").AcumuladoMensual + gCONCEPTOS("PGR1").Total + aCONCEPTOS("PSGR").AcumuladoMensual + gCONCEPTOS("PSGR").Total
                Else
                    Ptotmensual = ((gCONCEPTOS("PGR1").Total + gCONCEPTOS("PSGR").Total) / DVIG_SIN_SEP_PEND_VACtot) * Dias_Proyecta

                End If

                ' A captured "PGR1" replaces both the concept total and the monthly base, skipping
                ' the projection.
                If gCONCEPTOS("PGR1").Capturado Then
                    gCONCEPTOS("PGR1").Total = gCONCEPTOS("PGR1").Cap1
                    Ptotmensual = gCONCEPTOS("PGR1").Total
                End If

                ' Each table lookup is keyed by the monthly base, so all table values belong to
                ' the same bracket.
                tablaISR113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Ptotmensual)
                tablaISR114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Ptotmensual)
                tablaISR115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Ptotmensual)

                ' The tax is (base - lower limit) * rate + fixed fee, with the rate stored as a
                ' percentage. For example, base 12160, limit 10000, 20 and fee 1000 give 2160 *
                ' 0.20 + 1000 = 1432.
                Limite_Inferior = tablaISR113.LimiteInferior
                Cuota_Fija = tablaISR113.CuotaFija
                Excedente = tablaISR113.Excedente / 100
                isr_proyecta = ((Ptotmensual - Limite_Inferior) * Excedente) + Cuota_Fija
                ' At month end the tax already recorded this month is subtracted, leaving only the
                ' remainder. Otherwise the monthly tax is prorated: 1432 / 30.4 * 15 = 706.58.
                If gPERIODO.IsMesFin Then
                    Impuesto_mensual = (isr_proyecta - aCONCEPTOS("IMP1").AcumuladoMensual)
                Else
                    Impuesto_mensual = (isr_proyecta / Dias_Proyecta) * DVIG_SIN_SEP_PEND_VACtot
                End If
                gCONCEPTOS("IMP1").Total = Impuesto_mensual
                ' A captured "IMP1" overrides the value just computed.
                If gCONCEPTOS("IMP1").Capturado Then
                    gCONCEPTOS("IMP1").Total = gCONCEPTOS("IMP1").Cap1
                End If

                ' "SUBS" is zeroed in both branches, so this method never leaves a value there.
                gCONCEPTOS("SUBS").Total = 0

                ' At month end the credit is reduced by the accumulated "CRED" and prorated over
                ' the period's Dias. Otherwise it is prorated over Dias_Proyecta. For example, a
                ' fee of 300 gives 300 / 30.4 * 15 = 148.03.
                cuotaf_base_grav_tab_norm = tablaISR115.CuotaFija

                If gPERIODO.IsMesFin Then
                    cuotaf_base_grav_tab_norm = (cuotaf_base_grav_tab_norm - aCONCEPTOS("CRED").AcumuladoMensual)
                    cuotaf_base_grav_tab_norm = (cuotaf_base_grav_tab_norm / gPERIODO.Dias) * DVIG_SIN_SEP_PEND_VACtot
                Else
                    cuotaf_base_grav_tab_norm = (cuotaf_base_grav_tab_norm / Dias_Proyecta) * DVIG_SIN_SEP_PEND_VACtot
                End If

                ' A captured "CRED" overrides the prorated value.
                gCONCEPTOS("CRED").Total = cuotaf_base_grav_tab_norm
                If gCONCEPTOS("CRED").Capturado Then
                    gCONCEPTOS("CRED").Total = gCONCEPTOS("CRED").Cap1
                End If
            Else
                ' With no positive "PGR1" the tax, subsidy and credit are all zero, so the netting
                ' below leaves "51" and "51A" unchanged.
                gCONCEPTOS("IMP1").Total = 0
                gCONCEPTOS("SUBS").Total = 0
                gCONCEPTOS("CRED").Total = 0
            End If

            '20090624
            AjusteISR = gCONCEPTOS("IMP1").Total - gCONCEPTOS("CRED").Total

            ' A positive net goes to "51" and a negative net goes to "51A" as a negative number.
            ' An exact zero writes neither, so both keep their earlier values. For example, 706.58
            ' - 148.03 = 558.55 goes to "51".
            If AjusteISR > 0 Then
                gCONCEPTOS("51").Total = AjusteISR
                gCONCEPTOS("51A").Total = 0
            ElseIf AjusteISR < 0 Then
                gCONCEPTOS("51").Total = 0
                gCONCEPTOS("51A").Total = AjusteISR
            End If


            'AJUSTE AL SUBSIDIO PAGADO AL TRABAJADOR-----------------
            If gPERIODO.IsMesFin = True And gCONCEPTOS("PERC").Total > 0 Then
                ' The month-end subsidy adjustment uses the calendar days of the start month and
                ' the month's worked days. Those are the current plus accumulated day concepts,
                ' less "DAUS" and the absolute value of "DINCAP".
                Dim NDias As Integer = Date.DaysInMonth(Year(gPERIODO.FechaInicial), Month(gPERIODO.FechaInicial))
                Dim DiasTrabajados As Double = 0
                DiasTrabajados += gCONCEPTOS("DVIG").Total + gCONCEPTOS("SEPD").Total + gCONCEPTOS("DPEND").Total + gCONCEPTOS("DVAC").Total
                ' The IIf takes the absolute value, so a negative "DINCAP" still reduces the days.
                ' For example, DVIG 15, DAUS 1 and DINCAP -2 give 15 - (1 + 2) = 12.
                DiasTrabajados -= gCONCEPTOS("DAUS").Total + IIf(gCONCEPTOS("DINCAP").Total < 0, gCONCEPTOS("DINCAP").Total * -1, gCONCEPTOS("DINCAP").Total)

                DiasTrabajados += aCONCEPTOS("DVIG").AcumuladoMensual + aCONCEPTOS("SEPD").AcumuladoMensual + aCONCEPTOS("DPEND").AcumuladoMensual + aCONCEPTOS("DVAC").AcumuladoMensual
                DiasTrabajados -= aCONCEPTOS("DAUS").AcumuladoMensual + IIf(aCONCEPTOS("DINCAP").AcumuladoMensual < 0, aCONCEPTOS("DINCAP").AcumuladoMensual * -1, aCONCEPTOS("DINCAP").AcumuladoMensual)
                ' When the worker allows refunds and the tax came out negative, the refund goes to
                ' "800" and "51A" becomes the credit prorated over worked days, negated. For
                ' example, CRED 300, NDias 30 and 28 days give -280.
                If TRABAJADOR.Aplica_Dev_ISR And gCONCEPTOS("IMP1").Total < 0 Then
                    gCONCEPTOS("800").Total = gCONCEPTOS("IMP1").Total * -1
                    gCONCEPTOS("51").Total = 0
                    gCONCEPTOS("51A").Total = (gCONCEPTOS("CRED").Total / NDias) * DiasTrabajados * -1

                    If gCONCEPTOS("PERC").Total <= 0 Then
                        gCONCEPTOS("IMP1").Total = 0
                        gCONCEPTOS("CRED").Total = 0
                        gCONCEPTOS("800").Total = 0
                    End If
                ElseIf Not TRABAJADOR.Aplica_Dev_ISR And gCONCEPTOS("IMP1").Total < 0 Then
                    gCONCEPTOS("IMP1").Total = 0
                    gCONCEPTOS("CRED").Total = 0

                    gCONCEPTOS("51").Total = 0
                    gCONCEPTOS("51A").Total = 0
                End If
            End If

            ' Captures on "51" and "51A" are applied last. Because "51A" is checked second, it
            ' wins when both are captured, and "51" then ends at 0.
            If gCONCEPTOS("51").Capturado Then
                gCONCEPTOS("51").Total = gCONCEPTOS("51").Cap1
                gCONCEPTOS("51A").Total = 0
            End If

            If gCONCEPTOS("51A").Capturado Then
                gCONCEPTOS("51").Total = 0
                gCONCEPTOS("51A").Total = gCONCEPTOS("51A").Cap1
            End If

        Catch ex As Exception
            ' The message carries the worker's Clave so the failing employee can be identified.
            MessageBox.Show("d_51_ISR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month's base by assuming each remaining period pays the current "PGR1" again,
    ''' then adds the month-to-date accumulated amount. It takes tax and credit for the whole month
    ''' less what is already accumulated, then spreads that remainder evenly over the remaining
    ''' periods, including this one.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            Dim aCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mANUALES


            Dim Limite_Inferior As Double
            Dim Cuota_Fija As Double
            Dim Excedente As Double
            Dim isr As Double

            Dim isr_proyecta As Double


            Dim tablaISR113 As CLS_TABLAS_IMPUESTOS
            Dim tablaISR114 As CLS_TABLAS_IMPUESTOS
            Dim tablaISR115 As CLS_TABLAS_IMPUESTOS

            Dim Impuesto_mensual As Double
            Dim SubsIsr_mensual As Double
            Dim cuotaf_base_grav_tab_norm As Double


            Dim DE_ALAN As Integer
            Dim HAS_ALAN As Integer
            Dim DIAS_QUIN As Integer

            Dim DiasRESTANTES As Integer

            Dim SP As Double
            Dim TP As Double
            Dim PGR1 As Double
            Dim DIFERENCIA_ISR As Double


            ' The remaining periods count the current one and never fall below 1, which keeps the
            ' divisions below defined. For example, SecuenciasMes 4 and SecuenciaActual 2 give 3.
            DiasRESTANTES = (gPERIODO.SecuenciasMes - gPERIODO.SecuenciaActual) + 1
            If DiasRESTANTES <= 0 Then
                DiasRESTANTES = 1
            End If

            '0110(+) Salario Base
            If gCONCEPTOS("PGR1").Capturado Then
                gCONCEPTOS("PGR1").Total = gCONCEPTOS("PGR1").Cap1
                PGR1 = gCONCEPTOS("PGR1").Total
            Else
                ' For example, a current "PGR1" of 3000 with 3 periods left and 6000 accumulated
                ' gives a projected base of 15000. A captured "PGR1" is used directly as the base
                ' instead.
                PGR1 = (gCONCEPTOS("PGR1").Total * DiasRESTANTES) + aCONCEPTOS("PGR1").AcumuladoMensual
            End If

            If gCONCEPTOS("PGR1").Total > 0 Then

                tablaISR113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
                tablaISR114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
                tablaISR115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)

                If gCONCEPTOS("IMP1").Capturado Then
                    gCONCEPTOS("IMP1").Total = gCONCEPTOS("IMP1").Cap1
                Else
                    Limite_Inferior = tablaISR113.LimiteInferior
                    Cuota_Fija = tablaISR113.CuotaFija
                    Excedente = tablaISR113.Excedente / 100
                    ' Month tax on the projected base, less "IMP1" already accumulated. For
                    ' example, a table tax of 2000 less 800 accumulated leaves 1200.
                    isr_proyecta = ((PGR1 - Limite_Inferior) * Excedente) + Cuota_Fija
                    Impuesto_mensual = isr_proyecta - aCONCEPTOS("IMP1").AcumuladoMensual
                    gCONCEPTOS("IMP1").Total = Impuesto_mensual
                End If

                If gCONCEPTOS("CRED").Capturado Then
                    gCONCEPTOS("CRED").Total = gCONCEPTOS("CRED").Cap1
                Else
                    cuotaf_base_grav_tab_norm = tablaISR115.CuotaFija
                    gCONCEPTOS("CRED").Total = cuotaf_base_grav_tab_norm - aCONCEPTOS("CRED").AcumuladoMensual
                End If

                ' The division also applies to captured "IMP1" and "CRED" values, so a captured
                ' figure is treated as the month's remainder. For example, 1200 / 3 = 400 for this
                ' period.
                gCONCEPTOS("IMP1").Total = gCONCEPTOS("IMP1").Total / DiasRESTANTES
                gCONCEPTOS("CRED").Total = gCONCEPTOS("CRED").Total / DiasRESTANTES

            Else
                gCONCEPTOS("IMP1").Total = 0
                gCONCEPTOS("CRED").Total = 0
                gCONCEPTOS("SUBS").Total = 0
            End If

            '20090624
            DIFERENCIA_ISR = gCONCEPTOS("IMP1").Total - gCONCEPTOS("CRED").Total

            ' As in d_51_ISPT_, a positive difference goes to "51" and a negative one to "51A";
            ' zero leaves both unchanged.
            If DIFERENCIA_ISR > 0 Then
                gCONCEPTOS("51").Total = DIFERENCIA_ISR
                gCONCEPTOS("51A").Total = 0
            ElseIf DIFERENCIA_ISR < 0 Then
                gCONCEPTOS("51").Total = 0
                gCONCEPTOS("51A").Total = DIFERENCIA_ISR
            End If

            If gCONCEPTOS("51").Capturado Then
                gCONCEPTOS("51").Total = gCONCEPTOS("51").Cap1
                gCONCEPTOS("51A").Total = 0
            End If

            ' "51A" is checked last, so it overrides "51" when both are captured.
            If gCONCEPTOS("51A").Capturado Then
                gCONCEPTOS("51A").Total = gCONCEPTOS("51A").Cap1
                gCONCEPTOS("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Delegates to CalculaISRNominaIncisoCMixto, passing Operacion through unchanged; any
    ''' exception is reported in a message box.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try

            Call CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to CalculaISRNominaSegunTabla; any exception is reported in a message box.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Call CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured value sets the total. Exento and Gravado are always forced to zero.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION)
        Try
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If gCONCEPTOS("51C").Capturado Then
                gCONCEPTOS("51C").Total = gCONCEPTOS("51C").Cap1
            End If

            gCONCEPTOS("51C").Exento = 0
            gCONCEPTOS("51C").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured value sets the total. Exento and Gravado are always forced to zero, and
    ''' d_51D_AjusteAnualIspt clears the capture when it runs first.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION)
        Try
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If gCONCEPTOS("51D").Capturado Then
                gCONCEPTOS("51D").Total = gCONCEPTOS("51D").Cap1
            End If

            gCONCEPTOS("51D").Exento = 0
            gCONCEPTOS("51D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For concepts "30", "21" and "29" whose Reglamento is 86, the method finds the rate from the
    ''' extra tax a 30-day share of the amount adds on top of the monthly salary. It applies that
    ''' rate to the full amount and sums the results into "51B". Special periods then have their
    ''' regular withholding concepts cleared.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim imp1, imp2, imp3, imp4, imp5, imp6, imp7 As Double
        Dim SBd, SIMSS, E56, E89z, COMP As Double
        Dim SBM, Manual As Double
        Dim E30, E21, E29 As Double
        Dim dias As Integer
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim CONTROL As Boolean

        Dim Calculo113Base As New CLS_IMPUESTOS

        Dim Calculo113WithEX21 As New CLS_IMPUESTOS
        Dim Calculo113WithEX30 As New CLS_IMPUESTOS

        Try
            gCONCEPTOS = mCONCEPTOS
            ' The base is the daily salary times a fixed 30 days. Its tax, read from ISPT after
            ' the call, is the reference subtracted in every case below.
            dias = 30
            SBd = mTRABAJADOR.SueldoDiario * dias
            Calculo113Base.CalculoReglamento113SinSubsEmp_(SBd)

            If gCONCEPTOS("30").Reglamento = 86 Then
                '1 '''DETERMINAR MANUAL DE SUELDO
                If gCONCEPTOS("51B").Capturado Then
                    imp5 = gCONCEPTOS("51B").Cap1
                Else
                    ' For example, daily salary 300 gives SBd 9000, and a taxable E30 of 3650
                    ' gives SIMSS = 3650 / 365 * 30 = 300. If the tax on 9300 is 1100 and on 9000
                    ' is 1040, then COMP 60 gives a rate of 0.2, so imp5 = 730.
                    E30 = gCONCEPTOS("30").Total - gCONCEPTOS("EX30").Total
                    '''PAGO ANUAL DE ISR
                    SIMSS = (E30 / 365) * dias
                    SBM = SBd + SIMSS

                    Calculo113WithEX30.CalculoReglamento113SinSubsEmp_(SBM)
                    COMP = Calculo113WithEX30.ISPT - Calculo113Base.ISPT
                    ' The guard keeps a zero taxable amount from dividing by zero; it yields no
                    ' tax instead.
                    If SIMSS <> 0 Then
                        Manual = COMP / SIMSS
                        imp5 = E30 * Manual
                    Else
                        imp5 = 0
                    End If

                    'LOS 890Z Y LOS 590Z SON INDEPENDIENTES --------------------------
                    If (gCONCEPTOS("890Z").Capturado Or gCONCEPTOS("590Z").Capturado) And (gCONCEPTOS("890Z").Cap1 <> 0 Or gCONCEPTOS("590Z").Cap1 <> 0) Then
                        imp5 = 0
                    End If

                End If
            Else
                imp5 = 0
            End If

            If gCONCEPTOS("21").Reglamento = 86 Then
                '2 '''REGLAMENTO ART 86 2DO PARRAFO
                E21 = gCONCEPTOS("21").Total - gCONCEPTOS("EX21").Total
                ' Same marginal-rate method as "30", with "EX21" subtracted from the total.
                SIMSS = (E21 / 365) * dias
                SBM = SBd + SIMSS

                Calculo113WithEX21.CalculoReglamento113SinSubsEmp_(SBM)
                COMP = Calculo113WithEX21.ISPT - Calculo113Base.ISPT
                If SIMSS <> 0 Then
                    Manual = COMP / SIMSS
                    imp6 = E21 * Manual
                Else
                    imp6 = 0
                End If
            Else
                imp6 = 0
            End If

            If gCONCEPTOS("29").Reglamento = 86 Then
                '3 '''REGLAMENTO ART 86 1ER PARRAFO
                E29 = gCONCEPTOS("29").Total
                ' Concept "29" uses its full total with no exempt part, and it reuses the "EX21"
                ' calculator. That object is recalculated before its ISPT is read.
                SIMSS = (E29 / 365) * dias
                SBM = SBd + SIMSS

                Calculo113WithEX21.CalculoReglamento113SinSubsEmp_(SBM)
                COMP = Calculo113WithEX21.ISPT - Calculo113Base.ISPT
                If SIMSS <> 0 Then
                    Manual = COMP / SIMSS
                    imp7 = E29 * Manual
                Else
                    imp7 = 0
                End If
            Else
                imp7 = 0
            End If

            ' A captured "51B" replaces the whole sum, even though imp5 was already set from the
            ' same Cap1.
            If gCONCEPTOS("51B").Capturado Then
                gCONCEPTOS("51B").Total = gCONCEPTOS("51B").Cap1
            Else
                gCONCEPTOS("51B").Total = imp5 + imp6 + imp7

                '20080219 SI EL RESULTADO DE ESTOS TRES CALCULOS RESULTA NEGATIVO
                'LO BLOQUEAMOS AQUÍ
                If gCONCEPTOS("51B").Total < 0 Then gCONCEPTOS("51B").Total = 0


            End If

            '20071025 Si es de pago de timbre se queda sin retenciones
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                ' This clearing runs only when IsEspecial is set and IsEspecial2 is not. It
                ' overwrites what the ISR methods wrote, so it takes effect only if it runs after
                ' them.
                gCONCEPTOS("51A").Total = 0
                gCONCEPTOS("51").Total = 0
                gCONCEPTOS("IMP1").Total = 0
                gCONCEPTOS("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Turns a captured "51D" into an adjustment on another concept by its sign, then clears the
    ''' capture so later methods see "51D" as uncaptured with a zero total. A second call therefore
    ''' does nothing.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO


            CONCEPTO = mCONCEPTOS("51D")
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then

                    ' For example, Cap1 -250 sets "890Z" to 250 and Cap1 400 sets "590Z" to 400. A
                    ' zero Cap1 sets neither, but the capture is still cleared.
                    If CONCEPTO.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = CONCEPTO.Cap1 * -1
                    ElseIf CONCEPTO.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = CONCEPTO.Cap1
                    End If
                End If

                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                ' Dropping Capturado means d_51D_ISR_AJUSTE_ANUAL_ afterwards keeps "51D" at zero
                ' rather than reloading Cap1.
                mCONCEPTOS("51D").Capturado = False
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

End Class
