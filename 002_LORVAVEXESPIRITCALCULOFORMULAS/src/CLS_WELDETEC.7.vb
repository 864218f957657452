' Works out payroll deduction concepts, the net-pay adjustment and rounding, and several day-count
' and exempt-amount concepts. Each method writes into entries of the shared
' CLS_COLLECTION_CONCEPTOS, looked up by code, instead of returning a value. Most deduction
' methods take an amount the user entered in Cap1, Cap2 or Cap3, either gated by the entry's
' Capturado flag or picking the first nonzero slot. Several methods read totals that other methods
' must already have filled in. DVIG needs DVAC and DPXP, concept 49 needs DVIG, DVAC, DPEND and
' DPXP, and AJUS and REDO need the final TOTA or CHEQ and then change it. Every method catches its
' own exceptions and shows them in a message box, so the payroll run keeps going with whatever
' totals were already written.
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.CONTROLES
Imports LORVAVEX.ESPIRIT.CONSULTAS
Imports LORVAVEX.ESPIRIT.APLICACION
Imports System.Windows.Forms

Partial Public Class CLS_WELDETEC
    Implements I_FORMULARIO

#Region " CALCULO DE CONCEPTOS "
#Region " SECCION 65 "

    '*******************************************************************************************
    '*
    '*                                      CONCEPTOS DE DEDUCCION
    '*
    '*******************************************************************************************

    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***************************************************************************************************************************************************************************************
        Try
            '*****************************************************************************************************************************************************************************
            With mCONCEPTOS
                ' When concept 65 is flagged as entered by hand, Cap1 alone decides the result. A
                ' zero Cap1 forces Total to 0 and does not keep an earlier value, so clearing the
                ' entered amount clears the deduction.
                If .Item("65").Capturado Then
                    If .Item("65").Cap1 <> 0 Then
                        .Item("65").Total = .Item("65").Cap1
                    Else
                        .Item("65").Total = 0#
                    End If
                Else
                    Dim dSalarioMinimo As Double
                    ' The minimum wage comes from the global parameter object gPARAMS02, not from
                    ' the worker or the period, so every worker in the run uses the same base
                    ' here.
                    dSalarioMinimo = gPARAMS02.SalarioMinimoDf
                    ' Only workers with a non-blank Referencia get the computed amount: 20% of the
                    ' minimum wage for each day of the period. For example, a minimum wage of 200
                    ' over a 15-day period gives 200 × 0.2 × 15 = 600. A blank Referencia leaves
                    ' Total as it was.
                    If mTRABAJADOR.Referencia.Trim <> "" Then .Item("65").Total = dSalarioMinimo * 0.2 * mPERIODO.Dias
                End If


            End With
        Catch ex As Exception
            ' The exception is only shown, not rethrown, so the caller cannot tell that Total may
            ' be stale or half-set.
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same entered-amount rule as concept 65. When the entry is not flagged as entered, nothing is
    ''' computed and Total keeps its earlier value.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '***************************************************************************************************************************************************************************************
        Try
            '*****************************************************************************************************************************************************************************
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0#
                    End If
                Else
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Priority pick: the first nonzero of Cap1, Cap2, Cap3 becomes Total, whatever the Capturado
    ''' flag says.
    ''' </summary>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***************************************************************************************************************************************************************************************
        Try
            '*****************************************************************************************************************************************************************************
            With mCONCEPTOS
                ' Any nonzero value wins, negatives included. Cap1 = 0, Cap2 = 150, Cap3 = 90
                ' gives 150. If all three are zero, Total is not reset and keeps whatever it held
                ' before.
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
    ''' Unlike its sibling deductions, the first slot here is a quantity that gets priced, while the
    ''' other two are plain amounts.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***************************************************************************************************************************************************************************************
        Try
            '*****************************************************************************************************************************************************************************
            With mCONCEPTOS
                If .Item("65C").Cap1 <> 0 Then
                    ' Cap1 is multiplied by the worker's daily salary, so it acts as a number of
                    ' days. For example, Cap1 = 3 and SueldoDiario = 250 give 750. Cap2 and Cap3
                    ' below are copied unchanged.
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
    ''' <summary>
    ''' Same first-nonzero pick over Cap1, Cap2 and Cap3 for concept 65D. All zeros leave Total
    ''' untouched.
    ''' </summary>
    Public Function d_65D_LIBROS_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***************************************************************************************************************************************************************************************
        Try
            '*****************************************************************************************************************************************************************************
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
            MessageBox.Show("d_65D_LIBROS_INGLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero pick for concept 65E. Its order and its behaviour on all-zero slots match
    ''' 65B.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***************************************************************************************************************************************************************************************
        Try
            '*****************************************************************************************************************************************************************************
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
    ''' <summary>
    ''' Same first-nonzero pick for concept 65F. Slot values are copied as amounts with no scaling.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***************************************************************************************************************************************************************************************
        Try
            '*****************************************************************************************************************************************************************************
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
    ''' <summary>
    ''' Same first-nonzero pick for concept 65G. Cap1 takes precedence even when a later slot is
    ''' larger.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***************************************************************************************************************************************************************************************
        Try
            '*****************************************************************************************************************************************************************************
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
    ''' <summary>
    ''' Same first-nonzero pick for concept 65H. A negative entry in an earlier slot still beats a
    ''' positive one in a later slot.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***************************************************************************************************************************************************************************************
        Try
            '*****************************************************************************************************************************************************************************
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
    ''' Entered-amount rule like 65A: when the entry is flagged, Cap1 or zero becomes Total. When it
    ''' is not flagged, Total is left alone.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '***************************************************************************************************************************************************************************************
        Try
            '*****************************************************************************************************************************************************************************
            With mCONCEPTOS
                If .Item("65I").Capturado Then
                    If .Item("65I").Cap1 <> 0 Then
                        .Item("65I").Total = .Item("65I").Cap1
                    Else
                        .Item("65I").Total = 0#
                    End If
                Else
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flag-gated rule as 65A and 65I, applied to concept 65J.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '***************************************************************************************************************************************************************************************
        Try
            '*****************************************************************************************************************************************************************************
            With mCONCEPTOS
                If .Item("65J").Capturado Then
                    If .Item("65J").Cap1 <> 0 Then
                        .Item("65J").Total = .Item("65J").Cap1
                    Else
                        .Item("65J").Total = 0#
                    End If
                Else
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try
    End Function

