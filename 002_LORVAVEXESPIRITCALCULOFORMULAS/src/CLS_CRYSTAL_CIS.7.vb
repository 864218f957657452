' Computes individual payroll concepts for one worker and one period, writing Total, Exento and
' Gravado into the concept collection passed in, so every change lands on the caller's collection.
' Most methods let a captured amount (Cap1, Cap2, Cap3 or the Capturado flag) override the
' computed value, and many fall back to global parameters in gPARAMS02. Methods 45A, 50 and 56B
' add their Total to the "PGR1" concept, and the three ISR methods read "PGR1" as their taxable
' base, so those income methods must run first. The ISR methods then split the net of "IMP1" minus
' "CRED" into "51" when positive or "51A" when negative. Every method catches its own exceptions,
' shows them in a message box and returns without rethrowing.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_DECLARACIONES
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.Reportes
Imports LORVAVEX.Sdk
Partial Public Class CLS_CRYSTAL_CIS
	Implements I_FORMULARIO
    '!-----------------------------------------<•>▬▬ι══════ﺤ
    '! NO OLVIDE CREAR LOS CAMPOS Y VECTOR PARA CADA CONCEPTO
    '!-----------------------------------------------------
    '!                   Calculo de VALES DE DESPENSA  <45>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '! SECCION DE VARIABLES
        Dim vconceptos As CLS_COLLECTION_CONCEPTOS
        Dim vmanuales As CLS_COLLECTION_CONCEPTOS
        Dim vPeriodo As CLS_PERIODO
        Dim vTrabajador As CLS_TRABAJADORc
        Dim Dias1, DiasAcu As Double

        '!---- VARIABLES DE TRABAJO
        Dim DiasPeriodo As Integer
        '!----- Variables Temporales, almacenar cantidades calculadas
        Dim Limite As Double, vToPagar As Double
        Dim CuotaFija As Double, Excedente As Double, Porcentaje As Double, Resultado113 As Double
        Dim SDI As Double, FactorDivision As Double
        Dim I As Integer
        Dim mValesDespensaSc As Double
        Try
            vconceptos = mCONCEPTOS
            vmanuales = mANUALES
            vPeriodo = mPERIODO
            vTrabajador = mTRABAJADOR
            '! 22.11.2016
            Dias1 = vconceptos("DVIG").Total + vconceptos("DVAC").Total + vconceptos("SEPD").Total + vconceptos("DPEND").Total
            ' Subtracting the difference removes DAUS days and adds DIASO days back, e.g. 15 - (2
            ' - 1) = 14 days.
            Dias1 -= vconceptos("DAUS").Total - vconceptos("DIASO").Total

            ' A worker hired inside the period is paid calendar days from the hire date to the
            ' period end, both inclusive, and absences are ignored. For example, a hire on the
            ' 10th with the period ending on the 15th gives 6 days.
            If vTrabajador.FechaIngreso >= vPeriodo.FechaInicial And vTrabajador.FechaIngreso <= vPeriodo.FechaFinal Then
                Dias1 = DateDiff(DateInterval.Day, vTrabajador.FechaIngreso, vPeriodo.FechaFinal) + 1
            End If

            ' Uses the same day formula on the month's accumulated values, then adds the current
            ' period's days.
            DiasAcu = vmanuales("DVIG").AcumuladoMensual + vmanuales("DVAC").AcumuladoMensual + vmanuales("SEPD").AcumuladoMensual + vmanuales("DPEND").AcumuladoMensual
            DiasAcu -= vmanuales("DAUS").AcumuladoMensual - vmanuales("DIASO").AcumuladoMensual
            DiasAcu = Dias1 + DiasAcu
            '!---------------
            DiasPeriodo = DateTime.DaysInMonth(DateAndTime.Year(vPeriodo.FechaInicial), DateAndTime.Month(vPeriodo.FechaInicial))
            ' February is always treated as 28 days, even in a leap year when DaysInMonth returns
            ' 29.
            If DateAndTime.Month(vPeriodo.FechaInicial) = 2 Then DiasPeriodo = 28
            '!-------------------------------------

            SDI = IIf(vTrabajador.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' The cap is a daily base times (15 + DPEND days). The base is the daily UMA when
            ' Aplica_Uma is "SI" and the minimum wage otherwise. A base of 100 with no DPEND days
            ' gives 1500.
            Limite = SDI * (15 + vconceptos("DPEND").Total)
            '!--------------
            mValesDespensaSc = 0
            ' A captured concept uses Cap1 as is, and a zero Cap1 yields 0. Otherwise only
            ' category "S" gets the monthly parameter prorated by days, e.g. 3000 / 30 * 15 =
            ' 1500, and every other category gets 0.
            If vconceptos("45").Capturado = True Then
                If vconceptos("45").Cap1 <> 0 Then
                    mValesDespensaSc = vconceptos("45").Cap1
                Else
                    mValesDespensaSc = 0
                End If
            Else
                If vTrabajador.CategoriaFactor.Trim = "S" Then
                    mValesDespensaSc = gPARAMS02.ValesDespensaSc
                    mValesDespensaSc = mValesDespensaSc / DiasPeriodo * Dias1
                Else
                    mValesDespensaSc = 0
                End If
            End If

            ' Both captured and computed amounts are clipped to the cap.
            If mValesDespensaSc > Limite Then
                mValesDespensaSc = Limite
            End If
            vconceptos("45").Total = mValesDespensaSc
            ' Because Total was already clipped to Limite, vToPagar equals Total. All of it
            ' becomes exempt under concept 49, so the Gravado of 45 works out to zero.
            vToPagar = IIf(vconceptos("45").Total <= Limite, vconceptos("45").Total, Limite)
            vconceptos("49").Total = vToPagar
            vconceptos("49").Exento = vToPagar
            vconceptos("45").Gravado = vconceptos("45").Total - vconceptos("49").Exento

        Catch ex As Exception
            ' The worker's key is included so the failing record can be identified. Nothing is
            ' rethrown, so the calculation carries on with whatever values were set before the
            ' error.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & vTrabajador.Clave.Trim & ") : " & ex.Message)
        End Try
    End Function
    '!-----------------------------------------<•>▬▬ι══════ﺤ
    '! NO OLVIDE CREAR LOS CAMPOS Y VECTOR PARA CADA CONCEPTO
    '!-----------------------------------------------------
    '!                   Calculo de COMPLEMENTO DE VALES DE DESPENSA  <45A>
    Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '! SECCION DE VARIABLES
        Dim vconceptos As CLS_COLLECTION_CONCEPTOS
        Dim vmanuales As CLS_COLLECTION_CONCEPTOS
        Dim vPeriodo As CLS_PERIODO
        Dim vTrabajador As CLS_TRABAJADORc
        '!----- Variables Temporales, almacenar cantidades calculadas
        Dim SdoMinimo, SdoMinimoPagado As Double
        '!---- VARIABLES DE TRABAJO
        Dim DiasPeriodo As Integer
        Dim Dias1, DiasAcu As Double
        Try
            vconceptos = mCONCEPTOS
            vmanuales = mANUALES
            vTrabajador = mTRABAJADOR
            vPeriodo = mPERIODO
            ' Resetting Total first means any path below that assigns nothing leaves 0 instead of
            ' a value from an earlier run.
            vconceptos("45A").Total = 0
            vTrabajador.LoadKardexBasico()
            '!---------------
            DiasPeriodo = DateTime.DaysInMonth(DateAndTime.Year(vPeriodo.FechaInicial), DateAndTime.Month(vPeriodo.FechaInicial))
            '!-------------------------------------
            '! 22.11.2016
            Dias1 = vconceptos("DVIG").Total + vconceptos("DVAC").Total + vconceptos("SEPD").Total + vconceptos("DPEND").Total
            ' Unlike the vouchers calculation, this also removes DINCAP days, and it adds DIASO
            ' days rather than subtracting a difference.
            Dias1 -= vconceptos("DAUS").Total
            Dias1 -= vconceptos("DINCAP").Total
            Dias1 += vconceptos("DIASO").Total
            DiasAcu = vmanuales("DVIG").AcumuladoMensual + vmanuales("DVAC").AcumuladoMensual + vmanuales("SEPD").AcumuladoMensual + vmanuales("DPEND").AcumuladoMensual
            DiasAcu -= vmanuales("DAUS").AcumuladoMensual
            DiasAcu -= vmanuales("DINCAP").AcumuladoMensual
            DiasAcu += vmanuales("DIASO").AcumuladoMensual

            DiasAcu = Dias1 + DiasAcu
            '!------------------
            SdoMinimo = GetSalarioMinimo_(vTrabajador, vPeriodo)
            SdoMinimoPagado = SdoMinimo * Dias1
            SdoMinimoPagado = Math.Round(SdoMinimoPagado, 0)

            ' A nonzero captured Cap3 is taken directly. Otherwise only company "006" category "S"
            ' prorates Cap1 by DaysInMonth, with no February adjustment here. Every other case
            ' keeps the 0 set above.
            If vconceptos("45A").Capturado = True Then
                If vconceptos("45A").Cap3 <> 0 Then
                    vconceptos("45A").Total = vconceptos("45A").Cap3
                Else
                    If vTrabajador.ClaveCompania.Trim = "006" Then
                        If vTrabajador.CategoriaFactor.Trim = "S" Then
                            vconceptos("45A").Total = vconceptos("45A").Cap1 / DiasPeriodo * Dias1
                        End If
                    End If
                End If
            Else
                ' When the concept is not captured, only company "006" category "C" gets an
                ' amount. The minimum wage is re-read here from gPARAMS02, replacing the value
                ' from GetSalarioMinimo_.
                If vTrabajador.ClaveCompania.Trim = "006" Then
                    If vTrabajador.CategoriaFactor.Trim = "C" Then
                        SdoMinimo = gPARAMS02.SalarioMinimoDf
                        SdoMinimoPagado = SdoMinimo * Dias1
                        SdoMinimoPagado = Math.Round(SdoMinimoPagado, 0)
                        '! Formula solicitada: "DIAS TRABAJADOS * (10% SALARIO DIARIO)"
                        vconceptos("45A").Total = vTrabajador.SueldoDiario * 0.1 * Dias1
                        If vconceptos("45A").Total > SdoMinimoPagado Then
                            vconceptos("45A").Total = SdoMinimoPagado
                        End If
                    End If
                End If
            End If
            ' Adding into PGR1 feeds the taxable base read later by the ISR methods. With Exento
            ' at 0, the whole amount is taxable.
            vconceptos("PGR1").Total += vconceptos("45A").Total
            vconceptos("45A").Exento = 0
            vconceptos("45A").Gravado = vconceptos("45A").Total - vconceptos("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    '!-------------------------------------------------< 46 >----------------------------------------
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '! SECCION DE VARIABLES
        Dim vconceptos As CLS_COLLECTION_CONCEPTOS
        Dim vTrabajador As CLS_TRABAJADORc
        Try
            vconceptos = mCONCEPTOS
            vTrabajador = mTRABAJADOR
            ' A zero parameter disables the concept entirely and leaves its values untouched.
            If gPARAMS02.Subsidio_Incap = 0 Then Exit Function

            ' Priority is Cap1, then Cap2, then Cap3. Cap1 counts days paid at 40% of the daily
            ' salary, e.g. 500 * 0.4 * 3 = 600. Cap2 counts days at the full salary, and Cap3 is a
            ' fixed amount. If all are zero, Total keeps its prior value.
            If vconceptos("46").Cap1 <> 0 Then
                vconceptos("46").Total = vTrabajador.SueldoDiario * 0.4 * vconceptos("46").Cap1
            ElseIf vconceptos("46").Cap2 <> 0 Then
                vconceptos("46").Total = vTrabajador.SueldoDiario * vconceptos("46").Cap2
            ElseIf vconceptos("46").Cap3 <> 0 Then
                vconceptos("46").Total = vconceptos("46").Cap3
            End If
            ' A parameter of 1 makes the whole amount taxable, and any other nonzero value makes
            ' it all exempt. This concept is not added to PGR1.
            vconceptos("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, vconceptos("46").Total)
            vconceptos("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, vconceptos("46").Total, 0)
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    '!-------------------------------------------------< 50 >----------------------------------------
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '! SECCION DE VARIABLES
        Dim vconceptos As CLS_COLLECTION_CONCEPTOS
        Try
            vconceptos = mCONCEPTOS
            ' The first nonzero capture among Cap1, Cap2 and Cap3 becomes Total. If all are zero,
            ' Total keeps whatever it already held, and that value is still added to PGR1 below.
            If vconceptos("50").Cap1 <> 0 Then
                vconceptos("50").Total = vconceptos("50").Cap1
            ElseIf vconceptos("50").Cap2 <> 0 Then
                vconceptos("50").Total = vconceptos("50").Cap2
            ElseIf vconceptos("50").Cap3 <> 0 Then
                vconceptos("50").Total = vconceptos("50").Cap3
            End If
            ' The full amount enters the taxable base and is marked fully taxable.
            vconceptos("PGR1").Total += vconceptos("50").Total
            vconceptos("50").Exento = 0
            vconceptos("50").Gravado = vconceptos("50").Total - vconceptos("50").Exento
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    '!-------------------------------------------------< 56B >----------------------------------------
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '! SECCION DE VARIABLES
        Dim vconceptos As CLS_COLLECTION_CONCEPTOS
        Try
            vconceptos = mCONCEPTOS
            ' Same capture priority as concept 50. The whole Total is added to PGR1 and is fully
            ' taxable.
            If vconceptos("56B").Cap1 <> 0 Then
                vconceptos("56B").Total = vconceptos("56B").Cap1
            ElseIf vconceptos("56B").Cap2 <> 0 Then
                vconceptos("56B").Total = vconceptos("56B").Cap2
            ElseIf vconceptos("56B").Cap3 <> 0 Then
                vconceptos("56B").Total = vconceptos("56B").Cap3
            End If
            vconceptos("PGR1").Total += vconceptos("56B").Total
            vconceptos("56B").Exento = 0
            vconceptos("56B").Gravado = vconceptos("56B").Total - vconceptos("56B").Exento
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    '!-----------------------------------------<•>▬▬ι══════ﺤ
    '! NO OLVIDE CREAR LOS CAMPOS Y VECTOR PARA CADA CONCEPTO
    '!-----------------------------------------------------
    '!                   Calculo de ISR Reglamento Art. 86 (PTU y Comisiones)  <51B>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '! SECCION DE VARIABLES
        Dim vconceptos As CLS_COLLECTION_CONCEPTOS
        Dim DiasMes As Integer, TotalGravable As Double
        Dim RES_IMPP_CREDP As Double
        Dim ISPTV As Double, RES_IMPV_CREDV As Double
        Dim vISR1 As New CLS_IMPUESTOS, vISR2 As New CLS_IMPUESTOS
        Dim TotalGravable113 As Double, ISPT113 As Double, IMP113 As Double, MontoRESULTADO As Double
        Dim Resultado113 As Double, DivisorP As Double
        Dim ComisionesPagadas As Double, ComisionesGrava As Double
        Try
            vconceptos = mCONCEPTOS
            DiasMes = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
            ' The monthly base is approximated as 30 days of daily salary. vISR1 holds the tax on
            ' this base as the baseline for the incremental calculations below.
            TotalGravable = mTRABAJADOR.SueldoDiario * 30
            '!---------------------------------------------------------------------------
            '! Reglamento Articulo 86 LEY. Obligatorio
            RES_IMPP_CREDP = 0
            RES_IMPV_CREDV = 0
            vISR1.CalculoReglamento113_(TotalGravable)
            '!----------------------------------------------------
            If vconceptos("51B").Capturado = True Then
                ' A captured 51B takes Cap1 directly and skips every calculation.
                vconceptos("51B").Total = vconceptos("51B").Cap1
            Else
                '! RESULTADOS PTU
                If vconceptos("08A").Reglamento = 86 Then
                    '!-----------------------------------------------------------------------------
                    DivisorP = vconceptos("08A").Total / 365 * 30.4
                    '!----------------------------------------------------------------------------
                    TotalGravable113 = TotalGravable + DivisorP
                    ' The PTU total is turned into a monthly equivalent (Total / 365 * 30.4) and
                    ' added to the base. ISPTV is the extra tax that this addition causes.
                    vISR2.CalculoReglamento113_(TotalGravable113)
                    ISPTV = vISR2.ISPT - vISR1.ISPT
                    '!----------------------------------------------------------------------------
                    If DivisorP <> 0 Then
                        ' The effective rate on the monthly equivalent is applied to the whole PTU
                        ' amount. For example, PTU 36500 gives 3040, and an extra tax of 304 gives
                        ' a rate of 0.1 and a result of 3650. A zero divisor yields 0 instead of
                        ' dividing.
                        Resultado113 = ISPTV / DivisorP
                        RES_IMPP_CREDP = vconceptos("08A").Total * Resultado113
                    Else
                        RES_IMPP_CREDP = 0
                    End If
                Else
                    RES_IMPP_CREDP = 0
                End If
                '! RESULTADOS COMISIONES
                If vconceptos("31").Reglamento = 86 Then
                    ' Commissions under concept 31 are taken net of their exempt part EX31, then
                    ' go through the same incremental-rate method. vISR2 is recomputed before its
                    ' ISPT is read.
                    ComisionesPagadas = vconceptos("31").Total - vconceptos("EX31").Total
                    ComisionesGrava = ComisionesPagadas / 365 * 30.4
                    TotalGravable113 = TotalGravable + ComisionesGrava
                    '!----------------------------------------------------------------------------
                    vISR2.CalculoReglamento113_(TotalGravable113)
                    '!----------------------------------------------------------------------------
                    ISPTV = vISR2.ISPT - vISR1.ISPT
                    If ComisionesGrava <> 0 Then
                        Resultado113 = ISPTV / ComisionesGrava
                        RES_IMPV_CREDV += ComisionesPagadas * Resultado113
                    Else
                        RES_IMPV_CREDV += 0
                    End If
                Else
                    RES_IMPV_CREDV += 0
                End If
                '! RESULTADOS COMISIONES 31A
                If vconceptos("31A").Reglamento = 86 Then
                    ' For concept 31A the full Total is used, with no exempt part subtracted. The
                    ' result accumulates with the concept 31 result.
                    ComisionesPagadas = (vconceptos("31A").Total)
                    ComisionesGrava = ComisionesPagadas / 365 * 30.4
                    '! TOTAL GRAVABLE PARA REGLAMENTO 113
                    TotalGravable113 = TotalGravable + ComisionesGrava
                    vISR2.CalculoReglamento113_(TotalGravable113)
                    ISPTV = vISR2.ISPT - vISR1.ISPT
                    If ComisionesGrava <> 0 Then
                        Resultado113 = ISPTV / ComisionesGrava
                        RES_IMPV_CREDV += ComisionesPagadas * Resultado113
                    Else
                        RES_IMPV_CREDV += 0
                    End If
                Else
                    RES_IMPV_CREDV += 0
                End If
                ' The PTU and commission results are summed, and a negative sum is clipped to 0.
                ' Exento and Gravado are not set here.
                vconceptos("51B").Total = RES_IMPV_CREDV + RES_IMPP_CREDP
                If vconceptos("51B").Total < 0 Then vconceptos("51B").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    '!-----------------------------------------<•>▬▬ι══════ﺤ
    '! NO OLVIDE CREAR LOS CAMPOS Y VECTOR PARA CADA CONCEPTO
    '!-----------------------------------------------------
    '!                   Calculo del ISR segun tabla  <51>
    Overridable Function d_51_ISPT_SegunTabla( _
                            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '! SECCION DE VARIABLES
        Dim vconceptos As CLS_COLLECTION_CONCEPTOS
        Dim ISPT_ As Double
        Dim CRED As Double
        Dim Total As Double
        Dim vPERIODO As CLS_PERIODO
        Dim GrabadoPeriodo As Double
        Dim vTrabajador As CLS_TRABAJADORc

        '   OBLIGATORIA
        Try
            '!------------------------------------------------------------------------
            vTrabajador = mTRABAJADOR
            vconceptos = mCONCEPTOS
            vPERIODO = mPERIODO
            '!------------------------ 2012 ------------------------------------------
            GrabadoPeriodo = vconceptos("PGR1").Total

            ISPT_ = 0
            CRED = 0

            ' The table lookup runs only for a positive base. A zero or negative base gives both
            ' tax and credit 0.
            If GrabadoPeriodo > 0 Then
                ISPT_ = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, GrabadoPeriodo)
                CRED = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, GrabadoPeriodo)
            End If

            vconceptos("IMP1").Total = ISPT_
            vconceptos("CRED").Total = CRED
            Total = vconceptos("IMP1").Total - vconceptos("CRED").Total

            ' A positive net goes to 51 and a negative net goes to 51A as a negative amount. An
            ' exact zero leaves both concepts as they were.
            If Total > 0 Then
                vconceptos("51").Total = Total
                vconceptos("51A").Total = 0
            ElseIf Total < 0 Then
                vconceptos("51").Total = 0
                vconceptos("51A").Total = Total
            End If

            ' A captured 51 clears 51A and takes the first nonzero capture. If all captures are
            ' zero, 51 keeps the value computed above.
            If vconceptos("51").Capturado = True Then
                vconceptos("51A").Total = 0
                If vconceptos("51").Cap1 <> 0 Then
                    vconceptos("51").Total = vconceptos("51").Cap1
                ElseIf vconceptos("51").Cap2 <> 0 Then
                    vconceptos("51").Total = vconceptos("51").Cap2
                ElseIf vconceptos("51").Cap3 <> 0 Then
                    vconceptos("51").Total = vconceptos("51").Cap3
                End If
            End If

            ' This is checked after 51, so if both are captured, 51A wins and 51 is zeroed.
            If vconceptos("51A").Capturado = True Then
                vconceptos("51").Total = 0
                If vconceptos("51A").Cap1 <> 0 Then
                    vconceptos("51A").Total = vconceptos("51A").Cap1
                ElseIf vconceptos("51A").Cap2 <> 0 Then
                    vconceptos("51A").Total = vconceptos("51A").Cap2
                ElseIf vconceptos("51A").Cap3 <> 0 Then
                    vconceptos("51A").Total = vconceptos("51A").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & vTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    '!-----------------------------------------<•>▬▬ι══════ﺤ
    '! NO OLVIDE CREAR LOS CAMPOS Y VECTOR PARA CADA CONCEPTO
    '!-----------------------------------------------------
    '!                   Calculo del ISR <51>
    Overridable Function d_51_ISPT_( _
                            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '! SECCION DE VARIABLES
        Dim vconceptos As CLS_COLLECTION_CONCEPTOS
        Dim vmanuales As CLS_COLLECTION_CONCEPTOS
        Dim TotalGravable As Double
        Dim ISPT_ As Double
        Dim IMP_ As Double
        Dim CRED As Double
        Dim Total As Double
        '!-----------------------------------------
        'Variables Resultado
        Dim GrabadoPeriodo As Double
        Dim ExentoPeriodo As Double
        '!-------------------------------
        Dim datos As System.Data.DataTable
        '!----- Variables Temporales, almacenar cantidades calculadas
        Dim Limite As Double, vToPagar As Double, Proyectado As Double, Total_ As Double
        Dim CuotaFija As Double, Excedente As Double, Resultado113 As Double
        Dim mTotal As Double
        '!----------------------------------------
        Dim DiasPromedio As Double
        Dim vTablaIsrContable, vTablaCredito113, vTablaCuotaFija As CLS_TABLAS_IMPUESTOS
        Dim vPERIODO As CLS_PERIODO
        Dim Dias As Double
        Dim vTrabajador As CLS_TRABAJADORc

        '   OBLIGATORIA
        Try
            '!------------------------------------------------------------------------
            vTrabajador = mTRABAJADOR
            vconceptos = mCONCEPTOS
            vPERIODO = mPERIODO
            vmanuales = mANUALES
            '! DIAS DE PROYECCION
            DiasPromedio = gPARAMS02.DiasProyecta
            '! DIAS PAGADOS EN EL PERIODO
            Dias = vconceptos("DVIG").Total + vconceptos("SEPD").Total + vconceptos("DPEND").Total + vconceptos("DVAC").Total + vconceptos("DIASC").Total
            ' Days paid include DIASC but, unlike the vouchers calculation, do not include DIASO.
            Dias -= vconceptos("DAUS").Total
            '! DIAS ACUMULADOS EN EL MES
            Proyectado = vmanuales("DVIG").AcumuladoMensual + vmanuales("SEPD").AcumuladoMensual + vmanuales("DPEND").AcumuladoMensual + vmanuales("DVAC").AcumuladoMensual + vmanuales("DIASC").AcumuladoMensual
            ' Despite its name, Proyectado holds the days already accumulated in the month. Total_
            ' is therefore the month's days through this period and serves as the projection
            ' divisor.
            Proyectado -= vmanuales("DAUS").AcumuladoMensual
            Total_ = Dias + Proyectado

            If vconceptos("PGR1").Total > 0 Then
                ' At month end, tax is computed on actual monthly income. In other periods, income
                ' is projected to a month: (previous + current) / Total_ * DiasPromedio. For
                ' example, 0 + 7500 over 15 days at 30.4 gives 15200. When Dias is zero the base
                ' is 0, which avoids a division by zero.
                If vPERIODO.IsMesFin = True Then
                    '!-----  AL CIERRE DEL MES SE SUMA EL ACUMULADO MENSUAL
                    Total = IIf(Dias > 0, vmanuales("PGR1").AcumuladoMensual + vconceptos("PGR1").Total, 0)
                Else
                    '!-----  CALCULO DEL SUELDO PROYECTADO PARA EL ISR
                    Total = IIf(Dias > 0, ((mTRABAJADOR.PGR1_anterior) + vconceptos("PGR1").Total) / Total_ * DiasPromedio, 0)
                End If '!---------------------------------------------------------------------------------------------------

                ' A captured PGR1 replaces both the concept and the tax base, so the captured
                ' amount is taxed directly, skipping the projection or month-end accumulation.
                If vconceptos("PGR1").Cap1 <> 0 Then
                    vconceptos("PGR1").Total = vconceptos("PGR1").Cap1
                    Total = vconceptos("PGR1").Total
                ElseIf vconceptos("PGR1").Cap2 <> 0 Then
                    vconceptos("PGR1").Total = vconceptos("PGR1").Cap2
                    Total = vconceptos("PGR1").Total
                ElseIf vconceptos("PGR1").Cap3 <> 0 Then
                    vconceptos("PGR1").Total = vconceptos("PGR1").Cap3
                    Total = vconceptos("PGR1").Total
                End If

                ' BUSQUEDA DE TABLAS DE IMPUESTOS ISR
                '---------------------------------------------------------------------------
                vTablaIsrContable = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Total)
                vTablaCredito113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Total)
                vTablaCuotaFija = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Total)
                '---------------------------------------------------------------------------
                TotalGravable = vTablaIsrContable.LimiteInferior
                CuotaFija = vTablaIsrContable.CuotaFija
                Excedente = vTablaIsrContable.Excedente / 100

                Resultado113 = (Total - TotalGravable) * Excedente + CuotaFija

                ' At month end, tax already withheld this month is subtracted. In other periods
                ' the monthly tax is scaled to the period's days, e.g. 2040 / 30.4 * 15 ≈ 1006.58.
                If vPERIODO.IsMesFin = True Then
                    Resultado113 -= vmanuales("IMP1").AcumuladoMensual
                Else
                    Resultado113 = (Resultado113 / DiasPromedio) * Dias
                End If
                vconceptos("IMP1").Total = Resultado113
                vconceptos("SUBS").Total = 0

                ' A captured IMP1 is replaced by Cap1 alone, even when Cap1 is zero.
                If vconceptos("IMP1").Capturado = True Then
                    vconceptos("IMP1").Total = vconceptos("IMP1").Cap1
                End If

                ' The credit comes from the fixed quota of the table fetched with
                ' GetTablaImpuestos115. At month end the accumulated credit is removed and the
                ' remainder is prorated by paid days over the period's days. Otherwise it is
                ' prorated over the projection days.
                CRED = vTablaCuotaFija.CuotaFija
                If vPERIODO.IsMesFin = True Then
                    CRED -= vmanuales("CRED").AcumuladoMensual
                    CRED = (CRED / vPERIODO.Dias) * Dias
                Else
                    CRED = (CRED / DiasPromedio) * Dias
                End If

                vconceptos("CRED").Total = CRED

                If vconceptos("CRED").Capturado = True Then
                    vconceptos("CRED").Total = vconceptos("CRED").Cap1
                End If

            Else
                ' A zero or negative base clears tax, subsidy and credit.
                vconceptos("IMP1").Total = 0
                vconceptos("SUBS").Total = 0
                vconceptos("CRED").Total = 0
            End If

            ' Same split into 51 and 51A as in the table method. Here a captured override uses
            ' only Cap1, and 51A is checked last.
            mTotal = vconceptos("IMP1").Total - vconceptos("CRED").Total

            If mTotal > 0 Then
                vconceptos("51").Total = mTotal
                vconceptos("51A").Total = 0
            ElseIf mTotal < 0 Then
                vconceptos("51").Total = 0
                vconceptos("51A").Total = mTotal
            End If

            If vconceptos("51").Capturado = True Then
                vconceptos("51").Total = vconceptos("51").Cap1
                vconceptos("51A").Total = 0
            End If

            If vconceptos("51A").Capturado = True Then
                vconceptos("51").Total = 0
                vconceptos("51A").Total = vconceptos("51A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & vTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '--> 05.02.2015 Calculo mensual proyectado
    '! GRABADO, EXENTO, IMPUESTO & SUBSIDIO
    '!-----------------------------------------<•>▬▬ι══════ﺤ
    '! NO OLVIDE CREAR LOS CAMPOS Y VECTOR PARA CADA CONCEPTO
    '!-----------------------------------------------------
    '!                   Calculo del ISR <51>
    Overridable Function d_51_ISPT_Proyecta( _
                            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '! SECCION DE VARIABLES
        '!-------------------------------------------
        Dim vconceptos As CLS_COLLECTION_CONCEPTOS
        Dim vmanuales As CLS_COLLECTION_CONCEPTOS
        Dim TotalGravable As Double
        Dim CRED As Double
        '!----- Variables Temporales, almacenar cantidades calculadas
        Dim CuotaFija As Double, Excedente As Double, Resultado113 As Double, Proyectado As Double
        Dim mTotal As Double
        Dim vTablaIsrContable, vTablaCredito113, vTablaCuotaFija As CLS_TABLAS_IMPUESTOS 'Declaracion de las tablas
        Dim vPERIODO As CLS_PERIODO 'Declaracion de periodo
        Dim vn As Integer
        Dim vTrabajador As CLS_TRABAJADORc 'Declaracion de trabajador

        '   OBLIGATORIA
        Try
            '!------------------------------------------------------------------------
            vTrabajador = mTRABAJADOR
            vconceptos = mCONCEPTOS
            vPERIODO = mPERIODO
            vmanuales = mANUALES
            ' vn counts the periods left in the month, including the current one. For example, 4
            ' sequences with the current at 2 gives 3. The value is floored at 1, which also keeps
            ' the divisions below valid.
            vn = vPERIODO.SecuenciasMes - vPERIODO.SecuenciaActual + 1
            If vn <= 0 Then vn = 1

            '! PROYECCION DEL ISR MENSUAL
            If vconceptos("PGR1").Capturado = True Then
                vconceptos("PGR1").Total = vconceptos("PGR1").Cap1
                Proyectado = vconceptos("PGR1").Total
            Else
                Proyectado = (vconceptos("PGR1").Total * vn) + vmanuales("PGR1").AcumuladoMensual
            End If

            '! CALCULO DEL ISR MENSUAL
            If vconceptos("PGR1").Total > 0 Then
                vTablaIsrContable = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Proyectado)
                vTablaCredito113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Proyectado)
                vTablaCuotaFija = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Proyectado)

                If vconceptos("IMP1").Capturado = True Then
                    vconceptos("IMP1").Total = vconceptos("IMP1").Cap1
                Else
                    '!ISR PROYECTADO MENSUAL
                    TotalGravable = vTablaIsrContable.LimiteInferior
                    CuotaFija = vTablaIsrContable.CuotaFija
                    Excedente = vTablaIsrContable.Excedente / 100

                    Resultado113 = (Proyectado - TotalGravable) * Excedente + CuotaFija
                    ' The projected monthly tax, minus what was already withheld this month, is
                    ' what remains to be withheld.
                    vconceptos("IMP1").Total = Resultado113 - vmanuales("IMP1").AcumuladoMensual
                End If

                If vconceptos("CRED").Capturado = True Then
                    vconceptos("CRED").Total = vconceptos("CRED").Cap1
                Else
                    '! CREDITO MENSUAL
                    CRED = vTablaCuotaFija.CuotaFija
                    ' The same rule applies to the credit: the monthly credit minus what was
                    ' already granted.
                    vconceptos("CRED").Total = CRED - vmanuales("CRED").AcumuladoMensual
                End If

                ' The remainder is spread evenly over the vn remaining periods. This also divides
                ' captured IMP1 and CRED values.
                vconceptos("IMP1").Total = vconceptos("IMP1").Total / vn
                vconceptos("CRED").Total = vconceptos("CRED").Total / vn
            Else
                vconceptos("IMP1").Total = 0
                vconceptos("CRED").Total = 0
                vconceptos("SUBS").Total = 0
            End If

            '! BALANCEO DE IMPUESTOS
            mTotal = vconceptos("IMP1").Total - vconceptos("CRED").Total
            If mTotal > 0 Then
                vconceptos("51").Total = mTotal
                vconceptos("51A").Total = 0
            ElseIf mTotal < 0 Then
                vconceptos("51").Total = 0
                vconceptos("51A").Total = mTotal
            End If

            ' Captures follow the Cap1, Cap2, Cap3 priority. 51A is checked last, so it overrides
            ' 51 when both are captured.
            If vconceptos("51").Capturado = True Then
                If vconceptos("51").Cap1 <> 0 Then
                    vconceptos("51").Total = vconceptos("51").Cap1
                ElseIf vconceptos("51").Cap2 <> 0 Then
                    vconceptos("51").Total = vconceptos("51").Cap2
                ElseIf vconceptos("51").Cap3 <> 0 Then
                    vconceptos("51").Total = vconceptos("51").Cap3
                End If
                vconceptos("51A").Total = 0
            End If

            If vconceptos("51A").Capturado = True Then
                If vconceptos("51A").Cap1 <> 0 Then
                    vconceptos("51A").Total = vconceptos("51A").Cap1
                ElseIf vconceptos("51A").Cap2 <> 0 Then
                    vconceptos("51A").Total = vconceptos("51A").Cap2
                ElseIf vconceptos("51A").Cap3 <> 0 Then
                    vconceptos("51A").Total = vconceptos("51A").Cap3
                End If
                vconceptos("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & vTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
