' Computes individual payroll concepts for one worker and period, each method reading and writing
' entries of the shared concept collection by code. Captured inputs (Capturado, Cap1 to Cap3)
' either override or replace computed amounts, and Total, Exento and Gravado are the outputs. The
' tax methods also read month-to-date figures from the mANUALES collection, band values from
' CLS_TABLAS_IMPUESTOS, and flags in gPARAMS02 and the period. Several methods read totals that
' other methods write, such as 45, IMP1, CRED, 51, 51A, 890Z and 590Z, so the call order decides
' which value remains. Each method catches its own exceptions, shows them in a message box and
' does not rethrow, so later calculations run on whatever was written before the failure.
Imports ConsoftLogic.ConsoftModulos
Imports ConsoftLogic.ConsoftModulos.A_Grupo_Modulos
Imports ConsoftLogic.ConsoftModulos.Unidades
Imports ConsoftLogic.ConsoftModulos.Imagen
Imports ConsoftLogic.ConsoftModulos.Puestos
Imports ConsoftLogic.ConsoftModulos.Departamento
Imports ConsoftLogic.ConsoftModulos.Negocios
Imports ConsoftLogic.ConsoftModulos.Unidades_Administrativas
Imports ConsoftLogic.ConsoftModulos.Apropiaciones
Imports ConsoftLogic.ConsoftModulos.CentrosCosto
Imports ConsoftLogic.ConsoftModulos.Sindicatos
Imports ConsoftLogic.ConsoftModulos.Informacion_Adicional
Imports ConsoftLogic.ConsoftModulos.Nominas
Imports ConsoftLogic.ConsoftModulos.Nominas.Nomina_Imss
Imports ConsoftLogic.ConsoftModulos.SubContratos
Imports ConsoftLogic.ConsoftModulos.TiposIMSS
Imports ConsoftLogic.ConsoftModulos.Categorias
Imports ConsoftLogic.ConsoftModulos.JuntasLocales
Imports ConsoftLogic.ConsoftModulos.Secciones
Imports ConsoftLogic.ConsoftModulos.Conceptos
Imports ConsoftLogic.ConsoftModulos.TIEMPO_EXTRA
Imports ConsoftLogic.ConsoftModulos.OtrasPercepciones
Imports ConsoftLogic.ConsoftModulos.Prestamos
Imports ConsoftLogic.ConsoftModulos.Saldos
Imports ConsoftLogic.ConsoftModulos.Tablas_Impuestos
Imports ConsoftLogic.ConsoftModulos.Trabajadores
Imports ConsoftLogic.ConsoftModulos.Usuarios
Imports ConsoftLogic.ConsoftModulos.Parametros
Imports ConsoftLogic.ConsoftModulos.Capturas
Imports ConsoftLogic.ConsoftModulos.Porcentajes_At

