' Payroll calculations for one worker and one period, all working on a shared collection of
' concepts keyed by short codes such as "45", "PGR1", "IMP1", "CRED", "51" and "51A". The
' perception functions compute a concept's Total, split it into Exento and Gravado, and add the
' taxable part to "PGR1" (and, for "45", the exempt part to "EXEN"). The "d_51" tax functions read
' the "PGR1" running total, so they only see what the perception functions have already added.
' Manual captures in Cap1, Cap2 and Cap3 override computed values, usually with the first non-zero
' field winning. Every function catches its own exceptions, shows the message in a MessageBox and
' returns Nothing, so a failure leaves the collection partly updated and does not stop the caller.
Imports Minetra
Imports LORVAVEX.BaseDeDatos
Imports System.Math
Imports LORVAVEX.MODULO.CALCULO
Imports System.Data.SqlClient

Partial Public Class CLS_WELMEDEX 'welmeDex
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept "45" from a captured amount or from daily salary, paid days and a factor,
    ''' rounds it to whole units, then makes the part up to minimum salary times paid days exempt
    ''' (written to "EX49" and added to "EXEN") and adds the rest to "PGR1".
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim var_TRABAJADOR As CLS_TRABAJADORc

        Try
            Dim var_PERIODO As CLS_PERIODO = mPERIODO
            var_TRABAJADOR = mTRABAJADOR
            Dim var_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim DiasPagados As Integer
            Dim dias As Double
            Dim MontoMaximo As Double
            Dim Total45 As Double


            ' Paid days are the DVIG, DVAC and DIASC totals minus DAUS; for example 15 + 0 + 0 − 2
            ' gives 13. The sum is stored in an Integer, so any fraction is rounded away on
            ' assignment.
            DiasPagados = var_CONCEPTOS.Item("DVIG").Total + var_CONCEPTOS.Item("DVAC").Total + var_CONCEPTOS.Item("DIASC").Total - _
                var_CONCEPTOS.Item("DAUS").Total 'se elimino 268 22-jul-2021

            ' SUELDO MINIMO 22-sep-2022
            Dim salarioMinimo As Double = GetSalarioMinimo_(var_TRABAJADOR, var_PERIODO)
            dias = salarioMinimo * 15.2
            dias = Math.Round(dias, 0)

            ' VALES DE DESPENSA
            If var_CONCEPTOS("45").Capturado Then
                ' A captured concept takes Cap1 as its amount; a captured concept whose Cap1 is
                ' zero gets a total of zero rather than the calculated amount.
                If var_CONCEPTOS("45").Cap1 <> 0 Then
                    Total45 = var_CONCEPTOS("45").Cap1
                Else
                    Total45 = 0
                End If
            Else
                Dim VSP As Double
                ' The factor depends on the worker's trimmed CategoriaFactor: "S" selects
                ' ValesDespensaSp from the global parameters, and any other value selects
                ' ValesDespensaCp.
                If var_TRABAJADOR.CategoriaFactor.Trim = "S" Then
                    VSP = gPARAMS02.ValesDespensaSp
                Else
                    VSP = gPARAMS02.ValesDespensaCp
                End If

                ' Example: daily salary 300, 13 paid days and a factor of 0.1 give 390.
                Total45 = var_TRABAJADOR.SueldoDiario * DiasPagados * VSP
            End If
            'redondeo para quitar los centavos 04-Abr-2024
            If Total45 - CDbl(Decimal.Truncate(CDec(Total45))) > 0.5 Then
                ' Rounds up only when the fractional part is strictly above 0.5, so 390.51 becomes
                ' 391 while 390.50 falls to 390 in the Else branch. For a negative amount the
                ' fraction is negative, so it is always truncated toward zero.
                Total45 = CDbl(Decimal.Add(Decimal.Truncate(CDec(Total45)), 1))
            Else
                Total45 = CDbl(Decimal.Truncate(CDec(Total45)))
            End If
            ' The rounded amount is stored before the exempt cap is computed, so the cap and the
            ' split below both work on the whole-unit value.
            var_CONCEPTOS("45").Total = Total45


            ' The exempt cap is minimum salary times paid days. Example: 250 × 13 = 3250, so a
            ' total of 391 is fully exempt, while a total of 4000 gives 3250 exempt and 750
            ' taxable.
            dias = salarioMinimo * DiasPagados 'se modifico 268 22-jul-2021
            MontoMaximo = IIf(var_CONCEPTOS("45").Total <= dias, var_CONCEPTOS("45").Total, dias) 'hasta 1 SM

            var_CONCEPTOS("EX49").Total = MontoMaximo
            ' "EXEN" and "PGR1" are accumulated with +=, so calling this function twice on the
            ' same collection adds its contribution twice.
            var_CONCEPTOS("EXEN").Total += var_CONCEPTOS("EX49").Total

            var_CONCEPTOS("PGR1").Total += (var_CONCEPTOS("45").Total - var_CONCEPTOS("EX49").Total)
            ' Exento and Gravado always add up to Total, and Gravado is the same amount that was
            ' added to "PGR1" above.
            var_CONCEPTOS("45").Exento = MontoMaximo
            var_CONCEPTOS("45").Gravado = var_CONCEPTOS("45").Total - var_CONCEPTOS("45").Exento
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & var_TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept "46" from the first non-zero capture: Cap1 is a day count paid at 40% of the
    ''' daily salary, Cap2 a day count paid at the full daily salary, and Cap3 a fixed amount. For
    ''' example, a daily salary of 300 with Cap1 = 3 gives 360.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim var_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim var_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            ' When all three captures are zero, no branch runs and Total keeps whatever it held
            ' before, and that value is still added to "PGR1" below.
            If var_CONCEPTOS("46").Cap1 <> 0 Then
                var_CONCEPTOS("46").Total = var_TRABAJADOR.SueldoDiario * 0.4 * var_CONCEPTOS("46").Cap1
            ElseIf var_CONCEPTOS("46").Cap2 <> 0 Then
                var_CONCEPTOS("46").Total = var_TRABAJADOR.SueldoDiario * var_CONCEPTOS("46").Cap2
            ElseIf var_CONCEPTOS("46").Cap3 <> 0 Then
                var_CONCEPTOS("46").Total = var_CONCEPTOS("46").Cap3
            End If

            ' This concept has no exempt part, so its whole Total goes to "PGR1" and to Gravado.
            var_CONCEPTOS("PGR1").Total += var_CONCEPTOS("46").Total
            var_CONCEPTOS("46").Exento = 0
            var_CONCEPTOS("46").Gravado = var_CONCEPTOS("46").Total - var_CONCEPTOS("46").Exento
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the first non-zero of Cap1, Cap2 and Cap3 into concept "50" as an amount and adds it,
    ''' fully taxable, to "PGR1". If no capture is set, the previous Total is added as it stands.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim var_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            var_CONCEPTOS = mCONCEPTOS

            If var_CONCEPTOS("50").Cap1 <> 0 Then
                var_CONCEPTOS("50").Total = var_CONCEPTOS("50").Cap1
            ElseIf var_CONCEPTOS("50").Cap2 <> 0 Then
                var_CONCEPTOS("50").Total = var_CONCEPTOS("50").Cap2
            ElseIf var_CONCEPTOS("50").Cap3 <> 0 Then
                var_CONCEPTOS("50").Total = var_CONCEPTOS("50").Cap3
            End If

            ' Exento is forced to zero, so Gravado always equals Total for this concept.
            var_CONCEPTOS("PGR1").Total += var_CONCEPTOS("50").Total
            var_CONCEPTOS("50").Exento = 0
            var_CONCEPTOS("50").Gravado = var_CONCEPTOS("50").Total - var_CONCEPTOS("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same pattern as concept "50" but for "56B": the first non-zero capture becomes
    ''' Total, the whole Total is added to "PGR1", and Exento is zero.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim var_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If var_CONCEPTOS("56B").Cap1 <> 0 Then
                var_CONCEPTOS("56B").Total = var_CONCEPTOS("56B").Cap1
            ElseIf var_CONCEPTOS("56B").Cap2 <> 0 Then
                var_CONCEPTOS("56B").Total = var_CONCEPTOS("56B").Cap2
            ElseIf var_CONCEPTOS("56B").Cap3 <> 0 Then
                var_CONCEPTOS("56B").Total = var_CONCEPTOS("56B").Cap3
            End If

            ' Because "PGR1" is accumulated, this concept's amount is counted once per call.
            var_CONCEPTOS("PGR1").Total += var_CONCEPTOS("56B").Total
            var_CONCEPTOS("56B").Exento = 0
            var_CONCEPTOS("56B").Gravado = var_CONCEPTOS("56B").Total - var_CONCEPTOS("56B").Exento
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Estimates the tax attributable to the taxable parts of concepts "31" and "31A" whose
    ''' Reglamento is 86. It compares the tax on 30 days of salary with the tax after adding a
    ''' monthly share of each amount, turns that difference into a rate per unit of added income,
    ''' and applies the rate to the whole amount. The combined result is written to "51B".
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim var_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DIASMES As Integer

        ' para reglamento 86 ANUAL
        Dim variacionISPT As Double
        Dim GRAVADO_DIARIO As Double
        Dim ANTERIOR As New CLS_IMPUESTOS
        Dim POSTERIOR As New CLS_IMPUESTOS
        Dim VARIACION As New CLS_IMPUESTOS
        Dim Gravable As Double 'arroja menos
        Dim variacionDias As Double
        Dim sueldoGrabeAnual As Double
        Dim incremento_ISPT As Double
        Dim ISPT_PTU As Double

        Try
            var_CONCEPTOS = mCONCEPTOS
            DIASMES = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial)) 'dias de este mes

            ' Holds 30 days of salary despite its name; for example, a daily salary of 300 gives
            ' 9000. This is the base on which both tax comparisons are made.
            GRAVADO_DIARIO = (mTRABAJADOR.SueldoDiario * 30)

            ISPT_PTU = 0

            ' The tax on the base salary is computed once, and its ISPT value serves as the
            ' "before" figure for both concepts.
            ANTERIOR.CalculoReglamento113_(GRAVADO_DIARIO)

            ' INICIO REGLAMENTO 86
            If var_CONCEPTOS("31").Reglamento = 86 Then
                ' For "31" only the non-exempt part (its Total minus "EX31") is used; for "31A"
                ' below, the whole Total is used.
                Gravable = var_CONCEPTOS("31").Total - var_CONCEPTOS("EX31").Total
                ' Spreads the annual amount over a month: divide by 365 and multiply by 30.4.
                ' Example: 36500 / 365 × 30.4 = 3040, so the comparison base becomes 9000 + 3040 =
                ' 12040.
                variacionDias = (Gravable / 365) * 30.4
                sueldoGrabeAnual = GRAVADO_DIARIO + variacionDias 'esto me daria si le pago el PTU
                POSTERIOR.CalculoReglamento113_(sueldoGrabeAnual) 'para el mes completo
                variacionISPT = POSTERIOR.ISPT - ANTERIOR.ISPT
                ' The guard avoids dividing by zero when the taxable amount, and so the monthly
                ' share, is zero; in that case nothing is added.
                If variacionDias <> 0 Then
                    ' The tax increase per unit of added monthly income is applied to the full
                    ' amount. Example: if the two ISPT values differ by 608, the rate is 608 /
                    ' 3040 = 0.2, and 36500 × 0.2 = 7300 is added.
                    incremento_ISPT = variacionISPT / variacionDias   'LOS VALORES QUE SALEN DE ESTADOS DE RESULTADOS SON POR PERIODO
                    ISPT_PTU += Gravable * incremento_ISPT
                Else
                    ISPT_PTU += 0
                End If
            Else
                ISPT_PTU += 0
            End If

            ' PTU
            If var_CONCEPTOS("31A").Reglamento = 86 Then
                Gravable = var_CONCEPTOS("31A").Total
                variacionDias = (Gravable / 365) * 30.4
                sueldoGrabeAnual = GRAVADO_DIARIO + variacionDias
                ' POSTERIOR is recalculated from this concept's own base, so the "31A" figure does
                ' not depend on the "31" figure; only ANTERIOR is shared.
                POSTERIOR.CalculoReglamento113_(sueldoGrabeAnual)
                variacionISPT = POSTERIOR.ISPT - ANTERIOR.ISPT
                If variacionDias <> 0 Then
                    incremento_ISPT = variacionISPT / variacionDias
                    ISPT_PTU += Gravable * incremento_ISPT
                Else
                    ISPT_PTU += 0
                End If
            Else
                ISPT_PTU += 0
            End If
            ' "51B" is assigned, not accumulated, so it is replaced on each call and becomes 0
            ' when neither concept uses Reglamento 86.
            var_CONCEPTOS("51B").Total = ISPT_PTU
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the tax table and subsidy table named by the period's Tabla_Ispt directly to the
    ''' "PGR1" total, stores them in "IMP1" and "CRED", and routes their difference to "51" when
    ''' positive or to "51A" when negative. Captures on "51" and "51A" are then applied.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim var_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim var_PERIODO As CLS_PERIODO
        Dim var_TRABAJADOR As CLS_TRABAJADORc
        Dim gravable As Double
        Dim isr As Double
        Dim subsidio As Double
        Dim ISR_Mensual As Double

        Try
            var_TRABAJADOR = mTRABAJADOR
            var_CONCEPTOS = mCONCEPTOS
            var_PERIODO = mPERIODO

            'Isr a Retener segun tabla mensual

            gravable = var_CONCEPTOS("PGR1").Total
            isr = 0
            subsidio = 0
            ' A zero or negative taxable total skips both table lookups, so "IMP1" and "CRED" are
            ' both set to 0.
            If gravable > 0 Then
                isr = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, gravable)
                subsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, gravable)
            End If
            var_CONCEPTOS("IMP1").Total = isr
            var_CONCEPTOS("CRED").Total = subsidio

            ISR_Mensual = var_CONCEPTOS("IMP1").Total - var_CONCEPTOS("CRED").Total

            ' When tax and subsidy are exactly equal, neither branch runs, so "51" and "51A" keep
            ' their previous values.
            If ISR_Mensual > 0 Then
                var_CONCEPTOS("51").Total = ISR_Mensual
                var_CONCEPTOS("51A").Total = 0
            ElseIf ISR_Mensual < 0 Then
                var_CONCEPTOS("51").Total = 0
                var_CONCEPTOS("51A").Total = ISR_Mensual
            End If

            'Integracion del Simulador
            If var_CONCEPTOS("51").Capturado Then
                ' A captured "51" clears "51A" and takes the first non-zero capture; if all
                ' captures are zero, the computed "51" stays.
                var_CONCEPTOS("51A").Total = 0
                If var_CONCEPTOS("51").Cap1 <> 0 Then
                    var_CONCEPTOS("51").Total = var_CONCEPTOS("51").Cap1
                ElseIf var_CONCEPTOS("51").Cap2 <> 0 Then
                    var_CONCEPTOS("51").Total = var_CONCEPTOS("51").Cap2
                ElseIf var_CONCEPTOS("51").Cap3 <> 0 Then
                    var_CONCEPTOS("51").Total = var_CONCEPTOS("51").Cap3
                End If
            End If

            If var_CONCEPTOS("51A").Capturado Then
                ' This check runs after the "51" capture, so when both concepts are captured,
                ' "51A" wins and "51" ends up as zero.
                var_CONCEPTOS("51").Total = 0
                If var_CONCEPTOS("51A").Cap1 <> 0 Then
                    var_CONCEPTOS("51A").Total = var_CONCEPTOS("51A").Cap1
                ElseIf var_CONCEPTOS("51A").Cap2 <> 0 Then
                    var_CONCEPTOS("51A").Total = var_CONCEPTOS("51A").Cap2
                ElseIf var_CONCEPTOS("51A").Cap3 <> 0 Then
                    var_CONCEPTOS("51A").Total = var_CONCEPTOS("51A").Cap3
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & var_TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Projects the period's taxable income to a full month and applies the monthly tables to the
    ''' projection. Outside the month-end period, the monthly tax and credit are scaled back to the
    ''' days worked. In the month-end period, the actual monthly accumulation is used instead, and
    ''' whatever was already recorded in the month is subtracted. The net amount goes to "51" or
    ''' "51A", followed by capture overrides.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Dim var_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim var_ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim var_TRABAJADOR As CLS_TRABAJADORc
        Dim var_PERIODO As CLS_PERIODO
        Dim DiasTrabajados As Double
        Dim cuotaFija As Double
        Dim ISR_Mensual As Double
        Dim ISR_Aproximado As Double
        Dim cuotaFijaC As Double
        Dim diasproyecta As Double
        Dim DiasAcumulados As Double
        Dim DiasProyectados As Double
        Dim GravadoEstimado As Double
        Dim TablaIsr As CLS_TABLAS_IMPUESTOS
        Dim tempTablaISRC As CLS_TABLAS_IMPUESTOS
        Dim tempTablaSubsC As CLS_TABLAS_IMPUESTOS
        Dim percepcionesGravadas As Double
        Dim porcentajeExcedente As Double

        Try
            var_TRABAJADOR = mTRABAJADOR
            var_CONCEPTOS = mCONCEPTOS
            var_PERIODO = mPERIODO

            var_ANUALES = mANUALES

            ' The projection length comes from the global parameters, not from the period, and it
            ' is used both to scale up the estimate and to scale the tax back down.
            diasproyecta = gPARAMS02.DiasProyecta
            'Dias trabajado a proyectar
            DiasTrabajados = var_CONCEPTOS("DVIG").Total + var_CONCEPTOS("DPEND").Total + var_CONCEPTOS("DVAC").Total + var_CONCEPTOS("DIASC").Total + var_CONCEPTOS("SEPD").Total
            DiasTrabajados -= var_CONCEPTOS("DAUS").Total
            ' Days accumulated earlier in the month are only used at the end, to scale a negative
            ' "51A" in the month-end period.
            DiasAcumulados = var_ANUALES("DVIG").AcumuladoMensual + var_ANUALES("DPEND").AcumuladoMensual + var_ANUALES("DVAC").AcumuladoMensual
            DiasProyectados = DiasTrabajados + DiasAcumulados
            'proyectar
            If var_CONCEPTOS("PGR1").Total > 0 Then
                If var_PERIODO.IsMesFin Then 'Estas diferencias por que los gravados no deben de redondear
                    ' In the month-end period, the estimate is the actual monthly sum: the
                    ' accumulated "PGR1" plus this period's "PGR1", with no projection. It is 0
                    ' when no days were worked.
                    GravadoEstimado = IIf(DiasTrabajados > 0, var_ANUALES("PGR1").AcumuladoMensual + var_CONCEPTOS("PGR1").Total, 0)
                Else
                    ' Otherwise, income per day worked is projected over the configured days.
                    ' Example: (0 + 2100) / 7 × 30.4 = 9120.
                    GravadoEstimado = IIf(DiasTrabajados > 0, (var_TRABAJADOR.PGR1_anterior + var_CONCEPTOS("PGR1").Total) / DiasTrabajados * diasproyecta, 0)
                End If

                ' A non-zero capture on "PGR1" replaces both the period total and the estimate,
                ' which bypasses the projection. This is only reached when "PGR1" was already
                ' positive.
                If var_CONCEPTOS("PGR1").Cap1 <> 0 Then
                    var_CONCEPTOS("PGR1").Total = var_CONCEPTOS("PGR1").Cap1
                    GravadoEstimado = var_CONCEPTOS("PGR1").Total
                ElseIf var_CONCEPTOS("PGR1").Cap2 <> 0 Then
                    var_CONCEPTOS("PGR1").Total = var_CONCEPTOS("PGR1").Cap2
                    GravadoEstimado = var_CONCEPTOS("PGR1").Total
                ElseIf var_CONCEPTOS("PGR1").Cap3 <> 0 Then
                    var_CONCEPTOS("PGR1").Total = var_CONCEPTOS("PGR1").Cap3
                    GravadoEstimado = var_CONCEPTOS("PGR1").Total
                End If
                'ISR a Retener segun tabla proyectada
                TablaIsr = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(GravadoEstimado)
                tempTablaISRC = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(GravadoEstimado)
                tempTablaSubsC = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(GravadoEstimado)
                ' Tax is (estimate − LimiteInferior) × Excedente% + CuotaFija from the table row
                ' chosen by the estimate. Example: with an estimate of 9120, a lower limit of 8000
                ' and 10%, the tax is 112 plus the fixed fee.
                percepcionesGravadas = TablaIsr.LimiteInferior
                cuotaFija = TablaIsr.CuotaFija
                porcentajeExcedente = TablaIsr.Excedente / 100
                ISR_Aproximado = (GravadoEstimado - percepcionesGravadas) * porcentajeExcedente + cuotaFija

                ' In the month-end period, tax already recorded in the month is subtracted.
                ' Otherwise, the monthly tax is scaled back to the days worked; for example 600 /
                ' 30.4 × 7 ≈ 138.16.
                If var_PERIODO.IsMesFin Then
                    ISR_Aproximado -= var_ANUALES("IMP1").AcumuladoMensual
                Else
                    ISR_Aproximado = (ISR_Aproximado / diasproyecta) * DiasTrabajados
                End If
                var_CONCEPTOS("IMP1").Total = ISR_Aproximado

                ' The "IMP1" capture applies only when the concept is marked Capturado, and then
                ' the first non-zero of Cap1, Cap2 and Cap3 wins.
                If var_CONCEPTOS("IMP1").Capturado Then
                    If var_CONCEPTOS("IMP1").Cap1 <> 0 Then
                        var_CONCEPTOS("IMP1").Total = var_CONCEPTOS("IMP1").Cap1
                    ElseIf var_CONCEPTOS("IMP1").Cap2 <> 0 Then
                        var_CONCEPTOS("IMP1").Total = var_CONCEPTOS("IMP1").Cap2
                    ElseIf var_CONCEPTOS("IMP1").Cap3 <> 0 Then
                        var_CONCEPTOS("IMP1").Total = var_CONCEPTOS("IMP1").Cap3
                    End If
                End If

                ' "SUBS" is always cleared here; the credit comes from the fixed fee of the table
                ' chosen by the same estimate, and it is prorated or reduced by the accumulated
                ' "CRED" in the same way as the tax.
                var_CONCEPTOS("SUBS").Total = 0
                cuotaFijaC = tempTablaSubsC.CuotaFija

                If var_PERIODO.IsMesFin Then
                    cuotaFijaC -= var_ANUALES("CRED").AcumuladoMensual
                Else
                    cuotaFijaC = (cuotaFijaC / diasproyecta) * DiasTrabajados
                End If

                var_CONCEPTOS("CRED").Total = cuotaFijaC
                ' Unlike "IMP1", the "CRED" override does not check Capturado, so any non-zero
                ' capture field replaces the computed credit.
                If var_CONCEPTOS("CRED").Cap1 <> 0 Then
                    var_CONCEPTOS("CRED").Total = var_CONCEPTOS("CRED").Cap1
                ElseIf var_CONCEPTOS("CRED").Cap2 <> 0 Then
                    var_CONCEPTOS("CRED").Total = var_CONCEPTOS("CRED").Cap2
                ElseIf var_CONCEPTOS("CRED").Cap3 <> 0 Then
                    var_CONCEPTOS("CRED").Total = var_CONCEPTOS("CRED").Cap3
                End If

            Else
                ' With no positive taxable income, tax and both credits are zeroed, so the net
                ' result below is 0 and "51"/"51A" keep their prior values.
                var_CONCEPTOS("IMP1").Total = 0
                var_CONCEPTOS("SUBS").Total = 0
                var_CONCEPTOS("CRED").Total = 0
            End If

            ISR_Mensual = var_CONCEPTOS("IMP1").Total - (var_CONCEPTOS("SUBS").Total + var_CONCEPTOS("CRED").Total)

            'Caso para ISPT positivo
            If ISR_Mensual > 0 Then
                var_CONCEPTOS("51").Total = ISR_Mensual
                var_CONCEPTOS("51A").Total = 0
            ElseIf ISR_Mensual < 0 Then
                var_CONCEPTOS("51").Total = 0
                var_CONCEPTOS("51A").Total = ISR_Mensual
            End If
            ' In the month-end period, a negative result is rescaled by the days accumulated in
            ' the month over the configured days; for example −300 / 30.4 × 15.2 = −150.
            If var_PERIODO.IsMesFin And var_CONCEPTOS("51A").Total < 0 Then
                var_CONCEPTOS("51A").Total = var_CONCEPTOS("51A").Total / diasproyecta * DiasProyectados
            End If
            'Integracion del Simulador
            If var_CONCEPTOS("51").Capturado Then
                ' A captured "51" clears "51A" before its own value is set, and the "51A" check
                ' below can still override it.
                var_CONCEPTOS("51A").Total = 0
                If var_CONCEPTOS("51").Cap1 <> 0 Then
                    var_CONCEPTOS("51").Total = var_CONCEPTOS("51").Cap1
                ElseIf var_CONCEPTOS("51").Cap2 <> 0 Then
                    var_CONCEPTOS("51").Total = var_CONCEPTOS("51").Cap2
                ElseIf var_CONCEPTOS("51").Cap3 <> 0 Then
                    var_CONCEPTOS("51").Total = var_CONCEPTOS("51").Cap3
                End If
            End If
            If var_CONCEPTOS("51A").Capturado Then
                var_CONCEPTOS("51").Total = 0
                If var_CONCEPTOS("51A").Cap1 <> 0 Then
                    var_CONCEPTOS("51A").Total = var_CONCEPTOS("51A").Cap1
                ElseIf var_CONCEPTOS("51A").Cap2 <> 0 Then
                    var_CONCEPTOS("51A").Total = var_CONCEPTOS("51A").Cap2
                ElseIf var_CONCEPTOS("51A").Cap3 <> 0 Then
                    var_CONCEPTOS("51A").Total = var_CONCEPTOS("51A").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & var_TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ' se agrego el 16-Mar-2023
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        ' Projects the month's taxable income from the number of periods left in the month rather
        ' than from days. The remaining tax and credit (the monthly table amount minus what was
        ' already recorded) are spread evenly over the periods left, and the net amount is routed
        ' to "51" or "51A", followed by capture overrides.
        Dim var_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim var_ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim var_TRABAJADOR As CLS_TRABAJADORc
        Dim var_PERIODO As CLS_PERIODO
        Dim DiasTrabajados As Integer
        Dim GravadoProyectado As Double
        Dim cuotaFija As Double
        Dim ISR_Aproximado As Double
        Dim ISR_Mensual As Double 'recien calculado se esta usando en tablas para retener
        Dim percepcionesGravadas As Double
        Dim tempTablaISRC As CLS_TABLAS_IMPUESTOS
        Dim tempTablaSubsC As CLS_TABLAS_IMPUESTOS
        Dim TablaIsr As CLS_TABLAS_IMPUESTOS
        Dim PorcentajeExcedente As Double

        Try
            var_TRABAJADOR = mTRABAJADOR
            var_CONCEPTOS = mCONCEPTOS
            var_PERIODO = mPERIODO
            var_ANUALES = mANUALES

            ' Counts the periods left in the month, including the current one; for example, with 4
            ' periods and the current being 2, the count is 3. The count is clamped to at least 1
            ' because it is the divisor further down.
            DiasTrabajados = var_PERIODO.SecuenciasMes - var_PERIODO.SecuenciaActual + 1
            If DiasTrabajados <= 0 Then
                DiasTrabajados = 1
            End If

            ' A captured "PGR1" uses Cap1 even when it is zero; a zero then skips the tax branch,
            ' because the check below reads the updated Total.
            If var_CONCEPTOS("PGR1").Capturado Then
                var_CONCEPTOS("PGR1").Total = var_CONCEPTOS("PGR1").Cap1
                GravadoProyectado = var_CONCEPTOS("PGR1").Total
            Else
                ' The estimate assumes each remaining period repeats this period's taxable income.
                ' Example: 2000 × 3 + 2000 already accumulated = 8000.
                GravadoProyectado = (var_CONCEPTOS("PGR1").Total * DiasTrabajados) + var_ANUALES("PGR1").AcumuladoMensual
            End If
            'ISR Retencion
            If var_CONCEPTOS("PGR1").Total > 0 Then
                ' Calculo del ISR a retener
                TablaIsr = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(GravadoProyectado)
                tempTablaISRC = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(GravadoProyectado)
                tempTablaSubsC = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(GravadoProyectado)
                If var_CONCEPTOS("IMP1").Capturado Then
                    var_CONCEPTOS("IMP1").Total = var_CONCEPTOS("IMP1").Cap1
                Else
                    percepcionesGravadas = TablaIsr.LimiteInferior
                    cuotaFija = TablaIsr.CuotaFija
                    PorcentajeExcedente = TablaIsr.Excedente / 100
                    ISR_Aproximado = (GravadoProyectado - percepcionesGravadas) * PorcentajeExcedente + cuotaFija
                    ' Whatever tax was already recorded in the month is subtracted, so only the
                    ' remainder is spread over the periods left.
                    var_CONCEPTOS("IMP1").Total = ISR_Aproximado - var_ANUALES("IMP1").AcumuladoMensual
                End If

                If var_CONCEPTOS("CRED").Capturado Then
                    var_CONCEPTOS("CRED").Total = var_CONCEPTOS("CRED").Cap1
                Else
                    cuotaFija = tempTablaSubsC.CuotaFija
                    var_CONCEPTOS("CRED").Total = cuotaFija - var_ANUALES("CRED").AcumuladoMensual
                End If
                ' The division comes after the capture branches, so a captured "IMP1" or "CRED" is
                ' also divided by the number of remaining periods. Example: a remainder of 600
                ' over 3 periods gives 200.
                var_CONCEPTOS("IMP1").Total = var_CONCEPTOS("IMP1").Total / DiasTrabajados
                var_CONCEPTOS("CRED").Total = var_CONCEPTOS("CRED").Total / DiasTrabajados
            Else
                var_CONCEPTOS("IMP1").Total = 0
                var_CONCEPTOS("CRED").Total = 0
                var_CONCEPTOS("SUBS").Total = 0
            End If
            ' Only "CRED" is subtracted here; "SUBS" is not part of this net figure.
            ISR_Mensual = var_CONCEPTOS("IMP1").Total - var_CONCEPTOS("CRED").Total

            'Caso para ISR En Positivo
            If ISR_Mensual > 0 Then
                var_CONCEPTOS("51").Total = ISR_Mensual
                var_CONCEPTOS("51A").Total = 0

                'Caso para ISR En Negativo
            ElseIf ISR_Mensual < 0 Then
                var_CONCEPTOS("51").Total = 0
                var_CONCEPTOS("51A").Total = ISR_Mensual
            End If

            'Integracion del Simulador
            If var_CONCEPTOS("51").Capturado Then
                ' The first non-zero capture sets "51", and "51A" is then cleared; if every
                ' capture is zero, the computed "51" stays.
                If var_CONCEPTOS("51").Cap1 <> 0 Then
                    var_CONCEPTOS("51").Total = var_CONCEPTOS("51").Cap1
                ElseIf var_CONCEPTOS("51").Cap2 <> 0 Then
                    var_CONCEPTOS("51").Total = var_CONCEPTOS("51").Cap2
                ElseIf var_CONCEPTOS("51").Cap3 <> 0 Then
                    var_CONCEPTOS("51").Total = var_CONCEPTOS("51").Cap3
                End If

                var_CONCEPTOS("51A").Total = 0
            End If

            If var_CONCEPTOS("51A").Capturado Then
                ' Because this check runs last, a captured "51A" overrides a captured "51" and
                ' clears it.
                If var_CONCEPTOS("51A").Cap1 <> 0 Then
                    var_CONCEPTOS("51A").Total = var_CONCEPTOS("51A").Cap1
                ElseIf var_CONCEPTOS("51A").Cap2 <> 0 Then
                    var_CONCEPTOS("51A").Total = var_CONCEPTOS("51A").Cap2
                ElseIf var_CONCEPTOS("51A").Cap3 <> 0 Then
                    var_CONCEPTOS("51A").Total = var_CONCEPTOS("51A").Cap3
                End If
                var_CONCEPTOS("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & var_TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ' SE MODIFICO DIAS PROYECTADOS SE OCUPA EL DE LA SEMANA PARA REGRESAR EN ENERO en 4 SEMANAS Y QUINCENAL A 2 
    ' SE HACEN 2 CUOTAS O 4 CUOTAS
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        ' Projects the month's taxable income by adding the daily salary over the days of the
        ' remaining periods to the actual and accumulated "PGR1". Tax and credit are then
        ' allocated to this period in proportion to its days, with different rules for weekly and
        ' fortnightly periods and for the month-end period. Outside the month end, a negative net
        ' amount is neutralised; in the month end, it is scaled by days.
        Dim var_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim var_ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim var_TRABAJADOR As CLS_TRABAJADORc
        Dim var_PERIODO As CLS_PERIODO
        Dim DiasIPD As Double
        Dim DIAS As Integer
        Dim DiasTrabajados As Double
        Dim PendienteAcumulado As Double
        Dim DiasAcumulados As Integer
        Dim GravadoProyectado As Double
        Dim cuotaFija As Double
        Dim ISR_Aproximado As Double
        Dim ISR_Mensual As Double 'recien calculado se esta usando en tablas para retener
        Dim percepcionesGravadas As Double
        Dim tempTablaISRC As CLS_TABLAS_IMPUESTOS
        Dim tempTablaSubsC As CLS_TABLAS_IMPUESTOS
        Dim TablaIsr As CLS_TABLAS_IMPUESTOS
        Dim PorcentajeExcedente As Double
        Dim DiasProyecta As Double
        Dim MESES As Integer

        Try
            var_TRABAJADOR = mTRABAJADOR
            var_CONCEPTOS = mCONCEPTOS
            var_PERIODO = mPERIODO
            var_ANUALES = mANUALES

            ' Periods left in the month, including the current one, clamped to at least 1.
            DiasProyecta = var_PERIODO.SecuenciasMes - var_PERIODO.SecuenciaActual + 1
            If DiasProyecta <= 0 Then
                DiasProyecta = 1
            End If

            ' "SEMANAL" uses 7 days per period, and every other category, including "QUINCENAL",
            ' uses 15.
            DIAS = IIf(var_PERIODO.Categoria = "SEMANAL", 7, 15)
            ' Outside the month end, this counts the days of the remaining periods minus the
            ' current one, whose income is already in "PGR1". Example: weekly, 4 periods, current
            ' 2: 3 × 7 − 7 = 14. In the month end it is 0.
            DiasIPD = IIf(var_PERIODO.IsMesFin, 0, DiasProyecta * DIAS)
            If DiasIPD > 0 Then
                DiasIPD = DiasIPD - DIAS
            End If
            ' Days of the remaining periods including the current one (21 in the same example). It
            ' is 0 only in the month end, where it is never used as a divisor.
            DiasTrabajados = IIf(var_PERIODO.IsMesFin, 0, DiasProyecta * DIAS)
            ' Days in the whole month by period count, for example 4 × 7 = 28; this is the divisor
            ' for the month-end rescaling below.
            MESES = var_PERIODO.SecuenciasMes * DIAS

            ' DIAS TRABAJADOS
            PendienteAcumulado = var_CONCEPTOS("DVIG").Total + var_CONCEPTOS("SEPD").Total + var_CONCEPTOS("DVAC").Total
            ' This period's days are DVIG + SEPD + DVAC; the accumulated total adds the month's
            ' earlier DVIG, SEPD and DVAC and is stored in an Integer.
            DiasAcumulados = PendienteAcumulado + var_ANUALES("DVIG").AcumuladoMensual + var_ANUALES("SEPD").AcumuladoMensual + var_ANUALES("DVAC").AcumuladoMensual

            If var_CONCEPTOS("PGR1").Capturado Then
                var_CONCEPTOS("PGR1").Total = var_CONCEPTOS("PGR1").Cap1
                GravadoProyectado = var_CONCEPTOS("PGR1").Total
            Else
                ' Example: 2100 this period + 2100 accumulated + 300 × 14 = 8400. A captured
                ' "PGR1" instead uses Cap1 directly.
                GravadoProyectado = var_CONCEPTOS("PGR1").Total + var_ANUALES("PGR1").AcumuladoMensual + (var_TRABAJADOR.SueldoDiario * DiasIPD)
            End If

            'ISR
            If var_CONCEPTOS("PGR1").Total > 0 Then
                ' Calculo del ISR a retener
                TablaIsr = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(GravadoProyectado)
                ' The table rows are chosen by the projected amount, and the lookup happens before
                ' the capture checks, so it runs even when "IMP1" and "CRED" are captured.
                tempTablaISRC = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(GravadoProyectado)
                tempTablaSubsC = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(GravadoProyectado)
                If var_CONCEPTOS("IMP1").Capturado Then
                    var_CONCEPTOS("IMP1").Total = var_CONCEPTOS("IMP1").Cap1
                Else
                    percepcionesGravadas = TablaIsr.LimiteInferior
                    cuotaFija = TablaIsr.CuotaFija
                    PorcentajeExcedente = TablaIsr.Excedente / 100
                    ISR_Aproximado = (GravadoProyectado - percepcionesGravadas) * PorcentajeExcedente + cuotaFija
                    ' Categories other than "SEMANAL" and "QUINCENAL" match neither block, so a
                    ' non-captured "IMP1" keeps its previous Total for them.
                    If var_PERIODO.Categoria = "SEMANAL" Then
                        If var_PERIODO.IsMesFin Then
                            ' With no days in the period or the month, the tax is zero; otherwise,
                            ' in the month end, the full monthly tax minus what was already
                            ' recorded is charged.
                            If (DiasAcumulados + PendienteAcumulado = 0) Then ' se agrego esta condicion para que no marque 0 dependiendo sea el finiquito si a principio de año (enero-marzo)
                                var_CONCEPTOS("IMP1").Total = 0
                            Else
                                var_CONCEPTOS("IMP1").Total = (ISR_Aproximado - var_ANUALES("IMP1").AcumuladoMensual)
                            End If
                        Else
                            If (DiasAcumulados + PendienteAcumulado = 0) Then
                                var_CONCEPTOS("IMP1").Total = 0
                            Else
                                ' Weekly, outside the month end: the remaining monthly tax is
                                ' divided over the remaining days and charged for this period's
                                ' days. Example: (900 − 300) / 21 × 7 = 200.
                                var_CONCEPTOS("IMP1").Total = ((ISR_Aproximado - var_ANUALES("IMP1").AcumuladoMensual) / DiasTrabajados) * PendienteAcumulado
                            End If

                        End If
                    End If
                    If var_PERIODO.Categoria = "QUINCENAL" Then
                        If var_PERIODO.IsMesFin Then
                            If (DiasAcumulados + PendienteAcumulado = 0) Then
                                var_CONCEPTOS("IMP1").Total = 0
                            Else
                                var_CONCEPTOS("IMP1").Total = (ISR_Aproximado - var_ANUALES("IMP1").AcumuladoMensual)
                            End If
                        Else
                            If (DiasAcumulados + PendienteAcumulado = 0) Then
                                var_CONCEPTOS("IMP1").Total = 0
                            Else
                                ' Fortnightly, outside the month end: the accumulated tax is not
                                ' subtracted; the monthly tax per remaining day is charged for
                                ' this period's days. Example: 900 / 30 × 15 = 450.
                                var_CONCEPTOS("IMP1").Total = (ISR_Aproximado / DiasTrabajados) * PendienteAcumulado
                            End If

                        End If
                    End If
                End If

                If var_CONCEPTOS("CRED").Capturado Then
                    var_CONCEPTOS("CRED").Total = var_CONCEPTOS("CRED").Cap1
                Else
                    cuotaFija = tempTablaSubsC.CuotaFija
                    ' A positive fixed credit is allocated with the same weekly and fortnightly
                    ' rules as the tax, including the difference that the fortnightly
                    ' non-month-end branch does not subtract the accumulated credit.
                    If cuotaFija > 0 Then
                        If var_PERIODO.Categoria = "SEMANAL" Then
                            If var_PERIODO.IsMesFin Then
                                If (DiasAcumulados + PendienteAcumulado = 0) Then 'SI NO TIENE DIAS PROYECTADOS NO LE CALCULA EL CREDITO
                                    var_CONCEPTOS("CRED").Total = 0
                                Else
                                    var_CONCEPTOS("CRED").Total = (cuotaFija - var_ANUALES("CRED").AcumuladoMensual)
                                End If

                            Else
                                If (DiasAcumulados + PendienteAcumulado = 0) Then 'SI NO TIENE DIAS PROYECTADOS NO LE CALCULA EL CREDITO
                                    var_CONCEPTOS("CRED").Total = 0
                                Else
                                    var_CONCEPTOS("CRED").Total = ((cuotaFija - var_ANUALES("CRED").AcumuladoMensual) / DiasTrabajados) * PendienteAcumulado
                                End If
                            End If
                        End If
                        If var_PERIODO.Categoria = "QUINCENAL" Then
                            If var_PERIODO.IsMesFin Then
                                If (DiasAcumulados + PendienteAcumulado = 0) Then 'SI NO TIENE DIAS PROYECTADOS NO LE CALCULA EL CREDITO
                                    var_CONCEPTOS("CRED").Total = 0
                                Else
                                    var_CONCEPTOS("CRED").Total = (cuotaFija - var_ANUALES("CRED").AcumuladoMensual)
                                End If

                            Else
                                If (DiasAcumulados + PendienteAcumulado = 0) Then
                                    var_CONCEPTOS("CRED").Total = 0
                                Else
                                    var_CONCEPTOS("CRED").Total = (cuotaFija / DiasTrabajados) * PendienteAcumulado
                                End If
                            End If
                        End If

                    Else
                        ' When the table gives no credit, "CRED" becomes minus the credit already
                        ' accumulated in the month (when that is positive), so the net tax below
                        ' grows by that amount.
                        var_CONCEPTOS("CRED").Total = 0
                        If var_ANUALES("CRED").AcumuladoMensual > 0 Then
                            var_CONCEPTOS("CRED").Total = var_ANUALES("CRED").AcumuladoMensual * -1
                        End If
                    End If

                End If
            Else
                var_CONCEPTOS("IMP1").Total = 0
                var_CONCEPTOS("CRED").Total = 0
            End If

            ' relacion ISR con SUBSIDIO 
            ISR_Mensual = var_CONCEPTOS("IMP1").Total - var_CONCEPTOS("CRED").Total 'recien se calculo

            'Caso para ISR
            If ISR_Mensual > 0 Then
                ' Positive net goes to "51" and negative to "51A"; an exact zero leaves both
                ' unchanged.
                var_CONCEPTOS("51").Total = ISR_Mensual
                var_CONCEPTOS("51A").Total = 0
            ElseIf ISR_Mensual < 0 Then
                var_CONCEPTOS("51").Total = 0
                var_CONCEPTOS("51A").Total = ISR_Mensual
            End If

            ' Outside the month end, a negative net amount is not kept: both results are cleared,
            ' and "CRED" is set equal to "IMP1" so that the two cancel.
            If var_PERIODO.IsMesFin = False And var_CONCEPTOS("51A").Total <> 0 Then
                var_CONCEPTOS("51").Total = 0
                var_CONCEPTOS("51A").Total = 0
                var_CONCEPTOS("CRED").Total = var_CONCEPTOS("IMP1").Total
            End If

            ' In the month end, a negative amount is scaled by the month's DVIG and SEPD days plus
            ' this period's days over the month's days. Example: −280 / 28 × 21 = −210.
            If var_PERIODO.IsMesFin And var_CONCEPTOS("51A").Total < 0 Then
                var_CONCEPTOS("51A").Total = var_CONCEPTOS("51A").Total / MESES * (var_ANUALES("DVIG").AcumuladoMensual + var_ANUALES("SEPD").AcumuladoMensual + PendienteAcumulado)
            End If



            'Integracion del Simulador
            If var_CONCEPTOS("51").Capturado Then
                ' Same capture rules as the other tax functions: a captured "51" takes the first
                ' non-zero capture and clears "51A".
                If var_CONCEPTOS("51").Cap1 <> 0 Then
                    var_CONCEPTOS("51").Total = var_CONCEPTOS("51").Cap1
                ElseIf var_CONCEPTOS("51").Cap2 <> 0 Then
                    var_CONCEPTOS("51").Total = var_CONCEPTOS("51").Cap2
                ElseIf var_CONCEPTOS("51").Cap3 <> 0 Then
                    var_CONCEPTOS("51").Total = var_CONCEPTOS("51").Cap3
                End If

                var_CONCEPTOS("51A").Total = 0
            End If

            ' Runs last, so a captured "51A" takes precedence and clears "51".
            If var_CONCEPTOS("51A").Capturado Then
                If var_CONCEPTOS("51A").Cap1 <> 0 Then
                    var_CONCEPTOS("51A").Total = var_CONCEPTOS("51A").Cap1
                ElseIf var_CONCEPTOS("51A").Cap2 <> 0 Then
                    var_CONCEPTOS("51A").Total = var_CONCEPTOS("51A").Cap2
                ElseIf var_CONCEPTOS("51A").Cap3 <> 0 Then
                    var_CONCEPTOS("51A").Total = var_CONCEPTOS("51A").Cap3
                End If
                var_CONCEPTOS("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & var_TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

End Class