#End Region '  SECCION 65

#Region " SECCION 66 "
    '*******************************************************************************************
    '*
    '*                                      CONCEPTOS DE DEDUCCION
    '*
    '*******************************************************************************************


    Public Function d_66_FUNCIONARIOS_Y_EMPLEADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '***************************************************************************************************************************************************************************************
        Try
            '*****************************************************************************************************************************************************************************
            With mCONCEPTOS
                ' Concept 66 follows the flag-gated pattern: when it is flagged, a zero Cap1
                ' forces Total to 0, and when it is not flagged, Total is untouched. The saldos
                ' and annual collections passed in are not read here.
                If .Item("66").Capturado Then
                    If .Item("66").Cap1 <> 0 Then
                        .Item("66").Total = .Item("66").Cap1
                    Else
                        .Item("66").Total = 0#
                    End If
                Else
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_FUNCIONARIOS_Y_EMPLEADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' First-nonzero pick over the three slots for concept 66A, ignoring Capturado.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***************************************************************************************************************************************************************************************
        Try
            '*****************************************************************************************************************************************************************************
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
    ''' <summary>
    ''' First-nonzero pick for concept 66B. Its behaviour is identical to 66A.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***************************************************************************************************************************************************************************************
        Try
            '*****************************************************************************************************************************************************************************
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
    ''' <summary>
    ''' First-nonzero pick for concept 66C. All-zero slots keep the previous Total.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***************************************************************************************************************************************************************************************
        Try
            '*****************************************************************************************************************************************************************************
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
#End Region '  SECCION 66

#Region " SECCION 67 "
    '*******************************************************************************************
    '*
    '*                                      CONCEPTOS DE DEDUCCION
    '*
    '*******************************************************************************************

    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '***************************************************************************************************************************************************************************************
        Try
            '*****************************************************************************************************************************************************************************
            With mCONCEPTOS
                ' Concept 67 uses the first-nonzero pick as well. Its value is read only from the
                ' three slots, not from the saldos collection.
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

