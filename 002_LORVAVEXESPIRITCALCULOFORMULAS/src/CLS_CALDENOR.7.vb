' Computes the withholding-tax concepts (IMP1, CRED, SUBS, SUBN, 51, 51A, 51B, 51C, 51D, 51E) for
' one worker and period. Each method writes its results into the shared concepts collection passed
' in as mCONCEPTOS. It reads totals that must already be in that collection or in the monthly
' accumulations (mANUALES), such as PGR1, PGR3, DVIG, DNOM or 30. Computed taxes follow one
' bracket rule: (base − LimiteInferior) × Excedente/100 + CuotaFija, using rows from the
' 113/114/115 tables. A concept marked Capturado, or one whose Cap1/Cap2/Cap3 values are nonzero,
' overrides the computed total. Errors are shown in a MessageBox and are not rethrown, so totals
' written before a failure stay in place.
Imports System.Windows.Forms
Partial Public Class CLS_CALDENOR
    Implements I_FORMULARIO


#Region "PERIODOS ESPECIALES"

    ''' <summary>
    ''' Projects the month's taxable income from the current PGR1 and what has already accumulated
    ''' this month, applies the tax and credit tables to that monthly figure, subtracts the amounts
    ''' already withheld this month, and spreads what is left evenly over the periods still
    ''' remaining. IMP1 minus CRED is then split into a positive 51 or a negative 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Declared outside the Try so that the Catch block can put the worker's key in the error
        ' message.
        Dim lTrabajador As CLS_TRABAJADORc
        Try


            Dim lConceptos As CLS_COLLECTION_CONCEPTOS
            Dim lPeriodo As CLS_PERIODO
            Dim lTablaImpuestos As CLS_TABLAS_IMPUESTOS
            Dim lTablaSubsidios As CLS_TABLAS_IMPUESTOS
            Dim lTablaCreditos As CLS_TABLAS_IMPUESTOS
            Dim lAnuales As CLS_COLLECTION_CONCEPTOS
            Dim lPeriodosRestantesMes As Integer
            Dim LResto As Double
            Dim LLimiteInferior As Double
            Dim LPorcentajeAplicar As Double
            Dim LCuotaFija As Double
            Dim LIsptMensual As Double
            Dim LCreditoMensual As Double

            lTrabajador = mTRABAJADOR
            lConceptos = mCONCEPTOS
            lPeriodo = mPERIODO
            lAnuales = mANUALES

            ' Counts the periods left in the month, including the current one. Example:
            ' SecuenciasMes 4 and SecuenciaActual 2 give 3. The clamp keeps the divisions at the
            ' end from dividing by zero or by a negative count.
            lPeriodosRestantesMes = lPeriodo.SecuenciasMes - lPeriodo.SecuenciaActual + 1
            If lPeriodosRestantesMes <= 0 Then lPeriodosRestantesMes = 1

            '======== 3.0.8.5
            '-- PERCEPCIONES
            If lConceptos("PGR1").Capturado Then
                ' A captured PGR1 replaces the period total and is used as the monthly base as it
                ' stands, with no projection or accumulation added.
                lConceptos("PGR1").Total = lConceptos("PGR1").Cap1
                LResto = lConceptos("PGR1").Total
            Else
                ' Example: PGR1 of 2000 with 3 periods left and 4000 already accumulated gives a
                ' projected monthly base of 10000.
                LResto = lConceptos("PGR1").Total * lPeriodosRestantesMes + lAnuales("PGR1").AcumuladoMensual
            End If

            '-- IMPUESTOS
            If lConceptos("PGR1").Total > 0 Then
                ' All three table rows are selected by the projected monthly base, not by the
                ' period amount.
                lTablaImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(LResto)
                lTablaSubsidios = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(LResto)
                lTablaCreditos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(LResto)

                If lConceptos("IMP1").Capturado Then
                    lConceptos("IMP1").Total = lConceptos("IMP1").Cap1
                Else
                    LLimiteInferior = lTablaImpuestos.LimiteInferior
                    LCuotaFija = lTablaImpuestos.CuotaFija
                    LPorcentajeAplicar = lTablaImpuestos.Excedente / 100
                    ' Example: base 10000, LimiteInferior 8000, Excedente 20 and CuotaFija 500
                    ' give 900. If 300 was already withheld, 600 remains to be withheld this
                    ' month.
                    LIsptMensual = (LResto - LLimiteInferior) * LPorcentajeAplicar + LCuotaFija
                    lConceptos("IMP1").Total = LIsptMensual - lAnuales("IMP1").AcumuladoMensual
                End If

                If lConceptos("CRED").Capturado Then
                    lConceptos("CRED").Total = lConceptos("CRED").Cap1
                Else
                    ' Only the fixed amount of the credit row is used; there is no marginal part
                    ' for the credit.
                    LCreditoMensual = lTablaCreditos.CuotaFija
                    lConceptos("CRED").Total = LCreditoMensual - lAnuales("CRED").AcumuladoMensual
                End If

                ' Both totals are divided by the remaining periods, and this includes captured
                ' values. Example: 600 over 3 periods gives 200 this period.
                lConceptos("IMP1").Total = lConceptos("IMP1").Total / lPeriodosRestantesMes
                lConceptos("CRED").Total = lConceptos("CRED").Total / lPeriodosRestantesMes
            Else
                lConceptos("IMP1").Total = 0
                lConceptos("CRED").Total = 0
                lConceptos("SUBS").Total = 0
            End If

            Dim LTotal As Double
            ' A positive net goes to 51, and a negative net goes to 51A with its sign kept. When
            ' the net is exactly zero, neither concept is written here, so both keep whatever
            ' totals they already held.
            LTotal = lConceptos("IMP1").Total - lConceptos("CRED").Total
            If LTotal > 0 Then
                lConceptos("51").Total = LTotal
                lConceptos("51A").Total = 0
            ElseIf LTotal < 0 Then
                lConceptos("51").Total = 0
                lConceptos("51A").Total = LTotal
            End If
            ' A captured 51 takes the first nonzero of Cap1, Cap2 and Cap3, and always clears 51A.
            ' If all three are zero, the computed 51 stays.
            If lConceptos("51").Capturado Then
                If lConceptos("51").Cap1 <> 0 Then
                    lConceptos("51").Total = lConceptos("51").Cap1
                ElseIf lConceptos("51").Cap2 <> 0 Then
                    lConceptos("51").Total = lConceptos("51").Cap2
                ElseIf lConceptos("51").Cap3 <> 0 Then
                    lConceptos("51").Total = lConceptos("51").Cap3
                End If
                lConceptos("51A").Total = 0
            End If
            ' This is checked after 51, so if both concepts are captured, 51A wins and 51 is set
            ' to zero.
            If lConceptos("51A").Capturado Then
                If lConceptos("51A").Cap1 <> 0 Then
                    lConceptos("51A").Total = lConceptos("51A").Cap1
                ElseIf lConceptos("51A").Cap2 <> 0 Then
                    lConceptos("51A").Total = lConceptos("51A").Cap2
                ElseIf lConceptos("51A").Cap3 <> 0 Then
                    lConceptos("51A").Total = lConceptos("51A").Cap3
                End If
                lConceptos("51").Total = 0
            End If

        Catch ex As Exception
            ' The exception is swallowed after the message, so any concepts already assigned above
            ' keep their values.
            MessageBox.Show("d_51_ISPT_Proyecta (" & lTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates by days rather than by periods. The monthly base is the current PGR1 plus the
    ''' amount accumulated this month plus the daily salary for the days still to come after this
    ''' period. Before month end, the monthly tax and credit still owed are spread by days paid now
    ''' over the days left in the month. At month end, the full remainder is applied. A negative net
    ''' is suppressed before month end and prorated by days at month end.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim lTrabajador As CLS_TRABAJADORc
        Try
            Dim lConceptos As CLS_COLLECTION_CONCEPTOS
            Dim lPeriodo As CLS_PERIODO
            Dim lTablaImpuestos As CLS_TABLAS_IMPUESTOS
            Dim lTablaSubsidios As CLS_TABLAS_IMPUESTOS
            Dim lTablaCreditos As CLS_TABLAS_IMPUESTOS
            Dim lAnuales As CLS_COLLECTION_CONCEPTOS
            Dim lPeriodosRestantesMes As Double
            Dim LResto As Double
            Dim LLimiteInferior As Double
            Dim LPorcentajeAplicar As Double
            Dim LCuotaFija As Double
            Dim LIsptMensual As Double
            Dim LCreditoMensual As Double
            Dim lDiasResto As Double
            Dim lDiasPeriodos As Integer
            Dim lPeriodosTrabajados As Double

            lTrabajador = mTRABAJADOR
            lConceptos = mCONCEPTOS
            lPeriodo = mPERIODO
            lAnuales = mANUALES

            ' Same count of remaining periods as the projection method, held as a Double because
            ' it feeds day arithmetic.
            lPeriodosRestantesMes = lPeriodo.SecuenciasMes - lPeriodo.SecuenciaActual + 1
            If lPeriodosRestantesMes <= 0 Then lPeriodosRestantesMes = 1

            '-- 3.0.8.5
            lDiasPeriodos = IIf(lPeriodo.Categoria = "SEMANAL", 7, 15)
            ' Days still to come after the current period: any category other than SEMANAL counts
            ' 15 days per period. Example: quincenal with 2 periods left gives 30, then 15 after
            ' the subtraction below. At month end this is zero.
            lDiasResto = IIf(lPeriodo.IsMesFin, 0, lPeriodosRestantesMes * lDiasPeriodos)
            If lDiasResto > 0 Then lDiasResto -= lDiasPeriodos
            ' Days from the start of this period to month end, such as 30 in the example above. It
            ' is zero at month end, but it is only divided by in the non-month-end branches.
            lPeriodosTrabajados = IIf(lPeriodo.IsMesFin, 0, lPeriodosRestantesMes * lDiasPeriodos)
            ' Month length in nominal days, used only to prorate a negative 51A at month end.
            Dim lDiasMes As Integer = lPeriodo.SecuenciasMes * lDiasPeriodos

            ' Days paid in this period: DVIG, SEPD and DVAC.
            Dim lDiasRestantes As Double = lConceptos("DVIG").Total + lConceptos("SEPD").Total + lConceptos("DVAC").Total
            ' Adds the days already accumulated this month. Assigning the sum to an Integer rounds
            ' any fraction.
            Dim lDias As Integer = lDiasRestantes + lAnuales("DVIG").AcumuladoMensual + lAnuales("SEPD").AcumuladoMensual + lAnuales("DVAC").AcumuladoMensual
            '-- PERCEPCIONES
            If lConceptos("PGR1").Capturado Then
                lConceptos("PGR1").Total = lConceptos("PGR1").Cap1
                LResto = lConceptos("PGR1").Total
            Else
                ' Example: PGR1 3000, nothing accumulated, SueldoDiario 200 and 15 days still to
                ' come give a monthly base of 6000.
                LResto = lConceptos("PGR1").Total + lAnuales("PGR1").AcumuladoMensual + lTrabajador.SueldoDiario * lDiasResto
            End If

            '-- IMPUESTOS
            If lConceptos("PGR1").Total > 0 Then
                ' Row lookups use the projected monthly base.
                lTablaImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(LResto)
                lTablaSubsidios = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(LResto)
                lTablaCreditos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(LResto)

                If lConceptos("IMP1").Capturado Then
                    lConceptos("IMP1").Total = lConceptos("IMP1").Cap1
                Else
                    LLimiteInferior = lTablaImpuestos.LimiteInferior
                    LCuotaFija = lTablaImpuestos.CuotaFija
                    LPorcentajeAplicar = lTablaImpuestos.Excedente / 100
                    LIsptMensual = (LResto - LLimiteInferior) * LPorcentajeAplicar + LCuotaFija

                    ' Only the SEMANAL and QUINCENAL categories assign IMP1. For any other
                    ' category the computed IMP1 total is left untouched.
                    If lPeriodo.Categoria = "SEMANAL" Then
                        If lPeriodo.IsMesFin Then
                            ' With no days paid this month or now, no tax is charged, whatever the
                            ' base.
                            If lDias + lDiasRestantes = 0 Then
                                lConceptos("IMP1").Total = 0
                            Else
                                ' At month end the whole tax still owed for the month is charged
                                ' in this period.
                                lConceptos("IMP1").Total = LIsptMensual - lAnuales("IMP1").AcumuladoMensual
                            End If
                        Else
                            If lDias + lDiasRestantes = 0 Then
                                lConceptos("IMP1").Total = 0
                            Else
                                ' Example: monthly tax 700 with 200 already withheld, 28 days left
                                ' and 7 paid now gives 500 / 28 × 7 = 125.
                                lConceptos("IMP1").Total = ((LIsptMensual - lAnuales("IMP1").AcumuladoMensual) / lPeriodosTrabajados) * lDiasRestantes
                            End If
                        End If
                    End If

                    If lPeriodo.Categoria = "QUINCENAL" Then
                        If lPeriodo.IsMesFin Then
                            If lDias + lDiasRestantes = 0 Then
                                lConceptos("IMP1").Total = 0
                            Else
                                lConceptos("IMP1").Total = LIsptMensual - lAnuales("IMP1").AcumuladoMensual
                            End If
                        Else
                            If lDias + lDiasRestantes = 0 Then
                                lConceptos("IMP1").Total = 0
                            Else
                                ' Daily share of the monthly tax still owed times the days paid now.
                                ' Example: 900 monthly tax, none withheld, 30 days left, 15 paid: 450.
                                lConceptos("IMP1").Total = ((LIsptMensual - lAnuales("IMP1").AcumuladoMensual) / lPeriodosTrabajados) * lDiasRestantes
                            End If
                        End If
                    End If
                End If

                ' A captured credit replaces the computed one and is not prorated.
                If lConceptos("CRED").Capturado Then
                    lConceptos("CRED").Total = lConceptos("CRED").Cap1
                Else
                    LCreditoMensual = lTablaCreditos.CuotaFija
                    ' A nonzero table credit is prorated with the same day rules used for IMP1.
                    If LCreditoMensual > 0 Then
                        If lPeriodo.Categoria = "SEMANAL" Then
                            If lPeriodo.IsMesFin Then
                                If lDias + lDiasRestantes = 0 Then
                                    lConceptos("CRED").Total = 0
                                Else
                                    lConceptos("CRED").Total = LCreditoMensual - lAnuales("CRED").AcumuladoMensual
                                End If
                            Else
                                If lDias + lDiasRestantes = 0 Then
                                    lConceptos("CRED").Total = 0
                                Else
                                    lConceptos("CRED").Total = ((LCreditoMensual - lAnuales("CRED").AcumuladoMensual) / lPeriodosTrabajados) * lDiasRestantes
                                End If
                            End If
                        End If

                        If lPeriodo.Categoria = "QUINCENAL" Then
                            If lPeriodo.IsMesFin Then
                                If lDias + lDiasRestantes = 0 Then
                                    lConceptos("CRED").Total = 0
                                Else
                                    lConceptos("CRED").Total = LCreditoMensual - lAnuales("CRED").AcumuladoMensual
                                End If
                            Else
                                If lDias + lDiasRestantes = 0 Then
                                    lConceptos("CRED").Total = 0
                                Else
                                    lConceptos("CRED").Total = ((LCreditoMensual - lAnuales("CRED").AcumuladoMensual) / lPeriodosTrabajados) * lDiasRestantes
                                End If
                            End If
                        End If
                    Else
                        ' When the base falls in a row with no credit, any credit already granted
                        ' this month is reversed. Example: 150 accumulated gives a CRED of −150.
                        lConceptos("CRED").Total = 0
                        If lAnuales("CRED").AcumuladoMensual > 0 Then
                            lConceptos("CRED").Total = lAnuales("CRED").AcumuladoMensual * (-1)
                        End If
                    End If
                End If
            Else
                ' Unlike the projection method, SUBS is not cleared here.
                lConceptos("IMP1").Total = 0
                lConceptos("CRED").Total = 0
            End If

            Dim LTotal As Double
            LTotal = lConceptos("IMP1").Total - lConceptos("CRED").Total
            If LTotal > 0 Then
                lConceptos("51").Total = LTotal
                lConceptos("51A").Total = 0
            ElseIf LTotal < 0 Then
                lConceptos("51").Total = 0
                lConceptos("51A").Total = LTotal
            End If
            ' Before month end a negative net is not paid out. Both results are zeroed and CRED is
            ' made equal to IMP1, so that IMP1 − CRED becomes zero.
            If lPeriodo.IsMesFin = False And lConceptos("51A").Total <> 0 Then
                lConceptos("51").Total = 0
                lConceptos("51A").Total = 0
                lConceptos("CRED").Total = lConceptos("IMP1").Total
            End If
            If lPeriodo.IsMesFin = True And lConceptos("51A").Total < 0 Then
                ' At month end a negative 51A is scaled by the days worked. Example: −100 over a
                ' 30-day month, with 15 days accumulated and 10 paid now, gives −100 / 30 × 25 ≈
                ' −83.33.
                lConceptos("51A").Total = lConceptos("51A").Total / lDiasMes * (lAnuales("DVIG").AcumuladoMensual + lAnuales("SEPD").AcumuladoMensual + lDiasRestantes)
            End If
            ' Capture overrides for 51 and 51A work as in the projection method. Because 51A is
            ' checked last, it wins when both are captured.
            If lConceptos("51").Capturado Then
                If lConceptos("51").Cap1 <> 0 Then
                    lConceptos("51").Total = lConceptos("51").Cap1
                ElseIf lConceptos("51").Cap2 <> 0 Then
                    lConceptos("51").Total = lConceptos("51").Cap2
                ElseIf lConceptos("51").Cap3 <> 0 Then
                    lConceptos("51").Total = lConceptos("51").Cap3
                End If
                lConceptos("51A").Total = 0
            End If
            If lConceptos("51A").Capturado Then
                If lConceptos("51A").Cap1 <> 0 Then
                    lConceptos("51A").Total = lConceptos("51A").Cap1
                ElseIf lConceptos("51A").Cap2 <> 0 Then
                    lConceptos("51A").Total = lConceptos("51A").Cap2
                ElseIf lConceptos("51A").Cap3 <> 0 Then
                    lConceptos("51A").Total = lConceptos("51A").Cap3
                End If
                lConceptos("51").Total = 0
            End If
        Catch ex As Exception
            ' The error is reported with the worker's key and not rethrown.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & lTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Converts the period's taxable PGR1 into a monthly equivalent using the projection day count.
    ''' It computes monthly tax, subsidy and credit from the tables, and scales each back to the
    ''' period's days. The net of IMP1 against SUBS plus CRED is then split into 51 or 51A. Captured
    ''' Cap values can replace PGR1, IMP1, CRED, 51 and 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lTrabajador As CLS_TRABAJADORc
        Try


            Dim lConceptos As CLS_COLLECTION_CONCEPTOS
            Dim lPeriodo As CLS_PERIODO
            Dim lTablaImpuestos As CLS_TABLAS_IMPUESTOS
            Dim lTablaSubsidios As CLS_TABLAS_IMPUESTOS
            Dim lTablaCreditos As CLS_TABLAS_IMPUESTOS
            Dim lTabla As DataTable
            Dim lResto As Double
            Dim LCuotaFija As Double
            Dim LCuotaFijaSubsidio As Double
            Dim LCuotaFijaCredito As Double
            Dim LBase As Double
            Dim LLimiteInferior As Double
            Dim LLimiteInferiorSubsidio As Double
            Dim LPorcentajeAplicar As Double
            Dim LPorcentajeAplicarSubsidio As Double
            Dim LISR As Double
            Dim LSubsidio As Double
            Dim LCredito As Double
            Dim LDiasPeriodo As Double
            Dim LDiasPeriodoProyecta As Double
            Dim LResultado As Double
            Dim LAjuste As Double

            lTrabajador = mTRABAJADOR
            lConceptos = mCONCEPTOS
            lPeriodo = mPERIODO


            LDiasPeriodoProyecta = gPARAMS02.DiasProyecta
            '-- 3.0.8.5
            LDiasPeriodoProyecta = 30.4166
            ' Days in the period are DNOM plus DPEND. This value is the divisor of the monthly
            ' conversion.
            LDiasPeriodo = lConceptos("DNOM").Total + lConceptos("DPEND").Total

            '-- PERCEPCIONES
            LBase = lConceptos("PGR1").Total / LDiasPeriodo * LDiasPeriodoProyecta
            ' The first nonzero Cap value replaces PGR1 and the base is recomputed. Example: 1000
            ' over 15 days gives 1000 / 15 × 30.4166 ≈ 2027.77.
            If lConceptos("PGR1").Cap1 <> 0 Then
                lConceptos("PGR1").Total = lConceptos("PGR1").Cap1
                LBase = lConceptos("PGR1").Total / LDiasPeriodo * LDiasPeriodoProyecta
            ElseIf lConceptos("PGR1").Cap2 <> 0 Then
                lConceptos("PGR1").Total = lConceptos("PGR1").Cap2
                LBase = lConceptos("PGR1").Total / LDiasPeriodo * LDiasPeriodoProyecta
            ElseIf lConceptos("PGR1").Cap3 <> 0 Then
                lConceptos("PGR1").Total = lConceptos("PGR1").Cap3
                LBase = lConceptos("PGR1").Total / LDiasPeriodo * LDiasPeriodoProyecta
            End If
            ' With zero days, Double division yields Infinity or NaN rather than an exception.
            ' This reset keeps that result out of the table lookup.
            If LDiasPeriodo = 0 Then LBase = 0

            '-- IMPUESTOS
            lTablaImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(LBase)
            lTablaSubsidios = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(LBase)
            lTablaCreditos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(LBase)

            LLimiteInferior = lTablaImpuestos.LimiteInferior
            LCuotaFija = lTablaImpuestos.CuotaFija
            LPorcentajeAplicar = lTablaImpuestos.Excedente / 100
            ' Monthly tax from the bracket rule. The next line scales it to the period. Example:
            ' 120 monthly over 15 days gives 120 / 30.4166 × 15 ≈ 59.18.
            LISR = ((LBase - LLimiteInferior) * LPorcentajeAplicar) + LCuotaFija
            lConceptos("IMP1").Total = LISR / LDiasPeriodoProyecta * LDiasPeriodo
            ' The IMP1 override applies only when the concept is flagged Capturado, and only if
            ' one of the Cap values is nonzero.
            If lConceptos("IMP1").Capturado Then
                If lConceptos("IMP1").Cap1 <> 0 Then
                    lConceptos("IMP1").Total = lConceptos("IMP1").Cap1
                ElseIf lConceptos("IMP1").Cap2 <> 0 Then
                    lConceptos("IMP1").Total = lConceptos("IMP1").Cap2
                ElseIf lConceptos("IMP1").Cap3 <> 0 Then
                    lConceptos("IMP1").Total = lConceptos("IMP1").Cap3
                End If
            End If

            LLimiteInferiorSubsidio = lTablaSubsidios.LimiteInferior
            LCuotaFijaSubsidio = lTablaSubsidios.CuotaFija
            LPorcentajeAplicarSubsidio = lTablaSubsidios.Excedente / 100
            ' The subsidy is the tax's marginal rate times the subsidy row's percentage applied to
            ' the excess, plus the row's fixed amount. The result is multiplied by
            ' gPARAMS02.FactorSubcidio.
            LSubsidio = ((LBase - LLimiteInferiorSubsidio) * LPorcentajeAplicar * LPorcentajeAplicarSubsidio + LCuotaFijaSubsidio) * gPARAMS02.FactorSubcidio
            lConceptos("SUBS").Total = LSubsidio / LDiasPeriodoProyecta * LDiasPeriodo
            ' SUBN holds the part removed by the factor. Example: an unfactored 100 with factor
            ' 0.8 gives a monthly SUBS of 80 and SUBN of 20, both then scaled to the period.
            lConceptos("SUBN").Total = ((LBase - LLimiteInferiorSubsidio) * LPorcentajeAplicar * LPorcentajeAplicarSubsidio + LCuotaFijaSubsidio - LSubsidio) / LDiasPeriodoProyecta * LDiasPeriodo

            LCuotaFijaCredito = lTablaCreditos.CuotaFija
            ' The credit is the row's fixed amount scaled to the period. The override below checks
            ' Cap values directly, without the Capturado flag.
            lConceptos("CRED").Total = LCuotaFijaCredito / LDiasPeriodoProyecta * LDiasPeriodo
            If lConceptos("CRED").Cap1 <> 0 Then
                lConceptos("CRED").Total = lConceptos("CRED").Cap1
            ElseIf lConceptos("CRED").Cap2 <> 0 Then
                lConceptos("CRED").Total = lConceptos("CRED").Cap2
            ElseIf lConceptos("CRED").Cap3 <> 0 Then
                lConceptos("CRED").Total = lConceptos("CRED").Cap3
            End If

            ' A zero net falls into the Else branch, so 51A gets 0 and 51 is cleared.
            LAjuste = (lConceptos("IMP1").Total) - (lConceptos("SUBS").Total + lConceptos("CRED").Total)
            If LAjuste > 0 Then
                lConceptos("51").Total = LAjuste
                lConceptos("51A").Total = 0
            Else
                lConceptos("51").Total = 0
                lConceptos("51A").Total = LAjuste
            End If
            If lConceptos("51").Capturado Then
                If lConceptos("51").Cap1 <> 0 Then
                    lConceptos("51").Total = lConceptos("51").Cap1
                ElseIf lConceptos("51").Cap2 <> 0 Then
                    lConceptos("51").Total = lConceptos("51").Cap2
                ElseIf lConceptos("51").Cap3 <> 0 Then
                    lConceptos("51").Total = lConceptos("51").Cap3
                End If
            End If
            ' 51A takes any nonzero Cap value whether or not Capturado is set.
            If lConceptos("51A").Cap1 <> 0 Then
                lConceptos("51A").Total = lConceptos("51A").Cap1
            ElseIf lConceptos("51A").Cap2 <> 0 Then
                lConceptos("51A").Total = lConceptos("51A").Cap2
            ElseIf lConceptos("51A").Cap3 <> 0 Then
                lConceptos("51A").Total = lConceptos("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & lTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ' ESTA FORMULA DEBE CONTENER EN SUS PARAMETROS
    ' LA OPCION DE LAS NORMAS DE AJUSTE PERFECTO
#End Region

#Region "REGALMENTO ISR 86"
    ''' <summary>
    ''' Builds 51B from concepts 30, 21 and 29 when each is marked with Reglamento 86. For each one,
    ''' tax is computed on 30 days of salary alone and again on that salary plus the concept's
    ''' amount prorated to 30 days out of 365. The extra tax divided by the prorated amount gives a
    ''' rate, which is applied to the full amount. The three results are summed, clamped at zero,
    ''' and may be replaced by a captured 51B.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim LTG_ART_86 As Double
            Dim LSALARIOS_PERCIBIDOS As Double
            Dim LINGRESOS_CONTRATADOS As Double
            Dim LTOTAL_DEL_ISPT As Double
            Dim LIMPORTE_DEL_GRAVAMEN As Double
            Dim LCALCULO_EXTRAORDINARIO_PERIODO_ALTERNO As Double
            Dim LCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim LTOTAL_ISPT_SUBSIDIO_QUINCENA As Double
            Dim LTOTAL_ISPT_ANUALIZADO As Double
            Dim LTOTAL_ISPT_PRIMA_VACACIONAL As Double
            Dim LTOTAL_ISPT_AGUINALDO As Double
            Dim LPERIODOS_PAGADOS As Double
            Dim LPERCEPCIONES As Double
            Dim LISR_X_ANUALIZADO As Double
            Dim LPORCENTAJE_ISR_X_ANUALIZADO As Double
            Dim LDIAS_DE_PERCEPCION As Integer
            Dim LISPT_SIMULACION As New CLS_IMPUESTOS
            Dim LISPT_TASA_EFE As New CLS_IMPUESTOS
            Dim LISPT_TASA_EFE_X As New CLS_IMPUESTOS

            LCONCEPTOS = mCONCEPTOS

            LTOTAL_ISPT_SUBSIDIO_QUINCENA = 0
            LTOTAL_ISPT_ANUALIZADO = 0
            LTOTAL_ISPT_PRIMA_VACACIONAL = 0
            LTOTAL_ISPT_AGUINALDO = 0

            LDIAS_DE_PERCEPCION = 30
            ' Reference monthly salary. Example: a daily salary of 300 gives 9000, and its tax is
            ' the baseline subtracted in every branch below.
            LTG_ART_86 = mTRABAJADOR.SueldoDiario * LDIAS_DE_PERCEPCION
            LISPT_SIMULACION.CalculoReglamento113_(LTG_ART_86)

            If LCONCEPTOS("30").Reglamento = 86 Then

                'esta bloque de codigo permite para que solo se realize el calculo interno, es decir, solo calcula 
                'el ISR que trae el tabular del art 86
                If LCONCEPTOS("51B").Capturado Then
                    ' A captured 51B short-circuits only this concept-30 part. The captured value
                    ' is also applied to the total at the end.
                    LTOTAL_ISPT_SUBSIDIO_QUINCENA = LCONCEPTOS("51B").Cap1
                ElseIf LCONCEPTOS("51D").Capturado Then
                    ' Without a 51B capture, a 51D capture supplies this part only when its Cap3
                    ' is 1. Otherwise the part stays zero.
                    If LCONCEPTOS("51D").Cap3 = 1 Then
                        LTOTAL_ISPT_SUBSIDIO_QUINCENA = LCONCEPTOS("51D").Cap1
                    End If
                Else

                    ' Only the non-exempt part of concept 30 is taxed.
                    LPERCEPCIONES = LCONCEPTOS("30").Total - LCONCEPTOS("EX30").Total
                    LSALARIOS_PERCIBIDOS = ((LPERCEPCIONES) / 365) * LDIAS_DE_PERCEPCION
                    LINGRESOS_CONTRATADOS = LTG_ART_86 + LSALARIOS_PERCIBIDOS
                    LISPT_TASA_EFE.CalculoReglamento113_(LINGRESOS_CONTRATADOS)
                    ' Example: 36500 taxable gives 3000 prorated. If the tax on 12000 minus the
                    ' tax on 9000 is 600, the rate is 0.2 and the part is 36500 × 0.2 = 7300.
                    LTOTAL_DEL_ISPT = LISPT_TASA_EFE.ISPT - LISPT_SIMULACION.ISPT
                    ' Zero prorated income would make the rate a division by zero, so the part is
                    ' set to zero instead.
                    If LSALARIOS_PERCIBIDOS <> 0 Then
                        LIMPORTE_DEL_GRAVAMEN = LTOTAL_DEL_ISPT / LSALARIOS_PERCIBIDOS
                        LTOTAL_ISPT_SUBSIDIO_QUINCENA = LPERCEPCIONES * LIMPORTE_DEL_GRAVAMEN
                    Else
                        LTOTAL_ISPT_SUBSIDIO_QUINCENA = 0
                    End If

                End If
            Else
                LTOTAL_ISPT_SUBSIDIO_QUINCENA = 0
            End If

            If LCONCEPTOS("21").Reglamento = 86 Then
                ' Concept 21 follows the same steps, with EX21 as its exempt part.
                LPERCEPCIONES = LCONCEPTOS("21").Total - LCONCEPTOS("EX21").Total
                LSALARIOS_PERCIBIDOS = (LPERCEPCIONES) / 365 * LDIAS_DE_PERCEPCION
                LINGRESOS_CONTRATADOS = LTG_ART_86 + LSALARIOS_PERCIBIDOS
                ' The same tax object serves concepts 21 and 29. Each call recomputes it from the
                ' new income before its ISPT is read.
                LISPT_TASA_EFE_X.CalculoReglamento113_(LINGRESOS_CONTRATADOS)
                LTOTAL_DEL_ISPT = LISPT_TASA_EFE_X.ISPT - LISPT_SIMULACION.ISPT
                If LSALARIOS_PERCIBIDOS <> 0 Then
                    LIMPORTE_DEL_GRAVAMEN = LTOTAL_DEL_ISPT / LSALARIOS_PERCIBIDOS
                    LTOTAL_ISPT_ANUALIZADO = LPERCEPCIONES * LIMPORTE_DEL_GRAVAMEN
                Else
                    LTOTAL_ISPT_ANUALIZADO = 0
                End If
            Else
                LTOTAL_ISPT_ANUALIZADO = 0
            End If

            If LCONCEPTOS("29").Reglamento = 86 Then
                ' Concept 29 is taxed on its full total, with no exempt amount subtracted.
                LPERCEPCIONES = LCONCEPTOS("29").Total
                LSALARIOS_PERCIBIDOS = (LPERCEPCIONES) / 365 * LDIAS_DE_PERCEPCION
                LINGRESOS_CONTRATADOS = LTG_ART_86 + LSALARIOS_PERCIBIDOS
                LISPT_TASA_EFE_X.CalculoReglamento113_(LINGRESOS_CONTRATADOS)
                LTOTAL_DEL_ISPT = LISPT_TASA_EFE_X.ISPT - LISPT_SIMULACION.ISPT
                If LSALARIOS_PERCIBIDOS <> 0 Then
                    LIMPORTE_DEL_GRAVAMEN = LTOTAL_DEL_ISPT / LSALARIOS_PERCIBIDOS
                    LTOTAL_ISPT_PRIMA_VACACIONAL = LPERCEPCIONES * LIMPORTE_DEL_GRAVAMEN
                Else
                    LTOTAL_ISPT_PRIMA_VACACIONAL = 0
                End If
            Else
                LTOTAL_ISPT_PRIMA_VACACIONAL = 0
            End If

            If LCONCEPTOS("51B").Capturado Then
                LCONCEPTOS("51B").Total = LCONCEPTOS("51B").Cap1
            Else
                LCONCEPTOS("51B").Total = LTOTAL_ISPT_SUBSIDIO_QUINCENA + LTOTAL_ISPT_ANUALIZADO + LTOTAL_ISPT_PRIMA_VACACIONAL + LTOTAL_ISPT_AGUINALDO
                ' A negative sum, possible when a captured part is negative, is floored at zero.
                If LCONCEPTOS("51B").Total < 0 Then
                    LCONCEPTOS("51B").Total = 0
                End If
            End If

            ' In periods flagged IsEspecial but not IsEspecial2, the regular withholding concepts
            ' are cleared, so only 51B carries tax.
            If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                LCONCEPTOS("51A").Total = 0
                LCONCEPTOS("51").Total = 0
                LCONCEPTOS("IMP1").Total = 0
                LCONCEPTOS("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CALDENOR.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "REGLAMENTO ISR 24"
    ''' <summary>
    ''' Sets 51C. When captured, it takes the first nonzero Cap value, or zero if none is set.
    ''' Otherwise, an effective tax rate is computed on the daily salary times the number of days in
    ''' the month of the period's start date, and that rate is applied to the PGR3 total.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim lSueldoCotizado As Double
            Dim lDiasDelMes As Integer
            Dim lTasaIsr As Double = 0.0#
            Dim lpgr3 As Double
            Dim lIsr As Double
            Dim lConceptoPadre As CLS_CONCEPTO
            Dim lIsptCalculo As New CLS_IMPUESTOS

            lConceptoPadre = mCONCEPTOS("51C")

            If lConceptoPadre.Capturado Then
                If lConceptoPadre.Cap1 <> 0 Then
                    lConceptoPadre.Total = lConceptoPadre.Cap1
                ElseIf lConceptoPadre.Cap2 <> 0 Then
                    lConceptoPadre.Total = lConceptoPadre.Cap2
                ElseIf lConceptoPadre.Cap3 <> 0 Then
                    lConceptoPadre.Total = lConceptoPadre.Cap3
                Else
                    lConceptoPadre.Total = 0
                End If
            Else
                ' Uses the real length of the start date's month: 28 to 31 days.
                lDiasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                lSueldoCotizado = mTRABAJADOR.SueldoDiario * lDiasDelMes

                lIsptCalculo.CalculoReglamento113_(lSueldoCotizado)
                ' Example: a daily salary of 200 in a 31-day month gives 6200. A tax of 620 on it
                ' gives a rate of 0.1, so a PGR3 of 1000 yields 100.
                lTasaIsr = lIsptCalculo.ISPT / lSueldoCotizado

                lpgr3 = mCONCEPTOS("PGR3").Total
                lIsr = lpgr3 * lTasaIsr

                lConceptoPadre.Total = lIsr

            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "AJUSTE DE ISPT"
    ''' <summary>
    ''' Acts only on a captured 51D. When Cap3 is 0, Cap1 becomes the total; any other Cap3 sets the
    ''' total to 0.01. An uncaptured 51D is left as is.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lConcepto As CLS_CONCEPTO

            lConcepto = mCONCEPTOS("51D")

            If lConcepto.Capturado Then
                If lConcepto.Cap3 = 0 Then '-- NO APLICO AJUSTE
                    lConcepto.Total = lConcepto.Cap1
                Else
                    lConcepto.Total = 0.01
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Replaces 51B with the first nonzero of Cap1, Cap2 and Cap3, without checking Capturado. If
    ''' all are zero, the total is not changed.
    ''' </summary>
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lConceptos As CLS_COLLECTION_CONCEPTOS
            lConceptos = mCONCEPTOS

            If lConceptos("51B").Cap1 <> 0 Then
                lConceptos("51B").Total = lConceptos("51B").Cap1
            ElseIf lConceptos("51B").Cap2 <> 0 Then
                lConceptos("51B").Total = lConceptos("51B").Cap2
            ElseIf lConceptos("51B").Cap3 <> 0 Then
                lConceptos("51B").Total = lConceptos("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, 51C takes Cap1, or 0 when Cap1 is zero. Otherwise, each balance record keyed
    ''' 51C adds to the concept's existing total, so that total must already hold its starting value
    ''' when this runs.
    ''' </summary>
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim lConcepto As CLS_CONCEPTO
            Dim LTOTAL As Double
            Dim LSALDO As CLS_SALDOS
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' With no balance collection, an uncaptured 51C keeps its current total.
                If mSALDOS IsNot Nothing Then
                    For Each LSALDO In mSALDOS
                        If (LSALDO.ClaveConcepto = "51C") Then
                            ' A balance larger than its discount contributes the discount and
                            ' keeps the difference as the remaining Saldo. Otherwise the whole
                            ' balance is taken and Saldo becomes 0. Example: balance 500 with
                            ' discount 200 adds 200 and leaves 300; balance 150 with discount 200
                            ' adds 150 and leaves 0.
                            LTOTAL = LSALDO.Saldo - LSALDO.Descuento
                            lConcepto = mCONCEPTOS("51C")
                            lConcepto.Total = lConcepto.Total + IIf(LTOTAL > 0, LSALDO.Descuento, LSALDO.Saldo)

                            ' With several matching records, totals accumulate but Saldo keeps
                            ' only the last record's remainder.
                            mCONCEPTOS("51C").Saldo = IIf(LTOTAL > 0, LTOTAL, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "COMPLEMENTO DE ISR"
    ''' <summary>
    ''' 51E has no computed value: only the first nonzero Cap value replaces its total, and when all
    ''' are zero the total is left as it was.
    ''' </summary>
    Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lConceptos As CLS_COLLECTION_CONCEPTOS
            lConceptos = mCONCEPTOS

            If lConceptos("51E").Cap1 <> 0 Then
                lConceptos("51E").Total = lConceptos("51E").Cap1
            ElseIf lConceptos("51E").Cap2 <> 0 Then
                lConceptos("51E").Total = lConceptos("51E").Cap2
            ElseIf lConceptos("51E").Cap3 <> 0 Then
                lConceptos("51E").Total = lConceptos("51E").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

#End Region

#Region "AGUINALDO EXTRAORDINARIO ART 148 LISR 2014"

    ''' <summary>
    ''' A captured 51B takes Cap1. Exento and Gravado are cleared in every case. 51B is also written
    ''' by other methods here, so the one run last determines its total.
    ''' </summary>
    Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim LCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            LCONCEPTOS = mCONCEPTOS

            If LCONCEPTOS("51B").Capturado Then LCONCEPTOS("51B").Total = LCONCEPTOS("51B").Cap1

            LCONCEPTOS("51B").Exento = 0
            LCONCEPTOS("51B").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "CALCULO DE ISPT  ISR INDEMNIZACION ART 174 LISR 2014"

    ''' <summary>
    ''' A captured 51C takes Cap1. Exento and Gravado are always cleared. Other methods also write
    ''' 51C, so call order decides its final total.
    ''' </summary>
    Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim LCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            LCONCEPTOS = mCONCEPTOS

            If LCONCEPTOS("51C").Capturado Then LCONCEPTOS("51C").Total = LCONCEPTOS("51C").Cap1

            LCONCEPTOS("51C").Exento = 0
            LCONCEPTOS("51C").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "CALCULO DE AJUSJTE ANUAL ISR ART 142 LISR 2014"

    ''' <summary>
    ''' A captured 51D takes Cap1 and Exento and Gravado are always cleared. Unlike the other 51D
    ''' method, Cap3 is not consulted here.
    ''' </summary>
    Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim LCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            LCONCEPTOS = mCONCEPTOS

            If LCONCEPTOS("51D").Capturado Then LCONCEPTOS("51D").Total = LCONCEPTOS("51D").Cap1

            LCONCEPTOS("51D").Exento = 0
            LCONCEPTOS("51D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
