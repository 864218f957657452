' Computes double-rate pay amounts for a worker and splits them into the parts the code tags as
' taxable (GRAVADO) and exempt (EXENTO). The two public routines read captured inputs from the
' concept collection, write Total, Exento and Gravado back onto concept 10A or 10B, and add that
' total into the PGR1 concept, so how many times they run changes PGR1. SUB_FESTIVO_ stands apart:
' it returns a five-slot array built from the daily wage, a day count and an exempt cap, carrying
' a running exempt sum in through AcumEx. Errors in every routine are shown in a message box
' rather than raised.
Option Explicit On

Imports System.Math
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.CLASES
Imports LORVAVEX.ESPIRIT.CALCULO.STRUCT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO

    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        ' Five slots (0 to 4), all starting at zero; when Dias is zero or negative they come back
        ' unchanged.
        Dim SubTotales(4) As Double
        Try
            Dim SALARIO_BASE As Double
            Dim DIAS_EXENTOS As Double
            With mPERIODO
            With mTRABAJADOR
                If Dias > 0 Then
                    'ExentoUMA => UMA Diario X 5 X nExentos, ELSE => Salario Minimo X 5 X nExentos
                    SALARIO_BASE = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Rounds the day count up to a whole number, e.g. Dias 2.5 truncates to 2, the
                    ' leftover 0.5 is above zero, so nExentos becomes 3, while Dias 2 stays 2.
                    nExentos = IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                    ' The exempt cap: with a base of 100 and nExentos 3 it is 100 * 5 * 3 = 1500.
                    DIAS_EXENTOS = SALARIO_BASE * 5 * nExentos

                    ' Full amount at twice the daily wage per day, e.g. wage 300 for 2 days gives
                    ' 1200.
                    SubTotales(0) = .SueldoDiario * 2 * Dias

                    ' At or below the minimum wage the whole amount goes into both slot 1 and slot
                    ' 3, and slot 2 stays 0.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        SubTotales(1) = SubTotales(0)           'GRAVADO
                        SubTotales(3) = SubTotales(0)           'EXENTO
                    Else
                        ' Half the amount is compared with the cap: with 1200 and a cap of 1500,
                        ' 600 fits, so slots 1, 2 and 3 each get 600.
                        If SubTotales(0) / 2 <= DIAS_EXENTOS Then
                            SubTotales(1) = SubTotales(0) / 2          'GRAVADO
                            SubTotales(2) = SubTotales(0) / 2
                            SubTotales(3) = SubTotales(0) / 2           'EXENTO
                        Else
                            ' Half exceeds the cap, so slots 1 and 3 are limited to the cap and
                            ' slot 2 takes the rest of the amount.
                            SubTotales(1) = DIAS_EXENTOS
                            SubTotales(2) = SubTotales(0) - DIAS_EXENTOS
                            SubTotales(3) = DIAS_EXENTOS
                        End If
                    End If

                    ' Applies the cap to the running sum: with AcumEx 1000 and slot 3 at 600, 1600
                    ' > 1500, so slot 1 becomes 1500 - 1000 = 500 and slot 3 becomes 1500.
                    If AcumEx + SubTotales(3) > DIAS_EXENTOS Then
                        SubTotales(1) = DIAS_EXENTOS - AcumEx   'GRAVADO
                        ' When AcumEx is already over the cap, slot 1 is floored at 0 rather than
                        ' going negative.
                        If SubTotales(1) < 0 Then SubTotales(1) = 0
                        SubTotales(3) = DIAS_EXENTOS
                    Else
                        ' Under the cap, slot 3 returns the new running sum, which a caller can
                        ' pass back in as AcumEx.
                        SubTotales(3) = AcumEx + SubTotales(3)
                    End If
                End If
            End With
            End With

            Return SubTotales
        Catch ex As Exception
            ' The function has no Return after the message, so on an error the caller gets Nothing
            ' instead of an array.
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function

    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_10A_HorasDobles
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                ' Keys are compared exactly after trimming spaces; a listed key falls into the
                ' empty case, so 10A is left untouched and nothing is added to PGR1.
                Select Case Trim(mTRABAJADOR.ClavePuesto)
                    Case "003004",
                         "091198", "123131", "031194",
                         "003164", "003206", "123178",
                         "123137", "123197", "003016",
                         "003201", "187001", "179186",
                         "164094", "191002", "191001",
                         "164096", "123177", "159130",
                         "031108", "003114", "003202",
                         "130003", "130203", "043003",
                         "180003", "179178", "179159",
                         "179188", "041007", "003018",
                         "003019", "003200", "031195",
                         "179160", "123111", "091136",
                         "003012", "117001", "003198",
                         "164095", "043205", "003085",
                         "209006", "010207", "014190",
                         "031107", "003209", "204003",
                         "010208", "043023", "043200",
                         "071023", "010206", "010172",
                         "003130", "003208", "209007",
                         "031192", "123176", "006034",
                         "188008", "207008", "188007",
                         "095031", "123174", "123175",
                         "117002", "123003", "123040",
                         "160007", "160200", "003135",
                         "045151", "045200", "130146",
                         "130200", "043173", "207007",
                         "092139", "041010", "003113",
                         "90003", "003106", "187216",
                         "202002", "094002", "122023",
                         "190004", "003005", "091199",
                         "034153", "043208", "149175",
                         "187010", "187210", "034160",
                         "041006", "117003", "072008",
                         "164093", "014191", "179187",
                         "179200"

                    Case Else
                        ' Only a captured 10A replaces Total with Cap1 and copies it into HRSDOB;
                        ' otherwise the Total already on 10A is used.
                        If .Item("10A").Capturado Then
                            .Item("10A").Total = .Item("10A").Cap1
                            .Item("HRSDOB").Total = .Item("10A").Cap1
                        End If

                        ' Adds onto PGR1 instead of setting it, so running this twice for the same
                        ' worker adds the amount twice.
                        .Item("PGR1").Total += .Item("10A").Total

                        ' The whole 10A amount is treated as taxable.
                        .Item("10A").Exento = 0
                        .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
                End Select
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    Public Function p_10B_HorasDobles_SemanaAnterior(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_10B_HorasDobles_SemanaAnterior
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("10B").Capturado Then
                        ' Cap2 is taken as a ready amount and wins over Cap1; in that case HRSEXA
                        ' is not set.
                        If .Item("10B").Cap2 > 0 Then
                            .Item("10B").Total = .Item("10B").Cap2
                        ElseIf .Item("10B").Cap1 > 0 Then
                            ' Cap1 is taken as hours at twice an hourly rate of one eighth of the
                            ' daily wage, e.g. wage 400 and 3 hours give 50 * 2 * 3 = 300.
                            .Item("10B").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10B").Cap1
                            .Item("HRSEXA").Total = .Item("10B").Cap1
                        End If
                    End If

                    ' A negative result, such as from a negative Cap2, is cleared to 0 along with
                    ' the hours in HRSEXA.
                    If .Item("10B").Total < 0 Then
                        .Item("10B").Total = 0
                        .Item("HRSEXA").Total = 0
                    End If

                    ' Same accumulation into PGR1 as in p_10A_HorasDobles, and all of 10B stays
                    ' taxable.
                    .Item("PGR1").Total += .Item("10B").Total

                    .Item("10B").Exento = 0
                    .Item("10B").Gravado = .Item("10B").Total - .Item("10B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10B_HorasDobles_SemanaAnterior : " & ex.Message)
        End Try
    End Function

End Class
