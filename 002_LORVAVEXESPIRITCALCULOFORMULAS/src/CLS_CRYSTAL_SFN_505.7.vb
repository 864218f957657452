' Computes the tax-withholding, subsidy, adjustment and fee-tax concepts of one worker's payroll
' for one period by reading and rewriting entries of the concept collection keyed by code (PGR1,
' IMP1, CRED, 51, 51A to 51J and others). Computed amounts come from tax-table rows, the worker's
' daily salary, annual accumulations and balance records, and a captured value (Cap1, then Cap2,
' then Cap3) usually replaces the computed Total. Results are written into the concept entries
' rather than returned, so later methods see earlier totals: for example 51F reads the 51J total,
' and 51G and 51J both read 01A. Each method catches any exception and shows it in a message box
' with its own name, so totals already written before the failure stay as they are.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports MINETRA.MOD_CONEXION


Partial Public Class CLS_CRYSTAL_SFN_505
    Implements I_FORMULARIO


    'Porpuesta ISPT para Vacaciones
    'OK 20091013 11:26
    'OK Agosto 21 2009
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Projects the period's tax and employment subsidy over the periods left in the month: it
        ' projects the month's taxable base, looks up the tax rows, subtracts what was already
        ' withheld this month, spreads the rest over the remaining periods, and splits the net
        ' into withholding (51) or credit (51A).
        Dim Trab As CLS_TRABAJADORc = mTRABAJADOR
        Dim Cons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim Per As CLS_PERIODO = mPERIODO
        Dim Ang As CLS_COLLECTION_CONCEPTOS = mANUALES

        Try

            'Variables ISPT
            Dim LI As Double
            Dim CF As Double
            Dim Excd As Double
            Dim ISPT As Double
            Dim SubE As Double
            Dim MenSubE As Double
            Dim ImpBase As Double
            Dim nPER As Integer

            ' Periods left in the month, counting the current one: with SecuenciasMes 4 and
            ' SecuenciaActual 2 this gives 3; a current sequence past the month's end gives zero
            ' or less and is forced to 1, so the divisions below never use zero.
            nPER = Per.SecuenciasMes - Per.SecuenciaActual + 1
            If nPER <= 0 Then nPER = 1


            'ORDINARIAS
            If Cons("PGR1").Capturado = True Then
                ' A captured PGR1 amount is taken as the whole monthly base as it stands, without
                ' multiplying by the remaining periods or adding the accumulated amount.
                Cons("PGR1").Total = Cons("PGR1").Cap1
                ImpBase = Cons("PGR1").Total
            Else
                ' Projected monthly base: with a period total of 1000, nPER 3 and 2500 already
                ' accumulated this month, ImpBase is 1000 × 3 + 2500 = 5500.
                ImpBase = Cons("PGR1").Total * nPER + Ang("PGR1").AcumuladoMensual
            End If

            ' Tax and subsidy are computed only when the period's PGR1 total is positive;
            ' otherwise IMP1, CRED and SUBS are zeroed so the net below comes out zero.
            If Cons("PGR1").Total > 0 Then


                'CALCULO ISPT
                Dim TablaISR As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ImpBase)
                Dim TablaSub As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ImpBase)
                Dim TablaSubCred As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ImpBase)

                'ISPT Neto 
                If Cons("IMP1").Capturado Then
                    Cons("IMP1").Total = Cons("IMP1").Cap1
                Else
                    LI = TablaISR.LimiteInferior
                    CF = TablaISR.CuotaFija
                    Excd = TablaISR.Excedente / 100
                    ' Marginal tax on the projected base: with ImpBase 5500, lower limit 5000,
                    ' excess rate 10 (0.10 after dividing by 100) and fixed fee 300, ISPT is 500 ×
                    ' 0.10 + 300 = 350.
                    ISPT = ((ImpBase - LI) * Excd) + CF
                    ' Only the part of the monthly tax not yet withheld stays on this period: 350
                    ' minus 200 accumulated leaves 150 before spreading.
                    Cons("IMP1").Total = ISPT - Ang("IMP1").AcumuladoMensual
                End If

                'SUBSIDIO AL EMPLEO 
                If Cons("CRED").Capturado = True Then
                    Cons("CRED").Total = Cons("CRED").Cap1
                Else
                    ' The subsidy is the fixed fee of the row found for ImpBase, less the subsidy
                    ' already granted this month.
                    SubE = TablaSubCred.CuotaFija
                    Cons("CRED").Total = SubE - Ang("CRED").AcumuladoMensual
                End If


                ' Both amounts, captured ones included, are divided over the remaining periods:
                ' 150 over nPER 3 leaves 50 for this period.
                Cons("IMP1").Total = Cons("IMP1").Total / nPER
                Cons("CRED").Total = Cons("CRED").Total / nPER
            Else
                Cons("IMP1").Total = 0
                Cons("CRED").Total = 0
                Cons("SUBS").Total = 0
            End If

            ' Net result: positive means tax to withhold, negative means subsidy owed to the
            ' worker.
            MenSubE = Cons("IMP1").Total - Cons("CRED").Total

            ' When the net is exactly zero neither branch runs, so 51 and 51A keep whatever totals
            ' they held before this call.
            If MenSubE > 0 Then
                Cons("51").Total = MenSubE
                Cons("51A").Total = 0
            ElseIf MenSubE < 0 Then
                Cons("51").Total = 0
                Cons("51A").Total = MenSubE
            End If

            ' A captured 51 takes the first non-zero of Cap1, Cap2 and Cap3 (the computed total
            ' stays if all are zero) and clears 51A so both are never set together.
            If Cons("51").Capturado Then
                If Cons("51").Cap1 <> 0 Then
                    Cons("51").Total = Cons("51").Cap1
                ElseIf Cons("51").Cap2 <> 0 Then
                    Cons("51").Total = Cons("51").Cap2
                ElseIf Cons("51").Cap3 <> 0 Then
                    Cons("51").Total = Cons("51").Cap3
                End If
                Cons("51A").Total = 0
            End If


            ' Checked after 51, so when both are captured the 51A value wins and 51 ends at zero.
            If Cons("51A").Capturado Then
                If Cons("51A").Cap1 <> 0 Then
                    Cons("51A").Total = Cons("51A").Cap1
                ElseIf Cons("51A").Cap2 <> 0 Then
                    Cons("51A").Total = Cons("51A").Cap2
                ElseIf Cons("51A").Cap3 <> 0 Then
                    Cons("51A").Total = Cons("51A").Cap3
                End If
                Cons("51").Total = 0
            End If

        Catch ex As Exception
            ' The worker's key is included so the failing record can be identified from the
            ' message.
            MessageBox.Show("d_51_ISPT_Proyecta (" & Trab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    'Reglamento Subsidio agravado al empleo
    'OK Octuvre 20 2009
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        ' All arguments, including Operacion, are passed on unchanged; this method adds only the
        ' error message.
        Try

            Call CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function


    'Oporpuesta Impuesto Vacaciones
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        ' Computes the period's tax, subsidy and employment credit by turning the period's taxable
        ' pay into a monthly-equivalent base (daily pay times the constant divisor), applying the
        ' table rows, and scaling each result back to the period's days before netting into 51 or
        ' 51A.
        Dim Trab As CLS_TRABAJADORc = mTRABAJADOR
        Dim Cons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim Per As CLS_PERIODO = mPERIODO
        Dim dt As DataTable


        Try

            'Variables ISPT
            Dim LI As Double
            Dim CF As Double
            Dim Excd As Double
            Dim ISPT As Double
            Dim LISub As Double
            Dim CFSub As Double
            Dim ExcdSub As Double
            Dim ISPTSub As Double
            Dim SubE As Double
            Dim MenSubE As Double
            Dim ImpBase As Double
            Dim BaseDescISPT As Double

            Dim DNOM As Double
            Dim DPAG As Double
            Dim DPEND As Double

            BaseDescISPT = gPARAMS02.DiasProyecta
            BaseDescISPT = 30.4166

            ' Days used for scaling are payroll days plus pending days; a zero sum makes the
            ' Double divisions below give Infinity or NaN rather than raising an error.
            DNOM = Cons("DNOM").Total + Cons("DPEND").Total

            ' Example: PGR1 3000 over 15 days is 200 a day, times 30.4166 gives a base of 6083.32.
            ImpBase = Cons("PGR1").Total / DNOM * BaseDescISPT

            ' The first non-zero captured amount replaces PGR1 and the base is recomputed from it,
            ' whether or not the concept is flagged as captured.
            If Cons("PGR1").Cap1 <> 0 Then
                Cons("PGR1").Total = Cons("PGR1").Cap1
                ImpBase = Cons("PGR1").Total / DNOM * BaseDescISPT
            ElseIf Cons("PGR1").Cap2 <> 0 Then
                Cons("PGR1").Total = Cons("PGR1").Cap2
                ImpBase = Cons("PGR1").Total / DNOM * BaseDescISPT
            ElseIf Cons("PGR1").Cap3 <> 0 Then
                Cons("PGR1").Total = Cons("PGR1").Cap3
                ImpBase = Cons("PGR1").Total / DNOM * BaseDescISPT
            End If


            'CALCULO ISPT
            Dim TablaISR As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ImpBase)
            Dim TablaSub As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ImpBase)
            Dim TablaSubCred As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ImpBase)

            'ISPT Neto 
            LI = TablaISR.LimiteInferior
            CF = TablaISR.CuotaFija
            Excd = TablaISR.Excedente / 100
            ISPT = ((ImpBase - LI) * Excd) + CF
            ' The monthly-equivalent tax is brought back to the period: divided by the divisor to
            ' get a daily amount, then multiplied by DNOM days.
            Cons("IMP1").Total = ISPT / BaseDescISPT * DNOM

            ' Only a captured IMP1 is overridden, and only by a non-zero capture slot; with all
            ' slots zero the computed total stays.
            If Cons("IMP1").Capturado Then
                If Cons("IMP1").Cap1 <> 0 Then
                    Cons("IMP1").Total = Cons("IMP1").Cap1
                ElseIf Cons("IMP1").Cap2 <> 0 Then
                    Cons("IMP1").Total = Cons("IMP1").Cap2
                ElseIf Cons("IMP1").Cap3 <> 0 Then
                    Cons("IMP1").Total = Cons("IMP1").Cap3
                End If
            End If

            'ISPT Subsidio
            LISub = TablaSub.LimiteInferior
            CFSub = TablaSub.CuotaFija
            ExcdSub = TablaSub.Excedente / 100
            ' The subsidy portion applies the subsidy row's rate on top of the tax rate to the
            ' excess, adds its fixed fee, and scales the result by the configured subsidy factor.
            ISPTSub = (((ImpBase - LISub) * Excd * ExcdSub) + CFSub) * gPARAMS02.FactorSubcidio


            Cons("SUBS").Total = ISPTSub / BaseDescISPT * DNOM

            ' SUBN receives the part of the same amount that the factor removed, so SUBS plus SUBN
            ' equals the unfactored amount scaled to the period.
            Cons("SUBN").Total = (((ImpBase - LISub) * Excd * ExcdSub) + CFSub - ISPTSub) / BaseDescISPT * DNOM

            'SUBSIDIO AL EMPLEO 
            SubE = TablaSubCred.CuotaFija

            ' The employment credit is the credit row's fixed fee, scaled to the period's days in
            ' the same way as the tax.
            Cons("CRED").Total = SubE / BaseDescISPT * DNOM

            ' Any non-zero capture slot overrides the computed credit, without checking the
            ' captured flag.
            If Cons("CRED").Cap1 <> 0 Then
                Cons("CRED").Total = Cons("CRED").Cap1
            ElseIf Cons("CRED").Cap2 <> 0 Then
                Cons("CRED").Total = Cons("CRED").Cap2
            ElseIf Cons("CRED").Cap3 <> 0 Then
                Cons("CRED").Total = Cons("CRED").Cap3
            End If

            ' Net is tax minus both subsidy and credit; a negative value means the worker is owed
            ' the difference.
            MenSubE = Cons("IMP1").Total - (Cons("SUBS").Total + Cons("CRED").Total)

            ' A net of exactly zero takes the else branch, leaving 51 at zero and 51A at zero.
            If MenSubE > 0 Then
                Cons("51").Total = MenSubE
                Cons("51A").Total = 0
            Else
                Cons("51").Total = 0
                Cons("51A").Total = MenSubE
            End If

            ' Unlike the projection method, a captured 51 here does not clear 51A.
            If Cons("51").Capturado Then
                If Cons("51").Cap1 <> 0 Then
                    Cons("51").Total = Cons("51").Cap1
                ElseIf Cons("51").Cap2 <> 0 Then
                    Cons("51").Total = Cons("51").Cap2
                ElseIf Cons("51").Cap3 <> 0 Then
                    Cons("51").Total = Cons("51").Cap3
                End If
            End If


            ' Any non-zero 51A slot overrides the computed total even when the concept is not
            ' flagged as captured, and 51 is left as it was.
            If Cons("51A").Cap1 <> 0 Then
                Cons("51A").Total = Cons("51A").Cap1
            ElseIf Cons("51A").Cap2 <> 0 Then
                Cons("51A").Total = Cons("51A").Cap2
            ElseIf Cons("51A").Cap3 <> 0 Then
                Cons("51A").Total = Cons("51A").Cap3
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & Trab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        ' Computes the tax on concepts 30, 21 and 29 under regulation 86 by finding the tax rate
        ' that each extra amount adds on top of a thirty-day salary and applying that rate to the
        ' whole amount; the three results are summed into 51B, and certain special periods clear
        ' the ordinary tax concepts.
        Dim Cons As CLS_COLLECTION_CONCEPTOS
        Dim DiasIsr As Integer
        Dim SUELDO_DSC_ISPT As Double
        Dim ISPT_SUELDO_DIARIO As Double
        Dim EX_PROPORCION_86 As Double
        Dim DIF_ISPT As Double
        Dim IMPUESTO_X_UNIDAD As Double
        Dim ISPT_APLICADO_86 As Double
        Dim ISPT_AJUSTE As Double
        Dim ISPT_NETO_86 As Double
        Dim OBJETO_LIQUIDACION As New CLS_IMPUESTOS
        Dim OBJETO_DESPUES_LIQUIDACION As New CLS_IMPUESTOS
        Dim OBJETO_DESPUES_PRIMAVACA As New CLS_IMPUESTOS

        Try

            Cons = mCONCEPTOS

            Dim EX21_PROPORCION As Double
            Dim EX29_PROPORCION As Double
            Dim DIASISPT As Double

            ISPT_AJUSTE = 0
            ISPT_APLICADO_86 = 0
            ISPT_NETO_86 = 0

            DiasIsr = 30

            ' Reference monthly salary: daily salary times 30 days; its tax, computed next, is the
            ' baseline for every difference below.
            SUELDO_DSC_ISPT = mTRABAJADOR.SueldoDiario * DiasIsr

            OBJETO_LIQUIDACION.CalculoReglamento113SinSubsEmp_(SUELDO_DSC_ISPT)

            ' The settlement part applies only when concept 30 is marked with regulation 86;
            ' otherwise it adds nothing.
            If Cons("30").Reglamento = 86 Then
                ' DIFERENCIA LIQUIDACION
                '-----------------------
                If Cons("51B").Capturado Then

                    ' A captured 51B takes Cap1 directly and skips the proportional calculation
                    ' for concept 30.
                    ISPT_APLICADO_86 = Cons("51B").Cap1

                Else

                    'PROPORCION EXENTO Y DIAS ISPT
                    '-----------------------------
                    EX_PROPORCION_86 = Cons("30").Total - Cons("EX30").Total
                    ' Worked example: a taxable amount of 7300 (total minus exempt) gives 7300 /
                    ' 365 × 30 = 600, which is added to a 6000 reference salary to give 6600.
                    DIASISPT = EX_PROPORCION_86 / 365 * DiasIsr

                    ISPT_SUELDO_DIARIO = SUELDO_DSC_ISPT + DIASISPT
                    OBJETO_DESPUES_LIQUIDACION.CalculoReglamento113SinSubsEmp_(ISPT_SUELDO_DIARIO)

                    DIF_ISPT = OBJETO_DESPUES_LIQUIDACION.ISPT - OBJETO_LIQUIDACION.ISPT

                    If DIASISPT <> 0 Then

                        ' If tax on 6000 is 500 and on 6600 is 590, the difference 90 over 600
                        ' gives a rate of 0.15, and 7300 × 0.15 = 1095 is applied; a zero
                        ' proportion skips the division and applies nothing.
                        IMPUESTO_X_UNIDAD = DIF_ISPT / DIASISPT
                        ISPT_APLICADO_86 = EX_PROPORCION_86 * IMPUESTO_X_UNIDAD

                    Else

                        ISPT_APLICADO_86 = 0

                    End If

                    ' When either annual-adjustment concept (890Z or 590Z) is captured and either
                    ' has a non-zero Cap1, the settlement tax is dropped; both sides of each Or
                    ' are evaluated.
                    If (Cons("890Z").Capturado = True Or Cons("590Z").Capturado = True) And (Cons("890Z").Cap1 <> 0 Or Cons("590Z").Cap1 <> 0) Then
                        ISPT_APLICADO_86 = 0
                    End If

                End If

            Else

                ISPT_APLICADO_86 = 0

            End If
            '-------------------------------------------------------------------------------
            ' PRIMA VACACIONAL                         
            '-------------------------------------------------------------------------------
            If Cons("21").Reglamento = 86 Then
                'PROPORCION EXENTO Y DIAS ISPT
                EX21_PROPORCION = Cons("21").Total - Cons("EX21").Total
                ' Vacation premium follows the same method as the settlement, using concept 21
                ' total less its exempt part EX21.
                DIASISPT = EX21_PROPORCION / 365 * DiasIsr

                'ISPT SUELDO ACTUAL
                ISPT_SUELDO_DIARIO = SUELDO_DSC_ISPT + DIASISPT
                OBJETO_DESPUES_PRIMAVACA.CalculoReglamento113SinSubsEmp_(ISPT_SUELDO_DIARIO)

                DIF_ISPT = OBJETO_DESPUES_PRIMAVACA.ISPT - OBJETO_LIQUIDACION.ISPT

                If DIASISPT <> 0 Then

                    IMPUESTO_X_UNIDAD = DIF_ISPT / DIASISPT
                    ISPT_NETO_86 = EX21_PROPORCION * IMPUESTO_X_UNIDAD

                Else

                    ISPT_NETO_86 = 0

                End If


            Else

                ISPT_NETO_86 = 0

            End If

            'SUELDO DIFERENCIA
            '-------------------------------------------------------------------------------
            If Cons("29").Reglamento = 86 Then
                ' For concept 29 the whole total is taxed, with no exempt part subtracted.
                EX29_PROPORCION = Cons("29").Total
                DIASISPT = EX29_PROPORCION / 365 * DiasIsr

                ISPT_SUELDO_DIARIO = SUELDO_DSC_ISPT + DIASISPT
                ' The tax object used for the vacation premium is recalculated here, so its
                ' earlier ISPT is replaced; the premium result was already stored in ISPT_NETO_86.
                OBJETO_DESPUES_PRIMAVACA.CalculoReglamento113SinSubsEmp_(ISPT_SUELDO_DIARIO)

                DIF_ISPT = OBJETO_DESPUES_PRIMAVACA.ISPT - OBJETO_LIQUIDACION.ISPT

                If DIASISPT <> 0 Then

                    IMPUESTO_X_UNIDAD = DIF_ISPT / DIASISPT
                    ISPT_AJUSTE = EX29_PROPORCION * IMPUESTO_X_UNIDAD

                Else

                    ISPT_AJUSTE = 0

                End If

            Else

                ISPT_AJUSTE = 0

            End If

            '------------------------
            ' ISPT REGLAMENT 
            If Cons("51B").Capturado Then
                ' A captured 51B keeps Cap1 as the final total, regardless of the amounts computed
                ' above.
                Cons("51B").Total = Cons("51B").Cap1
            Else
                ' Sum of the three regulation-86 amounts, floored at zero so a negative difference
                ' never reduces withholding.
                Cons("51B").Total = ISPT_APLICADO_86 + ISPT_NETO_86 + ISPT_AJUSTE
                If Cons("51B").Total < 0 Then
                    Cons("51B").Total = 0
                End If
            End If

            '-------------------------------------------------------------------------------
            If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then

                ' In a period that is special but not special-2, the ordinary tax, credit and
                ' their net concepts are zeroed, leaving only the regulation amount in 51B.
                Cons("51A").Total = 0
                Cons("51").Total = 0

                Cons("IMP1").Total = 0
                Cons("CRED").Total = 0

            End If
            '-------------------------------------------------------------------------------
            ' FIN INGRESA VALORES 
            '-------------------------------------------------------------------------------

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_SFN_505DRANORO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' Computes 51C as PGR3 times the average tax rate of a month's salary, the month taken
        ' from the period's start date; a captured 51C uses its first non-zero slot, or zero when
        ' none is set.
        Try


            Dim DIASMES As Integer
            Dim SUELDO_MENSUAL As Double
            Dim SUELDO_ISPT_DIARIO As Double = 0
            Dim TOTAL As Double
            Dim PGR3 As Double
            Dim OBJETO_VACACIONES_89_94 As New CLS_IMPUESTOS

            With mCONCEPTOS("51C")

                If .Capturado Then

                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    ' Days of the calendar month containing the period's start: a start in a
                    ' 31-day month makes the monthly salary 31 daily salaries.
                    DIASMES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    SUELDO_MENSUAL = mTRABAJADOR.SueldoDiario * DIASMES

                    OBJETO_VACACIONES_89_94.CalculoReglamento113SinSubsEmp_(SUELDO_MENSUAL)

                    ' Average rate: with a daily salary of 300 over 31 days (9300) and tax of 930,
                    ' the rate is 0.10, so a PGR3 of 2000 gives 200; a zero salary gives 0/0, a
                    ' NaN that fails the negative test and becomes the total.
                    SUELDO_ISPT_DIARIO = OBJETO_VACACIONES_89_94.ISPT / SUELDO_MENSUAL
                    PGR3 = mCONCEPTOS("PGR3").Total
                    TOTAL = PGR3 * SUELDO_ISPT_DIARIO

                    ' A negative result is moved, as a positive amount, into concept 800 and 51C
                    ' is zeroed.
                    If TOTAL < 0 Then
                        mCONCEPTOS("800").Total = TOTAL * -1
                        .Total = 0
                    Else
                        .Total = TOTAL
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    '-------------------------------------------------------------------------------
    '51D  AJUSTE ANUAL I.S.P.T.
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Turns a captured 51D annual-adjustment amount into concept 890Z when negative (stored
        ' positive) or 590Z when positive, then empties 51D.
        Try
            'AJUSTE ISPT
            With mCONCEPTOS("51D")
                'AJUSTE ISPT FAVOR A FAVOR EMPRESA: CONCEPTO 890Z NEGATIVO
                'PAGO ISPT EN CERO Y MENOR AJUSTE POR PAGAR
                If .Capturado Then
                    If .Cap1 <> 0 Then              '_VALOR^ CAPTURADO                       
                        If .Cap1 < 0 Then
                            mCONCEPTOS("890Z").Total = .Cap1 * -1
                        ElseIf .Cap1 > 0 Then           '_VALOR^ CONCEPTOS TOTAL AGREGA PAGO
                            mCONCEPTOS("590Z").Total = .Cap1
                        End If
                    End If              '_VALOR
                    ' The capture is cleared, including the captured flag, so a later call in the
                    ' same run finds 51D uncaptured and changes nothing; this happens even when
                    ' Cap1 was zero.
                    mCONCEPTOS("51D").Cap1 = 0
                    mCONCEPTOS("51D").Cap2 = 0
                    mCONCEPTOS("51D").Cap3 = 0
                    mCONCEPTOS("51D").Total = 0
                    mCONCEPTOS("51D").Exento = 0
                    mCONCEPTOS("51D").Capturado = False
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    '------------------
    '51 AJUSTE ISPT
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'AJUSTE ISPT
        Try

            ' Copies the first non-zero capture slot of 51B into its total regardless of the
            ' captured flag; with all slots zero the total is left unchanged.
            With mCONCEPTOS
                'AJUSTE ISPT 
                '_VALOR^ CONCEPTOS TOTAL AGREGA PAGO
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

    'DESCUENTOS SUPERIORES AL SALDO CREDITO AL SALARIO –INFONAVIT
    '51C AJUSTE CREDITO VIVIENDA - INFONAVIT 
    'POLIZA
    'INF-060  60
    'INF-061    N/A PAGO TOTAL
    'KAR-020  N/A PAGO TOTAL
    ' =SALDO-ABDO - PAGO TOTAL
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Computes the housing-credit deduction 51C from balance records: each record's scheduled
        ' discount is taken while the balance covers it, otherwise only the remaining balance is
        ' taken.
        Dim SALDO As Double
        Dim SALDO_INFO As CLS_SALDOS
        Try

            If mCONCEPTOS("51C").Capturado Then

                ' For a captured 51C only Cap1 counts; Cap2 and Cap3 are ignored and a zero Cap1
                ' gives a zero total.
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else

                ' With no balance collection the total is left as it was.
                If mSALDOS IsNot Nothing Then
                    For Each SALDO_INFO In mSALDOS

                        If (SALDO_INFO.ClaveConcepto = "51C") Then
                            ' Example: balance 500 and discount 200 leave 300, so 200 is added and
                            ' the balance becomes 300; balance 150 and discount 200 leave −50, so
                            ' only 150 is added and the balance becomes 0.
                            SALDO = SALDO_INFO.Saldo - SALDO_INFO.Descuento
                            ' Amounts are added to the existing total, so several 51C records
                            ' accumulate, while Saldo reflects only the last matching record; IIf
                            ' evaluates both branches before choosing.
                            mCONCEPTOS("51C").Total += IIf(SALDO > 0, SALDO_INFO.Descuento, SALDO_INFO.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(SALDO > 0, SALDO, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function


    ' Funcion : d_51E_ComplementoSubsidioEmpleo
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Copies the first non-zero capture slot of 51E into its total without checking the
        ' captured flag; all-zero slots leave the total untouched.
        Try

            'COMPLEMENTO SUBSIDIO AL EMPLEO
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

    '51B .:ISR RLISR Art. 142 ·
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured 51B takes Cap1 only; exempt and taxable parts are zeroed in every case so the
        ' concept adds nothing to either base.
        Try
            With mCONCEPTOS
                If .Item("51B").Capturado Then

                    .Item("51B").Total = .Item("51B").Cap1

                End If

                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function
    '51C .:ISR INDEMNIZACIÓN ·
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same pattern for 51C: Cap1 when captured, and exempt and taxable parts always zeroed.
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado Then

                    .Item("51C").Total = .Item("51C").Cap1

                End If
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function
    '51D .:ISR AJUSTE ANUAL ·
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same pattern for 51D.
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado Then

                    .Item("51D").Total = .Item("51D").Cap1

                End If
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    '51E .:AJUSTE MES ANT. SUBS. EMPLEO ·
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same pattern for 51E.
        Try
            With mCONCEPTOS
                If .Item("51E").Capturado Then

                    .Item("51E").Total = .Item("51E").Cap1

                End If
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    '51G .:ISR HONORARIOS ·
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim Trab As CLS_TRABAJADORc
        Dim Cons As CLS_COLLECTION_CONCEPTOS
        Dim Per As CLS_PERIODO
        Dim Ang As CLS_COLLECTION_CONCEPTOS
        Dim dt As DataTable


        Dim NominaActual As Double
        Dim NominaCalculo As Double

        Dim ISPT_DIF As Double
        Dim ISPT_AcumuladoAnual As Double
        Dim SubE As Double
        Dim MenSubE As Double

        Dim d_Subsidio As Double
        Dim ImpBase As Double
        Dim CF As Double
        Dim k_Subsidio As Double

        Dim LI As Double

        Dim TablaISR As CLS_TABLAS_IMPUESTOS
        Dim TablaSub As CLS_TABLAS_IMPUESTOS
        Dim TablaSubCred As CLS_TABLAS_IMPUESTOS

        Dim HonBruto As Double
        Dim ISPT_AHON As Double

        Try

            Trab = mTRABAJADOR
            Cons = mCONCEPTOS
            Per = mPERIODO
            Ang = mANUALES

            ' Fee tax is a tenth of the 01A total, with no capture override: 10000 in fees gives
            ' 1000.
            HonBruto = Cons("01A").Total
            ISPT_AHON = HonBruto * 0.1
            Cons("51G").Total = ISPT_AHON

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try

    End Function
    '51H .:ISR RETENIDO HON. ASIMILABLES A SAL. ·
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same capture-and-zero pattern for 51H.
        Try
            With mCONCEPTOS
                If .Item("51H").Capturado Then

                    .Item("51H").Total = .Item("51H").Cap1

                End If
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function
    '51I .:AJUSTE MENSUAL SUBSIDIO E. ·
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same capture-and-zero pattern for 51I.
        Try
            With mCONCEPTOS
                If .Item("51I").Capturado Then

                    .Item("51I").Total = .Item("51I").Cap1

                End If
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    '51J .:IVA CAUSADO HONORARIOS ·
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then

                    .Item("51J").Total = .Item("51J").Cap1

                Else

                    ' Without a capture, 51J is 0.16 of the 01A total with its sign reversed:
                    ' 10000 gives −1600.
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function


    '51F .:IVA RETENIDO ·
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then

                    .Item("51F").Total = .Item("51F").Cap1

                Else

                    ' Two thirds of 51J with its sign reversed: −1600 gives 1066.67, so 51J must
                    ' be computed before this method runs.
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
                End If
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

End Class
