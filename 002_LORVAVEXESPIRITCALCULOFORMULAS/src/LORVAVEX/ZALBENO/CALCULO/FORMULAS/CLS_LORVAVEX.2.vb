' Computes payroll tax concepts for one worker by reading and overwriting entries of a concepts
' collection keyed by codes such as "PGR1", "IMP1", "CRED", "51" and "51A", often together with a
' second collection of month-to-date accumulations. The table-based methods look up a bracket for
' a taxable base and compute tax as (base minus lower limit) times the rate percentage plus the
' fixed fee. A second table's fixed fee is the credit, and the net is written to "51" when
' positive or to "51A" when negative. Captured values (Capturado with Cap1, Cap2 or Cap3) replace
' computed totals at set points, so the order of steps decides which value is kept. Errors are
' shown in a message box, and any totals already written stay as they are.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports System.Windows.Forms
Imports System.Data
Imports System.Math
Imports LORVAVEX.CLS_FUNCTIONS0

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS


    Partial Public Class CLS_LORVAVEX
        Implements I_FORMULARIO

        ''*************************************************************
        ''ISR                            
        ''DETERMINA'S TOTAL                                   
        ''*************************************************************
        ''OK BASE ART95

        Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            ' Taxes this period's PGR1. On a month-end period the base is the whole month of PGR1.
            ' Otherwise PGR1 per worked day is projected to gPARAMS02.DiasProyecta days, and the
            ' tax and credit on that projection are scaled back to the days worked. The function
            ' returns nothing; its results are written into mCONCEPTOS.
            Try
                Dim mTrab As CLS_TRABAJADORc
                Dim tConceptos As CLS_COLLECTION_CONCEPTOS
                Dim tAnuales As CLS_COLLECTION_CONCEPTOS
                Dim tPeriodo As CLS_PERIODO

                ' The locals are aliases of the parameters, so each write through tConceptos
                ' changes the caller's concept entries.
                mTrab = mTRABAJADOR
                tConceptos = mCONCEPTOS
                tPeriodo = mPERIODO
                tAnuales = mANUALES

                Dim tDias As Double
                Dim tAcumulado As Double
                Dim tAcumuladoAnterior As Double
                Dim tAcumuladoTotal As Double
                Dim tAcumuladoPeriodos As Double
                Dim luzdt1 As DataTable
                Dim tBase As Double
                Dim tCuotaFija As Double
                Dim tExcedente As Double
                Dim tMenosTabla As Double
                Dim tIsr As Double
                Dim tSubsidio As Double

                Dim ti As Double
                Dim tis As Double
                Dim mTB As CLS_TABLAS_IMPUESTOS, mTM As CLS_TABLAS_IMPUESTOS, mTC As CLS_TABLAS_IMPUESTOS

                tDias = gPARAMS02.DiasProyecta

                ' Days counted for this period: the sum of DVIG, SEPD, DPEND, DVAC and DIASC minus
                ' DAUS. For example, 7 + 0 + 0 + 0 + 0 - 1 = 6.
                tAcumuladoPeriodos = tConceptos("DVIG").Total + tConceptos("SEPD").Total + tConceptos("DPEND").Total + tConceptos("DVAC").Total + tConceptos("DIASC").Total
                tAcumuladoPeriodos = tAcumuladoPeriodos - tConceptos("DAUS").Total

                ' The same day sum, taken from the monthly accumulations of earlier periods.
                tAcumulado = tAnuales("DVIG").AcumuladoMensual + tAnuales("SEPD").AcumuladoMensual + tAnuales("DPEND").AcumuladoMensual + tAnuales("DVAC").AcumuladoMensual + tAnuales("DIASC").AcumuladoMensual
                tAcumulado = tAcumulado - tAnuales("DAUS").AcumuladoMensual

                tAcumuladoTotal = tAcumuladoPeriodos + tAcumulado

                ''---
                If tConceptos("PGR1").Total > 0 Then
                    ' This block runs only when PGR1 is positive. Otherwise the Else branch zeroes
                    ' IMP1, SUBS and CRED.
                    If tPeriodo.IsMesFin Then
                        ' At month end the base is accumulated PGR1 plus this period's PGR1, not
                        ' projected. It is zero when no days were counted in this period.
                        tBase = IIf(tAcumuladoPeriodos > 0, tAnuales("PGR1").AcumuladoMensual + tConceptos("PGR1").Total, 0)
                    Else
                        ' Projected base: (previous plus current PGR1) / days this period *
                        ' projection days. For example, (500 + 700) / 6 * 30 = 6000. IIf evaluates
                        ' both branches, so a zero day count divides by zero; in Double this gives
                        ' Infinity or NaN, which IIf then discards in favour of 0.
                        tBase = IIf(tAcumuladoPeriodos > 0, ((mTrab.PGR1_anterior + tConceptos("PGR1").Total) / tAcumuladoPeriodos * tDias), 0)
                    End If

                    ' The first nonzero of Cap1, Cap2 and Cap3 replaces both the PGR1 total and
                    ' the base. A captured base is used as it is and is not projected.
                    If tConceptos("PGR1").Cap1 <> 0 Then
                        tConceptos("PGR1").Total = tConceptos("PGR1").Cap1
                        tBase = tConceptos("PGR1").Total
                    ElseIf tConceptos("PGR1").Cap2 <> 0 Then
                        tConceptos("PGR1").Total = tConceptos("PGR1").Cap2
                        tBase = tConceptos("PGR1").Total
                    ElseIf tConceptos("PGR1").Cap3 <> 0 Then
                        tConceptos("PGR1").Total = tConceptos("PGR1").Cap3
                        tBase = tConceptos("PGR1").Total
                    End If

                    ' The three lookups are keyed by the same base. mTB supplies the tax bracket
                    ' and mTC supplies the fixed fee used as the credit.
                    mTB = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(tBase)
                    mTM = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(tBase)
                    mTC = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(tBase)

                    tMenosTabla = mTB.LimiteInferior
                    tCuotaFija = mTB.CuotaFija
                    tExcedente = mTB.Excedente / 100

                    ' Example: base 6000, LimiteInferior 5000, Excedente 10 and CuotaFija 300 give
                    ' (6000 - 5000) * 0.10 + 300 = 400.
                    tIsr = (tBase - tMenosTabla) * tExcedente + tCuotaFija

                    ' At month end, tax already booked in the month's IMP1 accumulation is
                    ' subtracted, leaving the remainder. Otherwise the projected tax is scaled to
                    ' the days worked: 400 / 30 * 6 = 80.
                    If tPeriodo.IsMesFin Then
                        tIsr = tIsr - tAnuales("IMP1").AcumuladoMensual
                    Else
                        tIsr = (tIsr / tDias) * tAcumuladoPeriodos
                    End If
                    tConceptos("IMP1").Total = tIsr
                    ' A captured IMP1 replaces the computed tax only after the computation, so the
                    ' credit steps below still run.
                    If tConceptos("IMP1").Capturado = True Then
                        tConceptos("IMP1").Total = tConceptos("IMP1").Cap1
                    End If
                    tConceptos("SUBS").Total = 0
                    tSubsidio = mTC.CuotaFija

                    ' At month end the credit is the table fee minus the credit already
                    ' accumulated, prorated by tPeriodo.Dias. For example, (200 - 150) / 7 * 6 ≈
                    ' 42.86. Otherwise it is 200 / 30 * 6 = 40.
                    If tPeriodo.IsMesFin Then
                        tSubsidio = tSubsidio - tAnuales("CRED").AcumuladoMensual
                        tSubsidio = tSubsidio / tPeriodo.Dias * tAcumuladoPeriodos
                    Else
                        tSubsidio = (tSubsidio / tDias) * tAcumuladoPeriodos
                    End If

                    tConceptos("CRED").Total = tSubsidio
                    ' A captured CRED replaces the computed credit.
                    If tConceptos("CRED").Capturado = True Then tConceptos("CRED").Total = tConceptos("CRED").Cap1
                Else
                    tConceptos("IMP1").Total = 0
                    tConceptos("SUBS").Total = 0
                    tConceptos("CRED").Total = 0
                End If

                ' Net of tax and credit. A positive net goes to 51 and a negative one to 51A,
                ' which keeps the negative sign. For example, 80 - 40 = 40 sets 51 to 40 and 51A
                ' to 0. A net of exactly zero leaves both as they were.
                tis = tConceptos("IMP1").Total - tConceptos("CRED").Total

                If tis > 0 Then
                    tConceptos("51").Total = tis
                    tConceptos("51A").Total = 0
                ElseIf tis < 0 Then
                    tConceptos("51").Total = 0
                    tConceptos("51A").Total = tis
                End If

                ' A captured 51 clears 51A. Captured 51A is checked afterwards, so it prevails if
                ' both are captured.
                If tConceptos("51").Capturado = True Then
                    tConceptos("51").Total = tConceptos("51").Cap1
                    tConceptos("51A").Total = 0
                End If

                If tConceptos("51A").Capturado = True Then
                    tConceptos("51").Total = 0
                    tConceptos("51A").Total = tConceptos("51A").Cap1
                End If

            Catch ex As Exception
                ' A failure part way through, such as a missing concept key, leaves the writes
                ' made before it in place.
                MessageBox.Show("d_51_ISR_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
            End Try

        End Function

        'da buen resultado
        Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            ' Projects a monthly base by assuming each remaining period of the month, the current
            ' one included, earns this period's PGR1, plus what was already accumulated. Tax and
            ' credit for that month, less what was already booked, are spread evenly over the
            ' remaining periods.
            Try
                Dim mTrab As CLS_TRABAJADORc
                Dim tConceptos As CLS_COLLECTION_CONCEPTOS
                Dim tAnuales As CLS_COLLECTION_CONCEPTOS
                Dim tPeriodo As CLS_PERIODO

                mTrab = mTRABAJADOR
                tConceptos = mCONCEPTOS
                tPeriodo = mPERIODO
                tAnuales = mANUALES

                Dim tBase As Double
                Dim tCuotaFija As Double
                Dim tExcedente As Double
                Dim tMenosTabla As Double
                Dim tISR As Double
                Dim tSubsidio As Double
                Dim mTB As CLS_TABLAS_IMPUESTOS, mTM As CLS_TABLAS_IMPUESTOS, mTC As CLS_TABLAS_IMPUESTOS
                Dim tsa As Double
                Dim numDiasMes As Integer

                ' Periods left in the month, counting the current one. For example, SecuenciasMes
                ' 4 and SecuenciaActual 2 give 3. The clamp to 1 prevents a zero divisor at the
                ' later spreading step and a negative multiplier on the base.
                numDiasMes = (tPeriodo.SecuenciasMes - tPeriodo.SecuenciaActual) + 1
                If numDiasMes <= 0 Then numDiasMes = 1

                ' A captured PGR1 becomes the base directly, with no projection and no
                ' accumulation.
                If tConceptos("PGR1").Capturado Then
                    tConceptos("PGR1").Total = tConceptos("PGR1").Cap1
                    tBase = tConceptos("PGR1").Total
                Else
                    ' Example: PGR1 1000, 3 periods left and 1000 accumulated give 1000 * 3 + 1000
                    ' = 4000.
                    tBase = (tConceptos("PGR1").Total * numDiasMes) + tAnuales("PGR1").AcumuladoMensual
                End If

                ' The test comes after the capture override, so a captured PGR1 decides whether
                ' tax is computed.
                If tConceptos("PGR1").Total > 0 Then
                    mTB = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(tBase)
                    mTM = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(tBase)
                    mTC = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(tBase)

                    ' A captured IMP1 skips the table, but it is still divided by numDiasMes
                    ' further down.
                    If tConceptos("IMP1").Capturado = True Then
                        tConceptos("IMP1").Total = tConceptos("IMP1").Cap1
                    Else
                        tMenosTabla = mTB.LimiteInferior
                        tCuotaFija = mTB.CuotaFija
                        tExcedente = mTB.Excedente / 100

                        ' Tax on the projected month, minus the IMP1 already booked this month.
                        tISR = (tBase - tMenosTabla) * tExcedente + tCuotaFija
                        tConceptos("IMP1").Total = tISR - tAnuales("IMP1").AcumuladoMensual
                    End If

                    If tConceptos("CRED").Capturado = True Then
                        tConceptos("CRED").Total = tConceptos("CRED").Cap1
                    Else
                        tSubsidio = mTC.CuotaFija
                        ' Credit from the fixed fee of the mTC table, minus the credit already
                        ' accumulated this month.
                        tConceptos("CRED").Total = tSubsidio - tAnuales("CRED").AcumuladoMensual
                    End If

                    ' The remainder is spread over the periods left, captured values included. For
                    ' example, 600 over 3 periods gives 200 for this period.
                    tConceptos("IMP1").Total = tConceptos("IMP1").Total / numDiasMes
                    tConceptos("CRED").Total = tConceptos("CRED").Total / numDiasMes

                Else
                    tConceptos("IMP1").Total = 0
                    tConceptos("CRED").Total = 0
                    tConceptos("SUBS").Total = 0
                End If

                ' Splits the net into 51 or 51A as in the other methods. A zero net leaves both
                ' unchanged.
                tsa = tConceptos("IMP1").Total - tConceptos("CRED").Total

                If tsa > 0 Then
                    tConceptos("51").Total = tsa
                    tConceptos("51A").Total = 0
                ElseIf tsa < 0 Then
                    tConceptos("51").Total = 0
                    tConceptos("51A").Total = tsa
                End If

                ' The first nonzero capture wins. If Cap1, Cap2 and Cap3 are all zero, 51 keeps
                ' its computed value, but 51A is still cleared.
                If tConceptos("51").Capturado Then
                    If tConceptos("51").Cap1 <> 0 Then
                        tConceptos("51").Total = tConceptos("51").Cap1
                    ElseIf tConceptos("51").Cap2 <> 0 Then
                        tConceptos("51").Total = tConceptos("51").Cap2
                    ElseIf tConceptos("51").Cap3 <> 0 Then
                        tConceptos("51").Total = tConceptos("51").Cap3
                    End If
                    tConceptos("51A").Total = 0
                End If

                ' 51A is checked last, so it overrides 51 when both are captured.
                If tConceptos("51A").Capturado Then
                    If tConceptos("51A").Cap1 <> 0 Then
                        tConceptos("51A").Total = tConceptos("51A").Cap1
                    ElseIf tConceptos("51A").Cap2 <> 0 Then
                        tConceptos("51A").Total = tConceptos("51A").Cap2
                    ElseIf tConceptos("51A").Cap3 <> 0 Then
                        tConceptos("51A").Total = tConceptos("51A").Cap3
                    End If
                    tConceptos("51").Total = 0
                End If

            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_Proyecta (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
            End Try

        End Function

        Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                              ByVal mPERIODO As CLS_PERIODO,
                                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            ' Projects a monthly base from this period's PGR1, the month's accumulation and the
            ' daily salary over the days still to come. Tax and credit are then prorated by the
            ' days counted in this period, with separate rules for "SEMANAL" and "QUINCENAL"
            ' periods and for month end.
            Try
                Dim mTrab As CLS_TRABAJADORc
                Dim tConceptos As CLS_COLLECTION_CONCEPTOS
                Dim tAnuales As CLS_COLLECTION_CONCEPTOS
                Dim tPeriodo As CLS_PERIODO

                mTrab = mTRABAJADOR
                tConceptos = mCONCEPTOS
                tPeriodo = mPERIODO
                tAnuales = mANUALES

                Dim tBase As Double
                Dim tCuotaFija As Double
                Dim tExcedente As Double
                Dim tMenosTabla As Double
                Dim tISR As Double
                Dim tSubsidio As Double
                Dim mTB As CLS_TABLAS_IMPUESTOS, mTM As CLS_TABLAS_IMPUESTOS, mTC As CLS_TABLAS_IMPUESTOS
                Dim tAcumuladoMensual As Double
                Dim tsa As Double
                Dim numDiasMes As Double
                Dim tAcumuladoMensualEnt As Integer
                Dim tIsrPeriodosLista As Double
                Dim tDvigSepd As Double
                Dim tAcDvigSepd As Integer
                Dim tFactor As Integer

                ' The same count of remaining periods as in the projection method, held here as a
                ' Double.
                numDiasMes = (tPeriodo.SecuenciasMes - tPeriodo.SecuenciaActual) + 1
                If numDiasMes <= 0 Then numDiasMes = 1

                ' Days per period: 7 for "SEMANAL" and 15 for any other category.
                tFactor = IIf(tPeriodo.Categoria = "SEMANAL", 7, 15)
                ' Days in the periods after the current one. For example, 3 weekly periods left
                ' give 21 - 7 = 14. The value is zero at month end.
                tAcumuladoMensual = IIf(tPeriodo.IsMesFin, 0, numDiasMes * tFactor)
                If tAcumuladoMensual > 0 Then tAcumuladoMensual = tAcumuladoMensual - tFactor

                ' Days in the remaining periods including the current one, such as 21. It is zero
                ' at month end but is only used as a divisor in the branches for periods that are
                ' not month end.
                tIsrPeriodosLista = IIf(tPeriodo.IsMesFin, 0, numDiasMes * tFactor)
                ' Days in the whole month. For example, 4 weekly periods give 28.
                tAcumuladoMensualEnt = tPeriodo.SecuenciasMes * tFactor

                ' Days counted in this period from DVIG, SEPD and DVAC. tAcDvigSepd adds the
                ' month's accumulations of the same concepts; because it is an Integer, any
                ' fractional sum is rounded on assignment.
                tDvigSepd = tConceptos("DVIG").Total + tConceptos("SEPD").Total + tConceptos("DVAC").Total
                tAcDvigSepd = tDvigSepd + tAnuales("DVIG").AcumuladoMensual + tAnuales("SEPD").AcumuladoMensual + tAnuales("DVAC").AcumuladoMensual

                If tConceptos("PGR1").Capturado Then
                    tConceptos("PGR1").Total = tConceptos("PGR1").Cap1
                    tBase = tConceptos("PGR1").Total
                Else
                    ' Example: PGR1 700, accumulated 1400 and SueldoDiario 100 over 14 remaining
                    ' days give 700 + 1400 + 1400 = 3500.
                    tBase = tConceptos("PGR1").Total + tAnuales("PGR1").AcumuladoMensual + mTrab.SueldoDiario * tAcumuladoMensual
                End If

                If tConceptos("PGR1").Total > 0 Then
                    mTB = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(tBase)
                    mTM = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(tBase)
                    mTC = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(tBase)

                    If tConceptos("IMP1").Capturado = True Then
                        tConceptos("IMP1").Total = tConceptos("IMP1").Cap1
                    Else
                        tMenosTabla = mTB.LimiteInferior
                        tCuotaFija = mTB.CuotaFija
                        tExcedente = mTB.Excedente / 100

                        tISR = (tBase - tMenosTabla) * tExcedente + tCuotaFija
                        ' Only the categories "SEMANAL" and "QUINCENAL" write IMP1 here. Any other
                        ' category leaves IMP1.Total as it came in. When the day test sums to
                        ' zero, the tax is zero.
                        If tPeriodo.Categoria = "SEMANAL" Then
                            If tPeriodo.IsMesFin Then
                                If (tAcDvigSepd + tDvigSepd) = 0 Then
                                    tConceptos("IMP1").Total = 0
                                Else
                                    tConceptos("IMP1").Total = tISR - tAnuales("IMP1").AcumuladoMensual
                                End If
                            Else
                                If (tAcDvigSepd + tDvigSepd) = 0 Then
                                    tConceptos("IMP1").Total = 0
                                Else
                                    ' Weekly, not month end: (tax minus the IMP1 already booked) /
                                    ' remaining days * this period's days. For example, (300 -
                                    ' 100) / 21 * 7 ≈ 66.67.
                                    tConceptos("IMP1").Total = ((tISR - tAnuales("IMP1").AcumuladoMensual) / tIsrPeriodosLista) * tDvigSepd
                                End If
                            End If
                        End If

                        If tPeriodo.Categoria = "QUINCENAL" Then
                            If tPeriodo.IsMesFin Then
                                If (tAcDvigSepd + tDvigSepd) = 0 Then
                                    tConceptos("IMP1").Total = 0
                                Else
                                    tConceptos("IMP1").Total = tISR - tAnuales("IMP1").AcumuladoMensual
                                End If
                            Else
                                If (tAcDvigSepd + tDvigSepd) = 0 Then
                                    tConceptos("IMP1").Total = 0
                                Else
                                    ' Biweekly, not month end: the full projected tax is prorated
                                    ' with no subtraction of the IMP1 already booked. For example,
                                    ' 300 / 30 * 15 = 150.
                                    tConceptos("IMP1").Total = (tISR / tIsrPeriodosLista) * tDvigSepd
                                End If
                            End If

                        End If

                    End If


                    If tConceptos("CRED").Capturado = True Then
                        tConceptos("CRED").Total = tConceptos("CRED").Cap1
                    Else
                        ' The credit follows the same category and month-end rules as the tax, and
                        ' is computed only when the table fee is positive.
                        tSubsidio = mTC.CuotaFija
                        If tSubsidio > 0 Then
                            If tPeriodo.Categoria = "SEMANAL" Then
                                If tPeriodo.IsMesFin Then
                                    If (tAcDvigSepd + tDvigSepd) = 0 Then
                                        tConceptos("CRED").Total = 0
                                    Else
                                        tConceptos("CRED").Total = tSubsidio - tAnuales("CRED").AcumuladoMensual
                                    End If
                                Else
                                    If (tAcDvigSepd + tDvigSepd) = 0 Then
                                        tConceptos("CRED").Total = 0
                                    Else
                                        tConceptos("CRED").Total = ((tSubsidio - tAnuales("CRED").AcumuladoMensual) / tIsrPeriodosLista) * tDvigSepd
                                    End If
                                End If
                            End If

                            If tPeriodo.Categoria = "QUINCENAL" Then
                                If tPeriodo.IsMesFin Then
                                    If (tAcDvigSepd + tDvigSepd) = 0 Then
                                        tConceptos("CRED").Total = 0
                                    Else
                                        tConceptos("CRED").Total = tSubsidio - tAnuales("CRED").AcumuladoMensual
                                    End If
                                Else
                                    If (tAcDvigSepd + tDvigSepd) = 0 Then
                                        tConceptos("CRED").Total = 0
                                    Else
                                        tConceptos("CRED").Total = (tSubsidio / tIsrPeriodosLista) * tDvigSepd
                                    End If
                                End If
                            End If
                        Else
                            ' With a zero or negative table fee, any positive credit accumulated
                            ' earlier in the month is reversed by writing its negative to CRED.
                            tConceptos("CRED").Total = 0
                            If tAnuales("CRED").AcumuladoMensual > 0 Then
                                tConceptos("CRED").Total = tAnuales("CRED").AcumuladoMensual * -1
                            End If
                        End If
                    End If

                Else
                    tConceptos("IMP1").Total = 0
                    tConceptos("CRED").Total = 0
                End If

                ' Splits the net into 51 when positive or 51A when negative. A zero net leaves
                ' both as they were.
                tsa = tConceptos("IMP1").Total - tConceptos("CRED").Total

                If tsa > 0 Then
                    tConceptos("51").Total = tsa
                    tConceptos("51A").Total = 0
                ElseIf tsa < 0 Then
                    tConceptos("51").Total = 0
                    tConceptos("51A").Total = tsa
                End If

                ' On a period that is not month end, a nonzero 51A clears 51 and 51A and sets CRED
                ' equal to IMP1, so this period's net becomes zero.
                If Not tPeriodo.IsMesFin And tConceptos("51A").Total <> 0 Then
                    tConceptos("51").Total = 0
                    tConceptos("51A").Total = 0
                    tConceptos("CRED").Total = tConceptos("IMP1").Total
                End If

                ' At month end a negative 51A is prorated by days counted over the month's days.
                ' For example, -100 / 28 * 21 = -75. The day count uses the DVIG and SEPD
                ' accumulations plus the current tDvigSepd, which also includes DVAC.
                If tPeriodo.IsMesFin And tConceptos("51A").Total < 0 Then
                    tConceptos("51A").Total = (tConceptos("51A").Total / tAcumuladoMensualEnt) * (tAnuales("DVIG").AcumuladoMensual + tAnuales("SEPD").AcumuladoMensual + tDvigSepd)
                End If

                ' Captured overrides run last. The first nonzero Cap wins, and if all are zero the
                ' computed value stays, but the other concept is still cleared.
                If tConceptos("51").Capturado Then
                    If tConceptos("51").Cap1 <> 0 Then
                        tConceptos("51").Total = tConceptos("51").Cap1
                    ElseIf tConceptos("51").Cap2 <> 0 Then
                        tConceptos("51").Total = tConceptos("51").Cap2
                    ElseIf tConceptos("51").Cap3 <> 0 Then
                        tConceptos("51").Total = tConceptos("51").Cap3
                    End If
                    tConceptos("51A").Total = 0
                End If

                If tConceptos("51A").Capturado Then
                    If tConceptos("51A").Cap1 <> 0 Then
                        tConceptos("51A").Total = tConceptos("51A").Cap1
                    ElseIf tConceptos("51A").Cap2 <> 0 Then
                        tConceptos("51A").Total = tConceptos("51A").Cap2
                    ElseIf tConceptos("51A").Cap3 <> 0 Then
                        tConceptos("51A").Total = tConceptos("51A").Cap3
                    End If
                    tConceptos("51").Total = 0
                End If

            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
            End Try

        End Function

        Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Computes tax and credit from the table named by the period's trimmed Tabla_Ispt, on
            ' this period's PGR1 alone, with no accumulation or proration. A zero or negative PGR1
            ' sets both to zero.
            Try

                Dim mTrab As CLS_TRABAJADORc
                Dim tConceptos As CLS_COLLECTION_CONCEPTOS
                Dim tPeriodo As CLS_PERIODO

                mTrab = mTRABAJADOR
                tConceptos = mCONCEPTOS
                tPeriodo = mPERIODO
                Dim tAcumuladoTotal As Double
                Dim tISR As Double
                Dim tSubsidio As Double
                Dim tsa As Double

                tAcumuladoTotal = tConceptos("PGR1").Total
                tISR = 0
                tSubsidio = 0

                If tAcumuladoTotal > 0 Then
                    tISR = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, tAcumuladoTotal)
                    tSubsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, tAcumuladoTotal)
                End If

                tConceptos("IMP1").Total = tISR
                tConceptos("CRED").Total = tSubsidio

                ' A positive net sets 51 and a negative net sets 51A. A net of exactly zero leaves
                ' both unchanged.
                tsa = tConceptos("IMP1").Total - tConceptos("CRED").Total

                If tsa > 0 Then
                    tConceptos("51").Total = tsa
                    tConceptos("51A").Total = 0
                ElseIf tsa < 0 Then
                    tConceptos("51").Total = 0
                    tConceptos("51A").Total = tsa
                End If

                ' A captured 51 clears 51A before its own override. If Cap1, Cap2 and Cap3 are all
                ' zero, 51 keeps its computed value.
                If tConceptos("51").Capturado Then
                    tConceptos("51A").Total = 0
                    If tConceptos("51").Cap1 <> 0 Then
                        tConceptos("51").Total = tConceptos("51").Cap1
                    ElseIf tConceptos("51").Cap2 <> 0 Then
                        tConceptos("51").Total = tConceptos("51").Cap2
                    ElseIf tConceptos("51").Cap3 <> 0 Then
                        tConceptos("51").Total = tConceptos("51").Cap3
                    End If
                End If

                ' 51A is checked last and clears 51, so it prevails when both are captured.
                If tConceptos("51A").Capturado Then
                    tConceptos("51").Total = 0
                    If tConceptos("51A").Cap1 <> 0 Then
                        tConceptos("51A").Total = tConceptos("51A").Cap1
                    ElseIf tConceptos("51A").Cap2 <> 0 Then
                        tConceptos("51A").Total = tConceptos("51A").Cap2
                    ElseIf tConceptos("51A").Cap3 <> 0 Then
                        tConceptos("51A").Total = tConceptos("51A").Cap3
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_SegunTabla (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
            End Try
        End Function


        Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            ' Applies a captured Cap1 to 51B. Without a capture the Total is left untouched.
            ' Exento and Gravado are reset to zero in both cases.
            Try

                Dim tConceptos As CLS_COLLECTION_CONCEPTOS

                tConceptos = mCONCEPTOS

                If tConceptos("51B").Capturado = True Then
                    tConceptos("51B").Total = tConceptos("51B").Cap1
                End If

                tConceptos("51B").Exento = 0
                tConceptos("51B").Gravado = 0


            Catch ex As Exception
                MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " + ex.Message)
            End Try
        End Function

        Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            ' Same pattern for 51C: a captured Cap1 becomes the Total, and Exento and Gravado are
            ' always zeroed.
            Try

                Dim tConceptos As CLS_COLLECTION_CONCEPTOS

                tConceptos = mCONCEPTOS

                If tConceptos("51C").Capturado = True Then
                    tConceptos("51C").Total = tConceptos("51C").Cap1
                End If

                tConceptos("51C").Exento = 0
                tConceptos("51C").Gravado = 0


            Catch ex As Exception
                MessageBox.Show("d_51C_ISR_INDEM_ : " + ex.Message)
            End Try
        End Function

        Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            ' Same pattern for 51D. d_51D_AjusteAnualIspt treats a nonzero Cap3 differently.
            Try

                Dim tConceptos As CLS_COLLECTION_CONCEPTOS

                tConceptos = mCONCEPTOS

                If tConceptos("51D").Capturado = True Then
                    tConceptos("51D").Total = tConceptos("51D").Cap1
                End If

                tConceptos("51D").Exento = 0
                tConceptos("51D").Gravado = 0


            Catch ex As Exception
                MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " + ex.Message)
            End Try
        End Function


        Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' misr1 holds the tax on a 30-day salary. misr2 and misr3 hold the tax on that salary
            ' plus a 30-day share of another income. misr3 is reused for concepts 21 and 29; each
            ' call replaces its ISPT before it is read.
            Dim misr1 As New CLS_IMPUESTOS
            Dim misr2 As New CLS_IMPUESTOS
            Dim misr3 As New CLS_IMPUESTOS

            Try

                Dim tConceptos As CLS_COLLECTION_CONCEPTOS

                tConceptos = mCONCEPTOS

                Dim tDias As Integer
                ' Fixed 30-day reference. For example, SueldoDiario 100 gives tSueldoD 3000.
                tDias = 30

                Dim tSueldoD As Double
                tSueldoD = mTRABAJADOR.SueldoDiario * tDias

                ' Baseline tax, computed once and subtracted in each of the three concept
                ' calculations.
                misr1.CalculoReglamento113_(tSueldoD)

                Dim miconceptosReglamento As Double

                Dim r51B As Double

                ' Concept 30 contributes only when its Reglamento is 86. Otherwise r51B is 0.
                If tConceptos("30").Reglamento = 86 Then

                    ' Priority order: a captured 51B Cap1, then a captured 51D (used only when its
                    ' Cap3 is 1, otherwise r51B stays 0), then the computed value.
                    If tConceptos("51B").Capturado Then
                        r51B = tConceptos("51B").Cap1
                    Else

                        If tConceptos("51D").Capturado Then
                            'el ajuste anual tiene prioridad!!!
                            If tConceptos("51D").Cap3 = 1 Then
                                r51B = tConceptos("51D").Cap1
                            End If

                        Else

                            ' Taxable part of concept 30: its total minus EX30.
                            miconceptosReglamento = tConceptos("30").Total - tConceptos("EX30").Total

                            Dim myFactorIR51B As Double
                            Dim myISRGa50 As Double
                            Dim m86 As Double
                            Dim myISR86 As Double

                            ' The income is spread to a 30-day share: 7300 / 365 * 30 = 600. That
                            ' share is added to the salary reference: 3000 + 600 = 3600.
                            myISRGa50 = miconceptosReglamento / 365 * tDias
                            m86 = tSueldoD + myISRGa50

                            misr2.CalculoReglamento113_(m86)

                            ' Marginal tax caused by the share. For example, 380 - 300 = 80. The
                            ' factor 80 / 600 ≈ 0.1333 is then applied to the whole taxable
                            ' amount: 7300 * 0.1333 ≈ 973.33.
                            myISR86 = misr2.ISPT - misr1.ISPT

                            ' A zero share would be a zero divisor for the factor, so the result
                            ' is set to 0 instead.
                            If myISRGa50 <> 0 Then
                                myFactorIR51B = myISR86 / myISRGa50
                                r51B = miconceptosReglamento * myFactorIR51B
                            Else
                                r51B = 0
                            End If

                        End If


                    End If

                Else
                    r51B = 0
                End If

                Dim r51GG As Double

                ' The same marginal-rate method for concept 21, with EX21 subtracted from its
                ' total.
                If tConceptos("21").Reglamento = 86 Then

                    Dim tIng51GGravado As Double

                    tIng51GGravado = tConceptos("21").Total - tConceptos("EX21").Total

                    Dim myFactorIG50 As Double
                    Dim myISRGa50 As Double
                    Dim m86 As Double
                    Dim myISR86 As Double

                    myISRGa50 = tIng51GGravado / 365 * tDias
                    m86 = tSueldoD + myISRGa50

                    misr3.CalculoReglamento113_(m86)

                    myISR86 = misr3.ISPT - misr1.ISPT

                    If myISRGa50 <> 0 Then
                        myFactorIG50 = myISR86 / myISRGa50
                        r51GG = tIng51GGravado * myFactorIG50
                    Else
                        r51GG = 0
                    End If

                Else
                    r51GG = 0
                End If

                'Ingresos por concepto 9(29)

                Dim r51i9 As Double

                ' Concept 29 uses its full total, with no exempt amount subtracted.
                If tConceptos("29").Reglamento = 86 Then

                    Dim tIng51i9Gravado As Double

                    tIng51i9Gravado = tConceptos("29").Total

                    Dim myFactorIG950 As Double
                    Dim myISRG950 As Double
                    Dim m86 As Double
                    Dim myISR86 As Double

                    myISRG950 = tIng51i9Gravado / 365 * tDias
                    m86 = tSueldoD + myISRG950

                    misr3.CalculoReglamento113_(m86)
                    myISR86 = misr3.ISPT - misr1.ISPT

                    If myISRG950 <> 0 Then
                        myFactorIG950 = myISR86 / myISRG950
                        r51i9 = tIng51i9Gravado * myFactorIG950
                    Else
                        r51i9 = 0
                    End If

                Else
                    r51i9 = 0

                End If

                ' A captured 51B replaces the sum. Otherwise 51B is the sum of the three results,
                ' floored at zero.
                If tConceptos("51B").Capturado Then
                    tConceptos("51B").Total = tConceptos("51B").Cap1
                Else

                    tConceptos("51B").Total = r51B + r51GG + r51i9
                    If tConceptos("51B").Total < 0 Then tConceptos("51B").Total = 0
                End If

                ' In a period with IsEspecial set and IsEspecial2 not set, the regular tax
                ' concepts are zeroed, overwriting whatever values they hold at this point.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    tConceptos("51A").Total = 0
                    tConceptos("51").Total = 0
                    tConceptos("IMP1").Total = 0
                    tConceptos("CRED").Total = 0
                End If

            Catch ex As Exception
                MessageBox.Show("d__REGLAMENTO_86_ : " + ex.Message)
            End Try

        End Function

        Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            ' Acts only when 51D is captured. A Cap3 of zero makes Cap1 the Total, and any other
            ' Cap3 sets the Total to 0.01. Without a capture the Total is not touched.
            Try
                Dim c51d As CLS_CONCEPTO = mCONCEPTOS("51D")
                If c51d.Capturado Then
                    If c51d.Cap3 = 0 Then
                        c51d.Total = c51d.Cap1
                    Else
                        c51d.Total = 0.01
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
            End Try
        End Function


    End Class

End Namespace
