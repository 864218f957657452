' Calculates the withholding and deduction concepts of one worker's payroll: income tax, either
' projected over the month or taken straight from a table, regulation-86 tax on concepts 30, 21
' and 29, social-security contributions, union dues, the savings fund and alimony. Each routine
' receives the worker, the period and the concept collection keyed by code. It reads other
' concepts' Total, Capturado and Cap fields and writes its results back into that same collection,
' so the order of calls matters. For example, the alimony routine reads 51, 51A, 51B, 51C, 52 and
' PERC, and the regulation-86 routine clears 51, 51A, IMP1 and CRED in special periods. A concept
' marked Capturado generally takes its typed-in Cap1 as Total instead of the computed value.
' Errors are caught inside each routine and shown in a message box, so a failure leaves the
' collection partly updated while the caller continues.
#Region "Imports"
Imports System.Windows.Forms
#End Region

Partial Public Class CLS_NOMINA_BASE
    Implements I_FORMULARIO


#Region "Codigo prestado de v1 calculo"

    ''' <summary>
    ''' Projects the month's taxable income and prorates the monthly tax (IMP1) and the subsidy
    ''' (CRED) over the days paid in this period, then splits the net into 51 (owed) or 51A
    ''' (negative, in favour). Declared without a return type, it returns Nothing; every result is
    ''' written into mCONCEPTOS, and mANUALES supplies month-to-date amounts through
    ''' AcumuladoMensual.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim cANUALES, cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cTRABAJADOR As CLS_TRABAJADORc = Nothing

        Dim impuesto_fijo As Double
        Dim Impuesto_total As Double
        Dim subsidio_fijo As Double
        Dim mtr As Double
        Dim dias_veces_av As Double
        Dim dias_periodo As Double
        Dim mPD As Integer
        Dim dias_mes As Integer
        Dim dias_veces As Double
        Dim dias_ac As Double

        Try
            ' The catch block reads cTRABAJADOR.Clave, so the worker is assigned before anything
            ' else.
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            cANUALES = mANUALES

            ' Periods left in the month, including the current one; SecuenciasMes 4 with
            ' SecuenciaActual 2 gives 3. A result of zero or less is forced to 1.
            dias_veces = (cPERIODO.SecuenciasMes - cPERIODO.SecuenciaActual + 1)
            If dias_veces <= 0 Then
                dias_veces = 1
            End If
            ' Any category other than SEMANAL counts as 15 days per period here.
            mPD = IIf(cPERIODO.Categoria = "SEMANAL", 7, 15)
            ' Days of the current and later periods, which is zero in the month's last period
            ' because nothing remains to project. The next step drops the current period, leaving
            ' only future days: weekly with 3 periods left gives 21 - 7 = 14.
            dias_periodo = IIf(cPERIODO.IsMesFin, 0, dias_veces * mPD)

            If dias_periodo > 0 Then dias_periodo = dias_periodo - mPD

            ' Still includes the current period (21 in the example) and is the divisor for
            ' mid-month proration; it is 0 at month end, where only the non-prorating branches
            ' run.
            dias_veces_av = IIf(cPERIODO.IsMesFin, 0, dias_veces * mPD)
            ' Nominal month length, used at month end to scale a balance in favour; 4 weekly
            ' periods give 28.
            dias_mes = cPERIODO.SecuenciasMes * mPD

            ' Days paid in this period: valid days, SEPD days and vacation days.
            dias_ac = (cCONCEPTOS("DVIG").Total + cCONCEPTOS("SEPD").Total + cCONCEPTOS("DVAC").Total)
            ' From here on mPD holds the month's paid days, accumulated plus current; the (mPD +
            ' dias_ac) = 0 tests below zero tax and subsidy when no days were paid.
            mPD = (dias_ac + cANUALES("DVIG").AcumuladoMensual + cANUALES("SEPD").AcumuladoMensual + cANUALES("DVAC").AcumuladoMensual)

            ' A captured taxable base replaces the projection and is used as the whole month's
            ' income.
            If cCONCEPTOS("PGR1").Capturado = True Then
                cCONCEPTOS("PGR1").Total = cCONCEPTOS("PGR1").Cap1
                mtr = cCONCEPTOS("PGR1").Total

            Else
                ' Projected monthly income: this period, what was already taxed this month, and
                ' the daily salary for the future days. For example, 1000 now, 2000 accumulated
                ' and 300 daily for 14 days give 7200.
                mtr = cCONCEPTOS("PGR1").Total + cANUALES("PGR1").AcumuladoMensual + cTRABAJADOR.SueldoDiario * dias_periodo
            End If

            ' With no taxable income in this period, tax and subsidy are both zeroed and no table
            ' is looked up.
            If cCONCEPTOS("PGR1").Total > 0 Then

                Dim Tabla113, Tabla114, Tabla115 As CLS_TABLAS_IMPUESTOS

                ' Bracket rows are looked up with the projected monthly amount mtr, not with this
                ' period's income alone.
                Tabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mtr)
                Tabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mtr)
                Tabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mtr)

                ' A captured IMP1 skips the bracket calculation entirely.
                If cCONCEPTOS("IMP1").Capturado = True Then
                    cCONCEPTOS("IMP1").Total = cCONCEPTOS("IMP1").Cap1
                Else
                    Dim Limite, Factor As Double
                    Limite = Tabla113.LimiteInferior
                    impuesto_fijo = Tabla113.CuotaFija
                    Factor = Tabla113.Excedente / 100

                    ' Monthly tax by bracket: the excess over the lower limit times the marginal
                    ' percent, plus the fixed quota. For example, mtr 7200, limit 6000, 20 percent
                    ' and quota 500 give 740.
                    Impuesto_total = (mtr - Limite) * Factor + impuesto_fijo

                    ' Only SEMANAL and QUINCENAL assign IMP1 here; any other category leaves IMP1
                    ' with whatever Total it already had.
                    If cPERIODO.Categoria = "SEMANAL" Then
                        If cPERIODO.IsMesFin Then
                            If (mPD + dias_ac) = 0 Then
                                cCONCEPTOS("IMP1").Total = 0
                            Else
                                ' At month end the full monthly tax is settled by subtracting what
                                ' was already withheld earlier in the month.
                                cCONCEPTOS("IMP1").Total = Impuesto_total - cANUALES("IMP1").AcumuladoMensual
                            End If
                        Else
                            If (mPD + dias_ac) = 0 Then
                                cCONCEPTOS("IMP1").Total = 0
                            Else
                                ' Mid-month, the pending tax is spread per remaining day and
                                ' charged for this period's days: with 200 already withheld, (740
                                ' - 200) / 21 * 7 = 180.
                                cCONCEPTOS("IMP1").Total = ((Impuesto_total - cANUALES("IMP1").AcumuladoMensual) / dias_veces_av) * dias_ac
                            End If
                        End If
                    End If

                    If cPERIODO.Categoria = "QUINCENAL" Then
                        If cPERIODO.IsMesFin Then
                            If (mPD + dias_ac) = 0 Then
                                cCONCEPTOS("IMP1").Total = 0
                            Else
                                cCONCEPTOS("IMP1").Total = Impuesto_total - cANUALES("IMP1").AcumuladoMensual
                            End If
                        Else
                            If (mPD + dias_ac) = 0 Then
                                cCONCEPTOS("IMP1").Total = 0
                            Else
                                ' Quincenal mid-month proration divides the whole projected tax,
                                ' with no deduction of the IMP1 already accumulated: 740 / 30 * 15
                                ' = 370.
                                cCONCEPTOS("IMP1").Total = (Impuesto_total / dias_veces_av) * dias_ac
                            End If
                        End If
                    End If

                End If

                If cCONCEPTOS("CRED").Capturado = True Then
                    cCONCEPTOS("CRED").Total = cCONCEPTOS("CRED").Cap1
                Else
                    ' The subsidy comes only from the fixed quota of table 115's row; a quota of 0
                    ' takes the reversal branch further down.
                    subsidio_fijo = Tabla115.CuotaFija
                    If subsidio_fijo > 0 Then
                        ' Same structure as the tax: month end settles against the accumulated
                        ' CRED, weekly mid-month prorates the pending amount, and quincenal
                        ' mid-month prorates the whole quota.
                        If cPERIODO.Categoria = "SEMANAL" Then
                            If cPERIODO.IsMesFin Then
                                If (mPD + dias_ac) = 0 Then
                                    cCONCEPTOS("CRED").Total = 0
                                Else
                                    cCONCEPTOS("CRED").Total = subsidio_fijo - cANUALES("CRED").AcumuladoMensual
                                End If
                            Else
                                If (mPD + dias_ac) = 0 Then
                                    cCONCEPTOS("CRED").Total = 0
                                Else
                                    cCONCEPTOS("CRED").Total = ((subsidio_fijo - cANUALES("CRED").AcumuladoMensual) / dias_veces_av) * dias_ac
                                End If
                            End If

                        End If

                        If cPERIODO.Categoria = "QUINCENAL" Then
                            If cPERIODO.IsMesFin Then
                                If (mPD + dias_ac) = 0 Then
                                    cCONCEPTOS("CRED").Total = 0
                                Else
                                    cCONCEPTOS("CRED").Total = subsidio_fijo - cANUALES("CRED").AcumuladoMensual
                                End If
                            Else
                                If (mPD + dias_ac) = 0 Then
                                    cCONCEPTOS("CRED").Total = 0
                                Else
                                    cCONCEPTOS("CRED").Total = (subsidio_fijo / dias_veces_av) * dias_ac
                                End If
                            End If

                        End If

                    Else
                        ' When no subsidy applies but some was credited earlier this month, a
                        ' negative Total reverses it; 120 accumulated gives -120.
                        cCONCEPTOS("CRED").Total = 0
                        If cANUALES("CRED").AcumuladoMensual > 0 Then
                            cCONCEPTOS("CRED").Total = cANUALES("CRED").AcumuladoMensual * -1
                        End If
                    End If
                End If

            Else
                ' No taxable income this period, so both tax and subsidy are 0.
                cCONCEPTOS("IMP1").Total = 0
                cCONCEPTOS("CRED").Total = 0
            End If

            'ISPT a Cargo
            Dim _51 As Double
            ' A positive net goes to 51 with 51A cleared, and a negative net goes to 51A as a
            ' negative amount. An exact zero assigns neither, so both keep their previous Totals.
            _51 = cCONCEPTOS("IMP1").Total - cCONCEPTOS("CRED").Total
            If _51 > 0 Then
                cCONCEPTOS("51").Total = _51
                cCONCEPTOS("51A").Total = 0
            ElseIf _51 < 0 Then
                cCONCEPTOS("51").Total = 0
                cCONCEPTOS("51A").Total = _51
            End If
            ' Mid-month a balance in favour is not paid out: 51 and 51A are cleared and CRED is
            ' set equal to IMP1, so the net is zero.
            If (cPERIODO.IsMesFin = False) And cCONCEPTOS("51A").Total <> 0 Then
                cCONCEPTOS("51").Total = 0
                cCONCEPTOS("51A").Total = 0
                cCONCEPTOS("CRED").Total = cCONCEPTOS("IMP1").Total
            End If

            'ISPT a Favor
            If cPERIODO.IsMesFin And cCONCEPTOS("51A").Total < 0 Then
                ' At month end the negative balance is scaled by the accumulated valid and SEPD
                ' days plus this period's days, over the nominal month. For example, -280 with 14
                ' of 28 days gives -140. Accumulated vacation days are not in this sum.
                cCONCEPTOS("51A").Total = cCONCEPTOS("51A").Total / dias_mes * (cANUALES("DVIG").AcumuladoMensual + cANUALES("SEPD").AcumuladoMensual + dias_ac)
            End If

            ' Captured 51 or 51A overrides the computed split and zeroes the other. 51A is applied
            ' last, so if both are captured, 51A keeps its value and 51 ends at 0.
            If cCONCEPTOS("51").Capturado = True Then
                cCONCEPTOS("51").Total = cCONCEPTOS("51").Cap1
                cCONCEPTOS("51A").Total = 0
            End If

            If cCONCEPTOS("51A").Capturado = True Then
                cCONCEPTOS("51A").Total = cCONCEPTOS("51A").Cap1
                cCONCEPTOS("51").Total = 0
            End If

        Catch ex As Exception
            ' The error is shown with the worker's key and then swallowed; concepts already
            ' written stay as they are.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & cTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Taxes the period's own taxable income with the ISPT table named by the period: no monthly
    ''' projection, accumulation or proration. It then splits the net into 51 or 51A, returns
    ''' Nothing and writes into mCONCEPTOS.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cTRABAJADOR As CLS_TRABAJADORc = Nothing
        Dim impuesto_total As Double
        Dim subsidio_total As Double
        Dim _51 As Double
        Dim gravable As Double

        Try
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO

            gravable = cCONCEPTOS("PGR1").Total

            impuesto_total = 0
            subsidio_total = 0

            ' No taxable income leaves both amounts at 0 without consulting the tables; Tabla_Ispt
            ' is trimmed before the lookup.
            If gravable > 0 Then
                impuesto_total = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, gravable)
                subsidio_total = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, gravable)
            End If
            ' Computed values are stored first and captured IMP1 or CRED then override them, so
            ' the net below uses the captured figures.
            cCONCEPTOS("IMP1").Total = impuesto_total
            cCONCEPTOS("CRED").Total = subsidio_total

            If cCONCEPTOS("IMP1").Capturado Then cCONCEPTOS("IMP1").Total = cCONCEPTOS("IMP1").Cap1
            If cCONCEPTOS("CRED").Capturado Then cCONCEPTOS("CRED").Total = cCONCEPTOS("CRED").Cap1

            'ISPT a Cargo
            _51 = cCONCEPTOS("IMP1").Total - cCONCEPTOS("CRED").Total
            ' Same split as the projected routine: a positive net goes to 51 and a negative one to
            ' 51A, while exactly zero leaves both unchanged. IMP1 150 with CRED 200 gives 51 = 0
            ' and 51A = -50.
            If _51 > 0 Then
                cCONCEPTOS("51").Total = _51
                cCONCEPTOS("51A").Total = 0
            ElseIf _51 < 0 Then
                cCONCEPTOS("51").Total = 0
                cCONCEPTOS("51A").Total = _51
            End If

            ' Captured overrides run last; if both are captured, 51A wins and 51 becomes 0.
            If cCONCEPTOS("51").Capturado = True Then
                cCONCEPTOS("51").Total = cCONCEPTOS("51").Cap1
                cCONCEPTOS("51A").Total = 0
            End If

            If cCONCEPTOS("51A").Capturado = True Then
                cCONCEPTOS("51A").Total = cCONCEPTOS("51A").Cap1
                cCONCEPTOS("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & cTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Indemnity tax 51C is never computed here: only a captured Cap1 becomes its Total, otherwise
    ''' Total is left as found. Exento and Gravado are always reset to 0.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            cCONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("51C").Capturado Then cCONCEPTOS("51C").Total = cCONCEPTOS("51C").Cap1

            cCONCEPTOS("51C").Exento = 0
            cCONCEPTOS("51C").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same handling for 51D. d_51D_AjusteAnualIspt also writes 51D's Total depending on Cap3, so
    ''' whichever of the two runs later decides the value.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            cCONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("51D").Capturado Then cCONCEPTOS("51D").Total = cCONCEPTOS("51D").Cap1

            cCONCEPTOS("51D").Exento = 0
            cCONCEPTOS("51D").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For each of concepts 30, 21 and 29 marked Reglamento 86, takes the concept's monthly share
    ''' and taxes it at the marginal rate that share adds over a 30-day salary. The sum goes into
    ''' 51B. In special periods the routine also clears the ordinary tax concepts.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' '' toda la funcion
        Dim _REG_86 As New CLS_IMPUESTOS
        Dim IsrMensualAgui As New CLS_IMPUESTOS
        Dim IsrMensualVac As New CLS_IMPUESTOS

        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            cCONCEPTOS = mCONCEPTOS

            Dim Isr30, Isr21, Isr29 As Double
            Dim Gravable30, GravableVac As Double
            Dim Aguinaldo, SueldoMenAgui As Double
            Dim VacAgui, SueldoMenVac As Double
            Dim DifIsr, IsrDiario As Double
            Dim DiasSueldo As Integer = 30
            ' The base salary is always 30 daily salaries, whatever the period length; _REG_86
            ' holds the ISPT of that base for every difference below.
            Dim SueldoMensual As Double = mTRABAJADOR.SueldoDiario * DiasSueldo
            _REG_86.CalculoReglamento113_(SueldoMensual)

            '''CONCEPTO 30
            If cCONCEPTOS("30").Reglamento = 86 Then
                ' A captured 51B short-circuits the concept-30 calculation. Otherwise a captured
                ' 51D with Cap3 equal to 1 supplies the concept-30 tax, and any other Cap3 leaves
                ' Isr30 at 0.
                If cCONCEPTOS("51B").Capturado Then
                    Isr30 = cCONCEPTOS("51B").Cap1
                ElseIf cCONCEPTOS("51D").Capturado Then
                    If cCONCEPTOS("51D").Cap3 = 1 Then
                        Isr30 = cCONCEPTOS("51D").Cap1
                    End If
                Else
                    ' Only the non-exempt part, 30 minus EX30, is taxed.
                    Gravable30 = cCONCEPTOS("30").Total - cCONCEPTOS("EX30").Total
                    ' Monthly share of the annual amount: 3650 gravable gives 3650 / 365 * 30 =
                    ' 300.
                    Aguinaldo = (Gravable30 / 365) * DiasSueldo
                    SueldoMenAgui = SueldoMensual + Aguinaldo
                    IsrMensualAgui.CalculoReglamento113_(SueldoMenAgui)
                    DifIsr = IsrMensualAgui.ISPT - _REG_86.ISPT
                    If Aguinaldo <> 0 Then
                        ' The rate is the rise in monthly ISPT divided by the share, applied to
                        ' the whole gravable amount. If ISPT rises by 45 on a share of 300, the
                        ' rate is 0.15 and Isr30 = 3650 * 0.15 = 547.5. A zero share avoids the
                        ' division and yields 0.
                        IsrDiario = DifIsr / Aguinaldo
                        Isr30 = Gravable30 * IsrDiario
                    Else
                        Isr30 = 0
                    End If
                End If
            Else
                Isr30 = 0
            End If

            '''CONCEPTO 21
            If cCONCEPTOS("21").Reglamento = 86 Then
                ' Concept 21 uses the same method, with EX21 as its exempt part.
                GravableVac = cCONCEPTOS("21").Total - cCONCEPTOS("EX21").Total
                VacAgui = (GravableVac / 365) * DiasSueldo
                SueldoMenVac = SueldoMensual + VacAgui
                IsrMensualVac.CalculoReglamento113_(SueldoMenVac)
                DifIsr = IsrMensualVac.ISPT - _REG_86.ISPT
                If VacAgui <> 0 Then
                    IsrDiario = DifIsr / VacAgui
                    Isr21 = GravableVac * IsrDiario
                Else
                    Isr21 = 0
                End If
            Else
                Isr21 = 0
            End If

            '''CONCEPTO 29
            If cCONCEPTOS("29").Reglamento = 86 Then
                ' Concept 29 has no exempt concept subtracted, so its whole Total is gravable;
                ' IsrMensualVac is reused and recalculated for the new monthly amount.
                GravableVac = cCONCEPTOS("29").Total
                VacAgui = (GravableVac / 365) * DiasSueldo
                SueldoMenVac = SueldoMensual + VacAgui
                IsrMensualVac.CalculoReglamento113_(SueldoMenVac)
                DifIsr = IsrMensualVac.ISPT - _REG_86.ISPT
                If VacAgui <> 0 Then
                    IsrDiario = DifIsr / VacAgui
                    Isr29 = GravableVac * IsrDiario
                Else
                    Isr29 = 0
                End If
            Else
                Isr29 = 0
            End If

            If cCONCEPTOS("51B").Capturado Then
                cCONCEPTOS("51B").Total = cCONCEPTOS("51B").Cap1
            Else
                ' The computed 51B is the sum of the three parts, floored at 0 if the sum comes
                ' out negative.
                cCONCEPTOS("51B").Total = Isr30 + Isr21 + Isr29

                If cCONCEPTOS("51B").Total < 0 Then
                    cCONCEPTOS("51B").Total = 0
                End If

            End If

            ' In a period that is IsEspecial but not IsEspecial2, ordinary tax and subsidy are
            ' cleared so that only 51B remains. This takes effect only if the ordinary tax routine
            ' ran before this one.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                cCONCEPTOS("51A").Total = 0
                cCONCEPTOS("51").Total = 0
                cCONCEPTOS("IMP1").Total = 0
                cCONCEPTOS("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Writes 51D only when it is captured: Cap3 of 0 takes Cap1 as Total, and any other Cap3
    ''' leaves a token 0.01. With Cap3 equal to 1, d_51x_REGLAMENTO_86_ uses that Cap1 as the
    ''' concept-30 tax instead, provided concept 30 is Reglamento 86 and 51B is not captured.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim cCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("51D")
            If cCONCEPTO.Capturado Then
                If cCONCEPTO.Cap3 = 0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap1
                Else
                    cCONCEPTO.Total = 0.01
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the social-security deduction 52 from the integrated salary, this period's day
    ''' counts and the rates of the dated dbPORCIMSS row; 52A receives the two parts capped in UMAs.
    ''' A captured 52 is taken as is, and a daily salary under the threshold yields 0.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' '' imss

        Dim dias_ac_ant, dias_actual As Integer


        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            cCONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim UMA_P, UMA_Cv As Double

            ' Both limits are the daily UMA from gPARAMS02.
            UMA_P = gPARAMS02.UMA_Diario
            UMA_Cv = gPARAMS02.UMA_Diario

            ' Days in the calendar month of the period's start, used only to detect 31-day months
            ' for the extra paid day.
            Dim days = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' Month-to-date DAUS days, less accumulated incapacity, DIASM and DIAST days.
            dias_ac_ant = cANUALES("DAUS").AcumuladoMensual
            dias_ac_ant = (dias_ac_ant - ((cANUALES("DINCAP").AcumuladoMensual + cANUALES("DIASM").AcumuladoMensual) + (cANUALES("DIAST").AcumuladoMensual)))

            If dias_actual >= 7 Then
                dias_ac_ant = dias_ac_ant - 7
            Else
                dias_ac_ant = 0
            End If

            ' This period's DAUS days less its incapacity, DIASM and DIAST days; the Double totals
            ' are rounded when stored in these Integer variables.
            dias_actual = cCONCEPTOS("DAUS").Total
            dias_actual = (dias_actual - ((cCONCEPTOS("DINCAP").Total + cCONCEPTOS("DIASM").Total) + (cCONCEPTOS("DIAST").Total)))

            Dim dias_Ac_Proy, dias_base_mensual, dias_base_quinc, dias_base_diario As Integer
            dias_Ac_Proy = dias_ac_ant + dias_actual
            dias_Ac_Proy = IIf(dias_Ac_Proy < 0, 0, dias_Ac_Proy)

            ' Paid days of the period: valid, pending, vacation and SEPD days.
            dias_base_mensual = (cCONCEPTOS("DVIG").Total + cCONCEPTOS("DPEND").Total + cCONCEPTOS("DVAC").Total + cCONCEPTOS("SEPD").Total)

            Dim IncrementoDeDias As Integer = 0
            If days = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And cTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                IncrementoDeDias = 1 '' se esta pagando un dia mas
            End If

            Dim s52 As CLS_CONCEPTO = mCONCEPTOS("52")

            dias_base_mensual = dias_base_mensual + IncrementoDeDias  ''agrega lo de la confianza

            ' The three day bases are the paid days less absences, so PRÑ_d, PRÑ_q and Ipo_d all
            ' use the same count. For example, 15 paid days with 1 incapacity day and 1 DIASM day
            ' give 13.
            dias_base_diario = dias_base_mensual - ((cCONCEPTOS("DINCAP").Total + cCONCEPTOS("DIASM").Total) + (cCONCEPTOS("DIAST").Total))
            dias_base_quinc = dias_base_mensual - ((cCONCEPTOS("DINCAP").Total + cCONCEPTOS("DIASM").Total) + (cCONCEPTOS("DIAST").Total))
            dias_Ac_Proy = dias_base_mensual - ((cCONCEPTOS("DINCAP").Total + cCONCEPTOS("DIASM").Total) + (cCONCEPTOS("DIAST").Total))


            Dim dias_actual_diario, dias_actual_quinc As Integer

            ' The day counts for the capped parts PRÑ_p and gCv1 also subtract dias_actual.
            dias_actual_diario = dias_base_mensual - dias_actual - ((cCONCEPTOS("DINCAP").Total + cCONCEPTOS("DIASM").Total) + (cCONCEPTOS("DIAST").Total))
            dias_actual_quinc = dias_base_mensual - dias_actual - ((cCONCEPTOS("DINCAP").Total + cCONCEPTOS("DIASM").Total) + (cCONCEPTOS("DIAST").Total))

            ' Every day count is floored at 0, so no part can turn negative through its days.
            dias_base_diario = IIf(dias_base_diario < 0, 0, dias_base_diario)
            dias_base_quinc = IIf(dias_base_quinc < 0, 0, dias_base_quinc)
            dias_Ac_Proy = IIf(dias_Ac_Proy < 0, 0, dias_Ac_Proy)
            dias_actual_diario = IIf(dias_actual_diario < 0, 0, dias_actual_diario)
            dias_actual_quinc = IIf(dias_actual_quinc < 0, 0, dias_actual_quinc)

            If s52.Capturado Then
                s52.Total = s52.Cap1
            Else

                ' A daily salary under 1.0452 times the minimum-wage parameter gives 52 = 0, and
                ' 52A is not touched in that case.
                If cTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    cCONCEPTOS("52").Total = 0
                Else
                    'IMSS
                    Dim PD_vace, vac_ad, PRÑ_d, PRÑ_q, PRÑ_p, Ipo_d, gCv1 As Double

                    Dim rows() As DataRow
                    Dim row As DataRow
                    Dim Salario_Integrado As Double

                    Dim cpt, pdt, crpt, ivt, cvt As Double
                    Dim cvst As Integer
                    Dim ivst As Integer

                    PD_vace = ((cCONCEPTOS("DVAC").Total * cCONCEPTOS("21").Total) + cCONCEPTOS("30").Total) / 365
                    vac_ad = (cCONCEPTOS("10").Total + cCONCEPTOS("19").Total + cCONCEPTOS("18").Total + cCONCEPTOS("17").Total + cCONCEPTOS("45").Total) / dias_base_mensual

                    Salario_Integrado = cTRABAJADOR.SueldoIntegrado


                    ' The rates come from the newest dbPORCIMSS row dated on or before the period's
                    ' start. With no row every rate stays 0, and the contribution totals 0.
                    rows = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    ' Only the first row of the descending sort is used, and any DBNull column
                    ' falls back to 0. The # delimiters and the invariant MM/dd/yyyy form in the
                    ' filter are how DataTable.Select reads date literals, whatever the machine's
                    ' culture.
                    If rows.Length > 0 Then
                        row = rows(0)

                        'Carga los parametros Porcentuales del fondo de cuotas fijas
                        cpt = IIf(Not IsDBNull(row.Item("cpt")), row.Item("cpt"), 0)               'Cuenta Pat Clave D                 
                        pdt = IIf(Not IsDBNull(row.Item("pdt")), row.Item("pdt"), 0)               'Cuenta Pat Clave D  
                        crpt = IIf(Not IsDBNull(row.Item("crpt")), row.Item("crpt"), 0)               'Cuenta Pat Clave D y Excedente de 3 UMA 

                        'Carga Datos del Fondo de la Invalides Vejez y Cesantia por edad 
                        ivt = IIf(Not IsDBNull(row.Item("ivt")), row.Item("ivt"), 0)               'Invalidez y Vida                
                        cvt = IIf(Not IsDBNull(row.Item("cvt")), row.Item("cvt"), 0)               'Cesantia               
                        cvst = IIf(Not IsDBNull(row.Item("cvst")), row.Item("cvst"), 0)               'Monto Anterior de UMAS para Imss y RCV
                        ivst = IIf(Not IsDBNull(row.Item("ivst")), row.Item("ivst"), 0)               'Monto Anterior de UMAS para Imss y RvCvCvsv     

                    End If

                    '-----Calculo de la Prima de Ries Trabajo------------

                    PRÑ_d = (Salario_Integrado - (UMA_P * 3)) * (cpt / 100) * dias_base_diario

                    ' Only the integrated salary above 3 UMA pays the cpt rate, and a salary below
                    ' that is floored to 0. For example, salary 500, UMA 100, cpt 0.4 and 13 days
                    ' give 200 * 0.004 * 13 = 10.4.
                    If PRÑ_d < 0 Then
                        PRÑ_d = 0
                    End If

                    ' pdt and crpt apply to the full integrated salary over their day bases, with
                    ' no cap.
                    PRÑ_q = (Salario_Integrado * (pdt / 100) * dias_base_quinc)
                    Ipo_d = (Salario_Integrado * (crpt / 100) * dias_Ac_Proy)


                    ' The Invalidez y Vida base is capped at ivst UMAs: with ivst 25 and UMA 100,
                    ' a 3000 integrated salary contributes on 2500. With no rate row, ivst is 0,
                    ' the cap is 0 and this part is 0.
                    If (cTRABAJADOR.SueldoIntegrado >= (ivst * UMA_P)) Then
                        PRÑ_p = (UMA_P * ivst * (ivt / 100) * dias_actual_diario)
                    Else
                        PRÑ_p = (cTRABAJADOR.SueldoIntegrado * (ivt / 100) * dias_actual_diario)
                    End If

                    ' gCv1 applies the same cap with cvst UMAs and the cvt rate.
                    If (cTRABAJADOR.SueldoIntegrado >= (cvst * UMA_P)) Then
                        gCv1 = (UMA_P * cvst * (cvt / 100) * dias_actual_quinc)
                    Else
                        gCv1 = (cTRABAJADOR.SueldoIntegrado * (cvt / 100) * dias_actual_quinc)
                    End If


                    If PRÑ_d < 0 Then PRÑ_d = 0
                    ' 52 totals all five parts, while 52A holds only the two capped parts, so in
                    ' this path 52A is a portion of 52.
                    cCONCEPTOS("52").Total = PRÑ_d + PRÑ_q + Ipo_d + PRÑ_p + gCv1
                    cCONCEPTOS("52A").Total = PRÑ_p + gCv1
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Extraordinary union dues are not computed here: a captured Cap1 becomes Total, otherwise
    ''' Total stays as it is, and Exento and Gravado are cleared.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            cCONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("53A").Capturado Then cCONCEPTOS("53A").Total = cCONCEPTOS("53A").Cap1

            cCONCEPTOS("53A").Exento = 0
            cCONCEPTOS("53A").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' The parameter order puts mSALDOS before mANUALES, unlike the sibling routines. 54 and 54A
    ''' are both set from a captured Cap1, or otherwise mirror concept 42's Total, so 42 must
    ''' already be computed.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            cCONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            If cCONCEPTOS("54").Capturado = True Then
                cCONCEPTOS("54").Total = cCONCEPTOS("54").Cap1
                cCONCEPTOS("54A").Total = cCONCEPTOS("54").Cap1
            ElseIf cCONCEPTOS("54").Capturado = True Then
                cCONCEPTOS("54").Total = cCONCEPTOS("54").Cap1
                cCONCEPTOS("54A").Total = cCONCEPTOS("54").Cap1
            Else
                cCONCEPTOS("54").Total = cCONCEPTOS("42").Total
                cCONCEPTOS("54A").Total = cCONCEPTOS("42").Total

                ' Balances are copied only in the non-captured path, and only when the saldo
                ' collection has an entry for the code.
                If Not mSALDOS("54") Is Nothing Then
                    cCONCEPTOS("54").Saldo = mSALDOS("54").Saldo
                End If
                If Not mSALDOS("54A") Is Nothing Then
                    cCONCEPTOS("54A").Saldo = mSALDOS("54A").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Alimony 55 comes from a captured Cap1, or is computed by
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia from this period's totals, so 51, 51A, 51B, 51C, 52
    ''' and PERC must already be final.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim Isr As Double
            cCONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO

            If cCONCEPTOS("55").Capturado Then
                cCONCEPTOS("55").Total = cCONCEPTOS("55").Cap1
            Else
                ' The tax passed on is the ordinary 51 plus the 51B and 51C taxes; the in-favour
                ' 51A is passed as a separate argument.
                Isr = cCONCEPTOS("51").Total + cCONCEPTOS("51B").Total + cCONCEPTOS("51C").Total
                ' The worker's basic kardex is loaded before the call, which receives the company,
                ' worker, payroll-type and period keys, with its last five arguments fixed at 0.
                cTRABAJADOR.LoadKardexBasico()
                cCONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(cTRABAJADOR.ClaveCompania, cTRABAJADOR.Clave, cPERIODO.TipoNomina, cPERIODO.Clave, cCONCEPTOS("PERC").Total, Isr, cCONCEPTOS("51A").Total, _
                                                                                       cCONCEPTOS("52").Total, 0, 0, 0, 0, 0)
            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function

#End Region


End Class
