' Computes payroll tax, credit and adjustment totals for one worker and period. Each method works
' in place on the passed CLS_COLLECTION_CONCEPTOS, which is keyed by concept code, and returns no
' value of its own. Bracket rows come from CLS_TABLAS_IMPUESTOS and are applied as (base −
' LimiteInferior) × Excedente/100 + CuotaFija, then prorated to the period. Several methods both
' read and write the same codes ("51", "51A", "51B", "51C", "51D", "IMP1", "CRED"), so the order
' in which the caller runs them decides which value is left in Total. Each method catches its own
' exceptions and shows them in a MessageBox, so any totals written before the failure stay in the
' collection.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.CLSVARIOS
Imports Procnasa.Class_Fechas

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_IXRALIO : Implements I_FORMULARIO


    ''' <summary>
    ''' Projects the month's taxable income from the current total, the month's accumulated totals
    ''' (mANUALES) and the salary for the periods still to come. It taxes that projection on the
    ''' bracket tables and splits the net of IMP1 minus CRED into "51" (positive) or "51A"
    ''' (negative). Before the last period of the month the tax is prorated over the remaining days;
    ''' on the month-end period the month's tax is settled against what has already been
    ''' accumulated.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try


            Dim IMPUESTO_ANUAL As Double
            Dim PI_MONTO As Double
            Dim FI_MONTO As Double
            Dim CREDITO_ANUAL As Double
            Dim DIAS_CONSIDERAR As Double
            Dim BUROTEC As Double
            Dim DIAS_ACUMULADOS As Integer
            Dim DIAS_ACUMULAR As Integer
            Dim IMPUESTO_DIARIO_ANUAL As Double
            Dim IMPUESTO_MENSUAL_PROYECTADO As Double


            Dim DATOS_TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim ACUMULADOS As CLS_COLLECTION_CONCEPTOS
            Dim DATOS_PERIODO As CLS_PERIODO
            Dim SECUENCIAS_FALTANTES As Double
            Dim DIAS_PERIODICIDAD As Integer
            Dim TABLA_IMPUESTOS_113 As CLS_TABLAS_IMPUESTOS
            Dim TABLA_IMPUESTOS_114 As CLS_TABLAS_IMPUESTOS
            Dim TABLA_IMPUESTOS_115 As CLS_TABLAS_IMPUESTOS
            Dim PROYECTA_FINANCIERA As Double
            Dim DIAS_TRABAJADOS_PERIODO As Double


            DATOS_TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            DATOS_PERIODO = mPERIODO
            ACUMULADOS = mANUALES

            ' Counts the periods left in the month, the current one included: with SecuenciasMes 4
            ' and SecuenciaActual 2 this gives 3. Zero or negative values are raised to 1 so the
            ' day counts below are never zero.
            SECUENCIAS_FALTANTES = DATOS_PERIODO.SecuenciasMes - DATOS_PERIODO.SecuenciaActual + 1
            If SECUENCIAS_FALTANTES <= 0 Then SECUENCIAS_FALTANTES = 1

            ' Any category other than "SEMANAL", "QUINCENAL" included, is treated as 15 days per
            ' period.
            DIAS_PERIODICIDAD = IIf(DATOS_PERIODO.Categoria = "SEMANAL", 7, 15)
            DIAS_CONSIDERAR = IIf(DATOS_PERIODO.IsMesFin, 0, SECUENCIAS_FALTANTES * DIAS_PERIODICIDAD)

            ' Removes the current period so that only later periods are projected at the daily
            ' salary, because the current period's income is already in PGR1.Total. Weekly with 3
            ' periods left gives 21 − 7 = 14 days.
            If DIAS_CONSIDERAR > 0 Then DIAS_CONSIDERAR -= DIAS_PERIODICIDAD

            ' Same count as above but with the current period kept (21 in the example). It is the
            ' divisor for non-month-end proration and is 0 on month end, where those branches are
            ' not taken.
            DIAS_TRABAJADOS_PERIODO = IIf(DATOS_PERIODO.IsMesFin, 0, SECUENCIAS_FALTANTES * DIAS_PERIODICIDAD)
            ' Full days of the month's periods, e.g. 4 × 7 = 28, used only to scale a month-end
            ' negative "51A".
            DIAS_ACUMULAR = DATOS_PERIODO.SecuenciasMes * DIAS_PERIODICIDAD
            ' Sum of the current DVIG, SEPD and DVAC totals; the formulas below multiply a per-day
            ' amount by it.
            IMPUESTO_DIARIO_ANUAL = CONCEPTOS("DVIG").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DVAC").Total


            ' Adds the month's accumulated DVIG, SEPD and DVAC to the current sum. The result is
            ' stored in an Integer, so it is rounded. The zero tests below use it to set IMP1 and
            ' CRED to 0 when none of these amounts exist.
            DIAS_ACUMULADOS = IMPUESTO_DIARIO_ANUAL + ACUMULADOS("DVIG").AcumuladoMensual + ACUMULADOS("SEPD").AcumuladoMensual + ACUMULADOS("DVAC").AcumuladoMensual

            'Proyecta Financiera
            If CONCEPTOS("PGR1").Capturado = True Then
                ' A captured PGR1 replaces the total and is used alone as the projection, with no
                ' accumulated or future income added.
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                PROYECTA_FINANCIERA = CONCEPTOS("PGR1").Total
            Else
                ' Example: total 2000, accumulated 4000, SueldoDiario 300 and 14 remaining days
                ' give 2000 + 4000 + 4200 = 10200.
                PROYECTA_FINANCIERA = CONCEPTOS("PGR1").Total + ACUMULADOS("PGR1").AcumuladoMensual + DATOS_TRABAJADOR.SueldoDiario * DIAS_CONSIDERAR
            End If

            ' The test is on the current PGR1.Total, not on the projection; with no current income
            ' both IMP1 and CRED become 0.
            If CONCEPTOS("PGR1").Total > 0 Then
                TABLA_IMPUESTOS_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PROYECTA_FINANCIERA)
                TABLA_IMPUESTOS_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PROYECTA_FINANCIERA)
                TABLA_IMPUESTOS_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PROYECTA_FINANCIERA)

                If CONCEPTOS("IMP1").Capturado Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                Else


                    'Proyecta Impuesto
                    PI_MONTO = TABLA_IMPUESTOS_113.LimiteInferior
                    FI_MONTO = TABLA_IMPUESTOS_113.CuotaFija
                    BUROTEC = TABLA_IMPUESTOS_113.Excedente / 100
                    ' Example: projection 10200, LimiteInferior 8000, Excedente 20 and CuotaFija
                    ' 500 give 2200 × 0.20 + 500 = 940.
                    IMPUESTO_ANUAL = (PROYECTA_FINANCIERA - PI_MONTO) * BUROTEC + FI_MONTO
                    If DATOS_PERIODO.Categoria = "SEMANAL" Then
                        If DATOS_PERIODO.IsMesFin Then
                            If DIAS_ACUMULADOS + IMPUESTO_DIARIO_ANUAL = 0 Then
                                CONCEPTOS("IMP1").Total = 0
                            Else
                                ' On month end the period takes whatever part of the month's tax
                                ' has not yet been accumulated in IMP1.
                                CONCEPTOS("IMP1").Total = IMPUESTO_ANUAL - ACUMULADOS("IMP1").AcumuladoMensual
                            End If
                        Else
                            If DIAS_ACUMULADOS + IMPUESTO_DIARIO_ANUAL = 0 Then
                                CONCEPTOS("IMP1").Total = 0
                            Else
                                ' Spreads the unpaid tax over the remaining days and charges this
                                ' period's share. Example: (940 − 200) / 21 × 7 ≈ 246.67.
                                CONCEPTOS("IMP1").Total = (IMPUESTO_ANUAL - ACUMULADOS("IMP1").AcumuladoMensual) / DIAS_TRABAJADOS_PERIODO * IMPUESTO_DIARIO_ANUAL
                            End If
                        End If
                    End If

                    ' For categories other than SEMANAL and QUINCENAL neither block runs, so
                    ' IMP1.Total keeps its incoming value.
                    If DATOS_PERIODO.Categoria = "QUINCENAL" Then
                        If DATOS_PERIODO.IsMesFin Then
                            If DIAS_ACUMULADOS + IMPUESTO_DIARIO_ANUAL = 0 Then
                                CONCEPTOS("IMP1").Total = 0
                            Else
                                CONCEPTOS("IMP1").Total = IMPUESTO_ANUAL - ACUMULADOS("IMP1").AcumuladoMensual
                            End If
                        Else
                            If DIAS_ACUMULADOS + IMPUESTO_DIARIO_ANUAL = 0 Then
                                CONCEPTOS("IMP1").Total = 0
                            Else
                                ' Unlike the weekly branch, the accumulated IMP1 is not subtracted
                                ' here before prorating.
                                CONCEPTOS("IMP1").Total = (IMPUESTO_ANUAL) / DIAS_TRABAJADOS_PERIODO * IMPUESTO_DIARIO_ANUAL
                            End If
                        End If
                    End If

                End If
                If CONCEPTOS("CRED").Capturado Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                Else
                    'Proyecta Credito
                    CREDITO_ANUAL = TABLA_IMPUESTOS_115.CuotaFija
                    ' The credit is the CuotaFija of the row from GetTablaImpuestos115, projected
                    ' with the same rules as IMP1.
                    If CREDITO_ANUAL > 0 Then
                        If DATOS_PERIODO.Categoria = "SEMANAL" Then
                            If DATOS_PERIODO.IsMesFin Then
                                If DIAS_ACUMULADOS + IMPUESTO_DIARIO_ANUAL = 0 Then
                                    CONCEPTOS("CRED").Total = 0
                                Else
                                    CONCEPTOS("CRED").Total = CREDITO_ANUAL - ACUMULADOS("CRED").AcumuladoMensual
                                End If
                            Else
                                If DIAS_ACUMULADOS + IMPUESTO_DIARIO_ANUAL = 0 Then
                                    CONCEPTOS("CRED").Total = 0
                                Else
                                    CONCEPTOS("CRED").Total = (CREDITO_ANUAL - ACUMULADOS("CRED").AcumuladoMensual) / DIAS_TRABAJADOS_PERIODO * IMPUESTO_DIARIO_ANUAL
                                End If
                            End If
                        End If
                        If DATOS_PERIODO.Categoria = "QUINCENAL" Then
                            If DATOS_PERIODO.IsMesFin Then
                                If DIAS_ACUMULADOS + IMPUESTO_DIARIO_ANUAL = 0 Then
                                    CONCEPTOS("CRED").Total = 0
                                Else
                                    CONCEPTOS("CRED").Total = CREDITO_ANUAL - ACUMULADOS("CRED").AcumuladoMensual
                                End If
                            Else
                                If DIAS_ACUMULADOS + IMPUESTO_DIARIO_ANUAL = 0 Then
                                    CONCEPTOS("CRED").Total = 0
                                Else
                                    CONCEPTOS("CRED").Total = (CREDITO_ANUAL) / DIAS_TRABAJADOS_PERIODO * IMPUESTO_DIARIO_ANUAL
                                End If
                            End If
                        End If
                    Else
                        ' With no credit for the projection, any credit already given this month
                        ' is reversed: accumulated 150 yields −150.
                        CONCEPTOS("CRED").Total = 0
                        If ACUMULADOS("CRED").AcumuladoMensual > 0 Then
                            CONCEPTOS("CRED").Total = ACUMULADOS("CRED").AcumuladoMensual * -1
                        End If
                    End If
                End If
            Else
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
            End If

            'Proyecta ISR a retener


            IMPUESTO_MENSUAL_PROYECTADO = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total

            ' A net of exactly 0 writes neither "51" nor "51A", so both keep their previous
            ' totals.
            If IMPUESTO_MENSUAL_PROYECTADO > 0 Then
                CONCEPTOS("51").Total = IMPUESTO_MENSUAL_PROYECTADO
                CONCEPTOS("51A").Total = 0
            ElseIf IMPUESTO_MENSUAL_PROYECTADO < 0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = IMPUESTO_MENSUAL_PROYECTADO
            End If
            ' Before month end a negative net is not paid out: both results are cleared and CRED
            ' is set equal to IMP1 so their difference is zero.
            If DATOS_PERIODO.IsMesFin = False And CONCEPTOS("51A").Total <> 0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = 0
                CONCEPTOS("CRED").Total = CONCEPTOS("IMP1").Total
            End If
            ' On month end a negative "51A" is scaled by (accumulated DVIG + accumulated SEPD +
            ' current sum) / DIAS_ACUMULAR. With −100, DIAS_ACUMULAR 28 and 14 in the numerator,
            ' it becomes −50.
            If DATOS_PERIODO.IsMesFin And CONCEPTOS("51A").Total < 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Total / DIAS_ACUMULAR * (ACUMULADOS("DVIG").AcumuladoMensual + ACUMULADOS("SEPD").AcumuladoMensual + IMPUESTO_DIARIO_ANUAL)
            End If
            ' Captured values take the first nonzero of Cap1, Cap2, Cap3. "51A" is cleared even if
            ' all three are zero.
            If CONCEPTOS("51").Capturado Then
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If
                CONCEPTOS("51A").Total = 0
            End If

            ' Runs after the "51" block, so when both are captured "51A" wins and "51" ends at 0.
            If CONCEPTOS("51A").Capturado Then
                If CONCEPTOS("51A").Cap1 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                End If
                CONCEPTOS("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Converts the period's PGR1 income to a monthly figure, applies the tax, subsidy and credit
    ''' bracket tables, and prorates each result back to the period's days (DNOM + DPEND). It then
    ''' nets IMP1 − (SUBS + CRED) into "51" or "51A", with captured values overriding at each stage.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim SUMA_ISPT_SUB As Double
        Dim SALARIO_BASE_IMPUESTOS As Double
        Dim DATOS_TRABAJADOR As CLS_TRABAJADORc
        Dim DATOS_PERIODO As CLS_PERIODO
        Dim IMPUESTO_ANUAL As Double
        Dim limiteInferior As Double
        Dim limiteInferiorSubsidio As Double
        Dim cuotaFija As Double
        Dim cuotaFijaSubsidio As Double
        Dim subsidioEmpleo As Double
        Dim credito As Double
        Dim tablaImpuestos As CLS_TABLAS_IMPUESTOS
        Dim tablaSubsidio As CLS_TABLAS_IMPUESTOS
        Dim tablaCredito As CLS_TABLAS_IMPUESTOS
        Dim factorCredito As Double
        Dim factorSubsidio As Double
        Dim imp As Double


        Dim DIAS_MES As Double

        Try

            DATOS_TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            DATOS_PERIODO = mPERIODO


            DIAS_MES = gPARAMS02.DiasProyecta
            ' All conversions between the period and the month below use this 30.4166-day month.
            DIAS_MES = 30.4166

            ' If both are zero, the monthly base is set to 0 once the captures below are applied.
            SALARIO_BASE_IMPUESTOS = CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total
            ' Per-day income × month days; for example, PGR1 4500 over 15 days gives 300 × 30.4166
            ' ≈ 9124.98.
            IMPUESTO_ANUAL = ((CONCEPTOS("PGR1").Total) / SALARIO_BASE_IMPUESTOS) * DIAS_MES


            ' PGR1 captures are applied without checking Capturado: the first nonzero of Cap1–Cap3
            ' wins and the monthly figure is recomputed from it.
            If CONCEPTOS("PGR1").Cap1 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                IMPUESTO_ANUAL = ((CONCEPTOS("PGR1").Total) / SALARIO_BASE_IMPUESTOS) * DIAS_MES
            ElseIf CONCEPTOS("PGR1").Cap2 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2
                IMPUESTO_ANUAL = ((CONCEPTOS("PGR1").Total) / SALARIO_BASE_IMPUESTOS) * DIAS_MES
            ElseIf CONCEPTOS("PGR1").Cap3 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3
                IMPUESTO_ANUAL = ((CONCEPTOS("PGR1").Total) / SALARIO_BASE_IMPUESTOS) * DIAS_MES
            End If


            ' Dividing a Double by zero yields Infinity or NaN instead of raising an error, so
            ' this reset keeps those values out of the table lookups.
            If SALARIO_BASE_IMPUESTOS = 0 Then IMPUESTO_ANUAL = 0

            tablaImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(IMPUESTO_ANUAL) 'OJO
            tablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(IMPUESTO_ANUAL) 'OJO
            tablaCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(IMPUESTO_ANUAL) 'OJO

            'Impuesto
            limiteInferior = tablaImpuestos.LimiteInferior
            cuotaFija = tablaImpuestos.CuotaFija
            factorCredito = tablaImpuestos.Excedente / 100
            imp = ((IMPUESTO_ANUAL - limiteInferior) * factorCredito) + cuotaFija


            ' The monthly tax is brought back to the period: 1000 / 30.4166 × 15 ≈ 493.16.
            CONCEPTOS("IMP1").Total = imp / DIAS_MES * SALARIO_BASE_IMPUESTOS

            ' IMP1 captures count only when Capturado is set, unlike the PGR1 and CRED captures.
            If CONCEPTOS("IMP1").Capturado Then
                If CONCEPTOS("IMP1").Cap1 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                ElseIf CONCEPTOS("IMP1").Cap2 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap2
                ElseIf CONCEPTOS("IMP1").Cap3 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap3
                End If
            End If

            'subsidio al empleo
            limiteInferiorSubsidio = tablaSubsidio.LimiteInferior
            cuotaFijaSubsidio = tablaSubsidio.CuotaFija
            factorSubsidio = tablaSubsidio.Excedente / 100
            ' The bracket amount is scaled by gPARAMS02.FactorSubcidio. SUBS receives the scaled
            ' part and SUBN the rest, so with factor 0.6 and a monthly 400, SUBS is based on 240
            ' and SUBN on 160, each prorated to the period.
            subsidioEmpleo = (((IMPUESTO_ANUAL - limiteInferiorSubsidio) * factorCredito * factorSubsidio) + cuotaFijaSubsidio) * gPARAMS02.FactorSubcidio

            CONCEPTOS("SUBS").Total = subsidioEmpleo / DIAS_MES * SALARIO_BASE_IMPUESTOS
            CONCEPTOS("SUBN").Total = (((IMPUESTO_ANUAL - limiteInferiorSubsidio) * factorCredito * factorSubsidio) + cuotaFijaSubsidio - subsidioEmpleo) / DIAS_MES * SALARIO_BASE_IMPUESTOS

            'credito
            credito = tablaCredito.CuotaFija
            ' Credit is the CuotaFija of the credit row, prorated like IMP1. Its captures below
            ' ignore Capturado.
            CONCEPTOS("CRED").Total = credito / DIAS_MES * SALARIO_BASE_IMPUESTOS

            If CONCEPTOS("CRED").Cap1 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
            ElseIf CONCEPTOS("CRED").Cap2 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap2
            ElseIf CONCEPTOS("CRED").Cap3 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap3
            End If
            SUMA_ISPT_SUB = CONCEPTOS("IMP1").Total - (CONCEPTOS("SUBS").Total + CONCEPTOS("CRED").Total)


            ' Zero counts as non-positive here, so a zero net writes 0 to both concepts, unlike
            ' d_51_ISPT_ProyectaSUBSMen.
            If SUMA_ISPT_SUB > 0 Then
                CONCEPTOS("51").Total = SUMA_ISPT_SUB
                CONCEPTOS("51A").Total = 0
            Else
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = SUMA_ISPT_SUB
            End If

            If CONCEPTOS("51").Capturado Then
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If
            End If

            ' "51A" captures apply without Capturado and do not clear "51", so both concepts can
            ' end nonzero.
            If CONCEPTOS("51A").Cap1 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
            ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
            ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
            End If


        Catch ex As Exception
            ' The message includes the worker's Clave so the failing worker can be identified.
            MessageBox.Show("d_51_ISPT_SA_ (" & DATOS_TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the amount stored in "51B" for concepts "30" and "21" when their Reglamento is 86.
    ''' Each gravable amount is spread to a 30-day month and added to 30 days of salary. The
    ''' difference between the tax at that base and the tax at salary alone, taken as a rate on the
    ''' monthly share, is applied to the whole gravable amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim imp As New CLS_IMPUESTOS
        Dim imp1 As New CLS_IMPUESTOS
        Dim imp2 As New CLS_IMPUESTOS


        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim IMPUESTO_INVERSO As Double
        Dim PROPORCION As Double
        Dim BASE_IMPOSITIVA As Double
        Dim BONO_EXENTO As Double
        Dim DIAS_MES As Integer
        Dim SUELDO_BASE As Double

        Dim BONO_GRAVABLE As Double
        Dim BONO_EXENTO_GRAVABLE As Double
        Dim ISR_IMPUESTO_MAS_INVERSO_DIFERENCIA As Double


        Dim INVERSO_PRIMAVACACIONAL_EXENTO As Double
        Dim ISR_IMPUESTO_MAS_INVERSO_DIFERENCIA_PRIMAVACACIONAL As Double
        Dim INVERSO_PRIMAVACACIONAL_DIFERENCIA As Double


        Try


            CONCEPTOS = mCONCEPTOS


            DIAS_MES = 30

            SUELDO_BASE = mTRABAJADOR.SueldoDiario * DIAS_MES
            ' imp now holds in ISPT the tax at salary alone, the reference that both imp1 and imp2
            ' are compared against.
            imp.CalculoReglamento113_(SUELDO_BASE)

            If CONCEPTOS("30").Reglamento = 86 Then
                ' A captured "51B" supplies Cap1 directly. Otherwise a captured "51D" supplies its
                ' Cap1 only when its Cap3 is 1; with any other Cap3, BONO_EXENTO stays 0.
                If CONCEPTOS("51B").Capturado Then
                    BONO_EXENTO = CONCEPTOS("51B").Cap1
                Else
                    If CONCEPTOS("51D").Capturado Then
                        If CONCEPTOS("51D").Cap3 = 1 Then
                            BONO_EXENTO = CONCEPTOS("51D").Cap1
                        End If
                    Else
                        BONO_GRAVABLE = CONCEPTOS("30").Total - CONCEPTOS("EX30").Total
                        ' Example: gravable 7300 gives 7300 / 365 × 30 = 600. If the tax rises by
                        ' 120 the proportion is 0.2, and BONO_EXENTO = 7300 × 0.2 = 1460.
                        IMPUESTO_INVERSO = BONO_GRAVABLE / 365 * DIAS_MES
                        BASE_IMPOSITIVA = SUELDO_BASE + IMPUESTO_INVERSO

                        imp1.CalculoReglamento113_(BASE_IMPOSITIVA)

                        ISR_IMPUESTO_MAS_INVERSO_DIFERENCIA = imp1.ISPT - imp.ISPT

                        ' A zero monthly share would divide by zero, so the amount is set to 0
                        ' instead.
                        If IMPUESTO_INVERSO <> 0 Then
                            PROPORCION = ISR_IMPUESTO_MAS_INVERSO_DIFERENCIA / IMPUESTO_INVERSO
                            BONO_EXENTO = BONO_GRAVABLE * PROPORCION
                        Else
                            BONO_EXENTO = 0
                        End If
                    End If

                End If
            Else
                BONO_EXENTO = 0
            End If


            ' Same procedure for concept "21" with its EX21 exclusion, using a separate
            ' CLS_IMPUESTOS instance.
            If CONCEPTOS("21").Reglamento = 86 Then
                BONO_GRAVABLE = CONCEPTOS("21").Total - CONCEPTOS("EX21").Total
                INVERSO_PRIMAVACACIONAL_DIFERENCIA = BONO_GRAVABLE / 365 * DIAS_MES
                INVERSO_PRIMAVACACIONAL_EXENTO = SUELDO_BASE + INVERSO_PRIMAVACACIONAL_DIFERENCIA

                imp2.CalculoReglamento113_(INVERSO_PRIMAVACACIONAL_EXENTO)

                ISR_IMPUESTO_MAS_INVERSO_DIFERENCIA_PRIMAVACACIONAL = imp2.ISPT - imp.ISPT

                If INVERSO_PRIMAVACACIONAL_DIFERENCIA <> 0 Then
                    PROPORCION = ISR_IMPUESTO_MAS_INVERSO_DIFERENCIA_PRIMAVACACIONAL / INVERSO_PRIMAVACACIONAL_DIFERENCIA
                    BONO_EXENTO_GRAVABLE = BONO_GRAVABLE * PROPORCION
                Else
                    BONO_EXENTO_GRAVABLE = 0
                End If
            Else
                BONO_EXENTO_GRAVABLE = 0
            End If
            ' Overwrites "51B" with the sum; d_51B_AJUSTE_ISPT_ can later replace it with captured
            ' values.
            CONCEPTOS("51B").Total = BONO_EXENTO + BONO_EXENTO_GRAVABLE
            ' In periods marked IsEspecial but not IsEspecial2, the regular tax results are
            ' cleared.
            If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                CONCEPTOS("51A").Total = 0
                CONCEPTOS("51").Total = 0
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_IXRALIO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes "51C" as PGR3 taxed at the worker's average rate on a month of salary, unless "51C"
    ''' is captured.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

        Dim BONO_GRAVABLE As Double
        Dim DIAS_MES As Integer
        Dim SUELDO_BASE As Double
        Dim PROPORCION As Double
        Dim IMPUESTO As Double
        Dim CONCEPTO_51C As CLS_CONCEPTO
        Dim imp As New CLS_IMPUESTOS

        Try

            PROPORCION = 0

            CONCEPTO_51C = mCONCEPTOS.Item("51C")

            ' When captured with Cap1–Cap3 all zero, the total is explicitly set to 0 rather than
            ' left as it was.
            If CONCEPTO_51C.Capturado Then
                If CONCEPTO_51C.Cap1 <> 0 Then
                    CONCEPTO_51C.Total = CONCEPTO_51C.Cap1
                ElseIf CONCEPTO_51C.Cap2 <> 0 Then
                    CONCEPTO_51C.Total = CONCEPTO_51C.Cap2
                ElseIf CONCEPTO_51C.Cap3 <> 0 Then
                    CONCEPTO_51C.Total = CONCEPTO_51C.Cap3
                Else
                    CONCEPTO_51C.Total = 0
                End If
            Else


                ' Uses the real length of the month containing FechaInicial, so the base is 28 to
                ' 31 days of salary.
                DIAS_MES = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                SUELDO_BASE = mTRABAJADOR.SueldoDiario * DIAS_MES

                imp.CalculoReglamento113_(SUELDO_BASE)
                ' Average rate: with SueldoDiario 500 in a 31-day month the base is 15500; an ISPT
                ' of 1550 gives 0.10, so a PGR3 of 3000 yields 300.
                PROPORCION = imp.ISPT / SUELDO_BASE

                BONO_GRAVABLE = mCONCEPTOS.Item("PGR3").Total
                IMPUESTO = BONO_GRAVABLE * PROPORCION

                CONCEPTO_51C.Total = IMPUESTO
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Handles the "51D" annual adjustment only when it is captured; otherwise its total is left as
    ''' it is.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            Dim CONCEPTO_51D As CLS_CONCEPTO


            CONCEPTO_51D = mCONCEPTOS.Item("51D")
            ' Cap3 works as a switch. At 0 the Cap1 amount becomes the total. Otherwise the total
            ' is 0.01, and with Cap3 = 1 d_51x_REGLAMENTO_86_ takes Cap1 into "51B" instead.
            If CONCEPTO_51D.Capturado Then
                If CONCEPTO_51D.Cap3 = 0 Then
                    CONCEPTO_51D.Total = CONCEPTO_51D.Cap1
                Else
                    CONCEPTO_51D.Total = 0.01
                End If


            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Applies the first nonzero of Cap1–Cap3 to "51B" without checking Capturado. With all three
    ''' zero, the total written by d_51x_REGLAMENTO_86_ stays.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS


            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51B").Cap1 <> 0 Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap1
            ElseIf CONCEPTOS("51B").Cap2 <> 0 Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap2
            ElseIf CONCEPTOS("51B").Cap3 <> 0 Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Charges "51C" from the worker's outstanding balances unless it is captured, reducing each
    ''' matching balance by its Descuento.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION)

        Dim SALDO As Double
        Dim SALDO_CREDITO As CLS_SALDOS
        Dim CONCEPTO_51C As CLS_CONCEPTO

        Try

            ' Only Cap1 is honoured here; a captured concept with Cap1 zero gets 0 even if Cap2 or
            ' Cap3 is set.
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else

                ' With no balance collection the total is left unchanged.
                If Not mSALDOS Is Nothing Then

                    For Each SALDO_CREDITO In mSALDOS

                        If SALDO_CREDITO.ClaveConcepto = "51C" Then


                            ' Balance left after this period's deduction: Saldo 500 with Descuento
                            ' 200 leaves 300.
                            SALDO = SALDO_CREDITO.Saldo - SALDO_CREDITO.Descuento


                            CONCEPTO_51C = mCONCEPTOS.Item("51C")
                            ' A positive remainder charges the full Descuento (200, leaving Saldo
                            ' 300). Otherwise only what is left is charged: Saldo 150 with
                            ' Descuento 200 charges 150 and leaves Saldo 0. Amounts add to the
                            ' existing total, so several matching balances accumulate, while Saldo
                            ' keeps only the last one's remainder.
                            CONCEPTO_51C.Total = CONCEPTO_51C.Total + IIf(SALDO > 0, SALDO_CREDITO.Descuento, SALDO_CREDITO.Saldo)
                            mCONCEPTOS.Item("51C").Saldo = IIf(SALDO > 0, SALDO, 0)

                        End If
                    Next


                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies the first nonzero of Cap1–Cap3 to "51E" without checking Capturado; with all three
    ''' zero the total is left unchanged.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR As CLS_TRABAJADORc,
                                                  mPERIODO As CLS_PERIODO,
                                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                  mSALDOS As CLS_SALDOS_COLLECTION,
                                                  mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS


            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("51E").Cap1 <> 0 Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap1
            ElseIf CONCEPTOS("51E").Cap2 <> 0 Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap2
            ElseIf CONCEPTOS("51E").Cap3 <> 0 Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap3
            End If


        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try

    End Function
End Class
End Namespace
