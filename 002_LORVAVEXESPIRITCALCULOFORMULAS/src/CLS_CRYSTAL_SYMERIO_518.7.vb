' Payroll concept formulas for one worker and one period. Each routine reads day counts, captured
' values and month-to-date accumulations from the concept collections, then writes Total, Exento
' and Gravado back into the same CLS_COLLECTION_CONCEPTOS entries, keyed by concept code. The
' perception routines for 50 and 56B add their totals into PGR1, and the d_51 tax routines read
' PGR1 as their taxable base, so those perceptions have to run first for their amounts to count.
' The tax routines look up brackets in CLS_TABLAS_IMPUESTOS tables 113, 114 and 115 and compute
' (base − LimiteInferior) × Excedente/100 + CuotaFija. They then split tax minus credit into 51
' when positive, or into 51A otherwise. No routine assigns a return value, and any exception is
' shown in a MessageBox naming the routine, skipping that routine's remaining steps.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data
Imports System.Data.SqlClient

Partial Public Class CLS_CRYSTAL_SYMERIO_518
    Implements I_FORMULARIO

    '45A. Complemento Vales
    Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim MAN As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim PER As CLS_PERIODO = mPERIODO

            ' Total is reset before anything else. If 45A is not captured and the period category
            ' does not start with "M", the result stays 0.
            CONC("45A").Total = 0

            'C(1)= Calculo
            'C(2)= Capturado
            'C(3)= AjusteCalculo
            'C(4)= Imporbtado
            'C(5)= AJusteImportado
            TRAB.LoadKardexBasico()


            Dim DIAS_MES As Double
            Dim DiasT, DIAST_ANT, DIAS_MENSUALES As Double

            DIAS_MES = DateTime.DaysInMonth(Year(PER.FechaInicial), Month(PER.FechaInicial))

            ' Worked example: DVIG 15 with DVAC, SEPD and DPEND at 0, DAUS 2 and DIASO 1 gives 15
            ' − (2 − 1) = 14 days. Absences count net of DIASO.
            DiasT = CONC("DVIG").Total + _
                 CONC("DVAC").Total + _
                 CONC("SEPD").Total + _
                 CONC("DPEND").Total
            DiasT = DiasT - (CONC("DAUS").Total - CONC("DIASO").Total)

            DIAST_ANT = MAN("DVIG").AcumuladoMensual + _
                        MAN("DVAC").AcumuladoMensual + _
                        MAN("SEPD").AcumuladoMensual + _
                        MAN("DPEND").AcumuladoMensual
            DIAST_ANT = DIAST_ANT - (MAN("DAUS").AcumuladoMensual + MAN("DIASO").AcumuladoMensual)

            DIAS_MENSUALES = DiasT + DIAST_ANT


            'UMA o Salario Minimo
            Dim SALARIO_MINIMO As Double = IIf(CONC("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The ceiling scales with the current period's days only. Example: a daily base of 100
            ' and DiasT 15 give a limit of 1500.
            Dim LIMITE_DIAS As Double = SALARIO_MINIMO * DiasT

            ' A captured 45A takes Cap1 as is. It is still subject to the ceiling below.
            If CONC("45A").Capturado Then
                CONC("45A").Total = CONC("45A").Cap1
            Else
                If Mid(PER.Categoria, 1, 1) = "M" Then
                    ' Example: SueldoDiario 1200 and DiasT 15 give 1200 × 15 × 0.1 = 1800. With
                    ' the 1500 limit above, the cap reduces this to 1500.
                    CONC("45A").Total = TRAB.SueldoDiario * DiasT * 0.1
                End If
            End If

            ' The cap runs after both branches, so it limits captured and calculated amounts
            ' alike.
            If CONC("45A").Total > LIMITE_DIAS Then
                CONC("45A").Total = LIMITE_DIAS
            End If


            ' Nothing is exempt, so the whole capped Total becomes Gravado.
            CONC("45A").Exento = 0
            CONC("45A").Gravado = CONC("45A").Total - CONC("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    '46. SUBSIDIO POR INCAPACIDAD
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR


            'C(1)= Calculo
            'C(2)= Capturado
            'C(3)= AjusteCalculo
            'C(4)= Imporbtado
            'C(5)= AJusteImportado

            If gPARAMS02.Subsidio_Incap = 0 Then
                ' With Subsidio_Incap at 0, the routine returns before touching 46. Total, Exento
                ' and Gravado keep whatever they held.
                Exit Function
            End If

            ' The first nonzero capture decides the formula. Cap1 is days at 40% of SueldoDiario
            ' (200 × 0.4 × 3 = 240), Cap2 is days at the full daily wage, and Cap3 is a fixed
            ' amount. With all three at 0, Total is left unchanged.
            If CONC("46").Cap1 <> 0 Then
                CONC("46").Total = TRAB.SueldoDiario * 0.4 * CONC("46").Cap1
            ElseIf CONC("46").Cap2 <> 0 Then
                CONC("46").Total = TRAB.SueldoDiario * CONC("46").Cap2
            ElseIf CONC("46").Cap3 <> 0 Then
                CONC("46").Total = CONC("46").Cap3
            End If

            ' Subsidio_Incap 1 makes the whole amount taxable and 2 makes it fully exempt. Any
            ' other nonzero value leaves Exento and Gravado as they were.
            If gPARAMS02.Subsidio_Incap = 1 Then
                CONC("46").Exento = 0
                CONC("46").Gravado = CONC("46").Total
            End If

            If gPARAMS02.Subsidio_Incap = 2 Then
                CONC("46").Exento = CONC("46").Total
                CONC("46").Gravado = 0
            End If

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    '50. AJUSTE A SUELDOS NETOS
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The first nonzero of Cap1, Cap2, Cap3 wins. When all are 0, Total is not reset and
            ' keeps its previous value.
            If CONC("50").Cap1 <> 0 Then
                CONC("50").Total = CONC("50").Cap1
            ElseIf CONC("50").Cap2 <> 0 Then
                CONC("50").Total = CONC("50").Cap2
            ElseIf CONC("50").Cap3 <> 0 Then
                CONC("50").Total = CONC("50").Cap3
            End If

            ' The 50 amount is added into PGR1 so the ISR routines tax it. Calling this routine
            ' twice in one run would add it twice.
            CONC("PGR1").Total += CONC("50").Total

            CONC("50").Exento = 0
            CONC("50").Gravado = CONC("50").Total - CONC("50").Exento
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'C(1)= Calculo
            'C(2)= Capturado
            'C(3)= AjusteCalculo
            'C(4)= Imporbtado
            'C(5)= AJusteImportado

            'INFONAVIT
            If CONC("56B").Cap1 <> 0 Then
                CONC("56B").Total = CONC("56B").Cap1
            ElseIf CONC("56B").Cap2 <> 0 Then
                CONC("56B").Total = CONC("56B").Cap2
            ElseIf CONC("56B").Cap3 <> 0 Then
                CONC("56B").Total = CONC("56B").Cap3
            End If

            ' Uses the same first-nonzero capture rule as concept 50. The result is added into
            ' PGR1 so it is part of the ISR base, then treated as fully taxable.
            CONC("PGR1").Total += CONC("56B").Total

            CONC("56B").Exento = 0
            CONC("56B").Gravado = CONC("56B").Total - CONC("56B").Exento
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Only a captured 890Z changes Total. Otherwise the existing value is kept.
            If CONC("890Z").Capturado Then
                CONC("890Z").Total = CONC("890Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Only a captured 590Z changes Total. Otherwise the existing value is kept.
            If CONC("590Z").Capturado Then
                CONC("590Z").Total = CONC("590Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function


    'REGLAMENTO ANTES DE 1992 PTU 51X
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' mISPT holds the tax on salary alone and stays fixed for the whole routine. misPT2 is
        ' recalculated for each PTU concept and read immediately after each call, so reusing it is
        ' safe for the sequence below.
        Dim mISPT As New CLS_IMPUESTOS
        Dim misPT2 As New CLS_IMPUESTOS
        Dim misPT3 As New CLS_IMPUESTOS
        Try
            Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim SUELDO_MES, PTU, PTU_Tabla, IngresoGravado, ISPTGravado As Double
            Dim ISPT_, DIFERENCIA_ISPT, PORC, ISPT_PTU_Ex As Double
            Dim DIAS_MES As Integer

            Dim ISPT_TOTAL_PTU_Ex, TOTAL_PTU As Double

            DIAS_MES = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' The monthly salary always uses 30 days, independent of the calendar month length
            ' computed above.
            SUELDO_MES = mTRABAJADOR.SueldoDiario * 30

            TOTAL_PTU = 0
            ISPT_TOTAL_PTU_Ex = 0
            ' This is the baseline tax: each PTU's marginal tax is measured against it.
            mISPT.CalculoReglamento113SinSubsEmp_(SUELDO_MES)

            ' A captured 51B replaces the whole calculation with Cap1, and the zero clamp at the
            ' end is skipped.
            If CONC("51B").Capturado Then
                CONC("51B").Total = CONC("51B").Cap1
            Else
                If CONC("08A").Reglamento = 86 Then
                    PTU = CONC("08A").Total
                    ' The PTU is converted to a monthly equivalent. Example: PTU 3650 gives 3650 /
                    ' 365 × 30.4 = 304 added to the monthly salary.
                    PTU_Tabla = PTU / 365 * 30.4
                    IngresoGravado = SUELDO_MES + PTU_Tabla
                    misPT2.CalculoReglamento113SinSubsEmp_(IngresoGravado)
                    ISPTGravado = misPT2.ISPT
                    ' The marginal tax caused by the PTU is the tax on salary plus PTU minus the
                    ' tax on salary alone.
                    ISPT_ = ISPTGravado - mISPT.ISPT
                    If PTU_Tabla <> 0 Then
                        ' The marginal tax becomes a rate per unit of monthly PTU. Example: 30.4
                        ' of extra tax on 304 gives PORC 0.1. The zero check avoids dividing by
                        ' zero when the PTU is 0.
                        PORC = ISPT_ / PTU_Tabla
                    Else
                        PORC = 0
                    End If
                    ' The rate is applied to the full PTU. Example: 3650 × 0.1 = 365.
                    ISPT_PTU_Ex = PTU * PORC
                Else
                    ISPT_PTU_Ex = 0
                End If

                If CONC("31").Reglamento = 86 Then
                    ' For concept 31, only the part above EX31 is used as PTU.
                    PTU = CONC("31").Total - CONC("EX31").Total
                    PTU_Tabla = PTU / 365 * 30.4
                    IngresoGravado = SUELDO_MES + PTU_Tabla
                    misPT2.CalculoReglamento113SinSubsEmp_(IngresoGravado)
                    ISPTGravado = misPT2.ISPT
                    ISPT_ = ISPTGravado - mISPT.ISPT
                    If PTU_Tabla <> 0 Then
                        PORC = ISPT_ / PTU_Tabla
                        ' Results for 31 and 31A accumulate here, while the 08A result stays in
                        ' ISPT_PTU_Ex. Concepts whose Reglamento is not 86 add nothing.
                        ISPT_TOTAL_PTU_Ex += PTU * PORC
                    Else
                        ISPT_TOTAL_PTU_Ex += 0
                    End If
                Else
                    ISPT_TOTAL_PTU_Ex += 0
                End If

                If CONC("31A").Reglamento = 86 Then
                    PTU = CONC("31A").Total
                    PTU_Tabla = PTU / 365 * 30.4
                    IngresoGravado = SUELDO_MES + PTU_Tabla
                    misPT2.CalculoReglamento113SinSubsEmp_(IngresoGravado)
                    ISPTGravado = misPT2.ISPT
                    ISPT_ = ISPTGravado - mISPT.ISPT
                    If PTU_Tabla <> 0 Then
                        PORC = ISPT_ / PTU_Tabla
                        ISPT_TOTAL_PTU_Ex += PTU * PORC
                    Else
                        ISPT_TOTAL_PTU_Ex += 0
                    End If
                Else
                    ISPT_TOTAL_PTU_Ex += 0
                End If

                ' 51B is the sum of the three marginal taxes.
                CONC("51B").Total = ISPT_TOTAL_PTU_Ex + ISPT_PTU_Ex

                ' A negative sum, for example when the bracket tax falls, is clamped so 51B is
                ' never negative.
                If CONC("51B").Total < 0 Then
                    CONC("51B").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' All the work is delegated. This wrapper only adds the error message that names the
            ' routine.
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRAB As CLS_TRABAJADORc
        Try
            TRAB = mTRABAJADOR
            Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PER As CLS_PERIODO = mPERIODO
            Dim MAN As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim ULT_SALARIO_DIARIO, PPROM As Double
            Dim srv As DataTable

            Dim CI, CC, TASA As Double
            Dim ISPT1, CREDITO, ISPT, ISPT2 As Double

            ' The projection divisor comes from parameters. It scales a per-day average up to a
            ' table period and scales the tax back down to the days worked.
            Dim DIAS_SEMANA As Double = gPARAMS02.DiasProyecta

            Dim dias_t, dn, dn_ant, dtra, dtra_ant, DIAS_MENSUALES As Double


            'DIAS A PROYECTAR
            dias_t = CONC("DVIG").Total + _
                    CONC("SEPD").Total + _
                    CONC("DPEND").Total + _
                    CONC("DVAC").Total + _
                    CONC("DIASC").Total

            ' Unlike 45A, these days include DIASC and subtract DAUS without any DIASO offset.
            dias_t -= CONC("DAUS").Total


            'ACUMULADOS ANTERIORES
            dn_ant = MAN("DVIG").AcumuladoMensual + _
                    MAN("SEPD").AcumuladoMensual + _
                    MAN("DPEND").AcumuladoMensual + _
                    MAN("DVAC").AcumuladoMensual + _
                    MAN("DIASC").AcumuladoMensual

            dn_ant -= MAN("DAUS").AcumuladoMensual

            DIAS_MENSUALES = dias_t + dn_ant

            ' Tax is calculated only when the current PGR1 plus PSGR is positive. Otherwise IMP1,
            ' SUBS and CRED are zeroed in the Else branch.
            If (CONC("PGR1").Total + CONC("PSGR").Total) > 0 Then
                If mPERIODO.IsMesFin Then
                    ' At month end the base is the whole month: accumulated plus current, with no
                    ' scaling. With dias_t at 0 the base is 0.
                    PPROM = IIf(dias_t > 0, MAN("PGR1").AcumuladoMensual + CONC("PGR1").Total + _
                                            MAN("PSGR").AcumuladoMensual + CONC("PSGR").Total, 0)
                Else
                    ' Mid-month, the month-to-date earnings are turned into a daily average and
                    ' projected. Example: 1500 over 15 days with DiasProyecta 7 gives 100 × 7 =
                    ' 700.
                    PPROM = IIf(dias_t > 0, ((MAN("PGR1").AcumuladoMensual + CONC("PGR1").Total + _
                                              MAN("PSGR").AcumuladoMensual + CONC("PSGR").Total) / dias_t) * DIAS_SEMANA, 0)
                End If

                ' A captured PGR1 replaces both Total and the base directly. The captured figure
                ' is used unscaled as PPROM.
                If CONC("PGR1").Cap1 <> 0 Then
                    CONC("PGR1").Total = CONC("PGR1").Cap1
                    PPROM = CONC("PGR1").Total
                ElseIf CONC("PGR1").Cap2 <> 0 Then
                    CONC("PGR1").Total = CONC("PGR1").Cap2
                    PPROM = CONC("PGR1").Total
                ElseIf CONC("PGR1").Cap3 <> 0 Then
                    CONC("PGR1").Total = CONC("PGR1").Cap3
                    PPROM = CONC("PGR1").Total
                End If


                ' The brackets are chosen from the projected base. Table 113 gives the tax and
                ' table 115 gives the credit.
                Dim Impuesto113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PPROM)
                Dim Impuesto114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PPROM)
                Dim Impuesto115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PPROM)

                CI = Impuesto113.LimiteInferior
                CC = Impuesto113.CuotaFija
                TASA = Impuesto113.Excedente / 100

                ' Example: PPROM 700, LimiteInferior 500, Excedente 10 and CuotaFija 20 give (200
                ' × 0.10) + 20 = 40.
                ISPT1 = ((PPROM - CI) * TASA) + CC

                ' At month end, tax already withheld this month is subtracted. Otherwise the
                ' projected tax is brought back to the days worked: 40 / 7 × 15 ≈ 85.71.
                If mPERIODO.IsMesFin Then
                    ISPT1 -= MAN("IMP1").AcumuladoMensual
                Else
                    ISPT1 = ISPT1 / DIAS_SEMANA * dias_t
                End If

                CONC("IMP1").Total = ISPT1
                If CONC("IMP1").Capturado Then CONC("IMP1").Total = CONC("IMP1").Cap1

                ' SUBS is always 0 in this routine, and only IMP1 and CRED enter the net.
                CONC("SUBS").Total = 0
                CREDITO = Impuesto115.CuotaFija
                ' At month end, the credit already given is removed and the remainder is prorated
                ' by days worked over PER.Dias. Mid-month, it is scaled like the tax.
                If mPERIODO.IsMesFin Then
                    CREDITO -= MAN("CRED").AcumuladoMensual
                    CREDITO = (CREDITO / PER.Dias) * dias_t
                Else
                    CREDITO = CREDITO / DIAS_SEMANA * dias_t
                End If
                CONC("CRED").Total = CREDITO

                If CONC("CRED").Capturado Then CONC("CRED").Total = CONC("CRED").Cap1
            Else
                ' With no positive earnings, all three amounts are zeroed, so the split below
                ' yields 0 in both 51 and 51A.
                CONC("IMP1").Total = 0
                CONC("SUBS").Total = 0
                CONC("CRED").Total = 0
            End If

            ' A positive net goes to 51 as withholding. A negative net goes to 51A as a
            ' negative amount. At exactly 0 both are 0.
            ISPT = CONC("IMP1").Total - CONC("CRED").Total

            If ISPT > 0 Then
                CONC("51").Total = ISPT
                CONC("51A").Total = 0
            Else
                CONC("51").Total = 0
                CONC("51A").Total = ISPT
            End If

            ' The month-end adjustments below run only when PERC is positive, and they may
            ' overwrite the 51/51A split just made.
            If mPERIODO.IsMesFin And CONC("PERC").Total > 0 Then
                Dim DIAS_MES As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim DVIG_SEPD_DPEND_DVAC_DINCAP_MENOS_DAUS_MENS As Double = 0

                DVIG_SEPD_DPEND_DVAC_DINCAP_MENOS_DAUS_MENS += CONC("DVIG").Total + _
                                                                CONC("SEPD").Total + _
                                                                CONC("DPEND").Total + _
                                                                CONC("DVAC").Total

                ' DINCAP is subtracted as an absolute value, so a negative stored count still
                ' reduces the days.
                DVIG_SEPD_DPEND_DVAC_DINCAP_MENOS_DAUS_MENS -= CONC("DAUS").Total + (IIf(CONC("DINCAP").Total < 0, CONC("DINCAP").Total * -1, CONC("DINCAP").Total))

                DVIG_SEPD_DPEND_DVAC_DINCAP_MENOS_DAUS_MENS += MAN("DVIG").AcumuladoMensual + _
                                                                MAN("SEPD").AcumuladoMensual + _
                                                                MAN("DPEND").AcumuladoMensual + _
                                                                MAN("DVAC").AcumuladoMensual

                DVIG_SEPD_DPEND_DVAC_DINCAP_MENOS_DAUS_MENS -= MAN("DAUS").AcumuladoMensual + (IIf(MAN("DINCAP").AcumuladoMensual < 0, MAN("DINCAP").AcumuladoMensual * -1, MAN("DINCAP").AcumuladoMensual))


                ' When refunds apply and the month's tax is negative, its absolute value goes to
                ' 800. 51A then gets the credit per calendar day times the net days, as a negative
                ' amount.
                If TRAB.Aplica_Dev_ISR And CONC("IMP1").Total < 0 Then
                    CONC("800").Total = CONC("IMP1").Total * -1
                    CONC("51").Total = 0
                    ' Example: CRED 310 in a 31-day month with 28 net days gives 310 / 31 × 28 ×
                    ' −1 = −280.
                    CONC("51A").Total = CONC("CRED").Total / DIAS_MES * DVIG_SEPD_DPEND_DVAC_DINCAP_MENOS_DAUS_MENS * -1

                    If CONC("PERC").Total <= 0 Then
                        CONC("IMP1").Total = 0
                        CONC("CRED").Total = 0
                        CONC("800").Total = 0
                    End If
                ElseIf Not TRAB.Aplica_Dev_ISR And CONC("IMP1").Total < 0 Then
                    ' Without refunds, a negative month-end tax clears IMP1, CRED, 51 and 51A
                    ' entirely.
                    CONC("IMP1").Total = 0
                    CONC("CRED").Total = 0
                    CONC("51").Total = 0
                    CONC("51A").Total = 0
                End If
            End If

            ' Captured 51 or 51A override everything above. 51A is checked last, so if both are
            ' captured, 51A wins and 51 ends at 0.
            If CONC("51").Capturado Then
                CONC("51").Total = CONC("51").Cap1
                CONC("51A").Total = 0
            End If

            If CONC("51A").Capturado Then
                CONC("51").Total = 0
                CONC("51A").Total = CONC("51A").Cap1
            End If

        Catch ex As Exception
            ' TRAB is assigned as the first step inside Try, so its Clave is available for the
            ' message.
            MessageBox.Show("d_51_ISR_ (" & TRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRAB As CLS_TRABAJADORc
        Try
            TRAB = mTRABAJADOR
            Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PER As CLS_PERIODO = mPERIODO
            Dim MAN As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim ULT_SALARIO_DIARIO, PPROM As Double

            Dim CI, CC, TASA As Double
            Dim ISPT1, CREDITO, ISPT, ISPT2 As Double

            Dim DIAS_QUINCENA As Integer


            ' This counts the remaining sequences in the month, including the current one.
            ' Example: SecuenciasMes 2 and SecuenciaActual 1 give 2, and the last sequence gives
            ' 1. Any zero or negative result is forced to 1.
            Dim SECUENCIAS_A_PROYECTAR As Integer = PER.SecuenciasMes - PER.SecuenciaActual + 1
            If SECUENCIAS_A_PROYECTAR <= 0 Then
                SECUENCIAS_A_PROYECTAR = 1
            End If

            ' A captured PGR1 is used as the whole projected monthly base, without multiplying by
            ' the remaining sequences.
            If CONC("PGR1").Capturado Then
                CONC("PGR1").Total = CONC("PGR1").Cap1
                PPROM = CONC("PGR1").Total
            Else
                ' This projects the month by assuming each remaining sequence earns the current
                ' PGR1. Example: 5000 × 2 + 0 accumulated gives 10000.
                PPROM = (CONC("PGR1").Total) * SECUENCIAS_A_PROYECTAR + MAN("PGR1").AcumuladoMensual
            End If

            'Impuesto 51
            If CONC("PGR1").Total > 0 Then
                ' The brackets are looked up only when the current PGR1 is positive. Table 114 is
                ' fetched but only 113 and 115 are used here.
                Dim Impuesto113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PPROM)
                Dim Impuesto114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PPROM)
                Dim Impuesto115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PPROM)

                If CONC("IMP1").Capturado Then
                    CONC("IMP1").Total = CONC("IMP1").Cap1
                Else
                    CI = Impuesto113.LimiteInferior
                    CC = Impuesto113.CuotaFija
                    TASA = Impuesto113.Excedente / 100

                    ISPT1 = ((PPROM - CI) * TASA) + CC
                    ' The month's projected tax minus what was already withheld this month is what
                    ' remains to be covered.
                    CONC("IMP1").Total = ISPT1 - MAN("IMP1").AcumuladoMensual

                End If

                If CONC("CRED").Capturado Then
                    CONC("CRED").Total = CONC("CRED").Cap1
                Else
                    CREDITO = Impuesto115.CuotaFija
                    ' The remaining credit is computed the same way, against the credit already
                    ' applied this month.
                    CONC("CRED").Total = CREDITO - MAN("CRED").AcumuladoMensual
                End If

                ' The remainder is spread evenly over the remaining sequences. Example: 1000
                ' remaining over 2 gives 500 now. Captured IMP1 and CRED are divided too.
                CONC("IMP1").Total = CONC("IMP1").Total / SECUENCIAS_A_PROYECTAR
                CONC("CRED").Total = CONC("CRED").Total / SECUENCIAS_A_PROYECTAR


            Else
                ' With no positive PGR1, nothing is projected and IMP1, CRED and SUBS are zeroed.
                CONC("IMP1").Total = 0
                CONC("CRED").Total = 0
                CONC("SUBS").Total = 0
            End If

            ISPT = CONC("IMP1").Total - CONC("CRED").Total

            If ISPT > 0 Then
                CONC("51").Total = ISPT
                CONC("51A").Total = 0
            Else
                CONC("51").Total = 0
                CONC("51A").Total = ISPT
            End If

            ' A captured 51 takes its first nonzero Cap. If all are 0, the calculated 51 stays.
            ' Either way 51A is zeroed.
            If CONC("51").Capturado Then
                If CONC("51").Cap1 <> 0 Then
                    CONC("51").Total = CONC("51").Cap1
                ElseIf CONC("51").Cap2 <> 0 Then
                    CONC("51").Total = CONC("51").Cap2
                ElseIf CONC("51").Cap3 <> 0 Then
                    CONC("51").Total = CONC("51").Cap3
                End If

                CONC("51A").Total = 0
            End If

            ' A captured 51A is applied after 51, so it wins when both are captured and leaves 51
            ' at 0.
            If CONC("51A").Capturado Then
                If CONC("51A").Cap1 <> 0 Then
                    CONC("51A").Total = CONC("51A").Cap1
                ElseIf CONC("51A").Cap2 <> 0 Then
                    CONC("51A").Total = CONC("51A").Cap2
                ElseIf CONC("51A").Cap3 <> 0 Then
                    CONC("51A").Total = CONC("51A").Cap3
                End If
                CONC("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & TRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal Operacion As String)
        Try
            ' The work is delegated along with the Operacion string. This wrapper only adds the
            ' error message.
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PER As CLS_PERIODO = mPERIODO

            Dim ULT_SALARIO_DIARIO, PPROM As Double
            Dim srv As DataTable

            Dim IC, CF, TASA As Double
            Dim IC2, CF2, TASA2 As Double
            Dim ISR1, SUBSIDIO, CREDITO, ISR, NOM_ISR, ISR2, RES As Double


            Dim DIAS_SEMANA As Double = gPARAMS02.DiasProyecta

            ' The projection factor is fixed at 30.4166 for this routine, whatever
            ' gPARAMS02.DiasProyecta holds.
            DIAS_SEMANA = 30.4166

            Dim DIAS As Double

            ' With DIAS at 0, the base is taken as 0, so the amounts scaled by DIAS below end
            ' at 0.
            DIAS = CONC("DNOM").Total + CONC("DPEND").Total

            ' Example: PGR1 3000 over DNOM plus DPEND of 15 days gives 200 × 30.4166 = 6083.32 as
            ' the monthly base.
            PPROM = IIf(DIAS <> 0, (CONC("PGR1").Total / DIAS) * DIAS_SEMANA, 0)


            ' Unlike d_51_ISPT_, a captured PGR1 is still averaged over DIAS and projected. The
            ' same zero guard applies.
            If CONC("PGR1").Cap1 <> 0 Then
                CONC("PGR1").Total = CONC("PGR1").Cap1
                PPROM = IIf(DIAS <> 0, (CONC("PGR1").Total / DIAS) * DIAS_SEMANA, 0)

            ElseIf CONC("PGR1").Cap2 <> 0 Then
                CONC("PGR1").Total = CONC("PGR1").Cap2
                PPROM = IIf(DIAS <> 0, (CONC("PGR1").Total / DIAS) * DIAS_SEMANA, 0)

            ElseIf CONC("PGR1").Cap3 <> 0 Then
                CONC("PGR1").Total = CONC("PGR1").Cap3
                PPROM = IIf(DIAS <> 0, (CONC("PGR1").Total / DIAS) * DIAS_SEMANA, 0)

            End If


            ' All three tables are consulted every time, even when PPROM is 0.
            Dim Impuesto113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PPROM)
            Dim Impuesto114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PPROM)
            Dim Impuesto115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PPROM)

            'Impuesto 51
            'Art 113. ISR general
            IC = Impuesto113.LimiteInferior
            CF = Impuesto113.CuotaFija
            TASA = Impuesto113.Excedente / 100
            ISR1 = ((PPROM - IC) * TASA) + CF
            ' Monthly tax is scaled to the period's days. Example: 600 / 30.4166 × 15 ≈ 295.89.
            CONC("IMP1").Total = (ISR1 / DIAS_SEMANA) * DIAS
            If CONC("IMP1").Capturado Then
                If CONC("IMP1").Cap1 <> 0 Then
                    CONC("IMP1").Total = CONC("IMP1").Cap1
                ElseIf CONC("IMP1").Cap2 <> 0 Then
                    CONC("IMP1").Total = CONC("IMP1").Cap2
                ElseIf CONC("IMP1").Cap3 <> 0 Then
                    CONC("IMP1").Total = CONC("IMP1").Cap3
                End If
            End If

            'Art 114. Subsidio al empleo
            IC2 = Impuesto114.LimiteInferior
            CF2 = Impuesto114.CuotaFija
            TASA2 = Impuesto114.Excedente / 100
            ' The 114 amount multiplies the table 113 rate by the table 114 rate. FactorSubcidio
            ' then decides the share that becomes SUBS.
            SUBSIDIO = (((PPROM - IC2) * TASA * TASA2 + CF2) * gPARAMS02.FactorSubcidio)
            CONC("SUBS").Total = (SUBSIDIO / DIAS_SEMANA) * DIAS
            ' SUBN receives the remaining share. Example: with a bracket amount of 100 and a
            ' factor of 0.6, SUBS gets 60 and SUBN gets 40, before both are scaled by DIAS over
            ' 30.4166.
            CONC("SUBN").Total = (((PPROM - IC2) * TASA * TASA2 + CF2) - SUBSIDIO) / DIAS_SEMANA * DIAS
            'Art 115. Credito al Salario
            CREDITO = Impuesto115.CuotaFija
            CONC("CRED").Total = ((CREDITO / DIAS_SEMANA)) * DIAS
            ' CRED captures apply whenever any Cap is nonzero, without checking Capturado, unlike
            ' IMP1 above.
            If CONC("CRED").Cap1 <> 0 Then
                CONC("CRED").Total = CONC("CRED").Cap1
            ElseIf CONC("CRED").Cap2 <> 0 Then
                CONC("CRED").Total = CONC("CRED").Cap2
            ElseIf CONC("CRED").Cap3 <> 0 Then
                CONC("CRED").Total = CONC("CRED").Cap3
            End If

            ' Both the subsidy and the credit reduce the tax before the 51/51A split.
            ISR = CONC("IMP1").Total - (CONC("SUBS").Total + CONC("CRED").Total)

            ' As in the other ISR routines, a net of exactly 0 falls into the Else branch and
            ' writes 0 to both 51 and 51A.
            If ISR > 0 Then
                CONC("51").Total = ISR
                CONC("51A").Total = 0
            Else
                CONC("51").Total = 0
                CONC("51A").Total = ISR
            End If


            ' A captured 51 takes its first nonzero Cap. 51A is not cleared here.
            If CONC("51").Capturado Then
                If CONC("51").Cap1 <> 0 Then
                    CONC("51").Total = CONC("51").Cap1
                ElseIf CONC("51").Cap2 <> 0 Then
                    CONC("51").Total = CONC("51").Cap2
                ElseIf CONC("51").Cap3 <> 0 Then
                    CONC("51").Total = CONC("51").Cap3
                End If
            End If

            ' Any nonzero 51A Cap overrides 51A even when Capturado is false, and 51 is left as it
            ' was.
            If CONC("51A").Cap1 <> 0 Then
                CONC("51A").Total = CONC("51A").Cap1
            ElseIf CONC("51A").Cap2 <> 0 Then
                CONC("51A").Total = CONC("51A").Cap2
            ElseIf CONC("51A").Cap3 <> 0 Then
                CONC("51A").Total = CONC("51A").Cap3
            End If

        Catch ex As Exception

            ' The message uses the parameter directly, since no local worker variable is declared
            ' outside the Try.
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try

    End Function


End Class
