' Calculates the payroll deduction concepts 62 through 69 and the final adjustment and rounding
' lines for one worker. Each method reads and writes entries of the shared concept collection by
' key. Most deductions copy a captured amount into the concept Total: either Cap1, or the first
' nonzero of Cap1, Cap2 and Cap3. When keys 62, 63 and 65C are not captured, they instead add up
' installments from the worker's balance collection and store the balance left over. The
' adjustment and rounding methods work on the net already held in TOTA or CHEQ, chosen by the
' worker's payment type; they move its fractional part into AJUS or REDO and add that amount to
' DEDU. Every method catches any exception and shows its message in a message box, so the caller
' sees no error and the collection may be left partly updated.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS
Imports System.Windows.Forms
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
    Partial Public Class CLS_LORVEZA
        Implements I_FORMULARIO
#Region "=================================60-89===NO PRESTAMOS"

        ''' <summary>
        ''' A captured amount overrides the balances; otherwise the installment is derived from
        ''' every balance record whose key is 62.
        ''' </summary>
        Public Function d_62_PRESTAMO_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
            Try
                Dim SALD As CLS_SALDOS
                Dim PAGO As Double
                With mCONCEPTOS
                    ' Only Cap1 is used when captured, so amounts entered in Cap2 or Cap3 are
                    ' ignored here and a zero Cap1 gives a Total of 0.
                    If .Item("62").Capturado = True Then
                        If .Item("62").Cap1 <> 0 Then
                            .Item("62").Total = .Item("62").Cap1
                        Else
                            .Item("62").Total = 0
                        End If
                    Else
                        ' Total is reset before the loop because the loop adds with +=; without
                        ' the reset, a Total left from an earlier calculation would be counted
                        ' twice.
                        .Item("62").Total = 0
                        ' With no balance collection the concept stays at 0 and its Saldo field is
                        ' not touched.
                        If mSALDOS IsNot Nothing Then
                            For Each SALD In mSALDOS
                                If SALD.ClaveConcepto = "62" Then
                                    ' PAGO is the balance that would remain after taking the
                                    ' scheduled installment, and its sign decides how much can
                                    ' actually be charged.
                                    PAGO = SALD.Saldo - SALD.Descuento
                                    With .Item("62")
                                        ' The charge never exceeds what is owed: Saldo 500 with
                                        ' Descuento 200 gives PAGO 300 and adds 200, while Saldo
                                        ' 150 with Descuento 200 gives PAGO -50 and adds only 150;
                                        ' with Saldo equal to Descuento, PAGO is 0 and the full
                                        ' Saldo is added.
                                        .Total += IIf(PAGO > 0, SALD.Descuento, SALD.Saldo)
                                        ' The remaining balance is floored at 0 and overwritten
                                        ' for each matching record, so with several key 62
                                        ' balances the Total sums them all but Saldo keeps only
                                        ' the last record's remainder.
                                        .Saldo = IIf(PAGO > 0, PAGO, 0)
                                    End With
                                End If
                            Next
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Same logic as concept 62 for key 63: the captured Cap1 wins, otherwise installments from
        ''' key 63 balances are summed and the last remaining balance is stored.
        ''' </summary>
        Public Function d_63_PRESTAMO_EMPRESA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
            Try
                Dim SALD As CLS_SALDOS
                Dim PAGO As Double
                With mCONCEPTOS
                    If .Item("63").Capturado = True Then
                        If .Item("63").Cap1 <> 0 Then
                            .Item("63").Total = .Item("63").Cap1
                        Else
                            .Item("63").Total = 0
                        End If
                    Else
                        .Item("63").Total = 0
                        If mSALDOS IsNot Nothing Then
                            For Each SALD In mSALDOS
                                If SALD.ClaveConcepto = "63" Then
                                    PAGO = SALD.Saldo - SALD.Descuento
                                    With .Item("63")
                                        .Total += IIf(PAGO > 0, SALD.Descuento, SALD.Saldo)
                                        .Saldo = IIf(PAGO > 0, PAGO, 0)
                                    End With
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
        ''' Only a captured concept is computed; when Capturado is false, Total keeps whatever value
        ''' it already had, since no reset is done.
        ''' </summary>
        Public Function d_64_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If .Item("64").Capturado = True Then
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
        ''' Same captured-only rule as concept 64, applied to key 64A.
        ''' </summary>
        Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
            Try
                With mCONCEPTOS
                    If .Item("64A").Capturado = True Then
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
        ''' Captured-only for key 65: Cap1 becomes the Total, a zero Cap1 forces 0, and an
        ''' uncaptured concept is left as it was.
        ''' </summary>
        Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If .Item("65").Capturado = True Then
                        If .Item("65").Cap1 <> 0 Then
                            .Item("65").Total = .Item("65").Cap1
                        Else
                            .Item("65").Total = 0
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Captured-only for key 65A, with the same Cap1 rule; the balance collection passed in is
        ''' not read.
        ''' </summary>
        Public Function d_65A_GAFFETES_BOTONES_TARJETAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
            Try
                With mCONCEPTOS
                    If .Item("65A").Capturado = True Then
                        If .Item("65A").Cap1 <> 0 Then
                            .Item("65A").Total = .Item("65A").Cap1
                        Else
                            .Item("65A").Total = 0
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_65A_GAFFETES_BOTONES_TARJETAS_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' No Capturado check: the first nonzero of Cap1, Cap2 and Cap3 wins, e.g. Cap1 0, Cap2
        ''' 150, Cap3 80 gives 150.
        ''' </summary>
        Public Function d_65B_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If .Item("65B").Cap1 <> 0 Then
                        .Item("65B").Total = .Item("65B").Cap1
                    ElseIf .Item("65B").Cap2 <> 0 Then
                        .Item("65B").Total = .Item("65B").Cap2
                    ' If all three captures are 0, no branch runs and Total keeps its previous
                    ' value rather than becoming 0.
                    ElseIf .Item("65B").Cap3 <> 0 Then
                        .Item("65B").Total = .Item("65B").Cap3
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_65B_CALZADO_() : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Combines both patterns: when captured, the first nonzero capture is used, and if all
        ''' three are 0 the Total is left unchanged; when not captured, installments come from the
        ''' key 65C balances.
        ''' </summary>
        Public Function d_65C_CXC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
            Try
                With mCONCEPTOS
                    If .Item("65C").Capturado = True Then
                        If .Item("65C").Cap1 <> 0 Then
                            .Item("65C").Total = .Item("65C").Cap1
                        ElseIf .Item("65C").Cap2 <> 0 Then
                            .Item("65C").Total = .Item("65C").Cap2
                        ElseIf .Item("65C").Cap3 <> 0 Then
                            .Item("65C").Total = .Item("65C").Cap3
                        End If
                    Else
                        ' Reset to 0 so that the += below builds the sum only from this run's
                        ' matching balances.
                        .Item("65C").Total = 0
                        If mSALDOS IsNot Nothing Then
                            Dim SALD As CLS_SALDOS
                            Dim PAGO As Double
                            For Each SALD In mSALDOS
                                If SALD.ClaveConcepto = "65C" Then
                                    ' Same remaining-balance rule as concept 62: the charge is
                                    ' Descuento while a positive balance would remain, otherwise
                                    ' the whole Saldo, and Saldo is floored at 0.
                                    PAGO = SALD.Saldo - SALD.Descuento
                                    With .Item("65C")
                                        .Total += IIf(PAGO > 0, SALD.Descuento, SALD.Saldo)
                                        .Saldo = IIf(PAGO > 0, PAGO, 0)
                                    End With
                                End If
                            Next
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_65C_CXC_() : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' First nonzero capture becomes the Total for key 65D; if all three are zero, the previous
        ''' Total stays.
        ''' </summary>
        Public Function d_65D_LIBROS_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
                MessageBox.Show("d_65D_LIBROS_INGLES_() : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Same three-capture cascade for key 65E, with no Capturado check.
        ''' </summary>
        Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        ''' <summary>
        ''' Same three-capture cascade for key 65F.
        ''' </summary>
        Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        ''' <summary>
        ''' Same three-capture cascade for key 65G.
        ''' </summary>
        Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        ''' <summary>
        ''' Same three-capture cascade for key 65H.
        ''' </summary>
        Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        ''' Captured-only with Cap1 for key 65I; no balances are read even though the collection is
        ''' passed in.
        ''' </summary>
        Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
            Try
                With mCONCEPTOS
                    If .Item("65I").Capturado = True Then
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
        ''' Captured-only with Cap1 for key 65J, the same as 65I.
        ''' </summary>
        Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
            Try
                With mCONCEPTOS
                    If .Item("65J").Capturado = True Then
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
        ''' Captured-only with Cap1 for key 66; the annual concepts argument is not read.
        ''' </summary>
        Public Function d_66_FUNCIONARIOS_Y_EMPLEADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                ''''VALIDAR SI ES CAPTURADO'''''
                With mCONCEPTOS
                    If .Item("66").Capturado = True Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        Else
                            .Item("66").Total = 0
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_66_FUNCIONARIOS_Y_EMPLEADO_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Three-capture cascade for key 66A.
        ''' </summary>
        Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        ''' <summary>
        ''' Three-capture cascade for key 66B.
        ''' </summary>
        Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        ''' <summary>
        ''' Three-capture cascade for key 66C.
        ''' </summary>
        Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        ''' <summary>
        ''' Three-capture cascade for key 67; the test is &lt;&gt; 0, so a negative capture is also
        ''' taken as the Total.
        ''' </summary>
        Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
        ''' <summary>
        ''' Three-capture cascade for key 68.
        ''' </summary>
        Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        ''' <summary>
        ''' Three-capture cascade for key 69.
        ''' </summary>
        Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
#End Region
#Region "===============================RREDONDEO Y AJUSTES======================================"

        ''' <summary>
        ''' Needs TOTA or CHEQ to hold the computed net beforehand; it carries the worker's previous
        ''' adjustment in, cuts the net down to whole units and records the cut-off fraction in
        ''' AJUS.
        ''' </summary>
        Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    ' The payment type is trimmed and upper-cased before the comparison, so "
                    ' efectivo " matches; any other value, including an empty one, takes the CHEQ
                    ' branch, and a Nothing TipoPago throws on Trim and ends in the message box.
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                        ' Math.Truncate cuts toward zero rather than rounding: 1234.56 plus a
                        ' previous adjustment of 0.30 gives 1234.86, which becomes 1234, and -10.4
                        ' becomes -10; a sum beyond the Integer range throws an overflow and the
                        ' totals are left unchanged.
                        Dim AUX As Integer = Math.Truncate(CDec(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))
                        ' AJUS gets the discarded fraction including the carried adjustment, 0.86
                        ' in the example above, and it is never negative for a positive sum.
                        .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - AUX
                        .Item("TOTA").Total = AUX
                        ' Adding the fraction to DEDU keeps deductions consistent with the lowered
                        ' net, because the amount removed from TOTA is now counted as a deduction.
                        .Item("DEDU").Total += .Item("AJUS").Total
                    Else
                        ' Non-cash payments apply the same truncation and carry to CHEQ instead of
                        ' TOTA; TOTA is not touched in this branch.
                        Dim AUX As Integer = Math.Truncate(CDec(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))
                        .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - AUX
                        .Item("CHEQ").Total = AUX
                        .Item("DEDU").Total += .Item("AJUS").Total

                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Rounds the net held in TOTA or CHEQ to a whole amount and records the difference in
        ''' REDO; if run after the adjustment, the net is already whole and REDO becomes 0.
        ''' </summary>
        Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                        Dim AUXT, AUX As Double
                        ' Math.Round on a Double with no mode rounds halves to even, so 1234.5
                        ' gives 1234 and 1235.5 gives 1236, while 1234.56 gives 1235.
                        AUXT = Math.Round(.Item("TOTA").Total, 0)
                        AUX = .Item("TOTA").Total - AUXT
                        ' Rounding the difference to two decimals removes floating-point noise,
                        ' e.g. 1234.56 - 1235 gives about -0.4399999 and is stored as -0.44.
                        AUX = Math.Round(AUX, 2)
                        ' REDO is negative when the net was rounded up and positive when it was
                        ' rounded down, e.g. -0.44 for 1234.56 and 0.40 for 1234.40.
                        .Item("REDO").Total = AUX
                        .Item("TOTA").Total = AUXT
                        ' DEDU changes by the signed REDO, so rounding up lowers total deductions
                        ' and rounding down raises them by the same amount that the net changed.
                        .Item("DEDU").Total += .Item("REDO").Total
                    Else
                        Dim AUXT, AUX As Double
                        ' The cheque branch applies the same half-to-even rounding and two-decimal
                        ' difference to CHEQ, leaving TOTA untouched.
                        AUXT = Math.Round(.Item("CHEQ").Total, 0)
                        AUX = .Item("CHEQ").Total - AUXT
                        AUX = Math.Round(AUX, 2)
                        .Item("REDO").Total = AUX
                        .Item("CHEQ").Total = AUXT
                        .Item("DEDU").Total += .Item("REDO").Total
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
            End Try
        End Function
#End Region
    End Class
End Namespace
