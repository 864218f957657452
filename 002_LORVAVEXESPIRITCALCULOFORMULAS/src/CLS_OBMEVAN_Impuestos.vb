' Computes the tax-related concept totals of one worker for one payroll period by reading and
' rewriting entries of a concept collection keyed by codes such as "PGR1", "IMP1", "CRED", "51",
' "51A" and "51B", with a second collection supplying amounts already accumulated in the month.
' Bracket routines fetch a row with lower limit, fixed fee and percentage from
' CLS_TABLAS_IMPUESTOS for a monthly or projected taxable amount and apply (amount − limit) ×
' percent + fee, then prorate or subtract what was already withheld. The regulation-86 routines
' instead run CLS_IMPUESTOS on the salary with and without a monthly share of an extra payment and
' use the ISPT difference as an effective rate. The routines share state only through the
' collections, so one that reads PGR1 sees the 56B amount only if p_56B_RembolsoInfonavit ran
' first. Captured values (Capturado plus Cap1..Cap3) override the computed totals, and every
' routine reports exceptions in a message box instead of raising them.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms
Imports System.Math
Imports LORVAVEX.PROCNASA.QUERYS

Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO

#Region " IMPUESTOS "

    'Reembolso Art190 OBLIGADOS AL RETIRO (Aplica ISR)
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        ' Performs no calculation of its own: takes a captured amount as the 56B total, adds it
        ' into the PGR1 taxable base and marks all of it as taxable.
        Try
            With mCONCEPTOS
                ' The first nonzero of Cap1, Cap2 and Cap3 wins; when all three are zero, Total
                ' keeps its previous value and that value is still added to PGR1. Example: Cap1 0,
                ' Cap2 1200 gives Total 1200.
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If
                ' The += accumulates, so running this routine twice for the same period adds the
                ' 56B amount to PGR1 twice.
                .Item("PGR1").Total += .Item("56B").Total

                ' Exento forced to zero makes Gravado equal to the full Total.
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With
        Catch ex As Exception
            ' Any exception is only shown to the user; the function returns nothing and totals
            ' written before the failure stay as they are.
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                Dim mCS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' Only Cap1 is used when captured; Cap2 and Cap3 are ignored. When not captured,
                ' Total is left untouched, so an amount placed there by d_51D_AjusteAnualIspt
                ' survives.
                If mCS.Item("890Z").Capturado Then
                    mCS.Item("890Z").Total = mCS.Item("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                Dim mCS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' Same rule as for 890Z: a captured Cap1 replaces the total, otherwise any total
                ' already written, such as by d_51D_AjusteAnualIspt, is kept.
                If mCS.Item("590Z").Capturado Then
                    mCS.Item("590Z").Total = mCS.Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    'PTU REGLAMENTO 86
    'PTU (08A) se calcula con base en lo pagado en un año
    'Prima Vacacional (31 y 31A)
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCS As CLS_COLLECTION_CONCEPTOS
            Dim SalarioMensual, Aguinaldo, Pvac, PDom, ptu, IAPTU As Double
            Dim PtuPVAC As Double
            Dim PtuPDom As Double
            Dim imp_anterior As Double
            Dim dias_mes As Integer
            Dim Anterior86 As New CLS_IMPUESTOS
            Dim Actual86 As New CLS_IMPUESTOS
            Dim Buscar86 As New CLS_IMPUESTOS


            mCS = mCONCEPTOS

            dias_mes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' Monthly salary always uses 30 days, regardless of the real length of the month.
            SalarioMensual = mTRABAJADOR.SueldoDiario * 30

            PtuPVAC = 0
            PtuPDom = 0

            ' Baseline ISPT on the salary alone; each item below compares a second ISPT on salary
            ' plus its monthly share against this one to find the tax caused by the item.
            Anterior86.CalculoReglamento113SinSubsEmp_(SalarioMensual)

            ' A captured 51B short-circuits the whole routine, so no item is computed and the
            ' negative clamp at the end does not run.
            If mCS.Item("51B").Capturado = True Then
                mCS.Item("51B").Total = mCS.Item("51B").Cap1
                Exit Function
            End If

            'PTU se calcula con base en lo pagado en un año
            If mCS.Item("08A").Reglamento = 86 Then
                ptu = mCS.Item("08A").Total

                ' Monthly share of an annual amount: ptu / 365 × 30.4. Example: 3650 gives 304.
                IAPTU = ptu / 365 * 30.4
                imp_anterior = SalarioMensual + IAPTU
                Actual86.CalculoReglamento113SinSubsEmp_(imp_anterior)
                Dim imp_Cancelado As Double
                ' Extra tax that the monthly share adds over the salary-only baseline.
                imp_Cancelado = Actual86.ISPT - Anterior86.ISPT

                Dim Tasa As Double
                If IAPTU <> 0 Then
                    ' Tasa is the effective rate on the increment, applied to the whole amount.
                    ' Example: if 304 more raises ISPT by 45.6, Tasa is 0.15 and 3650 gives 547.5.
                    Tasa = imp_Cancelado / IAPTU
                    PtuPDom = ptu * Tasa
                Else
                    ' A zero amount yields a zero share; this branch avoids dividing by zero.
                    PtuPDom = 0
                End If
            Else
                PtuPDom = 0
            End If

            If mCS.Item("31").Reglamento = 86 Then
                ' Concept 31 is taken net of its exempt part EX31, and only when its Reglamento is
                ' 86.
                Pvac = mCS.Item("31").Total - mCS.Item("EX31").Total
                IAPTU = Pvac / 365 * 30.4
                imp_anterior = SalarioMensual + IAPTU
                ' Actual86 is reused for each item; its ISPT is read right after each call, so
                ' only the latest amount counts.
                Actual86.CalculoReglamento113SinSubsEmp_(imp_anterior)
                Dim imp_Cancelado As Double
                imp_Cancelado = Actual86.ISPT - Anterior86.ISPT

                Dim Tasa As Double
                If IAPTU <> 0 Then
                    Tasa = imp_Cancelado / IAPTU
                    ' += lets the results of 31 and 31A add up in PtuPVAC.
                    PtuPVAC += Pvac * Tasa
                Else
                    PtuPVAC += 0
                End If
            Else
                PtuPVAC += 0
            End If

            If mCS.Item("31A").Reglamento = 86 Then
                ' Unlike 31, concept 31A is used gross, with no exempt part subtracted.
                Pvac = mCS.Item("31A").Total
                IAPTU = Pvac / 365 * 30.4
                imp_anterior = SalarioMensual + IAPTU
                Actual86.CalculoReglamento113SinSubsEmp_(imp_anterior)
                Dim imp_Cancelado As Double
                imp_Cancelado = Actual86.ISPT - Anterior86.ISPT

                Dim Tasa As Double
                If IAPTU <> 0 Then
                    Tasa = imp_Cancelado / IAPTU
                    PtuPVAC += Pvac * Tasa
                Else
                    PtuPVAC += 0
                End If
            Else
                PtuPVAC += 0
            End If

            ' 51B receives the sum of the 08A result and the 31/31A results.
            mCS.Item("51B").Total = PtuPVAC + PtuPDom

            ' A negative difference in ISPT never produces a negative 51B; it is clamped to zero.
            If mCS.Item("51B").Total < 0 Then
                mCS.Item("51B").Total = 0
            End If

        Catch e As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & e.Message)
        End Try
    End Function

    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Delegates the whole calculation to CalculaISRNominaSegunTabla; being Overridable, a
            ' derived class can replace it.
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    'Reglamento 113 ISPT Calculo Gravado sin Segunda Fórmula
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR

                ' Projects the period's taxable base to a monthly amount, taxes it by bracket,
                ' prorates tax and credit back to the period's days and splits the net into 51
                ' (positive) or 51A (negative), with a month-end settlement against accumulated
                ' values.
                Dim mCS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim mACMS As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim Linf, Cfija, Exced, Resultado, Proyectado, A, Tasa, B, C, imp_mensual As Double
                Dim S, S1 As DataTable
                Dim imp_total As Double
                Dim SQL As String
                Dim subsidio As Double
                Dim Aplicado As Double
                ' Days used to scale a partial-month base up to a full month and the monthly tax
                ' back down, taken from the global parameters.
                Dim vDiasProyecta As Double = gPARAMS02.DiasProyecta
                Dim credito As Double
                Dim VACAC As Double
                Dim MOV As Double
                Dim DiasActualesSinVac As Double
                Dim DiasAcumuladosSinVac As Double
                Dim DiasActualesConVac As Double
                Dim DiasAcumuladosConVac As Double
                Dim LimInf As Double
                Dim Resul As Double

                'Obtenemos los dias
                DiasActualesSinVac = 0
                DiasAcumuladosSinVac = 0
                DiasActualesConVac = 0
                DiasAcumuladosConVac = 0

                ' Payable days of the current period: the sum of the day concepts minus DAUS.
                DiasActualesSinVac = mCS.Item("DVIG").Total + mCS.Item("SEPD").Total + _
                                     mCS.Item("DPEND").Total + mCS.Item("DVAC").Total + _
                                     mCS.Item("DIASC").Total + mCS.Item("DVAA").Total + _
                                     mCS.Item("SEPVA").Total
                DiasActualesSinVac = DiasActualesSinVac - mCS.Item("DAUS").Total

                ' Same day count taken from the amounts accumulated earlier in the month.
                DiasAcumuladosSinVac = mACMS.Item("DVIG").AcumuladoMensual + mACMS.Item("SEPD").AcumuladoMensual + _
                                       mACMS.Item("DPEND").AcumuladoMensual + mACMS.Item("DVAC").AcumuladoMensual + _
                                       mACMS.Item("DIASC").AcumuladoMensual + mACMS.Item("DVAA").AcumuladoMensual + _
                                       mACMS.Item("SEPVA").AcumuladoMensual
                DiasAcumuladosSinVac = DiasAcumuladosSinVac - mACMS.Item("DAUS").AcumuladoMensual

                DiasActualesConVac = DiasActualesSinVac
                DiasAcumuladosConVac = DiasAcumuladosSinVac

                Dim Dias As Double
                ' Dias covers the current period plus earlier periods of the month and is the
                ' divisor for the projection.
                Dias = DiasActualesConVac + DiasAcumuladosConVac

                ' LimInf first serves only as a gate on the current PGR1 total; it is later reused
                ' for the bracket's lower limit.
                LimInf = mCS.Item("PGR1").Total

                If LimInf > 0 Then

                    ' At month end the projection is the real month total (accumulated plus
                    ' current PGR1 and PSGR); otherwise it is scaled up. Example: 6000 accumulated
                    ' + 4000 current over 20 days with DiasProyecta 30.4 gives 10000 / 20 × 30.4 =
                    ' 15200. With no current days it is 0.
                    If mPER.IsMesFin Then
                        Proyectado = IIf(DiasActualesSinVac > 0, (mACMS.Item("PGR1").AcumuladoMensual + mCS.Item("PGR1").Total + mACMS.Item("PSGR").AcumuladoMensual + mCS.Item("PSGR").Total), 0)
                    Else
                        Proyectado = IIf(DiasActualesSinVac > 0, ((mACMS.Item("PGR1").AcumuladoMensual + mCS.Item("PGR1").Total + mACMS.Item("PSGR").AcumuladoMensual + mCS.Item("PSGR").Total) / Dias * vDiasProyecta), 0)
                    End If

                    ' A captured PGR1 (first nonzero Cap) replaces both the total and the
                    ' projection, so it is taxed as a monthly amount with no scaling.
                    If mCS.Item("PGR1").Cap1 <> 0 Then
                        mCS.Item("PGR1").Total = mCS.Item("PGR1").Cap1
                        Proyectado = mCS.Item("PGR1").Total
                    ElseIf mCS.Item("PGR1").Cap2 <> 0 Then
                        mCS.Item("PGR1").Total = mCS.Item("PGR1").Cap2
                        Proyectado = mCS.Item("PGR1").Total
                    ElseIf mCS.Item("PGR1").Cap3 <> 0 Then
                        mCS.Item("PGR1").Total = mCS.Item("PGR1").Cap3
                        Proyectado = mCS.Item("PGR1").Total
                    End If
                    Dim imp113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Proyectado)
                    Dim imp114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Proyectado)
                    Dim imp115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Proyectado)

                    ' Bracket formula. Example: projected 15200, limit 10000, Excedente 20 (so
                    ' 0.20) and fixed fee 1000 give 5200 × 0.20 + 1000 = 2040.
                    LimInf = imp113.LimiteInferior
                    Cfija = imp113.CuotaFija
                    Exced = imp113.Excedente / 100
                    Resultado = (Proyectado - LimInf) * Exced + Cfija

                    If mPER.IsMesFin Then
                        ' At month end the tax already accumulated in IMP1 is subtracted, leaving
                        ' the balance; otherwise the monthly tax is prorated, e.g. 2040 / 30.4 ×
                        ' 10 days = 671.05.
                        Resultado = Resultado - mACMS.Item("IMP1").AcumuladoMensual
                    Else
                        Resultado = Resultado / vDiasProyecta * DiasActualesSinVac 'Aqui se proyectan los impuestos a los dias restantes
                    End If


                    mCS.Item("IMP1").Total = Resultado 'Aqui se asigna el impuesto Total
                    ' A captured IMP1 takes its Cap1 and replaces the computed tax.
                    If mCS.Item("IMP1").Capturado Then
                        mCS.Item("IMP1").Total = mCS.Item("IMP1").Cap1
                    End If
                    mCS.Item("SUBS").Total = 0

                    ' The credit is the fixed fee of the 115 row for the same projected amount.
                    credito = imp115.CuotaFija

                    If mPER.IsMesFin Then
                        ' At month end the credit balance after accumulated CRED is prorated by
                        ' the period's own days instead of the projection days.
                        credito = credito - mACMS.Item("CRED").AcumuladoMensual
                        credito = credito / mPER.Dias * DiasActualesSinVac 'Aqui se proyectan los impuestos a los dias restantes
                    Else
                        credito = credito / vDiasProyecta * DiasActualesSinVac 'Aqui se proyectan los impuestos a los dias restantes
                    End If

                    mCS.Item("CRED").Total = credito
                    If mCS.Item("CRED").Capturado Then
                        mCS.Item("CRED").Total = mCS.Item("CRED").Cap1
                    End If

                Else
                    ' With no positive taxable base, tax, subsidy and credit are all zeroed.
                    mCS.Item("IMP1").Total = 0
                    mCS.Item("SUBS").Total = 0
                    mCS.Item("CRED").Total = 0
                End If

                ' Net tax: positive goes to 51 and clears 51A, negative goes to 51A as a negative
                ' value and clears 51; an exact zero leaves both as they were.
                imp_total = mCS.Item("IMP1").Total - mCS.Item("CRED").Total

                If imp_total > 0 Then
                    mCS.Item("51").Total = imp_total
                    mCS.Item("51A").Total = 0
                ElseIf imp_total < 0 Then 'NUEVO
                    mCS.Item("51").Total = 0
                    mCS.Item("51A").Total = imp_total
                End If

                'Aplica dev eso se acumula, es un menor impuesto, el subsidio será negativo
                'Devolver al trabajador el subsidio
                'Nuevo Planteamiento Ultimo periodo Devolver todo
                If mPER.IsMesFin And mCS.Item("PERC").Total > 0 Then
                    Dim dias_mes As Integer = Date.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
                    Dim DiasGravadoMes As Double = 0
                    'Calculo de dias natural
                    DiasGravadoMes = DiasGravadoMes + mCS.Item("DVIG").Total + mCS.Item("SEPD").Total + mCS.Item("DPEND").Total _
                    + mCS.Item("DVAC").Total
                    ' DINCAP is subtracted as an absolute value together with DAUS, so its sign in
                    ' the collection does not matter.
                    DiasGravadoMes = DiasGravadoMes - (mCS.Item("DAUS").Total + _
                     IIf(mCS.Item("DINCAP").Total < 0, (mCS.Item("DINCAP").Total * -1), (mCS.Item("DINCAP").Total)))
                    'acum
                    DiasGravadoMes = DiasGravadoMes + mACMS.Item("DVIG").AcumuladoMensual + mACMS.Item("SEPD").AcumuladoMensual +
                    mACMS.Item("DPEND").AcumuladoMensual + mACMS.Item("DVAC").AcumuladoMensual
                    DiasGravadoMes = DiasGravadoMes - (mACMS.Item("DAUS").AcumuladoMensual + _
                     IIf(mACMS.Item("DINCAP").AcumuladoMensual < 0, (mACMS.Item("DINCAP").AcumuladoMensual * -1), (mACMS.Item("DINCAP").AcumuladoMensual)))

                    ' With the worker's Aplica_Dev_ISR flag and a negative IMP1, concept 800
                    ' receives the positive amount to return, and 51A becomes the credit prorated
                    ' by taxed days and made negative. Example: CRED 300, a 30-day month and 20
                    ' days give 51A = −200.
                    If .Aplica_Dev_ISR And mCS.Item("IMP1").Total < 0 Then
                        'a devolver = IMP1 en negativo
                        mCS.Item("800").Total = mCS.Item("IMP1").Total * -1
                        mCS.Item("51").Total = 0
                        'credito proporcional a devolver
                        mCS.Item("51A").Total = (mCS.Item("CRED").Total / dias_mes) * DiasGravadoMes * -1
                        'se mueve para acá
                        If mCS.Item("PERC").Total <= 0 Then
                            mCS.Item("IMP1").Total = 0
                            mCS.Item("CRED").Total = 0
                            mCS.Item("800").Total = 0
                        End If
                    ElseIf Not .Aplica_Dev_ISR And mCS.Item("IMP1").Total < 0 Then
                        ' Without the flag, a negative tax is discarded and all four concepts are
                        ' zeroed.
                        mCS.Item("IMP1").Total = 0
                        mCS.Item("CRED").Total = 0
                        mCS.Item("51").Total = 0
                        mCS.Item("51A").Total = 0
                    End If

                End If

                'VALIDACION PARA PRUEBA DE IMPUESTOS
                If mCS.Item("51").Capturado Then
                    mCS.Item("51").Total = mCS.Item("51").Cap1
                    mCS.Item("51A").Total = 0
                End If
                If mCS.Item("51A").Capturado Then
                    mCS.Item("51").Total = 0
                    mCS.Item("51A").Total = mCS.Item("51A").Cap1
                End If


            End With

        Catch e As Exception
            ' The message includes the worker's trimmed Clave to identify the failing record.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & e.Message)
        End Try
    End Function


    'Reglamento 113 ISPT Calculo Gravado sin Segunda Fórmula
    Public Overridable Function d_51_ISPTsinSUBS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR

                Dim mCS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim mACMS As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim Linf, Cfija, Exced, Resultado, Proyectado, A, Tasa, B, C, imp_mensual As Double
                Dim S, S1 As DataTable
                Dim imp_total As Double
                Dim SQL As String
                Dim subsidio As Double
                Dim Aplicado As Double
                Dim vDiasProyecta As Double = gPARAMS02.DiasProyecta
                Dim credito As Double
                Dim VACAC As Double
                Dim MOV As Double
                Dim DiasActualesSinVac As Double
                Dim DiasAcumuladosSinVac As Double
                Dim DiasActualesConVac As Double
                Dim DiasAcumuladosConVac As Double
                Dim LimInf As Double
                Dim Resul As Double

                ' Uses the current PGR1 as the monthly base with no projection, proration, subsidy
                ' or credit; when PGR1 is not positive, nothing is written and earlier totals
                ' remain.
                If mCS.Item("PGR1").Total > 0 Then
                    Resul = mCS.Item("PGR1").Total
                    Dim imp113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Resul)
                    Dim imp114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Resul)
                    Dim imp115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Resul)

                    LimInf = imp113.LimiteInferior
                    Cfija = imp113.CuotaFija
                    Exced = imp113.Excedente / 100
                    ' Same bracket formula as d_51_ISPT_, applied directly to the period amount.
                    Resultado = (Resul - LimInf) * Exced + Cfija

                    mCS.Item("IMP1").Total = Resultado 'Aqui se asigna el impuesto Total
                    mCS.Item("SUBS").Total = 0
                    mCS.Item("CRED").Total = 0

                    imp_total = mCS.Item("IMP1").Total

                    ' With CRED forced to zero, the net equals IMP1; a zero result leaves 51 and
                    ' 51A unchanged.
                    If imp_total > 0 Then
                        mCS.Item("51").Total = imp_total
                        mCS.Item("51A").Total = 0
                    ElseIf imp_total < 0 Then 'NUEVO
                        mCS.Item("51").Total = 0
                        mCS.Item("51A").Total = imp_total
                    End If
                End If

            End With

        Catch e As Exception
            MessageBox.Show("d_51_ISPTsinSUBS_ (" & mTRABAJADOR.Clave.Trim & "): " & e.Message)
        End Try

    End Function


    'Reglamento 113 ISPT Calculo Gravado sin Segunda Fórmula
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR

                ' Spreads the month's remaining tax and credit evenly over the periods still left
                ' in the month, after subtracting what earlier periods already accumulated.
                Dim mCS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim mACMS As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim Cfija, Exced, Resultado As Double
                Dim imp_total As Double
                Dim credito As Double
                Dim LimInf As Double
                Dim Resul As Double

                Dim SecuenciaActu As Integer
                Dim SecuenciasMes As Integer
                Dim TabImp113 As CLS_TABLAS_IMPUESTOS
                Dim TabImp114 As CLS_TABLAS_IMPUESTOS
                Dim TabImp115 As CLS_TABLAS_IMPUESTOS

                SecuenciasMes = mPERIODO.SecuenciasMes
                SecuenciaActu = mPERIODO.SecuenciaActual
                Dim secCon As Integer
                ' Periods left including the current one. Example: 4 periods in the month with the
                ' current at 2 gives 3. A value at or below zero is raised to 1, so the later
                ' divisions never divide by zero.
                secCon = (SecuenciasMes - SecuenciaActu) + 1
                If secCon <= 0 Then
                    secCon = 1
                End If
                ' A captured PGR1 (Cap1 only) is taken as the whole month's base.
                If mCS.Item("PGR1").Capturado Then
                    mCS.Item("PGR1").Total = mCS.Item("PGR1").Cap1
                    Resul = mCS.Item("PGR1").Total
                Else
                    ' Otherwise the month is projected by repeating the current base for the
                    ' remaining periods. Example: 3000 × 3 + 3000 accumulated = 12000.
                    Resul = mCS.Item("PGR1").Total * secCon + mACMS.Item("PGR1").AcumuladoMensual
                End If
                ' The gate checks the PGR1 total, not the projection, so a captured Cap1 of zero
                ' falls into the zeroing branch.
                If mCS.Item("PGR1").Total > 0 Then
                    TabImp113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Resul)
                    TabImp114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Resul)
                    TabImp115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Resul)

                    If mCS.Item("IMP1").Capturado Then
                        mCS.Item("IMP1").Total = mCS.Item("IMP1").Cap1
                    Else
                        LimInf = TabImp113.LimiteInferior
                        Cfija = TabImp113.CuotaFija
                        Exced = TabImp113.Excedente / 100
                        Resultado = (Resul - LimInf) * Exced + Cfija

                        ' Monthly tax minus the IMP1 already accumulated leaves the balance still
                        ' owed this month.
                        mCS.Item("IMP1").Total = Resultado - mACMS.Item("IMP1").AcumuladoMensual
                    End If

                    If mCS.Item("CRED").Capturado Then
                        mCS.Item("CRED").Total = mCS.Item("CRED").Cap1
                    Else
                        credito = TabImp115.CuotaFija
                        ' The credit balance is computed the same way from the 115 row's fixed fee
                        ' and the accumulated CRED.
                        mCS.Item("CRED").Total = credito - mACMS.Item("CRED").AcumuladoMensual
                    End If
                    ' Each remaining period takes an equal share. Example: a balance of 900 over 3
                    ' periods gives 300. The division also applies to captured IMP1 and CRED
                    ' values.
                    mCS.Item("IMP1").Total = mCS.Item("IMP1").Total / secCon
                    mCS.Item("CRED").Total = mCS.Item("CRED").Total / secCon
                Else
                    mCS.Item("IMP1").Total = 0
                    mCS.Item("CRED").Total = 0
                    mCS.Item("SUBS").Total = 0
                End If

                imp_total = mCS.Item("IMP1").Total - mCS.Item("CRED").Total
                If imp_total > 0 Then
                    mCS.Item("51").Total = imp_total
                    mCS.Item("51A").Total = 0
                ElseIf imp_total < 0 Then 'NUEVO
                    mCS.Item("51").Total = 0
                    mCS.Item("51A").Total = imp_total
                End If

                ' A captured 51 takes its first nonzero Cap, otherwise it keeps the computed
                ' value, and 51A is cleared either way; a captured 51A is checked second and wins
                ' if both are captured.
                If mCS.Item("51").Capturado Then
                    If mCS.Item("51").Cap1 <> 0 Then
                        mCS.Item("51").Total = mCS.Item("51").Cap1
                    ElseIf mCS.Item("51").Cap2 <> 0 Then
                        mCS.Item("51").Total = mCS.Item("51").Cap2
                    ElseIf mCS.Item("51").Cap3 <> 0 Then
                        mCS.Item("51").Total = mCS.Item("51").Cap3
                    End If
                    mCS.Item("51A").Total = 0
                End If
                If mCS.Item("51A").Capturado Then
                    If mCS.Item("51A").Cap1 <> 0 Then
                        mCS.Item("51A").Total = mCS.Item("51A").Cap1
                    ElseIf mCS.Item("51A").Cap2 <> 0 Then
                        mCS.Item("51A").Total = mCS.Item("51A").Cap2
                    ElseIf mCS.Item("51A").Cap3 <> 0 Then
                        mCS.Item("51A").Total = mCS.Item("51A").Cap3
                    End If
                    mCS.Item("51").Total = 0
                End If

            End With

        Catch e As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & e.Message)
        End Try
    End Function

    'Reglamento 113 ISPT Calculo Gravado Subsido Mensual y proyecta otros meses
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            ' Delegates to CalculaISRNominaIncisoCMixto, passing the Operacion string through
            ' unchanged.
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR

                Dim mCS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPER As CLS_PERIODO = mPERIODO


                Dim Linf, Cfija, Exced, Resultado, Proyectado, A, Tasa, B, C, imp_mensual, imp113, imp114, imp115 As Double
                Dim S, S1 As DataTable
                Dim imp_total, Dias As Double
                Dim SQL As String
                Dim vDiasProyecta As Double = gPARAMS02.DiasProyecta
                'CORRECION DE PROYECTADOS SA
                Dim DiasCotizadosSA As Double
                Dim PGRV As Double
                ' The global DiasProyecta read above is overwritten, so this routine always uses
                ' 30.4166 days per month.
                vDiasProyecta = 30.4166

                ' Days paid in the period are DNOM plus DPEND.
                DiasCotizadosSA = mCS.Item("DNOM").Total + mCS.Item("DPEND").Total

                ' The period base is turned into a monthly equivalent. Example: 1500 over 15 days
                ' gives 100 × 30.4166 = 3041.66.
                PGRV = mCS.Item("PGR1").Total / DiasCotizadosSA * vDiasProyecta

                ' A captured PGR1 replaces the total but, unlike the other routines, is still
                ' converted to a monthly equivalent with the same day ratio.
                If mCS.Item("PGR1").Cap1 <> 0 Then
                    mCS.Item("PGR1").Total = mCS.Item("PGR1").Cap1
                    PGRV = mCS.Item("PGR1").Total / DiasCotizadosSA * vDiasProyecta
                ElseIf mCS.Item("PGR1").Cap2 <> 0 Then
                    mCS.Item("PGR1").Total = mCS.Item("PGR1").Cap2
                    PGRV = mCS.Item("PGR1").Total / DiasCotizadosSA * vDiasProyecta
                ElseIf mCS.Item("PGR1").Cap3 <> 0 Then
                    mCS.Item("PGR1").Total = mCS.Item("PGR1").Cap3
                    PGRV = mCS.Item("PGR1").Total / DiasCotizadosSA * vDiasProyecta
                End If

                'Impuestos
                Dim TabImp113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGRV)
                Dim TabImp114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGRV)
                Dim TabImp115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGRV)

                '113
                imp113 = TabImp113.LimiteInferior
                imp_mensual = TabImp113.CuotaFija
                Tasa = TabImp113.Excedente / 100
                Resultado = (PGRV - imp113) * Tasa + imp_mensual

                ' The monthly tax is brought back to the period's days. Example: 300 / 30.4166 ×
                ' 15 ≈ 147.95.
                mCS.Item("IMP1").Total = Resultado / vDiasProyecta * DiasCotizadosSA 'Aqui se proyectan los impuestos a los dias restantes

                If mCS.Item("IMP1").Capturado Then
                    If mCS.Item("IMP1").Cap1 <> 0 Then
                        mCS.Item("IMP1").Total = mCS.Item("IMP1").Cap1
                    ElseIf mCS.Item("IMP1").Cap2 <> 0 Then
                        mCS.Item("IMP1").Total = mCS.Item("IMP1").Cap2
                    ElseIf mCS.Item("IMP1").Cap3 <> 0 Then
                        mCS.Item("IMP1").Total = mCS.Item("IMP1").Cap3
                    End If
                End If

                imp114 = TabImp114.LimiteInferior
                imp_mensual = TabImp114.CuotaFija
                Exced = TabImp114.Excedente / 100
                A = (PGRV - imp114) * Tasa * Exced + imp_mensual

                'Subsidio
                Resultado = A * gPARAMS02.FactorSubcidio
                mCS.Item("SUBS").Total = Resultado / vDiasProyecta * DiasCotizadosSA

                'Subsidio no aplicado
                mCS.Item("SUBN").Total = (A - Resultado) / vDiasProyecta * DiasCotizadosSA

                imp115 = TabImp115.CuotaFija
                ' The credit is the 115 row's fixed fee prorated to the period; any nonzero Cap
                ' replaces it without checking the Capturado flag.
                mCS.Item("CRED").Total = imp115 / vDiasProyecta * DiasCotizadosSA
                If mCS.Item("CRED").Cap1 <> 0 Then
                    mCS.Item("CRED").Total = mCS.Item("CRED").Cap1
                ElseIf mCS.Item("CRED").Cap2 <> 0 Then
                    mCS.Item("CRED").Total = mCS.Item("CRED").Cap2
                ElseIf mCS.Item("CRED").Cap3 <> 0 Then
                    mCS.Item("CRED").Total = mCS.Item("CRED").Cap3
                End If

                'Impuesto Total
                imp_total = mCS.Item("IMP1").Total - (mCS.Item("SUBS").Total + mCS.Item("CRED").Total)

                ' Unlike the other routines, a zero or negative net goes to the else branch, so 51
                ' is zero and 51A receives the net (zero included).
                If imp_total > 0 Then
                    mCS.Item("51").Total = imp_total
                    mCS.Item("51A").Total = 0
                Else
                    mCS.Item("51").Total = 0
                    mCS.Item("51A").Total = imp_total
                End If

                'Validación de impuesto Capturados
                If mCS.Item("51").Capturado Then
                    If mCS.Item("51").Cap1 <> 0 Then
                        mCS.Item("51").Total = mCS.Item("51").Cap1
                    ElseIf mCS.Item("51").Cap2 <> 0 Then
                        mCS.Item("51").Total = mCS.Item("51").Cap2
                    ElseIf mCS.Item("51").Cap3 <> 0 Then
                        mCS.Item("51").Total = mCS.Item("51").Cap3
                    End If
                End If

                ' 51A is replaced whenever one of its Cap fields is nonzero, checked without the
                ' Capturado flag, so it can override the value set just above.
                If mCS.Item("51A").Cap1 <> 0 Then
                    mCS.Item("51A").Total = mCS.Item("51A").Cap1
                ElseIf mCS.Item("51A").Cap2 <> 0 Then
                    mCS.Item("51A").Total = mCS.Item("51A").Cap2
                ElseIf mCS.Item("51A").Cap3 <> 0 Then
                    mCS.Item("51A").Total = mCS.Item("51A").Cap3
                End If

            End With

        Catch e As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & e.Message)
        End Try
    End Function

    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim SalarioMensual, Pvac, IAPTU As Double
            Dim PtuPVAC As Double
            Dim PtuPDom As Double
            Dim PtuPDom2 As Double
            Dim imp_anterior As Double
            Dim imp_Cancelado As Double
            Dim Tasa As Double
            Dim dias_mes As Integer
            Dim Anterior86 As New CLS_IMPUESTOS
            Dim Actual86 As New CLS_IMPUESTOS
            Dim Buscar86 As New CLS_IMPUESTOS

            ' Here the monthly share uses a fixed 30 days, giving amount / 365 × 30, unlike the
            ' 30.4 used in d_51x_REGLAMENTO_86_PTU_.
            dias_mes = 30

            SalarioMensual = mTRABAJADOR.SueldoDiario * 30

            PtuPVAC = 0
            PtuPDom = 0
            PtuPDom2 = 0

            ' Baseline ISPT on salary alone; concepts 30, 21 and 29 are each measured against it.
            Anterior86.CalculoReglamento113SinSubsEmp_(SalarioMensual)

            If mCS.Item("30").Reglamento = 86 Then
                ' A captured 51B stands in for concept 30's share; it is overridden again at the
                ' end by the same captured value.
                If mCS.Item("51B").Capturado = True Then
                    PtuPVAC = mCS.Item("51B").Cap1
                Else
                    ' Concept 30 is used net of EX30. Example: 3650 net gives a monthly share of
                    ' 300.
                    Pvac = mCS.Item("30").Total - mCS.Item("EX30").Total
                    IAPTU = Pvac / 365 * dias_mes
                    imp_anterior = SalarioMensual + IAPTU
                    Actual86.CalculoReglamento113SinSubsEmp_(imp_anterior)
                    imp_Cancelado = Actual86.ISPT - Anterior86.ISPT

                    Tasa = 0
                    If IAPTU <> 0 Then
                        Tasa = imp_Cancelado / IAPTU
                        PtuPVAC = Pvac * Tasa
                    Else
                        PtuPVAC = 0
                    End If

                    ' If 890Z or 590Z is captured with a nonzero Cap1, concept 30 contributes
                    ' nothing.
                    If (mCS.Item("890Z").Capturado Or mCS.Item("590Z").Capturado) Then
                        If mCS.Item("890Z").Cap1 <> 0 Or mCS.Item("590Z").Cap1 <> 0 Then
                            PtuPVAC = 0
                        End If
                    End If
                End If
            Else
                PtuPVAC = 0
            End If

            If mCS.Item("21").Reglamento = 86 Then
                ' Concept 21 is used net of EX21, while concept 29 below is used gross; both reuse
                ' Buscar86 and read its ISPT right after each call.
                Pvac = mCS.Item("21").Total - mCS.Item("EX21").Total
                IAPTU = Pvac / 365 * dias_mes
                imp_anterior = SalarioMensual + IAPTU
                Buscar86.CalculoReglamento113SinSubsEmp_(imp_anterior)
                imp_Cancelado = Buscar86.ISPT - Anterior86.ISPT

                Tasa = 0
                If IAPTU <> 0 Then
                    Tasa = imp_Cancelado / IAPTU
                    PtuPDom = Pvac * Tasa
                Else
                    PtuPDom = 0
                End If

            Else
                PtuPDom = 0
            End If

            If mCS.Item("29").Reglamento = 86 Then
                Pvac = mCS.Item("29").Total
                IAPTU = Pvac / 365 * dias_mes
                imp_anterior = SalarioMensual + IAPTU
                Buscar86.CalculoReglamento113SinSubsEmp_(imp_anterior)
                imp_Cancelado = Buscar86.ISPT - Anterior86.ISPT

                Tasa = 0
                If IAPTU <> 0 Then
                    Tasa = imp_Cancelado / IAPTU
                    PtuPDom2 = Pvac * Tasa
                Else
                    PtuPDom2 = 0
                End If

            Else
                PtuPDom2 = 0
            End If

            ' A captured 51B wins outright; otherwise the three shares are summed and a negative
            ' sum is clamped to zero.
            If mCS.Item("51B").Capturado Then
                mCS.Item("51B").Total = mCS.Item("51B").Cap1
            Else
                mCS.Item("51B").Total = PtuPVAC + PtuPDom + PtuPDom2
                If mCS.Item("51B").Total < 0 Then
                    mCS.Item("51B").Total = 0
                End If
            End If


            'Sin ISPT Puesto que no tiene isr
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                mCS.Item("51A").Total = 0
                mCS.Item("51").Total = 0
                mCS.Item("IMP1").Total = 0
                mCS.Item("CRED").Total = 0
            End If

        Catch e As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & e.Message)
        End Try
    End Function

    'Reglamento 79 ISPT Calculo PTU
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            ' Computes concept 51C either from its capture or as an average tax rate on the
            ' monthly salary applied to PGR3.
            With mCONCEPTOS.Item("51C")

                If .Capturado Then
                    '
                    ' Asignacion de Valor capturado
                    ' Fecha: 15 de Julio de 2015 
                    ' Se agrego capturado a los saldos
                    ' Fecha: 27 de Julio de 2015
                    If .Cap1 <> 0 Then
                        ' Unlike most routines here, when all Cap fields are zero the captured
                        ' total becomes 0 instead of keeping its previous value.
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    '
                Else

                    Dim Dias As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    ' Monthly salary uses the real length of the period's starting month, e.g. 31
                    ' days for a 31-day month.
                    Dim SalarioMensual As Double = mTRABAJADOR.SueldoDiario * Dias

                    Dim impuesto As New CLS_IMPUESTOS
                    impuesto.CalculoReglamento113_(SalarioMensual)

                    ' Average rate: ISPT divided by salary. Example: ISPT 1550 on 15500 gives
                    ' 0.10, so a PGR3 of 2000 yields 200.
                    Dim porc113 As Double = impuesto.ISPT / SalarioMensual

                    Dim Resultado As Double = 0
                    Dim cantidadimp As Double = mCONCEPTOS.Item("PGR3").Total
                    Dim impuestoPTU As Double = cantidadimp * porc113

                    .Total = impuestoPTU

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' Transfers a captured 51D into 890Z or 590Z by sign and then clears 51D.
            With mCONCEPTOS.Item("51D")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' A negative Cap1 goes to 890Z as a positive amount and a positive one to
                        ' 590Z, e.g. −250 gives 890Z = 250. Only Total is written, so
                        ' d_51x_REGLAMENTO_86_, which checks Capturado and Cap1 of those concepts,
                        ' is not affected by this transfer.
                        If .Cap1 < 0 Then
                            mCONCEPTOS.Item("890Z").Total = .Cap1 * -1
                        ElseIf .Cap1 > 0 Then
                            mCONCEPTOS.Item("590Z").Total = .Cap1
                        End If
                    End If
                    ' Clearing all Cap fields and Capturado means a second call in the same
                    ' calculation finds nothing captured and leaves 890Z and 590Z as written.
                    mCONCEPTOS.Item("51D").Cap1 = 0
                    mCONCEPTOS.Item("51D").Cap2 = 0
                    mCONCEPTOS.Item("51D").Cap3 = 0
                    mCONCEPTOS.Item("51D").Total = 0
                    mCONCEPTOS.Item("51D").Exento = 0
                    mCONCEPTOS.Item("51D").Capturado = False
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

#End Region

End Class
