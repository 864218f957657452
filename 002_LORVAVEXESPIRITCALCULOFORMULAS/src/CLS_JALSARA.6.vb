' Computes the payroll deduction concepts for one worker and one period. Each method writes the
' Total of one entry in the concepts collection, which is keyed by concept code and shared by all
' the methods. Most methods copy a captured amount: either the first nonzero of Cap1, Cap2 and
' Cap3, or Cap1 only when the concept is flagged Capturado. A few derive the amount from the
' minimum wage in gPARAMS02, the worker's daily salary, the period days or other concepts' totals.
' The last two methods move the fractional part of net pay into an adjustment concept and add it
' to DEDU, so they depend on TOTA, CHEQ and DEDU already being computed.
Imports System.Data.SqlClient

Partial Public Class CLS_JALSARA
    Implements I_FORMULARIO


#Region " d_ "

    ''' <summary>
    ''' Declared without a return type and with no Return, so the function hands back Nothing; its
    ''' only effect is on mCONCEPTOS("59").Total. A captured value overrides the formula, and a
    ''' captured zero clears the Total.
    ''' </summary>
    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim gSalarioMinimoDf As Double = gPARAMS02.SalarioMinimoDf
            ' This is the salary threshold, 2.4 times the minimum wage. For example, a minimum
            ' wage of 100 gives a threshold of 240.
            Dim Con59topesal As Double = gSalarioMinimoDf * 2 * 1.2

            If mCONCEPTO("59").Capturado Then
                If mCONCEPTO("59").Cap1 <> 0 Then
                    mCONCEPTO("59").Total = mCONCEPTO("59").Cap1
                Else
                    mCONCEPTO("59").Total = 0
                End If
            Else
                ' The formula applies only when the daily salary is strictly above the threshold
                ' and the DescuentoComedor parameter is on. Otherwise Total is not touched at all,
                ' so it keeps any earlier value.
                If oTRABAJADOR.SueldoDiario > Con59topesal And gPARAMS02.DescuentoComedor = True Then
                    Dim dtr As Integer
                    ' The day count comes from the DVIG and DPEND totals, so those concepts must
                    ' be computed before this one. Assigning their Double sum to an Integer rounds
                    ' to the nearest whole number, with halves going to the even number, so 6.5
                    ' days becomes 6.
                    dtr = mCONCEPTO("DVIG").Total + mCONCEPTO("DPEND").Total
                    ' For example, a minimum wage of 100 with DVIG 5 and DPEND 2 gives dtr 7, and
                    ' 100 × 0.2 × 7 = 140.
                    mCONCEPTO("59").Total = gSalarioMinimoDf * 0.2 * dtr
                End If
            End If
        Catch ex As Exception
            ' Any exception in the body is shown in a message box and not rethrown, so payroll
            ' processing continues with the concept's Total as last set.
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes the Total, checked in that order. For
    ''' example, Cap1 0, Cap2 50 and Cap3 80 gives 50. When all three are zero, Total is left
    ''' unchanged rather than reset. The Capturado flag is not checked.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTO("60A").Cap1 <> 0 Then
                mCONCEPTO("60A").Total = mCONCEPTO("60A").Cap1
            ElseIf mCONCEPTO("60A").Cap2 <> 0 Then
                mCONCEPTO("60A").Total = mCONCEPTO("60A").Cap2
            ElseIf mCONCEPTO("60A").Cap3 <> 0 Then
                mCONCEPTO("60A").Total = mCONCEPTO("60A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses the same first-nonzero rule over Cap1, Cap2 and Cap3 for concept 60B. If all three are
    ''' zero, the previous Total stays.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTO("60B").Cap1 <> 0 Then
                mCONCEPTO("60B").Total = mCONCEPTO("60B").Cap1
            ElseIf mCONCEPTO("60B").Cap2 <> 0 Then
                mCONCEPTO("60B").Total = mCONCEPTO("60B").Cap2
            ElseIf mCONCEPTO("60B").Cap3 <> 0 Then
                mCONCEPTO("60B").Total = mCONCEPTO("60B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the first-nonzero rule over the captures for concept 61. The worker and period
    ''' arguments play no part in the amount.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTO("61").Cap1 <> 0 Then
                mCONCEPTO("61").Total = mCONCEPTO("61").Cap1
            ElseIf mCONCEPTO("61").Cap2 <> 0 Then
                mCONCEPTO("61").Total = mCONCEPTO("61").Cap2
            ElseIf mCONCEPTO("61").Cap3 <> 0 Then
                mCONCEPTO("61").Total = mCONCEPTO("61").Cap3
            End If


        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only Cap1 is read, and the Capturado flag is not checked. A zero Cap1 always resets Total to
    ''' 0, so no earlier value survives. The balances collection does not affect the result.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim PRESTAMO_FONDO_AHORRO As Double
            Dim oSALDO As CLS_SALDOS

            If mCONCEPTOS("62").Cap1 <> 0 Then
                mCONCEPTOS("62").Total = mCONCEPTOS("62").Cap1
            Else
                mCONCEPTOS("62").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only when concept 64A is flagged Capturado: Cap1 becomes the Total, or 0 if Cap1 is
    ''' zero. An uncaptured concept keeps its existing Total.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTO("64A").Capturado Then
                If mCONCEPTO("64A").Cap1 <> 0 Then
                    mCONCEPTO("64A").Total = mCONCEPTO("64A").Cap1
                Else
                    mCONCEPTO("64A").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured value wins, as Cap1 or 0. Otherwise a worker with a non-blank Referencia is
    ''' charged 0.2 minimum wages per period day. For example, a minimum wage of 100 over 7 days
    ''' gives 140.
    ''' </summary>
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            If mCONCEPTO("65").Capturado Then
                If mCONCEPTO("65").Cap1 <> 0 Then
                    mCONCEPTO("65").Total = mCONCEPTO("65").Cap1
                Else
                    mCONCEPTO("65").Total = 0
                End If
            Else
                Dim gSalarioMinimoDf As Double = gPARAMS02.SalarioMinimoDf
                ' If Referencia is Nothing, calling Trim raises an exception, which lands in the
                ' message-box handler and leaves Total untouched. A blank or all-space Referencia
                ' skips the charge and also leaves Total unchanged.
                If oTRABAJADOR.Referencia.Trim <> "" Then
                    mCONCEPTO("65").Total = gSalarioMinimoDf * 0.2 * oPERIODO.Dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses the Capturado rule on concept 65A: Cap1, or 0 when Cap1 is zero. When the concept is
    ''' not captured, nothing is written.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTO("65A").Capturado Then
                If mCONCEPTO("65A").Cap1 <> 0 Then
                    mCONCEPTO("65A").Total = mCONCEPTO("65A").Cap1
                Else
                    mCONCEPTO("65A").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-nonzero rule over Cap1, Cap2 and Cap3 for concept 65B. Total is unchanged
    ''' when all three are zero.
    ''' </summary>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTO("65B").Cap1 <> 0 Then
                mCONCEPTO("65B").Total = mCONCEPTO("65B").Cap1
            ElseIf mCONCEPTO("65B").Cap2 <> 0 Then
                mCONCEPTO("65B").Total = mCONCEPTO("65B").Cap2
            ElseIf mCONCEPTO("65B").Cap3 <> 0 Then
                mCONCEPTO("65B").Total = mCONCEPTO("65B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 counts days rather than money: it is multiplied by the worker's daily salary, so 3 days
    ''' at 250 gives 750. Cap2 and Cap3 are amounts and are copied as they are. Total is unchanged
    ''' when all three are zero.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If mCONCEPTO("65C").Cap1 <> 0 Then
                mCONCEPTO("65C").Total = mCONCEPTO("65C").Cap1 * oTRABAJADOR.SueldoDiario
            ElseIf mCONCEPTO("65C").Cap2 <> 0 Then
                mCONCEPTO("65C").Total = mCONCEPTO("65C").Cap2
            ElseIf mCONCEPTO("65C").Cap3 <> 0 Then
                mCONCEPTO("65C").Total = mCONCEPTO("65C").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the first-nonzero rule over Cap1, Cap2 and Cap3 for concept 65D, without a Capturado
    ''' check.
    ''' </summary>
    Public Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTO("65D").Cap1 <> 0 Then
                mCONCEPTO("65D").Total = mCONCEPTO("65D").Cap1
            ElseIf mCONCEPTO("65D").Cap2 <> 0 Then
                mCONCEPTO("65D").Total = mCONCEPTO("65D").Cap2
            ElseIf mCONCEPTO("65D").Cap3 <> 0 Then
                mCONCEPTO("65D").Total = mCONCEPTO("65D").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_65D_CLASES_INGLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-nonzero rule over the captures for concept 65E. All zeros leave the earlier
    ''' Total in place.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTO("65E").Cap1 <> 0 Then
                mCONCEPTO("65E").Total = mCONCEPTO("65E").Cap1
            ElseIf mCONCEPTO("65E").Cap2 <> 0 Then
                mCONCEPTO("65E").Total = mCONCEPTO("65E").Cap2
            ElseIf mCONCEPTO("65E").Cap3 <> 0 Then
                mCONCEPTO("65E").Total = mCONCEPTO("65E").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the first-nonzero rule over Cap1, Cap2 and Cap3 for concept 65F.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTO("65F").Cap1 <> 0 Then
                mCONCEPTO("65F").Total = mCONCEPTO("65F").Cap1
            ElseIf mCONCEPTO("65F").Cap2 <> 0 Then
                mCONCEPTO("65F").Total = mCONCEPTO("65F").Cap2
            ElseIf mCONCEPTO("65F").Cap3 <> 0 Then
                mCONCEPTO("65F").Total = mCONCEPTO("65F").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-nonzero rule over the captures for concept 65G. A negative capture counts as
    ''' nonzero and is copied as it is.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTO("65G").Cap1 <> 0 Then
                mCONCEPTO("65G").Total = mCONCEPTO("65G").Cap1
            ElseIf mCONCEPTO("65G").Cap2 <> 0 Then
                mCONCEPTO("65G").Total = mCONCEPTO("65G").Cap2
            ElseIf mCONCEPTO("65G").Cap3 <> 0 Then
                mCONCEPTO("65G").Total = mCONCEPTO("65G").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the first-nonzero rule over Cap1, Cap2 and Cap3 for concept 65H. Total is unchanged
    ''' when all three are zero.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTO("65H").Cap1 <> 0 Then
                mCONCEPTO("65H").Total = mCONCEPTO("65H").Cap1
            ElseIf mCONCEPTO("65H").Cap2 <> 0 Then
                mCONCEPTO("65H").Total = mCONCEPTO("65H").Cap2
            ElseIf mCONCEPTO("65H").Cap3 <> 0 Then
                mCONCEPTO("65H").Total = mCONCEPTO("65H").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses the Capturado rule on concept 65I: Cap1, or 0 when Cap1 is zero. The balances argument
    ''' plays no part in the amount.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTO("65I").Capturado Then
                If mCONCEPTO("65I").Cap1 <> 0 Then
                    mCONCEPTO("65I").Total = mCONCEPTO("65I").Cap1
                Else
                    mCONCEPTO("65I").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the Capturado rule on concept 65J. An uncaptured concept keeps its existing Total.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTO("65J").Capturado Then
                If mCONCEPTO("65J").Cap1 <> 0 Then
                    mCONCEPTO("65J").Total = mCONCEPTO("65J").Cap1
                Else
                    mCONCEPTO("65J").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-nonzero rule over Cap1, Cap2 and Cap3 for concept 66A.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTO("66A").Cap1 <> 0 Then
                mCONCEPTO("66A").Total = mCONCEPTO("66A").Cap1
            ElseIf mCONCEPTO("66A").Cap2 <> 0 Then
                mCONCEPTO("66A").Total = mCONCEPTO("66A").Cap2
            ElseIf mCONCEPTO("66A").Cap3 <> 0 Then
                mCONCEPTO("66A").Total = mCONCEPTO("66A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-nonzero rule over the captures for concept 66B. All zeros leave Total
    ''' unchanged.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTO("66B").Cap1 <> 0 Then
                mCONCEPTO("66B").Total = mCONCEPTO("66B").Cap1
            ElseIf mCONCEPTO("66B").Cap2 <> 0 Then
                mCONCEPTO("66B").Total = mCONCEPTO("66B").Cap2
            ElseIf mCONCEPTO("66B").Cap3 <> 0 Then
                mCONCEPTO("66B").Total = mCONCEPTO("66B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-nonzero rule over Cap1, Cap2 and Cap3 for concept 66C.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTO("66C").Cap1 <> 0 Then
                mCONCEPTO("66C").Total = mCONCEPTO("66C").Cap1
            ElseIf mCONCEPTO("66C").Cap2 <> 0 Then
                mCONCEPTO("66C").Total = mCONCEPTO("66C").Cap2
            ElseIf mCONCEPTO("66C").Cap3 <> 0 Then
                mCONCEPTO("66C").Total = mCONCEPTO("66C").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-nonzero rule over the captures for concept 67. The balances argument plays no
    ''' part in the amount.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTO("67").Cap1 <> 0 Then
                mCONCEPTO("67").Total = mCONCEPTO("67").Cap1
            ElseIf mCONCEPTO("67").Cap2 <> 0 Then
                mCONCEPTO("67").Total = mCONCEPTO("67").Cap2
            ElseIf mCONCEPTO("67").Cap3 <> 0 Then
                mCONCEPTO("67").Total = mCONCEPTO("67").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-nonzero rule over Cap1, Cap2 and Cap3 for concept 68.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTO("68").Cap1 <> 0 Then
                mCONCEPTO("68").Total = mCONCEPTO("68").Cap1
            ElseIf mCONCEPTO("68").Cap2 <> 0 Then
                mCONCEPTO("68").Total = mCONCEPTO("68").Cap2
            ElseIf mCONCEPTO("68").Cap3 <> 0 Then
                mCONCEPTO("68").Total = mCONCEPTO("68").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-nonzero rule over the captures for concept 69. Total is unchanged when all
    ''' three are zero.
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTO("69").Cap1 <> 0 Then
                mCONCEPTO("69").Total = mCONCEPTO("69").Cap1
            ElseIf mCONCEPTO("69").Cap2 <> 0 Then
                mCONCEPTO("69").Total = mCONCEPTO("69").Cap2
            ElseIf mCONCEPTO("69").Cap3 <> 0 Then
                mCONCEPTO("69").Total = mCONCEPTO("69").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Works only when concept 79 is flagged Capturado. Cap1 is a number of hours, each valued at
    ''' one eighth of the daily salary. Cap2 is a direct amount. When both are zero, Total is reset
    ''' to 0. The annual, balance and overtime collections do not affect the result.
    ''' </summary>
    Public Function d_79_HorasNoLaboradas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("79")

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    ' For example, a daily salary of 400 gives 50 per hour, so Cap1 = 4 hours
                    ' deducts 200.
                    CONCEPTO.Total = mTRABAJADOR.SueldoDiario / 8 * CONCEPTO.Cap1

                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                Else
                    CONCEPTO.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_79_HorasNoLaboradas() : " & ex.Message)
        End Try
    End Function
    'AJUS => AJUSTES 
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Cash payment, detected by a case-insensitive and trimmed match on TipoPago, adjusts
            ' TOTA. Every other payment type adjusts CHEQ instead.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' The net amount plus the worker's carried-over adjustment is truncated toward
                ' zero. It is not rounded: 1234.85 becomes 1234 and -3.4 becomes -3. A sum outside
                ' the Int32 range makes Convert.ToInt32 throw, which the handler catches before
                ' anything is written.
                Dim redondeo As Integer = Convert.ToInt32(Decimal.Truncate(mCONCEPTO("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))
                ' The dropped fraction becomes the adjustment. For example, TOTA 1234.75 with
                ' AJUSTE_anterior 0.10 gives AJUS 0.85 and TOTA 1234.
                mCONCEPTO("AJUS").Total = mCONCEPTO("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - redondeo
                mCONCEPTO("TOTA").Total = redondeo
                ' The fraction is added to the deductions so that they balance against the reduced
                ' net. DEDU grows on every call, so the method must run only once per calculation.
                mCONCEPTO("DEDU").Total += mCONCEPTO("AJUS").Total
            Else
                ' Non-cash payments get the same truncation, applied to CHEQ instead of TOTA.
                Dim redondeo As Integer = Convert.ToInt32(Decimal.Truncate(mCONCEPTO("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))
                mCONCEPTO("AJUS").Total = mCONCEPTO("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - redondeo
                mCONCEPTO("CHEQ").Total = redondeo
                mCONCEPTO("DEDU").Total += mCONCEPTO("AJUS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function
    'REDO -> redondeo
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim RED01 As Double
            Dim REDO As Double

            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Math.Round with 0 digits uses the default rounding of halves to the even number.
                ' So 1234.5 becomes 1234, while 1235.5 becomes 1236.
                RED01 = Math.Round(mCONCEPTO("TOTA").Total, 0)
                ' The difference can be negative when TOTA rounds up. For example, 1234.75 rounds
                ' to 1235, giving REDO -0.25, which then lowers DEDU. If TOTA is already whole,
                ' for instance after d_AJUS_AJUSTES_, REDO is 0.
                REDO = mCONCEPTO("TOTA").Total - RED01
                ' Rounding to cents removes the tiny binary remainders that Double subtraction can
                ' leave, before the value is stored and added to DEDU.
                REDO = Math.Round(REDO, 2)
                mCONCEPTO("REDO").Total = REDO
                mCONCEPTO("TOTA").Total = RED01
                ' As in the adjustment method, DEDU is increased on every call, so running the
                ' method twice would count the difference twice.
                mCONCEPTO("DEDU").Total += mCONCEPTO("REDO").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

#End Region


End Class
