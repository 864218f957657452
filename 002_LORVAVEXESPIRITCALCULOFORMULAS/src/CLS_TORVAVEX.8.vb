' Computes an employee's payroll tax concepts by reading and overwriting Total values in a concept
' collection keyed by string codes. Three of the methods project the PGR1 taxable base, look up
' tax and credit in the rate tables, and write the net into 51 when it is positive or into 51A
' when it is negative. The remaining methods fill the adjustment concepts 51B, 51C, 51D and 51E
' from captured values, balances, or a marginal or effective tax rate. A captured value is the
' first nonzero of Cap1, Cap2 and Cap3, and it is applied after the computed value so that it
' replaces it. Any exception is shown in a message box with the method name, and the totals
' already written stay in place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_TORVAVEX
    Implements I_FORMULARIO
#Region "NOMINAS"

#Region "PROYECCION"


    ''' <summary>
    ''' Scales the period's PGR1 up to DiasProyectar days, applies the table tax and credit to that
    ''' projected base, and then scales both back to the days worked. For example, PGR1 3000 over 15
    ''' days with DiasProyectar 30 gives a base of 6000, and half of the tax on 6000 is the period's
    ''' IMP1.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaDiasFijos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim baseGravableAcumulado As Double
        Dim c As CLS_COLLECTION_CONCEPTOS
        Dim baseGravable As Double
        Dim cuotaFija As Double
        Dim diasPeriodoProyectado As Double
        Dim diasLaborados As Double
        Dim t As CLS_TRABAJADORc
        Try
            t = mTRABAJADOR
            c = mCONCEPTOS
            Dim p = mPERIODO
            Dim cANUALES = mANUALES
            Dim DiasProyectar As Double
            Dim limiteInferior As Double
            Dim cuotaFijaTabla As Double
            Dim excedente As Double
            Dim isptProyectado As Double
            DiasProyectar = gPARAMS02.DiasProyecta
            ' Days worked are the sum of six day concepts minus DAUS, so large absences can make
            ' this zero or negative.
            diasLaborados = c("DVIG").Total + c("DPEND").Total + c("DVAC").Total + c("DIASC").Total + c("SEPD").Total + c("DFXV").Total
            diasLaborados -= c("DAUS").Total
            If c("PGR1").Total > 0 Then
                ' IIf evaluates both branches, but Double division by zero gives Infinity or NaN
                ' rather than an exception, so a zero or negative day count yields a base of 0.
                baseGravable = IIf(diasLaborados > 0, c("PGR1").Total / diasLaborados * DiasProyectar, 0)
                ' A nonzero cap replaces both the stored PGR1 and the projected base, so the
                ' captured amount is used as the full projected base without day scaling.
                ' Capturado is not checked here.
                If c("PGR1").Cap1 <> 0 Then
                    c("PGR1").Total = c("PGR1").Cap1
                    baseGravable = c("PGR1").Total
                ElseIf c("PGR1").Cap2 <> 0 Then
                    c("PGR1").Total = c("PGR1").Cap2
                    baseGravable = c("PGR1").Total
                ElseIf c("PGR1").Cap3 <> 0 Then
                    c("PGR1").Total = c("PGR1").Cap3
                    baseGravable = c("PGR1").Total
                End If
                ' Tabla113 supplies the lower limit, fixed fee and percentage for the tax, and the
                ' CuotaFija of Tabla115 becomes the credit.
                Dim Tabla113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(baseGravable)
                Dim Tabla114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(baseGravable)
                Dim Tabla115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(baseGravable)
                limiteInferior = Tabla113.LimiteInferior
                cuotaFija = Tabla113.CuotaFija
                excedente = Tabla113.Excedente / 100
                ' For example, a base of 6000 with limit 5000, 10 percent and fee 300 gives 1000 ×
                ' 0.10 + 300 = 400. The next line turns that into 400 / 30 × 15 = 200 for 15
                ' worked days.
                isptProyectado = (baseGravable - limiteInferior) * excedente + cuotaFija
                isptProyectado = (isptProyectado / DiasProyectar) * diasLaborados
                c("IMP1").Total = isptProyectado
                ' The IMP1 override applies only when IMP1 is flagged Capturado. The CRED override
                ' further down applies on any nonzero cap.
                If c("IMP1").Capturado Then
                    If c("IMP1").Cap1 <> 0 Then
                        c("IMP1").Total = c("IMP1").Cap1
                    ElseIf c("IMP1").Cap2 <> 0 Then
                        c("IMP1").Total = c("IMP1").Cap2
                    ElseIf c("IMP1").Cap3 <> 0 Then
                        c("IMP1").Total = c("IMP1").Cap3
                    End If
                End If
                ' SUBS is zeroed in this method, so the net below is IMP1 minus CRED.
                c("SUBS").Total = 0
                cuotaFija = Tabla115.CuotaFija
                Dim creditoAlEmpleo As Double = cuotaFija
                ' The credit is prorated with the same days-worked ratio as the tax, so both sides
                ' of the net cover the same days.
                creditoAlEmpleo = (creditoAlEmpleo / DiasProyectar) * diasLaborados
                c("CRED").Total = creditoAlEmpleo
                If c("CRED").Cap1 <> 0 Then
                    c("CRED").Total = c("CRED").Cap1
                ElseIf c("CRED").Cap2 <> 0 Then
                    c("CRED").Total = c("CRED").Cap2
                ElseIf c("CRED").Cap3 <> 0 Then
                    c("CRED").Total = c("CRED").Cap3
                End If
            Else
                c("IMP1").Total = 0
                c("SUBS").Total = 0
                c("CRED").Total = 0
            End If
            ' The net uses IMP1 and CRED after their overrides, so captured values flow into 51
            ' and 51A.
            baseGravableAcumulado = c("IMP1").Total - (c("SUBS").Total + c("CRED").Total)
            ' When the net is exactly zero, neither branch runs, and 51 and 51A keep whatever
            ' Total they already held.
            If baseGravableAcumulado > 0 Then
                c("51").Total = baseGravableAcumulado
                c("51A").Total = 0
            ElseIf baseGravableAcumulado < 0 Then
                c("51").Total = 0
                c("51A").Total = baseGravableAcumulado
            End If
            If c("51").Capturado Then
                c("51A").Total = 0
                If c("51").Cap1 <> 0 Then
                    c("51").Total = c("51").Cap1
                ElseIf c("51").Cap2 <> 0 Then
                    c("51").Total = c("51").Cap2
                ElseIf c("51").Cap3 <> 0 Then
                    c("51").Total = c("51").Cap3
                End If
            End If
            ' This check runs after the one for 51. If both concepts are captured, 51A keeps its
            ' cap and 51 ends at 0.
            If c("51A").Capturado Then
                c("51").Total = 0
                If c("51A").Cap1 <> 0 Then
                    c("51A").Total = c("51A").Cap1
                ElseIf c("51A").Cap2 <> 0 Then
                    c("51A").Total = c("51A").Cap2
                ElseIf c("51A").Cap3 <> 0 Then
                    c("51A").Total = c("51A").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaDiasFijos (" + t.Clave.Trim + "): " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the tax on a monthly cumulative base. It adds the period's PGR1, the month's
    ''' accumulated PGR1 and the daily wage for the days still to be paid. Mid-month it charges the
    ''' difference between the tax on that projected base and the tax on the base without
    ''' projection. At month end it subtracts the IMP1 and CRED already accumulated in the month.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProporcionInversa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim baseGravableAcumulado As Double
        Dim c As CLS_COLLECTION_CONCEPTOS
        Dim baseGravable As Double
        Dim cuotaFija As Double
        Dim diasPeriodoProyectado As Double
        Dim diasLaborados As Double
        Dim mensualSM As Boolean
        Dim t As CLS_TRABAJADORc
        Try
            t = mTRABAJADOR
            c = mCONCEPTOS
            Dim p = mPERIODO
            Dim cANUALES = mANUALES
            Dim DiasProyectar As Double
            Dim limiteInferior As Double
            Dim cuotaFijaTabla As Double
            Dim excedente As Double
            Dim isptProyectado As Double
            Dim subsidio As Double
            Dim isptM As Double
            Dim creditoM As Double
            Dim isptNetoAcumulado As Double
            Dim mesesVigentes As Integer
            Dim secuenciaPeriodo As Integer
            Dim diasMesPAGO As Integer
            Dim totalSecuenciasMes As Integer
            Dim baseGravableMes As Double
            Dim baseGravableMesAnterior As Double
            Dim diasLaboradosMes As Integer
            Dim diasLaboradosMesAnterior As Integer

            Dim diasLaboradosACUM As Integer


            Dim factorEmpleo As Double

            ' Counts the periods left in the month, including the current one. For example,
            ' SecuenciasMes 2 and SecuenciaActual 1 give 2. The value is raised to at least 1
            ' below.
            mesesVigentes = p.SecuenciasMes - p.SecuenciaActual + 1

            ' The current period's days, the days from earlier periods of the month held in
            ' AcumuladoMensual, and their sum are kept separately. The earlier days decide whether
            ' the first-period proration applies.
            diasLaboradosMes = c("DVIG").Total + c("SEPD").Total + c("DVAC").Total
            diasLaboradosACUM = diasLaboradosMes + cANUALES("DVIG").AcumuladoMensual + cANUALES("SEPD").AcumuladoMensual + cANUALES("DVAC").AcumuladoMensual
            diasLaboradosMesAnterior = cANUALES("DVIG").AcumuladoMensual + cANUALES("SEPD").AcumuladoMensual + cANUALES("DVAC").AcumuladoMensual


            If (mesesVigentes <= 0) Then mesesVigentes = 1
            ' Any category other than "SEMANAL" is treated as 15 days per period.
            diasMesPAGO = IIf(p.Categoria = "SEMANAL", 7, 15)
            ' Days still to be paid at the daily wage this month, and zero at month end. For
            ' example, with two periods left in a quincenal month, counting the current one, this
            ' is 1 × 15 = 15 days.
            secuenciaPeriodo = IIf(p.IsMesFin, 0, (mesesVigentes - 1) * diasMesPAGO)
            ' The month length used for proration, for example 2 × 15 = 30 or 4 × 7 = 28.
            totalSecuenciasMes = p.SecuenciasMes * diasMesPAGO
            'BASE GRABABLE POR SECUENCIA DE PERIODO (QUINCENA)
            baseGravableMes = c("PGR1").Total + cANUALES("PGR1").AcumuladoMensual + t.SueldoDiario * secuenciaPeriodo
            ' The same sum without the projected days. It is the base for the tax that the current
            ' figures already carry.
            baseGravableMesAnterior = c("PGR1").Total + cANUALES("PGR1").AcumuladoMensual
            mensualSM = False
            If c("PGR1").Total > 0 Then
                Dim Tabla113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(baseGravableMes)
                Dim Tabla114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(baseGravableMes)
                Dim Tabla115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(baseGravableMes)
                limiteInferior = Tabla113.LimiteInferior
                cuotaFija = Tabla113.CuotaFija
                Dim factorExcedente = Tabla113.Excedente / 100
                isptProyectado = (baseGravableMes - limiteInferior) * factorExcedente + cuotaFija
                creditoM = Tabla115.CuotaFija
                isptM = isptProyectado - creditoM
                isptNetoAcumulado = cANUALES("IMP1").AcumuladoMensual - cANUALES("CRED").AcumuladoMensual

                ' mensualSM records whether the monthly tax exceeds the monthly credit. It is read
                ' only at month end when the net is negative.
                If (isptM > 0) Then
                    mensualSM = True
                End If
                ' For example, if the tax on 5500 is 450 and on 2500 is 150, IMP1 is 300. The
                ' credit is likewise the difference of the two table credits.
                If Not p.IsMesFin Then
                    Tabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(baseGravableMesAnterior)
                    Tabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(baseGravableMesAnterior)
                    Tabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(baseGravableMesAnterior)
                    limiteInferior = Tabla113.LimiteInferior
                    cuotaFija = Tabla113.CuotaFija
                    factorExcedente = Tabla113.Excedente / 100
                    Dim isptMAcumulado = (baseGravableMesAnterior - limiteInferior) * factorExcedente + cuotaFija
                    Dim creditoMAcumulado = Tabla115.CuotaFija
                    isptM = isptProyectado - isptMAcumulado
                    creditoM = creditoM - creditoMAcumulado

                Else
                    isptM = isptProyectado - cANUALES.Item("IMP1").AcumuladoMensual
                    creditoM = creditoM - cANUALES.Item("CRED").AcumuladoMensual
                End If
                c("IMP1").Total = isptM
                c("CRED").Total = creditoM
                c("SUBS").Total = 0

                ' IMP1 needs Capturado before its caps apply, but the CRED caps below apply
                ' whenever one is nonzero.
                If c("IMP1").Capturado Then
                    If c("IMP1").Cap1 <> 0 Then
                        c("IMP1").Total = c("IMP1").Cap1
                    ElseIf c("IMP1").Cap2 <> 0 Then
                        c("IMP1").Total = c("IMP1").Cap2
                    ElseIf c("IMP1").Cap3 <> 0 Then
                        c("IMP1").Total = c("IMP1").Cap3
                    End If
                End If

                If c("CRED").Cap1 <> 0 Then
                    c("CRED").Total = c("CRED").Cap1
                ElseIf c("CRED").Cap2 <> 0 Then
                    c("CRED").Total = c("CRED").Cap2
                ElseIf c("CRED").Cap3 <> 0 Then
                    c("CRED").Total = c("CRED").Cap3
                End If

            Else
                c("IMP1").Total = 0
                c("CRED").Total = 0
                c("SUBS").Total = 0
            End If

            ' With no earlier days in the month, IMP1 and CRED are prorated to this period's days,
            ' including any captured value. For example, 300 / 30 × 15 = 150.
            If (diasLaboradosMesAnterior = 0) Then
                c("IMP1").Total = c("IMP1").Total / totalSecuenciasMes * diasLaboradosMes
                c("CRED").Total = c("CRED").Total / totalSecuenciasMes * diasLaboradosMes
            End If
            baseGravableAcumulado = c("IMP1").Total - c("CRED").Total
            ' At month end, a type other than "6" subtracts the accumulated 51A unless both 51 and
            ' 51A already hold accumulated amounts. Type "6" is instead prorated by days.
            If baseGravableAcumulado > 0 Then
                If p.IsMesFin Then
                    Dim tipoNomina As Integer = p.TipoNomina
                    If tipoNomina.ToString.Trim <> "6" Then
                        If cANUALES("51").AcumuladoMensual <> 0 And cANUALES("51A").AcumuladoMensual <> 0 Then
                            baseGravableAcumulado = baseGravableAcumulado
                        Else
                            baseGravableAcumulado -= cANUALES("51A").AcumuladoMensual
                        End If
                    Else
                        baseGravableAcumulado = baseGravableAcumulado / totalSecuenciasMes * diasLaboradosMes
                    End If
                End If
                c("51").Total = baseGravableAcumulado
                c("51A").Total = 0
            ElseIf baseGravableAcumulado < 0 Then
                ' A negative net at month end is left unchanged for a type other than "6" when
                ' mensualSM is set. Otherwise it is reduced by the accumulated 51 under the same
                ' two-accumulator rule. For type "6" it is prorated, and when mensualSM is not set
                ' the accumulated 51 is subtracted first.
                If p.IsMesFin Then
                    If mensualSM Then
                        Dim tipoNomina As Integer = p.TipoNomina
                        If tipoNomina.ToString.Trim <> "6" Then
                            baseGravableAcumulado = baseGravableAcumulado
                        Else
                            baseGravableAcumulado = baseGravableAcumulado / totalSecuenciasMes * diasLaboradosMes
                        End If
                    Else
                        Dim tipoNomina As Integer = p.TipoNomina
                        If tipoNomina.ToString.Trim <> "6" Then
                            If cANUALES("51").AcumuladoMensual <> 0 And cANUALES("51A").AcumuladoMensual <> 0 Then
                                baseGravableAcumulado = baseGravableAcumulado
                            Else
                                baseGravableAcumulado -= cANUALES("51").AcumuladoMensual
                            End If
                        Else
                            baseGravableAcumulado -= cANUALES("51").AcumuladoMensual
                            baseGravableAcumulado = baseGravableAcumulado / totalSecuenciasMes * diasLaboradosMes
                        End If
                    End If

                End If
                c("51").Total = 0
                c("51A").Total = baseGravableAcumulado
            End If
            ' A captured 51 or 51A clears the other one. Because 51A is checked second, it wins
            ' when both are captured.
            If c("51").Capturado Then
                If c("51").Cap1 <> 0 Then
                    c("51").Total = c("51").Cap1
                ElseIf c("51").Cap2 <> 0 Then
                    c("51").Total = c("51").Cap2
                ElseIf c("51").Cap3 <> 0 Then
                    c("51").Total = c("51").Cap3
                End If
                c("51A").Total = 0
            End If
            If c("51A").Capturado Then
                If c("51A").Cap1 <> 0 Then
                    c("51A").Total = c("51A").Cap1
                ElseIf c("51A").Cap2 <> 0 Then
                    c("51A").Total = c("51A").Cap2
                ElseIf c("51A").Cap3 <> 0 Then
                    c("51A").Total = c("51A").Cap3
                End If
                c("51").Total = 0
            End If
            ' These overrides run after 51 and 51A have already been derived, so a captured IMP1
            ' or CRED changes only the stored concept, not this period's withholding. The first
            ' nonzero cap is used, and zero when all caps are zero.
            If c("IMP1").Capturado Then
                c("IMP1").Total = IIf(c("IMP1").Cap1 <> 0, c("IMP1").Cap1, IIf(c("IMP1").Cap2 <> 0, c("IMP1").Cap2, c("IMP1").Cap3))
            End If
            If c("CRED").Capturado Then
                c("CRED").Total = IIf(c("CRED").Cap1 <> 0, c("CRED").Cap1, IIf(c("CRED").Cap2 <> 0, c("CRED").Cap2, c("CRED").Cap3))
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProporcionInversa (" + t.Clave.Trim + "): " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Projects PGR1 to a monthly base using DNOM plus DPEND days, applies the table tax, and
    ''' derives SUBS and SUBN from Tabla114 and the credit from Tabla115. All three are prorated
    ''' back to the days worked before the net is split into 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim baseGravable As Double
        Dim c As CLS_COLLECTION_CONCEPTOS
        Dim cuotaFija As Double
        Dim tasaSubsidio As Double
        Dim factorExcedente As Double
        Dim subsistenciaPagar As Double
        Dim diasLaborados As Double
        Dim diasPeriodoProyectado As Double
        Dim t As CLS_TRABAJADORc
        Try
            t = mTRABAJADOR
            c = mCONCEPTOS
            Dim p = mPERIODO

            Dim DiasProyectar As Double
            Dim limiteInferiorBASE As Double
            Dim limiteInferior As Double
            Dim cuotaFijaTabla As Double
            Dim excedente As Double
            Dim isptProyectado As Double


            Dim dtDIASMESES As DataTable


            DiasProyectar = gPARAMS02.DiasProyecta
            DiasProyectar = 30.4166

            'Los calculos los realiza proporcionalmente a los dias del PERIODO (Quincenal|Semanal).
            diasLaborados = c("DNOM").Total + c("DPEND").Total

            ' The PGR1 override comes before projection, so a captured amount is still scaled by
            ' days. For example, Cap1 3000 over 15 days gives 3000 / 15 × 30.4166 ≈ 6083.32.
            If c("PGR1").Cap1 <> 0 Then
                c("PGR1").Total = c("PGR1").Cap1
            ElseIf c("PGR1").Cap2 <> 0 Then
                c("PGR1").Total = c("PGR1").Cap2
            ElseIf c("PGR1").Cap3 <> 0 Then
                c("PGR1").Total = c("PGR1").Cap3
            End If
            baseGravable = IIf(diasLaborados > 0, c("PGR1").Total / diasLaborados * DiasProyectar, 0)

            Dim Tabla113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(baseGravable)
            Dim Tabla114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(baseGravable)
            Dim Tabla115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(baseGravable)
            limiteInferior = Tabla113.LimiteInferior
            cuotaFija = Tabla113.CuotaFija
            factorExcedente = Tabla113.Excedente / 100
            Dim isptPagar = (baseGravable - limiteInferior) * factorExcedente + cuotaFija
            c("IMP1").Total = isptPagar / DiasProyectar * diasLaborados
            If c("IMP1").Capturado Then
                If c("IMP1").Cap1 <> 0 Then
                    c("IMP1").Total = c("IMP1").Cap1
                ElseIf c("IMP1").Cap2 <> 0 Then
                    c("IMP1").Total = c("IMP1").Cap2
                ElseIf c("IMP1").Cap3 <> 0 Then
                    c("IMP1").Total = c("IMP1").Cap3
                End If
            End If

            limiteInferior = Tabla114.LimiteInferior
            cuotaFija = Tabla114.CuotaFija
            tasaSubsidio = Tabla114.Excedente / 100
            ' The subsidy applies the Tabla113 percentage and the Tabla114 percentage to the
            ' excess over the Tabla114 limit, adds the Tabla114 fee, and multiplies the result by
            ' FactorSubcidio.
            subsistenciaPagar = (((baseGravable - limiteInferior) * factorExcedente * tasaSubsidio + cuotaFija) * gPARAMS02.FactorSubcidio)

            c("SUBS").Total = (subsistenciaPagar / DiasProyectar) * diasLaborados
            ' SUBN receives the part the factor removed. For example, with factor 0.8 a raw amount
            ' of 100 puts 80 into SUBS and 20 into SUBN, each then prorated by days.
            c("SUBN").Total = ((baseGravable - limiteInferior) * factorExcedente * tasaSubsidio + cuotaFija - subsistenciaPagar) / DiasProyectar * diasLaborados
            cuotaFija = Tabla115.CuotaFija
            Dim creditoAlEmpleo = cuotaFija
            c("CRED").Total = (creditoAlEmpleo / DiasProyectar) * diasLaborados
            If c("CRED").Cap1 <> 0 Then
                c("CRED").Total = c("CRED").Cap1
            ElseIf c("CRED").Cap2 <> 0 Then
                c("CRED").Total = c("CRED").Cap2
            ElseIf c("CRED").Cap3 <> 0 Then
                c("CRED").Total = c("CRED").Cap3
            End If

            ' Unlike the other two methods, this net also subtracts SUBS. A net of exactly zero
            ' goes to the else branch, which writes 0 into 51A.
            Dim baseGravableAcumulado As Double = c("IMP1").Total - (c("SUBS").Total + c("CRED").Total)
            If baseGravableAcumulado > 0 Then
                c("51").Total = baseGravableAcumulado
                c("51A").Total = 0
            Else
                c("51").Total = 0
                c("51A").Total = baseGravableAcumulado
            End If
            If c("51").Capturado Then
                If c("51").Cap1 <> 0 Then
                    c("51").Total = c("51").Cap1
                ElseIf c("51").Cap2 <> 0 Then
                    c("51").Total = c("51").Cap2
                ElseIf c("51").Cap3 <> 0 Then
                    c("51").Total = c("51").Cap3
                End If
            End If
            ' The 51A caps apply without checking Capturado, and neither override here clears the
            ' other concept.
            If c("51A").Cap1 <> 0 Then
                c("51A").Total = c("51A").Cap1
            ElseIf c("51A").Cap2 <> 0 Then
                c("51A").Total = c("51A").Cap2
            ElseIf c("51A").Cap3 <> 0 Then
                c("51A").Total = c("51A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" + t.Clave.Trim + "): " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 51B as the sum of two marginal-rate amounts, one for concept 30 and one for concept 21.
    ''' Each amount compares the tax on a month's wage with the tax after adding a monthly share of
    ''' the concept. The extra tax per unit of that share is then applied to the whole amount. In a
    ''' special period that is not IsEspecial2, it also zeroes 51, 51A, IMP1 and CRED.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim IMPUESTOS_SIN_PMD As New CLS_IMPUESTOS
        Dim IMPUESTOS_CON_PMD As New CLS_IMPUESTOS
        Dim IMPUESTOS_CON_PMD_21 As New CLS_IMPUESTOS
        Try
            Dim c = mCONCEPTOS
            ' Here t is a day count from the parameters, not the worker.
            Dim t As Double = gPARAMS02.DiasProyecta
            Dim ingresoPeriodoACTUAL As Double = mTRABAJADOR.SueldoDiario * t

            IMPUESTOS_SIN_PMD.CalculoReglamento113_(ingresoPeriodoACTUAL)

            Dim impuestoTERMINO As Double
            Dim impuestoDIASCC As Double

            Dim diasCC As Double
            Dim ingresoTERMINO As Double

            Dim ingresoDIASCC As Double
            Dim impuestoUnitario As Double

            Dim PMD_Termino As Double
            Dim PMD_DiasCC As Double
            ' For concept 30, a captured 51B supplies Cap1 directly. A captured 51D supplies Cap1
            ' only when its Cap3 is 1, and otherwise this part stays 0.
            If c.Item("30").Reglamento = 86 Then
                If c.Item("51B").Capturado Then
                    PMD_Termino = c.Item("51B").Cap1
                ElseIf c.Item("51D").Capturado Then
                    If c.Item("51D").Cap3 = 1 Then
                        PMD_Termino = c.Item("51D").Cap1
                    End If
                Else
                    ' For example, with an amount of 36500 and t = 30 the monthly share is 3000.
                    ' If the tax rises from 600 to 900, the unit rate is 0.1, and PMD_Termino is
                    ' 36500 × 0.1 = 3650.
                    diasCC = c.Item("30").Total - c.Item("EX30").Total
                    Dim DiasCC_L1 As Double = (diasCC / 365 * t)
                    ingresoDIASCC = ingresoPeriodoACTUAL + DiasCC_L1
                    IMPUESTOS_CON_PMD.CalculoReglamento113_(ingresoDIASCC)
                    impuestoDIASCC = IMPUESTOS_CON_PMD.ISPT - IMPUESTOS_SIN_PMD.ISPT
                    If DiasCC_L1 <> 0 Then
                        impuestoUnitario = impuestoDIASCC / DiasCC_L1
                        PMD_Termino = diasCC * impuestoUnitario
                    Else
                        PMD_Termino = 0
                    End If

                End If
            Else
                PMD_Termino = 0
            End If


            If c.Item("21").Reglamento = 86 Then
                ingresoTERMINO = c.Item("21").Total - c.Item("EX21").Total
                ' This part uses 30.4 days for the monthly share rather than t.
                Dim Ingreso_L1 As Double = (ingresoTERMINO / 365 * 30.4)
                ingresoDIASCC = ingresoPeriodoACTUAL + Ingreso_L1

                IMPUESTOS_CON_PMD_21.CalculoReglamento113_(ingresoDIASCC)
                impuestoDIASCC = IMPUESTOS_CON_PMD_21.ISPT - IMPUESTOS_SIN_PMD.ISPT
                If Ingreso_L1 <> 0 Then
                    impuestoUnitario = impuestoDIASCC / Ingreso_L1
                    PMD_DiasCC = ingresoTERMINO * impuestoUnitario
                Else
                    PMD_DiasCC = 0
                End If
            Else
                PMD_DiasCC = 0
            End If

            ' 51B is overwritten on every call. A captured 51B reaches the total only through the
            ' concept 30 path above.
            c.Item("51B").Total = PMD_Termino + PMD_DiasCC


            ' Zeroing these concepts affects the result only when this method runs after the
            ' methods that fill them.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                c.Item("51A").Total = 0
                c.Item("51").Total = 0
                c.Item("IMP1").Total = 0
                c.Item("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_ZENRANOR.d__REGLAMENTO_86_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills 51C. A captured value uses the first nonzero cap, or 0 when all caps are zero.
    ''' Otherwise the effective tax rate on a full month's wage is applied to PGR3. For example, a
    ''' daily wage of 200 in a 31-day month gives 6200. Tax of 500 gives a rate of about 0.0806, so
    ''' PGR3 of 10000 yields about 806.45.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim IMPUESTOS As New CLS_IMPUESTOS
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("51C")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                Dim diasMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim ingresoMes As Double = mTRABAJADOR.SueldoDiario * diasMes

                IMPUESTOS.CalculoReglamento113_(ingresoMes)
                ' A zero daily wage makes this 0 / 0, which is NaN for Double and carries into the
                ' total rather than raising.
                Dim tasaEfectiva As Double = IMPUESTOS.ISPT / ingresoMes

                Dim ingresoPeriodo As Double = mCONCEPTOS.Item("PGR3").Total
                Dim ImpuestoPeriodo = ingresoPeriodo * tasaEfectiva
                mCONCEPTO.Total = ImpuestoPeriodo

            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Acts only when 51D is captured: Cap3 of 0 copies Cap1, and any other Cap3 sets the small
    ''' placeholder below. That Cap3 is also read when 51B is computed for concept 30.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO_51D As CLS_CONCEPTO = mCONCEPTOS.Item("51D")
            If mCONCEPTO_51D.Capturado Then
                If mCONCEPTO_51D.Cap3 = 0 Then
                    mCONCEPTO_51D.Total = mCONCEPTO_51D.Cap1
                Else
                    'Inicio la variable de impuesto
                    mCONCEPTO_51D.Total = 0.01
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the first nonzero cap into 51B, and leaves Total unchanged when all caps are zero.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS
            If c.Item("51B").Cap1 <> 0 Then
                c.Item("51B").Total = c.Item("51B").Cap1
            ElseIf c.Item("51B").Cap2 <> 0 Then
                c.Item("51B").Total = c.Item("51B").Cap2
            ElseIf c.Item("51B").Cap3 <> 0 Then
                c.Item("51B").Total = c.Item("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 51C uses Cap1 or 0. Otherwise each balance record for 51C adds its discount, or
    ''' only the remaining balance when the discount would exhaust it, and stores the remainder.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    For Each mSALDO As CLS_SALDOS In mSALDOS
                        If mSALDO.ClaveConcepto = "51C" Then
                            ' For example, Saldo 1000 with Descuento 300 adds 300 and leaves 700.
                            ' Saldo 200 with Descuento 300 adds 200 and leaves 0, and an exact
                            ' match also adds the full balance.
                            Dim importeTrabajadorPeriodo As Double = mSALDO.Saldo - mSALDO.Descuento
                            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("51C")
                            ' Total accumulates across matching records and starts from its
                            ' current value, while Saldo keeps only the last record's remainder.
                            mCONCEPTO.Total += IIf(importeTrabajadorPeriodo > 0, mSALDO.Descuento, mSALDO.Saldo)
                            mCONCEPTOS.Item("51C").Saldo = IIf(importeTrabajadorPeriodo > 0, importeTrabajadorPeriodo, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the first nonzero cap into 51E, and leaves Total unchanged when all caps are zero.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " + ex.Message)
        End Try
    End Function
#End Region
#End Region
End Class
