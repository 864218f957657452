' Payroll concept calculations for one worker and one period, each method reading and writing
' entries of a concept collection keyed by code strings such as "PGR1", "IMP1", "CRED", "51" and
' "51A". Methods take captured overrides (Cap1, Cap2, Cap3, Capturado) or compute totals from tax
' tables, period days and month-to-date accumulations held in a second collection, then store the
' result in Total in place; the functions return no value of their own. The collections are shared
' mutable state, so call order matters: the "50" and "56B" methods add into PGR1, which the tax
' methods then read, and the "51D" method writes "890Z" and "590Z" totals that later steps see.
' Every method catches its own exceptions and shows the message in a message box instead of
' propagating them.
Imports LORVAVEX.ESPIRIT.MODELO.CONTEXTOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.MODFORMULAS

Partial Public Class CLS_TORLERA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept "50" from the first non-zero capture, adds it to PGR1 and marks it fully
    ''' taxable. For Cap1 = 0, Cap2 = 1500, Cap3 = 900 the Total becomes 1500 and PGR1 grows by
    ''' 1500.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tabla As System.Data.DataTable
        Try


            With mCONCEPTOS
                ' When all three captures are zero, Total keeps whatever it held before the call,
                ' and that value is still added to PGR1 below.
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                ' This accumulates rather than assigns, so running the method twice in one
                ' calculation adds the amount to PGR1 twice; it has to run before any tax method
                ' that reads PGR1.
                .Item("PGR1").Total += .Item("50").Total


                ' With Exento forced to zero, Gravado always equals Total.
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With

        Catch ex As Exception
            ' The error is only reported: mCONCEPTOS keeps whatever changes were made before the
            ' failure, and the caller gets the same empty result as on success.
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-non-zero capture, PGR1 accumulation and fully taxable split as the "50" method,
    ''' applied to concept "56B".
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim tabla As System.Data.DataTable
        Try
            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If

                ' Accumulates into PGR1, so a repeated call counts the amount again.
                .Item("PGR1").Total += .Item("56B").Total


                ' Exento at zero makes Gravado equal Total.
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Copies Cap1 of "890Z" into its Total only when the concept is flagged as captured; Cap2 and
    ''' Cap3 are not consulted, and an uncaptured entry keeps its Total, including a value written
    ''' by the "51D" adjustment.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tabla As System.Data.DataTable
        Try
            ' The inner With block takes precedence, so every leading-dot Item call below resolves
            ' against mCONCEPTOS, not the worker.
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("890Z").Capturado Then
                        .Item("890Z").Total = .Item("890Z").Cap1
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirror of the "890Z" method for "590Z": a captured Cap1 replaces the Total; otherwise the
    ''' existing Total, possibly set by the "51D" adjustment, stays.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tabla As System.Data.DataTable
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("590Z").Capturado Then
                        .Item("590Z").Total = .Item("590Z").Cap1
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes "51B" as the extra tax caused by the amounts in "08A", "31" net of "EX31", and
    ''' "31A", each counted only when its Reglamento is 86. For each amount it adds a monthly share
    ''' (amount / 365 * 30.4) to the monthly salary, divides the tax increase over the salary-only
    ''' tax by that share to get a rate, and applies the rate to the whole amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim tabla As System.Data.DataTable
        ' impUno holds the salary-only baseline; impDos is recalculated for each amount and its
        ' ISPT is read right after each call, so the three blocks reuse it in sequence without
        ' interfering.
        Dim impUno As New CLS_IMPUESTOS
        Dim impDos As New CLS_IMPUESTOS
        Dim impTres As New CLS_IMPUESTOS

        Try
            With mCONCEPTOS
                Dim diasMensuales As Integer, sueldoMensual As Double
                Dim PTU As Double, impTotalPtu As Double, impPtuSinSubsEmp As Double, impTotal As Double
                Dim BaseParaDiasRest As Double, impBaseDiasParaDiasRest As Double
                Dim ImpuestoRest As Double, DiferenciaImp As Double, ImpTotal_DiasRest As Double
                Dim DiferenciaDeImp As Double
                Dim impTotalBaseDiasRest As Double, impDiasPorRest As Double
                Dim impPtuRest As Double
                Dim ImpPtu31 As Double

                'Días del mes
                diasMensuales = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                'Sueldo Mensual
                sueldoMensual = mTRABAJADOR.SueldoDiario * 30
                'Impuesto PTU del ejercicio actual (31 y 31A)
                ImpPtu31 = 0
                'Impuesto PTU anterior (08A)
                ImpPtuRest = 0

                'Impuesto base gravada actual
                impUno.CalculoReglamento113SinSubsEmp_(sueldoMensual)

                ' A captured "51B" wins outright: Exit Try skips every block below, so none of the
                ' reglamento amounts are evaluated and Cap1 is not clamped.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                    Exit Try
                End If

                'PTU Anterior Reglamento86 / Se usa saldo.cargo2
                If .Item("08A").Reglamento = 86 Then
                    'Ejercicio actual del reglamento 86 / Se usa saldo.cargo2
                    PTU = .Item("08A").Total
                    'Ptu de repartir
                    BaseParaDiasRest = PTU / 365 * 30.4
                    'Ptu de repartir + sueldo mensual
                    impBaseDiasParaDiasRest = sueldoMensual + BaseParaDiasRest
                    'ImpuestoRestParaDiasRestantes
                    impDos.CalculoReglamento113SinSubsEmp_(impBaseDiasParaDiasRest)
                    'DiferenciaImpuestoMasPTU
                    DiferenciaDeImp = impDos.ISPT - impUno.ISPT
                    ' Worked example: SueldoDiario 500 gives a monthly salary of 15000; an "08A"
                    ' amount of 3650 gives a share of 3650 / 365 * 30.4 = 304. If the tax on 15304
                    ' exceeds the tax on 15000 by 60, the rate is 60 / 304 ≈ 0.1974 and the result
                    ' is 3650 * 0.1974 ≈ 720.4. A zero amount makes the share zero, and this guard
                    ' yields 0 instead of a non-finite rate.
                    If BaseParaDiasRest <> 0 Then
                        'PorDiaImpuestoRestante
                        ImpuestoRest = DiferenciaDeImp / BaseParaDiasRest
                        'Resultado
                        ImpPtuRest = PTU * ImpuestoRest
                    Else
                        ImpPtuRest = 0
                    End If
                Else
                    ImpPtuRest = 0
                End If


                'PTU Ejercicio actual del reglamento 86 (31)
                If .Item("31").Reglamento = 86 Then
                    'Ejercicio actual del reglamento 86 (31)
                    PTU = .Item("31").Total - .Item("EX31").Total
                    'Ptu de repartir
                    BaseParaDiasRest = PTU / 365 * 30.4
                    'Ptu de repartir + sueldo mensual
                    impBaseDiasParaDiasRest = sueldoMensual + BaseParaDiasRest
                    'ImpuestoRestParaDiasRestantes
                    impDos.CalculoReglamento113SinSubsEmp_(impBaseDiasParaDiasRest)
                    'DiferenciaImpuestoMasPTU
                    DiferenciaDeImp = impDos.ISPT - impUno.ISPT
                    ' When "EX31" exceeds "31", the amount and its share are negative but
                    ' non-zero, so this branch still runs and can add a negative tax; only the
                    ' final clamp on "51B" limits it. Unlike "08A", the "31" and "31A" results add
                    ' into one accumulator.
                    If BaseParaDiasRest <> 0 Then
                        'PorDiaImpuestoRestante
                        ImpuestoRest = DiferenciaDeImp / BaseParaDiasRest
                        'Resultado
                        ImpPtu31 += PTU * ImpuestoRest
                    Else
                        ImpPtu31 += 0
                    End If
                Else
                    ImpPtu31 += 0
                End If

                'PTU Ejercicio actual del reglamento 86 (31A)
                If .Item("31A").Reglamento = 86 Then
                    'Ejercicio actual del reglamento 86 (31A)
                    PTU = .Item("31A").Total
                    'Ptu de repartir
                    BaseParaDiasRest = PTU / 365 * 30.4
                    'Ptu de repartir + sueldo mensual
                    impBaseDiasParaDiasRest = sueldoMensual + BaseParaDiasRest
                    'ImpuestoRestParaDiasRestantes
                    impDos.CalculoReglamento113SinSubsEmp_(impBaseDiasParaDiasRest)
                    'DiferenciaImpuestoMasPTU
                    DiferenciaDeImp = impDos.ISPT - impUno.ISPT
                    ' "31A" is taken gross, with no exempt part subtracted, and adds to the same
                    ' accumulator as "31".
                    If BaseParaDiasRest <> 0 Then
                        'PorDiaImpuestoRestante
                        ImpuestoRest = DiferenciaDeImp / BaseParaDiasRest
                        'Resultado
                        ImpPtu31 += PTU * ImpuestoRest
                    Else
                        ImpPtu31 += 0
                    End If
                Else
                    ImpPtu31 += 0
                End If
                'Se suman los impuestos
                .Item("51B").Total = ImpPtu31 + ImpPtuRest
                ' Clamps the combined figure at zero, so a negative "31" contribution can reduce
                ' the other amounts but never makes "51B" negative.
                If .Item("51B").Total < 0 Then
                    .Item("51B").Total = 0
                End If
            End With

        Catch ex As Exception
            ' Reported and swallowed; if the failure came before the final assignment, "51B" keeps
            ' its earlier value.
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the whole calculation to CalculaISRNominaSegunTabla with the same arguments; being
    ''' Overridable, it can be replaced in a derived class.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the period tax "IMP1", the credit "CRED" and their net, stored in "51" when
    ''' positive or "51A" when negative. Outside the month's last period it scales the month-to-date
    ''' PGR1 plus PSGR to a full DiasProyecta month, applies table 113 and prorates the tax back to
    ''' the period's days; in the last period it taxes the actual monthly accumulation and subtracts
    ''' the IMP1 already accumulated. Captured values for PGR1, IMP1, CRED, 51 and 51A override the
    ''' computed ones at each stage.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim tabla As System.Data.DataTable
        Try
            'Fecha: 07/07/2020

            With mCONCEPTOS
                Dim Lim_Inferior, CuotaFija, Porc_Exced, Impuesto, Subsidio, FactorSubsidio As Double
                Dim ISR_Rango As Double
                Dim DiasImpuesto As Double
                Dim Impuesto_fj, Impuesto_empleo As Double
                Dim DiasProyecta As Double = gPARAMS02.DiasProyecta

                ' Tax days add the period's day concepts and subtract "DAUS"; with DVIG 7, DAUS 1
                ' and the rest 0 the count is 6.
                DiasImpuesto = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                DiasImpuesto -= .Item("DAUS").Total
                Dim DiasImpuesto_ProyectaAcum As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual
                DiasImpuesto_ProyectaAcum -= mANUALES.Item("DAUS").AcumuladoMensual
                Dim DiasImpTotal_Proyecta As Double = DiasImpuesto + DiasImpuesto_ProyectaAcum


                '***** IMPUESTOS ***** '
                If .Item("PGR1").Total > 0 Or .Item("PGR1").Cap1 <> 0 Or .Item("PGR1").Cap2 <> 0 Or .Item("PGR1").Cap3 <> 0 Then

                    ' In the month's last period the base is the real month-to-date PGR1 plus PSGR
                    ' including this period, with no day scaling.
                    If mPERIODO.IsMesFin Then
                        ISR_Rango = IIf(DiasImpuesto > 0, mANUALES.Item("PGR1").AcumuladoMensual + mCONCEPTOS.Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + mCONCEPTOS.Item("PSGR").Total, 0)
                    Else
                        ' Example: with nothing accumulated, PGR1 3500, PSGR 0, 7 tax days and
                        ' DiasProyecta 30.4 give a base of 3500 / 7 * 30.4 = 15200. IIf evaluates
                        ' both arguments, so this division runs even when DiasImpuesto is 0; with
                        ' Double it yields a non-finite value rather than an exception, and IIf
                        ' then returns 0.
                        ISR_Rango = IIf(DiasImpuesto > 0, (mANUALES.Item("PGR1").AcumuladoMensual + mCONCEPTOS.Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + mCONCEPTOS.Item("PSGR").Total) / DiasImpuesto * DiasProyecta, 0)
                    End If

                    ' A captured PGR1 replaces the projected base as-is, with no day scaling. The
                    ' first non-zero of Cap1, Cap2, Cap3 wins. The test above also admits a
                    ' captured PGR1.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        ISR_Rango = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        ISR_Rango = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        ISR_Rango = .Item("PGR1").Total
                    End If

                    ' The 113 row supplies the lower limit, fixed fee and excess percentage for
                    ' the tax, and the 115 row supplies the credit amount used further down.
                    Dim ImpuestoTabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ISR_Rango)
                    Dim ImpuestoEmpleo = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ISR_Rango)
                    Dim SubsidioEmpleo = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ISR_Rango)

                    'VALORES TABLA 11.3 - IMPUESTO
                    Lim_Inferior = ImpuestoTabla.LimiteInferior           '(Lim_Inferior)
                    CuotaFija = ImpuestoTabla.CuotaFija                   '(CuotaFija)
                    ' Excedente is held as a percentage, so 30 becomes 0.30 here.
                    Porc_Exced = ImpuestoTabla.Excedente / 100            '(Porc_Exced)

                    '1.2.5.1 - IMPUESTO / DIAS DEL PERIODO
                    Impuesto = (ISR_Rango - Lim_Inferior) * Porc_Exced + CuotaFija

                    ' At month end the IMP1 already accumulated this month is subtracted, which
                    ' can leave IMP1 negative; other periods prorate the monthly tax, so 1200 on a
                    ' 15200 base over 7 of 30.4 days gives 1200 / 30.4 * 7 ≈ 276.32.
                    If mPERIODO.IsMesFin Then
                        Impuesto -= mANUALES.Item("IMP1").AcumuladoMensual
                    Else
                        Impuesto = Impuesto / DiasProyecta * DiasImpuesto
                    End If

                    '1.2.5.1 - IMPUESTO FIJO O EXENTOS
                    .Item("IMP1").Total = Impuesto

                    '1.2.7.1 - FIJA EL IMPUESTO
                    If .Item("IMP1").Capturado Then
                        ' A captured IMP1 takes Cap1 only, and the captured amount still flows
                        ' into the netting against CRED below.
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    End If

                    '3.2.1.1 - PROYECTA SUBSIDIO PARA EL MENSUAL
                    .Item("SUBS").Total = 0

                    'VALORES TABLA 11.3 - SUBSIDIO
                    CuotaFija = SubsidioEmpleo.CuotaFija                     '(CuotaFija)

                    '3.2.1.2 - SUBSIDIO / DIAS DEL PERIODO
                    If mPERIODO.IsMesFin Then
                        ' At month end the credit already accumulated this month is subtracted and
                        ' the remainder is prorated by mPERIODO.Dias rather than DiasProyecta: 400
                        ' with 250 accumulated, Dias 15 and 15 tax days gives 150.
                        CuotaFija -= mANUALES.Item("CRED").AcumuladoMensual
                        CuotaFija = CuotaFija / mPERIODO.Dias * DiasImpuesto
                    Else
                        ' Other periods prorate the monthly credit: 400 over 7 of 30.4 days gives
                        ' about 92.11.
                        CuotaFija = CuotaFija / DiasProyecta * DiasImpuesto
                    End If

                    '3.2.1.3
                    .Item("CRED").Total = CuotaFija
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    End If
                Else
                    ' With no PGR1 amount and no PGR1 capture, tax, subsidy and credit are zeroed
                    ' so the netting below gives zero.
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If

                '4.2.1.1 - IMPUESTO A CARGO CONTRA SUBSIDIO
                ISR_Rango = .Item("IMP1").Total - .Item("CRED").Total

                ' A net of exactly zero takes neither branch, so "51" and "51A" keep whatever they
                ' held before the call.
                If ISR_Rango > 0 Then
                    .Item("51").Total = ISR_Rango
                    .Item("51A").Total = 0
                ElseIf ISR_Rango < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = ISR_Rango
                End If

                '4.2.1.8


                If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then

                    ' Month-end refund handling, reached only when PERC is positive. The day count
                    ' here repeats the tax-day sum without "DIASC" and also removes the absolute
                    ' value of "DINCAP", for both this period and the month-to-date.
                    Dim DiasMens As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim DiasISR_Proyecta As Double = 0

                    DiasISR_Proyecta += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total

                    DiasISR_Proyecta -= .Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total)

                    DiasISR_Proyecta += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual

                    DiasISR_Proyecta -= mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual)

                    '4.2.1.9
                    If mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        ' With refunds enabled and a negative month-end tax, the excess becomes a
                        ' positive "800" amount and "51A" is the credit prorated over the counted
                        ' days, negated: CRED 300, 30 calendar days and 30 counted days give -300.
                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = .Item("CRED").Total / DiasMens * DiasISR_Proyecta * -1
                        '4.2.1.10
                        If .Item("PERC").Total <= 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("800").Total = 0
                        End If
                    ElseIf Not mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        ' Without refunds, a negative month-end tax sets tax, credit and both net
                        ' concepts to zero.
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If
                End If


                ' A captured "51" forces "51A" to zero; the "51A" check runs afterwards, so when
                ' both are captured "51A" prevails and "51" ends at zero.
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                '4.2.1.11
                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    .Item("51A").Total = .Item("51A").Cap1
                End If

            End With


        Catch ex As Exception
            ' The worker's trimmed Clave is included so the message identifies which employee
            ' failed.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Spreads the rest of the month's tax over the periods still to run. The monthly base projects
    ''' this period's PGR1 over every remaining period and adds the month-to-date PGR1; tax and
    ''' credit for that base, less what was already accumulated this month, are divided by the
    ''' number of remaining periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim tabla As System.Data.DataTable
        Try
            With mCONCEPTOS
                Dim ISR_Semanal As Double, ISR_Proy As Double
                Dim Lim_Inferior, CuotaFija, Porc_Exced, Impuesto, SubsidioEmpleo As Double
                Dim LimiteInferior114, CuotaFija114, Excedente114 As Double
                Dim CuotaFija115, Excedente115 As Double

                Dim Impuesto_fj, Impuesto_empleo As Double
                Dim factorPeriodos As Integer

                '***** IMPUESTOS ***** '
                factorPeriodos = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                If factorPeriodos <= 0 Then
                    factorPeriodos = 1
                End If

                ' A captured PGR1 Cap1 is used directly as the monthly base, with no projection or
                ' accumulation added.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    ISR_Proy = .Item("PGR1").Total
                Else
                    ' Example: PGR1 2000 with 2000 accumulated and a factor of 3 gives a base of
                    ' 2000 * 3 + 2000 = 8000.
                    ISR_Proy = .Item("PGR1").Total * factorPeriodos + mANUALES.Item("PGR1").AcumuladoMensual
                End If

                ' Tested after the capture, so a positive captured Cap1 enables the calculation.
                If .Item("PGR1").Total > 0 Then
                    'VALORES TABLA 11.3 - IMPUESTO
                    '1.2.5.1

                    Dim ImpuestoTabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ISR_Proy)
                    Dim ImpuestoEmpleo = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ISR_Proy)
                    Dim SubsidioEmpleadosn = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ISR_Proy)

                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else

                        '1.2.6.1
                        LimiteInferior114 = ImpuestoTabla.LimiteInferior
                        CuotaFija114 = ImpuestoTabla.CuotaFija
                        Excedente114 = ImpuestoTabla.Excedente / 100

                        ' Example continued: a monthly tax of 600 with 150 already accumulated
                        ' leaves 450, and the division below makes this period's IMP1 150.
                        Impuesto = (ISR_Proy - LimiteInferior114) * Excedente114 + CuotaFija114
                        '1.2.6.2()
                        .Item("IMP1").Total = Impuesto - mANUALES.Item("IMP1").AcumuladoMensual
                    End If

                    '2.2.6.1
                    '3.2.1.4

                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else

                        '2.2.6.2
                        CuotaFija115 = SubsidioEmpleadosn.CuotaFija

                        ' The month's remaining credit is the table 115 amount minus the credit
                        ' accumulated so far this month.
                        .Item("CRED").Total = CuotaFija115 - mANUALES.Item("CRED").AcumuladoMensual
                    End If

                    ' Captured IMP1 and CRED are divided too, so a capture here is read as the
                    ' month's remaining amount rather than this period's share.
                    .Item("IMP1").Total = .Item("IMP1").Total / factorPeriodos
                    .Item("CRED").Total = .Item("CRED").Total / factorPeriodos
                Else
                    ' SUBS is zeroed only on this path; the projected path leaves it as it was.
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If
                '4.2.1.1
                ISR_Proy = .Item("IMP1").Total - .Item("CRED").Total

                ' A net of exactly zero updates neither "51" nor "51A".
                If ISR_Proy > 0 Then
                    .Item("51").Total = ISR_Proy
                    .Item("51A").Total = 0
                ElseIf ISR_Proy < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = ISR_Proy
                End If

                ' The first non-zero capture wins; if all three are zero the computed "51" stays,
                ' yet "51A" is still zeroed.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If

                    .Item("51A").Total = 0
                End If

                ' Running after "51", a captured "51A" zeroes "51" and so prevails when both are
                ' captured.
                If .Item("51A").Capturado Then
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


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates to CalculaISRNominaIncisoCMixto, passing Operacion through unchanged.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try

            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Tax for a period priced against a fixed 30.4166-day month: the period's PGR1 is scaled to a
    ''' monthly base by its DNOM plus DPEND days, taxed with table 113, given a subsidy from table
    ''' 114 and a credit from table 115, each prorated back to the period's days and then netted
    ''' into "51" or "51A". No month-to-date accumulation is used.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tabla As System.Data.DataTable
        Try
            With mCONCEPTOS
                Dim Lim_Inferior, CuotaFija, Porc_Exced, Impuesto, SubsidioEmpleo As Double
                Dim LimiteInferior114, CuotaFija114, Excedente114 As Double
                Dim CuotaFija115, Excedente115 As Double
                Dim Impuesto_fj, Impuesto_empleo As Double
                Dim DiasMensuales, DiasImpuesto As Double
                Dim ISR_Proy, ISR_Semanal, Credito As Double

                DiasMensuales = gPARAMS02.DiasProyecta
                ' The hard-coded 30.4166 replaces the configured DiasProyecta, so that parameter
                ' has no effect on this method.
                DiasMensuales = 30.4166

                DiasImpuesto = .Item("DNOM").Total + .Item("DPEND").Total

                '***** IMPUESTOS ***** '
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                End If
                ' Example: PGR1 3500 over 7 days gives 3500 / 7 * 30.4166 ≈ 15208.3. Zero days
                ' gives a base of 0, and IMP1, SUBS, SUBN and an uncaptured CRED then prorate to 0
                ' because each is multiplied by DiasImpuesto.
                ISR_Proy = If(DiasImpuesto <> 0, .Item("PGR1").Total / DiasImpuesto * DiasMensuales, 0)


                Dim ImpuestoTabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ISR_Proy)
                Dim ImpuestoEmpleo = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ISR_Proy)
                Dim SubsidioTabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ISR_Proy)

                'VALORES TABLA 11.3 - IMPUESTO
                Lim_Inferior = ImpuestoTabla.LimiteInferior           '(Lim_Inferior)
                CuotaFija = ImpuestoTabla.CuotaFija                   '(CuotaFija)
                Porc_Exced = ImpuestoTabla.Excedente / 100            '(Porc_Exced)

                '1.2.5.1 - IMPUESTO / DIAS DEL PERIODO
                Impuesto = (ISR_Proy - Lim_Inferior) * Porc_Exced + CuotaFija
                '1.2.5.1 - IMPUESTO FIJO O EXENTOS
                .Item("IMP1").Total = Impuesto / DiasMensuales * DiasImpuesto
                '1.2.7.1 - FIJA EL IMPUESTO

                If .Item("IMP1").Capturado Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If


                'VALORES TABLA 11.4 - SUBSIDIO
                LimiteInferior114 = ImpuestoEmpleo.LimiteInferior      '(LimiteInferior114)
                CuotaFija114 = ImpuestoEmpleo.CuotaFija                '(CuotaFija114)
                Excedente114 = ImpuestoEmpleo.Excedente / 100          '(Excedente114)

                ' The subsidy multiplies the table 113 excess rate by the table 114 excess rate on
                ' the amount over the 114 limit, adds the 114 fixed fee and scales by
                ' FactorSubcidio; SUBN gets the same table amount minus that subsidy, so SUBS plus
                ' SUBN equals the unscaled amount, both prorated to the period.
                SubsidioEmpleo = ((ISR_Proy - LimiteInferior114) * Porc_Exced * Excedente114 + CuotaFija114) * gPARAMS02.FactorSubcidio
                .Item("SUBS").Total = SubsidioEmpleo / DiasMensuales * DiasImpuesto
                .Item("SUBN").Total = ((ISR_Proy - LimiteInferior114) * Porc_Exced * Excedente114 + CuotaFija114 - SubsidioEmpleo) / DiasMensuales * DiasImpuesto


                CuotaFija = SubsidioTabla.CuotaFija               '(CuotaFija115)

                '3.2.1.3
                .Item("CRED").Total = CuotaFija / DiasMensuales * DiasImpuesto
                ' CRED captures apply without checking Capturado; any non-zero capture overrides
                ' the computed credit.
                If .Item("CRED").Cap1 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf .Item("CRED").Cap2 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf .Item("CRED").Cap3 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If

                '4.2.1.1

                ISR_Semanal = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                ' Both SUBS and CRED are deducted from IMP1. A zero or negative net always lands
                ' in "51A", so a net of exactly zero clears both concepts here.
                If ISR_Semanal > 0 Then
                    .Item("51").Total = ISR_Semanal
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = ISR_Semanal

                End If

                ' A captured "51" overrides the amount but leaves "51A" as computed.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                ' "51A" captures apply without checking Capturado and leave "51" untouched, so
                ' this method can finish with both concepts non-zero.
                If .Item("51A").Cap1 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap1
                ElseIf .Item("51A").Cap2 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf .Item("51A").Cap3 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes "51B" from the amounts in "30" net of "EX30", "21" net of "EX21", and "29", each
    ''' only when its Reglamento is 86, with the same rate-by-difference method as the
    ''' "08A"/"31"/"31A" calculation but a 30-day month for both the salary and the share (amount /
    ''' 365 * 30). In a special period that is not IsEspecial2 it also zeroes the regular tax
    ''' concepts.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim tabla As System.Data.DataTable
        Dim impUno As New CLS_IMPUESTOS
        Dim impDos As New CLS_IMPUESTOS
        Dim impTres As New CLS_IMPUESTOS

        Try
            With mCONCEPTOS
                Dim diasMensuales As Integer, sueldoMensual As Double, sueldoDiario As Double
                Dim PTU As Double, impTotalPtu As Double, impPtuSinSubsEmp As Double, impTotal As Double
                Dim BaseParaDiasRest As Double, impBaseDiasParaDiasRest As Double
                Dim ImpuestoRest As Double, DiferenciaImp As Double, ImpTotal_DiasRest As Double
                Dim DiferenciaDeImp As Double
                Dim impTotalBaseDiasRest As Double, impDiasPorRest As Double
                Dim impPtuRest As Double
                Dim ImpPtu30 As Double, ImpPtu21 As Double, ImpPtu29 As Double

                'Días mensuales
                diasMensuales = 30
                'Sueldo Mensual
                sueldoMensual = mTRABAJADOR.SueldoDiario * diasMensuales
                'Impuesto base gravada actual
                impUno.CalculoReglamento113SinSubsEmp_(sueldoMensual)

                'PTU Ejercicio actual del reglamento 86 (30)
                If .Item("30").Reglamento = 86 Then
                    ' A captured "51B" supplies the "30" part directly; the final step then uses
                    ' Cap1 again for the whole Total, so the "21" and "29" parts do not reach
                    ' "51B" either.
                    If .Item("51B").Capturado Then
                        ImpPtu30 = .Item("51B").Cap1
                    Else
                        'Ejercicio actual del reglamento 86 (30)
                        PTU = .Item("30").Total - .Item("EX30").Total
                        'Ptu de repartir
                        BaseParaDiasRest = PTU / 365 * diasMensuales
                        'Ptu de repartir + sueldo mensual
                        impBaseDiasParaDiasRest = sueldoMensual + BaseParaDiasRest
                        'ImpuestoRestParaDiasRestantes
                        impDos.CalculoReglamento113SinSubsEmp_(impBaseDiasParaDiasRest)
                        'DiferenciaImpuestoMasPTU
                        DiferenciaDeImp = impDos.ISPT - impUno.ISPT
                        ' Example: SueldoDiario 400 gives 12000; an amount of 7300 gives a share
                        ' of 7300 / 365 * 30 = 600. If the tax on 12600 exceeds the tax on 12000
                        ' by 120, the rate is 0.2 and the "30" part is 1460.
                        If BaseParaDiasRest <> 0 Then
                            'PorDiaImpuestoRestante
                            ImpuestoRest = DiferenciaDeImp / BaseParaDiasRest
                            'Resultado
                            ImpPtu30 = PTU * ImpuestoRest
                        Else
                            ImpPtu30 = 0
                        End If
                        'Validacion de aguinaldo
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then
                            ImpPtu30 = 0
                        End If
                    End If
                Else
                    ImpPtu30 = 0
                End If

                'PTU Ejercicio actual del reglamento 86 (21)
                If .Item("21").Reglamento = 86 Then
                    'Ejercicio actual del reglamento 86 (21)
                    PTU = .Item("21").Total - .Item("EX21").Total
                    'Ptu de repartir
                    BaseParaDiasRest = PTU / 365 * diasMensuales
                    'Ptu de repartir + sueldo mensual
                    impBaseDiasParaDiasRest = sueldoMensual + BaseParaDiasRest
                    'ImpuestoRestParaDiasRestantes
                    impTres.CalculoReglamento113SinSubsEmp_(impBaseDiasParaDiasRest)
                    'DiferenciaImpuestoMasPTU
                    DiferenciaDeImp = impTres.ISPT - impUno.ISPT
                    ' impTres serves both "21" and "29" in turn; its ISPT is read right after each
                    ' calculation, so the reuse is sequential.
                    If BaseParaDiasRest <> 0 Then
                        'PorDiaImpuestoRestante
                        ImpuestoRest = DiferenciaDeImp / BaseParaDiasRest
                        'Resultado
                        ImpPtu21 = PTU * ImpuestoRest
                    Else
                        ImpPtu21 = 0
                    End If
                Else
                    ImpPtu21 = 0
                End If

                'PTU Ejercicio actual del reglamento 86 (29)
                If .Item("29").Reglamento = 86 Then
                    'Ejercicio actual del reglamento 86 (29)
                    PTU = .Item("29").Total
                    'Ptu de repartir
                    BaseParaDiasRest = PTU / 365 * diasMensuales
                    'Ptu de repartir + sueldo mensual
                    impBaseDiasParaDiasRest = sueldoMensual + BaseParaDiasRest
                    'ImpuestoRestParaDiasRestantes
                    impTres.CalculoReglamento113SinSubsEmp_(impBaseDiasParaDiasRest)
                    'DiferenciaImpuestoMasPTU
                    DiferenciaDeImp = impTres.ISPT - impUno.ISPT
                    If BaseParaDiasRest <> 0 Then
                        'PorDiaImpuestoRestante
                        ImpuestoRest = DiferenciaDeImp / BaseParaDiasRest
                        'Resultado
                        ImpPtu29 = PTU * ImpuestoRest
                    Else
                        ImpPtu29 = 0
                    End If
                Else
                    ImpPtu29 = 0
                End If


                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    'Se suman los impuestos
                    .Item("51B").Total = ImpPtu30 + ImpPtu21 + ImpPtu29
                    ' The clamp keeps a negative sum, for example from "EX21" exceeding "21", from
                    ' making "51B" negative; a captured value is not clamped.
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If
                End If

                'REGLAMENTO 86 LIQUIDACION
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    ' In a special period that is not IsEspecial2 the regular tax and net concepts
                    ' are zeroed whatever the Reglamento values, leaving "51B" as the only tax
                    ' amount set here.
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
    ''' Fills "51C": a capture takes the first non-zero of Cap1, Cap2, Cap3, and all-zero captures
    ''' set it to 0 instead of leaving it. Otherwise it takes the effective tax rate on a full
    ''' calendar month of salary and applies it to PGR3.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim tabla As System.Data.DataTable
        Dim imp As New CLS_IMPUESTOS
        Try
            'TABLAS UNICAS 2009 REGLAMENTO 79
            With mCONCEPTOS.Item("51C")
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


                    Dim ImpIsr As Double = 0, Diasdelper, Sueldo, Compara1, ImpTotal As Double

                    ' Uses the real length of the month containing FechaInicial, 28 to 31 days,
                    ' unlike the fixed 30 in the reglamento 86 method.
                    Diasdelper = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    Sueldo = mTRABAJADOR.SueldoDiario * Diasdelper

                    ' Example: SueldoDiario 300 in a 31-day month gives 9300; if ISPT comes out at
                    ' 930 the rate is 0.1, and a PGR3 of 2000 gives 200.
                    imp.CalculoReglamento113_(Sueldo)

                    ' A SueldoDiario of zero makes this a Double division by zero, which does not
                    ' raise and leaves a non-finite value that flows into Total.
                    ImpIsr = imp.ISPT / Sueldo

                    Compara1 = mCONCEPTOS.Item("PGR3").Total  'Valor <=21a PGR1 actual y 21a mes actual

                    ImpTotal = Compara1 * ImpIsr

                    .Total = ImpTotal


                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Turns a captured "51D" into a one-time adjustment: a negative Cap1 goes to "890Z" as a
    ''' positive Total, a positive Cap1 goes to "590Z"; Cap1 -250 gives an "890Z" Total of 250. The
    ''' capture is then cleared, so a second call does nothing.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim tabla As System.Data.DataTable
        Try

            With mCONCEPTOS.Item("51D")
                If .Capturado Then
                    If .Cap1 <> 0 Then

                        If .Cap1 < 0 Then
                            ' Only the target Total is written, not its Capturado flag, so the
                            ' "890Z" and "590Z" methods, which overwrite Total only when captured,
                            ' leave this value in place.
                            mCONCEPTOS.Item("890Z").Total = .Cap1 * -1
                        ElseIf .Cap1 > 0 Then
                            mCONCEPTOS.Item("590Z").Total = .Cap1
                        End If

                    End If

                    ' Clearing the captures, Total, Exento and the flag consumes the entry; a zero
                    ' Cap1 still clears it without writing anything.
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

    ''' <summary>
    ''' Applies the first non-zero "51B" capture to its Total without checking Capturado; with all
    ''' captures zero the Total stays as computed earlier, for example by the reglamento 86 methods.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tabla As System.Data.DataTable
        Try
            With mCONCEPTOS
                ''*** TOMA LAS CAPTURAS 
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
End Class
