' Formulas that compute one worker's concepts for one period: each routine reads and writes
' entries of a CLS_COLLECTION_CONCEPTOS keyed by concept code, and wherever an entry is flagged
' Capturado its Cap1 value replaces the computed Total. The d_51 routines turn the base held in
' PGR1 into IMP1 and CRED with bracket tables, then put their difference on 51 when positive or on
' 51A when negative. Several of them project the base from month-to-date accumulations held in the
' mANUALES collection. d_53 reads concept 45, and d_51x_REGLAMENTO_86_ reads 30, 21, 29, 51B and
' 51D, so those Totals must already be set when these routines run. The special-period zeroing of
' 51, 51A, IMP1 and CRED in d_51x_REGLAMENTO_86_ only lasts if it runs after whichever d_51
' routine is used. Every routine catches any exception and reports it in a MessageBox, and any
' values it wrote before the failure stay in the collection.
Imports LORVAVEX.ESPIRIT
Imports System.Windows.Forms

Partial Public Class CLS_ZENROZO

    Implements I_FORMULARIO

#Region "Objetos Globales"

#Region "Auxiliares Fórmulas"

#End Region

#End Region

#Region " Formulario "

    ''' <summary>
    ''' A captured concept 46 takes Cap1 as its Total; otherwise Total keeps whatever value the
    ''' collection already held. Exento is forced to 0, so Gravado always equals Total. For example,
    ''' a captured Cap1 of 850 yields Total 850, Exento 0 and Gravado 850. Neither mTRABAJADOR nor
    ''' mPERIODO is read.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If mCONCEPTOS("46").Capturado = True Then
                        mCONCEPTOS("46").Total = mCONCEPTOS("46").Cap1
                    End If
                    .Item("46").Exento = 0
                    .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same capture-then-split pattern as p_46 for concept 50. An uncaptured 50 keeps its
    ''' prior Total, and because Exento is zeroed, Gravado ends up equal to Total.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If mCONCEPTOS("50").Capturado = True Then
                    mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1
                End If
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps concepts 53 and 45 equal. A captured 53 writes its Cap1 into both Totals. Otherwise 53
    ''' copies the current Total of 45, so 45 must be computed before this runs or 53 picks up a
    ''' stale value. Exento and Gravado of 53 are not touched here.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS("53").Capturado = True Then
                            mCONCEPTOS("53").Total = mCONCEPTOS("53").Cap1
                            mCONCEPTOS("45").Total = mCONCEPTOS("53").Cap1

                        Else
                            mCONCEPTOS("53").Total = mCONCEPTOS("45").Total
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month's base to DiasProyectados_90 days, computes tax and subsidy on that
    ''' projection, and then brings both back to this period's share of days. Amounts already
    ''' withheld this month, taken from mANUALES, are subtracted before the share is taken, so
    ''' repeated periods in a month do not charge the same tax twice.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim Limite As Double
        Dim LimiteInferior As Double
        Dim CuotaFija As Double
        Dim Porciento As Double
        Dim Impuesto As Double
        Dim Subsidio As Double
        Dim mTablaImpuesto As CLS_TABLAS_IMPUESTOS
        Dim mTablaISPT14 As CLS_TABLAS_IMPUESTOS
        Dim mTablaISPT15 As CLS_TABLAS_IMPUESTOS

        Dim ISRAnt As Double

        Dim SumaDiasReal As Double
        Dim SumaDiasAnterior As Double
        Dim DiasProyectados_90 As Double
        Dim TotalDias As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' This one parameter serves both as the length the base is projected to and as
                    ' the divisor that scales the projected tax back to the current days.
                    DiasProyectados_90 = gPARAMS02.DiasProyecta


                    ' Current days are DVIG, SEPD, DPEND, DVAC and DIASC minus DAUS. The
                    ' month-to-date sum below uses the same concepts from mANUALES, so both sums
                    ' count the same kinds of day.
                    SumaDiasReal = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                    SumaDiasReal -= .Item("DAUS").Total


                    SumaDiasAnterior = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual
                    SumaDiasAnterior -= mANUALES.Item("DAUS").AcumuladoMensual

                    ' Divisor for the daily base. If the current and accumulated days cancel
                    ' to zero, the Double division would yield Infinity or NaN rather than an
                    ' exception, so an uncaptured base with zero days takes the zero branch.
                    TotalDias = SumaDiasReal + SumaDiasAnterior

                    ' A captured PGR1 must overwrite Total before the gate below, because the gate
                    ' tests Total and not Cap1.
                    If .Item("PGR1").Capturado = True Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                    End If

                    ' Tax is computed only for a positive base. There must also be days to divide
                    ' by, unless the base is captured, in which case Limite is replaced before
                    ' use. Otherwise IMP1, SUBS and CRED are all set to 0.
                    If .Item("PGR1").Total > 0 And (TotalDias <> 0 Or .Item("PGR1").Capturado = True) Then

                        ' The month-to-date base plus this period's base gives the month's base so
                        ' far.
                        Limite = mANUALES.Item("PGR1").AcumuladoMensual + mCONCEPTOS.Item("PGR1").Total

                        ' Scales the base to the projection horizon. Example: an accumulated 6000
                        ' plus a current 3000 over 30 earlier days and 15 current days is 9000 /
                        ' 45 * 90 = 18000 when DiasProyecta is 90.
                        Limite = Limite / TotalDias * DiasProyectados_90

                        ' A captured base is used as Limite exactly as entered, without the
                        ' per-day projection.
                        If .Item("PGR1").Capturado = True Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            Limite = .Item("PGR1").Total
                        End If

                        ' Only the tables returned by GetTablaImpuestos113 (tax) and
                        ' GetTablaImpuestos115 (subsidy) are read below.
                        mTablaImpuesto = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Limite)
                        mTablaISPT14 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Limite)
                        mTablaISPT15 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Limite)


                        LimiteInferior = mTablaImpuesto.LimiteInferior
                        CuotaFija = mTablaImpuesto.CuotaFija

                        Porciento = mTablaImpuesto.Excedente / 100.0#

                        ' Bracket formula: CuotaFija plus Excedente percent of the amount above
                        ' LimiteInferior. Example: Limite 18000, LimiteInferior 15000, Excedente
                        ' 20 and CuotaFija 1400 give 3000 * 0.20 + 1400 = 2000.
                        Impuesto = (Limite - LimiteInferior) * Porciento + CuotaFija

                        ' Removes the IMP1 already withheld this month. The remainder is then
                        ' scaled by current days over projected days. Example: (2000 - 300) / 90 *
                        ' 15 = 283.33.
                        Impuesto -= mANUALES.Item("IMP1").AcumuladoMensual

                        Impuesto = Impuesto / DiasProyectados_90 * SumaDiasReal

                        .Item("IMP1").Total = Impuesto

                        ' The capture override comes after the computation, so a captured IMP1
                        ' wins while CRED is still computed from the table.
                        If .Item("IMP1").Capturado = True Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        End If

                        ' SUBS is zeroed on both branches and is never given any other value here.
                        .Item("SUBS").Total = 0

                        ' Subsidy comes from the CuotaFija of the 115 table, minus this month's
                        ' accumulated CRED, scaled by the same days ratio as the tax. A negative
                        ' result is kept and reduces the net amount below.
                        Subsidio = mTablaISPT15.CuotaFija
                        Subsidio -= mANUALES.Item("CRED").AcumuladoMensual
                        Subsidio = Subsidio / DiasProyectados_90 * SumaDiasReal


                        .Item("CRED").Total = Subsidio
                        If .Item("CRED").Capturado = True Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        End If

                    Else
                        .Item("IMP1").Total = 0
                        .Item("SUBS").Total = 0
                        .Item("CRED").Total = 0
                    End If


                    ' Net amount: a positive difference goes to 51 and a negative one to 51A,
                    ' keeping its sign. When the difference is exactly zero, neither is written,
                    ' so both keep their previous Totals.
                    ISRAnt = .Item("IMP1").Total - .Item("CRED").Total

                    If ISRAnt > 0 Then
                        .Item("51").Total = ISRAnt
                        .Item("51A").Total = 0
                    ElseIf ISRAnt < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = ISRAnt
                    End If

                    ' Captured overrides are applied after the split. When both 51 and 51A are
                    ' captured, the 51A block runs last, so 51 ends at 0.
                    If .Item("51").Capturado = True Then
                        .Item("51").Total = .Item("51").Cap1
                        .Item("51A").Total = 0
                    End If

                    If .Item("51A").Capturado = True Then
                        .Item("51").Total = 0
                        .Item("51A").Total = .Item("51A").Cap1
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects this period's base over the periods left in the month, adds the month-to-date base,
    ''' and computes the month's tax and subsidy on that sum. The amounts already withheld are then
    ''' subtracted, and the rest is spread evenly over the remaining periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim Limite As Double
        Dim LimiteInferior As Double
        Dim CuotaFija As Double
        Dim Impuesto As Double
        Dim Subsidio As Double
        Dim mTablaImpuesto As CLS_TABLAS_IMPUESTOS
        Dim mTablaISPT14 As CLS_TABLAS_IMPUESTOS
        Dim mTablaISPT15 As CLS_TABLAS_IMPUESTOS

        Dim ISRAnt As Double

        Dim DiasTotales As Integer

        Dim Porciento As Double

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' Counts the remaining periods including the current one. Example:
                    ' SecuenciasMes 4 and SecuenciaActual 2 give 3. A zero or negative count
                    ' becomes 1, so the divisions below never use zero.
                    DiasTotales = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1

                    If DiasTotales <= 0 Then
                        DiasTotales = 1

                    End If

                    ' A captured base replaces the projection and is not multiplied or added to
                    ' the accumulation. Otherwise, for example, a PGR1 of 3000 with 3 remaining
                    ' periods and an accumulated 3000 gives Limite 12000.
                    If .Item("PGR1").Capturado = True Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        Limite = .Item("PGR1").Total
                    Else
                        Limite = .Item("PGR1").Total * DiasTotales
                        Limite += mANUALES.Item("PGR1").AcumuladoMensual
                    End If


                    ' The gate tests the current period's PGR1 Total, not the projected Limite. A
                    ' zero current base zeroes IMP1, CRED and SUBS even when the accumulation is
                    ' positive.
                    If .Item("PGR1").Total > 0 Then

                        mTablaImpuesto = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Limite)
                        mTablaISPT14 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Limite)
                        mTablaISPT15 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Limite)

                        ' A captured IMP1 is taken as a monthly amount. Like the computed value,
                        ' it is still divided by DiasTotales below.
                        If .Item("IMP1").Capturado = True Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            LimiteInferior = mTablaImpuesto.LimiteInferior
                            CuotaFija = mTablaImpuesto.CuotaFija

                            Porciento = mTablaImpuesto.Excedente / 100.0#

                            Impuesto = (Limite - LimiteInferior) * Porciento + CuotaFija
                            .Item("IMP1").Total = Impuesto - mANUALES.Item("IMP1").AcumuladoMensual
                        End If

                        ' The computed subsidy is the 115 table's CuotaFija minus the CRED already
                        ' accumulated this month, and it can be negative.
                        If .Item("CRED").Capturado = True Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        Else
                            Subsidio = mTablaISPT15.CuotaFija
                            .Item("CRED").Total = (Subsidio - mANUALES.Item("CRED").AcumuladoMensual)
                        End If

                        ' Spreads the remaining monthly amounts evenly. Example: an IMP1 of 1500
                        ' with 3 remaining periods gives 500 for this period. Captured values are
                        ' divided in the same way.
                        .Item("IMP1").Total = .Item("IMP1").Total / DiasTotales
                        .Item("CRED").Total = .Item("CRED").Total / DiasTotales

                    Else
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("SUBS").Total = 0
                    End If


                    ' Same split as in d_51_ISPT_: a zero difference leaves 51 and 51A unchanged,
                    ' and when both are captured, 51A is applied last and wins.
                    ISRAnt = .Item("IMP1").Total - .Item("CRED").Total

                    If ISRAnt > 0 Then
                        .Item("51").Total = ISRAnt
                        .Item("51A").Total = 0
                    ElseIf ISRAnt < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = ISRAnt
                    End If

                    If .Item("51").Capturado = True Then
                        .Item("51").Total = .Item("51").Cap1
                        .Item("51A").Total = 0
                    End If

                    If .Item("51A").Capturado = True Then
                        .Item("51A").Total = .Item("51A").Cap1
                        .Item("51").Total = 0
                    End If


                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month's base by adding SueldoDiario for the days of the periods still to come.
    ''' It computes tax and subsidy on that base, then takes this period's share by days, with
    ''' separate rules for SEMANAL and QUINCENAL and for the month-end period (IsMesFin). At month
    ''' end it settles the full remaining monthly difference. Before month end, a negative net
    ''' result is neutralised by matching CRED to IMP1.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim Limite As Double
        Dim LimiteInferior As Double
        Dim CuotaFija As Double
        Dim Impuesto As Double
        Dim Subsidio As Double
        Dim mTablaImpuesto As CLS_TABLAS_IMPUESTOS
        Dim mTablaISPT14 As CLS_TABLAS_IMPUESTOS
        Dim mTablaISPT15 As CLS_TABLAS_IMPUESTOS

        Dim ISRAnt As Double

        Dim DiasTotales As Double
        Dim SDIAS As Double

        Dim SumaDiasReal As Double

        Dim Porciento As Double

        Dim DiasSem As Integer


        Dim LimiteProyecta As Double

        Try
            With mTRABAJADOR
                With mCONCEPTOS


                    DiasTotales = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1

                    If DiasTotales <= 0 Then
                        DiasTotales = 1

                    End If

                    ' Any Categoria other than "SEMANAL" counts as 15 days per period. Only
                    ' "SEMANAL" and "QUINCENAL" have IMP1 and CRED branches below, so under any
                    ' other category the uncaptured IMP1, and a positive uncaptured CRED, keep
                    ' their previous Totals.
                    DiasSem = CInt(IIf(mPERIODO.Categoria = "SEMANAL", 7, 15))

                    ' Days still to come after this period. Example: weekly, SecuenciasMes 4 and
                    ' SecuenciaActual 2 give DiasTotales 3, so 3 * 7 - 7 = 14. At month end the
                    ' value is 0 and nothing is projected.
                    LimiteProyecta = CDbl(IIf(mPERIODO.IsMesFin = True, 0, ((DiasTotales * DiasSem))))

                    If LimiteProyecta > 0 Then
                        LimiteProyecta = LimiteProyecta - DiasSem
                    End If

                    ' Days from the current period to month end, including this period (21 in the
                    ' example above). It is the divisor for the period's share before month end.
                    ' At month end it is 0, but those branches do not divide by it.
                    SDIAS = CDbl(IIf(mPERIODO.IsMesFin = True, 0, ((DiasTotales * DiasSem))))

                    ' Nominal days in the month, e.g. 4 * 7 = 28. It is used only to prorate a
                    ' negative 51A at month end.
                    Dim NO_TOTAL_DIAS As Integer = mPERIODO.SecuenciasMes * DiasSem

                    ' Unlike d_51_ISPT_, only DVIG, SEPD and DVAC count as days here. DPEND, DIASC
                    ' and DAUS are ignored.
                    SumaDiasReal = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DVAC").Total

                    ' Month-to-date days including the current period. CInt rounds to the nearest
                    ' integer, with halves going to even. It is used only in the zero-days guards
                    ' below.
                    Dim SDIAS_PROYECTA As Integer = CInt(SumaDiasReal + mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual)

                    If .Item("PGR1").Capturado = True Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        Limite = .Item("PGR1").Total
                    Else
                        ' Example: a current PGR1 of 3500 plus an accumulated 7000 plus a
                        ' SueldoDiario of 500 times 14 projected days gives Limite 17500.
                        Limite = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + (mTRABAJADOR.SueldoDiario * LimiteProyecta)
                    End If

                    If .Item("PGR1").Total > 0 Then


                        mTablaImpuesto = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Limite)
                        mTablaISPT14 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Limite)
                        mTablaISPT15 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Limite)

                        If .Item("IMP1").Capturado = True Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else

                            LimiteInferior = mTablaImpuesto.LimiteInferior
                            CuotaFija = mTablaImpuesto.CuotaFija

                            Porciento = mTablaImpuesto.Excedente / 100.0#

                            Impuesto = (Limite - LimiteInferior) * Porciento + CuotaFija
                            ' Weekly: at month end, IMP1 is the month's tax minus the tax already
                            ' withheld. Before month end, that remainder is prorated by the
                            ' current days over SDIAS, e.g. (2100 - 700) / 21 * 7 = 466.67. IMP1
                            ' is 0 when no days are recorded.
                            If mPERIODO.Categoria = "SEMANAL" Then
                                If mPERIODO.IsMesFin = True Then
                                    If SDIAS_PROYECTA + SumaDiasReal = 0 Then
                                        .Item("IMP1").Total = 0
                                    Else
                                        .Item("IMP1").Total = (Impuesto - mANUALES.Item("IMP1").AcumuladoMensual)
                                    End If
                                Else
                                    If SDIAS_PROYECTA + SumaDiasReal = 0 Then
                                        .Item("IMP1").Total = 0
                                    Else
                                        .Item("IMP1").Total = (Impuesto - mANUALES.Item("IMP1").AcumuladoMensual) / SDIAS * SumaDiasReal
                                    End If
                                End If

                            End If

                            ' Fortnightly before month end, the accumulated IMP1 is not
                            ' subtracted: the full projected tax is prorated by days, e.g. 2100 /
                            ' 30 * 15 = 1050. At month end the accumulated amount is subtracted,
                            ' as in the weekly case.
                            If mPERIODO.Categoria = "QUINCENAL" Then
                                If mPERIODO.IsMesFin = True Then
                                    If SDIAS_PROYECTA + SumaDiasReal = 0 Then
                                        .Item("IMP1").Total = 0
                                    Else
                                        .Item("IMP1").Total = (Impuesto - mANUALES.Item("IMP1").AcumuladoMensual)
                                    End If
                                Else
                                    If SDIAS_PROYECTA + SumaDiasReal = 0 Then
                                        .Item("IMP1").Total = 0
                                    Else
                                        .Item("IMP1").Total = (Impuesto) / SDIAS * SumaDiasReal
                                    End If
                                End If
                            End If

                        End If

                        If .Item("CRED").Capturado = True Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        Else

                            ' The subsidy is prorated with the same category and month-end rules
                            ' as the tax. The only exception is that a zero or negative table
                            ' amount skips proration entirely.
                            Subsidio = mTablaISPT15.CuotaFija

                            If Subsidio > 0 Then


                                If mPERIODO.Categoria = "SEMANAL" Then
                                    If mPERIODO.IsMesFin = True Then
                                        If SDIAS_PROYECTA + SumaDiasReal = 0 Then
                                            .Item("CRED").Total = 0
                                        Else
                                            .Item("CRED").Total = (Subsidio - mANUALES.Item("CRED").AcumuladoMensual)
                                        End If
                                    Else
                                        If SDIAS_PROYECTA + SumaDiasReal = 0 Then
                                            .Item("CRED").Total = 0
                                        Else
                                            .Item("CRED").Total = (Subsidio - mANUALES.Item("CRED").AcumuladoMensual) / SDIAS * SumaDiasReal
                                        End If
                                    End If

                                End If

                                If mPERIODO.Categoria = "QUINCENAL" Then
                                    If mPERIODO.IsMesFin = True Then
                                        If SDIAS_PROYECTA + SumaDiasReal = 0 Then
                                            .Item("CRED").Total = 0
                                        Else
                                            .Item("CRED").Total = (Subsidio - mANUALES.Item("CRED").AcumuladoMensual)
                                        End If
                                    Else
                                        If SDIAS_PROYECTA + SumaDiasReal = 0 Then
                                            .Item("CRED").Total = 0
                                        Else
                                            .Item("CRED").Total = (Subsidio) / SDIAS * SumaDiasReal
                                        End If
                                    End If
                                End If

                            Else

                                ' With no subsidy in the table, any positive CRED accumulated this
                                ' month is reversed by a negative CRED of the same size.
                                .Item("CRED").Total = 0
                                If mANUALES.Item("CRED").AcumuladoMensual > 0 Then
                                    .Item("CRED").Total = mANUALES.Item("CRED").AcumuladoMensual * -1
                                End If

                            End If

                        End If
                    Else
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                    End If


                    ISRAnt = .Item("IMP1").Total - .Item("CRED").Total

                    If ISRAnt > 0 Then
                        .Item("51").Total = ISRAnt
                        .Item("51A").Total = 0
                    ElseIf ISRAnt < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = ISRAnt
                    End If


                    ' Before month end, a non-zero 51A clears both 51 and 51A and sets CRED equal
                    ' to IMP1, so the period nets to zero. Only a negative 51A can reach this
                    ' point, because the split writes only negatives to 51A, unless 51A already
                    ' held an earlier Total.
                    If mPERIODO.IsMesFin = False And .Item("51A").Total <> 0 Then

                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                        .Item("CRED").Total = .Item("IMP1").Total


                    End If

                    ' At month end, a negative 51A is prorated by the days actually counted over
                    ' the nominal days. Example: -280 / 28 * 21 = -210.
                    If mPERIODO.IsMesFin = True And .Item("51A").Total < 0 Then

                        .Item("51A").Total = (.Item("51A").Total / NO_TOTAL_DIAS) * (mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + SumaDiasReal)

                    End If

                    ' Captured 51 and 51A override everything above, and 51A is applied last.
                    If .Item("51").Capturado = True Then
                        .Item("51").Total = .Item("51").Cap1
                        .Item("51A").Total = 0
                    End If

                    If .Item("51A").Capturado = True Then
                        .Item("51A").Total = .Item("51A").Cap1
                        .Item("51").Total = 0
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes tax and subsidy directly from the table named in mPERIODO.Tabla_Ispt, using only
    ''' this period's PGR1, with no projection and no month-to-date accumulations. A zero or
    ''' negative base gives 0 for both before the capture overrides are applied. Then it performs
    ''' the same 51/51A split and capture precedence as the other d_51 routines.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim PERCEPCION_GRAVABLE As Double
        Dim Impuesto As Double
        Dim Subsidio As Double
        Dim ISRAnt As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS


                    PERCEPCION_GRAVABLE = .Item("PGR1").Total

                    Impuesto = 0
                    Subsidio = 0

                    If PERCEPCION_GRAVABLE > 0 Then
                        Impuesto = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, PERCEPCION_GRAVABLE)
                        Subsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, PERCEPCION_GRAVABLE)
                    End If


                    .Item("IMP1").Total = Impuesto
                    .Item("CRED").Total = Subsidio

                    If .Item("IMP1").Capturado = True Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    End If
                    If .Item("CRED").Capturado = True Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    End If

                    ISRAnt = .Item("IMP1").Total - .Item("CRED").Total

                    If ISRAnt > 0 Then
                        .Item("51").Total = ISRAnt
                        .Item("51A").Total = 0
                    ElseIf ISRAnt < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = ISRAnt
                    End If

                    If .Item("51").Capturado = True Then
                        .Item("51").Total = .Item("51").Cap1
                        .Item("51A").Total = 0
                    End If

                    If .Item("51A").Capturado = True Then
                        .Item("51A").Total = .Item("51A").Cap1
                        .Item("51").Total = 0
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only the capture override for 51C. An uncaptured 51C keeps its previous Total.
    ''' Exento and Gravado are both set to 0, so this concept never adds to the taxed or exempt
    ''' parts.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado = True Then
                    .Item("51C").Total = .Item("51C").Cap1

                End If
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the capture override for 51D, with Exento and Gravado zeroed. Unlike
    ''' d_51D_AjusteAnualIspt, it ignores Cap3 and always takes Cap1.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado = True Then
                    .Item("51D").Total = .Item("51D").Cap1

                End If
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes 51B for concepts 30, 21 and 29 when their Reglamento is 86. For each, the yearly
    ''' taxable amount is converted to a 30-day slice (Beta) and added to a 30-day salary base. The
    ''' tax increase that slice causes gives an effective rate, and that rate is applied to the
    ''' whole amount. Special periods then have their regular tax concepts cleared.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim SalarioDiario As Double

        '    Parametros globales
        Dim oImss As New CLS_IMPUESTOS
        Dim oIspt As New CLS_IMPUESTOS

        '    ' Calculos derivados de las Proyecciones de Impuestos Anuales
        Dim oIsptANU As New CLS_IMPUESTOS


        '    'para separar los impuestos retroactivo normal y los anuales
        Dim ImpuestoRetroactivoNormal As Double
        Dim ImpuestoRetroactivoANU21 As Double
        Dim ImpuestoRetroactivoANU29 As Double

        Dim Alfa As Double
        Dim Beta As Double
        Dim BaseGravable As Double
        Dim BaseQuincenal As Double

        Dim DiasP As Integer
        Dim DifIsptAntEX1 As Double

        Try

            With mCONCEPTOS

                ' Calculo del isr sin liquidacion
                SalarioDiario = mTRABAJADOR.SueldoDiario
                ' DiasP is fixed at 30 in every case, so BaseQuincenal is the worker's daily
                ' salary times 30.
                DiasP = 30

                BaseQuincenal = SalarioDiario * DiasP
                ' oImss holds the tax on salary alone. Each concept's increment is measured
                ' against this one baseline.
                oImss.CalculoReglamento113_(BaseQuincenal)


                ' Reglamento para los conceptos 30 y 51B ISR ordinario
                If .Item("30").Reglamento = 86 Then
                    ' Precedence for concept 30: a captured 51B wins. Next, a captured 51D with
                    ' Cap3 = 1 supplies its Cap1. A captured 51D with any other Cap3 leaves the
                    ' normal amount at 0. Only when neither is captured is the rate computed.
                    If .Item("51B").Capturado = True Then
                        ImpuestoRetroactivoNormal = .Item("51B").Cap1
                    Else

                        ' d_51D_AjusteAnualIspt sets 51D's own Total to 0.01 when Cap3 is
                        ' non-zero, so with Cap3 = 1 the captured amount reaches 51B through this
                        ' branch instead.
                        If .Item("51D").Capturado = True Then
                            If .Item("51D").Cap3 = 1 Then
                                ImpuestoRetroactivoNormal = .Item("51D").Cap1

                            End If
                        Else

                            ' Calculo de la base gravable
                            Alfa = (.Item("30").Total - .Item("EX30").Total)

                            ' sacar la beta
                            Beta = (Alfa / 365) * DiasP

                            ' obtener la base mensual gravable
                            BaseGravable = BaseQuincenal + Beta

                            ' Calculo del isr con base nueva
                            oIspt.CalculoReglamento113_(BaseGravable)


                            ' pasar a tasa mensual el deducible
                            DifIsptAntEX1 = oIspt.ISPT - oImss.ISPT

                            ' calcular deducible mensual
                            If Beta <> 0 Then
                                ' Effective rate. Example: a SueldoDiario of 500 gives 15000. A
                                ' concept 30 of 36500 with EX30 0 gives Beta 3000 and BaseGravable
                                ' 18000. If the tax rises by 600, the rate is 0.2 and the amount
                                ' is 0.2 * 36500 = 7300.
                                Alfa = DifIsptAntEX1 / Beta

                                ' obtener el deducible real 
                                ImpuestoRetroactivoNormal = (Alfa * (.Item("30").Total - .Item("EX30").Total))

                            Else
                                ImpuestoRetroactivoNormal = 0
                            End If

                        End If
                    End If
                Else
                    ImpuestoRetroactivoNormal = 0
                End If
                ' Concept 21 uses the same steps as concept 30, with EX21 subtracted as its exempt
                ' part, but it has no 51B or 51D override of its own.
                If .Item("21").Reglamento = 86 Then

                    ' Calculo de la base gravable
                    Alfa = (.Item("21").Total - .Item("EX21").Total)

                    ' sacar la beta
                    Beta = (Alfa / 365) * DiasP

                    ' obtener la base mensual gravable
                    BaseGravable = BaseQuincenal + Beta

                    ' Calculo del isr con base nueva
                    oIsptANU.CalculoReglamento113_(BaseGravable)

                    ' pasar a tasa mensual el deducible
                    DifIsptAntEX1 = oIsptANU.ISPT - oImss.ISPT

                    ' calcular deducible mensual
                    If Beta <> 0 Then
                        Alfa = DifIsptAntEX1 / Beta

                        ' obtener el deducible real 
                        ImpuestoRetroactivoANU21 = (Alfa * (.Item("21").Total - .Item("EX21").Total))

                    Else
                        ImpuestoRetroactivoANU21 = 0
                    End If

                Else
                    ImpuestoRetroactivoANU21 = 0
                End If

                ' Reglamento para el concepto 29 ISR ANUAL
                If .Item("29").Reglamento = 86 Then

                    ' Calculo de la base gravable
                    Alfa = (.Item("29").Total)

                    ' sacar la beta
                    Beta = (Alfa / 365) * DiasP

                    ' obtener la base mensual gravable
                    BaseGravable = BaseQuincenal + Beta

                    ' Calculo del isr con base nueva
                    oIsptANU.CalculoReglamento113_(BaseGravable)

                    ' pasar a tasa mensual el deducible
                    DifIsptAntEX1 = oIsptANU.ISPT - oImss.ISPT

                    ' calcular deducible mensual
                    If Beta <> 0 Then
                        ' For concept 29, the whole Total is taken as Alfa, with no exempt part
                        ' subtracted. oIsptANU is recalculated for this base, so it no longer
                        ' holds concept 21's result.
                        Alfa = DifIsptAntEX1 / Beta

                        ' obtener el deducible real 
                        ImpuestoRetroactivoANU29 = (Alfa * (.Item("29").Total))

                    Else
                        ImpuestoRetroactivoANU29 = 0
                    End If
                Else
                    ImpuestoRetroactivoANU29 = 0
                End If
                ' A captured 51B replaces the sum of the three amounts. Without a capture, the sum
                ' is used, and a negative sum is raised to 0.
                If .Item("51B").Capturado = True Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    .Item("51B").Total = ImpuestoRetroactivoNormal + ImpuestoRetroactivoANU21 + ImpuestoRetroactivoANU29

                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If
                End If



                ' In periods marked IsEspecial but not IsEspecial2, the regular tax concepts are
                ' cleared and only 51B is kept. If a d_51 routine runs after this one, its writes
                ' would replace these zeros.
                If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then

                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Gives a captured 51D its Total from Cap3. An uncaptured 51D is not touched.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("51D")
                If .Capturado = True Then
                    ' A Cap3 of 0 uses Cap1 directly. Any other Cap3 leaves 51D at 0.01, and in
                    ' that case d_51x_REGLAMENTO_86_ takes Cap1 into 51B when Cap3 is 1.
                    If .Cap3 = 0 Then
                        .Total = .Cap1
                    Else
                        'Se coloca 0.01 para que no pase errores de detener la maquina.
                        .Total = 0.01
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

#End Region

End Class
