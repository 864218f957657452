Option Strict Off
Imports LORVAVEX.ESPIRIT
Imports CORE
Imports System.Math
Imports MinetraDatos
Imports System.Windows.Forms

Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO

    '*************************************************
    'HORAS EXTRAS
    '*************************************************
    Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim subR As Double, iPERIODO As CLS_PERIODO, iTRABAJADOR As CLS_TRABAJADORc, iCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ExentoX As Double, limiteX As Double, Topehrs As Double

        Try

            iPERIODO = mPERIODO
            iCONCEPTOS = mCONCEPTOS
            iTRABAJADOR = mTRABAJADOR

            Select Case Trim(iTRABAJADOR.ClavePuesto)

                ' Listed positions are skipped, so their 10C, HRSNOC and exemption totals are left
                ' unchanged.
                Case "003004", "091198", "123131", "031194", "003164", "003206",
                     "123178", "123137", "123197", "003016", "003201", "187001",
                     "179186", "164094", "191002", "191001", "164096", "123177",
                     "159130", "031108", "003114", "003202", "130003", "130203",
                     "043003", "180003", "179178", "179159", "179188", "041007",
                     "003018", "003019", "003200", "031195", "179160", "123111",
                     "091136", "003012", "117001", "003198", "164095", "043205",
                     "003085", "209006", "010207", "014190", "031107", "003209",
                     "204003", "010208", "043023", "043200", "071023", "010206",
                     "010172", "003130", "003208", "209007", "031192", "123176",
                     "006034", "188008", "207008", "188007", "095031", "123174",
                     "123175", "117002", "123003", "123040", "160007", "160200",
                     "003135", "045151", "045200", "130146", "130200", "043173",
                     "207007", "092139", "041010", "003113", "90003", "003106",
                     "187216", "202002", "094002", "122023", "190004", "003005",
                     "091199", "034153", "043208", "149175", "187010", "187210",
                     "034160", "041006", "117003", "072008", "164093", "014191",
                     "179187", "179200"


                Case Else

                    ' Hours in Cap1 are paid at double the hourly rate (daily pay / 8). A daily
                    ' pay of 400 and 3 hours gives 3 * 50 * 2 = 300.
                    iCONCEPTOS.Item("10C").Total = iCONCEPTOS.Item("10C").Cap1 * (iTRABAJADOR.SueldoDiario / 8) * 2

                    ' Reset first so that a zero Total leaves both parts at zero.
                    iCONCEPTOS.Item("10C").Exento = 0
                    iCONCEPTOS.Item("10C").Gravado = 0
                    iCONCEPTOS.Item("HRSNOC").Total = iCONCEPTOS.Item("10C").Cap1

                    ' Only the exact text "SI" selects the UMA value; anything else uses the daily
                    ' minimum wage.
                    limiteX = IIf(iCONCEPTOS.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Topehrs = limiteX * 5

                    If iCONCEPTOS.Item("10C").Total <> 0 Then

                        If iTRABAJADOR.SueldoDiario <= limiteX Then
                            iCONCEPTOS.Item("10C").Exento = iCONCEPTOS.Item("10C").Total
                            iCONCEPTOS.Item("10C").Gravado = 0.0#
                        Else
                            ' Above the limit, half the pay is exempt, capped at Topehrs. With
                            ' limit 100, Topehrs is 500; a Total of 1200 gives exempt 500 and
                            ' taxable 700.
                            If iCONCEPTOS.Item("10C").Total / 2 <= Topehrs Then
                                iCONCEPTOS.Item("10C").Exento = iCONCEPTOS.Item("10C").Total / 2
                                iCONCEPTOS.Item("10C").Gravado = iCONCEPTOS.Item("10C").Total / 2
                            Else
                                iCONCEPTOS.Item("10C").Exento = Topehrs
                                iCONCEPTOS.Item("10C").Gravado = iCONCEPTOS.Item("10C").Total - Topehrs
                            End If
                        End If
                        ' These totals are added to, not set, so running this twice for one
                        ' employee counts the exemption twice.
                        iCONCEPTOS.Item("EX10").Total += iCONCEPTOS.Item("10C").Exento
                        iCONCEPTOS.Item("EXEN").Total += iCONCEPTOS.Item("10C").Exento


                    End If

            End Select




            Exit Function

        Catch ex As Exception
            ' The error is shown and not rethrown, so the run continues with any values already
            ' set.
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try

    End Function

End Class