Partial Public Class CLS_NASAF
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept 46 only when gPARAMS02.Subsidio_Incap is nonzero. The first nonzero capture
    ''' decides the formula: Cap1 is multiplied by 40% of the daily salary, Cap2 by the full daily
    ''' salary, and Cap3 is taken as a fixed amount. For example, SueldoDiario 500 with Cap1 3 gives
    ''' 500 * 0.4 * 3 = 600. If all three captures are zero, Total keeps its earlier value.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If gPARAMS02.Subsidio_Incap Then
                        If .Item("46").Cap1 Then
                            .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                        ElseIf .Item("46").Cap2 Then
                            .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                        ElseIf .Item("46").Cap3 Then
                            .Item("46").Total = .Item("46").Cap3
                        End If

                        ' A setting of 1 makes the whole total taxable and a setting of 2 makes it
                        ' all exempt. Any other nonzero setting leaves Exento and Gravado as they
                        ' were.
                        If gPARAMS02.Subsidio_Incap = 1 Then
                            .Item("46").Exento = 0R
                            .Item("46").Gravado = .Item("46").Total
                        End If

                        If gPARAMS02.Subsidio_Incap = 2 Then
                            .Item("46").Exento = .Item("46").Total
                            .Item("46").Gravado = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Only a captured 890Z replaces the total. Otherwise the total set earlier is
                    ' kept, such as the amount d_51D_AjusteAnualIspt moves here from a negative
                    ' 51D capture.
                    If .Item("890Z").Capturado Then .Item("890Z").Total = .Item("890Z").Cap1
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Mirrors the 890Z rule: a captured 590Z replaces the total, and otherwise the
                    ' amount already placed here, for example by d_51D_AjusteAnualIspt from a
                    ' positive 51D capture, survives.
                    If .Item("590Z").Capturado Then .Item("590Z").Total = .Item("590Z").Cap1
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    '############################  PERCEPCIONES
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The capture only replaces Total, but the split is always recomputed. Exento is
                ' forced to zero, so Gravado equals the whole total. For example, Cap1 1200 gives
                ' Total 1200 and Gravado 1200.
                If .Item("50").Capturado Then .Item("50").Total = .Item("50").Cap1
                .Item("50").Exento = 0R
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    '############################  DEDUCCIONES
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' A captured 53 overwrites both 53 and 45 with Cap1, so the deduction and
                        ' its matching perception stay equal. Without a capture, 53 copies 45, so
                        ' concept 45 must already be computed when this runs. For example, 45 at
                        ' 350 gives 53 at 350.
                        If .Item("53").Capturado Then
                            .Item("53").Total = .Item("53").Cap1
                            .Item("45").Total = .Item("53").Cap1
                        Else
                            'Se toma el valor del despensa calculado que viene de percepciones
                            .Item("53").Total = .Item("45").Total
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the period's tax from the month's taxable income. It projects that income to a full
    ''' month unless the period closes the month, looks up the band in table 113 for the tax and in
    ''' table 115 for the credit, and scales both back to the period's days. It then nets them into
    ''' 51 (positive) or 51A (negative), applies month-end rules and finally applies captured
    ''' overrides.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS
                            Dim DiasProyecta As Double = gPARAMS02.DiasProyecta
                            Dim LimiteInferior, CuotaFija, Excedente, ImpuestoM, DiasAcumulados As Double
                            Dim AcumuladoMensual As DataTable
                            Dim DiasMes As Double
                            Dim PeriodoDias As Double
                            Dim Subsidio, Credito, ImpuestoIndividual As Double
                            Dim NetoISPT As Double
                            '#############################  DIAS ACTIVOS
                            'Dias
                            PeriodoDias = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                            'se restan las faltas

                            PeriodoDias = PeriodoDias - .Item("DAUS").Total
                            DiasAcumulados = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual
                            'Se restan las faltas
                            DiasAcumulados = DiasAcumulados - mANUALES.Item("DAUS").AcumuladoMensual
                            DiasMes = PeriodoDias + DiasAcumulados

                            Dim Percepciones As Double
                            ' The whole band calculation runs only when PGR1 has a positive total.
                            ' Otherwise IMP1, SUBS and CRED are zeroed in the Else branch.
                            If (.Item("PGR1").Total > 0.0) Then
                                'Solo ejecutar la subrutina del Reforma Fiscal si se encuentra capturado el Sueldo.
                                'Sueldo
                                If mPERIODO.IsMesFin Then
                                    ' At month end the base is the real month total: the
                                    ' accumulated PGR1 and PSGR plus this period's amounts, with
                                    ' no projection. IIf evaluates both arms, but Double division
                                    ' by zero days yields Infinity rather than an exception, and
                                    ' the 0 arm is returned.
                                    Percepciones = IIf(PeriodoDias > 0.0, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + .Item("PSGR").Total + mANUALES.Item("PSGR").AcumuladoMensual), 0)
                                Else
                                    ' Mid-month, the income is divided by the period days and
                                    ' multiplied by DiasProyecta. For example, with nothing
                                    ' accumulated, PGR1 5000, 15 days and DiasProyecta 30.4, the
                                    ' result is 5000 / 15 * 30.4 = 10133.33.
                                    Percepciones = IIf(PeriodoDias > 0.0, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + .Item("PSGR").Total + mANUALES.Item("PSGR").AcumuladoMensual) / (PeriodoDias) * DiasProyecta, 0)
                                End If

                                ' The first nonzero capture of PGR1 replaces both the concept
                                ' total and the tax base. That captured amount is then used as the
                                ' monthly base as is, bypassing the projection just computed.
                                If .Item("PGR1").Cap1 <> 0.0 Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap1
                                    Percepciones = .Item("PGR1").Total
                                ElseIf .Item("PGR1").Cap2 <> 0.0 Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap2
                                    Percepciones = .Item("PGR1").Total
                                ElseIf .Item("PGR1").Cap3 <> 0.0 Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap3
                                    Percepciones = .Item("PGR1").Total
                                End If

                                Dim mCT_113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Percepciones)
                                Dim mCT_114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Percepciones)
                                Dim mCT_115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Percepciones)

                                ' The monthly tax is (income minus the band's lower limit) times
                                ' the excess rate, which is stored as a percent, plus the fixed
                                ' fee. For example, 10133.33 with a limit of 10000, a rate of 20
                                ' and a fee of 1000 gives 133.33 * 0.2 + 1000 = 1026.67.
                                LimiteInferior = mCT_113.LimiteInferior
                                CuotaFija = mCT_113.CuotaFija
                                Excedente = mCT_113.Excedente / 100.0
                                ImpuestoM = (Percepciones - LimiteInferior) * Excedente + CuotaFija

                                ' At month end, the tax already withheld this month is subtracted,
                                ' leaving what is still owed and possibly a negative amount.
                                ' Mid-month, the projected monthly tax is prorated, for example
                                ' 1026.67 / 30.4 * 15 = 506.58.
                                If mPERIODO.IsMesFin Then
                                    ImpuestoM = ImpuestoM - mANUALES.Item("IMP1").AcumuladoMensual
                                Else
                                    ImpuestoM = ImpuestoM / DiasProyecta * PeriodoDias
                                End If

                                .Item("IMP1").Total = ImpuestoM
                                ' A captured IMP1 replaces the computed tax before netting, so the
                                ' credit is still subtracted from it.
                                If .Item("IMP1").Capturado Then .Item("IMP1").Total = .Item("IMP1").Cap1

                                .Item("SUBS").Total = 0.0
                                ' The credit is table 115's fixed fee. At month end, the credit
                                ' already given is subtracted and the rest is prorated over the
                                ' period's Dias. For example, 400 minus 200 accumulated, divided
                                ' by 15 and times 15, gives 200. Mid-month it is 400 / 30.4 * 15 =
                                ' 197.37.
                                Credito = mCT_115.CuotaFija
                                If mPERIODO.IsMesFin Then
                                    Credito = Credito - mANUALES.Item("CRED").AcumuladoMensual
                                    Credito = (Credito / mPERIODO.Dias) * PeriodoDias
                                Else
                                    Credito = Credito / DiasProyecta * PeriodoDias
                                End If
                                .Item("CRED").Total = Credito

                                If .Item("CRED").Capturado Then .Item("CRED").Total = .Item("CRED").Cap1
                            Else
                                .Item("IMP1").Total = 0.0
                                .Item("SUBS").Total = 0.0
                                .Item("CRED").Total = 0.0
                            End If

                            ' A positive net goes to 51 and a negative net goes to 51A with its
                            ' sign kept. For example, 506.58 minus 197.37 puts 309.21 in 51. A net
                            ' of exactly zero leaves both concepts with their earlier totals.
                            NetoISPT = .Item("IMP1").Total - .Item("CRED").Total
                            If NetoISPT > 0.0 Then
                                .Item("51").Total = NetoISPT
                                .Item("51A").Total = 0.0
                            ElseIf NetoISPT < 0.0 Then
                                .Item("51").Total = 0.0
                                .Item("51A").Total = NetoISPT
                            End If

                            ' Month-end rework, only when PERC is positive. The days to compensate
                            ' add the current and accumulated DVIG, SEPD, DPEND and DVAC, then
                            ' subtract DAUS and the absolute DINCAP. DIASC is not counted here,
                            ' unlike in the period days. DiasMesTotal is the calendar length of
                            ' the month of FechaInicial, for example 28 for February.
                            If mPERIODO.IsMesFin And .Item("PERC").Total > 0.0 Then
                                Dim DiasMesTotal As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                                Dim DiasAcompensar As Double = 0

                                DiasAcompensar += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                                DiasAcompensar -= (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))
                                DiasAcompensar += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                                DiasAcompensar -= (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual))


                                ' When the worker has Aplica_Dev_ISR and the month-end tax went
                                ' negative, the excess is paid back through 800 as a positive
                                ' amount. 51 is cleared, and 51A becomes the negative credit
                                ' prorated by calendar days. For example, CRED 200, 30 days in the
                                ' month and 28 to compensate give 51A = -186.67.
                                If mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0.0 Then
                                    .Item("800").Total = .Item("IMP1").Total * -1
                                    .Item("51").Total = 0.0
                                    .Item("51A").Total = (.Item("CRED").Total / DiasMesTotal) * DiasAcompensar * -1
                                    If .Item("PERC").Total <= 0.0 Then
                                        .Item("IMP1").Total = 0.0
                                        .Item("CRED").Total = 0.0
                                        .Item("800").Total = 0.0
                                    End If
                                ElseIf Not mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0.0 Then
                                    .Item("IMP1").Total = 0.0
                                    .Item("CRED").Total = 0.0
                                    .Item("51").Total = 0.0
                                    .Item("51A").Total = 0.0
                                End If
                            End If

                            ' Captures are applied last, so they win over every computed value.
                            ' Because 51A is checked after 51, a captured 51A wins when both are
                            ' captured.
                            If .Item("51").Capturado Then
                                .Item("51").Total = .Item("51").Cap1
                                .Item("51A").Total = 0.0
                            End If

                            If .Item("51A").Capturado Then
                                .Item("51").Total = 0.0
                                .Item("51A").Total = .Item("51A").Cap1
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            ' The message includes the worker's Clave so the failing worker can be identified in a
            ' batch run.
            MessageBox.Show("d_51_ISR_ (" + mTRABAJADOR.Clave.Trim + "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Spreads the rest of the month's tax evenly over the periods still left. Income is projected
    ''' by multiplying this period's PGR1 by the remaining periods and adding the month's
    ''' accumulated PGR1. The tax and credit for that monthly figure, less what was already applied,
    ''' are divided by the remaining periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS
                            Dim LimiteInferior, CuotaFija, Excedente, ImpuestoM As Double
                            Dim Subsidio, Credito, ImpuestoIndividual As Double
                            Dim NetoISPT As Double
                            Dim AcumPercepciones As Double
                            Dim Periodos As Integer
                            Dim mCT_113 As CLS_TABLAS_IMPUESTOS
                            Dim mCT_114 As CLS_TABLAS_IMPUESTOS
                            Dim mCT_115 As CLS_TABLAS_IMPUESTOS

                            ' Counts the current period and the ones after it. For example, 4
                            ' periods in the month with the current one at 2 gives 3. A count of
                            ' zero or less is raised to 1 to avoid dividing by zero.
                            Periodos = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                            If Periodos <= 0 Then Periodos = 1
                            If .Item("PGR1").Capturado Then
                                .Item("PGR1").Total = .Item("PGR1").Cap1
                                AcumPercepciones = .Item("PGR1").Total
                            Else
                                ' For example, PGR1 3000 over 3 remaining periods plus 3000
                                ' accumulated gives a monthly base of 12000. A captured PGR1 is
                                ' taken as the full base instead, with no accumulation added.
                                AcumPercepciones = (.Item("PGR1").Total * Periodos) + mANUALES.Item("PGR1").AcumuladoMensual
                            End If

                            If .Item("PGR1").Total > 0.0 Then
                                mCT_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(AcumPercepciones)
                                mCT_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(AcumPercepciones)
                                mCT_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(AcumPercepciones)

                                If .Item("IMP1").Capturado Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap1
                                Else
                                    LimiteInferior = mCT_113.LimiteInferior
                                    CuotaFija = mCT_113.CuotaFija
                                    Excedente = mCT_113.Excedente / 100.0
                                    ImpuestoM = (AcumPercepciones - LimiteInferior) * Excedente + CuotaFija
                                    ' The month's total tax minus the tax already withheld this
                                    ' month is the amount left to spread. For example, 1500 minus
                                    ' 500 leaves 1000, which becomes 333.33 per period after the
                                    ' division below.
                                    .Item("IMP1").Total = ImpuestoM - mANUALES.Item("IMP1").AcumuladoMensual
                                End If

                                If .Item("CRED").Capturado Then
                                    .Item("CRED").Total = .Item("CRED").Cap1
                                Else
                                    Credito = mCT_115.CuotaFija
                                    .Item("CRED").Total = Credito - mANUALES.Item("CRED").AcumuladoMensual
                                End If

                                ' The division applies to captured IMP1 and CRED values as well,
                                ' so a captured amount is also treated as a remaining monthly
                                ' total.
                                .Item("IMP1").Total = .Item("IMP1").Total / Periodos
                                .Item("CRED").Total = .Item("CRED").Total / Periodos
                            Else
                                .Item("IMP1").Total = 0.0
                                .Item("CRED").Total = 0.0
                                .Item("SUBS").Total = 0.0
                            End If

                            NetoISPT = .Item("IMP1").Total - .Item("CRED").Total

                            If NetoISPT > 0.0 Then
                                .Item("51").Total = NetoISPT
                                .Item("51A").Total = 0.0
                            ElseIf NetoISPT < 0.0 Then
                                .Item("51").Total = 0.0
                                .Item("51A").Total = NetoISPT
                            End If

                            ' A captured 51 takes its first nonzero capture. If all three are
                            ' zero, the computed 51 stays, but 51A is still cleared.
                            If .Item("51").Capturado Then

                                If Not .Item("51").Cap1 = 0.0 Then
                                    .Item("51").Total = .Item("51").Cap1
                                ElseIf Not .Item("51").Cap2 = 0.0 Then
                                    .Item("51").Total = .Item("51").Cap2
                                ElseIf Not .Item("51").Cap3 = 0.0 Then
                                    .Item("51").Total = .Item("51").Cap3
                                End If
                                .Item("51A").Total = 0.0
                            End If


                            ' A captured 51A is applied after 51, so it wins when both are
                            ' captured and always clears 51.
                            If .Item("51A").Capturado Then

                                If .Item("51A").Cap1 <> 0.0 Then
                                    .Item("51A").Total = .Item("51A").Cap1
                                ElseIf .Item("51A").Cap2 <> 0.0 Then
                                    .Item("51A").Total = .Item("51A").Cap2
                                ElseIf .Item("51A").Cap3 <> 0.0 Then
                                    .Item("51A").Total = .Item("51A").Cap3
                                End If
                                .Item("51").Total = 0.0
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" + mTRABAJADOR.Clave.Trim + "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only delegates to CalculaISRNominaIncisoCMixto, passing Operacion through unchanged, and
    ''' shows any exception it raises.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only delegates to CalculaISRNominaSegunTabla, which does not receive the monthly accumulated
    ''' collection.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function
