' Computes payroll concept totals for one worker and period, mostly deductions, plus the final
' rounding adjustments, a social-welfare concept and vacation days. Each function reads captured
' inputs (Capturado, Cap1, Cap2, Cap3) from the concepts collection, keyed by concept code, and
' writes Total back into that same collection, so the collection is the state every formula
' shares. Several formulas read totals that others produce: 66 needs 56, c_49 needs DVIG, DVAC and
' DPEND, and the AJUS/REDO adjustments need the finished TOTA or CHEQ and DEDU, so they must run
' after those are set. Errors are caught per function and shown in a message box, and no function
' assigns a return value, so each returns Nothing.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_MELRIVAN
    Implements I_FORMULARIO
#Region "FUNCIONES PARA LAS BANNERS"

    ''' <summary>
    ''' A captured 65 uses Cap1 as the amount. Otherwise the amount is 20% of the daily minimum wage
    ''' in gPARAMS02 times the period's days. Example: SalarioMinimoDf 200 and Dias 7 give 200 * 0.2
    ''' * 7 = 280.
    ''' </summary>
    Public Function d_65_HABITACION_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dSMG As Double
        Dim xTrabajador As CLS_TRABAJADORc
        Dim xPERIODO As CLS_PERIODO
        Try
            xCONCEPTOS = mCONCEPTOS
            xTrabajador = mTRABAJADOR
            xPERIODO = mPERIODO
            With xCONCEPTOS
                If .Item("65").Capturado Then
                    ' Both branches set Total to Cap1's value, since the else branch only runs
                    ' when Cap1 is zero.
                    If .Item("65").Cap1 <> 0 Then
                        .Item("65").Total = .Item("65").Cap1
                    Else
                        .Item("65").Total = 0
                    End If
                Else
                    dSMG = gPARAMS02.SalarioMinimoDf
                    ' A worker with a blank Referencia gets nothing written, so 65 keeps whatever
                    ' Total it already had.
                    If xTrabajador.Referencia.Trim <> "" Then
                        .Item("65").Total = dSMG * 0.2 * xPERIODO.Dias
                    End If
                End If
            End With
        Catch ex As Exception
            ' An exception stops the formula at that point, and totals already written stay in the
            ' collection. The caller gets no error signal beyond the modal message naming the
            ' function.
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured 65A is touched, and its Total becomes Cap1 (zero included). When it is not
    ''' captured, Total is left as it was. The worker, period and balances arguments are not read.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            xCONCEPTOS = mCONCEPTOS
            With xCONCEPTOS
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
    ''' Takes the first nonzero of Cap1, Cap2, Cap3, without checking Capturado. Example: Cap1 0,
    ''' Cap2 150, Cap3 90 gives 150. If all three are zero, Total keeps its previous value rather
    ''' than being reset.
    ''' </summary>
    Public Function d_65B_GAFETES_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            xCONCEPTOS = mCONCEPTOS
            With xCONCEPTOS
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
    ''' Unlike its sibling formulas, Cap1 counts days and is multiplied by the worker's
    ''' SueldoDiario, while Cap2 and Cap3 are taken as amounts. Example: Cap1 3 with SueldoDiario
    ''' 250 gives 750.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim xTrabajador As CLS_TRABAJADORc
        Try
            xCONCEPTOS = mCONCEPTOS
            xTrabajador = mTRABAJADOR
            With xCONCEPTOS
                If .Item("65C").Cap1 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap1 * xTrabajador.SueldoDiario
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
    ''' Uses the same first-nonzero Cap1/Cap2/Cap3 rule as d_65B_GAFETES_, applied to 65D. All zeros
    ''' leave Total unchanged.
    ''' </summary>
    Public Function d_65D_CLASES_INGLES_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            xCONCEPTOS = mCONCEPTOS
            With xCONCEPTOS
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
    ''' Uses the first-nonzero capture rule for 65E. No Capturado check is made, and Total is
    ''' untouched when every capture is zero.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            xCONCEPTOS = mCONCEPTOS
            With xCONCEPTOS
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
    ''' Uses the first-nonzero capture rule for 65F. The worker and period arguments play no part.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            xCONCEPTOS = mCONCEPTOS
            With xCONCEPTOS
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
    ''' Uses the first-nonzero capture rule for 65G, so a value in Cap1 always wins over Cap2 and
    ''' Cap3.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            xCONCEPTOS = mCONCEPTOS
            With xCONCEPTOS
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
    ''' Uses the first-nonzero capture rule for 65H.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            xCONCEPTOS = mCONCEPTOS
            With xCONCEPTOS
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
    ''' Follows the same captured-only rule as d_65A_CxC_EMPLEADOS_, for 65I: Cap1 or zero when
    ''' captured, otherwise untouched.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            xCONCEPTOS = mCONCEPTOS
            With xCONCEPTOS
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
    ''' Follows the captured-only Cap1 rule for 65J. The balances collection is accepted but not
    ''' read.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            xCONCEPTOS = mCONCEPTOS
            With xCONCEPTOS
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
    ''' Deduction 66 applies only while concept 56 has a nonzero Total for this run, so 56 must
    ''' already be computed. Otherwise 66 is forced to zero. A captured value wins. If nothing is
    ''' captured, the amount tops the bimester's accumulated 66 up to the policy amount in
    ''' gPARAMS02.PolizaSeguroInfonavit.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim xANUALES As CLS_COLLECTION_CONCEPTOS
        Dim xTrabajador As CLS_TRABAJADORc
        Dim xPERIODO As CLS_PERIODO
        Try
            xTrabajador = mTRABAJADOR
            xPERIODO = mPERIODO
            xCONCEPTOS = mCONCEPTOS
            xANUALES = mANUALES
            If xCONCEPTOS.Item("56").Total <> 0 Then
                With xCONCEPTOS
                    ' When captured, the first nonzero capture is used, and the final else stores
                    ' Cap1, which is zero there, so Total becomes zero.
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        ' The first period of a bimester charges the full policy amount whatever
                        ' has been accumulated.
                        If xPERIODO.IsBimestreInicio Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                        ElseIf xANUALES.Item("66").AcumuladoBimestral = 0 Then
                            mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                        ElseIf xANUALES.Item("66").AcumuladoBimestral >= gPARAMS02.PolizaSeguroInfonavit Then
                            mCONCEPTOS.Item("66").Total = 0
                        Else
                            mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - xANUALES.Item("66").AcumuladoBimestral
                        End If
                    End If
                End With
            Else
                xCONCEPTOS.Item("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_66A_CURSO_INGLES_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            xCONCEPTOS = mCONCEPTOS
            With xCONCEPTOS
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

    Public Function d_66B_CURSO_FRANCES_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            xCONCEPTOS = mCONCEPTOS
            With xCONCEPTOS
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

    Public Function d_66C_DESC_CALZADO_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            xCONCEPTOS = mCONCEPTOS
            With xCONCEPTOS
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

    Public Function d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            xCONCEPTOS = mCONCEPTOS
            With xCONCEPTOS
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

    Public Function d_68_DESC_VENTAS_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            xCONCEPTOS = mCONCEPTOS
            With xCONCEPTOS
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

    Public Function d_69_OTROS_DESCUENTOS_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            xCONCEPTOS = mCONCEPTOS
            With xCONCEPTOS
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
    ''' Hours not worked are charged by the minute, using a rate based on an 8-hour day. Example:
    ''' SueldoDiario 480 gives 480 / 8 / 60 = 1 per minute, so Cap1 = 90 minutes gives 90.
    ''' </summary>
    Public Function d_79_HorasNoLaboradas(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dMINUTO As Double
        Dim xCONCEPTO As CLS_CONCEPTO

        Try
            xCONCEPTO = mCONCEPTOS.Item("79")

            dMINUTO = mTRABAJADOR.SueldoDiario / 8 / 60
            ' Total is reset first, so a concept that is not captured, or has all captures zero,
            ' ends at zero. This differs from the formulas above that leave Total untouched.
            xCONCEPTO.Total = 0

            If xCONCEPTO.Capturado Then
                ' Only the first nonzero capture is used, and every capture is read as minutes.
                If xCONCEPTO.Cap1 <> 0 Then
                    xCONCEPTO.Total = dMINUTO * xCONCEPTO.Cap1
                ElseIf xCONCEPTO.Cap2 <> 0 Then
                    xCONCEPTO.Total = dMINUTO * xCONCEPTO.Cap2
                ElseIf xCONCEPTO.Cap3 <> 0 Then
                    xCONCEPTO.Total = dMINUTO * xCONCEPTO.Cap3
                Else

                    xCONCEPTO.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_79_HorasNoLaboradas() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Makes the net pay a whole amount. Cash payers (TipoPago "EFECTIVO", compared trimmed and
    ''' uppercased) adjust TOTA, and all others adjust CHEQ. The worker's AJUSTE_anterior is added
    ''' first. The fractional remainder moves to AJUS and is added to DEDU, so this must run after
    ''' the net and deduction totals are final.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim entero As Integer
        Try

            xCONCEPTOS = mCONCEPTOS
            With xCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Decimal.Truncate cuts toward zero, and Convert.ToInt32 throws
                    ' OverflowException outside the Int32 range, which lands in the catch.
                    ' Example: TOTA 1234.56 plus AJUSTE_anterior 0.30 gives 1234.86, so entero is
                    ' 1234 and AJUS is 0.86. A negative sum such as -5.4 gives entero -5 and AJUS
                    ' -0.4.
                    entero = Convert.ToInt32(Decimal.Truncate(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - entero
                    ' TOTA is overwritten only after AJUS has been computed from its old value.
                    ' Reversing these two lines would make AJUS equal to just AJUSTE_anterior's
                    ' fraction.
                    .Item("TOTA").Total = entero
                    .Item("DEDU").Total = .Item("DEDU").Total + .Item("AJUS").Total
                Else
                    entero = Convert.ToInt32(Decimal.Truncate(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))
                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - entero
                    .Item("CHEQ").Total = entero
                    .Item("DEDU").Total = .Item("DEDU").Total + .Item("AJUS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds net pay, TOTA for cash or CHEQ otherwise, to a whole amount and records the
    ''' difference in REDO, which is added to DEDU. REDO can be negative. Example: 1234.56 rounds to
    ''' 1235, so REDO is -0.44 and DEDU decreases by 0.44.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dNumero As Double
        Dim dentero As Double

        Try
            xCONCEPTOS = mCONCEPTOS
            With xCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with 0 digits uses .NET's default to-even midpoint rule, so
                    ' 1234.5 becomes 1234 (REDO 0.5) and 1235.5 becomes 1236 (REDO -0.5).
                    dentero = Math.Round(.Item("TOTA").Total, 0)
                    dNumero = .Item("TOTA").Total - dentero
                    ' Rounding the difference to two places removes binary floating-point residue,
                    ' such as -0.4399999 becoming -0.44, before it is stored and added to DEDU.
                    dNumero = Math.Round(dNumero, 2)

                    .Item("REDO").Total = dNumero
                    .Item("TOTA").Total = dentero
                    .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total
                Else
                    dentero = Math.Round(.Item("CHEQ").Total, 0)
                    dNumero = .Item("CHEQ").Total - dentero
                    dNumero = Math.Round(dNumero, 2)

                    .Item("REDO").Total = dNumero
                    .Item("CHEQ").Total = dentero
                    .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Otras formulas"

    ''' <summary>
    ''' Builds concept 49 by summing every concept code listed in
    ''' gPARAMS02.ConceptosPrevisionSocial, then splits it into exempt and taxable parts and feeds
    ''' EXEN and PGR1. The cap on the exempt part is the minimum wage from GetSalarioMinimo_ times
    ''' the days in DVIG, DVAC and DPEND, truncated to a whole amount.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim xTrabajador As CLS_TRABAJADORc
        Dim xPERIODO As CLS_PERIODO
        Dim vConceptoNomina
        Dim iDIAS_GRAVADO As Integer
        Dim dSUELDO_MINIMO, dSUELDO_MINIMO_GRAVADO, dSUELDO_MINIMO_EXENTO As Double

        Try
            xTrabajador = mTRABAJADOR
            xPERIODO = mPERIODO
            xCONCEPTOS = mCONCEPTOS

            ' The day totals are added and stored in an Integer, so any fraction is rounded by
            ' VB's conversion. DVAC must already be set by c_DIAS_DiasVacaciones for vacation days
            ' to count.
            iDIAS_GRAVADO = xCONCEPTOS.Item("DVIG").Total + xCONCEPTOS.Item("DVAC").Total + xCONCEPTOS.Item("DPEND").Total
            dSUELDO_MINIMO = MOD_FUNCIONES.GetSalarioMinimo_(xTrabajador, xPERIODO)
            dSUELDO_MINIMO_GRAVADO = dSUELDO_MINIMO * iDIAS_GRAVADO
            ' Example: a minimum wage of 207.44 over 7 days gives 1452.08, which truncates to
            ' 1452.
            dSUELDO_MINIMO_GRAVADO = Convert.ToDouble(Decimal.Truncate(dSUELDO_MINIMO_GRAVADO))
            For Each vConceptoNomina In gPARAMS02.ConceptosPrevisionSocial
                ' The sum adds onto 49's existing Total rather than replacing it, so running this
                ' formula twice in one calculation would double the amount.
                xCONCEPTOS.Item("49").Total += xCONCEPTOS.Item(vConceptoNomina).Total
            Next
            dSUELDO_MINIMO_EXENTO = IIf(xCONCEPTOS.Item("49").Total <= dSUELDO_MINIMO_GRAVADO, xCONCEPTOS.Item("49").Total, dSUELDO_MINIMO_GRAVADO)
            dSUELDO_MINIMO_EXENTO = 0.0
            ' EX49 and the Exento field both receive zero here, so the whole 49 Total ends up in
            ' PGR1 and in Gravado.
            xCONCEPTOS.Item("EX49").Total = dSUELDO_MINIMO_EXENTO
            ' EXEN and PGR1 are running totals shared with other formulas, so they are increased
            ' rather than assigned.
            xCONCEPTOS.Item("EXEN").Total += xCONCEPTOS.Item("EX49").Total
            xCONCEPTOS.Item("PGR1").Total += (xCONCEPTOS.Item("49").Total - xCONCEPTOS.Item("EX49").Total)
            xCONCEPTOS.Item("49").Exento = dSUELDO_MINIMO_EXENTO
            xCONCEPTOS.Item("49").Gravado = xCONCEPTOS.Item("49").Total - xCONCEPTOS.Item("49").Exento
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the vacation day count DVAC, which c_49_PREVISION_SOCIAL_ later reads. A captured
    ''' nonzero Cap1 wins. Otherwise the worker's DiasVacaciones is used when it is positive.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim xTrabajador As CLS_TRABAJADORc
        Dim xPERIODO As CLS_PERIODO
        Dim x_DiasVacaciones As Integer = 0


        Try
            xTrabajador = mTRABAJADOR
            xPERIODO = mPERIODO
            xCONCEPTOS = mCONCEPTOS

            If xCONCEPTOS.Item("DVAC").Capturado Then
                ' A captured DVAC with Cap1 zero is not written, and the worker's own
                ' DiasVacaciones is not used as a fallback in that case.
                If xCONCEPTOS.Item("DVAC").Cap1 <> 0 Then
                    xCONCEPTOS.Item("DVAC").Total = xCONCEPTOS.Item("DVAC").Cap1
                End If
            Else
                x_DiasVacaciones = xTrabajador.DiasVacaciones
                ' Zero or negative vacation days from the worker leave DVAC's Total as it was.
                If x_DiasVacaciones > 0 Then
                    xCONCEPTOS.Item("DVAC").Total = x_DiasVacaciones
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
#End Region

End Class
