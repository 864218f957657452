' Fills in concept totals for one worker and period by writing Total, and for concept 49 also
' Exento and Gravado, directly on items of the concept collection passed in; no method returns a
' value. Most methods copy a captured amount: either the first nonzero of Cap1, Cap2 and Cap3, or
' Cap1 when the item is flagged Capturado. A few derive amounts from the worker's daily salary,
' the period's days, or a minimum wage taken from gPARAMS02 or GetSalarioMinimo_. The AJUS and
' REDO steps strip the fraction from the payment total chosen by TipoPago (TOTA, CHEQ or TARJ) and
' add it to DEDU, so they depend on totals other methods have already filled. Each method catches
' its own exception, shows it in a message box and lets the caller continue with whatever had
' already been written.
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_LOG_ANALISTA
Imports LORVAVEX.ESPIRIT.LIBRERIA

Partial Public Class CLS_REEF
    Implements I_FORMULARIO


    ''' <summary>
    ''' Changes 64A only when it is flagged Capturado, and then its Total ends up equal to Cap1
    ''' (zero when Cap1 is zero). An item that is not captured keeps whatever Total it already had,
    ''' so an earlier value survives this call.
    ''' </summary>
    Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        With mCONCEPTOS
            Try

                If .Item("64A").Capturado = True Then
                    If .Item("64A").Cap1 <> 0 Then
                        .Item("64A").Total = .Item("64A").Cap1
                    Else
                        .Item("64A").Total = 0
                    End If
                End If

            Catch ex As Exception
                ' The exception is shown and swallowed, so the caller goes on with 64A's Total as
                ' it stood before the failure.
                MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' A captured 65 takes Cap1 as its Total. Otherwise the amount is derived from the minimum
    ''' wage, but only for a worker whose Referencia is not blank; with a blank Referencia the Total
    ''' keeps its previous value.
    ''' </summary>
    Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'USADO ABR116
        '65 HABITACION : 

        With mCONCEPTOS
            Try
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("65").Capturado = True Then
                            If mCONCEPTOS.Item("65").Cap1 <> 0 Then
                                mCONCEPTOS.Item("65").Total = mCONCEPTOS.Item("65").Cap1
                            Else
                                mCONCEPTOS.Item("65").Total = 0
                            End If
                        Else
                            Dim SMinimo As Double = gPARAMS02.SalarioMinimoDf
                            If mTRABAJADOR.Referencia.Trim <> "" Then

                                ' .Dias binds to mPERIODO, the innermost With block. Example: a
                                ' minimum wage of 200 and a 15-day period give 200 * 0.2 * 15 =
                                ' 600.
                                mCONCEPTOS.Item("65").Total = SMinimo * 0.2 * .Dias
                            End If
                        End If
                    End With

                End With

            Catch ex As Exception
                MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Same captured-only rule as 64A, applied to 65A: Total becomes Cap1 when Capturado is set,
    ''' and is otherwise left as it was.
    ''' </summary>
    Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        With mCONCEPTOS
            Try

                If .Item("65A").Capturado = True Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as 65B's Total, without checking Capturado.
    ''' Example: Cap1 0, Cap2 120 and Cap3 80 give 120. When all three are zero no branch runs and
    ''' Total keeps its previous value instead of being reset to zero.
    ''' </summary>
    Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'USADO ABR116

        With mCONCEPTOS
            Try

                If (.Item("65B").Cap1 <> 0) Then
                    .Item("65B").Total = .Item("65B").Cap1
                ElseIf (.Item("65B").Cap2 <> 0) Then
                    .Item("65B").Total = .Item("65B").Cap2
                ElseIf (.Item("65B").Cap3 <> 0) Then
                    .Item("65B").Total = .Item("65B").Cap3
                End If

            Catch ex As Exception
                MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Always recomputes 65C, whatever the capture flags: Cap1 is a count of days priced at the
    ''' worker's daily salary, and Cap2 is added on top. Example: Cap1 3, SueldoDiario 250 and Cap2
    ''' 50 give 3 * 250 + 50 = 800.
    ''' </summary>
    Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'USADO ABR116

        With mCONCEPTOS
            Try
                With mTRABAJADOR
                    mCONCEPTOS.Item("65C").Total = (mCONCEPTOS.Item("65C").Cap1 * .SueldoDiario) + mCONCEPTOS.Item("65C").Cap2

                End With

            Catch ex As Exception
                MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' First-nonzero rule over Cap1, Cap2 and Cap3 for 65D; all-zero captures leave Total
    ''' untouched.
    ''' </summary>
    Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'USADO ABR116

        With mCONCEPTOS
            Try
                If (.Item("65D").Cap1 <> 0) Then
                    .Item("65D").Total = .Item("65D").Cap1
                ElseIf (.Item("65D").Cap2 <> 0) Then
                    .Item("65D").Total = .Item("65D").Cap2
                ElseIf (.Item("65D").Cap3 <> 0) Then
                    .Item("65D").Total = .Item("65D").Cap3
                End If

            Catch ex As Exception
                MessageBox.Show("d_65D_CLASES_INGLES_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Same first-nonzero selection for 65E. Cap1 wins over the others whenever it is nonzero, even
    ''' if Cap2 or Cap3 also hold amounts.
    ''' </summary>
    Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'USADO ABR116

        With mCONCEPTOS
            Try
                If (.Item("65E").Cap1 <> 0) Then
                    .Item("65E").Total = .Item("65E").Cap1
                ElseIf (.Item("65E").Cap2 <> 0) Then
                    .Item("65E").Total = .Item("65E").Cap2
                ElseIf (.Item("65E").Cap3 <> 0) Then
                    .Item("65E").Total = .Item("65E").Cap3
                End If

            Catch ex As Exception
                MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' First-nonzero selection for 65F, with Total unchanged when all three captures are zero.
    ''' </summary>
    Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'USADO ABR116

        With mCONCEPTOS
            Try
                If (.Item("65F").Cap1 <> 0) Then
                    .Item("65F").Total = .Item("65F").Cap1
                ElseIf (.Item("65F").Cap2 <> 0) Then
                    .Item("65F").Total = .Item("65F").Cap2
                ElseIf (.Item("65F").Cap3 <> 0) Then
                    .Item("65F").Total = .Item("65F").Cap3
                End If

            Catch ex As Exception
                MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' First-nonzero selection for 65G, using the same precedence of Cap1, then Cap2, then Cap3.
    ''' </summary>
    Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'USADO ABR116

        With mCONCEPTOS
            Try
                If (.Item("65G").Cap1 <> 0) Then
                    .Item("65G").Total = .Item("65G").Cap1
                ElseIf (.Item("65G").Cap2 <> 0) Then
                    .Item("65G").Total = .Item("65G").Cap2
                ElseIf (.Item("65G").Cap3 <> 0) Then
                    .Item("65G").Total = .Item("65G").Cap3
                End If

            Catch ex As Exception
                MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' First-nonzero selection for 65H; a negative capture counts as nonzero and is taken as is.
    ''' </summary>
    Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'USADO ABR116

        With mCONCEPTOS
            Try
                If (.Item("65H").Cap1 <> 0) Then
                    .Item("65H").Total = .Item("65H").Cap1
                ElseIf (.Item("65H").Cap2 <> 0) Then
                    .Item("65H").Total = .Item("65H").Cap2
                ElseIf (.Item("65H").Cap3 <> 0) Then
                    .Item("65H").Total = .Item("65H").Cap3
                End If

            Catch ex As Exception
                MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Captured-only rule for 65I: Total becomes Cap1 when Capturado is set, and is otherwise left
    ''' as it was.
    ''' </summary>
    Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        With mCONCEPTOS
            Try

                If .Item("65I").Capturado = True Then
                    If .Item("65I").Cap1 <> 0 Then
                        .Item("65I").Total = .Item("65I").Cap1
                    Else
                        .Item("65I").Total = 0
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Captured-only rule for 65J, identical in shape to 64A and 65A.
    ''' </summary>
    Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        With mCONCEPTOS
            Try

                If .Item("65J").Capturado = True Then
                    If .Item("65J").Cap1 <> 0 Then
                        .Item("65J").Total = .Item("65J").Cap1
                    Else
                        .Item("65J").Total = 0
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Sets 66 from concept 56: a zero 56 forces 66 to zero, while a nonzero 56 lets the captured
    ''' amounts or the fixed default decide.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'USADO ABR116

        With mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS

                    With mANUALES
                        Try

                            ' Reads 56's Total, so 56 must already have been computed when this
                            ' runs; otherwise its current value, possibly stale, decides the
                            ' branch.
                            If mCONCEPTOS.Item("56").Total <> 0 Then
                                If mCONCEPTOS.Item("66").Capturado = True Then
                                    ' Same first-nonzero precedence as the other capture methods,
                                    ' Cap1, then Cap2, then Cap3, but only for a captured item.
                                    If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                    ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                                    ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                    Else
                                        ' Reached only when all three captures are zero, so Total
                                        ' is set to zero here rather than left unchanged.
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                    End If
                                Else
                                    ' An uncaptured 66 with a nonzero 56 gets the fixed amount 13.
                                    mCONCEPTOS.Item("66").Total = 13
                                End If
                            Else
                                mCONCEPTOS.Item("66").Total = 0
                            End If

                        Catch ex As Exception
                            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
                        End Try
                    End With
                End With
            End With
        End With
    End Function

    ''' <summary>
    ''' First-nonzero selection over the three captures for 66A, with Total left alone when all
    ''' three are zero.
    ''' </summary>
    Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'USADO ABR116

        With mCONCEPTOS
            Try
                If (.Item("66A").Cap1 <> 0) Then
                    .Item("66A").Total = .Item("66A").Cap1
                ElseIf (.Item("66A").Cap2 <> 0) Then
                    .Item("66A").Total = .Item("66A").Cap2
                ElseIf (.Item("66A").Cap3 <> 0) Then
                    .Item("66A").Total = .Item("66A").Cap3
                End If

            Catch ex As Exception
                MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' First-nonzero selection for 66B, same precedence and same all-zero behaviour as 66A.
    ''' </summary>
    Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'USADO ABR116

        With mCONCEPTOS
            Try
                If (.Item("66B").Cap1 <> 0) Then
                    .Item("66B").Total = .Item("66B").Cap1
                ElseIf (.Item("66B").Cap2 <> 0) Then
                    .Item("66B").Total = .Item("66B").Cap2
                ElseIf (.Item("66B").Cap3 <> 0) Then
                    .Item("66B").Total = .Item("66B").Cap3
                End If

            Catch ex As Exception
                MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' First-nonzero selection for 66C.
    ''' </summary>
    Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'USADO ABR116

        With mCONCEPTOS
            Try
                If (.Item("66C").Cap1 <> 0) Then
                    .Item("66C").Total = .Item("66C").Cap1
                ElseIf (.Item("66C").Cap2 <> 0) Then
                    .Item("66C").Total = .Item("66C").Cap2
                ElseIf (.Item("66C").Cap3 <> 0) Then
                    .Item("66C").Total = .Item("66C").Cap3
                End If

            Catch ex As Exception
                MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' First-nonzero selection for 67. Whatever sign the capture has is copied unchanged into
    ''' Total.
    ''' </summary>
    Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        'USADO ABR116

        With mCONCEPTOS
            Try
                If (.Item("67").Cap1 <> 0) Then
                    .Item("67").Total = .Item("67").Cap1
                ElseIf (.Item("67").Cap2 <> 0) Then
                    .Item("67").Total = .Item("67").Cap2
                ElseIf (.Item("67").Cap3 <> 0) Then
                    .Item("67").Total = .Item("67").Cap3
                End If

            Catch ex As Exception
                MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
            End Try
        End With

    End Function

    ''' <summary>
    ''' First-nonzero selection for 68.
    ''' </summary>
    Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'USADO ABR116

        With mCONCEPTOS
            Try
                If (.Item("68").Cap1 <> 0) Then
                    .Item("68").Total = .Item("68").Cap1
                ElseIf (.Item("68").Cap2 <> 0) Then
                    .Item("68").Total = .Item("68").Cap2
                ElseIf (.Item("68").Cap3 <> 0) Then
                    .Item("68").Total = .Item("68").Cap3
                End If

            Catch ex As Exception
                MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' First-nonzero selection for 69, the last of the capture-copy methods in this group.
    ''' </summary>
    Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'USADO ABR116

        With mCONCEPTOS
            Try
                If (.Item("69").Cap1 <> 0) Then
                    .Item("69").Total = .Item("69").Cap1
                ElseIf (.Item("69").Cap2 <> 0) Then
                    .Item("69").Total = .Item("69").Cap2
                ElseIf (.Item("69").Cap3 <> 0) Then
                    .Item("69").Total = .Item("69").Cap3
                End If

            Catch ex As Exception
                MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Values 79 only when it is captured: Cap1 is taken as hours, and Cap2 is used as a direct
    ''' amount when Cap1 is zero. When both are zero Total becomes zero, and an item that is not
    ''' captured is left unchanged.
    ''' </summary>
    Function d_79_HorasNoLaboradas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        With mCONCEPTOS
            ' The Item("79") lookup happens before the Try starts, so any exception it raises is
            ' not handled by the catch below.
            With .Item("79")
                Try
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            ' The hourly rate is one eighth of the daily salary. Example:
                            ' SueldoDiario 400 and Cap1 4 give 400 / 8 * 4 = 200.
                            .Total = mTRABAJADOR.SueldoDiario / 8 * .Cap1
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Catch ex As Exception
                    MessageBox.Show("d_79_HorasNoLaboradas() : " & ex.Message)
                End Try

            End With
        End With
    End Function

    ''' <summary>
    ''' Cuts the payment total chosen by TipoPago down to whole units after adding the worker's
    ''' AJUSTE_anterior. The cut-off fraction is stored in AJUS and added to DEDU, so the payment
    ''' total falls by exactly the amount DEDU rises.
    ''' </summary>
    Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS
            Try

                '11 AJUSTE EN EFECTIVO 
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Decimal.Truncate drops the fraction toward zero. Example: TOTA 1234.75 with
                    ' AJUSTE_anterior 0.10 gives 1234.85, so TOTAL is 1234, AJUS is 0.85 and TOTA
                    ' becomes 1234. A negative sum such as -5.30 truncates to -5, which leaves
                    ' AJUS at -0.30.
                    Dim TOTAL As Integer = CInt(Decimal.Truncate(CDec(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)))

                    .Item("AJUS").Total = (.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior) - TOTAL
                    .Item("TOTA").Total = TOTAL
                    ' Uses +=, so DEDU must already hold the other deductions; running this method
                    ' twice adds a second adjustment, which is zero once the total is whole.
                    .Item("DEDU").Total += .Item("AJUS").Total
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    ' Same truncation for the card total, carrying the previous adjustment in the
                    ' same way.
                    Dim TOTAL As Integer = CInt(Decimal.Truncate(CDec(.Item("TARJ").Total + mTRABAJADOR.AJUSTE_anterior)))
                    .Item("AJUS").Total = (.Item("TARJ").Total + mTRABAJADOR.AJUSTE_anterior) - TOTAL
                    .Item("TARJ").Total = TOTAL
                    .Item("DEDU").Total += .Item("AJUS").Total
                Else
                    ' Every payment type other than EFECTIVO and TARJETA adjusts CHEQ
                    ' here. CInt throws OverflowException past the Integer range, and the
                    ' catch then leaves AJUS, CHEQ and DEDU unchanged.
                    Dim TOTAL As Integer = CInt(Decimal.Truncate(CDec(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)))
                    .Item("AJUS").Total = (.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior) - TOTAL
                    .Item("CHEQ").Total = TOTAL
                    .Item("DEDU").Total += .Item("AJUS").Total
                End If


            Catch ex As Exception
                MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)

            End Try


        End With

    End Function

    ''' <summary>
    ''' Rounds the payment total for EFECTIVO, CHEQUE or TARJETA to whole units and moves the
    ''' rounding difference into REDO and DEDU. Any other TipoPago changes nothing here, unlike
    ''' d_AJUS_AJUSTES_, which sends every other type to CHEQ.
    ''' </summary>
    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        With mCONCEPTOS
            Try


                '12 AJUSTE EN EFECTIVO . REDONDEOS 

                Dim REDO As Double
                Dim Entero As Double
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode rounds midpoints to even. Example: 1234.60 becomes
                    ' 1235, giving REDO -0.40, while 1234.50 becomes 1234, giving REDO 0.50.
                    Entero = Math.Round(.Item("TOTA").Total, 0)
                    REDO = .Item("TOTA").Total - Entero
                    ' Rounding REDO to two decimals removes the floating-point residue left by the
                    ' subtraction before it is stored and added to DEDU.
                    REDO = Math.Round(REDO, 2)
                    .Item("REDO").Total = REDO
                    .Item("TOTA").Total = Entero
                    ' If d_AJUS_AJUSTES_ has already truncated this total, no fraction is left and
                    ' REDO adds zero to DEDU.
                    .Item("DEDU").Total += .Item("REDO").Total
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    ' Applies the same rounding to the cheque total.
                    Entero = Math.Round(.Item("CHEQ").Total, 0)
                    REDO = .Item("CHEQ").Total - Entero
                    REDO = Math.Round(REDO, 2)
                    .Item("REDO").Total = REDO
                    .Item("CHEQ").Total = Entero
                    .Item("DEDU").Total += .Item("REDO").Total
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    ' Applies the same rounding to the card total.
                    Entero = Math.Round(.Item("TARJ").Total, 0)
                    REDO = .Item("TARJ").Total - Entero
                    REDO = Math.Round(REDO, 2)
                    .Item("REDO").Total = REDO
                    .Item("TARJ").Total = Entero
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            Catch ex As Exception
                MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)

            End Try
        End With
    End Function

    ''' <summary>
    ''' Sums the concepts listed in gPARAMS02.ConceptosPrevisionSocial into 49, then splits that sum
    ''' into an exempt part, capped at the minimum wage times the counted days, and a taxed
    ''' remainder. The exempt part is added to EXEN and the taxed part to PGR1.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    Try

                        Dim i As Integer
                        Dim dMax As Double
                        Dim exen As Double
                        Dim GR1 As Double

                        ' The counted days are DVIG + DVAC + DPEND, so c_DIAS_DiasVacaciones has
                        ' to run first for vacation days to raise the cap. CInt rounds a .5 sum to
                        ' even: 14.5 becomes 14.
                        i = CInt(.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                        Dim sm As Double
                        sm = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        dMax = sm * i
                        ' The cap keeps only whole units. Example: a minimum wage of 200.55 over
                        ' 15 days gives 3008.25, which is truncated to 3008.
                        dMax = CDbl(Decimal.Truncate(CDec(dMax)))

                        ' Each listed key adds its Total to 49 with +=, so 49 has to start from
                        ' zero; if the loop fails partway, 49 keeps a partial sum and the split
                        ' below is skipped.
                        For Each cc As Object In gPARAMS02.ConceptosPrevisionSocial
                            .Item("49").Total += mCONCEPTOS.Item(cc).Total
                        Next

                        ' Takes the smaller of the sum and the cap. Example: a sum of 3500 against
                        ' a cap of 3000 gives EX49 3000, adds 500 to PGR1, and sets Exento 3000
                        ' and Gravado 500; a sum of 2500 is exempt in full.
                        exen = IIf(.Item("49").Total <= dMax, .Item("49").Total, dMax)
                        .Item("EX49").Total = exen
                        .Item("EXEN").Total += .Item("EX49").Total
                        .Item("PGR1").Total += (.Item("49").Total - .Item("EX49").Total)
                        .Item("49").Exento = exen
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                    Catch ex As Exception
                        MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
                    End Try

                End With

            End With

        End With

    End Function

    ''' <summary>
    ''' Sets DVAC, the vacation days that c_49_PREVISION_SOCIAL_ counts toward its cap.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim Dias As Integer = 0

        With mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    Try
                        ' A captured DVAC takes Cap1 when it is nonzero; a captured DVAC with Cap1
                        ' zero keeps its previous Total.
                        If .Item("DVAC").Capturado = True Then
                            If .Item("DVAC").Cap1 <> 0 Then
                                .Item("DVAC").Total = .Item("DVAC").Cap1

                            End If
                        Else
                            ' An uncaptured DVAC takes the worker's DiasVacaciones, but only when
                            ' that count is positive; zero or negative counts leave Total as it
                            ' was.
                            Dim Dia As Integer = mTRABAJADOR.DiasVacaciones
                            If Dia > 0 Then

                                .Item("DVAC").Total = Dia

                            End If
                        End If

                    Catch ex As Exception

                        MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)

                    End Try
                End With

            End With
        End With
    End Function



End Class
