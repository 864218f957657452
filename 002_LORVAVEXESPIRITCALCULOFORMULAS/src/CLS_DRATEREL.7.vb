' Computes per-worker tax amounts and writes them as Totals into the concept collection passed in,
' keyed by strings such as PGR1, IMP1, CRED, 51 and 51A; results are stored there, not returned.
' Each routine reads this period's totals and, where given, month-to-date accumulations from
' mANUALES, then looks up bracket rows through CLS_TABLAS_IMPUESTOS or CLS_IMPUESTOS. On each row
' it applies lower-limit, percentage and fixed-quota arithmetic. A concept flagged Capturado, or
' in some routines any nonzero Cap1, Cap2 or Cap3, overrides the computed Total, and the first
' nonzero of those fields wins. Exceptions are caught per routine and shown in a message box
' naming it, so any Totals written before the failure remain.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Partial Public Class CLS_DRATEREL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Projects this period's PGR1 over the month's remaining periods and applies the 113 row's
    ''' bracket formula to that projection. It subtracts what was already accumulated this month and
    ''' spreads the remainder evenly over the pending periods. Example: SecuenciasMes 4 and
    ''' SecuenciaActual 2 give 3 pending periods, and a PGR1 of 2,000 with 1,500 already accumulated
    ''' projects 7,500.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim PROYECTADO, ISPT, IMPUESTO, LIMITE_INFERIOR, CUOTA_FIJA, FACTOR, CREDITO As Double
        Dim TABLA113, TABLA114, TABLA115 As CLS_TABLAS_IMPUESTOS
        Dim PERIODOS As Integer
        Try
            With mCONCEPTOS
                ' The current period counts as pending. A sequence past the month's end is clamped
                ' to 1 on the next line, so the later divisions never use zero or a negative
                ' divisor.
                PERIODOS = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                If PERIODOS <= 0 Then PERIODOS = 1
                ' A captured PGR1 replaces the period total and is used directly as the
                ' projection, without multiplying by pending periods or adding the month's
                ' accumulation.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    PROYECTADO = .Item("PGR1").Total
                Else
                    PROYECTADO = .Item("PGR1").Total * PERIODOS + mANUALES.Item("PGR1").AcumuladoMensual
                End If
                ' The test uses this period's total, not the projection. A zero or negative PGR1
                ' here zeroes IMP1, CRED and SUBS even when earlier periods of the month
                ' accumulated income.
                If .Item("PGR1").Total > 0.0 Then
                    TABLA113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PROYECTADO)
                    TABLA114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PROYECTADO)
                    TABLA115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PROYECTADO)
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        ' Bracket formula: the excess over the row's lower limit times its
                        ' percentage, plus its fixed quota. Example: projection 7,500, limit
                        ' 6,000, rate 10 and quota 300 give 1,500 × 0.10 + 300 = 450.
                        LIMITE_INFERIOR = TABLA113.LimiteInferior
                        CUOTA_FIJA = TABLA113.CuotaFija
                        FACTOR = TABLA113.Excedente / 100
                        IMPUESTO = (PROYECTADO - LIMITE_INFERIOR) * FACTOR + CUOTA_FIJA
                        ' Subtracting the IMP1 already accumulated this month leaves what the
                        ' pending periods still owe.
                        .Item("IMP1").Total = IMPUESTO - mANUALES.Item("IMP1").AcumuladoMensual
                    End If
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        ' The credit is the fixed quota of the 115 row found for the same
                        ' projection, less any credit already accumulated this month.
                        CREDITO = TABLA115.CuotaFija
                        .Item("CRED").Total = CREDITO - mANUALES.Item("CRED").AcumuladoMensual
                    End If
                    ' The division also applies to captured values, so a captured IMP1 or CRED is
                    ' treated as the amount for all pending periods and is split. Example: 450
                    ' over 3 periods gives 150.
                    .Item("IMP1").Total = .Item("IMP1").Total / PERIODOS
                    .Item("CRED").Total = .Item("CRED").Total / PERIODOS
                Else
                    .Item("IMP1").Total = 0.0
                    .Item("CRED").Total = 0.0
                    .Item("SUBS").Total = 0.0
                End If
                ' A positive net goes to 51 and clears 51A. A negative net goes to 51A and clears
                ' 51. A net of exactly zero writes neither, so both keep their previous Totals.
                ISPT = .Item("IMP1").Total - .Item("CRED").Total
                If ISPT > 0.0 Then
                    .Item("51").Total = ISPT
                    .Item("51A").Total = 0.0
                ElseIf ISPT < 0.0 Then
                    .Item("51").Total = 0.0
                    .Item("51A").Total = ISPT
                End If
                ' A captured 51 takes its first nonzero Cap field and always clears 51A. If all
                ' three Caps are zero, the computed 51 stays.
                If .Item("51").Capturado Then
                    If Not .Item("51").Cap1 = 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf Not .Item("51").Cap2 = 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf Not .Item("51").Cap3 = 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0.0
                End If
                ' 51A is checked after 51, so when both are captured, 51A's capture wins and 51
                ' ends at zero.
                If .Item("51A").Capturado Then
                    If Not .Item("51A").Cap1 = 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf Not .Item("51A").Cap2 = 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf Not .Item("51A").Cap3 = 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0.0
                End If
            End With
        Catch ex As Exception
            ' The worker's Clave in the message identifies which employee failed. The exception is
            ' not rethrown, so the caller carries on.
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Day-based variant. Income is projected by adding SueldoDiario for the month's still-pending
    ''' days. The month's remaining IMP1 and CRED are then prorated by this period's days, except in
    ''' the month's closing period (IsMesFin), where the whole remainder is charged. A period counts
    ''' 7 days when SEMANAL and 15 otherwise.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim PROYECTADO, PERIODOS_PEND, DIAS_PEND, DIAS_ESTIMADOS, DIAS_ACTUALES As Double
        Dim DIAS_PERIODO, DIAS_MES, DIAS_ACUMULADOS As Integer
        Dim ISPT, IMPUESTO, CREDITO As Double
        Dim LIMITE_INFERIOR, CUOTA_FIJA, FACTOR As Double
        Dim TABLA113, TABLA114, TABLA115 As CLS_TABLAS_IMPUESTOS
        Try
            With mCONCEPTOS
                PERIODOS_PEND = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                If PERIODOS_PEND <= 0 Then PERIODOS_PEND = 1
                ' Any category other than SEMANAL gets 15 days here. The IMP1 and CRED branches
                ' below only act on SEMANAL and QUINCENAL, so for other categories those
                ' uncaptured Totals are left as they were.
                DIAS_PERIODO = IIf(mPERIODO.Categoria = "SEMANAL", 7, 15)
                ' DIAS_PEND excludes the current period and is zero in the closing period, while
                ' DIAS_ESTIMADOS includes the current period. Example: weekly, 4 sequences,
                ' current 2 gives 3 pending periods, DIAS_PEND 21 − 7 = 14 and DIAS_ESTIMADOS 21.
                DIAS_PEND = IIf(mPERIODO.IsMesFin, 0, PERIODOS_PEND * DIAS_PERIODO)
                If DIAS_PEND > 0 Then DIAS_PEND -= DIAS_PERIODO
                DIAS_ESTIMADOS = IIf(mPERIODO.IsMesFin, 0, PERIODOS_PEND * DIAS_PERIODO)
                ' Nominal days in the month. It is used only to prorate a negative 51A in the
                ' closing period.
                DIAS_MES = mPERIODO.SecuenciasMes * DIAS_PERIODO
                ' This period's days come from the DVIG, SEPD and DVAC totals. DIAS_ACUMULADOS
                ' adds their month accumulations to these. Because DIAS_ACUMULADOS is an Integer,
                ' fractional days are rounded on assignment.
                DIAS_ACTUALES = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DVAC").Total
                DIAS_ACUMULADOS = DIAS_ACTUALES + mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    PROYECTADO = .Item("PGR1").Total
                Else
                    ' Example: PGR1 1,400, plus 2,800 accumulated, plus SueldoDiario 200 × 14
                    ' pending days, projects 7,000.
                    PROYECTADO = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + mTRABAJADOR.SueldoDiario * DIAS_PEND
                End If
                If .Item("PGR1").Total > 0.0 Then
                    TABLA113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PROYECTADO)
                    TABLA114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PROYECTADO)
                    TABLA115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PROYECTADO)
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        LIMITE_INFERIOR = TABLA113.LimiteInferior
                        CUOTA_FIJA = TABLA113.CuotaFija
                        FACTOR = TABLA113.Excedente / 100
                        IMPUESTO = (PROYECTADO - LIMITE_INFERIOR) * FACTOR + CUOTA_FIJA
                        If mPERIODO.Categoria = "SEMANAL" Then
                            If mPERIODO.IsMesFin Then
                                ' DIAS_ACUMULADOS already includes DIAS_ACTUALES. With
                                ' non-negative day counts, this sum is zero only when no days were
                                ' counted this period or earlier in the month.
                                If DIAS_ACUMULADOS + DIAS_ACTUALES = 0 Then
                                    .Item("IMP1").Total = 0.0
                                Else
                                    ' In the closing period, the whole remaining month tax, less
                                    ' the IMP1 already accumulated, is charged at once.
                                    .Item("IMP1").Total = IMPUESTO - mANUALES.Item("IMP1").AcumuladoMensual
                                End If
                            Else
                                If DIAS_ACUMULADOS + DIAS_ACTUALES = 0 Then
                                    .Item("IMP1").Total = 0.0
                                Else
                                    ' Otherwise the remaining tax is spread per estimated day and
                                    ' multiplied by this period's days. Example: 420 remaining
                                    ' over 21 estimated days with 7 actual days gives 140. Outside
                                    ' the closing period, DIAS_ESTIMADOS is at least one period's
                                    ' days, so the division is defined.
                                    .Item("IMP1").Total = (IMPUESTO - mANUALES.Item("IMP1").AcumuladoMensual) / DIAS_ESTIMADOS * DIAS_ACTUALES
                                End If
                            End If
                        End If
                        If mPERIODO.Categoria = "QUINCENAL" Then
                            If mPERIODO.IsMesFin Then
                                If DIAS_ACUMULADOS + DIAS_ACTUALES = 0 Then
                                    .Item("IMP1").Total = 0.0
                                Else
                                    .Item("IMP1").Total = IMPUESTO - mANUALES.Item("IMP1").AcumuladoMensual
                                End If
                            Else
                                If DIAS_ACUMULADOS + DIAS_ACTUALES = 0 Then
                                    .Item("IMP1").Total = 0.0
                                Else
                                    ' Unlike the weekly branch, the non-closing QUINCENAL case
                                    ' prorates the full IMPUESTO without subtracting the month's
                                    ' accumulated IMP1.
                                    .Item("IMP1").Total = IMPUESTO / DIAS_ESTIMADOS * DIAS_ACTUALES
                                End If
                            End If
                        End If
                    End If
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        CREDITO = TABLA115.CuotaFija
                        ' A positive credit quota is prorated the same way as IMP1. This includes
                        ' the same weekly versus QUINCENAL difference in whether accumulated
                        ' credit is subtracted.
                        If CREDITO > 0.0 Then
                            If mPERIODO.Categoria = "SEMANAL" Then
                                If mPERIODO.IsMesFin Then
                                    If DIAS_ACUMULADOS + DIAS_ACTUALES = 0 Then
                                        .Item("CRED").Total = 0.0
                                    Else
                                        .Item("CRED").Total = CREDITO - mANUALES.Item("CRED").AcumuladoMensual
                                    End If
                                Else
                                    If DIAS_ACUMULADOS + DIAS_ACTUALES = 0 Then
                                        .Item("CRED").Total = 0.0
                                    Else
                                        .Item("CRED").Total = (CREDITO - mANUALES.Item("CRED").AcumuladoMensual) / DIAS_ESTIMADOS * DIAS_ACTUALES
                                    End If
                                End If
                            End If
                            If mPERIODO.Categoria = "QUINCENAL" Then
                                If mPERIODO.IsMesFin Then
                                    If DIAS_ACUMULADOS + DIAS_ACTUALES = 0 Then
                                        .Item("CRED").Total = 0.0
                                    Else
                                        .Item("CRED").Total = CREDITO - mANUALES.Item("CRED").AcumuladoMensual
                                    End If
                                Else
                                    If DIAS_ACUMULADOS + DIAS_ACTUALES = 0 Then
                                        .Item("CRED").Total = 0.0
                                    Else
                                        .Item("CRED").Total = CREDITO / DIAS_ESTIMADOS * DIAS_ACTUALES
                                    End If
                                End If
                            End If
                        Else
                            ' When the row gives no credit, any credit already accumulated this
                            ' month is reversed as a negative CRED. Example: 120 accumulated gives
                            ' a CRED of −120.
                            .Item("CRED").Total = 0.0
                            If mANUALES.Item("CRED").AcumuladoMensual > 0.0 Then
                                .Item("CRED").Total = mANUALES.Item("CRED").AcumuladoMensual * -1
                            End If
                        End If
                    End If
                Else
                    .Item("IMP1").Total = 0.0
                    .Item("CRED").Total = 0.0
                End If
                ' Same split as the other routines: positive goes to 51, negative goes to 51A, and
                ' an exact zero leaves both untouched.
                ISPT = .Item("IMP1").Total - .Item("CRED").Total
                If ISPT > 0.0 Then
                    .Item("51").Total = ISPT
                    .Item("51A").Total = 0.0
                ElseIf ISPT < 0.0 Then
                    .Item("51").Total = 0.0
                    .Item("51A").Total = ISPT
                End If
                ' Outside the closing period, a negative net is not kept. 51 and 51A are cleared,
                ' and CRED is set equal to IMP1 so that IMP1 minus CRED reads zero. A positive 51
                ' never triggers this, because 51A was zeroed alongside it.
                If Not mPERIODO.IsMesFin And Not .Item("51A").Total = 0.0 Then
                    .Item("51").Total = 0.0
                    .Item("51A").Total = 0.0
                    .Item("CRED").Total = .Item("IMP1").Total
                End If
                ' In the closing period, a negative 51A is scaled by the share of nominal month
                ' days covered by the DVIG and SEPD accumulations plus this period's days.
                ' Example: −300 with 28 nominal days and 21 counted days gives −225.
                If mPERIODO.IsMesFin And .Item("51A").Total < 0.0 Then
                    .Item("51A").Total = .Item("51A").Total / DIAS_MES * (mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + DIAS_ACTUALES)
                End If
                ' Captures override the results exactly as in d_51_ISPT_Proyecta, with 51A checked
                ' last so its capture wins.
                If .Item("51").Capturado Then
                    If Not .Item("51").Cap1 = 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf Not .Item("51").Cap2 = 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf Not .Item("51").Cap3 = 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0.0
                End If
                If .Item("51A").Capturado Then
                    If Not .Item("51A").Cap1 = 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf Not .Item("51A").Cap2 = 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf Not .Item("51A").Cap3 = 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0.0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Projects this period's PGR1 to a monthly figure and applies the 113 row to get IMP1. A
    ''' 114-row amount is split between SUBS and SUBN, and CRED comes from the 115 row's quota. Each
    ''' monthly amount is then scaled back to the period's days.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PROYECTADO, ISPT, SUBSIDIO, IMPUESTO, ISPT_MENSUAL, SUBSIDIO_MENSUAL, LIMITE_INFERIOR1, LIMITE_INFERIOR2, CUOTA_FIJA1 As Double
        Dim CUOTA_FIJA2, FACTOR1, FACTOR2, CREDITO, FACTOR_INFONAVIT, DT_IMSS As Double
        Dim DIAS_PROYECTA As Double
        Dim DT As DataTable
        Dim TABLA113, TABLA114, TABLA115 As CLS_TABLAS_IMPUESTOS
        Try
            With mCONCEPTOS
                ' The parameter value read first is immediately replaced by the fixed 30.4166, and
                ' that fixed figure is what every projection and scaling below uses.
                DIAS_PROYECTA = gPARAMS02.DiasProyecta
                DIAS_PROYECTA = 30.4166
                DT_IMSS = .Item("DNOM").Total + .Item("DPEND").Total
                ' The period's PGR1 per day is scaled to a month. For example, 3,000 over 15 days
                ' gives 200 × 30.4166 ≈ 6,083.32. A zero DT_IMSS gives no days to project, so
                ' PROYECTADO is then taken as 0.
                PROYECTADO = .Item("PGR1").Total / DT_IMSS * DIAS_PROYECTA
                ' A nonzero capture replaces PGR1 and the projection is redone. Capturado is not
                ' checked here, so any nonzero Cap field applies.
                If Not .Item("PGR1").Cap1 = 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    PROYECTADO = .Item("PGR1").Total / DT_IMSS * DIAS_PROYECTA
                ElseIf Not .Item("PGR1").Cap2 = 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    PROYECTADO = .Item("PGR1").Total / DT_IMSS * DIAS_PROYECTA
                ElseIf Not .Item("PGR1").Cap3 = 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    PROYECTADO = .Item("PGR1").Total / DT_IMSS * DIAS_PROYECTA
                End If
                If DT_IMSS = 0 Then PROYECTADO = 0.0
                TABLA113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PROYECTADO)
                TABLA114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PROYECTADO)
                TABLA115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PROYECTADO)
                LIMITE_INFERIOR1 = TABLA113.LimiteInferior
                CUOTA_FIJA1 = TABLA113.CuotaFija
                FACTOR1 = TABLA113.Excedente / 100
                IMPUESTO = (PROYECTADO - LIMITE_INFERIOR1) * FACTOR1 + CUOTA_FIJA1
                ' Example: a projection of 6,083.32 with limit 5,000, rate 10 and quota 200 gives
                ' 308.33 for the month. Over 15 days that is 308.33 / 30.4166 × 15 ≈ 152.05. When
                ' DT_IMSS is zero, every amount here is multiplied by zero days, so each starts at
                ' 0 before any capture.
                .Item("IMP1").Total = IMPUESTO / DIAS_PROYECTA * DT_IMSS
                If .Item("IMP1").Capturado Then
                    If Not .Item("IMP1").Cap1 = 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf Not .Item("IMP1").Cap2 = 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf Not .Item("IMP1").Cap3 = 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If
                LIMITE_INFERIOR2 = TABLA114.LimiteInferior
                CUOTA_FIJA2 = TABLA114.CuotaFija
                FACTOR2 = TABLA114.Excedente / 100
                ' The subsidy applies FACTOR1 from the 113 row times FACTOR2 from the 114 row to
                ' the excess over the 114 row's lower limit, adds the 114 quota, and multiplies
                ' the result by gPARAMS02.FactorSubcidio.
                SUBSIDIO = ((PROYECTADO - LIMITE_INFERIOR2) * FACTOR1 * FACTOR2 + CUOTA_FIJA2) * gPARAMS02.FactorSubcidio
                .Item("SUBS").Total = SUBSIDIO / DIAS_PROYECTA * DT_IMSS
                ' SUBN holds the part of the same amount that FactorSubcidio leaves out, so SUBS
                ' plus SUBN equals the unfactored amount for the period's days. Example: a factor
                ' of 0.8 on 100 gives SUBS 80 and SUBN 20 before scaling.
                .Item("SUBN").Total = ((PROYECTADO - LIMITE_INFERIOR2) * FACTOR1 * FACTOR2 + CUOTA_FIJA2 - SUBSIDIO) / DIAS_PROYECTA * DT_IMSS
                CREDITO = TABLA115.CuotaFija
                .Item("CRED").Total = CREDITO / DIAS_PROYECTA * DT_IMSS
                ' CRED has no Capturado test here, so any nonzero Cap field overrides the scaled
                ' credit.
                If Not .Item("CRED").Cap1 = 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf Not .Item("CRED").Cap2 = 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf Not .Item("CRED").Cap3 = 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If
                ' SUBS is deducted along with CRED. Unlike the other routines, a net of exactly
                ' zero takes the Else branch, setting both 51 and 51A to 0.
                ISPT = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)
                If ISPT > 0.0 Then
                    .Item("51").Total = ISPT
                    .Item("51A").Total = 0.0
                Else
                    .Item("51").Total = 0.0
                    .Item("51A").Total = ISPT
                End If
                ' A captured 51 does not clear 51A here. 51A's Cap fields override it even without
                ' Capturado, so both concepts may end up holding values.
                If .Item("51").Capturado Then
                    If Not .Item("51").Cap1 = 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf Not .Item("51").Cap2 = 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf Not .Item("51").Cap3 = 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If
                If Not .Item("51A").Cap1 = 0 Then
                    .Item("51A").Total = .Item("51A").Cap1
                ElseIf Not .Item("51A").Cap2 = 0 Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf Not .Item("51A").Cap3 = 0 Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 51B from concepts 30, 21 and 29 whenever their Reglamento is 86, using one
    ''' proportional method for each. A month of salary (SueldoDiario × 30) is taxed alone as the
    ''' base. The concept's taxable amount is prorated to 30/365 and added, the extra tax over the
    ''' base is divided by that prorated amount to get a rate, and the rate is applied to the full
    ''' taxable amount.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim IMPUESTO_FIN_FINIQ As New CLS_IMPUESTOS
        Dim IMPUESTO_FIN_PART As New CLS_IMPUESTOS
        Dim IMPUESTO_FIN_80 As New CLS_IMPUESTOS
        Dim GRAVADO_FIN_80 As Double
        Dim ISPT_FIN_80 As Double
        Dim ISPT_FIN_PART As Double
        Dim ISPT_FIN_FINIQ As Double
        Dim GRAVADO_FIN_PART As Double
        Dim GRAVADO_FIN_FINIQ As Double
        Dim GRAVADO_PROP_FINIQ As Double
        Dim GRAVADO_TOTAL_FINIQ As Double
        Dim GRAVADO_TOTAL As Double

        Dim GRAVADO_DIARIO As Double
        Dim DIAS As Integer
        Dim DIFERENCIA_ISPT As Double
        Dim FACTOR_CALCULO As Double
        Try
            With mCONCEPTOS
                ISPT_FIN_PART = 0.0
                ISPT_FIN_FINIQ = 0.0
                ISPT_FIN_80 = 0.0
                DIAS = 30
                GRAVADO_DIARIO = mTRABAJADOR.SueldoDiario * DIAS
                ' The ISPT of IMPUESTO_FIN_FINIQ is the base tax on one month of salary, and every
                ' difference below subtracts it.
                IMPUESTO_FIN_FINIQ.CalculoReglamento113_(GRAVADO_DIARIO)
                If .Item("30").Reglamento = 86 Then
                    ' For concept 30, a captured 51B supplies the amount. Otherwise a captured 51D
                    ' with Cap3 of 1 supplies its Cap1, and a captured 51D with any other Cap3
                    ' leaves 0. The proportional method runs only when neither is captured.
                    If .Item("51B").Capturado Then
                        ISPT_FIN_FINIQ = .Item("51B").Cap1
                    Else
                        If .Item("51D").Capturado Then
                            If .Item("51D").Cap3 = 1 Then
                                ISPT_FIN_FINIQ = .Item("51D").Cap1
                            End If
                        Else
                            ' Example: a 30 total of 40,000 with 4,000 exempt gives 36,000
                            ' taxable, prorated to about 2,958.90. If that raises the tax by 450,
                            ' the rate is about 0.152 and the amount is about 5,475.
                            GRAVADO_FIN_FINIQ = .Item("30").Total - .Item("EX30").Total
                            GRAVADO_PROP_FINIQ = (GRAVADO_FIN_FINIQ / 365) * DIAS
                            GRAVADO_TOTAL_FINIQ = GRAVADO_DIARIO + GRAVADO_PROP_FINIQ
                            IMPUESTO_FIN_PART.CalculoReglamento113_(GRAVADO_TOTAL_FINIQ)
                            DIFERENCIA_ISPT = IMPUESTO_FIN_PART.ISPT - IMPUESTO_FIN_FINIQ.ISPT
                            ' A zero prorated amount means there is nothing taxable, and this
                            ' check avoids dividing by zero.
                            If Not GRAVADO_PROP_FINIQ = 0 Then
                                FACTOR_CALCULO = DIFERENCIA_ISPT / GRAVADO_PROP_FINIQ
                                ISPT_FIN_FINIQ = GRAVADO_FIN_FINIQ * FACTOR_CALCULO
                            Else
                                ISPT_FIN_FINIQ = 0
                            End If
                        End If
                    End If
                Else
                    ISPT_FIN_FINIQ = 0
                End If
                ' Concept 21 subtracts its exempt EX21 part, and its result goes into ISPT_FIN_80.
                If .Item("21").Reglamento = 86 Then
                    GRAVADO_FIN_PART = .Item("21").Total - .Item("EX21").Total
                    GRAVADO_FIN_80 = (GRAVADO_FIN_PART / 365) * DIAS
                    GRAVADO_TOTAL = GRAVADO_DIARIO + GRAVADO_FIN_80
                    IMPUESTO_FIN_80.CalculoReglamento113_(GRAVADO_TOTAL)
                    DIFERENCIA_ISPT = IMPUESTO_FIN_80.ISPT - IMPUESTO_FIN_FINIQ.ISPT
                    If Not GRAVADO_FIN_80 = 0 Then
                        FACTOR_CALCULO = DIFERENCIA_ISPT / GRAVADO_FIN_80
                        ISPT_FIN_80 = GRAVADO_FIN_PART * FACTOR_CALCULO
                    Else
                        ISPT_FIN_80 = 0
                    End If
                Else
                    ISPT_FIN_80 = 0
                End If
                ' Concept 29 uses its whole Total with no exempt part, and its result goes into
                ' ISPT_FIN_PART.
                If .Item("29").Reglamento = 86 Then
                    GRAVADO_FIN_PART = .Item("29").Total
                    GRAVADO_FIN_80 = (GRAVADO_FIN_PART / 365) * DIAS
                    GRAVADO_TOTAL = GRAVADO_DIARIO + GRAVADO_FIN_80
                    IMPUESTO_FIN_80.CalculoReglamento113_(GRAVADO_TOTAL)
                    DIFERENCIA_ISPT = IMPUESTO_FIN_80.ISPT - IMPUESTO_FIN_FINIQ.ISPT
                    If Not GRAVADO_FIN_80 = 0 Then
                        FACTOR_CALCULO = DIFERENCIA_ISPT / GRAVADO_FIN_80
                        ISPT_FIN_PART = GRAVADO_FIN_PART * FACTOR_CALCULO
                    Else
                        ISPT_FIN_PART = 0
                    End If
                Else
                    ISPT_FIN_PART = 0
                End If
                ' A captured 51B overrides the sum of the three parts. Otherwise a negative sum is
                ' floored at zero.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    .Item("51B").Total = ISPT_FIN_FINIQ + ISPT_FIN_80 + ISPT_FIN_PART
                    If .Item("51B").Total < 0.0 Then
                        .Item("51B").Total = 0.0
                    End If
                End If
                ' In a period flagged IsEspecial but not IsEspecial2, the ordinary amounts 51,
                ' 51A, IMP1 and CRED are zeroed, leaving 51B as the only tax amount set here.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0.0
                    .Item("51").Total = 0.0
                    .Item("IMP1").Total = 0.0
                    .Item("CRED").Total = 0.0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_DRATEREL.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 51C to its first nonzero capture, or to 0 when it is captured with all Caps zero. When
    ''' 51C is not captured, it gets PGR3 times an effective monthly rate.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Dim DIAS As Integer
        Dim GRAVADO As Double
        Dim FACTOR As Double = 0.0
        Dim RECIBIO As Double
        Dim AJUSTE_ISPT As Double
        Dim IMPUESTO As New CLS_IMPUESTOS
        Dim C79 As CLS_CONCEPTO
        Try
            C79 = mCONCEPTOS.Item("51C")
            If C79.Capturado Then
                If Not C79.Cap1 = 0 Then
                    C79.Total = C79.Cap1
                ElseIf Not C79.Cap2 = 0 Then
                    C79.Total = C79.Cap2
                ElseIf Not C79.Cap3 = 0 Then
                    C79.Total = C79.Cap3
                Else
                    C79.Total = 0
                End If
            Else
                DIAS = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                GRAVADO = mTRABAJADOR.SueldoDiario * DIAS
                IMPUESTO.CalculoReglamento113_(GRAVADO)
                ' Effective rate on a month of salary, using the calendar days of FechaInicial's
                ' month. For example, tax 900 on 9,000 gives 0.10, and PGR3 of 2,000 gives 200. A
                ' zero SueldoDiario leaves the rate at 0. The result is stored in concept 51C.
                If Not GRAVADO = 0 Then FACTOR = IMPUESTO.ISPT / GRAVADO
                ' The full PGR3 Total is multiplied by the rate, with no exempt part subtracted.
                RECIBIO = mCONCEPTOS.Item("PGR3").Total
                AJUSTE_ISPT = RECIBIO * FACTOR
                C79.Total = AJUSTE_ISPT
            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only when 51D is captured. A Cap3 of zero makes Cap1 the Total, and any other Cap3 sets
    ''' the Total to 0.01. When 51D is not captured, its Total is left untouched.
    ''' d_51x_REGLAMENTO_86_ reads the same Cap3 field.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("51D")
                If .Capturado Then
                    If .Cap3 = 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0.01
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Any nonzero Cap of 51B replaces its Total, checked in Cap1, Cap2, Cap3 order, without
    ''' looking at Capturado. When all three are zero, the existing Total stays.
    ''' </summary>
    Function d_51B_AJUSTE_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If Not .Item("51B").Cap1 = 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf Not .Item("51B").Cap2 = 0 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf Not .Item("51B").Cap3 = 0 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 51C takes its Cap1, or 0 when Cap1 is zero. Otherwise each balance row for 51C
    ''' adds to the Total the smaller of its remaining Saldo and its planned Descuento, and stores
    ''' what is left as the concept's Saldo.
    ''' </summary>
    Function d_51C_AJUSTE_CREDITO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Dim DifCredito As Double
        Dim Saldo As CLS_SALDOS
        Dim Concepto As CLS_CONCEPTO
        Try
            If mCONCEPTOS.Item("51C").Capturado Then
                If Not mCONCEPTOS.Item("51C").Cap1 = 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                ' When mSALDOS is Nothing, the balance step is skipped and 51C keeps its current
                ' values.
                If Not mSALDOS Is Nothing Then
                    For Each Saldo In mSALDOS
                        If Saldo.ClaveConcepto = "51C" Then
                            DifCredito = Saldo.Saldo - Saldo.Descuento
                            Concepto = mCONCEPTOS.Item("51C")
                            ' Total is added to, not reset, so it builds on whatever the concept
                            ' already held. Example: Saldo 500 with Descuento 200 adds 200 and
                            ' leaves 300, while Saldo 150 with Descuento 200 adds 150 and leaves
                            ' 0. With several matching rows, the last one decides Saldo.
                            Concepto.Total += IIf(DifCredito > 0, Saldo.Descuento, Saldo.Saldo)
                            mCONCEPTOS.Item("51C").Saldo = IIf(DifCredito > 0, DifCredito, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a nonzero capture changes 51E, taken in Cap1, Cap2, Cap3 order. Otherwise its Total is
    ''' left as it was.
    ''' </summary>
    Function d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If Not .Item("51E").Cap1 = 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf Not .Item("51E").Cap2 = 0 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf Not .Item("51E").Cap3 = 0 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When 51B is captured, Cap1 becomes the Total even if it is zero. Exento and Gravado are
    ''' zeroed on every call, whether or not it is captured.
    ''' </summary>
    Function d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                End If
                .Item("51B").Exento = 0.0
                .Item("51B").Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 51C: a captured Cap1 sets the Total, and the exempt and taxable parts are
    ''' cleared unconditionally.
    ''' </summary>
    Function d_51C_ISR_INDEM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If
                .Item("51C").Exento = 0.0
                .Item("51C").Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for 51D. Unlike d_51D_AjusteAnualIspt, Cap3 is ignored here, so a captured 51D
    ''' always takes Cap1.
    ''' </summary>
    Function d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If
                .Item("51D").Exento = 0.0
                .Item("51D").Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

End Class
