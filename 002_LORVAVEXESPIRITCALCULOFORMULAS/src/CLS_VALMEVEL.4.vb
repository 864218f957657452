' Calculates payroll amounts for one worker in one period and writes them into a shared concept
' collection keyed by codes such as "46", "PGR1", "IMP1", "CRED", "51" and "51A". The perception
' methods set a concept's Total from its first nonzero capture field, add that Total to the "PGR1"
' subtotal and mark it fully taxable. The tax methods read "PGR1" and must therefore run after the
' perceptions have been added. They look up tax and credit rows from tables, net tax against
' credit into "51" (amount owed) or "51A" (negative balance), and then let captured values
' override. Each method catches its own exceptions and shows them in a message box, leaving
' whatever it had already written in place.
Imports System.Windows.Forms
Imports Consoft

Partial Public Class CLS_VALMEVEL
    Implements I_FORMULARIO

    'Substituye por el original
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Cap1, Cap2 and Cap3 are tested in that order, and the first nonzero one wins. Cap1 is
        ' multiplied by 40% of the daily wage, Cap2 by the full daily wage, and Cap3 is taken as a
        ' fixed amount. If all three are zero, Total keeps the value it had before the call.
        Try
            With mCONCEPTOS
                ' Example: SueldoDiario 500 and Cap1 3 give 500 * 0.4 * 3 = 600.
                If .Item("46").Cap1 <> 0 Then
                    .Item("46").Total = (mTRABAJADOR.SueldoDiario * 0.4) * .Item("46").Cap1

                ElseIf .Item("46").Cap2 <> 0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2

                ElseIf .Item("46").Cap3 <> 0 Then
                    .Item("46").Total = .Item("46").Cap3

                End If

                ' The subtotal is accumulated, not assigned, so calling this method twice in one
                ' calculation adds the concept to "PGR1" twice.
                .Item("PGR1").Total += .Item("46").Total 'SubTotal de Percepciones

                ' Exento is forced to 0, so Gravado always equals the whole Total.
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento

            End With

        Catch ex As Exception
            ' Any failure, such as a missing concept key, stops the remaining steps. A Total that
            ' was already changed stays changed.
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function


    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Works the same way as concept 46, except the first nonzero capture field is copied into
        ' Total unscaled, whichever of the three it is.
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1

                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2

                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3

                End If


                ' Like concept 46, this adds to "PGR1" rather than replacing it.
                .Item("PGR1").Total += .Item("50").Total 'SubTotal de Percepciones

                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Same capture precedence as concept 50: the first nonzero of Cap1, Cap2 and Cap3 becomes
        ' Total unscaled, then it is added to "PGR1" and treated as fully taxable.
        Try
            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1

                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2

                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3

                End If


                .Item("PGR1").Total += .Item("56B").Total 'SubTotal de Percepciones

                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mBASE As Double
        Dim mReglamento As Double
        Dim mTotalGravado As Double
        Dim mCorrectoSinPTU As New CLS_IMPUESTOS
        Dim mCorrectoConPTU As New CLS_IMPUESTOS
        Dim mDiferenciaISR As New CLS_IMPUESTOS

        ' Computes the tax attributable to profit sharing (concepts 31 and 31A) whose Reglamento
        ' is 86. The method finds the effective marginal rate by comparing the tax on a monthly
        ' salary with and without the profit-sharing amount spread over a month. It then applies
        ' that rate to the whole profit-sharing base and stores the sum in "51B".
        Try
            With mCONCEPTOS
                Dim mDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' The monthly salary always assumes 30 days, whatever the actual length of the
                ' month.
                Dim mSueldoMensual_Actual As Double = mTRABAJADOR.SueldoDiario * 30

                Dim mDiferencia As Double
                Dim mBaseMes As Double
                Dim mProrrateoBase As Double
                Dim mProrrateoNeto As Double
                Dim mProrrateoISR As Double

                mTotalGravado = 0


                ' The tax without profit sharing is computed once and reused as the baseline for
                ' both the 31 and 31A comparisons.
                mCorrectoSinPTU.CalculoReglamento113_(mSueldoMensual_Actual)

                'DETERMINO EL PTU (CONCEPTO 31)
                If .Item("31").Reglamento = 86 Then
                    ' Only the taxable part of concept 31 is used: its Total minus the exempt
                    ' amount held in "EX31".
                    mBASE = .Item("31").Total - .Item("EX31").Total


                    ' Converts the annual amount to one month's share. Example: base 8000 gives
                    ' 8000 / 365 * 30.4 ≈ 666.30.
                    mBaseMes = mBASE / 365 * 30.4

                    'ISPT DEL MES CON LA BASE DE PTU
                    mCorrectoConPTU.CalculoReglamento113_(mSueldoMensual_Actual + mBaseMes)

                    ' Extra tax caused by adding the monthly share. If this difference is 100 with
                    ' mBaseMes 666.30, the rate is ≈ 0.1501, and the tax on the 8000 base becomes
                    ' ≈ 1200.66.
                    mDiferencia = mCorrectoConPTU.ISPT - mCorrectoSinPTU.ISPT

                    ' The guard avoids dividing by zero when the profit-sharing base is zero; that
                    ' concept then contributes nothing.
                    If mBaseMes <> 0 Then
                        mProrrateoISR = mDiferencia / mBaseMes

                        mTotalGravado += mBASE * mProrrateoISR
                    Else
                        mTotalGravado += 0
                    End If

                Else
                    mTotalGravado += 0
                End If

                'DETERMINO EL PTU EN TIEMPO EXTRA (CONCEPTO 31A)

                If .Item("31A").Reglamento = 86 Then
                    ' Unlike concept 31, concept 31A has no exempt amount subtracted, so its full
                    ' Total is the base.
                    mBASE = .Item("31A").Total



                    ' The second comparison adds only 31A's monthly share to the salary, not 31's
                    ' as well. Each concept is therefore rated independently against the same
                    ' baseline.
                    mBaseMes = mBASE / 365 * 30.4
                    'ISPT DEL MES CON LA BASE DE PTU
                    mCorrectoConPTU.CalculoReglamento113_(mSueldoMensual_Actual + mBaseMes)

                    mDiferencia = mCorrectoConPTU.ISPT - mCorrectoSinPTU.ISPT

                    If mBaseMes <> 0 Then
                        mProrrateoISR = mDiferencia / mBaseMes

                        mTotalGravado += mBASE * mProrrateoISR
                    Else
                        mTotalGravado += 0
                    End If
                Else
                    mTotalGravado += 0
                End If

                ' "51B" is always assigned, so it becomes 0 when neither concept uses Reglamento
                ' 86.
                .Item("51B").Total = mTotalGravado
            End With

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    'Substituye por el original
    Public Overridable Function d_51_ISPT_SegunTabla( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    )

        ' Computes tax and subsidy straight from the period's named table, applied to the "PGR1"
        ' subtotal with no projection or monthly accumulation.
        Try
            With mTRABAJADOR

                With mCONCEPTOS
                    Dim mTotalPercepciones As Double = .Item("PGR1").Total

                    Dim mImpuestoTotal As Double = 0
                    Dim mSubsidioTotal As Double = 0
                    Dim mImpSeg As Double

                    ' When the subtotal is zero or negative, both amounts stay 0, which then
                    ' zeroes "IMP1" and "CRED".
                    If mTotalPercepciones > 0 Then
                        mImpuestoTotal = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mTotalPercepciones)
                        mSubsidioTotal = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mTotalPercepciones)
                    End If


                    .Item("IMP1").Total = mImpuestoTotal

                    .Item("CRED").Total = mSubsidioTotal

                    'Calculo el I.S.P.T.
                    mImpSeg = .Item("IMP1").Total - .Item("CRED").Total

                    ' A positive net goes to "51" and clears "51A". A negative net goes to "51A"
                    ' and keeps its sign. A net of exactly zero writes neither, so both keep their
                    ' prior values. Example: IMP1 100 and CRED 300 give 51A = -200.
                    If mImpSeg > 0 Then
                        .Item("51").Total = mImpSeg
                        .Item("51A").Total = 0
                    ElseIf mImpSeg < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = mImpSeg
                    End If


                    ' A captured "51" always clears "51A". If all of its capture fields are zero,
                    ' "51" keeps the calculated value.
                    If .Item("51").Capturado = True Then
                        .Item("51A").Total = 0
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1

                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2

                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3

                        End If
                    End If

                    ' This check runs after the one for "51". If both are captured, "51A" wins and
                    ' "51" ends at 0.
                    If .Item("51A").Capturado = True Then
                        .Item("51").Total = 0
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1

                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2

                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3

                        End If
                    End If

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    'Substituye por el original
    Public Overridable Function d_51_ISPT_( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
    )

        ' Computes monthly tax and employment credit from a monthly base. Before month end the
        ' base is projected from the days worked so far, and the result is prorated to this
        ' period's days. At month end the real monthly total is used, and amounts already booked
        ' this month are subtracted.
        Try

            With mTRABAJADOR

                With mCONCEPTOS
                    Dim mBase As Double
                    Dim mBasedeCalculo As Double
                    Dim mSueldo As Double
                    Dim mPORTE As Double
                    Dim mISPT As Double
                    Dim mSubsidio As Double
                    Dim mCreditoSal As Double
                    ' Projection length in days comes from the global parameter object, not from
                    ' the period.
                    Dim mDias_Proyectados = gPARAMS02.DiasProyecta
                    Dim mTabla113 As CLS_TABLAS_IMPUESTOS
                    Dim mTabla114 As CLS_TABLAS_IMPUESTOS
                    Dim mTabla115 As CLS_TABLAS_IMPUESTOS
                    Dim mPagoMensual As Double
                    Dim mTasaporExcedente As Double
                    Dim mVIGENCIAS, mACUMULADO_DIAS_ISR As Double
                    Dim mTASA_TRAB_VIGENTE As Double
                    Dim mAcumuladoMensual As Double
                    Dim mImpSeg As Double
                    ' Days covered by this period, summed from five day concepts.
                    mVIGENCIAS = .Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total + .Item("SEPD").Total
                    ' Days already accumulated this month. Only DVIG, DPEND and DVAC are counted
                    ' here, while the current-period sum also includes DIASC and SEPD.
                    mAcumuladoMensual = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual

                    mACUMULADO_DIAS_ISR = mVIGENCIAS + mAcumuladoMensual
                    ' With no positive perceptions, the else branch zeroes tax, subsidy and
                    ' credit.
                    If .Item("PGR1").Total > 0 Then

                        ' NUEVA PROYECCION BASADO EN EL ACUMULADO DE LA QUINCENA POR DIAS PARA CORRECCION AUTOMATICA DEL ISPT
                        If mPERIODO.IsMesFin = True Then
                            ' IIf evaluates both branches. A zero day count therefore yields
                            ' Infinity or NaN in the Double division rather than an exception, and
                            ' 0 is chosen.
                            mBasedeCalculo = IIf(mVIGENCIAS > 0, mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total, 0)
                        Else
                            ' Projection example: PGR1_anterior 0, current 7500, 15 days and
                            ' DiasProyecta 30.4 give 7500 / 15 * 30.4 = 15200.
                            mBasedeCalculo = IIf(mVIGENCIAS > 0, ((mTRABAJADOR.PGR1_anterior + .Item("PGR1").Total) / mVIGENCIAS) * mDias_Proyectados, 0)
                        End If

                        ' A captured "PGR1" replaces both the subtotal and the base and is used as
                        ' a monthly figure without projection.
                        If .Item("PGR1").Cap1 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            mBasedeCalculo = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                            mBasedeCalculo = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap3 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap3
                            mBasedeCalculo = .Item("PGR1").Total
                        End If

                        ' The 113 row drives the tax and the 115 row drives the credit.
                        mTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBasedeCalculo)
                        mTabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBasedeCalculo)
                        mTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBasedeCalculo)


                        mSueldo = mTabla113.LimiteInferior
                        mPORTE = mTabla113.CuotaFija
                        mTasaporExcedente = (mTabla113.Excedente) / 100
                        ' Tax = excess over the lower limit times the percentage rate, plus the
                        ' fixed fee. Example: base 15200, limit 10000, rate 20 and fee 1000 give
                        ' 5200 * 0.2 + 1000 = 2040.
                        mISPT = ((mBasedeCalculo - mSueldo) * mTasaporExcedente) + (mPORTE)
                        ' At month end, tax already recorded this month is subtracted. Otherwise
                        ' the monthly tax is prorated to this period's days, for example 2040 /
                        ' 30.4 * 15 ≈ 1006.58.
                        If mPERIODO.IsMesFin Then
                            mISPT -= mANUALES.Item("IMP1").AcumuladoMensual
                        Else
                            mISPT = (mISPT / mDias_Proyectados) * mVIGENCIAS
                        End If


                        'ISPT MENSUAL
                        .Item("IMP1").Total = mISPT
                        ' IMP1 capture values apply only when Capturado is set.
                        If .Item("IMP1").Capturado Then
                            If .Item("IMP1").Cap1 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap1
                            ElseIf .Item("IMP1").Cap2 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap2
                            ElseIf .Item("IMP1").Cap3 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap3
                            End If
                        End If

                        ' SUBS is zeroed, so only "CRED" carries the credit in this method.
                        .Item("SUBS").Total = 0

                        ' The credit is the 115 row's fixed amount, with the same month-end
                        ' subtraction or proration as the tax.
                        mPagoMensual = mTabla115.CuotaFija

                        If mPERIODO.IsMesFin Then
                            mPagoMensual -= mANUALES.Item("CRED").AcumuladoMensual
                        Else
                            mPagoMensual = (mPagoMensual / mDias_Proyectados) * mVIGENCIAS
                        End If


                        .Item("CRED").Total = mPagoMensual
                        ' Unlike IMP1, the CRED capture values are applied without checking
                        ' Capturado: any nonzero Cap overrides.
                        If .Item("CRED").Cap1 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        ElseIf .Item("CRED").Cap2 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap2
                        ElseIf .Item("CRED").Cap3 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap3
                        End If

                    Else

                        ' No perceptions means no tax and no credit.
                        .Item("IMP1").Total = 0
                        .Item("SUBS").Total = 0
                        .Item("CRED").Total = 0


                    End If

                    'Calculo el I.S.P.T.

                    mImpSeg = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                    ' A net of exactly zero leaves "51" and "51A" as they were.
                    If mImpSeg > 0 Then
                        .Item("51").Total = mImpSeg
                        .Item("51A").Total = 0
                    ElseIf mImpSeg < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = mImpSeg
                    End If

                    ' At month end a negative balance is scaled by accumulated days over
                    ' projection days. Example: -300 with 30 days and DiasProyecta 30.4 gives -300
                    ' / 30.4 * 30 ≈ -296.05.
                    If mPERIODO.IsMesFin = True And .Item("51A").Total < 0 Then
                        .Item("51A").Total = .Item("51A").Total / mDias_Proyectados * mACUMULADO_DIAS_ISR
                    End If
                    ' The same override order as the table method applies: a captured "51" clears
                    ' "51A", and a captured "51A", checked last, clears "51".
                    If .Item("51").Capturado = True Then
                        .Item("51A").Total = 0
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1

                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2

                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3

                        End If
                    End If
                    If .Item("51A").Capturado = True Then
                        .Item("51").Total = 0
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1

                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2

                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3

                        End If
                    End If

                End With


            End With


        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    'Substituye por el original
    Public Overridable Function d_51_ISPT_Proyecta( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
    )

        ' Projects the monthly base by assuming the current subtotal repeats for every remaining
        ' period in the month. It then spreads the monthly tax and credit still pending evenly
        ' over those periods.
        Try
            With mTRABAJADOR

                With mCONCEPTOS
                    Dim mBase As Double
                    Dim mSueldo As Double
                    Dim mPORTE As Double
                    Dim mISPT As Double
                    Dim mCreditoSal As Double

                    Dim mTabla113 As CLS_TABLAS_IMPUESTOS
                    Dim mTabla114 As CLS_TABLAS_IMPUESTOS
                    Dim mTabla115 As CLS_TABLAS_IMPUESTOS
                    Dim mSecs_Faltantes As Integer
                    Dim mTasaporExcedente As Double
                    Dim mImpSeg As Double

                    ' Remaining periods include the current one. Example: 4 periods in the month
                    ' with the current one second gives 3.
                    mSecs_Faltantes = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                    ' Clamped to at least 1 because it later divides the pending tax and credit.
                    If mSecs_Faltantes <= 0 Then mSecs_Faltantes = 1
                    ' Only Cap1 is read here. If Capturado is set but Cap1 is 0, "PGR1" becomes 0
                    ' and the else branch zeroes the tax.
                    If .Item("PGR1").Capturado = True Then

                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        mBase = .Item("PGR1").Total
                    Else
                        ' Example: PGR1 3000, 3 remaining periods and 3000 already accumulated
                        ' give a base of 12000.
                        mBase = (.Item("PGR1").Total * mSecs_Faltantes) + mANUALES.Item("PGR1").AcumuladoMensual
                    End If

                    If .Item("PGR1").Total > 0 Then

                        mTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBase)
                        mTabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBase)
                        mTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBase)

                        'ISPT MENSUAL
                        If .Item("IMP1").Capturado Then
                            ' A captured IMP1 uses Cap1 alone and is still divided by the
                            ' remaining periods below.
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            mSueldo = mTabla113.LimiteInferior
                            mPORTE = mTabla113.CuotaFija
                            mTasaporExcedente = mTabla113.Excedente / 100
                            mISPT = ((mBase - mSueldo) * mTasaporExcedente) + (mPORTE)
                            ' Pending monthly tax is the table tax minus tax already recorded this
                            ' month.
                            .Item("IMP1").Total = mISPT - mANUALES.Item("IMP1").AcumuladoMensual
                        End If


                        If .Item("CRED").Capturado Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        Else
                            mCreditoSal = mTabla115.CuotaFija
                            ' Pending credit is calculated the same way, from the 115 row's fixed
                            ' amount.
                            .Item("CRED").Total = mCreditoSal - mANUALES.Item("CRED").AcumuladoMensual
                        End If

                        ' Example: 1500 pending over 3 remaining periods gives 500 this period.
                        ' Captured IMP1 and CRED values are divided as well.
                        .Item("IMP1").Total = .Item("IMP1").Total / mSecs_Faltantes
                        .Item("CRED").Total = .Item("CRED").Total / mSecs_Faltantes
                    Else

                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        ' SUBS is zeroed only in this branch; it never enters this method's net.
                        .Item("SUBS").Total = 0


                    End If

                    'Calculo el I.S.P.T.
                    mImpSeg = .Item("IMP1").Total - .Item("CRED").Total

                    ' A positive net goes to "51" and a negative one to "51A". A zero net writes
                    ' neither.
                    If mImpSeg > 0 Then
                        .Item("51").Total = mImpSeg
                        .Item("51A").Total = 0
                    ElseIf mImpSeg < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = mImpSeg
                    End If
                    ' A captured "51" clears "51A" after its capture values are applied.
                    If .Item("51").Capturado = True Then
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                        .Item("51A").Total = 0
                    End If
                    ' Checked last, so a captured "51A" takes precedence and clears "51".
                    If .Item("51A").Capturado = True Then
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                        .Item("51").Total = 0
                    End If

                End With


            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    'Substituye por el original
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
    )

        ' Projects the monthly base from the current subtotal, the amount accumulated this month,
        ' and the daily wage times the days still to come. Tax and credit are then prorated by
        ' this period's days, with separate rules for weekly and fortnightly categories. A
        ' negative balance is withheld until month end.
        Try
            With mTRABAJADOR
                With mCONCEPTOS


                    Dim mBase As Double
                    Dim mSueldo As Double
                    Dim mPORTE As Double
                    Dim mISPT As Double
                    Dim mTabla113 As CLS_TABLAS_IMPUESTOS
                    Dim mTabla114 As CLS_TABLAS_IMPUESTOS
                    Dim mTabla115 As CLS_TABLAS_IMPUESTOS
                    Dim mPagoMensual As Double
                    Dim mSecs_Faltantes As Double
                    Dim mImpSeg As Double

                    Dim mTasaporExcedente As Double

                    ' Remaining periods include the current one and are clamped to at least 1.
                    mSecs_Faltantes = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                    If mSecs_Faltantes <= 0 Then mSecs_Faltantes = 1
                    ' Periods are 7 days when the category is "SEMANAL" and 15 for any other
                    ' category.
                    Dim mCadaCuantrosDias As Integer = IIf(mPERIODO.Categoria = "SEMANAL", 7, 15)
                    ' At month end there are no remaining days.
                    Dim mDiasTrabFaltantes As Double = IIf(mPERIODO.IsMesFin, 0, mSecs_Faltantes * mCadaCuantrosDias)

                    ' Removes the current period so that only future days are projected. Example:
                    ' weekly, 4 periods, current second gives 3 * 7 = 21, then 14.
                    If mDiasTrabFaltantes > 0 Then
                        mDiasTrabFaltantes -= mCadaCuantrosDias
                    End If
                    ' Keeps the current period (21 in the example above) and serves as the
                    ' proration divisor.
                    Dim mDiasTranFant_Mes_Calculo As Double = IIf(mPERIODO.IsMesFin, 0, mSecs_Faltantes * mCadaCuantrosDias)

                    ' Nominal days in the month, for example 4 * 7 = 28. This is used to scale a
                    ' month-end negative balance.
                    Dim mDiasTrab_Mes_Secs As Integer = mPERIODO.SecuenciasMes * mCadaCuantrosDias
                    Dim mDiasMes_Calculo As Double
                    Dim mAcumDiasMesactual As Integer
                    mDiasMes_Calculo = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DVAC").Total
                    ' Accumulated days include this period's days plus those booked earlier this
                    ' month. Assigning the sum to an Integer rounds any fraction.
                    mAcumDiasMesactual = mDiasMes_Calculo + mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual

                    ' A captured subtotal uses Cap1 alone and is taken as the monthly base
                    ' directly.
                    If .Item("PGR1").Capturado = True Then

                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        mBase = .Item("PGR1").Total
                    Else
                        ' Example: PGR1 3500, accumulated 3500, SueldoDiario 500 and 14 future
                        ' days give 14000.
                        mBase = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + (mTRABAJADOR.SueldoDiario * mDiasTrabFaltantes)
                    End If
                    If .Item("PGR1").Total > 0 Then

                        mTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBase)
                        mTabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBase)
                        mTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBase)

                        'ISPT MENSUAL
                        If .Item("IMP1").Capturado Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            mSueldo = mTabla113.LimiteInferior
                            mPORTE = mTabla113.CuotaFija
                            mTasaporExcedente = mTabla113.Excedente / 100
                            mISPT = ((mBase - mSueldo) * mTasaporExcedente) + (mPORTE)

                            ' Weekly, not month end: pending tax is prorated by current days over
                            ' remaining days. Example: ISPT 2000, 400 already recorded, 21
                            ' remaining days and 7 current days give 1600 / 21 * 7 ≈ 533.33.
                            If mPERIODO.Categoria = "SEMANAL" Then
                                If mPERIODO.IsMesFin Then
                                    ' With no days counted at all, tax is zero instead of a
                                    ' prorated amount.
                                    If mAcumDiasMesactual + mDiasMes_Calculo = 0 Then
                                        .Item("IMP1").Total = 0
                                    Else
                                        .Item("IMP1").Total = mISPT - mANUALES.Item("IMP1").AcumuladoMensual
                                    End If
                                Else
                                    If mAcumDiasMesactual + mDiasMes_Calculo = 0 Then
                                        .Item("IMP1").Total = 0
                                    Else
                                        .Item("IMP1").Total = ((mISPT - mANUALES.Item("IMP1").AcumuladoMensual) / mDiasTranFant_Mes_Calculo) * mDiasMes_Calculo
                                    End If

                                End If
                            End If

                            ' Fortnightly, not month end: the full monthly tax is prorated without
                            ' subtracting tax already recorded. Example: 3000 / 30 * 15 = 1500.
                            ' For any other category IMP1 keeps its previous value.
                            If mPERIODO.Categoria = "QUINCENAL" Then
                                If mPERIODO.IsMesFin Then
                                    If mAcumDiasMesactual + mDiasMes_Calculo = 0 Then
                                        .Item("IMP1").Total = 0
                                    Else
                                        .Item("IMP1").Total = mISPT - mANUALES.Item("IMP1").AcumuladoMensual
                                    End If
                                Else
                                    If mAcumDiasMesactual + mDiasMes_Calculo = 0 Then
                                        .Item("IMP1").Total = 0
                                    Else
                                        .Item("IMP1").Total = (mISPT / mDiasTranFant_Mes_Calculo) * mDiasMes_Calculo
                                    End If
                                End If
                            End If

                        End If


                        ' A captured credit uses Cap1 alone and is not prorated.
                        If .Item("CRED").Capturado Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        Else
                            mPagoMensual = mTabla115.CuotaFija


                            ' A positive table credit is prorated with the same weekly and
                            ' fortnightly rules as the tax.
                            If mPagoMensual > 0 Then

                                If mPERIODO.Categoria = "SEMANAL" Then
                                    If mPERIODO.IsMesFin Then
                                        If mAcumDiasMesactual + mDiasMes_Calculo = 0 Then
                                            .Item("CRED").Total = 0
                                        Else
                                            .Item("CRED").Total = mPagoMensual - mANUALES.Item("CRED").AcumuladoMensual
                                        End If
                                    Else
                                        If mAcumDiasMesactual + mDiasMes_Calculo = 0 Then
                                            .Item("CRED").Total = 0
                                        Else
                                            .Item("CRED").Total = ((mPagoMensual - mANUALES.Item("CRED").AcumuladoMensual) / mDiasTranFant_Mes_Calculo) * mDiasMes_Calculo
                                        End If

                                    End If
                                End If

                                If mPERIODO.Categoria = "QUINCENAL" Then
                                    If mPERIODO.IsMesFin Then
                                        If mAcumDiasMesactual + mDiasMes_Calculo = 0 Then
                                            .Item("CRED").Total = 0
                                        Else
                                            .Item("CRED").Total = mPagoMensual - mANUALES.Item("CRED").AcumuladoMensual
                                        End If
                                    Else
                                        If mAcumDiasMesactual + mDiasMes_Calculo = 0 Then
                                            .Item("CRED").Total = 0
                                        Else
                                            .Item("CRED").Total = (mPagoMensual / mDiasTranFant_Mes_Calculo) * mDiasMes_Calculo
                                        End If
                                    End If
                                End If

                            Else
                                ' When the table gives no positive credit, any credit already
                                ' booked this month is reversed. Example: 200 accumulated gives
                                ' CRED -200.
                                .Item("CRED").Total = 0
                                If mANUALES.Item("CRED").AcumuladoMensual > 0 Then
                                    .Item("CRED").Total = mANUALES.Item("CRED").AcumuladoMensual * -1
                                End If

                            End If

                        End If
                    Else


                        ' No perceptions means no tax and no credit.
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                    End If

                    'Calculo el I.S.P.T.
                    mImpSeg = .Item("IMP1").Total - .Item("CRED").Total

                    ' A zero net leaves "51" and "51A" unchanged.
                    If mImpSeg > 0 Then
                        .Item("51").Total = mImpSeg
                        .Item("51A").Total = 0
                    ElseIf mImpSeg < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = mImpSeg
                    End If

                    ' Before month end a negative balance is not kept. Both results are cleared,
                    ' and CRED is lowered to equal IMP1 so that the period nets to zero.
                    If mPERIODO.IsMesFin = False And .Item("51A").Total <> 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                        .Item("CRED").Total = .Item("IMP1").Total
                    End If

                    ' At month end the negative balance is scaled by accumulated DVIG and SEPD
                    ' days plus current days over the nominal month days. Example: -400 with 21 of
                    ' 28 days gives -300.
                    If mPERIODO.IsMesFin = True And .Item("51A").Total < 0 Then
                        .Item("51A").Total = (.Item("51A").Total / mDiasTrab_Mes_Secs) _
                          * (mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mDiasMes_Calculo)
                    End If

                    ' Capture overrides run last: a captured "51" clears "51A".
                    If .Item("51").Capturado = True Then
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1

                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2

                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3

                        End If
                        .Item("51A").Total = 0

                    End If

                    ' Checked after "51", so if both are captured, "51A" wins and "51" is cleared.
                    If .Item("51A").Capturado = True Then
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1

                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2

                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3

                        End If
                        .Item("51").Total = 0
                    End If


                End With


            End With


        Catch ex As Exception
            ' The message includes the worker's key so the failing record can be found.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
End Class
