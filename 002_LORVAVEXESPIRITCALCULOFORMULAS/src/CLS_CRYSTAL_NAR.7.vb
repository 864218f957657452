' Computes payroll withholding concepts for one worker and period. It reads and writes concept
' entries, keyed by text code, in the collections passed in. Most methods read Total, the captured
' values Cap1 to Cap3 and the Capturado flag. A captured value overrides the computed result; in
' most methods the first nonzero of Cap1, Cap2 and Cap3 wins. IMP1 and CRED are computed first and
' then netted into 51 (amount to withhold) or 51A (negative net). The inputs, such as PGR1, PGR3,
' DVIG, DNOM or 30, must already hold this period's totals before these methods run. Each method
' catches its own exceptions and shows a message box instead of rethrowing, so totals written
' before the failure stay as they were.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_NAR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Projects the month's taxable pay and computes IMP1 and CRED with the Art. 113 and 115
    ''' tables. At month end it charges the month's full tax or credit minus what was already
    ''' accumulated that month. Before month end it spreads the remainder over the days still to
    ''' pay, in proportion to this period's gravado amount. The net then goes into 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc, _
                                              mPERIODO As CLS_PERIODO, _
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              mANUALES As CLS_COLLECTION_CONCEPTOS)
        'IMPUESTOS
        'CALCULO DEL ISR & SUBSIDIO POR PROYECCION
        Dim OConcepto As CLS_COLLECTION_CONCEPTOS
        Dim dImporteGravado As Double
        Dim Oanual As CLS_COLLECTION_CONCEPTOS
        Dim nSecRestantes As Double, nDias As Double
        Dim nSecMes As Integer
        Dim nV21 As Double, nV51 As Double
        Dim nLimiteInferior As Double, nCuotaFija As Double, nPorcExcedente As Double
        Dim oImp113 As CLS_TABLAS_IMPUESTOS
        Dim oImp114 As CLS_TABLAS_IMPUESTOS
        Dim oImp115 As CLS_TABLAS_IMPUESTOS
        Dim nV51A As Double, nSumGravable As Integer
        Dim oPeriodo As CLS_PERIODO
        Dim nDiasRestantes As Double
        Dim nCredito As Double
        Dim oTrabajador As CLS_TRABAJADORc

        Try
            oTrabajador = mTRABAJADOR
            OConcepto = mCONCEPTOS
            oPeriodo = mPERIODO
            Oanual = mANUALES

            ' Counts the pay sequences left in the month, including the current one. For example,
            ' with 4 sequences and the current one being the 2nd, 4 - 2 + 1 = 3. The clamp to 1
            ' keeps nDias above zero, because nDias is later used as a divisor.
            nDiasRestantes = oPeriodo.SecuenciasMes - oPeriodo.SecuenciaActual + 1
            If nDiasRestantes <= 0 Then nDiasRestantes = 1

            ' Days per sequence: 7 for SEMANAL, and 15 for every other category, including
            ' QUINCENAL.
            nSecMes = IIf(oPeriodo.Categoria = "SEMANAL", 7, 15)
            ' With 3 weekly sequences left, nSecRestantes = 21 - 7 = 14 days after this one, and
            ' nDias = 21 days including this one. At month end both are 0, and neither is used as
            ' a divisor on that path.
            nSecRestantes = IIf(oPeriodo.IsMesFin, 0, nDiasRestantes * nSecMes)
            If nSecRestantes > 0 Then nSecRestantes = nSecRestantes - nSecMes
            nDias = IIf(oPeriodo.IsMesFin, 0, nDiasRestantes * nSecMes)

            ' nSecMes is reused here as the total days of the month, for example 4 * 7 = 28. This
            ' is the divisor at the month-end rescale of 51A.
            nSecMes = oPeriodo.SecuenciasMes * nSecMes
            'IMPORTE GRAVADO
            dImporteGravado = OConcepto("DVIG").Total + OConcepto("SEPD").Total + OConcepto("DVAC").Total
            ' nSumGravable is an Integer, so this sum is rounded to a whole number. The zero
            ' checks below use it together with dImporteGravado.
            nSumGravable = dImporteGravado + Oanual("DVIG").AcumuladoMensual + Oanual("SEPD").AcumuladoMensual + Oanual("DVAC").AcumuladoMensual
            ' A captured PGR1 becomes the projected monthly base as is. Otherwise the base is this
            ' period's PGR1 plus the month's accumulated PGR1 plus daily salary for the days after
            ' this one. For example, 200 + 800 + 100 * 14 = 2400.
            If OConcepto("PGR1").Capturado = True Then
                OConcepto("PGR1").Total = OConcepto("PGR1").Cap1
                nV21 = OConcepto("PGR1").Total
            Else
                nV21 = OConcepto("PGR1").Total + Oanual("PGR1").AcumuladoMensual + oTrabajador.SueldoDiario * nSecRestantes
            End If

            ' With no positive PGR1 this period, the table lookups are skipped and IMP1 and CRED
            ' are zeroed.
            If OConcepto("PGR1").Total > 0 Then
                'IMPUESTOS (51 ) 
                oImp113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(nV21)
                oImp114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(nV21)
                oImp115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(nV21)

                If OConcepto("IMP1").Capturado = True Then
                    OConcepto("IMP1").Total = OConcepto("IMP1").Cap1
                Else
                    ' For example, with a base of 2400, a lower limit of 2000, 10% and a fixed fee
                    ' of 50, nV51 = 400 * 0.10 + 50 = 90.
                    nLimiteInferior = oImp113.LimiteInferior
                    nCuotaFija = oImp113.CuotaFija
                    nPorcExcedente = oImp113.Excedente / 100
                    nV51 = (nV21 - nLimiteInferior) * nPorcExcedente + nCuotaFija
                    ' Categories other than SEMANAL and QUINCENAL match neither block, so IMP1
                    ' keeps the Total it already had.
                    If oPeriodo.Categoria = "SEMANAL" Then
                        If oPeriodo.IsMesFin = True Then
                            If nSumGravable + dImporteGravado = 0 Then
                                OConcepto("IMP1").Total = 0
                            Else
                                OConcepto("IMP1").Total = nV51 - Oanual("IMP1").AcumuladoMensual
                            End If
                        Else
                            If nSumGravable + dImporteGravado = 0 Then
                                OConcepto("IMP1").Total = 0
                            Else
                                ' For example, if 30 was already withheld this month, nDias = 21
                                ' and the gravado is 7, then IMP1 = (90 - 30) / 21 * 7 = 20.
                                OConcepto("IMP1").Total = (nV51 - Oanual("IMP1").AcumuladoMensual) / nDias * dImporteGravado
                            End If
                        End If
                    End If
                    If oPeriodo.Categoria = "QUINCENAL" Then
                        If oPeriodo.IsMesFin = True Then
                            If nSumGravable + dImporteGravado = 0 Then
                                OConcepto("IMP1").Total = 0
                            Else
                                OConcepto("IMP1").Total = nV51 - Oanual("IMP1").AcumuladoMensual
                            End If
                        Else
                            If nSumGravable + dImporteGravado = 0 Then
                                OConcepto("IMP1").Total = 0
                            Else
                                ' On the quincenal path before month end, the month's full tax
                                ' nV51 is prorated without subtracting the accumulated IMP1.
                                OConcepto("IMP1").Total = nV51 / nDias * dImporteGravado
                            End If
                        End If
                    End If
                End If

                'creditos de subsidio de empleo
                If OConcepto("CRED").Capturado = True Then
                    OConcepto("CRED").Total = OConcepto("CRED").Cap1
                Else
                    ' The employment credit is the fixed fee from the Art. 115 row matched by the
                    ' projected base.
                    nCredito = oImp115.CuotaFija

                    If nCredito > 0 Then
                        If oPeriodo.Categoria = "SEMANAL" Then
                            If oPeriodo.IsMesFin = True Then
                                If nSumGravable + dImporteGravado = 0 Then
                                    OConcepto("CRED").Total = 0
                                Else
                                    OConcepto("CRED").Total = nCredito - Oanual("CRED").AcumuladoMensual
                                End If
                            Else
                                If nSumGravable + dImporteGravado = 0 Then
                                    OConcepto("CRED").Total = 0
                                Else
                                    OConcepto("CRED").Total = (nCredito - Oanual("CRED").AcumuladoMensual) / nDias * dImporteGravado
                                End If
                            End If
                        End If
                        If oPeriodo.Categoria = "QUINCENAL" Then
                            If oPeriodo.IsMesFin = True Then
                                If nSumGravable + dImporteGravado = 0 Then
                                    OConcepto("CRED").Total = 0
                                Else
                                    OConcepto("CRED").Total = nCredito - Oanual("CRED").AcumuladoMensual
                                End If
                            Else
                                If nSumGravable + dImporteGravado = 0 Then
                                    OConcepto("CRED").Total = 0
                                Else
                                    OConcepto("CRED").Total = nCredito / nDias * dImporteGravado
                                End If
                            End If
                        End If

                    Else
                        ' If the projected base earns no credit, CRED is reset. Any credit already
                        ' accumulated this month is reversed as a negative amount.
                        OConcepto("CRED").Total = 0
                        If Oanual("CRED").AcumuladoMensual > 0 Then
                            OConcepto("CRED").Total = Oanual("CRED").AcumuladoMensual * -1
                        End If
                    End If
                End If
            Else
                OConcepto("IMP1").Total = 0
                OConcepto("CRED").Total = 0
            End If

            ' A positive net goes to 51 and a negative net to 51A. An exact zero writes neither,
            ' so both keep their previous Totals.
            nV51A = (OConcepto("IMP1").Total - (OConcepto("CRED").Total))

            If nV51A > 0 Then
                OConcepto("51").Total = nV51A
                OConcepto("51A").Total = 0
            ElseIf nV51A < 0 Then
                OConcepto("51").Total = 0
                OConcepto("51A").Total = nV51A
            End If
            ' Before month end a negative net is not paid out: 51 and 51A are cleared and CRED is
            ' set equal to IMP1, which makes the net zero.
            If oPeriodo.IsMesFin = False And OConcepto("51A").Total <> 0 Then
                OConcepto("51").Total = 0
                OConcepto("51A").Total = 0
                OConcepto("CRED").Total = OConcepto("IMP1").Total
            End If

            ' At month end a negative 51A is rescaled by the month's days and the gravado amounts.
            ' For example, -60 / 28 * 21 = -45. DVAC is not part of this sum.
            If oPeriodo.IsMesFin And OConcepto("51A").Total < 0 Then
                OConcepto("51A").Total = OConcepto("51A").Total / nSecMes * (Oanual("DVIG").AcumuladoMensual + Oanual("SEPD").AcumuladoMensual + dImporteGravado)
            End If
            ' A captured 51 takes its first nonzero Cap and clears 51A. If all three are zero, the
            ' computed 51 stays.
            If OConcepto("51").Capturado = True Then
                If OConcepto("51").Cap1 <> 0 Then
                    OConcepto("51").Total = OConcepto("51").Cap1
                ElseIf OConcepto("51").Cap2 <> 0 Then
                    OConcepto("51").Total = OConcepto("51").Cap2
                ElseIf OConcepto("51").Cap3 <> 0 Then
                    OConcepto("51").Total = OConcepto("51").Cap3
                End If
                OConcepto("51A").Total = 0
            End If
            ' Runs after the 51 override. If both concepts are captured, 51A wins and 51 is
            ' zeroed.
            If OConcepto("51A").Capturado = True Then
                If OConcepto("51A").Cap1 <> 0 Then
                    OConcepto("51A").Total = OConcepto("51A").Cap1
                ElseIf OConcepto("51A").Cap2 <> 0 Then
                    OConcepto("51A").Total = OConcepto("51A").Cap2
                ElseIf OConcepto("51A").Cap3 <> 0 Then
                    OConcepto("51A").Total = OConcepto("51A").Cap3
                End If
                OConcepto("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & oTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    'Calculo del ISPT (efectivo + Ajuste)
    Public Overridable Function d_51_ISPT_SA_(mTRABAJADOR As CLS_TRABAJADORc, _
                                  mPERIODO As CLS_PERIODO, _
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Converts the period's PGR1 to a monthly equivalent and computes monthly tax (IMP1),
        ' subsidy (SUBS and SUBN) and credit (CRED) on it. Each result is scaled back to the
        ' period's days. The method then nets them into 51 or 51A.
        Dim oConcepto As CLS_COLLECTION_CONCEPTOS
        Dim nDiasProyectados As Double, nSdoProyect As Double
        Dim nLimiteInferior As Double, nPorcExcedente As Double, nCuotaFija As Double
        Dim nLimiteInferior114 As Double, nPorcExcedente114 As Double, nCuotaFija114 As Double
        Dim oImp113 As CLS_TABLAS_IMPUESTOS
        Dim oImp114 As CLS_TABLAS_IMPUESTOS
        Dim oImp115 As CLS_TABLAS_IMPUESTOS
        Dim nIsptNeto As Double
        Dim nCredito As Double
        Dim nSumGravable As Double
        Dim oPeriodo As CLS_PERIODO
        Dim nISPTAdd As Double, nSubsidioAdd As Double
        Dim oTrabajador As CLS_TRABAJADORc

        Try
            oTrabajador = mTRABAJADOR
            oConcepto = mCONCEPTOS
            oPeriodo = mPERIODO

            nDiasProyectados = gPARAMS02.DiasProyecta
            ' The parameter value read on the line above is replaced by the fixed 30.4166, so the
            ' projection always uses this month length.
            nDiasProyectados = 30.4166
            ' Days paid in the period. If they add to zero, the Double divisions below yield
            ' Infinity or NaN rather than an exception.
            nSumGravable = oConcepto("DNOM").Total + oConcepto("DPEND").Total

            ' For example, a PGR1 of 1500 over 15 days gives 1500 / 15 * 30.4166 = 3041.66 as the
            ' projected monthly base.
            nSdoProyect = oConcepto("PGR1").Total / nSumGravable * nDiasProyectados
            ' Any nonzero captured value replaces PGR1 and the projection, whether or not
            ' Capturado is set.
            If oConcepto("PGR1").Cap1 <> 0 Then
                oConcepto("PGR1").Total = oConcepto("PGR1").Cap1
                nSdoProyect = oConcepto("PGR1").Total / nSumGravable * nDiasProyectados
            ElseIf oConcepto("PGR1").Cap2 <> 0 Then
                oConcepto("PGR1").Total = oConcepto("PGR1").Cap2
                nSdoProyect = oConcepto("PGR1").Total / nSumGravable * nDiasProyectados
            ElseIf oConcepto("PGR1").Cap3 <> 0 Then
                oConcepto("PGR1").Total = oConcepto("PGR1").Cap3
                nSdoProyect = oConcepto("PGR1").Total / nSumGravable * nDiasProyectados
            End If

            'IMPUESTOS (Art. 113 LISR )

            oImp113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(nSdoProyect)
            oImp114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(nSdoProyect)
            oImp115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(nSdoProyect)

            nLimiteInferior = oImp113.LimiteInferior
            nCuotaFija = oImp113.CuotaFija
            nPorcExcedente = oImp113.Excedente / 100
            nISPTAdd = (nSdoProyect - nLimiteInferior) * nPorcExcedente + nCuotaFija
            ' Scales the monthly tax back to the period. For example, a monthly tax of 300 over 15
            ' days gives 300 / 30.4166 * 15 ≈ 147.95.
            oConcepto("IMP1").Total = nISPTAdd / nDiasProyectados * nSumGravable
            If oConcepto("IMP1").Capturado = True Then
                If oConcepto("IMP1").Cap1 <> 0 Then
                    oConcepto("IMP1").Total = oConcepto("IMP1").Cap1
                ElseIf oConcepto("IMP1").Cap2 <> 0 Then
                    oConcepto("IMP1").Total = oConcepto("IMP1").Cap2
                ElseIf oConcepto("IMP1").Cap3 <> 0 Then
                    oConcepto("IMP1").Total = oConcepto("IMP1").Cap3
                End If
            End If

            'creditos de subsidio de empleo
            nLimiteInferior114 = oImp114.LimiteInferior
            nCuotaFija114 = oImp114.CuotaFija
            nPorcExcedente114 = oImp114.Excedente / 100

            ' The subsidy combines the Art. 113 rate, the Art. 114 rate and the fixed fee. It is
            ' then multiplied by gPARAMS02.FactorSubcidio. SUBN receives the part left out by that
            ' factor, so SUBS + SUBN equals the unfactored amount, scaled to the period.
            nSubsidioAdd = ((nSdoProyect - nLimiteInferior114) * nPorcExcedente * nPorcExcedente114 + nCuotaFija114) * gPARAMS02.FactorSubcidio

            oConcepto("SUBS").Total = (nSubsidioAdd) / nDiasProyectados * nSumGravable
            oConcepto("SUBN").Total = ((nSdoProyect - nLimiteInferior114) * nPorcExcedente * nPorcExcedente114 + nCuotaFija114 - nSubsidioAdd) / nDiasProyectados * nSumGravable
            nCredito = oImp115.CuotaFija
            oConcepto("CRED").Total = nCredito / nDiasProyectados * nSumGravable

            ' As with PGR1, CRED's captured values apply without checking Capturado.
            If oConcepto("CRED").Cap1 <> 0 Then
                oConcepto("CRED").Total = oConcepto("CRED").Cap1
            ElseIf oConcepto("CRED").Cap2 <> 0 Then
                oConcepto("CRED").Total = oConcepto("CRED").Cap2
            ElseIf oConcepto("CRED").Cap3 <> 0 Then
                oConcepto("CRED").Total = oConcepto("CRED").Cap3
            End If

            ' Both the subsidy and the credit reduce the tax. A net of zero or less goes to 51A,
            ' so an exact zero sets 51A to 0.
            nIsptNeto = oConcepto("IMP1").Total - (oConcepto("SUBS").Total + oConcepto("CRED").Total)

            If nIsptNeto > 0 Then
                oConcepto("51").Total = nIsptNeto
                oConcepto("51A").Total = 0
            Else
                oConcepto("51").Total = 0
                oConcepto("51A").Total = nIsptNeto
            End If

            If oConcepto("51").Capturado = True Then
                If oConcepto("51").Cap1 <> 0 Then
                    oConcepto("51").Total = oConcepto("51").Cap1
                ElseIf oConcepto("51").Cap2 <> 0 Then
                    oConcepto("51").Total = oConcepto("51").Cap2
                ElseIf oConcepto("51").Cap3 <> 0 Then
                    oConcepto("51").Total = oConcepto("51").Cap3
                End If
            End If

            ' 51A overrides apply without checking Capturado and do not clear 51, so both can end
            ' up nonzero.
            If oConcepto("51A").Cap1 <> 0 Then
                oConcepto("51A").Total = oConcepto("51A").Cap1
            ElseIf oConcepto("51A").Cap2 <> 0 Then
                oConcepto("51A").Total = oConcepto("51A").Cap2
            ElseIf oConcepto("51A").Cap3 <> 0 Then
                oConcepto("51A").Total = oConcepto("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & oTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
        Return Nothing
    End Function


    Public Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, _
                                         mPERIODO As CLS_PERIODO, _
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Computes 51B as the extra tax on amounts in concepts 30, 21 and 29 whose Reglamento is
        ' 86. Each amount has its 30-day share (amount / 365 * 30) added to a 30-day salary. The
        ' tax increase over the plain salary's tax gives a rate, which is applied to the whole
        ' amount.
        Dim oConcepto As CLS_COLLECTION_CONCEPTOS
        Dim nDias As Integer
        Dim nSDOAnualDoceMeses As Double
        Dim oImp113 As New CLS_IMPUESTOS
        Dim oImpMayor As New CLS_IMPUESTOS
        Dim nFactorISR As Double
        Dim nISRAdicional30 As Double, nAjusteMensual51B As Double

        Dim oImpActual As New CLS_IMPUESTOS
        Dim nSDOAnualDoceMesesHipotet As Double, nImpAnualISR_Mayor As Double
        Dim nSDOAnualHipotetico As Double, nSDOAnual30 As Double, ni52 As Double

        Try

            oConcepto = mCONCEPTOS
            nISRAdicional30 = 0
            nAjusteMensual51B = 0
            ni52 = 0
            nDias = 30

            ' A 30-day salary. It is the baseline tax reused by each of the three blocks below.
            nSDOAnualDoceMeses = mTRABAJADOR.SueldoDiario * nDias
            oImp113.CalculoReglamento113_(nSDOAnualDoceMeses)

            If oConcepto("30").Reglamento = 86 Then
                ' A captured 51B supplies the adjustment from Cap1. Failing that, a captured 51D
                ' supplies its Cap1 only when its Cap3 is 1; any other Cap3 leaves the adjustment
                ' at 0.
                If oConcepto("51B").Capturado Then
                    nAjusteMensual51B = oConcepto("51B").Cap1
                Else
                    If oConcepto("51D").Capturado Then
                        If oConcepto("51D").Cap3 = 1 Then
                            nAjusteMensual51B = oConcepto("51D").Cap1
                        End If
                    Else
                        ' For example, with 3650 taxable in concept 30, the share is 3650 / 365 *
                        ' 30 = 300. On a 3000 base, if the tax on 3300 is 30 more than the tax on
                        ' 3000, the rate is 30 / 300 = 0.1 and the adjustment is 3650 * 0.1 = 365.
                        nSDOAnual30 = oConcepto("30").Total - oConcepto("EX30").Total
                        nSDOAnualDoceMesesHipotet = nSDOAnual30 / 365 * nDias
                        nSDOAnualHipotetico = nSDOAnualDoceMeses + nSDOAnualDoceMesesHipotet
                        oImpMayor.CalculoReglamento113_(nSDOAnualHipotetico)

                        nImpAnualISR_Mayor = oImpMayor.ISPT - oImp113.ISPT

                        ' With no share, for example a zero or fully exempt amount, the rate
                        ' cannot be formed and the adjustment is 0.
                        If nSDOAnualDoceMesesHipotet <> 0 Then
                            nFactorISR = nImpAnualISR_Mayor / nSDOAnualDoceMesesHipotet
                            nAjusteMensual51B = nSDOAnual30 * nFactorISR
                        Else
                            nAjusteMensual51B = 0
                        End If
                    End If
                End If
            Else
                nAjusteMensual51B = 0
            End If

            ' Uses the same method on concept 21 minus its exempt part. Each block measures its
            ' increase from the same oImp113 baseline, so the three extra taxes are computed
            ' independently and not stacked.
            If oConcepto("21").Reglamento = 86 Then
                nSDOAnual30 = oConcepto("21").Total - oConcepto("EX21").Total
                nSDOAnualDoceMesesHipotet = nSDOAnual30 / 365 * nDias
                nSDOAnualHipotetico = nSDOAnualDoceMeses + nSDOAnualDoceMesesHipotet
                oImpActual.CalculoReglamento113_(nSDOAnualHipotetico)

                nImpAnualISR_Mayor = oImpActual.ISPT - oImp113.ISPT

                If nSDOAnualDoceMesesHipotet <> 0 Then
                    nFactorISR = nImpAnualISR_Mayor / nSDOAnualDoceMesesHipotet
                    ni52 = nSDOAnual30 * nFactorISR
                Else
                    ni52 = 0
                End If
            Else
                ni52 = 0
            End If

            If oConcepto("29").Reglamento = 86 Then
                nSDOAnual30 = oConcepto("29").Total
                nSDOAnualDoceMesesHipotet = nSDOAnual30 / 365 * nDias
                nSDOAnualHipotetico = nSDOAnualDoceMeses + nSDOAnualDoceMesesHipotet
                ' oImpActual is recalculated here, overwriting the concept 21 result, which is
                ' already stored in ni52. Concept 29 is taken whole, with no exempt part
                ' subtracted.
                oImpActual.CalculoReglamento113_(nSDOAnualHipotetico)

                nImpAnualISR_Mayor = oImpActual.ISPT - oImp113.ISPT

                If nSDOAnualDoceMesesHipotet <> 0 Then
                    nFactorISR = nImpAnualISR_Mayor / nSDOAnualDoceMesesHipotet
                    nISRAdicional30 = nSDOAnual30 * nFactorISR
                Else
                    nISRAdicional30 = 0
                End If
            Else
                nISRAdicional30 = 0
            End If

            ' A captured 51B takes Cap1 as is. A computed sum below zero is clamped to 0.
            If oConcepto("51B").Capturado Then
                oConcepto("51B").Total = oConcepto("51B").Cap1
            Else
                oConcepto("51B").Total = nAjusteMensual51B + ni52 + nISRAdicional30

                If oConcepto("51B").Total < 0 Then oConcepto("51B").Total = 0
            End If

            ' In a period flagged IsEspecial but not IsEspecial2, the regular withholding concepts
            ' 51, 51A, IMP1 and CRED are cleared.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                oConcepto("51A").Total = 0
                oConcepto("51").Total = 0

                oConcepto("IMP1").Total = 0
                oConcepto("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_NAR.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    '51A.- ISPT DEVUELTO
    '51B.- AJUSTE AL MENSUAL
    '51C.- ISPT DEL MES
    Public Function d_51xx_REGLAMENTO_79_(mTRABAJADOR As CLS_TRABAJADORc, _
                                          mPERIODO As CLS_PERIODO, _
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          mSALDOS As CLS_SALDOS_COLLECTION)
        ' Computes 51C as PGR3 times the effective tax rate of a full month's salary. For example,
        ' 31 days at 100 gives 3100. A tax of 310 makes the rate 0.10, so a PGR3 of 500 gives 50.
        ' A daily salary of 0 makes the rate 0 / 0, which is NaN.
        Dim nImporteMesA30 As Double
        Dim nTASA As Double = 0
        Dim nDias As Integer, nSdoMes52 As Double, nISPTMes As Double
        Dim oConcepto As CLS_CONCEPTO
        Dim oImp As New CLS_IMPUESTOS

        Try
            oConcepto = mCONCEPTOS("51C")
            ' When captured, the first nonzero Cap is used. If all three are zero, 51C is set to 0
            ' rather than computed.
            If oConcepto.Capturado Then
                If oConcepto.Cap1 <> 0 Then
                    oConcepto.Total = oConcepto.Cap1
                ElseIf oConcepto.Cap2 <> 0 Then
                    oConcepto.Total = oConcepto.Cap2
                ElseIf oConcepto.Cap3 <> 0 Then
                    oConcepto.Total = oConcepto.Cap3
                Else
                    oConcepto.Total = 0
                End If
            Else
                ' Month length comes from the period's start date, so February gives 28 or 29
                ' days.
                nDias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                nSdoMes52 = mTRABAJADOR.SueldoDiario * nDias
                oImp.CalculoReglamento113_(nSdoMes52)

                nTASA = oImp.ISPT / nSdoMes52

                nImporteMesA30 = mCONCEPTOS("PGR3").Total

                nISPTMes = nImporteMesA30 * nTASA

                oConcepto.Total = nISPTMes

            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function


    'AJUSTE AL ISPT - ANUAL ----> CON BASE EN EL VERDADERO ISPT
    Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc, _
                                          mPERIODO As CLS_PERIODO, _
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          mSALDOS As CLS_SALDOS_COLLECTION, _
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured 51D takes Cap1 when Cap3 is 0. Otherwise its Total is fixed at 0.01.
        ' d_51x_REGLAMENTO_86_ reads the same Cap3 = 1 flag to take 51D's Cap1 into 51B. If 51D is
        ' not captured, its Total is left untouched.
        Try
            Dim oCon As CLS_CONCEPTO
            oCon = mCONCEPTOS("51D")
            If oCon.Capturado Then
                If oCon.Cap3 = 0 Then
                    oCon.Total = oCon.Cap1
                Else
                    oCon.Total = 0.01
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function

    'conjunto 51
    Public Function d_51B_AJUSTE_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The first nonzero captured value of 51B replaces its Total, whether or not Capturado is
        ' set. If all are zero, the Total is unchanged.
        Try
            Dim oCon As CLS_COLLECTION_CONCEPTOS
            oCon = mCONCEPTOS
            If oCon("51B").Cap1 <> 0 Then
                oCon("51B").Total = oCon("51B").Cap1
            ElseIf oCon("51B").Cap2 <> 0 Then
                oCon("51B").Total = oCon("51B").Cap2
            ElseIf oCon("51B").Cap3 <> 0 Then
                oCon("51B").Total = oCon("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    'Revision de detalle
    Public Function d_51C_AJUSTE_CREDITO_(mTRABAJADOR As CLS_TRABAJADORc, _
                                          mPERIODO As CLS_PERIODO, _
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          mSALDOS As CLS_SALDOS_COLLECTION)

        ' A captured 51C takes Cap1, or 0. Otherwise 51C is drawn from the worker's outstanding
        ' balances for that concept, one installment per period.
        Dim nSaldo As Double
        Dim oSaldo As CLS_SALDOS
        Try

            If mCONCEPTOS("51C").Capturado = True Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else

                If mSALDOS IsNot Nothing Then
                    For Each oSaldo In mSALDOS
                        If oSaldo.ClaveConcepto = "51C" Then
                            ' If the balance exceeds this period's installment, the installment is
                            ' added and the rest stays pending. For example, balance 500 and
                            ' installment 200 add 200 and leave 300. Balance 150 with installment
                            ' 200 adds the 150 and leaves 0.
                            nSaldo = oSaldo.Saldo - oSaldo.Descuento
                            With mCONCEPTOS("51C")
                                ' Adds to whatever Total 51C already holds. With several 51C
                                ' balances the Totals add up, but Saldo ends as the last one's
                                ' remainder.
                                .Total += IIf(nSaldo > 0, oSaldo.Descuento, oSaldo.Saldo)
                            End With
                            mCONCEPTOS("51C").Saldo = IIf(nSaldo > 0, nSaldo, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    'ISR SUBSIDIO AL EMPLEO
    Public Function d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR As CLS_TRABAJADORc, _
                                                    mPERIODO As CLS_PERIODO, _
                                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' The first nonzero Cap of 51E becomes its Total, whether or not Capturado is set. If all
        ' are zero, the Total is unchanged.
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            oConceptos = mCONCEPTOS
            If oConceptos("51E").Cap1 <> 0 Then
                oConceptos("51E").Total = oConceptos("51E").Cap1

            ElseIf oConceptos("51E").Cap2 <> 0 Then
                oConceptos("51E").Total = oConceptos("51E").Cap2

            ElseIf oConceptos("51E").Cap3 <> 0 Then
                oConceptos("51E").Total = oConceptos("51E").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try

    End Function


    'Disponibles
    Public Function d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR As CLS_TRABAJADORc, _
                                                mPERIODO As CLS_PERIODO, _
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured 51B takes Cap1. Exento and Gravado are reset to 0 on every call.
        Dim oConcepto As CLS_COLLECTION_CONCEPTOS

        Try
            oConcepto = mCONCEPTOS
            If oConcepto("51B").Capturado = True Then
                oConcepto("51B").Total = oConcepto("51B").Cap1
            End If

            oConcepto("51B").Exento = 0
            oConcepto("51B").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    'DISPONIBLES
    Public Function d_51C_ISR_INDEM_(mTRABAJADOR As CLS_TRABAJADORc, _
                                     mPERIODO As CLS_PERIODO, _
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured 51C takes Cap1. Concept 51C is also written by d_51xx_REGLAMENTO_79_ and
        ' d_51C_AJUSTE_CREDITO_, so the method called last decides its Total.
        Dim oConcepto As CLS_COLLECTION_CONCEPTOS

        Try
            oConcepto = mCONCEPTOS
            If oConcepto("51C").Capturado = True Then
                oConcepto("51C").Total = oConcepto("51C").Cap1
            End If

            oConcepto("51C").Exento = 0
            oConcepto("51C").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    'DISPONIBLES
    Public Function d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc, _
                                            mPERIODO As CLS_PERIODO, _
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured 51D takes Cap1 with no check of Cap3, unlike d_51D_AjusteAnualIspt. Exento
        ' and Gravado are cleared.
        Dim oConcepto As CLS_COLLECTION_CONCEPTOS
        Try
            oConcepto = mCONCEPTOS
            If oConcepto("51D").Capturado = True Then
                oConcepto("51D").Total = oConcepto("51D").Cap1
            End If

            oConcepto("51D").Exento = 0
            oConcepto("51D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    'DISPONIBLES
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR As CLS_TRABAJADORc, _
                                                      mPERIODO As CLS_PERIODO, _
                                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                      mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                      mSALDOS As CLS_SALDOS_COLLECTION, _
                                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured 51E takes Cap1. Exento and Gravado are cleared on every call.
        Dim oConcepto As CLS_COLLECTION_CONCEPTOS

        Try
            oConcepto = mCONCEPTOS
            If oConcepto("51E").Capturado = True Then
                oConcepto("51E").Total = oConcepto("51E").Cap1
            End If

            oConcepto("51E").Exento = 0
            oConcepto("51E").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    'Distribuidores
    Public Function d_51G_ISR_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc, _
                                          mPERIODO As CLS_PERIODO, _
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Sets 51G to a flat 10% of concept 01A's Total, with no capture override. For example,
        ' 5000 gives 500.
        Dim oAnual As CLS_COLLECTION_CONCEPTOS
        Dim oConcepto As CLS_COLLECTION_CONCEPTOS
        Dim nSDO As Double
        Dim nISPT As Double
        Dim oPeriodo As CLS_PERIODO
        Dim oTrabajador As CLS_TRABAJADORc

        Try
            oTrabajador = mTRABAJADOR
            oConcepto = mCONCEPTOS
            oPeriodo = mPERIODO
            oAnual = mANUALES

            nSDO = oConcepto("01A").Total
            nISPT = nSDO * 0.1
            oConcepto("51G").Total = nISPT

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function


    'DISPONIBLES
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(mTRABAJADOR As CLS_TRABAJADORc, _
                                                       mPERIODO As CLS_PERIODO, _
                                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                       mSALDOS As CLS_SALDOS_COLLECTION, _
                                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured 51H takes Cap1. Exento and Gravado are reset to 0 whether or not it is
        ' captured.
        Dim oConcepto As CLS_COLLECTION_CONCEPTOS

        Try
            oConcepto = mCONCEPTOS
            If oConcepto("51H").Capturado = True Then
                oConcepto("51H").Total = oConcepto("51H").Cap1
            End If

            oConcepto("51H").Exento = 0
            oConcepto("51H").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    'DISPONIBLES
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR As CLS_TRABAJADORc, _
                                                     mPERIODO As CLS_PERIODO, _
                                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                     mSALDOS As CLS_SALDOS_COLLECTION, _
                                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured 51I takes Cap1. Exento and Gravado are reset to 0 whether or not it is
        ' captured.
        Dim oConcepto As CLS_COLLECTION_CONCEPTOS

        Try
            oConcepto = mCONCEPTOS
            If oConcepto("51I").Capturado = True Then
                oConcepto("51I").Total = oConcepto("51I").Cap1
            End If

            oConcepto("51I").Exento = 0
            oConcepto("51I").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function


End Class
