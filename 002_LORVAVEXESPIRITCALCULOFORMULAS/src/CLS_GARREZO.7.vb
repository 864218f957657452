' Computes payroll deduction concepts by reading the captured values Cap1, Cap2 and Cap3 of a
' concept in mCONCEPTOS, looked up by its code, and writing that concept's Total. Most functions
' follow one of three patterns: take the first nonzero capture; copy Cap1 only when the concept is
' flagged Capturado; or apply a formula built on the worker's SueldoDiario or on gPARAMS02 rates.
' Some functions read Totals that other concepts produce (56, DVIG, DVAC, DPEND, TOTA, CHEQ, TARJ,
' DEDU), so those must already be calculated. The rounding function rewrites the net pay and
' deduction totals, so it has to run after both are final. Each function catches its own
' exceptions, shows them in a message box, and continues, so any Total set before the failure
' stays in place.
Option Strict Off
Option Explicit On

Imports System.Math
Imports LORVAVEX.Datos

Partial Public Class CLS_GARREZO
    Implements I_FORMULARIO

#Region "FUNCIONES"

#Region "SETION 6"
    ''' <summary>
    ''' Declared without a return type and with no Return, so under Option Strict Off it returns
    ''' Nothing; the result lives only in the concept Total. A captured value always wins. Without a
    ''' capture, only workers whose CategoriaFactor is "S" and who have a positive DVIG+DVAC+DPEND
    ''' sum get gPARAMS02.SeguroVidaSindicato. In every other uncaptured case the Total is left as
    ''' found, not zeroed. Example: DVIG 7, DVAC 0, DPEND 0 gives a sum of 7 &gt; 0, so the
    ''' parameter amount is applied.
    ''' </summary>
    Function d_60_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' The Capturado flag chooses between the user-entered amount and the automatic
                ' rule. A capture of zero clears the concept, so a manual zero switches the
                ' automatic amount off.
                If .Item("60").Capturado Then
                    If .Item("60").Cap1 <> 0 Then
                        .Item("60").Total = .Item("60").Cap1
                    Else
                        .Item("60").Total = 0
                    End If
                Else
                    ' Trim lets a padded category such as "S " still match. Any other category
                    ' leaves Total untouched.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        ' The three day totals are summed rather than tested one by one, so any
                        ' positive combination qualifies. These concepts must be calculated before
                        ' this one.
                        If .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total > 0 Then
                            .Item("60").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If

                End If

            End With

        Catch ex As Exception
            ' The exception is only reported, not rethrown, so the payroll run goes on with
            ' whatever this concept held before the failure.
            MessageBox.Show("d_60_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First-nonzero selection: Cap1, then Cap2, then Cap3. Example: Cap1 0, Cap2 150, Cap3 80
    ''' gives 150. When all three are zero, Total is not assigned and keeps its previous value.
    ''' Capturado is not consulted.
    ''' </summary>
    Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero selection as 60A, applied to concept 60B. When all captures are zero, the
    ''' Total is left unchanged.
    ''' </summary>
    Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region

#Region "SECTION 6"
    ''' <summary>
    ''' Overwritten on every call, whether or not the concept is captured.
    ''' </summary>
    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 scales the daily wage and Cap2 is added as a flat amount. Example:
                ' SueldoDiario 300, Cap1 2, Cap2 50 gives 300*2+50 = 650. All captures at zero
                ' give 0.
                .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
            End With

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Always assigns a Total. Only a strictly positive Cap1 is taken, so a negative capture yields
    ''' 0 here, unlike the &lt;&gt; 0 tests used elsewhere.
    ''' </summary>
    Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("62").Cap1 > 0 Then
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
    ''' Only acts when the concept is captured; otherwise the existing Total is kept. A captured
    ''' zero sets it to 0.
    ''' </summary>
    Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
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
    ''' A captured Cap1 overrides the automatic amount. Otherwise the amount is 20% of a daily base
    ''' times the period's days, but only for workers with a non-blank Referencia.
    ''' </summary>
    Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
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
                    Dim Salario As Double
                    ' AplicaUma is compared without trimming, so only an exact "SI" selects
                    ' gPARAMS02.UMA_Diario. Any other value, including a padded one, falls back to
                    ' SalarioMinimoDf.
                    If .Item("65").AplicaUma = "SI" Then
                        Salario = gPARAMS02.UMA_Diario
                    Else
                        Salario = gPARAMS02.SalarioMinimoDf
                    End If

                    ' A blank Referencia leaves Total untouched. Example: base 100 and a 15-day
                    ' period give 100*0.2*15 = 300.
                    If mTRABAJADOR.Referencia.Trim <> "" Then
                        .Item("65").Total = Salario * 0.2 * mPERIODO.Dias
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-only rule as 64A: Cap1 when flagged, a captured zero clears it, and an
    ''' uncaptured concept keeps its Total.
    ''' </summary>
    Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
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
    ''' First-nonzero selection over Cap1..Cap3. Totals stay unchanged when all three are zero.
    ''' </summary>
    Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Same daily-wage formula as concept 61: Cap1 times SueldoDiario plus Cap2. Example: 2 and 400
    ''' with Cap2 0 gives 800. Always overwritten, so zero captures yield 0.
    ''' </summary>
    Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("65C").Total = .Item("65C").Cap1 * mTRABAJADOR.SueldoDiario + .Item("65C").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First-nonzero selection over Cap1..Cap3, leaving the Total untouched when none is set.
    ''' </summary>
    Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' First-nonzero selection over Cap1..Cap3, leaving the Total untouched when none is set.
    ''' </summary>
    Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' First-nonzero selection over Cap1..Cap3, leaving the Total untouched when none is set.
    ''' </summary>
    Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' First-nonzero selection over Cap1..Cap3, leaving the Total untouched when none is set.
    ''' </summary>
    Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' First-nonzero selection over Cap1..Cap3, leaving the Total untouched when none is set.
    ''' </summary>
    Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Captured-only rule: Cap1 when flagged (a zero clears it); uncaptured concepts are not
    ''' modified.
    ''' </summary>
    Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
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
    ''' Captured-only rule: Cap1 when flagged (a zero clears it); uncaptured concepts are not
    ''' modified.
    ''' </summary>
    Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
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
    ''' Only the innermost With (mCONCEPTOS) resolves the .Item calls. The outer With blocks on the
    ''' worker, period and annual collections do not change which collection is read.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS
                            ' Depends on concept 56 having been calculated first. If Total is
                            ' numeric, Nothing compares as zero, so this branch means concept 56
                            ' is nonzero; a zero 56 forces concept 66 to 0.
                            If .Item("56").Total <> Nothing Then
                                If .Item("66").Capturado Then
                                    If .Item("66").Cap1 <> 0 Then
                                        .Item("66").Total = .Item("66").Cap1
                                    ElseIf .Item("66").Cap2 <> 0 Then
                                        .Item("66").Total = .Item("66").Cap2
                                    ElseIf .Item("66").Cap3 <> 0 Then
                                        .Item("66").Total = .Item("66").Cap3
                                    Else
                                        ' Reached only when all three captures are zero, so this
                                        ' assigns zero.
                                        .Item("66").Total = .Item("66").Cap1
                                    End If
                                Else
                                    ' Without a capture, a nonzero concept 56 always gets the
                                    ' fixed amount 13.
                                    .Item("66").Total = 13
                                End If
                            Else
                                .Item("66").Total = 0
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First-nonzero selection over Cap1..Cap3. All zero leaves the Total as it was.
    ''' </summary>
    Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' First-nonzero selection over Cap1..Cap3. All zero leaves the Total as it was.
    ''' </summary>
    Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' First-nonzero selection over Cap1..Cap3. All zero leaves the Total as it was.
    ''' </summary>
    Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' First-nonzero selection over Cap1..Cap3. A negative capture is accepted, since the test is
    ''' &lt;&gt; 0. All zero leaves the Total unchanged.
    ''' </summary>
    Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
             ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
    ''' First-nonzero selection over Cap1..Cap3, keeping the previous Total when nothing is
    ''' captured.
    ''' </summary>
    Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' First-nonzero selection over Cap1..Cap3, keeping the previous Total when nothing is
    ''' captured.
    ''' </summary>
    Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#Region "SECION EXTRA"

    ''' <summary>
    ''' Acts only on a captured concept; an uncaptured one keeps its Total. Cap1 takes precedence as
    ''' a quantity priced at one eighth of the daily wage. Cap2 is used as a flat amount only when
    ''' Cap1 is zero.
    ''' </summary>
    Function d_79_HorasNoLaboradas(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("79")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Example: SueldoDiario 400 and Cap1 3 give 400/8*3 = 150.
                        .Total = mTRABAJADOR.SueldoDiario / 8 * .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_79_HorasNoLaboradas() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses the net-pay concept from TipoPago (EFECTIVO uses TOTA, CHEQUE uses CHEQ, TARJETA
    ''' uses TARJ) and rounds it to a whole unit. The cut-off remainder goes into REDO and is added
    ''' to DEDU. Any other pay type changes nothing, including REDO. Must run after the net totals
    ''' and DEDU are final. A second run finds no remainder, sets REDO to 0, and adds 0 to DEDU.
    ''' </summary>
    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' UCase and Trim make the pay-type match ignore case and padding.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim valor As Double
                    Dim valor2 As Double
                    ' Math.Round with no MidpointRounding argument rounds halves to even, so 2.5
                    ' becomes 2 and 3.5 becomes 4. Example: TOTA 1234.56 rounds to 1235 and leaves
                    ' a remainder of -0.44, which lowers DEDU by 0.44. TOTA 1234.40 rounds to 1234
                    ' and adds 0.40 to DEDU.
                    valor = System.Math.Round(.Item("TOTA").Total, 0)
                    valor2 = .Item("TOTA").Total - valor
                    ' Rounding the difference to cents strips floating-point noise from the
                    ' subtraction, so REDO stores -0.44 instead of a long binary fraction.
                    valor2 = System.Math.Round(valor2, 2)
                    .Item("REDO").Total = valor2
                    .Item("TOTA").Total = valor
                    ' Adds REDO after it is assigned, so DEDU receives exactly the rounded
                    ' remainder stored in REDO.
                    .Item("DEDU").Total += .Item("REDO").Total
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    Dim valor As Double
                    Dim valor2 As Double
                    ' Same rounding as the cash branch, applied to the cheque total CHEQ.
                    valor = System.Math.Round(.Item("CHEQ").Total, 0)
                    valor2 = .Item("CHEQ").Total - valor
                    valor2 = System.Math.Round(valor2, 2)
                    .Item("REDO").Total = valor2
                    .Item("CHEQ").Total = valor
                    .Item("DEDU").Total += .Item("REDO").Total
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    Dim valor As Double
                    Dim valor2 As Double
                    ' Same rounding as the cash branch, applied to the card total TARJ.
                    valor = System.Math.Round(.Item("TARJ").Total, 0)
                    valor2 = .Item("TARJ").Total - valor
                    valor2 = System.Math.Round(valor2, 2)
                    .Item("REDO").Total = valor2
                    .Item("TARJ").Total = valor
                    .Item("DEDU").Total += .Item("REDO").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into DAGU only when captured; otherwise DAGU's Total is left as found. The outer
    ''' With blocks on the worker and period play no part in resolving .Item.
    ''' </summary>
    Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DAGU").Capturado Then .Item("DAGU").Total = .Item("DAGU").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into DPTU only when captured; otherwise its existing Total is preserved. Only
    ''' the innermost With (mCONCEPTOS) is used for the lookups.
    ''' </summary>
    Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DPTU").Capturado Then .Item("DPTU").Total = .Item("DPTU").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function
#End Region

#End Region

End Class
