' Calculates a worker's tax withholding for one payroll period by writing totals into the period's
' concept collection. Four overridable variants share one pattern. Each builds a taxable base from
' the PGR1 concept and looks up a bracket row in CLS_TABLAS_IMPUESTOS by that amount. It computes
' tax as (base − LimiteInferior) × Excedente% + CuotaFija, and the CRED credit from the third
' table's CuotaFija. It nets IMP1 − CRED into concept "51" when positive or "51A" when negative.
' CONCEPTOS holds the current period in place, and ANUALES supplies month-to-date AcumuladoMensual
' amounts that three variants subtract or project against. Captured values (Cap1, then Cap2, then
' Cap3) override computed totals, and the later 51A override zeroes 51.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_VALRERO
    Implements I_FORMULARIO

#Region "FORMULAS"
#Region "IMPUESTOS"
    ''' <summary>
    ''' Projects the month's taxable income by adding the daily salary for the days still to come in
    ''' the month, taxes that monthly figure, and subtracts tax and credit already accumulated this
    ''' month so the current period carries only the difference. At month end the net result is
    ''' prorated by the days actually worked.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'COMO SE ESTAN INCLUYENDO LOS DIAS ADICIONALES EN EL PROMEDIAR ENTONCES SE 
        'DEBEN PROYECTAR EN FORMA DIFERENTE
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim RealSecuencias As Integer
            Dim PeriodosRestantes As Integer
            Dim PeriodosTotal As Integer
            Dim TotalDias As Integer
            Dim Dias As Integer
            Dim DiasMes As Integer
            Dim TotalGravable As Double
            Dim LimiteInferior As Double
            Dim MargenGravable As Double
            Dim CuotaFija As Double
            Dim Impuesto As Double
            Dim SaldoMes As Double
            Dim TablaISPT As CLS_TABLAS_IMPUESTOS
            Dim TablaIMPT As CLS_TABLAS_IMPUESTOS
            Dim TablaSUBS As CLS_TABLAS_IMPUESTOS
            ' Periods left in the month including the current one, e.g. 4 sequences with the
            ' current being 2 gives 3.
            RealSecuencias = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
            ' TotalDias and PeriodosTotal are Integers, so fractional day totals are rounded on
            ' assignment.
            TotalDias = CONCEPTOS("DVIG").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DVAC").Total
            PeriodosTotal = TotalDias + ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual
            ' Guards against a current sequence past the month's count, so the projection never
            ' goes negative.
            If RealSecuencias <= 0 Then RealSecuencias = 1
            Dim TipoPeriodo As Integer
            TipoPeriodo = PERIODO.TipoNomina
            ' For payroll type 6 the step is this period's own day count instead of a fixed 7 or
            ' 15, which changes both the projected days and the type 6 branch further down.
            If TipoPeriodo.ToString.Trim <> "6" Then
                PeriodosRestantes = IIf(PERIODO.Categoria = "SEMANAL", 7, 15)
            Else
                PeriodosRestantes = TotalDias
            End If
            ' Projected days exclude the current period, whose pay is already in PGR1: 3 weekly
            ' periods left give 21 − 7 = 14 days. At month end nothing is projected. DiasMes on
            ' the next statement is the month's full length in these fixed steps, e.g. 4 × 7 = 28.
            Dias = IIf(PERIODO.IsMesFin, 0, RealSecuencias * PeriodosRestantes)
            If Dias > 0 Then Dias = Dias - PeriodosRestantes
            'Considera las primas no gravadas
            DiasMes = PERIODO.SecuenciasMes * IIf(PERIODO.Categoria = "SEMANAL", 7, 15)
            ' A captured PGR1 replaces the total and is taxed as is, without accumulated income or
            ' projected salary.
            If CONCEPTOS("PGR1").Capturado Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                TotalGravable = CONCEPTOS("PGR1").Total
            Else
                ' Example: PGR1 2100, accumulated 4200 and daily salary 300 for 14 days give a
                ' monthly base of 2100 + 4200 + 4200 = 10500.
                TotalGravable = CONCEPTOS("PGR1").Total + ANUALES("PGR1").AcumuladoMensual + (TRABAJADOR.SueldoDiario * Dias)
            End If
            ' With no taxable income this period, the bracket lookup is skipped and tax and
            ' credits are cleared.
            If CONCEPTOS("PGR1").Total > 0 Then

                'Buscar Tabla
                TablaISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TotalGravable)
                TablaIMPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TotalGravable)
                TablaSUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TotalGravable)
                If CONCEPTOS("IMP1").Capturado Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                Else
                    ' Excedente is a percentage, so 10 becomes 0.10; a base of 10500 over a lower
                    ' limit of 9000 gives 150 + CuotaFija.
                    LimiteInferior = TablaISPT.LimiteInferior
                    CuotaFija = TablaISPT.CuotaFija
                    MargenGravable = (TablaISPT.Excedente / 100)
                    Impuesto = ((TotalGravable - LimiteInferior) * MargenGravable) + CuotaFija
                    ' Tax already withheld this month is removed so the period carries only the
                    ' remaining monthly tax.
                    CONCEPTOS("IMP1").Total = Impuesto - ANUALES("IMP1").AcumuladoMensual
                End If

                If CONCEPTOS("CRED").Capturado Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                Else
                    ' The credit is the fixed amount from the third table for the same monthly
                    ' base, less credit already granted this month.
                    CuotaFija = TablaSUBS.CuotaFija
                    CONCEPTOS("CRED").Total = CuotaFija - ANUALES("CRED").AcumuladoMensual
                End If
            Else
                ' SUBS is cleared only on this branch; when PGR1 is positive it keeps whatever
                ' value it had.
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
                CONCEPTOS("SUBS").Total = 0
            End If
            ' When the balance is exactly zero neither branch runs, so 51 and 51A keep their
            ' previous values.
            SaldoMes = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total
            If SaldoMes > 0 Then
                If Not PERIODO.IsMesFin Then
                    CONCEPTOS("51").Total = SaldoMes - ANUALES("51A").AcumuladoMensual
                Else
                    ' At month end the remainder is prorated by days present, e.g. DiasMes 28,
                    ' PeriodosTotal 28 and DAUS 2 scale it by 26/28.
                    CONCEPTOS("51").Total = (SaldoMes - ANUALES("51A").AcumuladoMensual) / DiasMes * (PeriodosTotal - CONCEPTOS("DAUS").Total)
                End If
                CONCEPTOS("51A").Total = 0
            ElseIf SaldoMes < 0 Then
                If Not PERIODO.IsMesFin Then
                    If PERIODO.TipoNomina.ToString.Trim <> "6" Then
                        ' Outside month end a negative balance is passed through unchanged, except
                        ' for type 6 payrolls, which scale it by this period's days present over
                        ' its total days.
                        CONCEPTOS("51A").Total = SaldoMes
                    Else
                        CONCEPTOS("51A").Total = SaldoMes / TotalDias * (TotalDias - CONCEPTOS("DAUS").Total)
                    End If
                Else
                    ' The month-end negative balance is prorated the same way as the positive one,
                    ' over the month's days less DAUS.
                    CONCEPTOS("51A").Total = SaldoMes / DiasMes * (PeriodosTotal - CONCEPTOS("DAUS").Total)
                End If
                CONCEPTOS("51").Total = 0
            End If
            '''''''''''''''''''' CONCEPTOS CAPTURADOS '''''''''''''''''''''
            If CONCEPTOS("51").Capturado Then
                ' Captured overrides take the first nonzero of Cap1, Cap2, Cap3; if all three are
                ' zero the computed total stays but 51A is still cleared.
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If
                CONCEPTOS("51A").Total = 0
            End If
            ' Runs after the 51 override, so when both concepts are captured 51A wins and 51 ends
            ' at zero.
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
            ' Errors are shown in a message box and not rethrown, so any totals written before the
            ' failure stay in CONCEPTOS.
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the monthly tax and credit like d_51_ISPT_Proyecta, but outside month end it
    ''' charges only this period's day share of the remaining monthly amount, and it never pays out
    ''' a negative balance before the month closes.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'COMO SE ESTAN INCLUYENDO LOS DIAS ADICIONALES EN EL PROMEDIAR ENTONCES SE 
        'DEBEN PROYECTAR EN FORMA DIFERENTE
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim RealSecuencias As Double
            Dim Dias As Double
            Dim Dias2 As Double
            Dim VAC As Double
            Dim _DIAS As Integer
            Dim _DIAS2 As Integer
            Dim TotalGravable As Double
            Dim LimiteInferior As Double
            Dim MargenGravable As Double
            Dim CuotaFija As Double
            Dim Impuesto As Double
            Dim SaldoMes As Double
            Dim TablaISPT As CLS_TABLAS_IMPUESTOS
            Dim TablaIMPT As CLS_TABLAS_IMPUESTOS
            Dim TablaSUBS As CLS_TABLAS_IMPUESTOS
            ' Held as Double so the later divisions by Dias2 are not truncated.
            RealSecuencias = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
            If RealSecuencias <= 0 Then RealSecuencias = 1

            _DIAS = IIf(PERIODO.Categoria = "SEMANAL", 7, 15)
            ' Dias excludes the current period and feeds the projected salary; Dias2 on the next
            ' line keeps it and is the divisor for the per-day share, e.g. 3 weekly periods left
            ' give Dias 14 and Dias2 21.
            Dias = IIf(PERIODO.IsMesFin, 0, RealSecuencias * _DIAS)
            If Dias > 0 Then Dias -= _DIAS
            Dias2 = IIf(PERIODO.IsMesFin, 0, RealSecuencias * _DIAS)
            ' Full month in fixed steps, used only for the month-end proration of a negative
            ' balance.
            _DIAS2 = PERIODO.SecuenciasMes * _DIAS
            ' VAC is this period's DVIG, SEPD and DVAC days, the multiplier for the period's
            ' share.
            VAC = CONCEPTOS("DVIG").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DVAC").Total
            Dim PeriodosTotal As Integer
            ' PeriodosTotal already includes VAC, so the zero checks below fire only when no days
            ' were counted this period or earlier in the month.
            PeriodosTotal = VAC + ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual
            'Considera las primas no gravadas
            If CONCEPTOS("PGR1").Capturado Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                TotalGravable = CONCEPTOS("PGR1").Total
            Else
                TotalGravable = CONCEPTOS("PGR1").Total + ANUALES("PGR1").AcumuladoMensual + (TRABAJADOR.SueldoDiario * Dias)
            End If
            If CONCEPTOS("PGR1").Total > 0 Then
                'Buscar Tabla
                TablaISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TotalGravable)
                TablaIMPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TotalGravable)
                TablaSUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TotalGravable)
                If CONCEPTOS("IMP1").Capturado Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                Else
                    LimiteInferior = TablaISPT.LimiteInferior
                    CuotaFija = TablaISPT.CuotaFija
                    MargenGravable = (TablaISPT.Excedente / 100)
                    Impuesto = ((TotalGravable - LimiteInferior) * MargenGravable) + CuotaFija
                    ' Only SEMANAL and QUINCENAL categories set IMP1 here; any other category
                    ' leaves its previous total.
                    If PERIODO.Categoria = "SEMANAL" Then
                        If PERIODO.IsMesFin Then
                            If PeriodosTotal + VAC = 0 Then
                                CONCEPTOS("IMP1").Total = 0
                            Else
                                CONCEPTOS("IMP1").Total = (Impuesto - ANUALES("IMP1").AcumuladoMensual)
                            End If
                        Else
                            If PeriodosTotal + VAC = 0 Then
                                CONCEPTOS("IMP1").Total = 0
                            Else
                                ' Example: monthly tax 800, already withheld 200, Dias2 21 and VAC
                                ' 7 give (800 − 200) / 21 × 7 = 200.
                                CONCEPTOS("IMP1").Total = ((Impuesto - ANUALES("IMP1").AcumuladoMensual) / Dias2) * VAC
                            End If
                        End If
                    End If
                    If PERIODO.Categoria = "QUINCENAL" Then
                        If PERIODO.IsMesFin Then
                            If PeriodosTotal + VAC = 0 Then
                                CONCEPTOS("IMP1").Total = 0
                            Else
                                CONCEPTOS("IMP1").Total = (Impuesto - ANUALES("IMP1").AcumuladoMensual)
                            End If
                        Else
                            If PeriodosTotal + VAC = 0 Then
                                CONCEPTOS("IMP1").Total = 0
                            Else
                                ' The QUINCENAL mid-month share is taken from the full monthly tax
                                ' without subtracting the accumulated IMP1.
                                CONCEPTOS("IMP1").Total = (Impuesto / Dias2) * VAC
                            End If
                        End If
                    End If
                End If
                If CONCEPTOS("CRED").Capturado Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                Else
                    CuotaFija = TablaSUBS.CuotaFija
                    ' CRED follows the same category and month-end split as IMP1, scaled by VAC
                    ' over Dias2 outside month end.
                    If CuotaFija > 0 Then
                        If PERIODO.Categoria = "SEMANAL" Then
                            If PERIODO.IsMesFin Then
                                If PeriodosTotal + VAC = 0 Then
                                    CONCEPTOS("CRED").Total = 0
                                Else
                                    CONCEPTOS("CRED").Total = CuotaFija - ANUALES("CRED").AcumuladoMensual
                                End If
                            Else
                                If PeriodosTotal + VAC = 0 Then
                                    CONCEPTOS("CRED").Total = 0
                                Else
                                    CONCEPTOS("CRED").Total = ((CuotaFija - ANUALES("CRED").AcumuladoMensual) / Dias2) * VAC
                                End If
                            End If
                        End If
                        If PERIODO.Categoria = "QUINCENAL" Then
                            If PERIODO.IsMesFin Then
                                If PeriodosTotal + VAC = 0 Then
                                    CONCEPTOS("CRED").Total = 0
                                Else
                                    CONCEPTOS("CRED").Total = CuotaFija - ANUALES("CRED").AcumuladoMensual
                                End If
                            Else
                                If PeriodosTotal + VAC = 0 Then
                                    CONCEPTOS("CRED").Total = 0
                                Else
                                    CONCEPTOS("CRED").Total = (CuotaFija / Dias2) * VAC
                                End If
                            End If
                        End If
                    Else
                        CONCEPTOS("CRED").Total = 0
                        ' With no credit for the projected base, a credit already granted this
                        ' month is reversed by charging it back as a negative CRED.
                        If ANUALES("CRED").AcumuladoMensual > 0 Then
                            CONCEPTOS("CRED").Total = ANUALES("CRED").AcumuladoMensual * (-1)
                        End If
                    End If
                End If
            Else
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
            End If
            ' SUBS plays no part in this balance, and a zero balance leaves 51 and 51A unchanged.
            SaldoMes = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total
            If SaldoMes > 0 Then
                CONCEPTOS("51").Total = SaldoMes
                CONCEPTOS("51A").Total = 0
            ElseIf SaldoMes < 0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = SaldoMes
            End If
            ' Outside month end a negative balance is not paid: both results are cleared and CRED
            ' is set equal to IMP1, so their net for the period is zero.
            If Not PERIODO.IsMesFin And CONCEPTOS("51A").Total <> 0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = 0
                CONCEPTOS("CRED").Total = CONCEPTOS("IMP1").Total
            End If
            If PERIODO.IsMesFin And CONCEPTOS("51A").Total < 0 Then
                ' At month end a negative balance is prorated over the month's days by accumulated
                ' DVIG, SEPD and DVAC plus this period's days, e.g. -120 / 28 * 21 = -90.
                CONCEPTOS("51A").Total = (CONCEPTOS("51A").Total / _DIAS2) * (ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual + VAC)
            End If
            ' Same override order as in d_51_ISPT_Proyecta: 51 first, then 51A, which clears 51 if
            ' it is captured.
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
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Taxes the period by scaling its income to a month of gParams02.DiasProyecta days, applying
    ''' the monthly table, then scaling tax and credit back to the days worked. Month-to-date
    ''' amounts are not used, so each period stands alone.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaDiasFijos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim Dias As Double
            Dim TotalDias As Double
            Dim TotalGravable As Double
            Dim LimiteInferior As Double
            Dim Excedente As Double
            Dim MargenGravable As Double
            Dim CuotaFija As Double
            Dim Impuesto As Double
            Dim Subsidio As Double
            Dim Impuesto2 As Double
            Dim Subsidio2 As Double
            Dim SaldoFavor As Double
            Dim SaldoMes As Double
            Dim TablaISPT As CLS_TABLAS_IMPUESTOS
            Dim TablaIMPT As CLS_TABLAS_IMPUESTOS
            Dim TablaSUBS As CLS_TABLAS_IMPUESTOS
            Dim PeriodosMes As Double
            ' Both the scale-up of income and the scale-down of tax and credit divide by this
            ' value.
            PeriodosMes = gPARAMS02.DiasProyecta
            ' Days worked are the sum of six day concepts less absences (DAUS), e.g. 7 + 0 + 0 + 0
            ' + 0 + 0 − 1 = 6.
            TotalDias = CONCEPTOS("DVIG").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("DVAC").Total
            TotalDias = TotalDias + CONCEPTOS("DIASC").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DFXV").Total
            TotalDias = TotalDias - CONCEPTOS("DAUS").Total
            If CONCEPTOS("PGR1").Total > 0 Then
                ' Example: PGR1 3500 over 7 days with 30.4 days per month gives 500 × 30.4 =
                ' 15200; with zero or negative days the base is 0.
                TotalGravable = IIf(TotalDias > 0, ((CONCEPTOS("PGR1").Total / TotalDias) * PeriodosMes), 0)
                ' These PGR1 overrides do not check Capturado. A nonzero cap becomes the monthly
                ' base directly, yet the tax is still scaled by TotalDias over PeriodosMes.
                If CONCEPTOS("PGR1").Cap1 <> 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                    TotalGravable = CONCEPTOS("PGR1").Total
                ElseIf CONCEPTOS("PGR1").Cap2 <> 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2
                    TotalGravable = CONCEPTOS("PGR1").Total
                ElseIf CONCEPTOS("PGR1").Cap3 <> 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3
                    TotalGravable = CONCEPTOS("PGR1").Total
                End If
                'Buscar Tablas
                TablaISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TotalGravable)
                TablaIMPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TotalGravable)
                TablaSUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TotalGravable)
                LimiteInferior = TablaISPT.LimiteInferior
                CuotaFija = TablaISPT.CuotaFija
                MargenGravable = (TablaISPT.Excedente / 100)
                Impuesto = ((TotalGravable - LimiteInferior) * MargenGravable) + CuotaFija
                ' Monthly tax back to the period, e.g. 1520 / 30.4 × 7 = 350.
                Impuesto = (Impuesto / PeriodosMes) * TotalDias
                CONCEPTOS("IMP1").Total = Impuesto
                ' A captured IMP1 replaces the computed tax with the first nonzero of Cap1, Cap2,
                ' Cap3.
                If CONCEPTOS("IMP1").Capturado Then
                    If CONCEPTOS("IMP1").Cap1 <> 0 Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                    ElseIf CONCEPTOS("IMP1").Cap2 <> 0 Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap2
                    ElseIf CONCEPTOS("IMP1").Cap3 <> 0 Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap3
                    End If
                End If
                ' SUBS is always zero here, so the balance below is IMP1 − CRED.
                CONCEPTOS("SUBS").Total = 0
                CuotaFija = TablaSUBS.CuotaFija
                ' The credit is scaled to days worked the same way as the tax.
                CuotaFija = (CuotaFija / PeriodosMes) * TotalDias
                CONCEPTOS("CRED").Total = CuotaFija
                ' As with PGR1, CRED overrides apply whenever a cap is nonzero, without a
                ' Capturado check.
                If CONCEPTOS("CRED").Cap1 <> 0 Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                ElseIf CONCEPTOS("CRED").Cap2 <> 0 Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap2
                ElseIf CONCEPTOS("CRED").Cap3 <> 0 Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap3
                End If
            Else
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("SUBS").Total = 0
                CONCEPTOS("CRED").Total = 0
            End If
            ' A zero balance leaves 51 and 51A with their previous values.
            SaldoMes = CONCEPTOS("IMP1").Total - (CONCEPTOS("SUBS").Total + CONCEPTOS("CRED").Total)
            If SaldoMes > 0 Then
                CONCEPTOS("51").Total = SaldoMes
                CONCEPTOS("51A").Total = 0
            ElseIf SaldoMes < 0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = SaldoMes
            End If
            ' Here the opposite concept is cleared before the cap is applied, so the result
            ' matches the other variants: 51A captured wins.
            If CONCEPTOS("51").Capturado Then
                CONCEPTOS("51A").Total = 0
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If
            End If
            If CONCEPTOS("51A").Capturado Then
                CONCEPTOS("51").Total = 0
                If CONCEPTOS("51A").Cap1 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaDiasFijos (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Compares tax on the projected monthly income with tax on income earned so far in the month.
    ''' Outside month end, the period carries the difference; at month end, it carries the projected
    ''' tax less what was already withheld. When no days have accumulated yet, it prorates by the
    ''' period's days.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProporcionInversa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim RealSecuencias As Integer
            Dim PeriodosRestantes As Integer
            Dim PeriodosTotal As Integer
            Dim TotalDias As Integer
            Dim Dias As Integer
            Dim DiasMes As Integer
            Dim DiasPeriodo As Integer
            Dim TotalGravable As Double
            Dim LimiteInferior As Double
            Dim Excedente As Double
            Dim MargenGravable As Double
            Dim CuotaFija As Double
            Dim Impuesto As Double
            Dim Subsidio As Double
            Dim Impuesto2 As Double
            Dim Subsidio2 As Double
            Dim SaldoFavor As Double
            Dim SaldoMes As Double
            Dim TablaISPT As CLS_TABLAS_IMPUESTOS
            Dim TablaIMPT As CLS_TABLAS_IMPUESTOS
            Dim TablaSUBS As CLS_TABLAS_IMPUESTOS
            Dim DiasGravablesPeriodo As Double
            Dim TotalGravableMesActual As Double
            Dim PagoMenos As Boolean
            RealSecuencias = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
            ' This period's days only; PeriodosTotal adds the month's accumulated days.
            DiasPeriodo = CONCEPTOS("DVIG").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DVAC").Total
            PeriodosTotal = DiasPeriodo + ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual
            ' Only days from earlier periods of the month, so it is zero in the first period,
            ' which triggers the proration further down.
            TotalDias = ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual
            If RealSecuencias <= 0 Then RealSecuencias = 1

            PeriodosRestantes = IIf(PERIODO.Categoria = "SEMANAL", 7, 15)
            ' As in d_51_ISPT_Proyecta, the current period's days are deducted here, so 3
            ' weekly periods left give 14.
            Dias = IIf(PERIODO.IsMesFin, 0, RealSecuencias * PeriodosRestantes)
            If Dias > 0 Then Dias = Dias - PeriodosRestantes
            DiasMes = PERIODO.SecuenciasMes * PeriodosRestantes
            ' Projected month: actual income so far plus the daily salary for the remaining days,
            ' excluding the current period.
            TotalGravableMesActual = CONCEPTOS("PGR1").Total + ANUALES("PGR1").AcumuladoMensual + (TRABAJADOR.SueldoDiario * Dias)
            ' Income actually earned this month so far, without projection; at month end Dias is
            ' 0, so it equals the projected figure.
            DiasGravablesPeriodo = CONCEPTOS("PGR1").Total + ANUALES("PGR1").AcumuladoMensual
            PagoMenos = False
            If CONCEPTOS("PGR1").Total > 0 Then
                'Buscar Tabla
                TablaISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TotalGravableMesActual)
                TablaIMPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TotalGravableMesActual)
                TablaSUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TotalGravableMesActual)

                LimiteInferior = TablaISPT.LimiteInferior
                CuotaFija = TablaISPT.CuotaFija
                MargenGravable = (TablaISPT.Excedente / 100)
                ' Tax and credit on the projected month. PagoMenos records whether that tax
                ' exceeds the credit and steers the month-end negative case.
                Impuesto2 = ((TotalGravableMesActual - LimiteInferior) * MargenGravable) + CuotaFija
                Subsidio2 = TablaSUBS.CuotaFija
                SaldoFavor = Impuesto2 - Subsidio2
                SaldoMes = ANUALES("IMP1").AcumuladoMensual - ANUALES("CRED").AcumuladoMensual
                If SaldoFavor > 0 Then
                    PagoMenos = True
                End If


                If Not PERIODO.IsMesFin Then
                    ' Outside month end the tables are looked up again for the actual-to-date
                    ' income, and the period's IMP1 and CRED are the projected amounts less those
                    ' on actual income.
                    TablaISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(DiasGravablesPeriodo)
                    TablaIMPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(DiasGravablesPeriodo)
                    TablaSUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(DiasGravablesPeriodo)

                    LimiteInferior = TablaISPT.LimiteInferior
                    CuotaFija = TablaISPT.CuotaFija
                    MargenGravable = (TablaISPT.Excedente / 100)
                    Impuesto = ((DiasGravablesPeriodo - LimiteInferior) * MargenGravable) + CuotaFija
                    Subsidio = TablaSUBS.CuotaFija
                    SaldoMes = Impuesto2 - Impuesto
                    SaldoFavor = Subsidio2 - Subsidio
                Else
                    ' At month end the month's tax and credit are settled against what was already
                    ' recorded this month.
                    SaldoMes = Impuesto2 - ANUALES("IMP1").AcumuladoMensual
                    SaldoFavor = Subsidio2 - ANUALES("CRED").AcumuladoMensual
                End If

                CONCEPTOS("IMP1").Total = SaldoMes
                CONCEPTOS("CRED").Total = SaldoFavor
                CONCEPTOS("SUBS").Total = 0
                If CONCEPTOS("IMP1").Capturado Then
                    If CONCEPTOS("IMP1").Cap1 <> 0 Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                    ElseIf CONCEPTOS("IMP1").Cap2 <> 0 Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap2
                    ElseIf CONCEPTOS("IMP1").Cap3 <> 0 Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap3
                    End If
                End If
                ' CRED caps apply without a Capturado check; any nonzero cap replaces the computed
                ' credit.
                If CONCEPTOS("CRED").Cap1 <> 0 Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                ElseIf CONCEPTOS("CRED").Cap2 <> 0 Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap2
                ElseIf CONCEPTOS("CRED").Cap3 <> 0 Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap3
                End If
            Else
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
                CONCEPTOS("SUBS").Total = 0
            End If
            ' First period of the month: IMP1 and CRED are scaled by period days over month days,
            ' e.g. 7 / 28 keeps a quarter.
            If TotalDias = 0 Then
                CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Total / DiasMes * DiasPeriodo
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Total / DiasMes * DiasPeriodo
            End If

            SaldoMes = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total
            If SaldoMes > 0 Then
                ' At month end a positive balance is reduced by an accumulated 51A, unless both 51
                ' and 51A have accumulated amounts. For type 6 it is instead prorated by
                ' DiasPeriodo over DiasMes.
                If PERIODO.IsMesFin Then
                    If PERIODO.TipoNomina.ToString.Trim <> "6" Then
                        If (ANUALES("51").AcumuladoMensual <> 0) And (ANUALES("51A").AcumuladoMensual <> 0) Then
                            SaldoMes = SaldoMes
                        Else
                            SaldoMes = SaldoMes - ANUALES("51A").AcumuladoMensual
                        End If
                    Else
                        SaldoMes = (SaldoMes / DiasMes) * DiasPeriodo
                    End If
                End If
                CONCEPTOS("51").Total = SaldoMes
                CONCEPTOS("51A").Total = 0
            ElseIf SaldoMes < 0 Then
                ' A negative month-end balance is kept as is when the projected tax exceeded the
                ' credit. Otherwise the accumulated 51 is subtracted, with the same
                ' both-accumulated exception for non-type-6. Type 6 subtracts and then prorates by
                ' period days.
                If PERIODO.IsMesFin Then
                    If PagoMenos Then
                        If PERIODO.TipoNomina.ToString.Trim <> "6" Then
                            SaldoMes = SaldoMes
                        Else
                            SaldoMes = (SaldoMes / DiasMes) * DiasPeriodo
                        End If
                    Else
                        If PERIODO.TipoNomina.ToString.Trim <> "6" Then
                            If (ANUALES("51").AcumuladoMensual <> 0) And (ANUALES("51A").AcumuladoMensual <> 0) Then
                                SaldoMes = SaldoMes
                            Else
                                SaldoMes = SaldoMes - ANUALES("51").AcumuladoMensual
                            End If
                        Else
                            SaldoMes = SaldoMes - ANUALES("51").AcumuladoMensual
                            SaldoMes = (SaldoMes / DiasMes) * DiasPeriodo
                        End If
                    End If
                End If
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = SaldoMes
            End If
            ' Captured 51 and 51A overrides follow the same order as the other variants, so a
            ' captured 51A ends with 51 at zero.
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
            ' Runs after 51 and 51A are settled, so it changes only the stored IMP1 and CRED. A
            ' captured concept takes Cap1 even when zero, replacing an earlier Cap2 or Cap3
            ' choice.
            If CONCEPTOS("IMP1").Capturado Then
                CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
            End If
            If CONCEPTOS("CRED").Capturado Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProporcionInversa (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region
#End Region
End Class