#Region "51B_ISR_RLISR_ART_110_INDEMNIZACION_PAGOSEP"
    ''' <summary>
    ''' Only a capture sets 51B's total here, while Exento and Gravado are always zeroed. The same
    ''' pattern is used for 51C and 51D below.
    ''' </summary>
    Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
#End Region
#Region "51C ISR_INDEM"
    Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
#End Region
#Region "51D ISR_AJUSTE_ANUAL"
    Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
#End Region
#Region "51x REGLAMENTO_86"
    ''' <summary>
    ''' Works out the tax attributable to concepts 30, 21 and 29 when each is marked Reglamento 86.
    ''' It compares the tax on a 30-day salary with the tax on that salary plus the concept spread
    ''' to 30 days (amount / 365 * 30). It then applies the resulting tax per unit to the full
    ''' amount. ImpuestosUnidad holds the baseline tax, and ImpuestosConcepto is reused for 21 and
    ''' then 29, being recalculated before each read.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ImpuestosUnidad As New CLS_IMPUESTOS
        Dim ImpuestosUnidadMas As New CLS_IMPUESTOS
        Dim ImpuestosConcepto As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                Dim SueldoTemp, DiasAguinaldo, AguinaldoDiarioPer, AguinaldoDiarioResp As Double
                Dim Dias As Integer
                Dim SueldoMas, DiasAguinaldoMas, AguinaldoDiarioPerMas, ISRBono, Reglamento86 As Double
                Dim ISRdelReglamento, ISRDiario, ISRAguinaldo As Double

                Dias = 30
                SueldoTemp = mTRABAJADOR.SueldoDiario * Dias
                ImpuestosUnidad.CalculoReglamento113SinSubsEmp_(SueldoTemp)
                '###################################################################################
                'Cálculo de Pagos separados
                If .Item("30").Reglamento = 86 Then
                    If .Item("51B").Capturado Then
                        Reglamento86 = .Item("51B").Cap1
                    Else
                        ' Only the taxable part of 30 (total minus EX30) is used. For example,
                        ' 6000 minus 1000 gives 5000, which spreads to 5000 / 365 * 30 = 410.96.
                        ' With a daily salary of 500, the baseline is 15000. If the two tax
                        ' results differ by 90, the rate is 90 / 410.96 = 0.219, giving 1095.02 of
                        ' tax.
                        AguinaldoDiarioPer = .Item("30").Total - .Item("EX30").Total
                        DiasAguinaldo = AguinaldoDiarioPer / 365 * Dias
                        SueldoMas = SueldoTemp + DiasAguinaldo
                        ImpuestosUnidadMas.CalculoReglamento113SinSubsEmp_(SueldoMas)
                        ISRdelReglamento = ImpuestosUnidadMas.ISPT - ImpuestosUnidad.ISPT
                        ' Guards the division: a zero spread amount yields no tax for this part.
                        If DiasAguinaldo <> 0.0 Then
                            ISRDiario = ISRdelReglamento / DiasAguinaldo
                            Reglamento86 = AguinaldoDiarioPer * ISRDiario
                        Else
                            Reglamento86 = 0.0
                        End If

                        ' The part from 30 is dropped whenever 890Z or 590Z is captured and either
                        ' of their Cap1 values is nonzero.
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0.0 Or .Item("590Z").Cap1 <> 0) Then
                            Reglamento86 = 0.0
                        End If
                    End If

                Else
                    Reglamento86 = 0.0
                End If
                '###################################################################################
                '###################################################################################
                'Cálculo de Bono 21
                If .Item("21").Reglamento = 86 Then
                    '###################################################################################
                    AguinaldoDiarioPerMas = .Item("21").Total - .Item("EX21").Total
                    DiasAguinaldoMas = AguinaldoDiarioPerMas / 365 * Dias
                    SueldoMas = SueldoTemp + DiasAguinaldoMas
                    ImpuestosConcepto.CalculoReglamento113SinSubsEmp_(SueldoMas)
                    ISRdelReglamento = ImpuestosConcepto.ISPT - ImpuestosUnidad.ISPT
                    If DiasAguinaldoMas <> 0.0 Then
                        ISRDiario = ISRdelReglamento / DiasAguinaldoMas
                        ISRBono = AguinaldoDiarioPerMas * ISRDiario
                    Else
                        ISRBono = 0.0
                    End If
                    '###################################################################################
                Else
                    ISRBono = 0.0
                End If
                '###################################################################################
                '###################################################################################
                'Cálculo de Aguinaldo 29
                If .Item("29").Reglamento = 86 Then
                    '###################################################################################
                    AguinaldoDiarioPerMas = .Item("29").Total
                    DiasAguinaldoMas = AguinaldoDiarioPerMas / 365 * Dias
                    SueldoMas = SueldoTemp + DiasAguinaldoMas
                    ImpuestosConcepto.CalculoReglamento113SinSubsEmp_(SueldoMas)
                    ISRdelReglamento = ImpuestosConcepto.ISPT - ImpuestosUnidad.ISPT
                    If DiasAguinaldoMas <> 0.0 Then
                        ISRDiario = ISRdelReglamento / DiasAguinaldoMas
                        ISRAguinaldo = AguinaldoDiarioPerMas * ISRDiario
                    Else
                        ISRAguinaldo = 0.0
                    End If
                    '###################################################################################
                Else
                    ISRAguinaldo = 0.0
                End If
                '###################################################################################
                '###################################################################################
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    ' Without a capture, 51B is the sum of the three parts, floored at zero.
                    .Item("51B").Total = Reglamento86 + ISRBono + ISRAguinaldo
                    If .Item("51B").Total < 0.0 Then
                        .Item("51B").Total = 0.0
                    End If
                End If

                'verificar si esta calculando isr para nómina especial y si tiene marcada la proyección
                'Se indicó no hacer proyección para nómina especial que implique cálculo de ISPT
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If
                '###################################################################################
            End With
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "51D Ajuste Anual ISPT (TIPO C)"
    ''' <summary>
    ''' Routes a captured 51D amount by its sign. A negative Cap1 becomes a positive 890Z total, for
    ''' example -250 gives 250, and a positive Cap1 becomes the 590Z total. 51D is then fully
    ''' cleared and marked not captured, so a second run does nothing and d_51D_ISR_AJUSTE_ANUAL_
    ''' finds no capture.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mAnualTipoC As CLS_CONCEPTO = mCONCEPTOS.Item("51D")
                If mAnualTipoC.Capturado Then
                    If Not mAnualTipoC.Cap1 = 0.0 Then
                        If mAnualTipoC.Cap1 < 0 Then
                            ' Only the total of 890Z or 590Z is set, not Capturado. The earlier
                            ' capture checks in p_890Z_AJUSTE_, d_590Z_AJUSTE_ and
                            ' d_51x_REGLAMENTO_86_ therefore do not see these amounts as captured.
                            mCONCEPTOS.Item("890Z").Total = mAnualTipoC.Cap1 * -1
                        ElseIf mAnualTipoC.Cap1 > 0 Then
                            mCONCEPTOS.Item("590Z").Total = mAnualTipoC.Cap1
                        End If
                    End If
                    mCONCEPTOS.Item("51D").Cap1 = 0.0
                    mCONCEPTOS.Item("51D").Cap2 = 0.0
                    mCONCEPTOS.Item("51D").Cap3 = 0.0
                    mCONCEPTOS.Item("51D").Total = 0.0
                    mCONCEPTOS.Item("51D").Exento = 0.0
                    mCONCEPTOS.Item("51D").Capturado = False
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
#End Region
End Class
