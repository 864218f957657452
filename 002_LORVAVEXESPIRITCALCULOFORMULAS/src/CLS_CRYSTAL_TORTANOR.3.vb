' Computes payroll concepts 19, 20, 20F, 20C, 21, 22, 29 and 30 for one worker and period, and
' splits each amount into exempt and taxable parts. The methods share state only through the
' concept collection passed in: they read captured inputs (Capturado, Cap1 to Cap3) and companion
' keys such as DVAC, DVAA, SEPVA, 20 and 20A, and they write Total, Exento, Gravado and the
' tracking keys EX19, EX21, EX30, EXEN, PGR1 and PGR2. Exemption caps come from gPARAMS02 as the
' daily UMA or the minimum wage times a day count, reduced by annual accumulations when an annual
' collection is given. Call order matters because concept 21 in proportional mode reads the
' finished totals of 20 and 20A. Each method catches its own exception, shows it in a message box
' and does not rethrow, and no method sets its Object result.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.BD


Partial Public Class CLS_CRYSTAL_TORTANOR
    Implements I_FORMULARIO


#Region "********************* DECLARACION DE VARIABLES *********************"

    ''' <summary>
    ''' Computes concept 19 from a count of days. When Cap2 is set, that count is paid directly.
    ''' Otherwise Cap1 is paid only if the worker passes the exclusion lists and the rest-day check.
    ''' The exempt part is capped at one daily UMA or one minimum wage per day paid.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xPERIODO As CLS_PERIODO = mPERIODO
            Dim mcPrimaDom As Double
            Dim mcSMG As Double
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Nothing was captured, so the concept is left exactly as it came in.
            If xCONCEPTOS.Item("19").Cap1 = 0 And xCONCEPTOS.Item("19").Cap2 = 0 And xCONCEPTOS.Item("19").Capturado = False Then
                Exit Function
            End If

            'TORTANOR
            'Si existe Domingo en autorizados se pagara como si fuera imprespagado
            If xCONCEPTOS.Item("19").Cap2 <> 0 Then
                ' This path uses Cap2 as the day count and returns before the exclusion lists and
                ' the rest-day check below, so none of those checks applies to it. Example:
                ' Cap2=2, SueldoDiario=300, PrimaDominical=0.25 gives a Total of 150.
                xCONCEPTOS.Item("19").Total = xCONCEPTOS.Item("19").Cap2 * xTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                ' The per-day cap is the daily UMA when the concept's Exento_UMA flag is set, and
                ' the minimum wage otherwise.
                mcSMG = IIf(xCONCEPTOS.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' The cap scales with the number of days. With a per-day cap of 100 and Cap2=2,
                ' the limit is 200, so the Total of 150 above is fully exempt and Gravado is 0. A
                ' Total of 250 would split into 200 exempt and 50 taxable.
                If xCONCEPTOS.Item("19").Total > (mcSMG * xCONCEPTOS.Item("19").Cap2) Then
                    xCONCEPTOS.Item("EX19").Total = (mcSMG * xCONCEPTOS.Item("19").Cap2)
                    xCONCEPTOS.Item("19").Exento = (mcSMG * xCONCEPTOS.Item("19").Cap2)
                    xCONCEPTOS.Item("19").Gravado = (xCONCEPTOS.Item("19").Total - xCONCEPTOS.Item("19").Exento)
                Else
                    xCONCEPTOS.Item("EX19").Total = xCONCEPTOS.Item("19").Total
                    xCONCEPTOS.Item("19").Exento = xCONCEPTOS.Item("19").Total
                    xCONCEPTOS.Item("19").Gravado = (xCONCEPTOS.Item("19").Total - xCONCEPTOS.Item("19").Exento)
                End If
                Exit Function
            End If

            ' Without a Cap1 day count there is nothing to pay, and the jump to SALE leaves Total
            ' untouched.
            If xCONCEPTOS.Item("19").Cap1 = 0 Then
                GoTo SALE
            End If

            ' Each exclusion setting must be a comma-delimited list with a leading and a trailing
            ' comma. The code is wrapped in commas before the search, so ",A,B," matches "A" but
            ' not "AB". A match clears Capturado and leaves Total untouched.
            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," + xTRABAJADOR.TipoTrabajador.Trim + ",") <> 0 Then
                xCONCEPTOS.Item("19").Capturado = False
                GoTo SALE
            End If

            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," + xTRABAJADOR.ClaveDepartamento.Trim + ",") <> 0 Then
                xCONCEPTOS.Item("19").Capturado = False
                GoTo SALE
            End If

            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," + xTRABAJADOR.ClavePuesto.Trim + ",") <> 0 Then
                xCONCEPTOS.Item("19").Capturado = False
                GoTo SALE
            End If

            ' A worker whose first or second rest day, after trimming, is exactly "DOMINGO" is
            ' excluded in the same way as the lists above.
            If xTRABAJADOR.Descanso1.Trim = "DOMINGO" Or xTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                xCONCEPTOS.Item("19").Capturado = False
                GoTo SALE
            End If

            ' This is the same formula as the Cap2 path, but it uses Cap1 as the day count.
            xCONCEPTOS.Item("19").Total = xCONCEPTOS.Item("19").Cap1 * xTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

            mcSMG = IIf(xCONCEPTOS.Item("19").Exento_UMA, _
                   gPARAMS02.UMA_Diario, _
                   gPARAMS02.SalarioMinimoDf)

            ' The split works as in the Cap2 branch: the exempt part is the lesser of Total and
            ' the per-day cap times Cap1, and EX19 mirrors that exempt amount.
            If xCONCEPTOS.Item("19").Total > (mcSMG * xCONCEPTOS.Item("19").Cap1) Then
                xCONCEPTOS.Item("EX19").Total = (mcSMG * xCONCEPTOS.Item("19").Cap1)
                xCONCEPTOS.Item("19").Exento = (mcSMG * xCONCEPTOS.Item("19").Cap1)
                xCONCEPTOS.Item("19").Gravado = (xCONCEPTOS.Item("19").Total - xCONCEPTOS.Item("19").Exento)
            Else
                xCONCEPTOS.Item("EX19").Total = xCONCEPTOS.Item("19").Total
                xCONCEPTOS.Item("19").Exento = xCONCEPTOS.Item("19").Total
                xCONCEPTOS.Item("19").Gravado = (xCONCEPTOS.Item("19").Total - xCONCEPTOS.Item("19").Exento)
            End If

            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
' Every excluded or empty case jumps here from inside the Try, so those cases skip the
' exempt/taxable split entirely.
SALE:

    End Function


    ''' <summary>
    ''' Computes concept 20. A captured Cap1 is a day count paid at SueldoDiario and copied into
    ''' DVAC.Cap1. A captured entry without Cap1 takes Cap2 as a ready amount. An uncaptured entry
    ''' takes its days from DVAC.Total.
    ''' </summary>
    Function p_20_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim sSQL As String
            Dim iRegistros As Integer

            If xCONCEPTOS.Item("20").Capturado Then
                If xCONCEPTOS.Item("20").Cap1 <> 0 Then
                    xCONCEPTOS.Item("20").Total = xCONCEPTOS.Item("20").Cap1 * xTRABAJADOR.SueldoDiario
                    xCONCEPTOS.Item("DVAC").Cap1 = xCONCEPTOS.Item("20").Cap1
                Else
                    xCONCEPTOS.Item("20").Total = xCONCEPTOS.Item("20").Cap2
                End If
            Else
                ' When DVAC.Total is zero or negative and nothing was captured, Total keeps
                ' whatever value it already had. Example: DVAC.Total=6 and SueldoDiario=300 give a
                ' Total of 1800 with Cap1=6.
                If xCONCEPTOS.Item("DVAC").Total > 0 Then
                    xCONCEPTOS.Item("20").Total = xTRABAJADOR.SueldoDiario * xCONCEPTOS.Item("DVAC").Total
                    xCONCEPTOS.Item("20").Cap1 = xCONCEPTOS.Item("DVAC").Total
                End If
            End If
            ' This concept is always fully taxable, so Gravado always equals Total.
            xCONCEPTOS.Item("20").Exento = 0
            xCONCEPTOS.Item("20").Gravado = xCONCEPTOS.Item("20").Total - xCONCEPTOS.Item("20").Exento

            Exit Function
        Catch ex As Exception

            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Works like concept 20, but on concept 20F, with DVAA taking DVAC's role both as the source
    ''' of days and as the target of the captured day count. The result is always fully taxable.
    ''' </summary>
    Function p_20F_VACACIONES_ANTICIPADAS(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If xCONCEPTOS.Item("20F").Capturado Then
                If xCONCEPTOS.Item("20F").Cap1 <> 0 Then
                    xCONCEPTOS.Item("20F").Total = xCONCEPTOS.Item("20F").Cap1 * xTRABAJADOR.SueldoDiario
                    xCONCEPTOS.Item("DVAA").Cap1 = xCONCEPTOS.Item("20F").Cap1
                Else
                    xCONCEPTOS.Item("20F").Total = xCONCEPTOS.Item("20F").Cap2
                End If
            Else
                If xCONCEPTOS.Item("DVAA").Total > 0 Then
                    xCONCEPTOS.Item("20F").Total = xTRABAJADOR.SueldoDiario * xCONCEPTOS.Item("DVAA").Total
                    xCONCEPTOS.Item("20F").Cap1 = xCONCEPTOS.Item("DVAA").Total
                End If
            End If

            xCONCEPTOS.Item("20F").Exento = 0
            xCONCEPTOS.Item("20F").Gravado = xCONCEPTOS.Item("20F").Total - xCONCEPTOS.Item("20F").Exento

            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_20F_VACACIONES_ANTICIPADAS: " & ex.Message)
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Computes concept 20C. A captured Cap1 is used as the amount itself, not as days. Otherwise
    ''' the days come from SEPVA.Total, are stored in Cap1 and are paid at SueldoDiario. Only the
    ''' first three parameters are read, and the result is fully taxable.
    ''' </summary>
    Function p_20C_VACACIONSEPTIMODIA(mTRABAJADOR As CLS_TRABAJADORc, _
                                      mPERIODO As CLS_PERIODO, _
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xPERIODO As CLS_PERIODO = mPERIODO

            If xCONCEPTOS.Item("20C").Capturado Then
                xCONCEPTOS.Item("20C").Total = xCONCEPTOS.Item("20C").Cap1
            Else
                ' Example: SEPVA.Total=2 and SueldoDiario=300 give Cap1=2 and a Total of 600.
                Dim dVacacionesSA As Double
                dVacacionesSA = xCONCEPTOS.Item("SEPVA").Total
                xCONCEPTOS.Item("20C").Cap1 = dVacacionesSA
                xCONCEPTOS.Item("20C").Total = dVacacionesSA * xTRABAJADOR.SueldoDiario
            End If
            xCONCEPTOS.Item("20C").Exento = 0
            xCONCEPTOS.Item("20C").Gravado = xCONCEPTOS.Item("20C").Total - xCONCEPTOS.Item("20C").Exento


            Exit Function

        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try
        Exit Function

    End Function

    ''' <summary>
    ''' Computes concept 21. A captured entry is computed here against a single cap of 15 daily UMA
    ''' or minimum wages, without annual accumulation. An uncaptured entry is delegated by the
    ''' TipoPrimaVacacional setting.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xPERIODO As CLS_PERIODO
        Dim xCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
        Dim mcSMG As Double


        Try
            xCONCEPTOS = mCONCEPTOS
            xTRABAJADOR = mTRABAJADOR
            xPERIODO = mPERIODO
            xCONCEPTOSANUALES = mCONCEPTOSANUALES

            mcSMG = IIf(xCONCEPTOS.Item("21").Exento_UMA, _
                        gPARAMS02.UMA_Diario * 15, _
                        gPARAMS02.SalarioMinimoDf * 15)

            ' A captured Cap1 is a day count paid at SueldoDiario times f_pvaca percent. Example:
            ' 10 days at 300 with f_pvaca=25 gives 750.
            If xCONCEPTOS.Item("21").Capturado Then
                If xCONCEPTOS.Item("21").Cap1 <> 0 Then
                    xCONCEPTOS.Item("21").Total = xCONCEPTOS.Item("21").Cap1 * xTRABAJADOR.SueldoDiario * (xTRABAJADOR.f_pvaca / 100)
                ElseIf xCONCEPTOS.Item("21").Cap2 <> 0 Then
                    xCONCEPTOS.Item("21").Total = xCONCEPTOS.Item("21").Cap2
                Else
                    xCONCEPTOS.Item("21").Total = 0
                End If
                xCONCEPTOS.Item("EX21").Total = 0

                ' A zero Total skips the split, so Exento and Gravado keep their earlier values
                ' while EX21 is reset to 0. This path never adds to EXEN, whereas all three
                ' helpers do.
                If (xCONCEPTOS.Item("21").Total <> 0) Then
                    If mcSMG > xCONCEPTOS.Item("21").Total Then
                        xCONCEPTOS.Item("EX21").Total = xCONCEPTOS.Item("21").Total
                        xCONCEPTOS.Item("21").Exento = xCONCEPTOS.Item("21").Total
                        xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                    Else
                        xCONCEPTOS.Item("EX21").Total = mcSMG
                        xCONCEPTOS.Item("21").Exento = mcSMG
                        xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                    End If
                End If
            Else
                ' Only "P", "A" and "C" select a helper. Any other value leaves concept 21 and
                ' EX21 untouched.
                If gPARAMS02.TipoPrimaVacacional = "P" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(xTRABAJADOR, xPERIODO, xCONCEPTOS, xCONCEPTOSANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(xTRABAJADOR, xPERIODO, xCONCEPTOS, xCONCEPTOSANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(xTRABAJADOR, xPERIODO, xCONCEPTOS, xCONCEPTOSANUALES)
                End If
            End If
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 21 as a percentage of the vacation pay already computed in concepts 20 and
    ''' 20A, so both must be computed before this runs. It then caps the exempt part at 15 daily UMA
    ''' or minimum wages per year.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xPERIODO As CLS_PERIODO
        Dim xCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS

        Dim sSQL As String
        Dim iRegistros As Integer

        Dim mdExentoPV As Double
        Dim mcPV As CLS_CONCEPTO

        Dim mcSMG As Double

        Try
            xCONCEPTOS = mCONCEPTOS
            xTRABAJADOR = mTRABAJADOR
            xPERIODO = mPERIODO
            xCONCEPTOSANUALES = mCONCEPTOSANUALES

            mcSMG = IIf(xCONCEPTOS.Item("21").Exento_UMA, _
                        gPARAMS02.UMA_Diario * 15, _
                        gPARAMS02.SalarioMinimoDf * 15)


            If xCONCEPTOS.Item("21").Capturado Then
                If xCONCEPTOS.Item("21").Cap1 <> 0 Then
                    xCONCEPTOS.Item("21").Total = xCONCEPTOS.Item("21").Cap1 * xTRABAJADOR.SueldoDiario * (xTRABAJADOR.f_pvaca / 100)
                ElseIf xCONCEPTOS.Item("21").Cap2 <> 0 Then
                    xCONCEPTOS.Item("21").Total = xCONCEPTOS.Item("21").Cap2
                ElseIf xCONCEPTOS.Item("21").Cap3 <> 0 Then
                    ' With Cap3 set, Cap3 is the percentage applied to the combined 20 and 20A
                    ' totals. Example: totals of 1800 and 0 with Cap3=25 give 450.
                    xCONCEPTOS.Item("21").Total = (xCONCEPTOS.Item("20").Total + xCONCEPTOS.Item("20A").Total) * (xCONCEPTOS.Item("21").Cap3 / 100)
                Else
                    xCONCEPTOS.Item("21").Total = 0
                End If
            Else
                ' Uncaptured entries use the worker's f_pvaca percentage instead, and record the
                ' combined vacation days in Cap1.
                xCONCEPTOS.Item("21").Total = (xCONCEPTOS.Item("20").Total + xCONCEPTOS.Item("20A").Total) * (xTRABAJADOR.f_pvaca / 100)
                xCONCEPTOS.Item("21").Cap1 = xCONCEPTOS.Item("20").Cap1 + xCONCEPTOS.Item("20A").Cap1
            End If

            ' With an annual collection, the exemption still available this year is the 15-day cap
            ' minus the EX21 amount already accumulated. Example: a cap of 1500 with 1000
            ' accumulated leaves 500, so a Total of 800 splits into 500 exempt and 300 taxable.
            If Not xCONCEPTOSANUALES Is Nothing Then
                mcPV = xCONCEPTOSANUALES.Item("EX21")

                ' In the first period of the year the accumulation is ignored, and the full cap is
                ' available.
                If xPERIODO.IsAnioInicio Then
                    mdExentoPV = mcSMG
                Else
                    ' The two numbers are compared as text, so values that print identically count
                    ' as equal and leave no exemption.
                    If mcSMG.ToString = mcPV.AcumuladoAnual.ToString Then
                        mdExentoPV = 0
                    Else
                        mdExentoPV = mcSMG - mcPV.AcumuladoAnual
                    End If
                End If
                ' Accumulations above the cap are floored here, so the remaining exemption is
                ' never negative.
                If mdExentoPV < 0 Then
                    mdExentoPV = 0
                End If

                If mdExentoPV > xCONCEPTOS.Item("21").Total Then
                    xCONCEPTOS.Item("EX21").Total = xCONCEPTOS.Item("21").Total
                    xCONCEPTOS.Item("21").Exento = xCONCEPTOS.Item("21").Total
                    xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                Else
                    If mdExentoPV > 0 Then
                        xCONCEPTOS.Item("EX21").Total = mdExentoPV
                        xCONCEPTOS.Item("21").Exento = mdExentoPV
                        xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                    Else
                        xCONCEPTOS.Item("EX21").Total = 0
                        xCONCEPTOS.Item("21").Exento = 0
                        xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                    End If
                End If
            Else
                ' Without an annual collection, only the single-period cap applies. A Total below
                ' the cap is fully exempt. Otherwise the exempt part is the cap itself.
                If mcSMG > xCONCEPTOS.Item("21").Total And xCONCEPTOS.Item("21").Total >= 0 Then
                    xCONCEPTOS.Item("EX21").Total = xCONCEPTOS.Item("21").Total
                    xCONCEPTOS.Item("PGR1").Total += (xCONCEPTOS.Item("21").Total - mcSMG)
                    xCONCEPTOS.Item("21").Exento = xCONCEPTOS.Item("21").Total
                    xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                Else
                    xCONCEPTOS.Item("EX21").Total = mcSMG
                    xCONCEPTOS.Item("21").Exento = mcSMG
                    xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                End If
            End If
            ' EXEN is accumulated with +=, so it collects exempt amounts from every concept that
            ' adds to it. Calling this twice for the same worker counts EX21 twice.
            xCONCEPTOS.Item("EXEN").Total += xCONCEPTOS.Item("EX21").Total

            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays concept 21 only when the worker's hire anniversary, taken in the current fiscal year,
    ''' falls inside a date window chosen by Frecuencia_PrimaVac. The exempt part uses the same
    ''' annual-cap logic as the proportional mode.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xPERIODO As CLS_PERIODO
        Dim xCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS

        Dim oRS As DataRow()
        Dim iRegistros As Integer

        Dim mdExentoPV As Double
        Dim mcPV As CLS_CONCEPTO

        Dim dDiasVac As Integer = 0
        Dim dIndexVac As Integer = 0
        Dim dAniv As Double

        Dim mcSMG As Double

        Try
            xCONCEPTOS = mCONCEPTOS
            xTRABAJADOR = mTRABAJADOR
            xPERIODO = mPERIODO
            xCONCEPTOSANUALES = mCONCEPTOSANUALES

            mcSMG = IIf(xCONCEPTOS.Item("21").Exento_UMA, _
                        gPARAMS02.UMA_Diario * 15, _
                        gPARAMS02.SalarioMinimoDf * 15)

            Dim t_fch_ingreso As Date
            ' FechaIngreso is used unless it equals Date.MinValue, in which case FechaAlta is
            ' used. IIf evaluates both arguments, so both values must convert with CDate.
            t_fch_ingreso = IIf(CDate(xTRABAJADOR.FechaIngreso) = Date.MinValue, CDate(xTRABAJADOR.FechaAlta), CDate(xTRABAJADOR.FechaIngreso))
            ' A February 29 hire date becomes February 28 in a non-leap year, so the
            ' anniversary date built below is a valid date.
            If xPERIODO.IsBisiesto = False And t_fch_ingreso.Day.ToString = "29" And t_fch_ingreso.Month.ToString = "2" Then
                t_fch_ingreso = t_fch_ingreso.AddDays(-1)
            End If
            Dim mFInicialNomina As Date
            ' The anniversary date in the current fiscal year is built from its numbers, so
            ' no date culture is involved, as with the month range below.
            mFInicialNomina = New Date(xPERIODO.Ejercicio, t_fch_ingreso.Month, t_fch_ingreso.Day)
            Dim t_fch_ini As Date
            Dim t_fch_fin As Date
            Dim mValidaAniversario As Boolean = False

            ' With "PA", the window is the payroll period itself, and every period is checked.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                t_fch_ini = xPERIODO.FechaInicial
                t_fch_fin = xPERIODO.FechaFinal
                mValidaAniversario = True
            End If
            ' With "IM" or "FM", the window is the whole calendar month MesAcumula. It is checked
            ' only in the month's first period for "IM", or in its last period for "FM". For any
            ' other setting mValidaAniversario stays False and nothing is paid.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                t_fch_ini = New Date(xPERIODO.Ejercicio, xPERIODO.MesAcumula, 1)
                t_fch_fin = New Date(xPERIODO.Ejercicio, xPERIODO.MesAcumula, xPERIODO.Dias_Mes)
                If xPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    mValidaAniversario = True
                End If
                If xPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    mValidaAniversario = True
                End If
            End If

            ' Both settings are held in Integer variables, so no fractional part of f_vaca or
            ' f_pvaca reaches the formula.
            dDiasVac = xTRABAJADOR.f_vaca
            dIndexVac = xTRABAJADOR.f_pvaca

            ' The hire date must be before the window and the anniversary must lie inside it.
            ' Example: hired 2015-03-10, fiscal year 2024 and a "PA" period from 03-04 to 03-17
            ' qualify, because 2024-03-10 is within the period.
            If mValidaAniversario = True And t_fch_ingreso < t_fch_ini _
            And CDate(t_fch_ini) <= CDate(mFInicialNomina) _
            And CDate(t_fch_fin) >= CDate(mFInicialNomina) Then

                dAniv = DateDiff(DateInterval.Day, t_fch_ingreso, CDate(CDate(xPERIODO.FechaInicial).AddMonths(-2)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) / 365

                dAniv = Convert.ToDouble(Decimal.Truncate(dAniv))
                dAniv += 1

                '====================================
                'tipo de prima proporcional
                xCONCEPTOS.Item("21").Total = dDiasVac * xTRABAJADOR.SueldoDiario * (dIndexVac / 100)
                ' Total is f_vaca days at SueldoDiario times f_pvaca percent. Example: 12 days at
                ' 300 and 25 give 900, and Cap1 records the 12 days.
                xCONCEPTOS.Item("21").Cap1 = dDiasVac

                '=======================
                If Not xCONCEPTOSANUALES Is Nothing Then
                    ' From here the split repeats the proportional mode: the full cap at year
                    ' start, otherwise the cap minus accumulated EX21 floored at 0, with equal
                    ' printed values meaning no exemption left.
                    mcPV = xCONCEPTOSANUALES.Item("EX21")

                    If xPERIODO.IsAnioInicio Then
                        mdExentoPV = mcSMG
                    Else
                        If mcSMG.ToString.Trim = mcPV.AcumuladoAnual.ToString.Trim Then
                            mdExentoPV = 0
                        Else
                            mdExentoPV = mcSMG - mcPV.AcumuladoAnual
                        End If
                    End If
                    If mdExentoPV < 0 Then
                        mdExentoPV = 0
                    End If

                    If mdExentoPV > xCONCEPTOS.Item("21").Total Then
                        xCONCEPTOS.Item("EX21").Total = xCONCEPTOS.Item("21").Total
                        xCONCEPTOS.Item("21").Exento = xCONCEPTOS.Item("21").Total
                        xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                    Else
                        If mdExentoPV > 0 Then
                            xCONCEPTOS.Item("EX21").Total = mdExentoPV
                            xCONCEPTOS.Item("21").Exento = mdExentoPV
                            xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                        Else
                            xCONCEPTOS.Item("EX21").Total = 0
                            xCONCEPTOS.Item("21").Exento = 0
                            xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                        End If
                    End If

                Else
                    If mcSMG > xCONCEPTOS.Item("21").Total And xCONCEPTOS.Item("21").Total >= 0 Then
                        xCONCEPTOS.Item("EX21").Total = xCONCEPTOS.Item("21").Total
                        xCONCEPTOS.Item("PGR1").Total += (xCONCEPTOS.Item("21").Total - mcSMG)
                        xCONCEPTOS.Item("21").Exento = xCONCEPTOS.Item("21").Total
                        xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                    Else
                        xCONCEPTOS.Item("EX21").Total = mcSMG
                        xCONCEPTOS.Item("21").Exento = mcSMG
                        xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                    End If
                End If

            End If

            ' This line runs even when no anniversary fell in the window, in which case it adds
            ' whatever EX21 already held.
            xCONCEPTOS.Item("EXEN").Total += xCONCEPTOS.Item("EX21").Total
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Computes concept 21 from captured values only. It then applies the same annual exemption cap
    ''' as the other modes, but subtracts the accumulation directly with no text comparison.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xPERIODO As CLS_PERIODO
        Dim xCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS

        Dim mdExentoPV As Double
        Dim mcPV As CLS_CONCEPTO

        Dim mcSMG As Double


        Try
            xCONCEPTOS = mCONCEPTOS
            xTRABAJADOR = mTRABAJADOR
            xPERIODO = mPERIODO
            xCONCEPTOSANUALES = mCONCEPTOSANUALES

            mcSMG = IIf(xCONCEPTOS.Item("21").Exento_UMA, _
                        gPARAMS02.UMA_Diario * 15, _
                        gPARAMS02.SalarioMinimoDf * 15)

            '----------------------------------
            If xCONCEPTOS.Item("21").Capturado = True Or xCONCEPTOS.Item("21").Cap3 <> 0 Then
                ' With Cap1 and Cap2 both set, the pay is Cap1 days at SueldoDiario times Cap2
                ' percent. Otherwise Cap3 is taken as the amount. When neither Capturado nor Cap3
                ' is set, Total keeps its prior value.
                If xCONCEPTOS.Item("21").Cap1 <> 0 AndAlso xCONCEPTOS.Item("21").Cap2 <> 0 Then
                    xCONCEPTOS.Item("21").Total = xCONCEPTOS.Item("21").Cap1 * xTRABAJADOR.SueldoDiario * (xCONCEPTOS.Item("21").Cap2 / 100)
                Else
                    xCONCEPTOS.Item("21").Total = xCONCEPTOS.Item("21").Cap3
                End If
            End If
            '------------------------------------
            If Not xCONCEPTOSANUALES Is Nothing Then
                mcPV = xCONCEPTOSANUALES.Item("EX21")

                If xPERIODO.IsAnioInicio Then
                    mdExentoPV = mcSMG
                Else
                    ' Example: a cap of 1500 with 1600 already accumulated gives -100, which the
                    ' next check floors to 0, so all of Total becomes taxable.
                    mdExentoPV = mcSMG - mcPV.AcumuladoAnual
                End If
                If mdExentoPV < 0 Then
                    mdExentoPV = 0
                End If

                If mdExentoPV > xCONCEPTOS.Item("21").Total Then
                    xCONCEPTOS.Item("EX21").Total = xCONCEPTOS.Item("21").Total
                    xCONCEPTOS.Item("21").Exento = xCONCEPTOS.Item("21").Total
                    xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                Else
                    If mdExentoPV > 0 Then
                        xCONCEPTOS.Item("EX21").Total = mdExentoPV
                        xCONCEPTOS.Item("21").Exento = mdExentoPV
                        xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                    Else
                        xCONCEPTOS.Item("EX21").Total = 0
                        xCONCEPTOS.Item("21").Exento = 0
                        xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                    End If
                End If
            Else
                ' Without an annual collection, Total is exempt up to the single 15-day cap, and
                ' any excess over the cap is taxable.
                If mcSMG > xCONCEPTOS.Item("21").Total And xCONCEPTOS.Item("21").Total >= 0 Then
                    xCONCEPTOS.Item("EX21").Total = xCONCEPTOS.Item("21").Total
                    xCONCEPTOS.Item("21").Exento = xCONCEPTOS.Item("21").Total
                    xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                Else
                    xCONCEPTOS.Item("EX21").Total = mcSMG
                    xCONCEPTOS.Item("21").Exento = mcSMG
                    xCONCEPTOS.Item("21").Gravado = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("21").Exento
                End If
            End If
            xCONCEPTOS.Item("EXEN").Total += xCONCEPTOS.Item("EX21").Total
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
        Exit Function


    End Function


    ''' <summary>
    ''' A captured Cap1 is the amount. An uncaptured Total keeps its prior value. Either way,
    ''' concept 22 is fully taxable.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If xCONCEPTOS.Item("22").Capturado Then xCONCEPTOS.Item("22").Total = xCONCEPTOS.Item("22").Cap1
            xCONCEPTOS.Item("22").Exento = 0
            xCONCEPTOS.Item("22").Gravado = xCONCEPTOS.Item("22").Total - xCONCEPTOS.Item("22").Exento
            Exit Function

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)
        End Try
        Exit Function

    End Function


    ''' <summary>
    ''' Same rule as concept 22, applied to concept 29: a captured Cap1 is the amount, and the
    ''' result is fully taxable.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If xCONCEPTOS.Item("29").Capturado Then xCONCEPTOS.Item("29").Total = xCONCEPTOS.Item("29").Cap1
            xCONCEPTOS.Item("29").Exento = 0
            xCONCEPTOS.Item("29").Gravado = xCONCEPTOS.Item("29").Total - xCONCEPTOS.Item("29").Exento

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
        Exit Function

    End Function

    ''' <summary>
    ''' Computes concept 30 from days or a captured amount. It caps the exempt part at 30 daily UMA
    ''' or minimum wages per year, less what EX30 has already accumulated in mANUALES. mANUALES is
    ''' indexed with no Nothing check, so callers must pass it.
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ' A captured Cap1 is a day count at SueldoDiario, and a captured Cap2 is a ready
            ' amount. Uncaptured entries also treat Cap1 as days.
            If mCONCEPTOS.Item("30").Capturado = True Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If mCONCEPTOS.Item("30").Cap2 <> 0 Then
                        mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                    Else
                        mCONCEPTOS.Item("30").Total = 0
                    End If
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            Dim El_Total As Double
            El_Total = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            ' The cap and the accumulation are compared as text, so values that print identically
            ' leave no exemption.
            If CStr(El_Total) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                El_Total = 0
            Else
                El_Total = El_Total - mANUALES("EX30").AcumuladoAnual
            End If

            ' Example: a daily UMA of 100 gives a cap of 3000. With 1000 already accumulated, 2000
            ' remains, and a negative remainder is floored to 0.
            El_Total = IIf(El_Total <= 0, 0, El_Total)

            ' With 2000 remaining and a Total of 2500, EX30 and Exento become 2000, Gravado
            ' becomes 500, and PGR2 grows by 500. When Total fits within the remainder, PGR2 grows
            ' by 0.
            If mCONCEPTOS.Item("30").Total > El_Total Then
                mCONCEPTOS.Item("EX30").Total = El_Total
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = El_Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
        Exit Function

    End Function

    '====================================================================================
#End Region
End Class
