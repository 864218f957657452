' Payroll deduction and adjustment formulas that each take a worker, a period and the period's
' concept collection, and write their results into the Total (and sometimes Cap1, Exento or
' Gravado) of entries in that collection, looked up by string code. Most deduction formulas take
' the first non-zero captured value from Cap1, Cap2 or Cap3, or copy Cap1 only when the concept is
' marked Capturado. A few derive amounts from the daily salary, the minimum wage or the period's
' days. The AJUS and REDO methods cut the fractions off the pay total and book them into DEDU, and
' c_49 splits social-welfare concepts into exempt and taxable parts. Every method catches any
' exception, shows it in a message box and carries on, so totals written before the failure stay
' in place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms.MessageBox
Imports System.Windows.Forms
Imports System.Math
Imports LORVAVEX.ESPIRIT
Imports System.Data
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES


Partial Public Class CLS_GARDARIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' When the concept is marked as captured, Total becomes Cap1. A Cap1 of zero forces Total to
    ''' 0, clearing any earlier value. When it is not captured, Total is left exactly as it arrived.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            oCONCEPTOS = mCONCEPTOS

            ' The Capturado test is what lets a previously computed Total survive when nothing was
            ' captured for this worker.
            If oCONCEPTOS("64A").Capturado = True Then
                If oCONCEPTOS("64A").Cap1 <> 0 Then
                    oCONCEPTOS("64A").Total = oCONCEPTOS("64A").Cap1
                Else
                    oCONCEPTOS("64A").Total = 0
                End If

            End If

        Catch ex As Exception
            ' The exception is shown and swallowed, not rethrown, so the caller keeps running with
            ' whatever the concept already held.
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' A captured value wins: Cap1 is copied to Total, and a zero Cap1 means Total 0. Without
    ''' capture, the amount is derived from the minimum wage and the period's days, but only for
    ''' workers whose Referencia field is not blank.
    ''' </summary>
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oPERIODO As CLS_PERIODO
            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO


            ' A captured concept skips the derived formula entirely, even when Cap1 is zero.
            If oCONCEPTOS("65").Capturado = True Then
                If oCONCEPTOS("65").Cap1 <> 0 Then
                    oCONCEPTOS("65").Total = oCONCEPTOS("65").Cap1
                Else
                    oCONCEPTOS("65").Total = 0
                End If
            Else

                ' The minimum wage comes from the global parameter object, not from the worker, so
                ' every worker in the run uses the same rate.
                Dim SalMin As Double = gPARAMS02.SalarioMinimoDf
                ' Trim makes a Referencia made only of spaces count as empty.
                Dim Referencia As Boolean = oTRABAJADOR.Referencia.Trim <> ""
                ' depende de si tiene referencia
                If Referencia Then
                    ' Example: SalarioMinimoDf 100 and 15 period days give 100 × 0.2 × 15 = 300. A
                    ' worker without Referencia gets no assignment, so Total keeps its incoming
                    ' value.
                    oCONCEPTOS("65").Total = SalMin * 0.2 * oPERIODO.Dias

                End If

            End If


        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same captured-only rule as 64A: Cap1 becomes Total, zero clears it, and a non-captured
    ''' concept is untouched.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object


        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("65A").Capturado = True Then
                If oCONCEPTOS("65A").Cap1 <> 0 Then
                    oCONCEPTOS("65A").Total = oCONCEPTOS("65A").Cap1
                Else
                    oCONCEPTOS("65A").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' The first non-zero value among Cap1, Cap2 and Cap3, checked in that order, becomes Total.
    ''' Capturado is not consulted. When all three are zero, Total is not changed.
    ''' </summary>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            oCONCEPTOS = mCONCEPTOS

            ' Order matters: with Cap1 = 50 and Cap2 = 80, Total is 50 and Cap2 is ignored.
            If oCONCEPTOS("65B").Cap1 <> 0 Then
                oCONCEPTOS("65B").Total = oCONCEPTOS("65B").Cap1
            ElseIf oCONCEPTOS("65B").Cap2 <> 0 Then
                oCONCEPTOS("65B").Total = oCONCEPTOS("65B").Cap2
            ElseIf oCONCEPTOS("65B").Cap3 <> 0 Then
                oCONCEPTOS("65B").Total = oCONCEPTOS("65B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cap1 is taken as a number of days and priced at the worker's daily salary. Cap2 and Cap3 are
    ''' taken as ready amounts, used only when Cap1 is zero.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try
            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR

            ' Example: Cap1 3 with SueldoDiario 250 gives Total 750. If Cap1 is 0 and Cap2 is 400,
            ' Total is 400 with no multiplication.
            If oCONCEPTOS("65C").Cap1 <> 0 Then
                oCONCEPTOS("65C").Total = oCONCEPTOS("65C").Cap1 * oTRABAJADOR.SueldoDiario
            ElseIf oCONCEPTOS("65C").Cap2 <> 0 Then
                oCONCEPTOS("65C").Total = oCONCEPTOS("65C").Cap2
            ElseIf oCONCEPTOS("65C").Cap3 <> 0 Then
                oCONCEPTOS("65C").Total = oCONCEPTOS("65C").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' First non-zero of Cap1, Cap2, Cap3 becomes Total; all zeros leave Total unchanged.
    ''' </summary>
    Public Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("65D").Cap1 <> 0 Then
                oCONCEPTOS("65D").Total = oCONCEPTOS("65D").Cap1
            ElseIf oCONCEPTOS("65D").Cap2 <> 0 Then
                oCONCEPTOS("65D").Total = oCONCEPTOS("65D").Cap2
            ElseIf oCONCEPTOS("65D").Cap3 <> 0 Then
                oCONCEPTOS("65D").Total = oCONCEPTOS("65D").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_65D_CLASES_INGLES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' First non-zero of Cap1, Cap2, Cap3 becomes Total; all zeros leave Total unchanged.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("65E").Cap1 <> 0 Then
                oCONCEPTOS("65E").Total = oCONCEPTOS("65E").Cap1
            ElseIf oCONCEPTOS("65E").Cap2 <> 0 Then
                oCONCEPTOS("65E").Total = oCONCEPTOS("65E").Cap2
            ElseIf oCONCEPTOS("65E").Cap3 <> 0 Then
                oCONCEPTOS("65E").Total = oCONCEPTOS("65E").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' First non-zero of Cap1, Cap2, Cap3 becomes Total; all zeros leave Total unchanged.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("65F").Cap1 <> 0 Then
                oCONCEPTOS("65F").Total = oCONCEPTOS("65F").Cap1
            ElseIf oCONCEPTOS("65F").Cap2 <> 0 Then
                oCONCEPTOS("65F").Total = oCONCEPTOS("65F").Cap2
            ElseIf oCONCEPTOS("65F").Cap3 <> 0 Then
                oCONCEPTOS("65F").Total = oCONCEPTOS("65F").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' First non-zero of Cap1, Cap2, Cap3 becomes Total; all zeros leave Total unchanged.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("65G").Cap1 <> 0 Then
                oCONCEPTOS("65G").Total = oCONCEPTOS("65G").Cap1
            ElseIf oCONCEPTOS("65G").Cap2 <> 0 Then
                oCONCEPTOS("65G").Total = oCONCEPTOS("65G").Cap2
            ElseIf oCONCEPTOS("65G").Cap3 <> 0 Then
                oCONCEPTOS("65G").Total = oCONCEPTOS("65G").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' First non-zero of Cap1, Cap2, Cap3 becomes Total; all zeros leave Total unchanged.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("65H").Cap1 <> 0 Then
                oCONCEPTOS("65H").Total = oCONCEPTOS("65H").Cap1
            ElseIf oCONCEPTOS("65H").Cap2 <> 0 Then
                oCONCEPTOS("65H").Total = oCONCEPTOS("65H").Cap2
            ElseIf oCONCEPTOS("65H").Cap3 <> 0 Then
                oCONCEPTOS("65H").Total = oCONCEPTOS("65H").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Captured-only: Cap1 becomes Total, a zero Cap1 clears Total, and a non-captured concept
    ''' keeps its incoming Total.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("65I").Capturado = True Then
                If oCONCEPTOS("65I").Cap1 <> 0 Then
                    oCONCEPTOS("65I").Total = oCONCEPTOS("65I").Cap1
                Else
                    oCONCEPTOS("65I").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Captured-only: Cap1 becomes Total, a zero Cap1 clears Total, and a non-captured concept
    ''' keeps its incoming Total.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object


        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("65J").Capturado = True Then
                If oCONCEPTOS("65J").Cap1 <> 0 Then
                    oCONCEPTOS("65J").Total = oCONCEPTOS("65J").Cap1
                Else
                    oCONCEPTOS("65J").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' First non-zero of Cap1, Cap2, Cap3 becomes Total; all zeros leave Total unchanged.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("66A").Cap1 <> 0 Then
                oCONCEPTOS("66A").Total = oCONCEPTOS("66A").Cap1
            ElseIf oCONCEPTOS("66A").Cap2 <> 0 Then
                oCONCEPTOS("66A").Total = oCONCEPTOS("66A").Cap2
            ElseIf oCONCEPTOS("66A").Cap3 <> 0 Then
                oCONCEPTOS("66A").Total = oCONCEPTOS("66A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' First non-zero of Cap1, Cap2, Cap3 becomes Total; all zeros leave Total unchanged.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("66B").Cap1 <> 0 Then
                oCONCEPTOS("66B").Total = oCONCEPTOS("66B").Cap1
            ElseIf oCONCEPTOS("66B").Cap2 <> 0 Then
                oCONCEPTOS("66B").Total = oCONCEPTOS("66B").Cap2
            ElseIf oCONCEPTOS("66B").Cap3 <> 0 Then
                oCONCEPTOS("66B").Total = oCONCEPTOS("66B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' First non-zero of Cap1, Cap2, Cap3 becomes Total; all zeros leave Total unchanged.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("66C").Cap1 <> 0 Then
                oCONCEPTOS("66C").Total = oCONCEPTOS("66C").Cap1
            ElseIf oCONCEPTOS("66C").Cap2 <> 0 Then
                oCONCEPTOS("66C").Total = oCONCEPTOS("66C").Cap2
            ElseIf oCONCEPTOS("66C").Cap3 <> 0 Then
                oCONCEPTOS("66C").Total = oCONCEPTOS("66C").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' First non-zero of Cap1, Cap2, Cap3 becomes Total. Capturado is not checked, and all zeros
    ''' leave Total unchanged.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("67").Cap1 <> 0 Then
                oCONCEPTOS("67").Total = oCONCEPTOS("67").Cap1
            ElseIf oCONCEPTOS("67").Cap2 <> 0 Then
                oCONCEPTOS("67").Total = oCONCEPTOS("67").Cap2
            ElseIf oCONCEPTOS("67").Cap3 <> 0 Then
                oCONCEPTOS("67").Total = oCONCEPTOS("67").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' First non-zero of Cap1, Cap2, Cap3 becomes Total; all zeros leave Total unchanged.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("68").Cap1 <> 0 Then
                oCONCEPTOS("68").Total = oCONCEPTOS("68").Cap1
            ElseIf oCONCEPTOS("68").Cap2 <> 0 Then
                oCONCEPTOS("68").Total = oCONCEPTOS("68").Cap2
            ElseIf oCONCEPTOS("68").Cap3 <> 0 Then
                oCONCEPTOS("68").Total = oCONCEPTOS("68").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' First non-zero of Cap1, Cap2, Cap3 becomes Total; all zeros leave Total unchanged.
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("69").Cap1 <> 0 Then
                oCONCEPTOS("69").Total = oCONCEPTOS("69").Cap1
            ElseIf oCONCEPTOS("69").Cap2 <> 0 Then
                oCONCEPTOS("69").Total = oCONCEPTOS("69").Cap2
            ElseIf oCONCEPTOS("69").Cap3 <> 0 Then
                oCONCEPTOS("69").Total = oCONCEPTOS("69").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Works on the single concept "79" held in a local reference, so assignments to oCONCEPTO
    ''' change the entry inside the collection. Only a captured concept is recalculated.
    ''' </summary>
    Public Function d_79_HorasNoLaboradas(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim oCONCEPTO As CLS_CONCEPTO
        Try
            oCONCEPTO = mCONCEPTOS("79")

            If oCONCEPTO.Capturado = True Then
                If oCONCEPTO.Cap1 <> 0 Then
                    ' Cap1 is a count of hours priced at one eighth of the daily salary. Example:
                    ' SueldoDiario 400 and Cap1 2 give (400 / 8) × 2 = 100.
                    oCONCEPTO.Total = (mTRABAJADOR.SueldoDiario / 8) * oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    ' A zero Cap1 with a non-zero Cap2 takes Cap2 as a ready amount. Both zero
                    ' sets Total to 0.
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                Else
                    oCONCEPTO.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_79_HorasNoLaboradas() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Drops the fractional part of the pay amount plus the worker's carried-over adjustment and
    ''' books that fraction as AJUS, adding it to DEDU. It reads TOTA or CHEQ as they stand, so
    ''' those totals must already be filled before this runs.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TOTAL_EFE As Integer
        Dim TOTAL_CHE As Integer

        Try

            oCONCEPTOS = mCONCEPTOS

            ' Trim plus UCase makes " efectivo " match. Any other TipoPago, including an empty
            ' one, goes to the CHEQ branch.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                ' Fix truncates toward zero before CInt, so no rounding happens. 1234.86 gives
                ' 1234, and -5.4 gives -5. A sum outside the Integer range makes CInt throw before
                ' anything is assigned, so the catch leaves all totals as they were.
                TOTAL_EFE = CInt(Fix(CDec(oCONCEPTOS("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)))

                ' Example: TOTA 1234.56 and AJUSTE_anterior 0.30 give the sum 1234.86 and
                ' TOTAL_EFE 1234, so AJUS is 0.86.
                oCONCEPTOS("AJUS").Total = oCONCEPTOS("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - TOTAL_EFE

                ' TOTA becomes the whole-number part, 1234 in the example, so the fraction now
                ' lives only in AJUS.
                oCONCEPTOS("TOTA").Total = TOTAL_EFE

                ' Adding AJUS to DEDU keeps the removed fraction counted: DEDU grows by 0.86 in
                ' the example. The value is negative when the sum was negative.
                oCONCEPTOS("DEDU").Total += oCONCEPTOS("AJUS").Total

            Else


                ' Same truncation as the cash branch, applied to CHEQ. CHEQ 980.75 plus
                ' AJUSTE_anterior 0 gives TOTAL_CHE 980.
                TOTAL_CHE = CInt(Fix(CDec(oCONCEPTOS("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)))

                ' In that example AJUS becomes 0.75, the part cut from CHEQ.
                oCONCEPTOS("AJUS").Total = oCONCEPTOS("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - TOTAL_CHE

                ' CHEQ keeps only the integer amount, and TOTA is not touched in this branch.
                oCONCEPTOS("CHEQ").Total = TOTAL_CHE

                ' DEDU receives the cheque fraction the same way as in the cash branch.
                oCONCEPTOS("DEDU").Total += oCONCEPTOS("AJUS").Total

            End If

        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Only cash workers are changed. TOTA is rounded to whole units, and the difference, which may
    ''' be negative, goes to REDO and is added to DEDU. Non-cash workers pass through untouched.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim total_efef As Double
        Dim total_efec As Double


        Try
            oCONCEPTOS = mCONCEPTOS


            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                ' Math.Round with no mode rounds halves to the even neighbour: 1234.5 gives 1234
                ' and 1235.5 gives 1236, while 1234.56 gives 1235.
                total_efef = Math.Round(oCONCEPTOS("TOTA").Total, 0)

                ' The difference is original minus rounded, so rounding up yields a negative
                ' value: 1234.56 - 1235 = -0.44.
                total_efec = oCONCEPTOS("TOTA").Total - total_efef

                ' Rounding to two decimals strips floating-point noise from the subtraction, so
                ' REDO holds -0.44 rather than a long binary fraction.
                total_efec = Math.Round(total_efec, 2)

                oCONCEPTOS("REDO").Total = total_efec
                oCONCEPTOS("TOTA").Total = total_efef
                ' DEDU grows by REDO, which lowers it when TOTA was rounded up (-0.44 in the
                ' example).
                oCONCEPTOS("DEDU").Total += oCONCEPTOS("REDO").Total

            End If


        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Sums the social-welfare concepts named in a global comma-separated list into concept 49. The
    ''' exempt part is capped at the minimum wage times the paid days (DVIG + DVAC + DPEND), and the
    ''' rest goes to PGR1. Concepts DVIG, DVAC and DPEND and every listed concept must already hold
    ''' their totals for this period.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim idxCONCEPTO As Object
        Dim Exento As Double
        Dim Dias As Integer
        Dim Salario As Double


        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oPERIODO As CLS_PERIODO
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS
            ' Sumar DVIG,DVAC,DPEND
            Dias = oCONCEPTOS("DVIG").Total + oCONCEPTOS("DVAC").Total + oCONCEPTOS("DPEND").Total
            ' obtener salario minimo y multiplicarlo por los dias
            Salario = GetSalarioMinimo_(oTRABAJADOR, oPERIODO)
            ' The day count multiplies the per-day value from GetSalarioMinimo_. The next step
            ' then truncates cents: 100 × 15.5 would not occur since Dias is an Integer, but
            ' 103.37 × 15 = 1550.55 becomes 1550.
            Salario = Salario * Dias
            'redondeo  (truncar) xxxx.xx  =>> xxxx.00
            Salario = Fix(CDec(Salario))
            ' Separador por comas
            ' Sumar los conceptos de prevision social
            ' Si la suma es menor o igual  considerar esta como exenta
            For Each idxCONCEPTO In Split(gPARAMS02.ConceptosPrevisionSocial, ",")
                ' The loop adds onto concept 49's existing Total rather than starting from zero,
                ' so 49 ends as its incoming Total plus the sum of the listed concepts.
                oCONCEPTOS("49").Total += oCONCEPTOS.Item(idxCONCEPTO).Total
            Next

            ' Resta para obtener los conceptos que seran gravados
            Exento = IIf(oCONCEPTOS("49").Total <= Salario, oCONCEPTOS("49").Total, Salario)
            ' The exempt amount is the smaller of the sum and the cap. A sum of 1800 with a cap of
            ' 1500 gives 1500 exempt; a sum of 1200 gives 1200 exempt.
            oCONCEPTOS("EX49").Total = Exento
            ' EXEN accumulates the exempt part, so running this twice for the same worker would
            ' add it twice.
            oCONCEPTOS("EXEN").Total += oCONCEPTOS("EX49").Total
            ' Only the excess over the cap is added to PGR1: 1800 - 1500 = 300 in the example, and
            ' 0 when the sum is within the cap.
            oCONCEPTOS("PGR1").Total += oCONCEPTOS("49").Total - oCONCEPTOS("EX49").Total
            oCONCEPTOS("49").Exento = Exento
            ' Gravado is computed from the Exento just stored, so Exento + Gravado always equals
            ' concept 49's Total.
            oCONCEPTOS("49").Gravado = oCONCEPTOS("49").Total - oCONCEPTOS("49").Exento

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills the vacation-day count DVAC, either from the captured Cap1 or from the worker's
    ''' DiasVacaciones. c_49 reads DVAC's Total when summing paid days.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DiasPagadosEVC As Integer = 0

        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oPERIODO As CLS_PERIODO

            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS

            ' A captured DVAC with Cap1 zero leaves Total untouched; it does not fall back to the
            ' worker's vacation days.
            If oCONCEPTOS("DVAC").Capturado Then
                If oCONCEPTOS("DVAC").Cap1 <> 0 Then
                    oCONCEPTOS("DVAC").Total = oCONCEPTOS("DVAC").Cap1
                End If
            Else
                ' Only a positive DiasVacaciones is written. Zero or a negative count leaves
                ' DVAC's Total as it was.
                DiasPagadosEVC = oTRABAJADOR.DiasVacaciones
                If DiasPagadosEVC > 0 Then
                    oCONCEPTOS("DVAC").Total = DiasPagadosEVC
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Counts paternity-leave absence rows for the worker inside the period window and stores the
    ''' count in both Cap1 and Total of DPXP. A captured value short-circuits the lookup.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim f_INICIAL As DateTime
        Dim f_FINAL As DateTime
        Dim Dias As Integer = 0

        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oPERIODO As CLS_PERIODO
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO

            ' Determinar las fechas que interesas para su revision 
            If oCONCEPTOS("DPXP").Capturado Then
                oCONCEPTOS("DPXP").Total = oCONCEPTOS("DPXP").Cap1
                ' Exit Function returns at once with the captured Cap1 as Total, so no absence
                ' rows are queried.
                Exit Function
            End If

            ' Parameter "A" selects the period's cut-off dates as the window. Any other value uses
            ' the period's start and end dates.
            If gPARAMS02.TipoCorteAusentismo = "A" Then
                f_INICIAL = oPERIODO.FechaCorteInicial
                f_FINAL = oPERIODO.FechaCorteFinal
            Else
                f_INICIAL = oPERIODO.FechaInicial
                f_FINAL = oPERIODO.FechaFinal
            End If

            ' Si la fecha de ultimoMov esta entre el periodo 
            ' cambiar la primer fecha
            If (oTRABAJADOR.FechaUltimoMov >= f_INICIAL And _
                oTRABAJADOR.FechaUltimoMov <= f_FINAL) Then
                ' A last-movement date inside the window moves the start forward, so absences
                ' recorded before that date in the same period are not counted.
                f_INICIAL = oTRABAJADOR.FechaUltimoMov
            End If

            ' Doubling single quotes in the worker key keeps the DataTable filter expression well
            ' formed when the key contains an apostrophe. Dates are written as dd/MM/yyyy text
            ' inside the filter.
            Dim mQUERY As String = "(cve146='" & Replace(oTRABAJADOR.Clave.Trim, "'", "''") & "') and " & _
                                  "(fha194>='" & Format(f_INICIAL, "dd/MM/yyyy") & "' and " & _
                                  "fha194<='" & Format(f_FINAL, "dd/MM/yyyy") & "') and " & _
                                  "(tipo ='PP')"

            Dim oROW() As DataRow
            ' DataTable.Select returns the matching rows as an array, which is empty when nothing
            ' matches.
            oROW = gdtAUSENTISMOSc.Select(mQUERY)
            ' Each matching row counts as one day, so two rows for the same date count as two and
            ' no rows gives 0.
            Dias = oROW.Length

            ' Cap1 is overwritten with the computed count as well as Total, so later readers of
            ' Cap1 see the derived value.
            oCONCEPTOS("DPXP").Cap1 = Dias
            oCONCEPTOS("DPXP").Total = Dias


        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function

End Class
