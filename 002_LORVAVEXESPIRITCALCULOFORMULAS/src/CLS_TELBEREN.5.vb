' Computes this worker's deduction concepts for one period and the final rounding adjustments, all
' by writing the Total of items in the shared concepts collection in place. Most deductions follow
' one pattern. A value the user captured in Cap1, Cap2 or Cap3 becomes the Total. A few concepts
' instead derive an amount from the worker's daily wage, the global minimum-wage parameter in
' gPARAMS02 or the period's days. The closing methods read and rewrite the summary items TOTA,
' CHEQ and DEDU, so they need those totals already filled. Each method catches its own exceptions
' and shows them in a message box, so a failure in one concept does not stop the others.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CONSTANTES
Imports LORVAVEX.ESPIRIT.CALCULO.MANEJADOR_DE_DATOS

Partial Public Class CLS_TELBEREN
    Implements I_FORMULARIO

#Region "Publicas"


#Region "DESCUENTOS"

    ''' <summary>
    ''' Food deduction for concept 59. A captured value always wins. Otherwise a computed charge
    ''' applies only to higher earners when the canteen-discount parameter is on.
    ''' </summary>
    Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Declared as Integer, so the sum of the DVIG and DPEND totals is converted to a whole
            ' number before it is used as a day count.
            Dim mVD As Integer
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mSMD As Double = gPARAMS02.SalarioMinimoDf
                        ' The threshold is twice the minimum wage plus 20%. For example, a minimum
                        ' wage of 100 gives 100 * 2 * 1.2 = 240 per day.
                        Dim mTOPE As Double = mSMD * 2 * 1.2
                        ' Capturado means the user entered the concept by hand for this run, so
                        ' the formula below is bypassed entirely.
                        If mCONCEPTOS.Item("59").Capturado Then
                            If mCONCEPTOS.Item("59").Cap1 <> Cero Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                            Else
                                ' A capture with an empty Cap1 is taken as an explicit zero, not
                                ' as a request to fall back to the formula.
                                mCONCEPTOS.Item("59").Total = 0
                            End If
                        Else
                            ' Both conditions must hold. A worker at or below the threshold, or a
                            ' run with DescuentoComedor off, leaves Total exactly as it was before
                            ' the call.
                            If mTRABAJADOR.SueldoDiario > mTOPE AndAlso gPARAMS02.DescuentoComedor Then
                                ' Depends on concepts DVIG and DPEND already holding their totals
                                ' for this period, so they must be computed before this method
                                ' runs.
                                mVD = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total
                                ' This is 20% of the minimum wage per counted day. For example,
                                ' with a minimum wage of 100, DVIG = 5 and DPEND = 2, the total is
                                ' 100 * 0.2 * 7 = 140.
                                mCONCEPTOS.Item("59").Total = mSMD * 0.2 * mVD
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' The exception is not rethrown. The run continues and concept 59 keeps whatever Total
            ' it had when the failure occurred.
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first non-Cero capture in the order Cap1, Cap2, Cap3. If all three are Cero, Total
    ''' is not touched, so any earlier value stays.
    ''' </summary>
    Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60A").Cap1 <> Cero Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf .Item("60A").Cap2 <> Cero Then
                    .Item("60A").Total = .Item("60A").Cap2
                ElseIf .Item("60A").Cap3 <> Cero Then
                    .Item("60A").Total = .Item("60A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-Cero cascade over Cap1 to Cap3 for concept 60B. The worker and period
    ''' arguments are not consulted.
    ''' </summary>
    Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60B").Cap1 <> Cero Then
                    .Item("60B").Total = .Item("60B").Cap1
                ElseIf .Item("60B").Cap2 <> Cero Then
                    .Item("60B").Total = .Item("60B").Cap2
                ElseIf .Item("60B").Cap3 <> Cero Then
                    .Item("60B").Total = .Item("60B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Salary advance. Total takes the first captured value that is not Cero. When none is set, the
    ''' previous Total is left unchanged rather than cleared.
    ''' </summary>
    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("61").Cap1 <> Cero Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> Cero Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> Cero Then
                        .Item("61").Total = .Item("61").Cap3
                    End If
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The amount for concept 62 is read from the capture of concept 63. The savings-balance
    ''' collection passed in is not read here.
    ''' </summary>
    Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                'ES EL 62 PERO LOS USUARIOS LO AFECTAN EN EL 63
                If .Item("63").Cap1 <> Cero Then
                    .Item("62").Total = .Item("63").Cap1
                Else
                    ' Reset explicitly, so a 62 total from an earlier calculation does not survive
                    ' when 63 has no capture.
                    .Item("62").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Acts only when the concept is marked as captured. An uncaptured 64A keeps its existing
    ''' Total.
    ''' </summary>
    Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("64A").Capturado Then
                    If .Item("64A").Cap1 <> Cero Then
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
    ''' Housing deduction for concept 65. A manual capture overrides the formula, and a captured
    ''' empty Cap1 forces zero.
    ''' </summary>
    Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("65").Capturado Then
                            If mCONCEPTOS.Item("65").Cap1 <> Cero Then
                                mCONCEPTOS.Item("65").Total = mCONCEPTOS.Item("65").Cap1
                            Else
                                mCONCEPTOS.Item("65").Total = 0
                            End If
                        Else
                            Dim mSMD As Double = gPARAMS02.SalarioMinimoDf
                            ' The formula applies only to workers whose Referencia is non-blank
                            ' after trimming. For everyone else the Total is left as is.
                            If mTRABAJADOR.Referencia.Trim <> "" Then
                                ' This is 20% of the minimum wage per period day. For example, a
                                ' minimum wage of 100 and a 7-day period give 100 * 0.2 * 7 = 140.
                                mCONCEPTOS.Item("65").Total = mSMD * 0.2 * mPERIODO.Dias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Receivable from the employee, taken only from an explicit capture. The balances collection
    ''' is not read, and uncaptured means untouched.
    ''' </summary>
    Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 <> Cero Then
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
    ''' Badge deduction. The three capture slots are checked in order and the first non-Cero one
    ''' becomes the Total.
    ''' </summary>
    Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65B").Cap1 <> Cero Then
                    .Item("65B").Total = .Item("65B").Cap1
                ElseIf .Item("65B").Cap2 <> Cero Then
                    .Item("65B").Total = .Item("65B").Cap2
                ElseIf .Item("65B").Cap3 <> Cero Then
                    .Item("65B").Total = .Item("65B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike its neighbours, the first slot here holds a day count rather than an amount.
    ''' </summary>
    Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65C").Cap1 <> Cero Then
                        ' Days are priced at the daily wage. For example, Cap1 = 3 with
                        ' SueldoDiario = 250 gives 750.
                        mCONCEPTOS.Item("65C").Total = mCONCEPTOS.Item("65C").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf mCONCEPTOS.Item("65C").Cap2 <> Cero Then
                        ' Cap2 and Cap3 are taken as ready amounts and are used only when Cap1 is
                        ' Cero.
                        mCONCEPTOS.Item("65C").Total = mCONCEPTOS.Item("65C").Cap2
                    ElseIf mCONCEPTOS.Item("65C").Cap3 <> Cero Then
                        mCONCEPTOS.Item("65C").Total = mCONCEPTOS.Item("65C").Cap3
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' English-class deduction for concept 65D, set from the first non-Cero capture slot. Otherwise
    ''' the prior Total is kept.
    ''' </summary>
    Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65D").Cap1 <> Cero Then
                    .Item("65D").Total = .Item("65D").Cap1
                ElseIf .Item("65D").Cap2 <> Cero Then
                    .Item("65D").Total = .Item("65D").Cap2
                ElseIf .Item("65D").Cap3 <> Cero Then
                    .Item("65D").Total = .Item("65D").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65D_CLASES_INGLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Catch-all deduction for concept 65E, using the same Cap1, Cap2, Cap3 priority.
    ''' </summary>
    Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65E").Cap1 <> Cero Then
                    .Item("65E").Total = .Item("65E").Cap1
                ElseIf .Item("65E").Cap2 <> Cero Then
                    .Item("65E").Total = .Item("65E").Cap2
                ElseIf .Item("65E").Cap3 <> Cero Then
                    .Item("65E").Total = .Item("65E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Health-card deduction for concept 65F. The first non-Cero capture is used, and an empty
    ''' capture leaves Total alone.
    ''' </summary>
    Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65F").Cap1 <> Cero Then
                    .Item("65F").Total = .Item("65F").Cap1
                ElseIf .Item("65F").Cap2 <> Cero Then
                    .Item("65F").Total = .Item("65F").Cap2
                ElseIf .Item("65F").Cap3 <> Cero Then
                    .Item("65F").Total = .Item("65F").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uniform deduction for concept 65G, copied from the highest-priority non-Cero capture slot.
    ''' </summary>
    Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65G").Cap1 <> Cero Then
                    .Item("65G").Total = .Item("65G").Cap1
                ElseIf .Item("65G").Cap2 <> Cero Then
                    .Item("65G").Total = .Item("65G").Cap2
                ElseIf .Item("65G").Cap3 <> Cero Then
                    .Item("65G").Total = .Item("65G").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 65H follows the same capture cascade. Nothing is derived from the worker or the
    ''' period.
    ''' </summary>
    Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65H").Cap1 <> Cero Then
                    .Item("65H").Total = .Item("65H").Cap1
                ElseIf .Item("65H").Cap2 <> Cero Then
                    .Item("65H").Total = .Item("65H").Cap2
                ElseIf .Item("65H").Cap3 <> Cero Then
                    .Item("65H").Total = .Item("65H").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Tool receivable for concept 65I, set only when captured. A captured empty Cap1 yields zero,
    ''' and uncaptured leaves it untouched.
    ''' </summary>
    Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65I").Capturado Then
                    If .Item("65I").Cap1 <> Cero Then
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
    ''' Receivable for concept 65J, handled like 65I: capture-driven, with the balances collection
    ''' passed in but not consulted.
    ''' </summary>
    Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65J").Capturado Then
                    If .Item("65J").Cap1 <> Cero Then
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
    ''' Concept 66A, set from the first non-Cero capture slot in order.
    ''' </summary>
    Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66A").Cap1 <> Cero Then
                    .Item("66A").Total = .Item("66A").Cap1
                ElseIf .Item("66A").Cap2 <> Cero Then
                    .Item("66A").Total = .Item("66A").Cap2
                ElseIf .Item("66A").Cap3 <> Cero Then
                    .Item("66A").Total = .Item("66A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 66B, set by the same cascade. When all slots are Cero, the earlier Total persists.
    ''' </summary>
    Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66B").Cap1 <> Cero Then
                    .Item("66B").Total = .Item("66B").Cap1
                ElseIf .Item("66B").Cap2 <> Cero Then
                    .Item("66B").Total = .Item("66B").Cap2
                ElseIf .Item("66B").Cap3 <> Cero Then
                    .Item("66B").Total = .Item("66B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Footwear deduction for concept 66C, taken from the first non-Cero capture.
    ''' </summary>
    Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66C").Cap1 <> Cero Then
                    .Item("66C").Total = .Item("66C").Cap1
                ElseIf .Item("66C").Cap2 <> Cero Then
                    .Item("66C").Total = .Item("66C").Cap2
                ElseIf .Item("66C").Cap3 <> Cero Then
                    .Item("66C").Total = .Item("66C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net-pay adjustment for concept 67, entered by hand through the capture slots. The balances
    ''' parameter is unused here.
    ''' </summary>
    Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("67").Cap1 <> Cero Then
                    .Item("67").Total = .Item("67").Cap1
                ElseIf .Item("67").Cap2 <> Cero Then
                    .Item("67").Total = .Item("67").Cap2
                ElseIf .Item("67").Cap3 <> Cero Then
                    .Item("67").Total = .Item("67").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sales deduction for concept 68, using the same capture-slot priority as the other manual
    ''' deductions.
    ''' </summary>
    Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Cap1 <> Cero Then
                    .Item("68").Total = .Item("68").Cap1
                ElseIf .Item("68").Cap2 <> Cero Then
                    .Item("68").Total = .Item("68").Cap2
                ElseIf .Item("68").Cap3 <> Cero Then
                    .Item("68").Total = .Item("68").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Last of the manual deductions, concept 69. An empty capture keeps the previous Total.
    ''' </summary>
    Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Cap1 <> Cero Then
                    .Item("69").Total = .Item("69").Cap1
                ElseIf .Item("69").Cap2 <> Cero Then
                    .Item("69").Total = .Item("69").Cap2
                ElseIf .Item("69").Cap3 <> Cero Then
                    .Item("69").Total = .Item("69").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
        End Try
    End Function

#End Region
#Region "MOVIMIENTOS AL TOTAL"

    ''' <summary>
    ''' Unworked hours for concept 79. Only the concepts collection and the worker's daily wage are
    ''' read. The annual, balance and overtime collections are accepted but not used.
    ''' </summary>
    Function d_79_HorasNoLaboradas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                   , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCON As CLS_CONCEPTO
            With mCONCEPTOS
                mCON = .Item("79")
                ' Without a capture the concept is skipped, so its Total stays as before.
                If mCON.Capturado Then
                    If mCON.Cap1 <> Cero Then
                        ' Cap1 is a number of hours priced at one eighth of the daily wage. For
                        ' example, SueldoDiario = 400 and 3 hours give 50 * 3 = 150.
                        mCON.Total = mTRABAJADOR.SueldoDiario / 8 * mCON.Cap1
                    ElseIf mCON.Cap2 <> Cero Then
                        mCON.Total = mCON.Cap2
                    Else
                        ' Captured but with both slots Cero means no deduction, so the Total is
                        ' forced to zero.
                        mCON.Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_HorasNoLaboradas() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Moves the fractional part of the net pay, plus the carried-over adjustment from the worker,
    ''' into concept AJUS so the paid amount becomes whole.
    ''' </summary>
    Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRUNC As Integer
        Try
            With mCONCEPTOS
                ' Comparison is case-insensitive and ignores surrounding spaces. Any other payment
                ' type goes to the CHEQ branch.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then 'SI ES EFECTIVO
                    ' Decimal.Truncate drops the fraction toward zero. For example, TOTA = 1234.56
                    ' with AJUSTE_anterior = 0.30 gives 1234.86, truncated to 1234. A result
                    ' beyond the Int32 range makes the conversion throw, which is caught below.
                    mTRUNC = CType(Decimal.Truncate(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior), Int32)
                    ' The leftover is 1234.86 - 1234 = 0.86. For a negative net such as -10.4,
                    ' truncation gives -10 and the leftover is -0.4.
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - mTRUNC
                    ' TOTA is overwritten only after AJUS has been computed from its original
                    ' value, so these two lines cannot be swapped.
                    .Item("TOTA").Total = mTRUNC
                    ' The leftover is added to deductions, so DEDU rises by exactly the amount
                    ' removed from TOTA and the two stay consistent.
                    .Item("DEDU").Total += .Item("AJUS").Total
                Else
                    ' Non-cash payments adjust CHEQ instead of TOTA, using the same
                    ' truncate-and-carry arithmetic.
                    mTRUNC = CType(Decimal.Truncate(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior), Int32)
                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - mTRUNC
                    .Item("CHEQ").Total = mTRUNC
                    ' As in the cash branch, DEDU absorbs the fraction taken off CHEQ.
                    .Item("DEDU").Total += .Item("AJUS").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds the cash net to the nearest whole unit and books the difference in concept REDO.
    ''' Non-cash workers are not affected.
    ''' </summary>
    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRUNC, mDIFE As Double
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then 'SI ES EFECTIVO
                    ' Math.Round with no mode argument rounds halves to even, so 1234.5 becomes
                    ' 1234 and 1235.5 becomes 1236. If TOTA is already whole, for instance after
                    ' d_AJUS_AJUSTES_, the difference is 0.
                    mTRUNC = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference can be negative. For example, TOTA = 1234.56 rounds to 1235,
                    ' giving -0.44.
                    mDIFE = .Item("TOTA").Total - mTRUNC
                    ' Trimmed to two decimals so floating-point residue from the subtraction does
                    ' not reach the REDO total.
                    mDIFE = Math.Round(mDIFE, 2)
                    .Item("REDO").Total = mDIFE
                    .Item("TOTA").Total = mTRUNC
                    ' Adding a negative REDO lowers deductions. With the example above, DEDU drops
                    ' by 0.44 while TOTA rises by 0.44.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class
