' Works out one worker's payroll amounts for a period by reading and writing entries of a concept
' collection keyed by short codes, setting each entry's Total and often its Exento and Gravado
' split. The collection is shared state, so call order matters. p_50 adds into PGR1, which both
' d_51 bracket-table calculations read. EX44 is added to by both savings-fund refunds. Several
' methods write 51B, 51C, 51 and 51A, so whichever runs last decides them. Manually captured
' values usually override the computed ones: Cap1, Cap2 and Cap3 are checked in that order and the
' first nonzero one wins. Errors are caught per method and shown in a message box, leaving any
' entries already written in place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.MINETRA.BD_SQL
Imports LORVAVEX.MINETRA.BD_ACCESS
Imports System.Data.OleDb


Imports System.Data.SqlClient

Partial Public Class CLS_MELVIZO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sets concept 44 either from a captured value or from the balance of saldo 54, treats all of
    ''' it as exempt, and adds that exempt amount into EX44. For example, if it is captured with
    ''' Cap1 = 0 and Cap2 = 1500, Total and Exento become 1500, Gravado becomes 0, and EX44 grows by
    ''' 1500.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim xCONCEPTO As CLS_CONCEPTO

        Try

            xCONCEPTO = mCONCEPTOS.Item("44")

            Dim xCONCEPTOEX As CLS_CONCEPTO

            If xCONCEPTO.Capturado Then
                If xCONCEPTO.Cap1 <> 0 Then
                    xCONCEPTO.Total = xCONCEPTO.Cap1
                ElseIf xCONCEPTO.Cap2 <> 0 Then
                    xCONCEPTO.Total = xCONCEPTO.Cap2
                ElseIf xCONCEPTO.Cap3 <> 0 Then
                    xCONCEPTO.Total = xCONCEPTO.Cap3
                Else
                    xCONCEPTO.Total = 0
                End If
            Else
                ' When the entry is not captured and saldo 54 is not found, Total keeps whatever
                ' value it already had.
                If Not mSALDOS.Item("54") Is Nothing Then
                    xCONCEPTO.Total = mSALDOS.Item("54").Saldo
                End If
            End If
            xCONCEPTO.Exento = xCONCEPTO.Total
            ' Exento was just set equal to Total, so Gravado always comes out 0 here.
            xCONCEPTO.Gravado = xCONCEPTO.Total - xCONCEPTO.Exento

            xCONCEPTOEX = mCONCEPTOS.Item("EX44")

            ' This adds to EX44 rather than assigning it, and nothing here resets it. A second
            ' call in the same run adds the amount again, and p_44A adds its own share to the same
            ' entry.
            xCONCEPTOEX.Total += xCONCEPTO.Exento


        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Does the same as p_44 for concept 44A, using saldo 54A. Its exempt amount goes into the same
    ''' EX44 entry, so after both run EX44 holds their sum.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim xCONCEPTO As CLS_CONCEPTO

        Try

            xCONCEPTO = mCONCEPTOS.Item("44A")

            Dim xCONCEPTOEX As CLS_CONCEPTO

            If xCONCEPTO.Capturado Then
                If xCONCEPTO.Cap1 <> 0 Then
                    xCONCEPTO.Total = xCONCEPTO.Cap1
                ElseIf xCONCEPTO.Cap2 <> 0 Then
                    xCONCEPTO.Total = xCONCEPTO.Cap2
                ElseIf xCONCEPTO.Cap3 <> 0 Then
                    xCONCEPTO.Total = xCONCEPTO.Cap3
                Else
                    xCONCEPTO.Total = 0
                End If
            Else
                If Not mSALDOS.Item("54A") Is Nothing Then
                    xCONCEPTO.Total = mSALDOS.Item("54A").Saldo
                End If
            End If

            xCONCEPTO.Exento = xCONCEPTO.Total
            xCONCEPTO.Gravado = xCONCEPTO.Total - xCONCEPTO.Exento

            xCONCEPTOEX = mCONCEPTOS.Item("EX44")

            xCONCEPTOEX.Total += xCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concepts 45 and 49 from either a captured amount or a per-day rate times the days
    ''' worked, capped at a multiple of a daily reference value. It then splits the result into
    ''' exempt and taxed parts against a second, days-based limit.
    ''' </summary>
    Public Overridable Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim xPERIODO As CLS_PERIODO
            Dim xTRABAJADOR As CLS_TRABAJADORc
            xPERIODO = mPERIODO
            xTRABAJADOR = mTRABAJADOR


            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            xCONCEPTOS = mCONCEPTOS


            Dim xtotal As Double
            ' Days are the sum of the DVIG, DVAC, DPEND and DPXP totals. This sum drives both the
            ' computed amount and the exempt limit below.
            xtotal = xCONCEPTOS.Item("DVIG").Total + xCONCEPTOS.Item("DVAC").Total + xCONCEPTOS.Item("DPEND").Total + xCONCEPTOS.Item("DPXP").Total

            Dim xdiario As Double
            xdiario = IIf(xTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim xvaloruma As Double
            ' Upper cap on the computed amount. For example, a daily value of 100 gives round(100
            ' × 15.2) = 1520.
            xvaloruma = xdiario * 15.2
            xvaloruma = Math.Round(xvaloruma, 0)

            Dim xvales As Double
            Dim xpercepcion As Double

            If xCONCEPTOS.Item("45").Capturado Then
                If xCONCEPTOS.Item("45").Cap1 <> 0 Then  'Importe
                    xvales = xCONCEPTOS.Item("45").Cap1
                ElseIf xCONCEPTOS.Item("45").Cap2 <> 0 Then   'Excedente
                    xvales = xCONCEPTOS.Item("45").Cap2
                ElseIf xCONCEPTOS.Item("45").Cap3 <> 0 Then
                    xvales = xCONCEPTOS.Item("45").Cap3       'Faltante
                Else
                    xvales = 0
                End If

            Else

                ' Only the first character of the trimmed worker type selects the rate: "S" picks
                ' ValesDespensaSc, and anything else picks ValesDespensaCc.
                If Mid(xTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    xpercepcion = gPARAMS02.ValesDespensaSc
                Else
                    xpercepcion = gPARAMS02.ValesDespensaCc
                End If

                xvales = xpercepcion * xtotal

                ' The cap is applied only to the computed amount, not to a captured one.
                If xvales > xvaloruma Then
                    xvales = xvaloruma
                End If

            End If

            ' Rounds to whole units, but only a fraction strictly above .5 rounds up. For example,
            ' 1520.6 becomes 1521 and 1520.5 becomes 1520. Truncation goes toward zero, so a
            ' negative value such as -10.7 becomes -10.
            If xvales - Decimal.Truncate(CDec(xvales)) > 0.5 Then
                xvales = Decimal.Truncate(CDec(xvales)) + 1
            Else
                xvales = Decimal.Truncate(CDec(xvales))
            End If

            xCONCEPTOS.Item("45").Total = xvales
            ' Concepts 45 and 49 always receive the same rounded total.
            xCONCEPTOS.Item("49").Total = xvales

            ' xvaloruma is reused here as the exempt limit, the daily value times the days. For
            ' example, 100 × 15 days gives 1500, so a total of 1520 splits into 1500 exempt and 20
            ' taxed.
            xvaloruma = xdiario * xtotal

            Dim xexento As Double
            xexento = IIf(xCONCEPTOS.Item("45").Total <= xvaloruma, xCONCEPTOS.Item("45").Total, xvaloruma)

            xCONCEPTOS.Item("EX49").Total = xexento
            xCONCEPTOS.Item("45").Exento = xexento
            ' Concept 45's taxed part is added to whatever Gravado it already holds, while concept
            ' 49's taxed part on the next lines is assigned.
            xCONCEPTOS.Item("45").Gravado += (xCONCEPTOS.Item("45").Total - xCONCEPTOS.Item("EX49").Total)
            xCONCEPTOS.Item("49").Exento = xexento
            xCONCEPTOS.Item("49").Gravado = xCONCEPTOS.Item("49").Total - xCONCEPTOS.Item("49").Exento

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes concept 46 only when the Subsidio_Incap parameter is set. Cap1 counts days at 40%
    ''' of the daily salary, Cap2 counts days at the full daily salary, and Cap3 is a direct amount.
    ''' For example, with a daily salary of 300 and Cap1 = 3, the total is 300 × 0.4 × 3 = 360.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim xTRABAJADOR As CLS_TRABAJADORc

            xCONCEPTOS = mCONCEPTOS
            xTRABAJADOR = mTRABAJADOR

            If gPARAMS02.Subsidio_Incap Then

                If xCONCEPTOS.Item("46").Cap1 <> 0 Then
                    xCONCEPTOS.Item("46").Total = xTRABAJADOR.SueldoDiario * 0.4 * xCONCEPTOS.Item("46").Cap1
                ElseIf xCONCEPTOS.Item("46").Cap2 <> 0 Then
                    xCONCEPTOS.Item("46").Total = xTRABAJADOR.SueldoDiario * xCONCEPTOS.Item("46").Cap2
                ElseIf xCONCEPTOS.Item("46").Cap3 <> 0 Then
                    ' If all three captured fields are zero, Total keeps its previous value, and
                    ' the split below is still applied to it.
                    xCONCEPTOS.Item("46").Total = xCONCEPTOS.Item("46").Cap3
                End If

                ' When the parameter equals 1, the whole total is taxed. Any other enabling value
                ' makes it fully exempt.
                xCONCEPTOS.Item("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, xCONCEPTOS.Item("46").Total)
                xCONCEPTOS.Item("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, xCONCEPTOS.Item("46").Total, 0)

            End If


        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets concept 50 from the first nonzero captured field and adds it to PGR1. It must therefore
    ''' run before the d_51 calculations that read PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            xCONCEPTOS = mCONCEPTOS

            If xCONCEPTOS.Item("50").Cap1 <> 0 Then
                xCONCEPTOS.Item("50").Total = xCONCEPTOS.Item("50").Cap1
            ElseIf xCONCEPTOS.Item("50").Cap2 <> 0 Then
                xCONCEPTOS.Item("50").Total = xCONCEPTOS.Item("50").Cap2
            ElseIf xCONCEPTOS.Item("50").Cap3 <> 0 Then
                xCONCEPTOS.Item("50").Total = xCONCEPTOS.Item("50").Cap3
            End If

            ' This adds to PGR1 even when no field was captured, in which case concept 50's
            ' existing Total is what gets added.
            xCONCEPTOS.Item("PGR1").Total += xCONCEPTOS.Item("50").Total

            xCONCEPTOS.Item("50").Exento = 0
            xCONCEPTOS.Item("50").Gravado = xCONCEPTOS.Item("50").Total - xCONCEPTOS.Item("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Works out an amount for concepts 31, 31C and 04A, each flagged with Reglamento 86, and
    ''' writes their sum into 51B, replacing any earlier value. Each amount is spread over a
    ''' notional monthly figure and added to the monthly base salary. The extra bracket result this
    ''' causes is turned into a rate, and that rate is applied to the full amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xCalculo As New CLS_IMPUESTOS
        Dim xCalculo1 As New CLS_IMPUESTOS
        Dim xCalculo2 As New CLS_IMPUESTOS

        Dim xConceptos As CLS_COLLECTION_CONCEPTOS

        Dim xSueldoFicticio As Double
        Dim xSueldoFicticio1 As Double

        Dim xISR As Double
        Dim xISR1 As Double
        Dim xISR2 As Double

        Dim xISP As Double


        Dim xDias As Integer
        Dim xSueldoBase As Double
        Dim xPtu As Double
        Dim xFactor As Double

        Try
            xConceptos = mCONCEPTOS

            ' The base uses the actual number of days in the month the period starts in, for
            ' example 31 for a period starting in January.
            xDias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            xSueldoBase = mTRABAJADOR.SueldoDiario * xDias

            ' Bracket result on the base salary alone. Each concept below compares against this
            ' reference value.
            xCalculo.CalculoReglamento113_(xSueldoBase)

            If xConceptos.Item("31").Reglamento = 86 Then

                xISP = xConceptos.Item("31").Total - xConceptos.Item("EX31").Total
                ' Worked example: a taxable amount of 3650 gives 3650 / 365 × 30.4 = 304. If the
                ' ISPT on the base is 1000 and on the base plus 304 is 1060, the factor is 60 /
                ' 304 ≈ 0.197, and the result is about 3650 × 0.197 ≈ 720.
                xSueldoFicticio = xISP / 365 * 30.4
                xSueldoFicticio1 = xSueldoBase + xSueldoFicticio
                'Autorizado a partir del 2008
                xCalculo1.CalculoReglamento113_(xSueldoFicticio1)

                xISR1 = xCalculo1.ISPT - xCalculo.ISPT

                ' A zero spread amount would make the factor divide by zero, so the result is
                ' forced to 0 instead.
                If xSueldoFicticio <> 0 Then
                    xFactor = xISR1 / xSueldoFicticio
                    xISR = xISP * xFactor
                Else
                    xISR = 0
                End If

            Else
                xISR = 0
            End If

            If xConceptos.Item("31C").Reglamento = 86 Then

                ' Unlike concept 31 above, 31C and 04A use their full total with no exempt part
                ' subtracted.
                xISP = xConceptos.Item("31C").Total
                xSueldoFicticio = xISP / 365 * 30.4
                xSueldoFicticio1 = xSueldoBase + xSueldoFicticio
                'Autorizado a partir del 2008
                xCalculo1.CalculoReglamento113_(xSueldoFicticio1)

                xISR1 = xCalculo1.ISPT - xCalculo.ISPT

                If xSueldoFicticio <> 0 Then
                    xFactor = xISR1 / xSueldoFicticio
                    xISR2 = xISP * xFactor
                Else
                    xISR2 = 0
                End If

            Else
                xISR2 = 0
            End If

            If xConceptos.Item("04A").Reglamento = 86 Then

                xISP = xConceptos.Item("04A").Total
                xSueldoFicticio = xISP / 365 * 30.4
                xSueldoFicticio1 = xSueldoBase + xSueldoFicticio

                xCalculo1.CalculoReglamento113_(xSueldoFicticio1)

                xISR1 = xCalculo1.ISPT - xCalculo.ISPT

                If xSueldoFicticio <> 0 Then
                    xFactor = xISR1 / xSueldoFicticio
                    xPtu = xISP * xFactor
                Else
                    xPtu = 0
                End If

            Else
                xPtu = 0
            End If

            ' Concept 51B is overwritten, so a later call to d_51B_REGLAMENTO_86_ or
            ' d_51B_AJUSTE_ISPT_ replaces this value.
            xConceptos.Item("51B").Total = xISR + xPtu + xISR2


        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Looks up the amount and the offsetting credit for the PGR1 total in the period's named
    ''' table, then posts the difference to 51 when positive or to 51A when negative. Captured
    ''' values override the result.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc
            Dim xconceptos As CLS_COLLECTION_CONCEPTOS
            Dim xPERIODO As CLS_PERIODO
            xTRABAJADOR = mTRABAJADOR
            xconceptos = mCONCEPTOS
            xPERIODO = mPERIODO

            Dim xExcedente As Double

            xExcedente = xCONCEPTOS.Item("PGR1").Total

            Dim xIspt As Double
            Dim xCredito As Double

            xIspt = 0
            xCredito = 0

            ' A zero or negative PGR1 skips both lookups and leaves the IMP1 and CRED totals at 0.
            If xExcedente > 0 Then
                xIspt = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, xExcedente)
                xCredito = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, xExcedente)
            End If


            xconceptos.Item("IMP1").Total = xIspt
            xconceptos.Item("CRED").Total = xCredito

            Dim xtotal As Double
            xtotal = xconceptos.Item("IMP1").Total - xconceptos.Item("CRED").Total

            ' For example, IMP1 500 and CRED 200 give 51 = 300 and 51A = 0, while IMP1 100 and
            ' CRED 250 give 51 = 0 and 51A = -150. A difference of exactly 0 assigns neither
            ' entry, so both keep their earlier values.
            If xtotal > 0 Then
                xCONCEPTOS.Item("51").Total = xtotal
                xCONCEPTOS.Item("51A").Total = 0
            ElseIf xtotal < 0 Then
                xCONCEPTOS.Item("51").Total = 0
                xCONCEPTOS.Item("51A").Total = xtotal
            End If

            ' A captured 51 clears 51A. If all of 51's captured fields are zero, the computed 51
            ' value stays.
            If xconceptos.Item("51").Capturado Then
                xCONCEPTOS.Item("51A").Total = 0

                If xconceptos.Item("51").Cap1 <> 0 Then
                    xCONCEPTOS.Item("51").Total = xconceptos.Item("51").Cap1
                ElseIf xconceptos.Item("51").Cap2 <> 0 Then
                    xCONCEPTOS.Item("51").Total = xconceptos.Item("51").Cap2
                ElseIf xconceptos.Item("51").Cap3 <> 0 Then
                    xCONCEPTOS.Item("51").Total = xconceptos.Item("51").Cap3
                End If

            End If

            ' This check runs last, so when both 51 and 51A are captured, 51A wins and 51 ends at
            ' 0.
            If xconceptos.Item("51A").Capturado Then
                xCONCEPTOS.Item("51").Total = 0

                If xconceptos.Item("51A").Cap1 <> 0 Then
                    xCONCEPTOS.Item("51A").Total = xconceptos.Item("51A").Cap1
                ElseIf xconceptos.Item("51A").Cap2 <> 0 Then
                    xCONCEPTOS.Item("51A").Total = xconceptos.Item("51A").Cap2
                ElseIf xconceptos.Item("51A").Cap3 <> 0 Then
                    xCONCEPTOS.Item("51A").Total = xconceptos.Item("51A").Cap3
                End If

            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Projects the period's PGR1 to a monthly figure, applies bracket tables 113 and 115, and
    ''' scales back to the days worked. After the first period of a month, it subtracts what earlier
    ''' periods of that month already posted, so IMP1 and CRED hold only this period's share. The
    ''' net result is then posted to 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim xinferior As Double
        Dim xcuota As Double
        Dim xcuota1 As Double

        Dim xporexcedente As Double
        Dim xImpuesto As Double

        Dim xExcedente As Double
        Dim xTotal As Double


        Dim xANUALES As CLS_COLLECTION_CONCEPTOS
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim xPERIODO As CLS_PERIODO

        Dim xTablaImpuestos113 As CLS_TABLAS_IMPUESTOS
        Dim xTablaImpuestos114 As CLS_TABLAS_IMPUESTOS
        Dim xTablaImpuestos115 As CLS_TABLAS_IMPUESTOS

        Dim xTRABAJADOR As CLS_TRABAJADORc

        Try
            xTRABAJADOR = mTRABAJADOR

            xCONCEPTOS = mCONCEPTOS
            xPERIODO = mPERIODO

            xANUALES = mANUALES

            '==
            Dim xTotalDias As Double
            ' xTotalDias holds this period's days, and xDias holds the days already accumulated
            ' this month from the annual collection. Both sums use the same four day concepts.
            xTotalDias = xCONCEPTOS.Item("DVIG").Total + xCONCEPTOS.Item("DVAC").Total + xCONCEPTOS.Item("DPEND").Total + xCONCEPTOS.Item("DPXP").Total
            Dim xDias As Double
            xDias = xANUALES.Item("DVIG").AcumuladoMensual + xANUALES.Item("DPEND").AcumuladoMensual + xANUALES.Item("DVAC").AcumuladoMensual + xANUALES.Item("DPXP").AcumuladoMensual
            If xPERIODO.IsMesInicio Then
                If xTotalDias > 0 Then
                    ' Worked example: a first period of 15 days with PGR1 6000 projects to 6000 /
                    ' 15 × 30.4166 ≈ 12166.64. A second 15-day period with another 6000 combines
                    ' as 12000 / 30 × 30.4166, giving the same figure.
                    xExcedente = xCONCEPTOS.Item("PGR1").Total / xTotalDias * 30.4166
                Else
                    xExcedente = 0
                End If
            Else
                '=== Excedente Mensual
                xExcedente = xCONCEPTOS.Item("PGR1").Total + xANUALES.Item("PGR1").AcumuladoMensual

                If xTotalDias + xDias <> 0 Then
                    xExcedente = xExcedente / (xTotalDias + xDias)
                    xExcedente = xExcedente * 30.4166
                Else
                    xExcedente = 0
                End If

            End If


            ' A captured PGR1 replaces the total and re-projects it using only this period's days,
            ' even in a period that is not the start of the month.
            If xCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                xCONCEPTOS.Item("PGR1").Total = xCONCEPTOS.Item("PGR1").Cap1
                xExcedente = xCONCEPTOS.Item("PGR1").Total / xTotalDias * 30.4166
            ElseIf xCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                xCONCEPTOS.Item("PGR1").Total = xCONCEPTOS.Item("PGR1").Cap2
                xExcedente = xCONCEPTOS.Item("PGR1").Total / xTotalDias * 30.4166
            ElseIf xCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                xCONCEPTOS.Item("PGR1").Total = xCONCEPTOS.Item("PGR1").Cap3
                xExcedente = xCONCEPTOS.Item("PGR1").Total / xTotalDias * 30.4166
            End If


            '===
            xTablaImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(xExcedente)
            xTablaImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(xExcedente)
            xTablaImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(xExcedente)
            '=====================================================================================
            xinferior = xTablaImpuestos113.LimiteInferior
            xcuota = xTablaImpuestos113.CuotaFija
            xporexcedente = xTablaImpuestos113.Excedente / 100


            ' Standard bracket formula, the excess over the lower limit times the percentage plus
            ' the fixed quota. For example, 12166.64 with a lower limit of 10000, a rate of 20 and
            ' a quota of 1000 gives 2166.64 × 0.2 + 1000 ≈ 1433.33.
            xImpuesto = (xExcedente - xinferior) * xporexcedente + xcuota

            If xPERIODO.IsMesInicio Then
                xCONCEPTOS.Item("IMP1").Total = xImpuesto / 30.4166 * xTotalDias
            Else
                ' Continuing the example, 1433.33 / 30.4166 × 30 ≈ 1413.7. Subtracting about 706.8
                ' already posted in the month's first period leaves roughly 706.9 for this period.
                xCONCEPTOS.Item("IMP1").Total = xImpuesto / 30.4166 * (xTotalDias + xDias) - xANUALES.Item("IMP1").AcumuladoMensual
            End If

            xcuota1 = xTablaImpuestos115.CuotaFija

            If xPERIODO.IsMesInicio Then
                ' The credit is only the fixed quota of table 115, scaled by days the same way as
                ' IMP1.
                xCONCEPTOS.Item("CRED").Total = xcuota1 / 30.4166 * xTotalDias
            Else
                xCONCEPTOS.Item("CRED").Total = xcuota1 / 30.4166 * (xTotalDias + xDias) - xANUALES.Item("CRED").AcumuladoMensual
            End If

            If xCONCEPTOS.Item("CRED").Cap1 <> 0 Then
                xCONCEPTOS.Item("CRED").Total = xCONCEPTOS.Item("CRED").Cap1
            ElseIf xCONCEPTOS.Item("CRED").Cap2 <> 0 Then
                xCONCEPTOS.Item("CRED").Total = xCONCEPTOS.Item("CRED").Cap2
            ElseIf xCONCEPTOS.Item("CRED").Cap3 <> 0 Then
                xCONCEPTOS.Item("CRED").Total = xCONCEPTOS.Item("CRED").Cap3
            End If

            xTotal = xCONCEPTOS.Item("IMP1").Total - xCONCEPTOS.Item("CRED").Total

            ' Here a difference of exactly 0 goes to the else branch, so 51 becomes 0 and 51A
            ' becomes 0, unlike d_51_ISPT_SegunTabla.
            If xTotal > 0 Then
                xCONCEPTOS.Item("51").Total = xTotal
                xCONCEPTOS.Item("51A").Total = 0
            Else
                xCONCEPTOS.Item("51").Total = 0
                xCONCEPTOS.Item("51A").Total = xTotal
            End If

            ' A captured 51 with all three fields zero reaches the final branch, which sets Total
            ' to Cap1, that is 0. A captured entry therefore always replaces the computed value
            ' here, and 51A is not cleared.
            If xCONCEPTOS.Item("51").Capturado Then
                If xCONCEPTOS.Item("51").Cap1 <> 0 Then
                    xCONCEPTOS.Item("51").Total = xCONCEPTOS.Item("51").Cap1
                ElseIf xCONCEPTOS.Item("51").Cap2 <> 0 Then
                    xCONCEPTOS.Item("51").Total = xCONCEPTOS.Item("51").Cap2
                ElseIf xCONCEPTOS.Item("51").Cap3 <> 0 Then
                    xCONCEPTOS.Item("51").Total = xCONCEPTOS.Item("51").Cap3
                ElseIf xCONCEPTOS.Item("51").Cap1 = 0 Then
                    xCONCEPTOS.Item("51").Total = xCONCEPTOS.Item("51").Cap1
                End If
            End If

            If xCONCEPTOS.Item("51A").Capturado Then
                If xCONCEPTOS.Item("51A").Cap1 <> 0 Then
                    xCONCEPTOS.Item("51A").Total = xCONCEPTOS.Item("51A").Cap1
                ElseIf xCONCEPTOS.Item("51A").Cap2 <> 0 Then
                    xCONCEPTOS.Item("51A").Total = xCONCEPTOS.Item("51A").Cap2
                ElseIf xCONCEPTOS.Item("51A").Cap3 <> 0 Then
                    xCONCEPTOS.Item("51A").Total = xCONCEPTOS.Item("51A").Cap3
                ElseIf xCONCEPTOS.Item("51A").Cap1 = 0 Then
                    xCONCEPTOS.Item("51A").Total = xCONCEPTOS.Item("51A").Cap1
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & xTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes 51B from concepts 30 and 21 when they are flagged with Reglamento 86, using a fixed
    ''' 30-day month instead of the calendar month. In special periods that are not Especial2, it
    ''' clears the regular 51, 51A, IMP1 and CRED results. That clearing holds only if those
    ''' calculations do not run again afterwards.
    ''' </summary>
    Public Overridable Function d_51B_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim xCalculo1 As New CLS_IMPUESTOS
        Dim xCalculo2 As New CLS_IMPUESTOS
        Dim xCalculo3 As New CLS_IMPUESTOS

        Dim xConceptos As CLS_COLLECTION_CONCEPTOS

        Dim xSueldoFicticio As Double
        Dim xSueldoFicticio1 As Double
        Dim xSueldoFicticio2 As Double

        Dim xISR As Double
        Dim xISR1 As Double
        Dim xISR2 As Double

        Dim xISP As Double
        Dim xISP1 As Double


        Dim xDias As Integer
        Dim xSueldoBase As Double
        Dim xFactor As Double

        Try
            Dim xTRABAJADOR As CLS_TRABAJADOR
            Dim xPERIODO As CLS_PERIODO

            xTRABAJADOR = mTRABAJADOR
            xConceptos = mCONCEPTOS
            xPERIODO = mPERIODO

            xDias = 30
            xSueldoBase = xTRABAJADOR.SueldoDiario * xDias

            xCalculo1.CalculoReglamento113_(xSueldoBase)

            If xConceptos.Item("30").Reglamento = 86 Then

                'Pedido "103"
                If xConceptos.Item("51B").Capturado Then
                    ' A captured 51B takes its Cap1 as is, even when it is 0.
                    xISR = xConceptos.Item("51B").Cap1
                ElseIf xConceptos.Item("51D").Capturado Then
                    ' A captured 51D supplies the amount directly, with negative values clamped to
                    ' 0. This mirrors d_51D_AjusteAnualIspt's handling of Cap1 but ignores Cap3.
                    If xConceptos.Item("51D").Cap1 < 0 Then
                        xISR = 0
                    Else
                        xISR = xConceptos.Item("51D").Cap1
                    End If
                Else


                    xISP = xConceptos.Item("30").Total - xConceptos.Item("EX30").Total
                    ' With 30 days, an amount of 3650 spreads to 3650 / 365 × 30 = 300 before
                    ' being added to the base.
                    xSueldoFicticio = xISP / 365 * xDias
                    xSueldoFicticio1 = xSueldoBase + xSueldoFicticio
                    'Autorizado a partir del 2008

                    xCalculo2.CalculoReglamento113_(xSueldoFicticio1)


                    xISR1 = xCalculo2.ISPT - xCalculo1.ISPT

                    If xSueldoFicticio <> 0 Then
                        xFactor = xISR1 / xSueldoFicticio
                        xISR = xISP * xFactor
                    Else
                        xISR = 0
                    End If

                End If

            Else
                xISR = 0
            End If

            ' Concept 21 has no captured override and is always computed from its taxable part
            ' when it is flagged.
            If xConceptos.Item("21").Reglamento = 86 Then
                xISP1 = xConceptos.Item("21").Total - xConceptos.Item("EX21").Total
                xSueldoFicticio1 = xISP1 / 365 * xDias
                xSueldoFicticio2 = xSueldoBase + xSueldoFicticio1


                xCalculo3.CalculoReglamento113_(xSueldoFicticio2)

                xISR1 = xCalculo3.ISPT - xCalculo1.ISPT

                If xSueldoFicticio1 <> 0 Then
                    xFactor = xISR1 / xSueldoFicticio1
                    xISR2 = xISP1 * xFactor
                Else
                    xISR2 = 0
                End If


            Else
                xISR2 = 0
            End If


            ' Overwrites 51B with the sum for concepts 30 and 21, replacing what
            ' d_51x_REGLAMENTO_86_PTU_ may have written.
            xConceptos.Item("51B").Total = xISR + xISR2

            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                xConceptos.Item("51A").Total = 0
                xConceptos.Item("51").Total = 0
                xConceptos.Item("IMP1").Total = 0
                xConceptos.Item("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_HYATTrm.d_51B_REGLAMENTO_86 : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets 51C either from the first nonzero captured field or by applying the base salary's
    ''' effective bracket rate to the PGR3 total.
    ''' </summary>
    Public Overridable Function d_51C_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim xSueldoBase As Double
        Dim xPac As Double
        Dim xDias As Integer
        Dim xCalculo As New CLS_IMPUESTOS
        Dim xFactor As Double = 0
        Dim xPAC1 As Double
        Try

            Dim xConcepto As CLS_CONCEPTO

            xConcepto = mCONCEPTOS.Item("51C")

            If xConcepto.Capturado Then
                If xConcepto.Cap1 <> 0 Then
                    xConcepto.Total = xConcepto.Cap1
                ElseIf xConcepto.Cap2 <> 0 Then
                    xConcepto.Total = xConcepto.Cap2
                ElseIf xConcepto.Cap3 <> 0 Then
                    xConcepto.Total = xConcepto.Cap3
                Else
                    xConcepto.Total = 0
                End If
            Else

                xDias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                xSueldoBase = mTRABAJADOR.SueldoDiario * xDias


                xCalculo.CalculoReglamento113_(xSueldoBase)

                ' Effective rate on a full month's salary. For example, a base of 9000 with an
                ' ISPT of 900 gives 0.1, so a PGR3 of 2000 yields 200.
                xFactor = xCalculo.ISPT / xSueldoBase

                xPac = mCONCEPTOS.Item("PGR3").Total
                xPAC1 = xPac * xFactor
                xConcepto.Total = xPAC1

            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Only a captured 51D changes the total. A nonzero Cap3 sets a fixed 0.01. Otherwise Cap1 is
    ''' used, with negatives clamped to 0. Uncaptured entries keep their existing Total.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim xCONCEPTO As CLS_CONCEPTO

            xCONCEPTO = mCONCEPTOS.Item("51D")

            If xCONCEPTO.Capturado Then
                If xCONCEPTO.Cap3 = 0 Then
                    If xCONCEPTO.Cap1 < 0 Then
                        xCONCEPTO.Total = 0
                    Else
                        xCONCEPTO.Total = xCONCEPTO.Cap1
                    End If
                Else
                    xCONCEPTO.Total = 1 / 100
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Applies the first nonzero captured field to 51B without checking Capturado. When all three
    ''' fields are zero, the value computed earlier by a regulation method is kept.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            xCONCEPTOS = mCONCEPTOS
            If xCONCEPTOS.Item("51B").Cap1 <> 0 Then
                xCONCEPTOS.Item("51B").Total = xCONCEPTOS.Item("51B").Cap1
            ElseIf xCONCEPTOS.Item("51B").Cap2 <> 0 Then
                xCONCEPTOS.Item("51B").Total = xCONCEPTOS.Item("51B").Cap2
            ElseIf xCONCEPTOS.Item("51B").Cap3 <> 0 Then
                xCONCEPTOS.Item("51B").Total = xCONCEPTOS.Item("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 51C from Cap1 when it is captured, ignoring Cap2 and Cap3. Otherwise it takes an
    ''' installment from each matching 51C saldo.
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
                    Dim xRestante As Double
                    For Each xSALDO As CLS_SALDOS In mSALDOS
                        If xSALDO.ClaveConcepto = "51C" Then
                            ' When the remaining balance stays positive, the installment is taken
                            ' and the rest is stored. For example, Saldo 1000 with Descuento 300
                            ' adds 300 and leaves 700. Saldo 200 with Descuento 300 adds the full
                            ' 200 and leaves 0.
                            xRestante = xSALDO.Saldo - xSALDO.Descuento
                            ' Adds to the existing Total, for example a value left by
                            ' d_51C_REGLAMENTO_79_. When several saldos match, their installments
                            ' add up, but Saldo keeps only the last one's remainder.
                            mCONCEPTOS.Item("51C").Total += IIf(xRestante > 0, xSALDO.Descuento, xSALDO.Saldo)
                            mCONCEPTOS.Item("51C").Saldo = IIf(xRestante > 0, xRestante, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
End Class
