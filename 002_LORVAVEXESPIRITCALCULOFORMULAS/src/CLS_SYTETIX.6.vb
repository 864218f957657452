' Each routine sets the Total of one concept in the collection passed in. Most take the first
' nonzero of the captured values Cap1, Cap2 and Cap3; a few instead compute a figure from other
' concepts. Concept 68 can copy concept 45. Concept 71 is derived from annual accumulations of 54,
' 71, 44 and 44A. Concept 72 multiplies the fixed factor 22.4 by a DVIG quantity, less four other
' concepts. The routines keep no state of their own and exchange data only through the
' collections, so a routine that reads another concept's Total depends on that concept having been
' set earlier in the same pass.
Imports LORVAVEX.ESPIRIT.CALCULO.Interfaces
Imports LORVAVEX.ESPIRIT.CALCULO.Entidades
Imports LORVAVEX.ESPIRIT.CALCULO.Funciones

Partial Public Class CLS_SYTETIX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Acts only when concept 65J is marked as captured. A nonzero Cap1 becomes the Total and a
    ''' zero Cap1 forces the Total to 0, so Cap2 and Cap3 are never consulted. An uncaptured 65J
    ''' keeps the Total it came in with.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try


            With mCONCEPTOS
                Dim FC = .Item("65J")

                ''Tomamos el valor capturado


                If FC.Capturado = True Then
                    If FC.Cap1 <> 0 Then
                        FC.Total = FC.Cap1

                    Else
                        FC.Total = 0
                    End If
                End If
            End With
            '.......TERMINO PROCESO


        Catch ex As Exception
            ' Any exception, including one raised by the lookup of 65J, is shown with the method
            ' label and then swallowed. The function returns Nothing exactly as on success, so the
            ' caller goes on and cannot tell the two cases apart.
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Applies the same captured-only rule as 65J to concept 66. The Total becomes Cap1 when Cap1
    ''' is nonzero and 0 otherwise, and it is untouched when 66 is not captured.
    ''' </summary>
    Public Function d_66_FUNCIONARIOS_Y_EMPLEADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Every reference here repeats the lookup of key 66 rather than holding the concept in
            ' a variable, so all four lookups must resolve to the same entry.
            If mCONCEPTOS.Item("66").Capturado = True Then
                If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                Else
                    mCONCEPTOS.Item("66").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_FUNCIONARIOS_Y_EMPLEADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 for concept 66A and never checks Capturado.
    ''' Example: Cap1 0, Cap2 250 and Cap3 90 give Total 250. There is no Else, so when all three
    ''' are zero the Total keeps whatever it already held instead of being reset.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try



            With mCONCEPTOS
                Dim FC = .Item("66A")

                ''Tomamos el valor capturado


                If FC.Cap1 <> 0 Then
                    FC.Total = FC.Cap1

                ElseIf FC.Cap2 <> 0 Then
                    FC.Total = FC.Cap2

                ElseIf FC.Cap3 <> 0 Then
                    FC.Total = FC.Cap3

                End If
            End With
            '.......TERMINO PROCESO


        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Uses the same first-nonzero cascade as 66A, for concept 66B. If all three captured values
    ''' are zero, the concept is left as it was rather than zeroed.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                Dim FC = .Item("66B")

                ''Tomamos el valor capturado


                If FC.Cap1 <> 0 Then
                    FC.Total = FC.Cap1

                ElseIf FC.Cap2 <> 0 Then
                    FC.Total = FC.Cap2

                ElseIf FC.Cap3 <> 0 Then
                    FC.Total = FC.Cap3

                End If
            End With
            '.......TERMINO PROCESO


        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Concept 67 follows the cascade, and the earliest nonzero field wins even when a later one is
    ''' larger. For example, Cap1 10 and Cap2 500 give 10. Capturado plays no part.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try


            With mCONCEPTOS
                Dim FC = .Item("67")

                ''Tomamos el valor capturado


                If FC.Cap1 <> 0 Then
                    FC.Total = FC.Cap1

                ElseIf FC.Cap2 <> 0 Then
                    FC.Total = FC.Cap2

                ElseIf FC.Cap3 <> 0 Then
                    FC.Total = FC.Cap3
                End If
                '.......TERMINO PROCESO

            End With
        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 68 has two sources. When it is captured, the first nonzero of Cap1, Cap2 and Cap3 is
    ''' used, and all zeros force 0. When it is not captured, the Total already computed for concept
    ''' 45 is copied, so concept 45 must be filled in for this pass before this method runs.
    ''' </summary>
    Public Function d_68_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Calculando los Preparas

        Try
            With mCONCEPTOS.Item("68")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    'Validamos que la cantidad se haya calculado
                    If mCONCEPTOS.Item("45").Total > 0 Then
                        ' Only a positive Total for 45 is copied. If that Total is zero or
                        ' negative, 68 keeps its previous Total instead of becoming 0.
                        .Total = mCONCEPTOS.Item("45").Total
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_68_ValesDespensa : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Also writes concept 68, but with the uncaptured first-nonzero cascade and no fallback to
    ''' concept 45. If this method and d_68_ValesDespensa both run against the same collection, the
    ''' one that runs last decides the Total.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim FC = .Item("68")

                ''Tomamos el valor capturado


                If FC.Cap1 <> 0 Then
                    FC.Total = FC.Cap1

                ElseIf FC.Cap2 <> 0 Then
                    FC.Total = FC.Cap2

                ElseIf FC.Cap3 <> 0 Then
                    FC.Total = FC.Cap3
                End If
                '.......TERMINO PROCESO

            End With
        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Concept 69 uses the plain cascade without regard to Capturado. An all-zero concept keeps its
    ''' prior Total.
    ''' </summary>
    Public Function d_69_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim FC = .Item("69")

                ''Tomamos el valor capturado
                If FC.Cap1 <> 0 Then
                    FC.Total = FC.Cap1

                ElseIf FC.Cap2 <> 0 Then
                    FC.Total = FC.Cap2

                ElseIf FC.Cap3 <> 0 Then
                    FC.Total = FC.Cap3
                End If
                '.......TERMINO PROCESO

            End With
        Catch ex As Exception
            MessageBox.Show("d_69_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For concept 70, a captured amount comes from the first nonzero of the three fields, or 0 if
    ''' all are zero. An uncaptured concept keeps its Total. Either way, Exento and Gravado are
    ''' cleared afterwards.
    ''' </summary>
    Public Function d_70_CXC_EMPLEADOS(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS.Item("70")

                'Validamos que se haya capturado el monto
                If .Capturado = True Then

                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                End If


                ' These resets sit outside the Capturado test, so they run on every call that gets
                ' this far. Exento and Gravado end at 0 even when the Total is nonzero.
                .Exento = 0
                .Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_70_CXC_EMPLEADOS : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Sets concept 71 from the captured fields when possible. Otherwise it derives the value from
    ''' annual accumulations held in mACUMULADOS, so that collection must already carry
    ''' AcumuladoAnual for 54, 71, 44 and 44A.
    ''' </summary>
    Public Function d_71_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADOR,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mACUMULADOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Leading-dot references below bind to the innermost With, which is
                    ' mACUMULADOS. The outer With blocks on mTRABAJADOR and mCONCEPTOS do not
                    ' affect them, which is why the current concept 71 is always named in full.
                    With mACUMULADOS


                        ' Or evaluates both sides. A captured concept takes Cap1 even when Cap1 is
                        ' 0, which gives Total 0 and skips Cap2, Cap3 and the formula. Cap2 and
                        ' Cap3 are reached only for an uncaptured concept whose Cap1 is 0.
                        If mCONCEPTOS.Item("71").Cap1 <> 0 Or mCONCEPTOS.Item("71").Capturado = True Then
                            mCONCEPTOS.Item("71").Total = mCONCEPTOS.Item("71").Cap1

                        ElseIf mCONCEPTOS.Item("71").Cap2 <> 0 Then
                            mCONCEPTOS.Item("71").Total = mCONCEPTOS.Item("71").Cap2

                        ElseIf mCONCEPTOS.Item("71").Cap3 <> 0 Then
                            mCONCEPTOS.Item("71").Total = mCONCEPTOS.Item("71").Cap3

                        Else
                            ' The annual 54 counts twice, and the annual amounts of 71, 44 and 44A
                            ' are subtracted, so earlier 71 payments in the year reduce this one.
                            ' Example: 54 at 1000 gives 2000, and subtracting 300, 100 and 50
                            ' leaves 1550. Nothing floors the result, so it can be negative.
                            mCONCEPTOS.Item("71").Total = (.Item("54").AcumuladoAnual * 2) - .Item("71").AcumuladoAnual - .Item("44").AcumuladoAnual - .Item("44A").AcumuladoAnual

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' A captured concept 72 takes Cap1 as is. Otherwise the amount is computed from DVIG and four
    ''' subtracted concepts, each counted as the current Total plus the AcumuladoMensual held in
    ''' mANUALES. Both collections must be loaded before the call.
    ''' </summary>
    Public Function d_72_TRANSPORTE(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        With mCONCEPTOS.Item("72")
                            If .Capturado = True Then
                                ' Cap1 is copied even when it is 0, and Cap2 and Cap3 are not read
                                ' for this concept.
                                mCONCEPTOS.Item("72").Total = mCONCEPTOS.Item("72").Cap1


                            Else
                                ''Calculamos
                                If mTRABAJADOR.CategoriaFactor = "S" And mCONCEPTOS.Item("DVIG").Total > 0 Then
                                    ' This branch is reached only when CategoriaFactor is "S" and
                                    ' DVIG has a positive Total in the current collection. The
                                    ' positive test ignores the monthly accumulation. The factor
                                    ' 22.4 is fixed here and not read from the worker or the
                                    ' period.
                                    Dim mSeguro = 22.4
                                    ' The base quantity is this period's DVIG plus the DVIG
                                    ' AcumuladoMensual from mANUALES.
                                    Dim mFronteras = mCONCEPTOS.Item("DVIG").Total + mANUALES.Item("DVIG").AcumuladoMensual
                                    ' DAUS, DIPE, DIAST and DINCAP are each added as current Total
                                    ' plus AcumuladoMensual, and their combined sum is then taken
                                    ' off the base.
                                    Dim mAusentismos = mCONCEPTOS.Item("DAUS").Total + mANUALES.Item("DAUS").AcumuladoMensual
                                    mAusentismos = mAusentismos + mCONCEPTOS.Item("DIPE").Total + mANUALES.Item("DIPE").AcumuladoMensual
                                    mAusentismos = mAusentismos + mCONCEPTOS.Item("DIAST").Total + mANUALES.Item("DIAST").AcumuladoMensual
                                    mAusentismos = mAusentismos + mCONCEPTOS.Item("DINCAP").Total + mANUALES.Item("DINCAP").AcumuladoMensual
                                    mFronteras = mFronteras - mAusentismos

                                    ' Example: DVIG 7 plus 8 accumulated gives 15. DAUS 1 and
                                    ' DINCAP 2, with the rest at 0, give 3. The Total is then 22.4
                                    ' × 12 = 268.8. If the subtracted concepts exceed the base,
                                    ' the Total is negative.
                                    mCONCEPTOS.Item("72").Total = mSeguro * mFronteras
                                Else
                                    ' Any other category, or a DVIG Total that is not above 0,
                                    ' sets 72 to 0 rather than keeping the prior value.
                                    mCONCEPTOS.Item("72").Total = 0
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_TRANSPORTE() : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Acts only for a captured concept 73. Cap1 is treated as a multiplier of the worker's
    ''' SueldoDiario, while Cap2 is taken as a ready amount. Cap3 is ignored, and if Cap1 and Cap2
    ''' are both zero the Total is left unchanged.
    ''' </summary>
    Public Function d_73_SUELDOPAGADODEMAS(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        With mCONCEPTOS.Item("73")
                            If .Capturado = True Then
                                If .Cap1 <> 0 Then
                                    ' Example: Cap1 2 with SueldoDiario 300 gives Total 600, and
                                    ' any Cap2 is ignored because Cap1 wins.
                                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                                ElseIf .Cap2 <> 0 Then
                                    .Total = .Cap2
                                End If

                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_SUELDOPAGADODEMAS : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Only a captured AJUS is touched, and it takes Cap1 even when Cap1 is 0. Cap2 and Cap3 are
    ''' not read, and an uncaptured AJUS keeps its Total.
    ''' </summary>
    Public Function d_AJUS_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        If mCONCEPTOS.Item("AJUS").Capturado = True Then
                            mCONCEPTOS.Item("AJUS").Total = mCONCEPTOS.Item("AJUS").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTE_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Concept 81 takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado. When
    ''' all three are zero the Total is left as it was.
    ''' </summary>
    Public Function d_81_DESCUENTO_GAFFETE(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With .Item("81")

                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_DESCUENTO_GAFFETE() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses the same uncaptured cascade for concept 81A. Example: Cap1 0, Cap2 0 and Cap3 45 give
    ''' Total 45.
    ''' </summary>
    Public Function d_81A_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With .Item("81A")

                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_81A_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For concept 81B, a captured amount comes from the first nonzero field, and all zeros force
    ''' 0. An uncaptured 81B keeps its Total. Exento and Gravado are cleared in both cases.
    ''' </summary>
    Public Function d_81B_AnticipoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With .Item("81B")

                    ''Tomamos el valor capturado
                    If .Capturado = True Then

                        If .Cap1 <> 0 Then
                            .Total = .Cap1

                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2

                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3

                        Else
                            .Total = 0
                        End If

                    Else
                    End If

                    ' Because these resets sit outside the Capturado test, an uncaptured 81B still
                    ' has Exento and Gravado set to 0 while its Total is kept.
                    .Exento = 0
                    .Gravado = 0

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_81B_AnticipoNomina : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Applies the same rule as 81B to concept 82. Captured means first nonzero or 0, uncaptured
    ''' keeps the Total, and Exento and Gravado are always cleared when the lookup succeeds.
    ''' </summary>
    Public Function d_82_Responsabilidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With .Item("82")

                    ''Tomamos el valor capturado
                    If .Capturado = True Then

                        If .Cap1 <> 0 Then
                            .Total = .Cap1

                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2

                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3

                        Else
                            .Total = 0
                        End If

                    Else
                    End If

                    ' This runs after the Total is settled, so it does not depend on which branch
                    ' was taken above.
                    .Exento = 0
                    .Gravado = 0

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_Responsabilidad : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Concept 82A uses the uncaptured first-nonzero cascade. With all zeros, no assignment happens
    ''' and the earlier Total stays.
    ''' </summary>
    Public Function d_82A_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With .Item("82A")
                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_82A_UNIFORMES_() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Concept 82B takes the first nonzero of Cap1, Cap2 and Cap3. Capturado is not consulted, and
    ''' an all-zero concept is not reset.
    ''' </summary>
    Public Function d_82B_GORROS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With .Item("82B")
                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_82B_GORROS_() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Uses the same cascade for concept 82C. Example: Cap1 120 and Cap3 40 give 120, because Cap3
    ''' is read only when Cap1 and Cap2 are both zero.
    ''' </summary>
    Public Function d_82C_EPO_TRAB(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With .Item("82C")
                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_82C_GORROS_() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Concept 82D follows the first-nonzero cascade. Its Total is unchanged when nothing was
    ''' captured in any of the three fields.
    ''' </summary>
    Public Function d_82D_CUCHILLO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With .Item("82D")
                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_82D_CUCHILLO() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Concept 82E takes the earliest nonzero of the three captured fields, with no Capturado check
    ''' and no zero reset.
    ''' </summary>
    Public Function d_82E_TERMOMETR0S(ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With .Item("82E")
                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_82E_TERMOMETR0S() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Uses the same cascade for concept 82F. A negative captured value counts as nonzero and
    ''' becomes the Total.
    ''' </summary>
    Public Function d_82F_VASOS(ByVal mTRABAJADOR As CLS_TRABAJADORc,
   ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With .Item("82F")
                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_82F_VASOS() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 82G uses the first-nonzero cascade, and all zeros leave the Total as it was.
    ''' </summary>
    Public Function d_82G_JALADOR(ByVal mTRABAJADOR As CLS_TRABAJADORc,
   ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With .Item("82G")
                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_82G_JALADOR() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 82H takes Cap1, then Cap2, then Cap3, stopping at the first nonzero value. An
    ''' all-zero concept keeps its Total.
    ''' </summary>
    Public Function d_82H_MISCELANEO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With .Item("82H")
                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_82H_MISCELANEO() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Uses the same cascade for concept 82I, with Capturado ignored and no reset when all three
    ''' fields are zero.
    ''' </summary>
    Public Function d_82I_GAFETE(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With .Item("82I")
                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_82I_GAFETE() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 82J uses the first-nonzero cascade. Example: Cap1 0 and Cap2 75 give 75 whatever
    ''' Cap3 holds.
    ''' </summary>
    Public Function d_82J_CANDADO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With .Item("82J")
                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_82J_CANDADO() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 82K takes the earliest nonzero captured value, and its Total is unchanged when all
    ''' three are zero.
    ''' </summary>
    Public Function d_82K_ALCOHOLIMETRO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With .Item("82K")
                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_82K_ALCOHOLIMETRO() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same uncaptured cascade for concept 83B. Any exception is shown with the method
    ''' label and swallowed, as in the other routines.
    ''' </summary>
    Public Function d_83B_DTO_OFTALMOLOGO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With .Item("83B")
                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_83B_DTO_OFTALMOLOGO() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 83C takes the first nonzero of Cap1, Cap2 and Cap3, with no Capturado check. With
    ''' all zeros, the Total keeps its earlier value.
    ''' </summary>
    Public Function d_83C_DTO_DENTISTA(ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With .Item("83C")
                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_83C_DTO_DENTISTA() : " & ex.Message)
        End Try
    End Function
End Class
