' Payroll deduction formulas. Each method takes a worker, a period and a collection of concepts
' keyed by code, and writes the Total of one concept. Most methods copy a captured amount, taking
' the first nonzero of Cap1, Cap2 and Cap3. Others first check the Capturado flag and then either
' zero the Total or leave it alone, or fall back: 63 adds up loan installments from a balances
' collection, and 65 computes an amount from a global minimum wage parameter and the period's
' days. The final adjustment method reads the already computed TOTA or CHEQ totals, so it has to
' run after them; it rounds that net amount down to whole units and moves the fraction into AJUS
' and DEDU. Every method catches any exception, for example from a concept lookup, shows it in a
' message box and returns normally with Nothing, because none declares a return type or returns a
' value.
Imports System.Math
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.UTILIDADES
Imports LORVAVEX.ESPIRIT.BASEDATOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_WELREVO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Concept 60A takes the first nonzero captured amount in order Cap1, Cap2, Cap3. For example,
    ''' Cap1=0, Cap2=150, Cap3=80 gives Total=150. If all three are zero, Total is not assigned and
    ''' keeps whatever value it already had.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60A").Cap1 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf .Item("60A").Cap2 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap2
                ElseIf .Item("60A").Cap3 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap3
                End If
            End With

        Catch ex As Exception
            ' The method name is put in front of the error text so the message box shows which
            ' formula failed. Execution then goes on past the Try block, and the caller gets
            ' Nothing.
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 60B uses the same Cap1, Cap2, Cap3 first-nonzero cascade, and Total is left
    ''' untouched when all three are zero.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60B").Cap1 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap1
                ElseIf .Item("60B").Cap2 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap2
                ElseIf .Item("60B").Cap3 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try

    End Function

    '61 - PAGO POR CHEQUE TRABAJADOR 
    Public Function d_61_PAGO_X_CHEQUE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 61 is filled from the first nonzero of Cap1 to Cap3, and its Total is unchanged
        ' if none is set.
        Try
            With mCONCEPTOS
                If .Item("61").Cap1 <> 0 Then
                    .Item("61").Total = .Item("61").Cap1
                ElseIf .Item("61").Cap2 <> 0 Then
                    .Item("61").Total = .Item("61").Cap2
                ElseIf .Item("61").Cap3 <> 0 Then
                    .Item("61").Total = .Item("61").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_PAGO_X_CHEQUE_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This method reads and writes the same concept 61 with the same cascade as
    ''' d_61_PAGO_X_CHEQUE_. Given the same captured values, running either one or both gives the
    ''' same Total.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("61").Cap1 <> 0 Then
                    .Item("61").Total = .Item("61").Cap1
                ElseIf .Item("61").Cap2 <> 0 Then
                    .Item("61").Total = .Item("61").Cap2
                ElseIf .Item("61").Cap3 <> 0 Then
                    .Item("61").Total = .Item("61").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ' 62 - PRESTAMO P/FONDO DE AHORRO
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Only Cap1 is looked at for concept 62. Unlike the cascade methods, a zero Cap1 resets
        ' Total to 0, so an earlier value never carries through.
        Try
            If mCONCEPTOS.Item("62").Cap1 <> 0 Then
                mCONCEPTOS.Item("62").Total = mCONCEPTOS.Item("62").Cap1
            Else
                mCONCEPTOS.Item("62").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ' 63 - PRESTAMO CAJA DE AHORRO
    Public Function d_63_PRESTAMO_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' A captured 63 takes its amount only from Cap1, and a zero Cap1 means no deduction.
            ' Balances are used only when nothing was captured.
            If mCONCEPTOS.Item("63").Capturado Then
                If mCONCEPTOS.Item("63").Cap1 <> 0 Then
                    mCONCEPTOS.Item("63").Total = mCONCEPTOS.Item("63").Cap1
                Else
                    mCONCEPTOS.Item("63").Total = 0
                End If
            Else
                ' Total is cleared before the loop adds to it. Without this, a second run for the
                ' same worker would pile new installments on top of the old ones.
                mCONCEPTOS.Item("63").Total = 0
                ' With no balances collection, the concept stays at 0.
                If Not mSALDOS Is Nothing Then
                    Dim mSALDO As Double
                    ' Every balance record whose concept key is "63" adds to the Total, so several
                    ' open loans are charged in one period.
                    For Each mSaldoT As CLS_SALDOS In mSALDOS
                        If mSaldoT.ClaveConcepto = "63" Then
                            ' mSALDO is what would remain owing after this period's scheduled
                            ' installment (Descuento) is taken.
                            mSALDO = mSaldoT.Saldo - mSaldoT.Descuento
                            With mCONCEPTOS.Item("63")
                                ' If something would still remain, the full installment is
                                ' charged; otherwise only the remaining balance is charged. For
                                ' example, Saldo=500 and Descuento=200 adds 200. Saldo=150 and
                                ' Descuento=200 gives mSALDO=-50, which adds 150. Saldo=200 and
                                ' Descuento=200 gives mSALDO=0, which also takes the Saldo branch
                                ' and adds 200.
                                .Total += IIf(mSALDO > 0, mSaldoT.Descuento, mSaldoT.Saldo)
                            End With
                            ' The remaining balance can never go negative. Saldo is overwritten on
                            ' each matching record, so with several 63 loans it holds the last
                            ' loan's remainder, while Total holds the sum of all their charges.
                            mCONCEPTOS.Item("63").Saldo = IIf(mSALDO > 0, mSALDO, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " & ex.Message)
        End Try
    End Function

    '64 - CAJA DE AHORRO DESC TRABAJADOR
    Public Function d_64_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Concept 64 is set only when captured: Cap1 if nonzero, else 0. When it is not captured,
        ' Total keeps its earlier value and the balances and annual collections are not read.
        Try
            If mCONCEPTOS.Item("64").Capturado Then
                If mCONCEPTOS.Item("64").Cap1 <> 0 Then
                    mCONCEPTOS.Item("64").Total = mCONCEPTOS.Item("64").Cap1
                Else
                    mCONCEPTOS.Item("64").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_64_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 64A follows the same rule as 64: when captured, Total becomes Cap1, or 0 when Cap1
    ''' is zero. When not captured, Total is left as it was.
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

    '65 - HABITACION
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' For concept 65, a captured value overrides the computed one: Cap1 when nonzero,
        ' otherwise 0.
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    If .Item("65").Cap1 <> 0 Then
                        .Item("65").Total = .Item("65").Cap1
                    Else
                        .Item("65").Total = 0
                    End If
                Else
                    ' When not captured, the amount is derived from the global minimum wage
                    ' parameter in gPARAMS02.
                    Dim mSUELDO_MINIMO_DF As Double = gPARAMS02.SalarioMinimoDf
                    ' The computed amount applies only to workers whose Referencia is not blank
                    ' after trimming. Otherwise Total is not assigned.
                    If mTRABAJADOR.Referencia.Trim <> "" Then
                        ' The result is 20% of the minimum wage for each day of the period. For
                        ' example, a wage of 100 over a 15-day period gives 100 × 0.2 × 15 = 300.
                        .Item("65").Total = mSUELDO_MINIMO_DF * 0.2 * mPERIODO.Dias
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65A is set only when captured: Cap1, or 0 when Cap1 is zero. When not captured, its
    ''' Total is unchanged.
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
    ''' For a captured 66, Cap1 is tried, then Cap2, and otherwise Total is 0. Cap3 is never read.
    ''' When not captured, Total is left alone.
    ''' </summary>
    Public Function d_66_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("66").Capturado Then
                    If .Item("66").Cap1 <> 0 Then
                        .Item("66").Total = .Item("66").Cap1
                    ElseIf .Item("66").Cap2 <> 0 Then
                        .Item("66").Total = .Item("66").Cap2
                    Else
                        .Item("66").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_66_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    '' '----------------- PARTE 4 -----------======-------==========
    '65B - DEDUCCION DE GAFETES
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 65B takes the first nonzero of Cap1, Cap2 and Cap3, and Total is not touched
        ' when all are zero.
        Try
            With mCONCEPTOS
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

    '65C - PAGO EN DIAS
    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' For concept 65C, Cap1 and the other two captures mean different things: Cap1 is a count
        ' to multiply by the daily wage, while Cap2 and Cap3 are used as amounts directly.
        Try
            With mCONCEPTOS
                If .Item("65C").Cap1 <> 0 Then
                    ' Cap1 is multiplied by the worker's SueldoDiario. For example, Cap1=3 with a
                    ' daily wage of 250 gives 750.
                    .Item("65C").Total = .Item("65C").Cap1 * mTRABAJADOR.SueldoDiario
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

    '65D - CLASES DE INGLES
    Public Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 65D uses the Cap1, Cap2, Cap3 first-nonzero cascade and keeps its previous Total
        ' when all are zero.
        Try
            With mCONCEPTOS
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

    '65E - OTRAS DEDUCCIONES
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 65E uses the same first-nonzero cascade, with no change when nothing was
        ' captured.
        Try
            With mCONCEPTOS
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

    '65F - TARJETA SALUD
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 65F is filled from the first nonzero capture, checked in order Cap1, Cap2, Cap3.
        Try
            With mCONCEPTOS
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

    '65G - UNIFORMES
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 65G uses the first-nonzero cascade, and its Total is untouched if all captures
        ' are zero.
        Try
            With mCONCEPTOS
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

    '65H - POBLADO APOYO
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 65H uses the first-nonzero cascade over Cap1 to Cap3.
        Try
            With mCONCEPTOS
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
    ''' Concept 65I is set only when Capturado is true: Cap1, or 0 when Cap1 is zero. Otherwise
    ''' Total keeps its prior value.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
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
    ''' Concept 65J follows the captured-only rule: Cap1, or 0 when Cap1 is zero. When not captured,
    ''' Total is not modified.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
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

    '66A - CURSO DE INGLES
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 66A takes the first nonzero of Cap1, Cap2 and Cap3, and Total is left as it was
        ' when all are zero.
        Try
            With mCONCEPTOS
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

    '66B - CURSO DE FRANCES
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 66B uses the same cascade as 66A.
        Try
            With mCONCEPTOS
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

    '66C - DESCUENTO POR CALZADO
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 66C uses the first-nonzero cascade, checked in order Cap1, Cap2, Cap3.
        Try
            With mCONCEPTOS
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


    '67 - AJUSTE SUELDO NETO
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' Concept 67 takes the first nonzero captured amount. The balances collection is accepted
        ' but not read here.
        Try
            With mCONCEPTOS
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

    '68 - DESCUENTOS POR VENTA
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 68 uses the first-nonzero cascade over its three captures, with no change when
        ' all are zero.
        Try
            With mCONCEPTOS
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

    '69 - OTROS DESCUENTOS
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 69 uses the first-nonzero cascade, so a captured Cap1 always wins over Cap2 and
        ' Cap3.
        Try
            With mCONCEPTOS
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

    '' '-------------------- PARTE 5 ----===========----=========
    'Ajustes
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' This method must run after TOTA or CHEQ hold their final amounts, because it rounds that
        ' amount in place. It should run only once per calculation, since DEDU is added to rather
        ' than assigned.
        Try
            With mCONCEPTOS
                ' The pay type is trimmed and upper-cased, so "efectivo " also matches. Any other
                ' value, including blank, goes to the CHEQ branch.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' The net amount plus the worker's carried-over adjustment is truncated toward
                    ' zero to a whole number. For example, TOTA=1234.56 and AJUSTE_anterior=0.30
                    ' give 1234.86, which truncates to VARIAB=1234.
                    Dim VARIAB As Integer = Convert.ToInt32(Decimal.Truncate(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))
                    ' AJUS receives the dropped fraction. In the example, 1234.86 - 1234 = 0.86.
                    ' For a negative sum such as -10.4, truncation gives -10 and AJUS becomes
                    ' -0.4.
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - VARIAB
                    ' The net total is replaced by the whole-number amount, 1234 in the example.
                    .Item("TOTA").Total = VARIAB
                    ' The fraction is added to the deductions, so DEDU includes the amount
                    ' withheld by rounding.
                    .Item("DEDU").Total += .Item("AJUS").Total
                Else
                    ' For non-cash payment, the same truncation is applied to the CHEQ total plus
                    ' the carried-over adjustment.
                    Dim VARIAB As Integer = Convert.ToInt32(Decimal.Truncate(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))
                    ' As in the cash branch, AJUS is the fractional part removed by the
                    ' truncation.
                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - VARIAB
                    .Item("CHEQ").Total = VARIAB
                    ' The CHEQ fraction is added to DEDU just as in the cash branch. A second call
                    ' would add its new AJUS to DEDU again.
                    .Item("DEDU").Total += .Item("AJUS").Total
                End If

            End With

        Catch ex As Exception
            ' Any failure, such as a missing TOTA, CHEQ, AJUS or DEDU concept, is shown here. Some
            ' totals may already have been changed by then.
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function
End Class
