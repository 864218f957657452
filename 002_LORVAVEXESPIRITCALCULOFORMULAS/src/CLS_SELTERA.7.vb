' Computes payroll deduction concepts for one worker. Each formula reads and writes entries of a
' concept collection keyed by concept code, and sets the Total of the entry it is named for. Most
' formulas follow one of two patterns. In one, a captured amount overrides everything else. In the
' other, the first non-zero of Cap1, Cap2 and Cap3 wins. A few derive amounts from shared
' parameters in gPARAMS02 (minimum wage, union life insurance) or from the worker's daily wage.
' Several formulas read Totals that other concepts must already hold: the day counts DVIG, DVAC
' and DPEND, concept 56, and the TOTA, CHEQ and DEDU totals. Those concepts have to be calculated
' first. Each formula catches its own exceptions and shows them in a message box, so a failure
' leaves that concept's Total as it was and does not stop the caller.
Imports System.Windows.Forms

Partial Public Class CLS_SELTERA
    Implements I_FORMULARIO

#Region "FORMULAS"
    ''' <summary>
    ''' Concept 59. A captured concept takes Cap1 as its Total, or zero when Cap1 is zero. Otherwise
    ''' the Total is 20% of the minimum wage times the days summed from the DVIG, DVAC and DPEND
    ''' totals. For example, a minimum wage of 100 and days of 6 + 1 + 0 give 20 × 7 = 140. The day
    ''' totals must already be computed before this runs.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Holds the summed day totals as an Integer, so Visual Basic's implicit conversion
                ' rounds any fractional sum rather than keeping it.
                Dim DIASCONCEPTOS As Integer
                Dim DIASDEFONDO As Double = gPARAMS02.SalarioMinimoDf * 2 * 1.2

                ' A captured value always replaces the calculated one, even when the captured Cap1
                ' is zero.
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    DIASCONCEPTOS = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                    .Item("59").Total = (gPARAMS02.SalarioMinimoDf * 0.2) * DIASCONCEPTOS
                End If
            End With
        Catch ex As Exception
            ' A missing concept key or a bad value ends up here. The message names the formula,
            ' and the Total keeps whatever it held before the failure.
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 60. A captured concept uses Cap1, or zero when Cap1 is zero. If the concept is not
    ''' captured, only workers whose trimmed CategoriaFactor equals "S" and who have a positive day
    ''' count get the flat SeguroVidaSindicato amount. Any other worker's Total is left untouched,
    ''' not reset to zero.
    ''' </summary>
    Public Function d_60_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60").Capturado = True Then
                    If .Item("60").Cap1 <> 0 Then
                        .Item("60").Total = .Item("60").Cap1
                    Else
                        .Item("60").Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        ' The worker must have at least some counted days (DVIG + DVAC + DPEND) in
                        ' the period to be charged.
                        If .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total > 0 Then
                            .Item("60").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 60A takes the first non-zero of Cap1, Cap2 and Cap3, in that priority order. If all
    ''' three are zero, no branch assigns the Total, so it keeps its previous value. It does not
    ''' become zero. The capture flag is not consulted.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60A").Cap1 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    If .Item("60A").Cap2 <> 0 Then
                        .Item("60A").Total = .Item("60A").Cap2
                    Else
                        If .Item("60A").Cap3 <> 0 Then
                            .Item("60A").Total = .Item("60A").Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 60B follows the same Cap1, then Cap2, then Cap3 priority. When all three are zero,
    ''' the Total is left unchanged.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60B").Cap1 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap1
                Else
                    If .Item("60B").Cap2 <> 0 Then
                        .Item("60B").Total = .Item("60B").Cap2
                    Else
                        If .Item("60B").Cap3 <> 0 Then
                            .Item("60B").Total = .Item("60B").Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 61 charges a number of days at the daily wage plus a fixed amount: SueldoDiario ×
    ''' Cap1 + Cap2. For example, a daily wage of 300 with Cap1 = 2 and Cap2 = 50 gives 650. The
    ''' Total is always overwritten, so zero inputs produce zero.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 62 uses Cap1 directly, with no capture check. The saldos collection passed in plays
    ''' no part in the result.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try


            ' The test is greater than zero, not non-zero, so a negative Cap1 yields a Total of
            ' zero rather than a credit.
            If mCONCEPTOS.Item("62").Cap1 > 0 Then
                mCONCEPTOS.Item("62").Total = mCONCEPTOS.Item("62").Cap1
            Else
                mCONCEPTOS.Item("62").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 64A is only set when captured: to Cap1, or to zero when Cap1 is zero. A concept that
    ''' is not captured keeps whatever Total it already had.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
    ''' Concept 65. A captured concept uses Cap1 or zero. Otherwise, workers with a non-blank
    ''' Referencia are charged 20% of the minimum wage for every day of the period. For example, a
    ''' minimum wage of 100 over 15 days gives 300. A blank Referencia leaves the Total untouched.
    ''' </summary>
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    If .Item("65").Cap1 <> 0 Then
                        .Item("65").Total = .Item("65").Cap1
                    Else
                        .Item("65").Total = 0
                    End If
                Else
                    Dim INTERES As Double
                    INTERES = gPARAMS02.SalarioMinimoDf
                    ' A Referencia of Nothing would throw on Trim. That exception is caught below
                    ' and reported instead of the Total being set.
                    If mTRABAJADOR.Referencia.Trim <> "" Then
                        .Item("65").Total = INTERES * 0.2 * mPERIODO.Dias
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 65A has the same captured-only rule as 64A: Cap1, or zero when captured, and
    ''' otherwise no change.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION)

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
    ''' Concept 65B has the same Cap1, Cap2, Cap3 priority. All zeros leave the Total unchanged.
    ''' </summary>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65B").Cap1 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap1
                Else
                    If .Item("65B").Cap2 <> 0 Then
                        .Item("65B").Total = .Item("65B").Cap2
                    Else
                        If .Item("65B").Cap3 <> 0 Then
                            .Item("65B").Total = .Item("65B").Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 65C uses the same formula as concept 61: Cap1 days at the worker's daily wage plus
    ''' the Cap2 amount. It always overwrites the Total.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("65C").Total = ((mCONCEPTOS.Item("65C").Cap1 * .SueldoDiario)) + mCONCEPTOS.Item("65C").Cap2
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 65D uses the first non-zero of Cap1, Cap2 and Cap3, and leaves the Total unchanged
    ''' when all are zero.
    ''' </summary>
    Public Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65D").Cap1 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap1
                Else
                    If .Item("65D").Cap2 <> 0 Then
                        .Item("65D").Total = .Item("65D").Cap2
                    Else
                        If .Item("65D").Cap3 <> 0 Then
                            .Item("65D").Total = .Item("65D").Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65D_CLASES_INGLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 65E uses the first non-zero of Cap1, Cap2 and Cap3, and leaves the Total unchanged
    ''' when all are zero.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65E").Cap1 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap1
                Else
                    If .Item("65E").Cap2 <> 0 Then
                        .Item("65E").Total = .Item("65E").Cap2
                    Else
                        If .Item("65E").Cap3 <> 0 Then
                            .Item("65E").Total = .Item("65E").Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 65F uses the first non-zero of Cap1, Cap2 and Cap3, and leaves the Total unchanged
    ''' when all are zero.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65F").Cap1 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap1
                Else
                    If .Item("65F").Cap2 <> 0 Then
                        .Item("65F").Total = .Item("65F").Cap2
                    Else
                        If .Item("65F").Cap3 <> 0 Then
                            .Item("65F").Total = .Item("65F").Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 65G uses the first non-zero of Cap1, Cap2 and Cap3, and leaves the Total unchanged
    ''' when all are zero.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("65G").Cap1 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap1
                Else
                    If .Item("65G").Cap2 <> 0 Then
                        .Item("65G").Total = .Item("65G").Cap2
                    Else
                        If .Item("65G").Cap3 <> 0 Then
                            .Item("65G").Total = .Item("65G").Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 65H uses the first non-zero of Cap1, Cap2 and Cap3, and leaves the Total unchanged
    ''' when all are zero.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65H").Cap1 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap1
                Else
                    If .Item("65H").Cap2 <> 0 Then
                        .Item("65H").Total = .Item("65H").Cap2
                    Else
                        If .Item("65H").Cap3 <> 0 Then
                            .Item("65H").Total = .Item("65H").Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 65I is only set when captured: to Cap1, or to zero. The saldos collection passed in
    ''' plays no part in the result.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION)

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
    ''' Concept 65J is only set when captured: to Cap1, or to zero. The saldos collection passed in
    ''' plays no part in the result.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION)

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

    ''' <summary>
    ''' Concept 66 depends on concept 56, whose Total must already be calculated. When 56 is zero,
    ''' 66 is forced to zero. When 56 is non-zero and 66 is captured, the first non-zero of Cap1,
    ''' Cap2 and Cap3 is used. When 56 is non-zero and 66 is not captured, the Total is the fixed
    ''' amount 13.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            ' These locals refer to the same collections that were passed in, so writes through
            ' them change the caller's concepts.
            Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim XANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            If XCONCEPTOS.Item("56").Total <> 0 Then
                If XCONCEPTOS.Item("66").Capturado Then
                    If XCONCEPTOS.Item("66").Cap1 <> 0 Then
                        XCONCEPTOS.Item("66").Total = XCONCEPTOS.Item("66").Cap1
                    Else
                        If XCONCEPTOS.Item("66").Cap2 <> 0 Then
                            XCONCEPTOS.Item("66").Total = XCONCEPTOS.Item("66").Cap2
                        Else
                            If XCONCEPTOS.Item("66").Cap3 <> 0 Then
                                XCONCEPTOS.Item("66").Total = XCONCEPTOS.Item("66").Cap3
                            Else
                                ' This branch is reached only when Cap1, Cap2 and Cap3 are all
                                ' zero, so assigning Cap1 sets the Total to zero. That differs
                                ' from the other cascades, which leave the Total unchanged in this
                                ' case.
                                XCONCEPTOS.Item("66").Total = XCONCEPTOS.Item("66").Cap1
                            End If
                        End If
                    End If
                Else
                    XCONCEPTOS.Item("66").Total = 13
                End If
            Else
                XCONCEPTOS.Item("66").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Concept 66A uses the first non-zero of Cap1, Cap2 and Cap3, and leaves the Total unchanged
    ''' when all are zero.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66A").Cap1 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap1
                Else
                    If .Item("66A").Cap2 <> 0 Then
                        .Item("66A").Total = .Item("66A").Cap2
                    Else
                        If .Item("66A").Cap3 <> 0 Then
                            .Item("66A").Total = .Item("66A").Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 66B uses the first non-zero of Cap1, Cap2 and Cap3, and leaves the Total unchanged
    ''' when all are zero.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66B").Cap1 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap1
                Else
                    If .Item("66B").Cap2 <> 0 Then
                        .Item("66B").Total = .Item("66B").Cap2
                    Else
                        If .Item("66B").Cap3 <> 0 Then
                            .Item("66B").Total = .Item("66B").Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 66C uses the first non-zero of Cap1, Cap2 and Cap3, and leaves the Total unchanged
    ''' when all are zero.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66C").Cap1 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap1
                Else
                    If .Item("66C").Cap2 <> 0 Then
                        .Item("66C").Total = .Item("66C").Cap2
                    Else
                        If .Item("66C").Cap3 <> 0 Then
                            .Item("66C").Total = .Item("66C").Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 67 uses the first non-zero of Cap1, Cap2 and Cap3, and leaves the Total unchanged
    ''' when all are zero. The saldos collection is not used.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        Try
            With mCONCEPTOS
                If .Item("67").Cap1 <> 0 Then
                    .Item("67").Total = .Item("67").Cap1
                Else
                    If .Item("67").Cap2 <> 0 Then
                        .Item("67").Total = .Item("67").Cap2
                    Else
                        If .Item("67").Cap3 <> 0 Then
                            .Item("67").Total = .Item("67").Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 68 uses the first non-zero of Cap1, Cap2 and Cap3, and leaves the Total unchanged
    ''' when all are zero.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Cap1 <> 0 Then
                    .Item("68").Total = .Item("68").Cap1
                Else
                    If .Item("68").Cap2 <> 0 Then
                        .Item("68").Total = .Item("68").Cap2
                    Else
                        If .Item("68").Cap3 <> 0 Then
                            .Item("68").Total = .Item("68").Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 69 uses the first non-zero of Cap1, Cap2 and Cap3, and leaves the Total unchanged
    ''' when all are zero.
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Cap1 <> 0 Then
                    .Item("69").Total = .Item("69").Cap1
                Else
                    If .Item("69").Cap2 <> 0 Then
                        .Item("69").Total = .Item("69").Cap2
                    Else
                        If .Item("69").Cap3 <> 0 Then
                            .Item("69").Total = .Item("69").Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 79 is only calculated when captured. Cap1 is a count of hours charged at one-eighth
    ''' of the daily wage. For example, a daily wage of 400 gives 50 per hour, so 3 hours is 150. If
    ''' Cap1 is zero, Cap2 is taken as a direct amount, and if both are zero the Total becomes zero.
    ''' An uncaptured concept is left as is.
    ''' </summary>
    Public Function d_79_HorasNoLaboradas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' The concept is fetched once and changed in place through this reference. The annual,
            ' saldos and overtime collections passed in are not read.
            Dim XCon As CLS_CONCEPTO = mCONCEPTOS.Item("79")
            If XCon.Capturado Then
                If XCon.Cap1 <> 0 Then
                    XCon.Total = mTRABAJADOR.SueldoDiario / 8 * XCon.Cap1
                Else
                    If XCon.Cap2 <> 0 Then
                        XCon.Total = XCon.Cap2
                    Else
                        XCon.Total = 0
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_79_HorasNoLaboradas() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Moves the fractional part of the net pay into the AJUS concept. The previous period's
    ''' carried adjustment is added first, and the result is truncated to a whole amount. For
    ''' example, a net of 1234.75 plus a carried 0.10 is 1234.85. The net becomes 1234, AJUS becomes
    ''' 0.85, and DEDU grows by 0.85. This must run after the TOTA or CHEQ and DEDU totals are
    ''' final.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The truncated amount is stored as Int32, so a net total beyond the Int32 range
                ' raises an overflow. That overflow is caught and reported.
                Dim TruncaTOTAL As Int32
                Dim XCON As CLS_CONCEPTO
                ' The payment type is trimmed and upper-cased, so "efectivo" in any letter case
                ' selects the cash total TOTA. Every other payment type works on CHEQ instead.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Decimal.Truncate cuts toward zero, so a negative net such as -5.3 becomes -5
                    ' with an adjustment of -0.3.
                    TruncaTOTAL = Decimal.Truncate(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)
                    ' AJUS has to be computed from the untruncated TOTA before the next line
                    ' overwrites TOTA. Swapping these two steps would make the adjustment zero.
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - TruncaTOTAL
                    .Item("TOTA").Total = TruncaTOTAL
                    XCON = .Item("DEDU")
                    ' The removed fraction is added to the DEDU total, so it is counted among the
                    ' deductions.
                    XCON.Total = XCON.Total + .Item("AJUS").Total
                Else
                    TruncaTOTAL = Decimal.Truncate(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)
                    ' This branch follows the same steps as the cash branch on the CHEQ total.
                    ' AJUS is read before CHEQ is replaced, for the same reason.
                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - TruncaTOTAL
                    .Item("CHEQ").Total = TruncaTOTAL
                    XCON = .Item("DEDU")
                    XCON.Total = XCON.Total + .Item("AJUS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try


    End Function

#End Region
End Class
