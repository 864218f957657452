' Computes a worker's pay concepts for a period. Each method reads captured values (Capturado,
' Cap1, Cap2) of one concept in the shared concepts collection, writes that concept's Total, sets
' Exento to zero and sets Gravado to the remaining taxable amount. Most methods also add their
' total into the "PGR1" accumulator, so calling one twice in a run adds its amount twice.
' Exceptions are caught and shown in a message box instead of being raised, and no method assigns
' a return value.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MINETRA.LOGIC.MODELO
Imports LORVAVEX.ESPIRIT.MINETRA.LOGIC.MODELO.ENTIDADES

Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO
    Public Function p_11B_HorasTriples_SemanaAnterior(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As ENTIDADES.CLS_PERIODO, ByVal mCONCEPTOS As ENTIDADES.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As ENTIDADES.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As System.Object
        Try
            'triples de la semana anterior.

            With mCONCEPTOS

                'aqui empieza la formula obmevan
                Select Case Trim(mTRABAJADOR.ClavePuesto)
                    ' A worker whose trimmed position key matches any of these codes leaves the
                    ' function at once. The 11B concept, HRSTRA, PGR1, Exento and Gravado are then
                    ' left unchanged.
                    Case "003004", "091198", "123131", "031194", "003164", "003206", "123178", "123137", "123197", "003016", "003201", "187001", "179186", "164094", "191002", "191001", "164096", "123177", "159130", "031108", "003114", "003202", "130003", "130203", "043003", "180003", "179178", "179159", "179188", "041007", "003018", "003019", "003200", "031195", "179160", "123111", "091136", "003012", "117001", "003198", "164095", "043205", "003085", "209006", "010207", "014190", "031107", "003209", "204003", "010208", "043023", "043200", "071023", "010206", "010172", "003130", "003208", "209007", "031192", "123176", "006034", "188008", "207008", "188007", "095031", "123174", "123175", "117002", "123003", "123040", "160007", "160200", "003135", "045151", "045200", "130146", "130200", "043173", "207007", "092139", "041010", "003113", "90003", "003106", "187216", "202002", "094002", "122023", "190004", "003005", "091199", "034153", "043208", "149175", "187010", "187210", "034160", "041006", "117003", "072008", "164093", "014191", "179187", "179200"
                        Exit Function

                    Case Else
                        ' Cap2 is taken as a direct amount and takes priority over Cap1. HRSTRA is
                        ' not updated on this path.
                        If .Item("11B").Cap2 > 0 Then
                            .Item("11B").Total = .Item("11B").Cap2

                        ElseIf .Item("11B").Cap1 > 0 Then

                            ' Cap1 is a count of hours. The daily wage divided by 8 gives an
                            ' hourly rate, which is then tripled. Example: SueldoDiario 400 and
                            ' Cap1 2 give 400/8 = 50, times 3 = 150, times 2 = 300.
                            .Item("11B").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11B").Cap1
                            .Item("HRSTRA").Total = .Item("11B").Cap1
                        End If
                End Select

                ' A negative total is clamped to zero and the hour count is reset with it, before
                ' anything is added to PGR1.
                If .Item("11B").Total < 0 Then
                    .Item("11B").Total = 0
                    .Item("HRSTRA").Total = 0
                End If
                '11B
                .Item("PGR1").Total += .Item("11B").Total

                ' No part of this concept is exempt, so Gravado ends up equal to Total.
                .Item("11B").Exento = 0

                .Item("11B").Gravado = .Item("11B").Total - .Item("11B").Exento

            End With

        Catch ex As Exception
            ' The error is reported to the user and then swallowed, so the rest of the calculation
            ' run continues with whatever totals were already written.
            MessageBox.Show("p_11B_HorasTriples_SemanaAnterior : " & ex.Message)
        End Try

    End Function
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As ENTIDADES.CLS_PERIODO, ByVal mCONCEPTOS As ENTIDADES.CLS_COLLECTION_CONCEPTOS) As System.Object
        Try

            With mTRABAJADOR

                With mCONCEPTOS

                    'aqui empieza la formula obmevan
                    If .Item("12").Capturado Then
                        ' Total is replaced only when a value was captured. Otherwise the Total
                        ' the concept already holds is still added to PGR1 below.
                        .Item("12").Total = .Item("12").Cap1
                    End If
                    .Item("PGR1").Total += .Item("12").Total

                    .Item("12").Exento = 0

                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try

    End Function
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As ENTIDADES.CLS_PERIODO, ByVal mCONCEPTOS As ENTIDADES.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As ENTIDADES.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As System.Object
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        'aqui empieza la formula obmevan
                        If mCONCEPTOS.Item("13").Capturado Then
                            ' A zero Cap1 keeps the earlier Total. Unlike its sibling methods,
                            ' this concept is never added to PGR1.
                            If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                                mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                            End If
                        End If

                        .Item("13").Exento = 0
                        ' Gravado is copied straight from Total because Exento was just set to
                        ' zero.
                        .Item("13").Gravado = .Item("13").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As ENTIDADES.CLS_PERIODO, ByVal mCONCEPTOS As ENTIDADES.CLS_COLLECTION_CONCEPTOS) As System.Object
        Try

            With mTRABAJADOR

                With mCONCEPTOS

                    'aqui empieza la formula obmevan
                    If .Item("13A").Capturado Then
                        ' Same rule as concept 12: a captured Cap1 overwrites Total, whatever its
                        ' sign.
                        .Item("13A").Total = .Item("13A").Cap1
                    End If
                    .Item("PGR1").Total += .Item("13A").Total

                    .Item("13A").Exento = 0

                    .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As ENTIDADES.CLS_PERIODO, ByVal mCONCEPTOS As ENTIDADES.CLS_COLLECTION_CONCEPTOS) As System.Object
        Try

            With mTRABAJADOR

                Dim oTrab = mTRABAJADOR

                With mCONCEPTOS

                    'aqui empieza la formula obmevan
                    If .Item("14").Capturado Then
                        If .Item("14").Cap1 <> 0 Then
                            ' Cap1 counts days paid at the daily wage. Example: SueldoDiario 300
                            ' and Cap1 2 give 600. Cap2 is used as a direct amount only when Cap1
                            ' is zero.
                            .Item("14").Total = oTrab.SueldoDiario * .Item("14").Cap1
                        ElseIf .Item("14").Cap2 <> 0 Then
                            .Item("14").Total = .Item("14").Cap2
                        End If
                    End If
                    ' This addition runs even when nothing was captured, so a Total left over from
                    ' before is still added to PGR1.
                    .Item("PGR1").Total += .Item("14").Total

                    .Item("14").Exento = 0
                    .Item("14").Gravado = .Item("14").Total - .Item("14").Exento

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try

    End Function
End Class
