' Computes one worker's payroll tax, social security and savings deductions for one period by
' reading and writing concept totals in a shared collection keyed by short codes. The tax routines
' find a monthly amount, look up bracket tables, and split tax minus credit into "51" when
' positive or "51A" when negative; the regulation routine puts extra tax on annual payments into
' "51B". The social security routine combines integrated salary, day counts and a dated rate
' table. Most routines let captured manual values (Capturado, Cap1 to Cap3) replace computed
' totals, and each one shows a message box on error instead of raising. They read totals such as
' "PGR1", "30", "42" or "PERC", so those must already be filled when they run.
Imports LORVAVEX.ESPIRIT.FORMULAS.FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.FUNCIONES
Imports LORVAVEX.ESPIRIT.COMMON.FORMULAS

Imports System.Windows.Forms

Partial Public Class CLS_BRIDANIA
    Implements I_FORMULARIO

#Region " Funciones y Procedimientos "


#Region "Calculo ISPT"

    ''' <summary>
    ''' Projects the month's taxable income from this period, the month-to-date figures in mANUALES
    ''' and the daily salary for the remaining days. It gets tax and credit from tables 113 and 115,
    ''' prorates them by days unless this is the month-end period, and stores the net in "51" or
    ''' "51A".
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim IMP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PER As CLS_PERIODO = mPERIODO
                Dim IMPA As CLS_COLLECTION_CONCEPTOS = mANUALES

                ' Counts the periods left in the month, this one included. For example
                ' SecuenciasMes 4 and SecuenciaActual 2 give 3. A zero or negative count is forced
                ' to 1.
                Dim PeriodosAFinMes As Double = PER.SecuenciasMes - PER.SecuenciaActual + 1
                If PeriodosAFinMes <= 0 Then PeriodosAFinMes = 1
                ' Any category other than "SEMANAL" is treated as 15 days, not only "QUINCENAL".
                Dim DiasPeriodo As Integer = IIf(PER.Categoria = "SEMANAL", 7, 15)
                ' Days still to come after this period: with 3 periods of 7 days, 21 minus 7 gives
                ' 14. In the month-end period it is 0, so nothing more is projected.
                Dim DiasPeriodosAFinMes As Double = IIf(PER.IsMesFin, 0, (PeriodosAFinMes * DiasPeriodo))
                If DiasPeriodosAFinMes > 0 Then DiasPeriodosAFinMes -= DiasPeriodo
                ' Unlike the previous value, this keeps the current period's days (21 in the
                ' example) and is the divisor for mid-month proration. It is 0 at month end, but
                ' the month-end branches never divide by it.
                Dim DiasMes As Double = IIf(PER.IsMesFin, 0, (PeriodosAFinMes * DiasPeriodo))
                ' Days in the whole month counted in periods, for example 4 x 7 = 28. It is used
                ' only to prorate a negative month-end "51A".
                Dim DiasMesProyectados As Integer = (PER.SecuenciasMes * DiasPeriodo)

                ' Days of this period that count for tax: valid days plus the "SEPD" and vacation
                ' day concepts.
                Dim DiasCalculo As Double = IMP("DVIG").Total + IMP("SEPD").Total + IMP("DVAC").Total

                ' Adds the month-to-date totals of the same three day concepts, and the result is
                ' rounded to an Integer. It is only tested for zero below, to skip tax when no
                ' days at all were worked.
                Dim AcumuladoDiasImpuestos As Integer = DiasCalculo + IMPA("DVIG").AcumuladoMensual + IMPA("SEPD").AcumuladoMensual + IMPA("DVAC").AcumuladoMensual

                Dim PERCEPCIONESPROYECTADAS As Double
                ' A captured "PGR1" replaces both the period total and the projection, and its
                ' Cap1 is used as the monthly income.
                If IMP("PGR1").Capturado Then
                    IMP("PGR1").Total = IMP("PGR1").Cap1
                    PERCEPCIONESPROYECTADAS = IMP("PGR1").Total
                Else
                    ' Example: period 1500, month-to-date 3000, daily salary 300 and 14 remaining
                    ' days give 1500 + 3000 + 4200 = 8700.
                    PERCEPCIONESPROYECTADAS = IMP("PGR1").Total + IMPA("PGR1").AcumuladoMensual + ((.SueldoDiario * DiasPeriodosAFinMes))
                End If

                'Calculo del ISPT
                Dim TISPT As CLS_TABLAS_IMPUESTOS
                Dim SUBS As Double
                ' Tax and credit are computed only when this period's "PGR1" total is positive.
                ' Otherwise both are set to 0 below.
                If IMP("PGR1").Total > 0 Then
                    ' The bracket rows are chosen by the projected monthly amount, not by the
                    ' period amount.
                    TISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PERCEPCIONESPROYECTADAS)
                    Dim TSUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PERCEPCIONESPROYECTADAS)
                    Dim TCRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PERCEPCIONESPROYECTADAS)

                    'Impuesto Sobre el ingreso
                    If IMP("IMP1").Capturado Then
                        IMP("IMP1").Total = IMP("IMP1").Cap1
                    Else
                        Dim ILI As Double = TISPT.LimiteInferior
                        Dim CFI As Double = TISPT.CuotaFija
                        Dim PSE As Double = TISPT.Excedente / 100
                        ' With made-up bracket values (lower limit 7000, rate 10.88, fixed fee
                        ' 400), 8700 gives (1700 x 0.1088) + 400 = 584.96 of monthly tax.
                        Dim ILIGRAV As Double = (PERCEPCIONESPROYECTADAS - ILI) * PSE + CFI

                        ' The two category blocks are separate Ifs. A category matching neither
                        ' leaves the "IMP1" total as it was.
                        If PER.Categoria = "SEMANAL" Then
                            If PER.IsMesFin Then
                                If AcumuladoDiasImpuestos + DiasCalculo = 0 Then
                                    IMP("IMP1").Total = 0
                                Else
                                    ' Month end settles the month: monthly tax minus the tax
                                    ' already withheld this month. The result can be negative.
                                    IMP("IMP1").Total = (ILIGRAV - IMPA("IMP1").AcumuladoMensual)
                                End If
                            Else
                                If AcumuladoDiasImpuestos + DiasCalculo = 0 Then
                                    IMP("IMP1").Total = 0
                                Else
                                    ' Mid-month weekly: the tax still owed is spread over DiasMes
                                    ' and charged for this period's days. Example: (584.96 - 100)
                                    ' / 21 x 7 = 161.65.
                                    IMP("IMP1").Total = ((ILIGRAV - IMPA("IMP1").AcumuladoMensual) / DiasMes) * DiasCalculo
                                End If
                            End If
                        End If
                        If PER.Categoria = "QUINCENAL" Then
                            If PER.IsMesFin Then
                                If AcumuladoDiasImpuestos + DiasCalculo = 0 Then
                                    IMP("IMP1").Total = 0
                                Else
                                    IMP("IMP1").Total = (ILIGRAV - IMPA("IMP1").AcumuladoMensual)
                                End If
                            Else
                                If AcumuladoDiasImpuestos + DiasCalculo = 0 Then
                                    IMP("IMP1").Total = 0
                                Else
                                    ' Unlike the weekly branch, the month-to-date tax is not
                                    ' subtracted here. The full monthly tax is prorated, for
                                    ' example 584.96 / 30 x 15 = 292.48.
                                    IMP("IMP1").Total = (ILIGRAV / DiasMes) * DiasCalculo
                                End If
                            End If
                        End If

                    End If
                    'Credito al salario
                    If IMP("CRED").Capturado Then
                        IMP("CRED").Total = IMP("CRED").Cap1
                    Else

                        ' The credit comes from the fixed fee of the table 115 row for the
                        ' projected income.
                        Dim CUOTA As Double = TCRED.CuotaFija
                        'Calcula el Credito Como viene originalmente del ISPT
                        If CUOTA > 0 Then
                            If PER.Categoria = "SEMANAL" Then
                                If PER.IsMesFin Then
                                    If AcumuladoDiasImpuestos + DiasCalculo = 0 Then
                                        IMP("CRED").Total = 0
                                    Else
                                        ' Month end grants the month's credit minus the credit
                                        ' already given this month.
                                        IMP("CRED").Total = (CUOTA - IMPA("CRED").AcumuladoMensual)
                                    End If
                                Else
                                    If AcumuladoDiasImpuestos + DiasCalculo = 0 Then
                                        IMP("CRED").Total = 0
                                    Else
                                        ' Mid-month weekly credit is prorated by days in the same
                                        ' way as the tax above.
                                        IMP("CRED").Total = ((CUOTA - IMPA("CRED").AcumuladoMensual) / DiasMes) * DiasCalculo
                                    End If
                                End If
                            End If
                            If PER.Categoria = "QUINCENAL" Then
                                If PER.IsMesFin Then
                                    If AcumuladoDiasImpuestos + DiasCalculo = 0 Then
                                        IMP("CRED").Total = 0
                                    Else
                                        IMP("CRED").Total = (CUOTA - IMPA("CRED").AcumuladoMensual)
                                    End If
                                Else
                                    If AcumuladoDiasImpuestos + DiasCalculo = 0 Then
                                        IMP("CRED").Total = 0
                                    Else
                                        ' As with the tax, mid-month quincenal credit prorates the
                                        ' full monthly fee with no month-to-date subtraction.
                                        IMP("CRED").Total = (CUOTA / DiasMes) * DiasCalculo
                                    End If
                                End If
                            End If
                        Else
                            ' When no credit applies at the projected income, any credit already
                            ' given this month is reversed as a negative amount.
                            IMP("CRED").Total = 0
                            If IMPA("CRED").AcumuladoMensual > 0 Then
                                IMP("CRED").Total = IMPA("CRED").AcumuladoMensual * -1
                            End If
                        End If

                    End If
                Else
                    IMP("IMP1").Total = 0
                    IMP("CRED").Total = 0
                End If
                ' Net tax is tax minus credit. A positive net goes to "51" and a negative net to
                ' "51A".
                SUBS = (IMP("IMP1").Total - IMP("CRED").Total)
                'Asigna en la clave correcta
                If SUBS > 0 Then
                    ' When SUBS is exactly 0, neither branch runs and both concepts keep whatever
                    ' totals they already had.
                    IMP("51").Total = SUBS
                    IMP("51A").Total = 0
                Else
                    If SUBS < 0 Then
                        IMP("51").Total = 0
                        IMP("51A").Total = SUBS
                    End If
                End If
                ' Before month end a negative net is not paid out. Both concepts are cleared and
                ' the credit is set equal to the tax, so the two cancel out.
                If PER.IsMesFin = False And IMP("51A").Total <> 0 Then
                    IMP("51").Total = 0
                    IMP("51A").Total = 0
                    IMP("CRED").Total = IMP("IMP1").Total
                End If
                If PER.IsMesFin = True And IMP("51A").Total < 0 Then
                    IMP("51A").Total = (IMP("51A").Total / DiasMesProyectados) * (IMPA("DVIG").AcumuladoMensual + IMPA("SEPD").AcumuladoMensual + DiasCalculo)
                End If

                ' A manual "51" uses the first non-zero of Cap1, Cap2 and Cap3. If all three are
                ' zero, the computed total stays, but "51A" is still cleared.
                If IMP("51").Capturado Then
                    If IMP("51").Cap1 <> 0 Then
                        IMP("51").Total = IMP("51").Cap1
                    ElseIf IMP("51").Cap2 <> 0 Then
                        IMP("51").Total = IMP("51").Cap2
                    ElseIf IMP("51").Cap3 <> 0 Then
                        IMP("51").Total = IMP("51").Cap3
                    End If
                    IMP("51A").Total = 0
                End If

                ' "51A" is checked after "51", so when both are captured "51A" wins and "51" ends
                ' at 0.
                If IMP("51A").Capturado Then
                    If IMP("51A").Cap1 <> 0 Then
                        IMP("51A").Total = IMP("51A").Cap1
                    ElseIf IMP("51A").Cap2 <> 0 Then
                        IMP("51A").Total = IMP("51A").Cap2
                    ElseIf IMP("51A").Cap3 <> 0 Then
                        IMP("51A").Total = IMP("51A").Cap3
                    End If
                    IMP("51").Total = 0
                End If

            End With
        Catch ex As Exception
            ' After an error the message names the worker. The concept totals may be left partly
            ' updated, and the caller gets no sign of the failure.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' A simpler variant with no projection or proration: it uses this period's "PGR1" as it is.
    ''' Tax and subsidy come from the table named by the period, then the same net split and manual
    ''' overrides apply.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim IMP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PER As CLS_PERIODO = mPERIODO

                Dim PERCEPCIONESPROYECTADAS As Double = IMP("PGR1").Total
                Dim ISPT As Double = 0
                Dim SUBS As Double = 0

                If PERCEPCIONESPROYECTADAS > 0 Then
                    ' The table name comes from the period and is trimmed. When "PGR1" is not
                    ' positive, both results stay 0.
                    ISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, PERCEPCIONESPROYECTADAS)
                    SUBS = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, PERCEPCIONESPROYECTADAS)
                End If
                'Asigna los calculos a las claves
                IMP("IMP1").Total = ISPT
                IMP("CRED").Total = SUBS
                ' Same split as the projected routine: a positive net goes to "51", a negative net
                ' to "51A", and an exact 0 leaves both unchanged.
                Dim subs2 As Double = (IMP("IMP1").Total - IMP("CRED").Total)
                'Asigna en la clave correcta
                If subs2 > 0 Then
                    IMP("51").Total = subs2
                    IMP("51A").Total = 0
                Else
                    If subs2 < 0 Then
                        IMP("51").Total = 0
                        IMP("51A").Total = subs2
                    End If
                End If
                'Asigna por si existen variables manuales
                If IMP("51").Capturado Then
                    ' "51A" is cleared before the captured values are read. If Cap1 to Cap3 are
                    ' all zero, "51" keeps its computed total.
                    IMP("51A").Total = 0
                    If IMP("51").Cap1 <> 0 Then
                        IMP("51").Total = IMP("51").Cap1
                    ElseIf IMP("51").Cap2 <> 0 Then
                        IMP("51").Total = IMP("51").Cap2
                    ElseIf IMP("51").Cap3 <> 0 Then
                        IMP("51").Total = IMP("51").Cap3
                    End If
                End If
                ' Checked last, so a captured "51A" takes precedence over a captured "51".
                If IMP("51A").Capturado Then
                    IMP("51").Total = 0
                    If IMP("51A").Cap1 <> 0 Then
                        IMP("51A").Total = IMP("51A").Cap1
                    ElseIf IMP("51A").Cap2 <> 0 Then
                        IMP("51A").Total = IMP("51A").Cap2
                    ElseIf IMP("51A").Cap3 <> 0 Then
                        IMP("51A").Total = IMP("51A").Cap3
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try


    End Function

#End Region

    ''' <summary>
    ''' Only a captured value sets the total. Without one, "51B" keeps the total from earlier
    ''' routines, and its exempt and taxable parts are always reset to 0.
    ''' </summary>
    Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim iCOL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If iCOL("51B").Capturado Then iCOL("51B").Total = iCOL("51B").Cap1

            iCOL("51B").Exento = 0
            iCOL("51B").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as "51B" for "51C": Cap1 is applied only when captured, and the exempt and
    ''' taxable parts are reset to 0.
    ''' </summary>
    Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim iCOL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If iCOL("51C").Capturado Then iCOL("51C").Total = iCOL("51C").Cap1

            iCOL("51C").Exento = 0
            iCOL("51C").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern for "51D". The more detailed handling of this concept is in
    ''' d_51D_AjusteAnualIspt.
    ''' </summary>
    Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim iCOL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If iCOL("51D").Capturado Then iCOL("51D").Total = iCOL("51D").Cap1

            iCOL("51D").Exento = 0
            iCOL("51D").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes extra tax on annual payments (concepts 30, 21 and 29). Each amount is spread over a
    ''' 30-day month and added to the monthly salary. The tax on that sum minus the tax on the
    ''' salary alone gives an effective rate, and that rate is applied to the whole amount. The
    ''' three results go into "51B".
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' There is one calculator for the base salary, one for concept 30, and one shared by
        ' concepts 21 and 29. The shared one is reused, so its ISPT is overwritten each time.
        Dim isptSdi As New CLS_IMPUESTOS
        Dim inc_isptSdi As New CLS_IMPUESTOS
        Dim inc_isptSdiMonto As New CLS_IMPUESTOS

        Try
            Dim iCOL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim DiasMes As Integer = 30

            ' Monthly base salary: for example, a daily salary of 300 gives 9000.
            Dim sdi As Double = mTRABAJADOR.SueldoDiario * DiasMes
            isptSdi.CalculoReglamento113_(sdi)

            Dim isrPERCEP As Double
            Dim isrGRAT As Double
            Dim isrPREVIS As Double

            Dim Perceps As Double
            Dim Incremento As Double
            Dim IncrementoPercep As Double
            Dim Incremento_ISR As Double
            Dim PorcentajeAplicar As Double

            Dim Monto As Double
            Dim IncrementoMonto As Double
            Dim IncrementoSdi As Double

            ' Concept 30 adds tax only when its calculation type is set to the regulation method.
            If iCOL("30").Reglamento = EnumTipoCalculoISPT.Reglamento Then
                If iCOL("51B").Capturado Then
                    isrPERCEP = iCOL("51B").Cap1
                Else

                    If iCOL("51D").Capturado Then
                        ' A captured "51D" supplies the amount only when Cap3 marks a perceptions
                        ' difference. With any other Cap3, isrPERCEP stays 0.
                        If iCOL("51D").Cap3 = EnumTipoAjusteAnual.DiferenciaPerceps Then
                            isrPERCEP = iCOL("51D").Cap1
                        End If
                    Else
                        ' Only the taxable part counts: the total minus the exempt concept "EX30".
                        Perceps = (iCOL("30").Total - iCOL("EX30").Total)
                        ' Example: taxable 3650 gives 3650 / 365 x 30 = 300, so the increased
                        ' income is 9300. If the tax on 9300 exceeds the tax on 9000 by 33, the
                        ' rate is 0.11 and isrPERCEP is 3650 x 0.11 = 401.50.
                        Incremento = Perceps / 365 * DiasMes
                        IncrementoPercep = sdi + (Incremento)
                        inc_isptSdi.CalculoReglamento113_(IncrementoPercep)
                        Incremento_ISR = inc_isptSdi.ISPT - isptSdi.ISPT
                        ' A zero increment would divide by zero, so the tax for it is set to 0.
                        If Incremento <> 0 Then
                            PorcentajeAplicar = Incremento_ISR / Incremento
                            isrPERCEP = Perceps * PorcentajeAplicar
                        Else
                            isrPERCEP = 0
                        End If

                    End If
                End If

            Else
                isrPERCEP = 0
            End If

            If iCOL("21").Reglamento = EnumTipoCalculoISPT.Reglamento Then
                ' Gratification: the taxable part of concept 21 goes through the same
                ' marginal-rate steps.
                Monto = (iCOL("21").Total - iCOL("EX21").Total)
                IncrementoMonto = Monto / 365 * DiasMes
                IncrementoSdi = sdi + (IncrementoMonto)
                inc_isptSdiMonto.CalculoReglamento113_(IncrementoSdi)
                Incremento_ISR = inc_isptSdiMonto.ISPT - isptSdi.ISPT
                If IncrementoMonto <> 0 Then
                    PorcentajeAplicar = Incremento_ISR / IncrementoMonto
                    isrGRAT = Monto * PorcentajeAplicar
                Else
                    isrGRAT = 0
                End If
            Else
                isrGRAT = 0
            End If

            If iCOL("29").Reglamento = EnumTipoCalculoISPT.Reglamento Then
                ' Concept 29 uses its full total, with no exempt amount subtracted.
                Monto = (iCOL("29").Total)
                IncrementoMonto = Monto / 365 * DiasMes
                IncrementoSdi = sdi + (IncrementoMonto)
                inc_isptSdiMonto.CalculoReglamento113_(IncrementoSdi)
                Incremento_ISR = inc_isptSdiMonto.ISPT - isptSdi.ISPT
                If IncrementoMonto <> 0 Then
                    PorcentajeAplicar = Incremento_ISR / IncrementoMonto
                    isrPREVIS = Monto * PorcentajeAplicar
                Else
                    isrPREVIS = 0
                End If
            Else
                isrPREVIS = 0
            End If


            If iCOL("51B").Capturado Then
                iCOL("51B").Total = iCOL("51B").Cap1
            Else
                ' The sum of the three parts becomes "51B", with negative results floored at 0.
                iCOL("51B").Total = isrPERCEP + isrGRAT + isrPREVIS
                If iCOL("51B").Total < 0 Then iCOL("51B").Total = 0
            End If

            ' In a period with IsEspecial set and IsEspecial2 not set, the regular tax concepts
            ' are cleared, so only "51B" carries tax.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                iCOL("51A").Total = 0
                iCOL("51").Total = 0
                iCOL("IMP1").Total = 0
                iCOL("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured "51D" is changed. With Cap3 at 0 the total is Cap1; with any other Cap3 the
    ''' total is set to 0.01. When not captured, the concept is left untouched.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim IMP As CLS_CONCEPTO = mCONCEPTOS("51D")
            If IMP.Capturado Then
                If IMP.Cap3 = 0 Then
                    IMP.Total = IMP.Cap1
                Else
                    IMP.Total = 0.01
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

#Region "Calculo Imss"
    ''' <summary>
    ''' Computes the social security quota for concept "52" from the integrated salary, day counts
    ''' adjusted for incapacity and absences, and rates from a table row chosen by date. A captured
    ''' value replaces the computation.
    ''' </summary>
    Overridable Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim xFalta As Integer
            Dim Dias As Integer
            Dim DiasFalta As Integer
            Dim IMSS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Uni_Medic_Famil As Integer
            Dim Prest_Dinero As Integer
            Dim Rem_Seg_Vida As Integer
            Dim Rem_Seg_Inv As Integer
            Dim Rietro As Integer

            ' This parameter is the unit for every threshold below: the minimum check, the
            ' three-unit excess and the caps of ivst and cvst units.
            Dim DF_mFALTASC As Double = gPARAMS02.SalarioMinimoDf

            Dim Sueldo_Min As Double
            Sueldo_Min = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            Dim DiasMesReal As Integer

            ' Calendar days in the month of the period's start date, used only to add the extra
            ' day for 31-day months.
            DiasMesReal = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            xFalta = mANUALES("DAUS").AcumuladoMensual
            xFalta = xFalta - (mANUALES("DINCAP").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual)
            If Dias >= 7 Then
                xFalta = xFalta - 7
            Else
                xFalta = 0
            End If

            DiasFalta = IMSS("DAUS").Total
            DiasFalta = DiasFalta - (IMSS("DINCAP").Total + IMSS("DIASM").Total + IMSS("DIAST").Total)
            Dim xFaltaAcum As Integer = (xFalta + DiasFalta)
            xFaltaAcum = IIf(xFaltaAcum < 0, 0, xFaltaAcum)

            Dim AcumDiasIMSS As Integer
            ' Contributing days are this period's valid days plus pending days.
            AcumDiasIMSS = IMSS("DVIG").Total + IMSS("DPEND").Total

            Dim ConfianzaPerido As Integer
            ConfianzaPerido = 0

            ' One extra day is added when all of these hold: a 31-day month, a category starting
            ' with "Q" or "M", the month-end period, worker category "C", and the PagoConfianza
            ' parameter on. For example, 15 days become 16.
            If DiasMesReal = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                ConfianzaPerido = 1
            End If

            Dim iCol As CLS_CONCEPTO = mCONCEPTOS("52")
            AcumDiasIMSS = AcumDiasIMSS + ConfianzaPerido

            ' The first three day counts leave out incapacity and the other two day concepts. The
            ' last two also leave out absence days. Example: 16 days, 2 incapacity and 1 absence
            ' give 14 and 13.
            Uni_Medic_Famil = AcumDiasIMSS - (IMSS("DINCAP").Total + IMSS("DIASM").Total + IMSS("DIAST").Total)
            Prest_Dinero = AcumDiasIMSS - (IMSS("DINCAP").Total + IMSS("DIASM").Total + IMSS("DIAST").Total)
            Rem_Seg_Vida = AcumDiasIMSS - (IMSS("DINCAP").Total + IMSS("DIASM").Total + IMSS("DIAST").Total)

            Rem_Seg_Inv = AcumDiasIMSS - DiasFalta - (IMSS("DINCAP").Total + IMSS("DIASM").Total + IMSS("DIAST").Total)
            Rietro = AcumDiasIMSS - DiasFalta - (IMSS("DINCAP").Total + IMSS("DIASM").Total + IMSS("DIAST").Total)

            ' Negative day counts are floored at 0, so no contribution can turn negative because
            ' of days.
            Uni_Medic_Famil = IIf(Uni_Medic_Famil < 0, 0, Uni_Medic_Famil)
            Prest_Dinero = IIf(Prest_Dinero < 0, 0, Prest_Dinero)
            Rem_Seg_Vida = IIf(Rem_Seg_Vida < 0, 0, Rem_Seg_Vida)
            Rem_Seg_Inv = IIf(Rem_Seg_Inv < 0, 0, Rem_Seg_Inv)
            Rietro = IIf(Rietro < 0, 0, Rietro)

            ' A manual value uses the first non-zero of Cap1, Cap2 and Cap3, and only Cap1 is also
            ' added to "DNOM". With all three at zero, the total is 0.
            If iCol.Capturado Then
                If iCol.Cap1 <> 0 Then
                    iCol.Total = iCol.Cap1
                    mCONCEPTOS("DNOM").Total += iCol.Cap1
                ElseIf iCol.Cap2 <> 0 Then
                    iCol.Total = iCol.Cap2
                ElseIf iCol.Cap3 <> 0 Then
                    iCol.Total = iCol.Cap3
                Else
                    iCol.Total = 0
                End If
            Else

                ' Workers below 1.0452 times the unit get a quota of 0.
                If mTRABAJADOR.SueldoDiario < DF_mFALTASC * 1.0452 Then
                    IMSS("52").Total = 0
                Else
                    Dim PRIMA_PROM_PRIMA_VACACIONAL As Double
                    PRIMA_PROM_PRIMA_VACACIONAL = ((IMSS("DVAC").Total * IMSS("21").Total) + IMSS("30").Total) / 365
                    Dim PRIMA_PROM_AGUINALDO As Double
                    PRIMA_PROM_AGUINALDO = (IMSS("10").Total + IMSS("19").Total + IMSS("18").Total + IMSS("17").Total + IMSS("45").Total) / AcumDiasIMSS

                    Dim SDI As Double
                    Dim dr_Primas_Riesgo As DataRow
                    Dim drFilter As DataRow()
                    Dim Prima_Riesg_Trabaj As Double
                    Dim Cuota_Fija As Double
                    Dim Excedenet_3_Umas As Double
                    Dim Prest_Dinero_Pens As Double
                    Dim Invalidez_Vida As Double
                    Dim Cesantia_Vejez As Double

                    Dim Patron_Cesantia_Vejez As Double
                    Dim Patron_Guarderias As Double
                    Dim Patron_Invalidez_Vida As Double, Cuota_Patronal As Double
                    Dim cvst As Integer, ivst As Integer

                    SDI = mTRABAJADOR.SueldoIntegrado

                    ' Rates are chosen by the period's start date, taking the newest row in force
                    ' then. With no row, every rate stays 0 and so does every contribution.
                    drFilter = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaInicial & "'", "FECHA DESC")
                    If drFilter.Length > 0 Then
                        dr_Primas_Riesgo = drFilter(0)
                        ' A NULL column is read as rate 0, so that contribution becomes 0.
                        Prima_Riesg_Trabaj = IIf(IsDBNull(dr_Primas_Riesgo.Item("cpt")) = False, dr_Primas_Riesgo.Item("cpt"), 0)
                        Invalidez_Vida = IIf(IsDBNull(dr_Primas_Riesgo.Item("pdt")) = False, dr_Primas_Riesgo.Item("pdt"), 0)
                        Cesantia_Vejez = IIf(IsDBNull(dr_Primas_Riesgo.Item("crpt")) = False, dr_Primas_Riesgo.Item("crpt"), 0)
                        Cuota_Patronal = IIf(IsDBNull(dr_Primas_Riesgo.Item("ivt")) = False, dr_Primas_Riesgo.Item("ivt"), 0)
                        Cuota_Fija = IIf(IsDBNull(dr_Primas_Riesgo.Item("cvt")) = False, dr_Primas_Riesgo.Item("cvt"), 0)
                        ' cvst and ivst are multiples of the unit that cap the salary base for the
                        ' last two contributions.
                        cvst = IIf(IsDBNull(dr_Primas_Riesgo.Item("cvst")) = False, dr_Primas_Riesgo.Item("cvst"), 0)
                        ivst = IIf(IsDBNull(dr_Primas_Riesgo.Item("ivst")) = False, dr_Primas_Riesgo.Item("ivst"), 0)
                    End If

                    ' Only salary above three units counts. Example: SDI 500, unit 100, rate 0.4
                    ' and 14 days give 200 x 0.004 x 14 = 11.20. A negative result is floored at
                    ' 0.
                    Excedenet_3_Umas = (SDI - (DF_mFALTASC * 3)) * (Prima_Riesg_Trabaj / 100) * Uni_Medic_Famil

                    If Excedenet_3_Umas < 0 Then
                        Excedenet_3_Umas = 0
                    End If

                    ' These two contributions apply their rates to the full integrated salary,
                    ' times their day counts.
                    Prest_Dinero_Pens = (SDI * (Invalidez_Vida / 100)) * Prest_Dinero
                    Patron_Cesantia_Vejez = (SDI * (Cesantia_Vejez / 100)) * Rem_Seg_Vida

                    ' The salary base is capped at ivst units. Example: with ivst 25 and unit 100,
                    ' a salary of 3000 is charged on 2500.
                    If mTRABAJADOR.SueldoIntegrado >= ivst * DF_mFALTASC Then
                        Patron_Invalidez_Vida = (DF_mFALTASC * ivst) * (Cuota_Patronal / 100) * Rem_Seg_Inv
                    Else
                        Patron_Invalidez_Vida = (mTRABAJADOR.SueldoIntegrado * (Cuota_Patronal / 100)) * Rem_Seg_Inv
                    End If

                    ' Same cap with cvst units, applied to the last day count.
                    If mTRABAJADOR.SueldoIntegrado >= cvst * DF_mFALTASC Then
                        Patron_Guarderias = (DF_mFALTASC * cvst) * (Cuota_Fija / 100) * Rietro
                    Else
                        Patron_Guarderias = (mTRABAJADOR.SueldoIntegrado * (Cuota_Fija / 100)) * Rietro
                    End If

                    If Excedenet_3_Umas < 0 Then
                        Excedenet_3_Umas = 0
                    End If

                    ' "52" holds all five parts. "52A" holds only the two capped parts.
                    IMSS("52").Total = Excedenet_3_Umas + Prest_Dinero_Pens + Patron_Cesantia_Vejez + Patron_Invalidez_Vida + Patron_Guarderias
                    IMSS("52A").Total = Patron_Invalidez_Vida + Patron_Guarderias

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The social welfare cost is 5% of "PERC" unless captured. For example, PERC 10000 gives 500.
    ''' </summary>
    Function d_52S_COSTOPREVSOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim iCOL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mTRABAJADOR
                Dim PER As CLS_PERIODO = mPERIODO

                ' The total is reset first, so a captured value without a Cap1 entry still ends at
                ' Cap1.
                iCOL("52S").Total = 0

                If iCOL("52S").Capturado Then
                    iCOL("52S").Total = iCOL("52S").Cap1
                Else
                    iCOL("52S").Total = iCOL("PERC").Total * 0.05
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_52S_COSTOPREVSOCIAL_ : " & ex.Message)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Same pattern as "51B": a captured Cap1 sets the total, and the exempt and taxable parts are
    ''' always reset to 0.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim iCOL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If iCOL("53A").Capturado Then iCOL("53A").Total = iCOL("53A").Cap1

            iCOL("53A").Exento = 0
            iCOL("53A").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' "54" and its twin "54A" both copy concept 42, so "42" must be computed before this runs.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim iCOL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PER As CLS_PERIODO = mPERIODO

            If iCOL("54").Capturado Then
                ' When captured with Cap1 at 0, both totals are left as they were.
                If iCOL("54").Cap1 <> 0 Then
                    iCOL("54").Total = iCOL("54").Cap1
                    iCOL("54A").Total = iCOL("54").Cap1
                End If
            Else
                iCOL("54").Total = iCOL("42").Total
                iCOL("54A").Total = iCOL("42").Total

                ' Payroll type 6 clears the computed savings. Captured values are not affected by
                ' this check.
                If PER.TipoNomina = 6 Then
                    iCOL("54").Total = 0
                    iCOL("54A").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

#End Region

End Class
