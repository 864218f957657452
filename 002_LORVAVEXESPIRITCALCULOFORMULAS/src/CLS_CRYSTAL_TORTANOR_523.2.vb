' Calculates payroll earning concepts for one worker and period, reading captured inputs
' (Capturado, Cap1 to Cap3) from a concept collection keyed by code and writing Total, Exento and
' Gravado back into it. Exempt amounts are capped by the daily UMA or minimum wage from gPARAMS02,
' picked per concept by Exento_UMA and multiplied by a day count. For the vacation premium and
' year-end bonus that cap is reduced by the year's exempt accumulation. Companion entries such as
' EX21, EXEN and PGR2 collect exempt and taxable parts, and some formulas read totals that others
' produced, so call order matters. Errors are caught and shown in a message box.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MinetraCore.V52308
Imports MinetraLogic.V52308
Imports Procnasa.V52308.PROCNASADb

Partial Public Class CLS_CRYSTAL_TORTANOR_523 : Implements I_FORMULARIO

#Region " FORMULAS A PERCEPCIONES DE ESTA SECCION PROCNASA "
    '   ****************************************
    '   ******** DECLARA FORMULA  -   19    *******
    '   ****************************************
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Results are written into the shared collection, and the function itself sets no return
        ' value. There are two capture modes. Cap2 is a day count paid without eligibility checks,
        ' while Cap1 is a day count that must first pass the exclusion lists and the Sunday-rest
        ' check. Either way Total = days × SueldoDiario × PrimaDominical, and the exempt part is
        ' at most one daily UMA or minimum wage per day.
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xPERIODO As CLS_PERIODO
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            xTRABAJADOR = mTRABAJADOR
            xPERIODO = mPERIODO
            xCONCEPTOS = mCONCEPTOS

            ' When Capturado is set but Cap1 and Cap2 are both zero, neither inner branch runs and
            ' the concept's amounts stay exactly as they were.
            If xCONCEPTOS("19").Cap1 <> 0 Or xCONCEPTOS("19").Cap2 <> 0 Or xCONCEPTOS("19").Capturado Then
                If xCONCEPTOS("19").Cap2 <> 0 Then
                    xCONCEPTOS("19").Total = xCONCEPTOS("19").Cap2 * xTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    ' IIf evaluates both branches and returns Object, which is converted to Double
                    ' under Option Strict Off. Example: Cap2 = 2, SueldoDiario = 500 and
                    ' PrimaDominical = 0.25 give Total 250. With a daily limit of 100 the cap is
                    ' 200, so EX19 and Exento become 200 and Gravado becomes 50.
                    Dim dEXENTO_SALARIO As Double = IIf(xCONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    If xCONCEPTOS("19").Total > dEXENTO_SALARIO * xCONCEPTOS("19").Cap2 Then
                        xCONCEPTOS("EX19").Total = dEXENTO_SALARIO * xCONCEPTOS("19").Cap2
                        xCONCEPTOS("19").Exento = dEXENTO_SALARIO * xCONCEPTOS("19").Cap2
                        xCONCEPTOS("19").Gravado = xCONCEPTOS("19").Total - xCONCEPTOS("19").Exento
                    Else
                        xCONCEPTOS("EX19").Total = xCONCEPTOS("19").Total
                        xCONCEPTOS("19").Exento = xCONCEPTOS("19").Total
                        xCONCEPTOS("19").Gravado = xCONCEPTOS("19").Total - xCONCEPTOS("19").Exento
                    End If
                Else
                    If xCONCEPTOS("19").Cap1 <> 0 Then
                        ' Each exclusion list is a comma-delimited string. Wrapping the trimmed
                        ' key in commas makes it match whole entries only, so key 1 does not match
                        ' 10, and the list needs leading and trailing commas for its first and
                        ' last entries to be found. A match clears Capturado and leaves without
                        ' touching Total.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & xTRABAJADOR.TipoTrabajador.Trim & ",", CompareMethod.Binary) <> 0 Then
                            xCONCEPTOS("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & xTRABAJADOR.ClaveDepartamento.Trim & ",", CompareMethod.Binary) <> 0 Then
                            xCONCEPTOS("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & xTRABAJADOR.ClavePuesto.Trim & ",", CompareMethod.Binary) <> 0 Then
                            xCONCEPTOS("19").Capturado = False
                            Exit Function
                        End If
                        ' Workers with Sunday as either rest day get no premium. The test is an
                        ' exact, case-sensitive match against the uppercase word.
                        If xTRABAJADOR.Descanso1.Trim = "DOMINGO" Or xTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            xCONCEPTOS("19").Capturado = False
                            Exit Function
                        End If
                        ' Same computation and exempt split as the Cap2 branch, now based on the
                        ' Cap1 days once the worker has passed every exclusion.
                        xCONCEPTOS("19").Total = xCONCEPTOS("19").Cap1 * xTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim dEXENTO_SALARIO2 As Double = IIf(xCONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If xCONCEPTOS("19").Total > dEXENTO_SALARIO2 * xCONCEPTOS("19").Cap1 Then
                            xCONCEPTOS("EX19").Total = dEXENTO_SALARIO2 * xCONCEPTOS("19").Cap1
                            xCONCEPTOS("19").Exento = dEXENTO_SALARIO2 * xCONCEPTOS("19").Cap1
                            xCONCEPTOS("19").Gravado = xCONCEPTOS("19").Total - xCONCEPTOS("19").Exento
                        Else
                            xCONCEPTOS("EX19").Total = xCONCEPTOS("19").Total
                            xCONCEPTOS("19").Exento = xCONCEPTOS("19").Total
                            xCONCEPTOS("19").Gravado = xCONCEPTOS("19").Total - xCONCEPTOS("19").Exento
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    '   ****************************************
    '   ******** DECLARA FORMULA  -   20   *******
    '   ****************************************
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' For vacation pay, a captured nonzero Cap1 is paid as days × SueldoDiario. A captured
        ' concept with Cap1 zero takes Cap2 as a ready amount. An uncaptured concept falls back to
        ' the day count held in DVAC.Total. Example: DVAC.Total = 6 and SueldoDiario = 400 give
        ' Total 2400 and Cap1 6.
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            xTRABAJADOR = mTRABAJADOR
            xCONCEPTOS = mCONCEPTOS

            If xCONCEPTOS("20").Capturado Then
                If xCONCEPTOS("20").Cap1 <> 0 Then
                    xCONCEPTOS("20").Total = xCONCEPTOS("20").Cap1 * xTRABAJADOR.SueldoDiario
                    ' The captured day count is copied into DVAC.Cap1 so the vacation day entry
                    ' reflects the days actually paid.
                    xCONCEPTOS("DVAC").Cap1 = xCONCEPTOS("20").Cap1
                Else
                    xCONCEPTOS("20").Total = xCONCEPTOS("20").Cap2
                End If
            Else
                ' With DVAC.Total zero or negative nothing is recomputed, and Total keeps whatever
                ' it already held, which still receives the taxable split below.
                If xCONCEPTOS("DVAC").Total > 0 Then
                    xCONCEPTOS("20").Total = xTRABAJADOR.SueldoDiario * xCONCEPTOS("DVAC").Total
                    xCONCEPTOS("20").Cap1 = xCONCEPTOS("DVAC").Total
                End If
            End If

            ' Vacation pay is treated as fully taxable, so Gravado always ends up equal to Total.
            xCONCEPTOS("20").Exento = 0 '100% gravado
            xCONCEPTOS("20").Gravado = xCONCEPTOS("20").Total - xCONCEPTOS("20").Exento
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    '   ****************************************
    '   ******** DECLARA FORMULA  -  20F  *******
    '   ****************************************
    Function p_20F_VACACIONES_ANTICIPADAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Advance vacations mirror the regular vacation formula, with DVAA in place of DVAC as
        ' both the source and the destination of the day count. The amount is fully taxable.
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If xCONCEPTOS("20F").Capturado Then
                If xCONCEPTOS("20F").Cap1 <> 0 Then
                    xCONCEPTOS("20F").Total = xCONCEPTOS("20F").Cap1 * xTRABAJADOR.SueldoDiario
                    xCONCEPTOS("DVAA").Cap1 = xCONCEPTOS("20F").Cap1
                Else
                    xCONCEPTOS("20F").Total = xCONCEPTOS("20F").Cap2
                End If
            Else
                ' Only a positive DVAA day count triggers the fallback; otherwise the previous
                ' Total stands and is split as fully taxable.
                If xCONCEPTOS("DVAA").Total > 0 Then
                    xCONCEPTOS("20F").Total = xTRABAJADOR.SueldoDiario * xCONCEPTOS("DVAA").Total
                    xCONCEPTOS("20F").Cap1 = xCONCEPTOS("DVAA").Total
                End If
            End If

            xCONCEPTOS("20F").Exento = 0 '100% gravado
            xCONCEPTOS("20F").Gravado = xCONCEPTOS("20F").Total - xCONCEPTOS("20F").Exento
        Catch ex As Exception
            MessageBox.Show("p_20F_VACACIONES_ANTICIPADAS: " & ex.Message)
        End Try
    End Function

    '   ****************************************
    '   ******** DECLARA FORMULA  -  20C  *******
    '   ****************************************
    Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Unlike the vacation formulas, a captured Cap1 here is the amount itself, not a day
        ' count. Uncaptured, the day count comes from SEPVA.Total, which must already be filled,
        ' and is stored in Cap1. For example, 1 day at SueldoDiario 400 gives 400. The result is
        ' fully taxable.
        Try

            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xPERIODO As CLS_PERIODO = mPERIODO

            If xCONCEPTOS.Item("20C").Capturado Then
                xCONCEPTOS.Item("20C").Total = xCONCEPTOS.Item("20C").Cap1
            Else

                Dim dSEPVA As Double = xCONCEPTOS.Item("SEPVA").Total
                xCONCEPTOS.Item("20C").Cap1 = dSEPVA
                xCONCEPTOS.Item("20C").Total = dSEPVA * xTRABAJADOR.SueldoDiario
            End If

            xCONCEPTOS("20C").Exento = 0   '100% GRAVADO
            xCONCEPTOS("20C").Gravado = xCONCEPTOS("20C").Total - xCONCEPTOS("20C").Exento

        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try
    End Function


    '   ****************************************
    '   ******** DECLARA FORMULA  -  21     *******
    '   ****************************************
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Dispatches the vacation premium. A captured concept is settled here: Cap1 days ×
        ' SueldoDiario × f_pvaca percent, else Cap2 as an amount, else zero. Its exempt part is
        ' capped at 15 daily UMA or minimum wages with no annual accumulation applied. An
        ' uncaptured concept is handed to one of three methods chosen by
        ' gPARAMS02.TipoPrimaVacacional, and any other value leaves it untouched. Only those three
        ' methods add EX21 into EXEN.
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xPERIODO As CLS_PERIODO
        Dim xANUAL As CLS_COLLECTION_CONCEPTOS
        Try
            xCONCEPTOS = mCONCEPTOS
            xTRABAJADOR = mTRABAJADOR
            xPERIODO = mPERIODO
            xANUAL = mCONCEPTOSANUALES

            ' Example: a daily limit of 100 gives an exemption cap of 1500.
            Dim dEXENTO_SALARIO As Double = IIf(xCONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If xCONCEPTOS("21").Capturado Then
                If xCONCEPTOS("21").Cap1 <> 0 Then
                    ' f_pvaca is a percentage, so 6 days at 400 with f_pvaca 25 gives 600.
                    xCONCEPTOS("21").Total = xCONCEPTOS("21").Cap1 * xTRABAJADOR.SueldoDiario * (xTRABAJADOR.f_pvaca / 100)
                ElseIf xCONCEPTOS("21").Cap2 <> 0 Then
                    xCONCEPTOS("21").Total = xCONCEPTOS("21").Cap2
                Else
                    xCONCEPTOS("21").Total = 0
                End If
                ' EX21 is reset first so a zero total leaves no earlier exempt amount in it;
                ' Exento and Gravado are not reset in that case.
                xCONCEPTOS("EX21").Total = 0
                If xCONCEPTOS("21").Total <> 0 Then
                    ' With the 1500 cap, a total of 600 is fully exempt, while a total of 2000
                    ' splits into 1500 exempt and 500 taxable.
                    If dEXENTO_SALARIO > xCONCEPTOS("21").Total Then
                        xCONCEPTOS("EX21").Total = xCONCEPTOS("21").Total
                        xCONCEPTOS("21").Exento = xCONCEPTOS("21").Total
                        xCONCEPTOS("21").Gravado = xCONCEPTOS("21").Total - xCONCEPTOS("21").Exento
                    Else
                        xCONCEPTOS("EX21").Total = dEXENTO_SALARIO
                        xCONCEPTOS("21").Exento = dEXENTO_SALARIO
                        xCONCEPTOS("21").Gravado = xCONCEPTOS("21").Total - xCONCEPTOS("21").Exento
                    End If
                End If
            Else
                ' The mode letters are compared exactly and without Trim, so only the uppercase
                ' single letters select a branch.
                If gPARAMS02.TipoPrimaVacacional = "P" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(xTRABAJADOR, xPERIODO, xCONCEPTOS, xANUAL)
                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(xTRABAJADOR, xPERIODO, xCONCEPTOS, xANUAL)
                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(xTRABAJADOR, xPERIODO, xCONCEPTOS, xANUAL)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    '   ****************************************
    '   ******* FORMULA  -   21 PROPORCIONAL *******
    '   ****************************************
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' In proportional mode the premium follows the vacation paid this period. Uncaptured,
        ' Total = (20.Total + 20A.Total) × f_pvaca / 100 and Cap1 becomes their combined days, so
        ' concepts 20 and 20A must be computed first. Captured, the method uses Cap1 days, then a
        ' Cap2 amount, then a Cap3 percentage of that vacation pay, in that order.
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xPERIODO As CLS_PERIODO
        Dim xANUAL As CLS_COLLECTION_CONCEPTOS
        Dim xCONCEPTO As CLS_CONCEPTO
        Try
            xCONCEPTOS = mCONCEPTOS
            xTRABAJADOR = mTRABAJADOR
            xPERIODO = mPERIODO
            xANUAL = mCONCEPTOSANUALES

            Dim dEXENTO_SALARIO As Double = IIf(xCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            Dim dEXENTO_SALARIO_ANUAL As Double

            If xCONCEPTOS.Item("21").Capturado Then
                If xCONCEPTOS.Item("21").Cap1 <> 0 Then
                    xCONCEPTOS.Item("21").Total = xCONCEPTOS.Item("21").Cap1 * xTRABAJADOR.SueldoDiario * (xTRABAJADOR.f_pvaca / 100)
                ElseIf xCONCEPTOS.Item("21").Cap2 <> 0 Then
                    xCONCEPTOS.Item("21").Total = xCONCEPTOS.Item("21").Cap2
                ElseIf xCONCEPTOS.Item("21").Cap3 <> 0 Then
                    ' Cap3 is a percentage of vacation pay: 2400 of vacation with Cap3 25 gives
                    ' 600.
                    xCONCEPTOS.Item("21").Total = ((xCONCEPTOS.Item("20").Total + xCONCEPTOS.Item("20A").Total) * (xCONCEPTOS.Item("21").Cap3 / 100))
                Else
                    xCONCEPTOS.Item("21").Total = 0
                End If
            Else
                ' Example: 20.Total 2400, 20A.Total 0 and f_pvaca 25 give a premium of 600.
                xCONCEPTOS.Item("21").Total = ((xCONCEPTOS.Item("20").Total + xCONCEPTOS.Item("20A").Total) * (xTRABAJADOR.f_pvaca / 100))
                xCONCEPTOS.Item("21").Cap1 = xCONCEPTOS.Item("20").Cap1 + xCONCEPTOS.Item("20A").Cap1
            End If

            ' When annual accumulations are available, the exemption is what remains of the yearly
            ' 15-day cap. That is the full cap in the first period of the year, and otherwise the
            ' cap minus EX21's AcumuladoAnual, floored at zero.
            If Not mCONCEPTOSANUALES Is Nothing Then
                xCONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                If mPERIODO.IsAnioInicio Then
                    dEXENTO_SALARIO_ANUAL = dEXENTO_SALARIO
                Else
                    ' Equality is tested on the string forms, so values that print the same count
                    ' as an exhausted cap even if the underlying doubles differ slightly.
                    If dEXENTO_SALARIO.ToString = xCONCEPTO.AcumuladoAnual.ToString Then
                        dEXENTO_SALARIO_ANUAL = 0
                    Else
                        ' Example: a cap of 1500 with 1200 already exempted leaves 300, so a
                        ' premium of 600 splits into 300 exempt and 300 taxable.
                        dEXENTO_SALARIO_ANUAL = dEXENTO_SALARIO - xCONCEPTO.AcumuladoAnual
                    End If
                End If

                If dEXENTO_SALARIO_ANUAL < 0 Then
                    dEXENTO_SALARIO_ANUAL = 0
                End If

                If dEXENTO_SALARIO_ANUAL > xCONCEPTOS.Item("21").Total Then
                    xCONCEPTOS.Item("EX21").Total = xCONCEPTOS.Item("21").Total
                    xCONCEPTOS.Item("21").Exento = xCONCEPTOS.Item("21").Total
                    xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                Else
                    ' A remaining cap of exactly zero makes the whole premium taxable.
                    If dEXENTO_SALARIO_ANUAL > 0 Then
                        xCONCEPTOS.Item("EX21").Total = dEXENTO_SALARIO_ANUAL
                        xCONCEPTOS.Item("21").Exento = dEXENTO_SALARIO_ANUAL
                        xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                    Else
                        xCONCEPTOS.Item("EX21").Total = 0
                        xCONCEPTOS.Item("21").Exento = 0
                        xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                    End If
                End If
            Else
                ' Without annual data, the full 15-day cap is applied to this payment alone.
                If dEXENTO_SALARIO > xCONCEPTOS.Item("21").Total And xCONCEPTOS.Item("21").Total >= 0 Then
                    xCONCEPTOS.Item("EX21").Total = xCONCEPTOS.Item("21").Total
                    xCONCEPTOS.Item("PGR1").Total += xCONCEPTOS.Item("21").Total - dEXENTO_SALARIO
                    xCONCEPTOS.Item("21").Exento = xCONCEPTOS.Item("21").Total
                    xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                Else
                    xCONCEPTOS.Item("EX21").Total = dEXENTO_SALARIO
                    xCONCEPTOS.Item("21").Exento = dEXENTO_SALARIO
                    xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                End If
            End If

            ' EXEN accumulates with +=, so this method must run once per calculation or the exempt
            ' amount is counted twice.
            xCONCEPTOS.Item("EXEN").Total += xCONCEPTOS.Item("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    '   ****************************************
    '   ******* FORMULA  -   21 ANIVERSARIO *******
    '   ****************************************
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' In anniversary mode the premium is paid once, in the period whose window contains the
        ' worker's hiring anniversary within the fiscal year. The amount is f_vaca days ×
        ' SueldoDiario × f_pvaca percent. The exempt split follows the same annual-cap rules as
        ' proportional mode.
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xPERIODO As CLS_PERIODO
        Dim xANUAL As CLS_COLLECTION_CONCEPTOS
        Dim xCONCEPTO As CLS_CONCEPTO
        Try
            Dim xFECHA_INGRESO As Date
            Dim xANIVERSARIOS As Double
            Dim xDIASxANIVERSARIOS As Integer = 0
            Dim xPORCPRIMA_VACACIONAL As Integer = 0
            Dim dEXENTO_SALARIO_ANUAL As Double
            Dim dEXENTO_UMA As Double

            xCONCEPTOS = mCONCEPTOS
            xTRABAJADOR = mTRABAJADOR
            xPERIODO = mPERIODO
            xANUAL = mCONCEPTOSANUALES

            'EXENTO SIGUE SIENDO 15 UMAS, SI EXENTO_UMA
            dEXENTO_UMA = IIf(xCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            ' An unset FechaIngreso compares equal to Nothing (the default date), so FechaAlta is
            ' used instead.
            xFECHA_INGRESO = IIf(xTRABAJADOR.FechaIngreso = Nothing, xTRABAJADOR.FechaAlta, xTRABAJADOR.FechaIngreso)

            '   SI NO ES BISIESTO Y SI ES DIA 29 DE FEBRERO
            If xPERIODO.IsBisiesto = False And xFECHA_INGRESO.Day.ToString = "29" And xFECHA_INGRESO.Month.ToString = "2" Then
                ' Moving a February 29 hire date back one day when the period is not flagged as
                ' leap keeps the New Date below from receiving a day that does not exist in that
                ' year.
                xFECHA_INGRESO = xFECHA_INGRESO.AddDays(-1)
            End If

            ' The anniversary and the month bounds below are built as dates from their parts,
            ' so they do not depend on the culture's date order.
            Dim xFECHAINGRESOaPERIODO As Date = New Date(xPERIODO.Ejercicio, xFECHA_INGRESO.Month, xFECHA_INGRESO.Day)
            Dim xFECHA_INICIAL As Date
            Dim xFECHA_FINAL As Date
            Dim xPAGA_PRIMA_PERIODO As Boolean = False

            ' Frequency PA uses the period's own dates and always allows payment in it. IM and FM
            ' use the whole accumulation month but pay only in its first or last period
            ' respectively. Any other value leaves the window at the default date with payment
            ' disabled, so no premium is computed.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then    '   PAGA EN CUALQUIER PERIODO DIFERENTE A MENSUAL
                xFECHA_INICIAL = xPERIODO.FechaInicial
                xFECHA_FINAL = xPERIODO.FechaFinal
                xPAGA_PRIMA_PERIODO = True
            End If

            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                xFECHA_INICIAL = New Date(xPERIODO.Ejercicio, xPERIODO.MesAcumula, 1)
                xFECHA_FINAL = New Date(xPERIODO.Ejercicio, xPERIODO.MesAcumula, xPERIODO.Dias_Mes)
                If xPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    xPAGA_PRIMA_PERIODO = True
                End If
                If xPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    xPAGA_PRIMA_PERIODO = True
                End If
            End If

            ' xPORCPRIMA_VACACIONAL is an Integer, so a fractional f_pvaca is rounded on
            ' assignment.
            xDIASxANIVERSARIOS = mTRABAJADOR.f_vaca '   SE MANDA LLAMAR SI NO HAY ALTERACION DE DIAS
            xPORCPRIMA_VACACIONAL = mTRABAJADOR.f_pvaca

            ' Pays only when the worker was hired before the window start and this year's
            ' anniversary falls inside the window, both ends inclusive. A hire within the same
            ' fiscal year has an anniversary equal to the hire date, so it can never satisfy both
            ' tests.
            If xPAGA_PRIMA_PERIODO And xFECHA_INGRESO < xFECHA_INICIAL And xFECHA_INICIAL <= xFECHAINGRESOaPERIODO And xFECHA_FINAL >= xFECHAINGRESOaPERIODO Then

                '   PRIMERO CALCULA LOS ANIVERSARIOS DESDE LA FECHA DE INGRESO A LA FECHA INICIAL 
                '   xFECHA_INICIAL = FECHA DE LA BASE PERIODO EJERCICIO
                ' xFECHA_INGRESO = LA FECHA DE INGRESO AL GUARDAR TRABAJADOR, NO ES FECHA ALTA
                xANIVERSARIOS = DateDiff(DateInterval.Day, xFECHA_INGRESO, xPERIODO.FechaInicial.AddMonths(-2)) / 365
                xANIVERSARIOS = Decimal.Truncate(xANIVERSARIOS)
                xANIVERSARIOS += 1
                ' Example: f_vaca 12, SueldoDiario 400 and f_pvaca 25 give 1200, and Cap1 records
                ' the 12 days.
                xCONCEPTOS("21").Total = xDIASxANIVERSARIOS * xTRABAJADOR.SueldoDiario * (xPORCPRIMA_VACACIONAL / 100)
                xCONCEPTOS("21").Cap1 = xDIASxANIVERSARIOS

                ' Same annual-cap logic as proportional mode. With a 1500 cap and 1500 already
                ' exempted, the remainder is zero and all 1200 is taxable.
                If Not mCONCEPTOSANUALES Is Nothing Then
                    xCONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                    If mPERIODO.IsAnioInicio Then
                        dEXENTO_SALARIO_ANUAL = dEXENTO_UMA
                    Else
                        If dEXENTO_UMA.ToString.Trim = xCONCEPTO.AcumuladoAnual.ToString.Trim Then
                            dEXENTO_SALARIO_ANUAL = 0
                        Else
                            dEXENTO_SALARIO_ANUAL = dEXENTO_UMA - xCONCEPTO.AcumuladoAnual
                        End If
                    End If

                    If dEXENTO_SALARIO_ANUAL < 0 Then
                        dEXENTO_SALARIO_ANUAL = 0
                    End If

                    If dEXENTO_SALARIO_ANUAL > xCONCEPTOS.Item("21").Total Then
                        xCONCEPTOS.Item("EX21").Total = xCONCEPTOS.Item("21").Total
                        xCONCEPTOS.Item("21").Exento = xCONCEPTOS.Item("21").Total
                        xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                    Else
                        If dEXENTO_SALARIO_ANUAL > 0 Then
                            xCONCEPTOS.Item("EX21").Total = dEXENTO_SALARIO_ANUAL
                            xCONCEPTOS.Item("21").Exento = dEXENTO_SALARIO_ANUAL
                            xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                        Else
                            xCONCEPTOS.Item("EX21").Total = 0
                            xCONCEPTOS.Item("21").Exento = 0
                            xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                        End If
                    End If
                Else
                    If dEXENTO_UMA > xCONCEPTOS.Item("21").Total And xCONCEPTOS.Item("21").Total >= 0 Then
                        xCONCEPTOS.Item("EX21").Total = xCONCEPTOS.Item("21").Total
                        xCONCEPTOS.Item("PGR1").Total += xCONCEPTOS.Item("21").Total - dEXENTO_UMA
                        xCONCEPTOS.Item("21").Exento = xCONCEPTOS.Item("21").Total
                        xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                    Else
                        xCONCEPTOS.Item("EX21").Total = dEXENTO_UMA
                        xCONCEPTOS.Item("21").Exento = dEXENTO_UMA
                        xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                    End If
                End If
            End If
            ' This runs whether or not the anniversary branch paid, adding whatever EX21 currently
            ' holds into EXEN.
            xCONCEPTOS.Item("EXEN").Total += xCONCEPTOS.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    '   ****************************************
    '   ******* FORMULA  - 21 CAPTURADA     ******
    '   ****************************************
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' In captured mode, when the concept is captured or Cap3 is nonzero, Cap1 days ×
        ' SueldoDiario × Cap2 percent is used if both are set, and otherwise Cap3 is the amount.
        ' For example, 10 days at 400 and 25 percent give 1000. In any other case Total keeps its
        ' current value and is still split.
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xPERIODO As CLS_PERIODO = mPERIODO
            Dim xANUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim xCONCEPTO As CLS_CONCEPTO
            Dim dEXENTO_SALARIO As Double = IIf(xCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            Dim dEXENTO_SALARIO_ANUAL As Double
            If xCONCEPTOS.Item("21").Capturado Or xCONCEPTOS.Item("21").Cap3 <> 0 Then
                If xCONCEPTOS.Item("21").Cap1 <> 0 AndAlso xCONCEPTOS.Item("21").Cap2 <> 0 Then
                    xCONCEPTOS.Item("21").Total = xCONCEPTOS.Item("21").Cap1 * xTRABAJADOR.SueldoDiario * (xCONCEPTOS.Item("21").Cap2 / 100)
                Else
                    xCONCEPTOS.Item("21").Total = xCONCEPTOS.Item("21").Cap3
                End If
            End If
            ' Here the remaining cap is simply the cap minus AcumuladoAnual with no
            ' string-equality shortcut, and a negative remainder is floored to zero just below.
            If Not mCONCEPTOSANUALES Is Nothing Then
                xCONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                If mPERIODO.IsAnioInicio Then
                    dEXENTO_SALARIO_ANUAL = dEXENTO_SALARIO
                Else
                    dEXENTO_SALARIO_ANUAL = dEXENTO_SALARIO - xCONCEPTO.AcumuladoAnual
                End If

                If dEXENTO_SALARIO_ANUAL < 0 Then
                    dEXENTO_SALARIO_ANUAL = 0
                End If

                If dEXENTO_SALARIO_ANUAL > xCONCEPTOS.Item("21").Total Then
                    xCONCEPTOS.Item("EX21").Total = xCONCEPTOS.Item("21").Total
                    xCONCEPTOS.Item("21").Exento = xCONCEPTOS.Item("21").Total
                    xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                Else
                    If dEXENTO_SALARIO_ANUAL > 0 Then
                        xCONCEPTOS.Item("EX21").Total = dEXENTO_SALARIO_ANUAL
                        xCONCEPTOS.Item("21").Exento = dEXENTO_SALARIO_ANUAL
                        xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                    Else
                        xCONCEPTOS.Item("EX21").Total = 0
                        xCONCEPTOS.Item("21").Exento = 0
                        xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                    End If
                End If
            Else
                If dEXENTO_SALARIO > xCONCEPTOS.Item("21").Total And xCONCEPTOS.Item("21").Total >= 0 Then
                    xCONCEPTOS.Item("EX21").Total = xCONCEPTOS.Item("21").Total
                    xCONCEPTOS.Item("21").Exento = xCONCEPTOS.Item("21").Total
                    xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                Else
                    xCONCEPTOS.Item("EX21").Total = dEXENTO_SALARIO
                    xCONCEPTOS.Item("21").Exento = dEXENTO_SALARIO
                    xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                End If
            End If
            xCONCEPTOS.Item("EXEN").Total += xCONCEPTOS.Item("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    '   ****************************************
    '   ******** DECLARA FORMULA  -   22    *******
    '   ****************************************
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' For the productivity bonus, a captured Cap1 is the amount itself; uncaptured, Total
        ' stays as set elsewhere. Nothing is exempt.
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If xCONCEPTOS.Item("22").Capturado Then
                xCONCEPTOS.Item("22").Total = xCONCEPTOS.Item("22").Cap1
            End If
            xCONCEPTOS.Item("22").Exento = 0
            xCONCEPTOS.Item("22").Gravado = xCONCEPTOS.Item("22").Total - xCONCEPTOS.Item("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    '   ****************************************
    '   ******* FORMULA  -   OTRAS PERCEPCIONES
    '   ****************************************
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Other earnings follow the productivity-bonus pattern: a captured Cap1 is the amount and
        ' nothing is exempt.
        Try

            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If xCONCEPTOS.Item("29").Capturado Then
                xCONCEPTOS.Item("29").Total = xCONCEPTOS.Item("29").Cap1
            End If
            xCONCEPTOS.Item("29").Exento = 0 '100% gravado
            xCONCEPTOS.Item("29").Gravado = xCONCEPTOS.Item("29").Total - xCONCEPTOS.Item("29").Exento

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    '   ****************************************
    '   ******** DECLARA FORMULA  -   30    *******
    '   ****************************************
    Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes the year-end bonus and is overridable, so a derived formula class can replace
        ' it. Total is Cap1 days × SueldoDiario whether or not the concept is captured, and a
        ' captured Cap2 amount is used when Cap1 is zero. The exemption is 30 daily UMA or minimum
        ' wages minus what EX30 has accumulated this year, floored at zero. mANUALES must hold an
        ' EX30 entry for the split to run.
        Try

            If mCONCEPTOS("30").Capturado Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' Example: a daily limit of 100 gives a yearly cap of 3000, and with 1000 already
            ' exempted, 2000 remains.
            Dim dEXENTO_SALARIO As Double = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            If CStr(dEXENTO_SALARIO) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                dEXENTO_SALARIO = 0
            Else
                dEXENTO_SALARIO = dEXENTO_SALARIO - mANUALES("EX30").AcumuladoAnual
            End If
            dEXENTO_SALARIO = IIf(dEXENTO_SALARIO <= 0, 0, dEXENTO_SALARIO)

            ' Continuing the example, a bonus of 5000 gives EX30 2000 and Gravado 3000, and adds
            ' 3000 to PGR2. A bonus under the remaining cap is wholly exempt and adds zero to
            ' PGR2.
            If mCONCEPTOS("30").Total > dEXENTO_SALARIO Then
                mCONCEPTOS("EX30").Total = dEXENTO_SALARIO
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = dEXENTO_SALARIO
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
