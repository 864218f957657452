' Computes one worker's per-period amounts for payroll deduction concepts, two day-count concepts
' and a social-welfare exemption. Each method writes into items of the shared concepts collection,
' keyed by concept code: mainly Total, and sometimes Saldo, Exento or Gravado. Most methods take a
' captured amount from Cap1, Cap2 or Cap3. Others derive the total from outstanding balances, from
' a daily UMA or minimum-wage rate, or from the TOTA, CHEQ and DEDU totals already accumulated.
' The methods share state only through the items they read and write, so any method that reads
' another code's Total relies on that code being computed earlier. Each method catches any
' exception, shows its own name with the message in a message box, and returns without a value.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CLS_LOGIC

Partial Public Class CLS_FLAMENCO_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Total takes the first nonzero of Cap1, Cap2 and Cap3, in that order; for example, Cap1 = 0,
    ''' Cap2 = 250 and Cap3 = 400 gives 250. If all three are zero, Total keeps whatever value it
    ''' held on entry. The outer With on the worker adds nothing, because every .Item resolves
    ''' against the inner With on the concepts.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Only Cap1 is considered here, and Total is forced to zero when Cap1 is zero, so a value in
    ''' Cap2 or Cap3 never reaches the total.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim aux As CLS_SALDOS
        Dim Abonos As Double
        Try
            With mCONCEPTOS
                If .Item("62").Cap1 <> 0 Then
                    .Item("62").Total = .Item("62").Cap1
                Else
                    .Item("62").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured entry overrides everything: Total becomes Cap1, or zero. Without a capture, the
    ''' deduction is built from the worker's outstanding balances for concept 63.
    ''' </summary>
    Public Function d_63_PRESTAMO_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim aux As CLS_SALDOS
        Dim Abonos As Double
        Try
            With mCONCEPTOS

                If .Item("63").Capturado Then
                    If .Item("63").Cap1 <> 0 Then

                        .Item("63").Total = .Item("63").Cap1
                    Else
                        .Item("63").Total = 0
                    End If
                Else
                    ' Zeroing before the loop makes the += below sum only the balances seen in
                    ' this call, rather than adding to a stale total.
                    .Item("63").Total = 0

                    ' When no balance collection is passed, the deduction stays at zero.
                    If Not IsNothing(mSALDOS) Then
                        ' Each matching balance adds its own instalment, so two loans both
                        ' contribute to Total. Saldo, however, is overwritten on each match and
                        ' ends with the remaining balance of the last match.
                        For Each aux In mSALDOS
                            If aux.ClaveConcepto = "63" Then

                                ' Abonos is the balance that would remain after taking the
                                ' scheduled instalment.
                                Abonos = aux.Saldo - aux.Descuento
                                ' The deduction never exceeds what is owed. With Saldo 1000 and
                                ' Descuento 300, Abonos is 700: Total gains 300 and Saldo becomes
                                ' 700. With Saldo 200 and Descuento 300, Abonos is -100: Total
                                ' gains 200 and Saldo becomes 0. When Saldo equals Descuento,
                                ' Abonos is 0, so Saldo is deducted and the remaining balance is
                                ' 0.
                                .Item("63").Total += IIf(Abonos > 0, aux.Descuento, aux.Saldo)
                                .Item("63").Saldo = IIf(Abonos > 0, Abonos, 0)
                            End If
                        Next

                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Total changes only when the concept is marked as captured; it becomes Cap1, or zero when
    ''' Cap1 is zero. An uncaptured concept keeps its Total unchanged.
    ''' </summary>
    Public Function d_64_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("64").Capturado Then
                    If .Item("64").Cap1 <> 0 Then
                        .Item("64").Total = .Item("64").Cap1
                    Else
                        .Item("64").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_64_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Follows the same captured-only rule as concept 64: Cap1 or zero when captured, and untouched
    ''' otherwise.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("64A").Capturado Then
                    If .Item("64A").Cap1 <> 0 Then
                        .Item("64A").Total = .Item("64A").Cap1
                    Else
                        .Item("64A").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' A captured value wins: Total becomes Cap1, or zero. Otherwise the amount is derived from a
    ''' daily rate, the period's days and the worker's reference field.
    ''' </summary>
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("65").Capturado Then
                    With mConceptos
                        If .Item("65").Cap1 <> 0 Then

                            .Item("65").Total = .Item("65").Cap1
                        Else
                            .Item("65").Total = 0
                        End If
                    End With

                Else
                    Dim Importe As Double

                    ' The UMA daily value is used only when AplicaUma is exactly "SI"; any other
                    ' text, including a different case, selects the minimum wage.
                    Importe = IIf(.Item("65").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The computed amount is applied only when the worker's Referencia is not
                    ' blank after trimming; otherwise Total is left as it was. The computation is
                    ' 20% of the daily rate times the period's days, so a rate of 100 over 15 days
                    ' gives 100 * 0.2 * 15 = 300.
                    If mTRABAJADOR.Referencia.Trim() <> "" Then
                        .Item("65").Total = Importe * 0.2 * mPERIODO.Dias
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Captured-only rule: Total becomes Cap1, or zero, and is untouched when the concept is not
    ''' captured.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Uses the first nonzero of Cap1, Cap2 and Cap3, and leaves Total unchanged when all three are
    ''' zero.
    ''' </summary>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mConceptos
                If .Item("65B").Cap1 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap1
                ElseIf .Item("65B").Cap2 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap2
                ElseIf .Item("65B").Cap3 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Cap1 is treated as a count of days and multiplied by the worker's daily salary, while Cap2
    ''' and Cap3 are taken as amounts. For example, Cap1 = 3 with SueldoDiario 450 gives 1350.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mConceptos
                If .Item("65C").Cap1 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap1 * mTrabajador.SueldoDiario
                ElseIf .Item("65C").Cap2 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap2
                ElseIf .Item("65C").Cap3 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Uses the first nonzero capture, in the order Cap1, Cap2, Cap3; Total is unchanged when all
    ''' three are zero.
    ''' </summary>
    Public Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mConceptos
                If .Item("65D").Cap1 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap1
                ElseIf .Item("65D").Cap2 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap2
                ElseIf .Item("65D").Cap3 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65D_CLASES_INGLES_() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Uses the same first-nonzero rule over the three capture fields.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mConceptos
                If .Item("65E").Cap1 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap1
                ElseIf .Item("65E").Cap2 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap2
                ElseIf .Item("65E").Cap3 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Uses the same first-nonzero rule; a zero in every capture field preserves the prior Total.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mConceptos
                If .Item("65F").Cap1 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap1
                ElseIf .Item("65F").Cap2 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap2
                ElseIf .Item("65F").Cap3 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Uses the same first-nonzero rule over Cap1, Cap2 and Cap3.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mConceptos
                If .Item("65G").Cap1 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap1
                ElseIf .Item("65G").Cap2 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap2
                ElseIf .Item("65G").Cap3 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Uses the same first-nonzero rule over Cap1, Cap2 and Cap3.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mConceptos
                If .Item("65H").Cap1 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap1
                ElseIf .Item("65H").Cap2 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap2
                ElseIf .Item("65H").Cap3 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Captured-only rule: Cap1, or zero when Cap1 is zero. The balances argument is not consulted.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mConceptos
                If .Item("65I").Capturado Then
                    If .Item("65I").Cap1 <> 0 Then
                        .Item("65I").Total = .Item("65I").Cap1
                    Else
                        .Item("65I").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Captured-only rule, as for concept 65I.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mConceptos
                If .Item("65J").Capturado Then
                    If .Item("65J").Cap1 <> 0 Then
                        .Item("65J").Total = .Item("65J").Cap1
                    Else
                        .Item("65J").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Uses the first nonzero of the three capture fields.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mConceptos
                If .Item("66A").Cap1 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap1
                ElseIf .Item("66A").Cap2 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap2
                ElseIf .Item("66A").Cap3 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Uses the first nonzero of the three capture fields.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mConceptos
                If .Item("66B").Cap1 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap1
                ElseIf .Item("66B").Cap2 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap2
                ElseIf .Item("66B").Cap3 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Uses the first nonzero of the three capture fields.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mConceptos
                If .Item("66C").Cap1 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap1
                ElseIf .Item("66C").Cap2 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap2
                ElseIf .Item("66C").Cap3 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' The balances argument plays no part here; Total comes from the first nonzero capture.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mConceptos
                If .Item("67").Cap1 <> 0 Then
                    .Item("67").Total = .Item("67").Cap1
                ElseIf .Item("67").Cap2 <> 0 Then
                    .Item("67").Total = .Item("67").Cap2
                ElseIf .Item("67").Cap3 <> 0 Then
                    .Item("67").Total = .Item("67").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Uses the first nonzero of the three capture fields.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mConceptos
                If .Item("68").Cap1 <> 0 Then
                    .Item("68").Total = .Item("68").Cap1
                ElseIf .Item("68").Cap2 <> 0 Then
                    .Item("68").Total = .Item("68").Cap2
                ElseIf .Item("68").Cap3 <> 0 Then
                    .Item("68").Total = .Item("68").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Uses the first nonzero of the three capture fields.
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mConceptos
                If .Item("69").Cap1 <> 0 Then
                    .Item("69").Total = .Item("69").Cap1
                ElseIf .Item("69").Cap2 <> 0 Then
                    .Item("69").Total = .Item("69").Cap2
                ElseIf .Item("69").Cap3 <> 0 Then
                    .Item("69").Total = .Item("69").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Rounds the net pay to whole units and records the cents removed as the REDO total. This
    ''' requires TOTA or CHEQ, and DEDU, to be final before the call.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured rounding amount is copied as is, and the net and deduction totals are
                ' not adjusted.
                If .Item("REDO").Capturado Then

                    .Item("REDO").Total = .Item("REDO").Cap1
                Else
                    Dim TTT As Double
                    Dim RRR As Double
                    ' TipoPago is trimmed and upper-cased before comparison, so " efectivo "
                    ' counts as cash. Cash pay rounds TOTA; any other payment type rounds CHEQ.
                    If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                        ' Math.Round with zero digits rounds halves to even. For example, 1234.56
                        ' becomes 1235, while 1234.5 becomes 1234.
                        TTT = Math.Round(.Item("TOTA").Total, 0)
                        RRR = .Item("TOTA").Total - TTT
                        ' Rounding the difference to two decimals removes floating-point noise
                        ' left by the subtraction. For TOTA 1234.56, RRR is -0.44.
                        RRR = Math.Round(RRR, 2)
                        .Item("REDO").Total = RRR
                        .Item("TOTA").Total = TTT
                        ' Adding the residue to DEDU moves the deductions in the opposite
                        ' direction to the net. In the example, the net rises by 0.44 and the
                        ' deductions fall by 0.44, so the two stay consistent.
                        .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total
                    Else
                        ' In the non-cash branch only CHEQ and DEDU change; TOTA is not touched.
                        TTT = Math.Round(.Item("CHEQ").Total, 0)
                        RRR = .Item("CHEQ").Total - TTT
                        RRR = Math.Round(RRR, 2)
                        .Item("REDO").Total = RRR
                        .Item("CHEQ").Total = TTT
                        .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies Cap1 into Total only for a captured entry; otherwise Total is left as it was. The
    ''' outer With blocks have no effect, because .Item binds to the innermost With on the concepts.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DAGU").Capturado Then
                            .Item("DAGU").Total = .Item("DAGU").Cap1

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same rule as DAGU, applied to the DPTU concept.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DPTU").Capturado Then
                            .Item("DPTU").Total = .Item("DPTU").Cap1

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sums the social-welfare concepts into concept 49, then splits that sum into an exempt part
    ''' and a taxable part. The exempt part is capped at a daily rate times the days worked in the
    ''' period.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'PREVISIONES SOCIALES
        'RESPETANDO NO. DE DIAS EN EL PERIODO
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim Exento As Double
                        Dim ctoPrev As Object
                        Dim Importe_A_Exentar As Double
                        Dim DiasTrabajados As Integer
                        ' The four day totals are added as Double and then stored in an Integer.
                        ' Option Strict Off allows this, and the conversion rounds to the nearest
                        ' whole number, with halves going to even.
                        DiasTrabajados = .Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total + .Item("DPXP").Total
                        'Se tomara el importe del Salario Minimo o UMA diario Multiplicado por los dias
                        Dim ImpUNI As Double
                        ' The UMA daily value applies only when AplicaUma is exactly "SI";
                        ' otherwise the minimum wage is used.
                        ImpUNI = IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Importe_A_Exentar = (ImpUNI) * (DiasTrabajados)

                        ' The cap is truncated to whole units through Decimal. For example, a rate
                        ' of 108.57 over 15 days gives 1628.55, which becomes 1628.
                        Importe_A_Exentar = System.Math.Truncate(CDec(Importe_A_Exentar))

                        ' Each listed concept's Total is added onto whatever concept 49 already
                        ' holds. Concept 49 must therefore start at zero, and the listed concepts
                        ' must be computed before this method runs.
                        For Each ctoPrev In gPARAMS02.ConceptosPrevisionSocial
                            .Item("49").Total = .Item("49").Total + .Item(ctoPrev).Total
                        Next


                        ' The exempt amount is the smaller of the accumulated total and the cap. A
                        ' total of 2000 against a cap of 1628 exempts 1628.
                        Exento = IIf(.Item("49").Total <= Importe_A_Exentar, .Item("49").Total, Importe_A_Exentar)

                        .Item("EX49").Total = Exento

                        ' EXEN grows by the exempt part and PGR1 by the taxable excess. In the
                        ' example that excess is 372, which keeps the running exempt and taxable
                        ' totals in step with concept 49.
                        .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX49").Total
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("49").Total - .Item("EX49").Total)

                        ' The same split is stored on concept 49 itself, so that Exento plus
                        ' Gravado equals its Total.
                        .Item("49").Exento = Exento
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento


                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function

End Class