#End Region '  SECCION 67

#Region " SECCION 68 "

    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***************************************************************************************************************************************************************************************
        Try
            '*****************************************************************************************************************************************************************************
            With mCONCEPTOS
                ' First-nonzero pick for concept 68. Cap1 is checked first, then Cap2, then Cap3.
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
#End Region '  SECCION 68

#Region " SECCION 69 "

    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***************************************************************************************************************************************************************************************
        Try
            '*****************************************************************************************************************************************************************************
            With mCONCEPTOS
                ' First-nonzero pick for concept 69. As with the other picks, all-zero slots leave
                ' Total unchanged.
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

#End Region '  SECCION 69

#Region " AJUSTES "

    ''' <summary>
    ''' Cuts the net pay to whole units and books the fractional remainder as the AJUS concept. The
    ''' remainder includes the adjustment carried on the worker, and it is added to DEDU so that net
    ''' plus deductions keep the same sum. TOTA and CHEQ must already hold their final amounts.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***************************************************************************************************************************************************************************************
        Try
            '*****************************************************************************************************************************************************************************
            With mCONCEPTOS
                Dim l_Cantidad As Integer
                ' The payment type is trimmed and upper-cased before the comparison. Only EFECTIVO
                ' uses TOTA, and every other value, blank included, works on CHEQ.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Decimal.Truncate cuts toward zero. TOTA 1234.56 plus a carried 0.30 gives
                    ' 1234.86, which becomes 1234. A negative net such as -5.4 becomes -5. The
                    ' result goes into an Integer, so a net beyond the Integer range throws and
                    ' lands in the catch.
                    l_Cantidad = Decimal.Truncate(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)
                    ' AJUS is computed from TOTA before TOTA is overwritten on the next line.
                    ' Reversing these two lines would always give an AJUS of only the carried
                    ' amount. In the example, AJUS = 1234.86 - 1234 = 0.86.
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - l_Cantidad
                    .Item("TOTA").Total = l_Cantidad
                    ' The net fell by exactly AJUS, so adding AJUS to the deductions keeps totals
                    ' consistent. In the example, DEDU rises by 0.86 while TOTA drops from 1234.56
                    ' to 1234, after the carried 0.30 is included.
                    .Item("DEDU").Total += .Item("AJUS").Total
                Else
                    ' Same truncation as the cash branch, applied to CHEQ instead of TOTA. CHEQ
                    ' 980.75 with a carried 0.10 gives 980, AJUS 0.85.
                    l_Cantidad = Decimal.Truncate(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)
                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - l_Cantidad
                    .Item("CHEQ").Total = l_Cantidad
                    .Item("DEDU").Total += .Item("AJUS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net pay to the nearest whole unit and books the difference as REDO, adding it to
    ''' DEDU. Unlike AJUS, the worker's carried adjustment plays no part. The difference can be
    ''' negative when the net is rounded up.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '***************************************************************************************************************************************************************************************
        Try
            '*****************************************************************************************************************************************************************************
            With mCONCEPTOS
                Dim l_Ajuste As Double, l_Cantidad As Double

                ' The branch follows the same payment-type test as AJUS: EFECTIVO rounds TOTA and
                ' any other type rounds CHEQ.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with 0 digits uses banker's rounding by default, so exact halves
                    ' go to the even neighbour. 1234.50 becomes 1234 and 1235.50 becomes 1236.
                    l_Cantidad = Math.Round(.Item("TOTA").Total, 0)
                    l_Ajuste = .Item("TOTA").Total - l_Cantidad
                    ' The difference is rounded to two decimals to remove floating-point residue,
                    ' such as 0.29999999 turning into 0.3. For 1234.70, l_Ajuste = 1234.70 - 1235
                    ' = -0.30.
                    l_Ajuste = Math.Round(l_Ajuste, 2)
                    .Item("REDO").Total = l_Ajuste
                    .Item("TOTA").Total = l_Cantidad
                    ' A negative REDO lowers DEDU. In the example, DEDU drops by 0.30 while TOTA
                    ' rises by 0.30 to 1235, so the balance holds.
                    .Item("DEDU").Total += .Item("REDO").Total
                Else
                    ' The CHEQ branch mirrors the cash branch: CHEQ 980.40 becomes 980 with REDO
                    ' 0.40 added to DEDU.
                    l_Cantidad = Math.Round(.Item("CHEQ").Total, 0)
                    l_Ajuste = .Item("CHEQ").Total - l_Cantidad
                    l_Ajuste = Math.Round(l_Ajuste, 2)
                    .Item("REDO").Total = l_Ajuste
                    .Item("CHEQ").Total = l_Cantidad
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

#End Region '  AJUSTES

#End Region  ' CALCULO DE CONCEPTOS

#Region " CONCEPTOS IMSS "

#Region " SECCION 50 "

    '// 49
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***************************************************************************************************************************************************************************************
        Try
            '*****************************************************************************************************************************************************************************            
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            ' Splits concept 49 into an exempt part capped at the minimum wage times the days
            ' counted, and a taxable remainder. It then adds each part to the running EXEN and
            ' PGR1 totals, so it must run after the day concepts and before those totals are used.
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                ' The day count that sets the cap comes from four day concepts, so DVIG, DVAC,
                ' DPXP and DPEND must already be computed for this worker.
                Dim lTopesPrimas As Integer = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DPXP").Total
                ' The minimum wage here comes from GetSalarioMinimo_ for this worker and period,
                ' unlike concept 65, which reads the global parameter directly.
                Dim l_SalarioMinimo As Double = GetSalarioMinimo_(oTRABAJADOR, oPERIODO)
                Dim l_topeExento As Double = l_SalarioMinimo * lTopesPrimas
                ' The cap is truncated toward zero. A minimum wage of 200.50 over 15 days gives
                ' 3007.5, so the cap is 3007.
                l_topeExento = Decimal.Truncate(l_topeExento)
                Dim l_Exento As Double
                ' Every concept code listed in the global parameter list adds its Total onto 49.
                ' Because the sum uses +=, 49 must start this call at zero, or its earlier amount
                ' is counted again.
                For Each l_concepto As Object In gPARAMS02.ConceptosPrevisionSocial
                    .Item("49").Total += .Item(l_concepto).Total
                Next
                ' The exempt part is the smaller of the summed amount and the cap. A sum of 4000
                ' with a cap of 3007 gives 3007 exempt, and a sum of 2500 is fully exempt.
                l_Exento = IIf(.Item("49").Total <= l_topeExento, .Item("49").Total, l_topeExento)
                .Item("EX49").Total = l_Exento
                ' EXEN and PGR1 are running totals shared with other concepts. This adds 49's
                ' exempt part and its taxable rest, which is 993 in the example above.
                .Item("EXEN").Total += .Item("EX49").Total
                .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total

                ' The same split is also stored on the 49 entry itself, so Exento plus Gravado
                ' always equals its Total.
                .Item("49").Exento = l_Exento
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the vacation days for the period. A flagged entry uses Cap1, and otherwise the worker's
    ''' DiasVacaciones is used. DVIG later subtracts this value.
    ''' </summary>
    Public Function c_DVAC_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***************************************************************************************************************************************************************************************
        Dim l_VacacionesDFTC As Integer = 0
        Try
            '*****************************************************************************************************************************************************************************
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            With mCONCEPTOS
                ' Unlike the deduction pattern, a flagged entry with a zero Cap1 leaves Total
                ' unchanged instead of forcing it to zero.
                If .Item("DVAC").Capturado Then
                    If .Item("DVAC").Cap1 <> 0.0 Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    End If
                Else
                    ' A zero or negative DiasVacaciones also leaves Total as it was.
                    l_VacacionesDFTC = oTRABAJADOR.DiasVacaciones
                    If l_VacacionesDFTC > 0 Then
                        .Item("DVAC").Total = l_VacacionesDFTC
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paternity-leave days for the period from the global absence table, unless the value
    ''' was entered by hand. The method is Overridable, so a derived class may supply its own rule.
    ''' DVIG and concept 49 read the result.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***************************************************************************************************************************************************************************************
        Try
            '*****************************************************************************************************************************************************************************
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS

                '#######  ***********************************************************************************************************************#######  
                '################ Se agrega regla para calcular correctamente los dias de Permiso de Paternidad #######################################################################################
                '#######  ***********************************************************************************************************************#######  

                Dim l_DiasPermisoPaternidad As Integer = 0.0
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim dFechaInicial As Date
                Dim dFechaFinal As Date
                With mCONCEPTOS
                    ' A flagged entry copies Cap1 as is, zero included, which differs from DVAC
                    ' and DVIG where a zero Cap1 is ignored.
                    If .Item("DPXP").Capturado Then
                        .Item("DPXP").Total = .Item("DPXP").Cap1
                    Else
                        ' Parameter value "A" counts absences inside the period's cut-off dates.
                        ' Any other value uses the period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            dFechaInicial = oPERIODO.FechaCorteInicial
                            dFechaFinal = oPERIODO.FechaCorteFinal
                        Else
                            dFechaInicial = oPERIODO.FechaInicial
                            dFechaFinal = oPERIODO.FechaFinal
                        End If
                        ' When the worker's last movement falls inside the window, counting starts
                        ' from that date, so absences recorded before it in the same period are
                        ' not counted.
                        If oTRABAJADOR.FechaUltimoMov >= dFechaInicial And oTRABAJADOR.FechaUltimoMov <= dFechaFinal Then
                            dFechaInicial = oTRABAJADOR.FechaUltimoMov
                        End If
                        '#######  ***********************************************************************************************************************#######  
                        '################ Se Validan los dias de Permiso de Paternidad segun Catalogos de Ausentismos ##############################
                        '#######  ***********************************************************************************************************************#######  

                        Dim sSQL As String = "(cve146='" & oTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                        ' The filter string doubles any single quote in the worker key so the row
                        ' filter stays well formed. It matches rows for this worker whose date is
                        ' inside the window and whose type is PP.
                        Dim l_DiasAusentismo() As DataRow
                        ' Each matching row counts as one day, so the result is the number of
                        ' rows, not a sum of a days column. Three PP rows in the window give 3.
                        l_DiasAusentismo = gdtAUSENTISMOSc.Select(sSQL)
                        l_DiasPermisoPaternidad = l_DiasAusentismo.Length
                        ' The count is written to Cap1 as well as Total, so later code that reads
                        ' Cap1 sees the computed value and not a hand-entered one.
                        .Item("DPXP").Cap1 = l_DiasPermisoPaternidad
                        .Item("DPXP").Total = l_DiasPermisoPaternidad
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out the days worked in the period. The base is either the fixed 15 days or the
    ''' worker's DiasTrabajados, minus vacation and paternity days, so DVAC and DPXP must be
    ''' computed first.
    ''' </summary>
    Public Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***************************************************************************************************************************************************************************************
        Dim l_DiasDevengados As Integer = 0
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Try
            '*****************************************************************************************************************************************************************************
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO

            With mCONCEPTOS
                ' A flagged entry with a nonzero Cap1 is taken as is. A zero Cap1 leaves Total
                ' unchanged, but it still passes through the negative check below.
                If .Item("DVIG").Capturado Then
                    If .Item("DVIG").Cap1 <> 0.0 Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    End If
                Else
                    ' When concept 50 is flagged as entered, the base is a fixed 15 days instead
                    ' of the worker's days worked. With DVAC 3 and DPXP 2, DVIG = 15 - 5 = 10.
                    If .Item("50").Capturado Then
                        .Item("DVIG").Total = 15 - (.Item("DVAC").Total + .Item("DPXP").Total)
                    Else
                        ' DiasTrabajados 12 with DVAC 3 and DPXP 0 gives 9.
                        .Item("DVIG").Total = oTRABAJADOR.DiasTrabajados - (.Item("DVAC").Total + .Item("DPXP").Total)
                    End If
                End If
                ' A negative result is clamped to zero, including one entered by hand. For
                ' example, 15 - (12 + 5) = -2 becomes 0, so concept 49's cap never gets negative
                ' days from here.
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            ' oTRABAJADOR is declared before the Try so that the catch can name the worker's Clave
            ' in the message.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region '  SECCION 50

#End Region  ' CONCEPTOS IMSS

End Class
