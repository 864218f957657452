' Calculates payroll perception concepts for one worker and period. Each method picks an amount
' from the concept's captured slots Cap1 to Cap3, or derives it from SueldoDiario, then writes
' Total, Exento and Gravado back onto that concept in mCONCEPTOS. Most methods also add into
' accumulator concepts such as PGR1, EXEN, EX17 or EX19 with +=, so running a method twice on the
' same collection counts its amount twice. Exempt caps come from the shared gPARAMS02 values, and
' the anniversary premium also reads the shared dbTIPOSINTEGRACION table. The vacation premium
' entry point handles a captured amount itself; otherwise it dispatches to a proportional routine,
' which reads the totals of concepts 20 and 20A and so needs them computed first, or to an
' anniversary routine. Every method catches its own exceptions and shows a message box instead of
' rethrowing.
Partial Public Class CLS_WELDETEC_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as Total; when all three are zero, Total
    ''' keeps whatever value it already had.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS

                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If
                ' PGR1 is accumulated rather than assigned, so each call adds this Total on top of
                ' earlier concepts.
                .Item("PGR1").Total += .Item("12").Total

                ' Exento is fixed at zero, so Gravado ends equal to Total and the whole amount is
                ' taxable.
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

            End With


        Catch ex As Exception
            ' The exception is swallowed after the message, so the caller carries on with whatever
            ' fields were already written before the failure.
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses the same first-nonzero pick as concept 12, but only when the concept is marked
    ''' Capturado.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS

                If .Item("13").Capturado Then
                    If .Item("13").Cap1 <> 0 Then
                        .Item("13").Total = .Item("13").Cap1
                    ElseIf .Item("13").Cap2 <> 0 Then
                        .Item("13").Total = .Item("13").Cap2
                    ElseIf .Item("13").Cap3 <> 0 Then
                        .Item("13").Total = .Item("13").Cap3
                    End If
                Else
                    ' An uncaptured concept is forced to zero rather than left at its prior value,
                    ' so it contributes nothing to PGR1.
                    .Item("13").Total = 0
                End If


                .Item("PGR1").Total += .Item("13").Total

                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Has the same shape as concept 12: the first nonzero capture becomes a fully taxable Total
    ''' added to PGR1, and all-zero captures leave Total untouched.
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS

                If .Item("13A").Cap1 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf .Item("13A").Cap2 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf .Item("13A").Cap3 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If

                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Splits concept 14 by capture slot: Cap1 is the taxable part and Cap2 the exempt part, and
    ''' Cap3 is not read. For example, Cap1 = 1000 and Cap2 = 300 give Total 1300, PGR1 +1000 and
    ''' EXEN +300.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim GravadoTemp As Double = 0.0
                Dim ExentoTemp As Double = 0.0

                If .Item("14").Cap1 <> 0 Then
                    GravadoTemp = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then
                    ExentoTemp = .Item("14").Cap2
                End If
                ' Total is always rebuilt from the two temporaries, so unlike the first-nonzero
                ' concepts an all-zero capture resets it to zero.
                .Item("14").Total = GravadoTemp + ExentoTemp

                ' Only the taxable part goes to PGR1, while the exempt part is accumulated
                ' separately in EXEN.
                .Item("PGR1").Total += GravadoTemp
                .Item("EXEN").Total += ExentoTemp

                .Item("14").Exento = ExentoTemp
                .Item("14").Gravado = GravadoTemp
            End With

        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Pays double shifts at twice the daily wage for each shift.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS

                ' When captured, a nonzero Cap1 is a shift count and otherwise Cap2 is taken as a
                ' ready amount; when not captured, Cap1 is still read as the count. Example: Cap1
                ' = 3 and SueldoDiario = 400 give 3 × 800 = 2400.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = .Item("15").Cap2
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Follows the same first-nonzero rule as concept 12: the first nonzero of Cap1 to Cap3 becomes
    ''' a fully taxable Total added to PGR1, and all-zero captures leave Total unchanged.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS

                If .Item("16").Cap1 <> 0 Then
                    .Item("16").Total = .Item("16").Cap1
                ElseIf .Item("16").Cap2 <> 0 Then
                    .Item("16").Total = .Item("16").Cap2
                ElseIf .Item("16").Cap3 <> 0 Then
                    .Item("16").Total = .Item("16").Cap3
                End If

                .Item("PGR1").Total += .Item("16").Total
                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the exempt share of concept 17B as half of Total, capped at either 5 or 10 times
    ''' UMA_.
    ''' </summary>
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' AplicaUma is compared with the string SI to choose between UMA_Diario
                        ' and SalarioMinimoDf as the daily base for the cap.
                        Dim UMA_ As Double = IIf(.Item("17B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' Only a captured concept takes its Total from Cap1; otherwise the Total
                        ' already present on the concept is used.
                        If .Item("17B").Capturado Then
                            .Item("17B").Total = .Item("17B").Cap1
                        End If

                        ' Exento and Gravado are cleared first, so a zero Total leaves both at
                        ' zero and adds nothing to EX17.
                        .Item("17B").Exento = 0
                        .Item("17B").Gravado = 0

                        If .Item("17B").Total <> 0 Then
                            ' The cap tier is chosen by Cap1: below 2 the ceiling is 5 × UMA_,
                            ' otherwise 10 × UMA_. For an uncaptured Total of 1200 with UMA_ =
                            ' 100, Cap1 = 3 gives half 600 under the 1000 ceiling, so Exento is
                            ' 600 and Gravado 600; with Cap1 = 0 the 500 ceiling applies, giving
                            ' Exento 500 and Gravado 700.
                            If .Item("17B").Cap1 < 2 Then
                                If ((.Item("17B").Total / 2) > (UMA_ * 5)) Then
                                    .Item("17B").Exento = UMA_ * 5
                                Else
                                    .Item("17B").Exento = .Item("17B").Total / 2
                                End If
                            Else
                                If ((.Item("17B").Total / 2) > (UMA_ * 10)) Then
                                    .Item("17B").Exento = UMA_ * 10
                                Else
                                    .Item("17B").Exento = .Item("17B").Total / 2
                                End If
                            End If

                            ' EX17 accumulates the exempt part; this method adds nothing to PGR1.
                            .Item("EX17").Total += .Item("17B").Exento
                            .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The method is Overridable, so a derived class can replace the whole Sunday premium rule.
    ''' Total is days × SueldoDiario × gPARAMS02.PrimaDominical, and the exempt part is at most one
    ''' UMA_ per day.
    ''' </summary>
    Public Overridable Function p_19_PRIMA_DOMINICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO

                    With mCONCEPTOS

                        ' Nothing is recalculated unless a day count is present or the concept is
                        ' captured; a captured concept with both counts zero falls through both
                        ' inner branches unchanged.
                        If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                            ' Cap2 takes precedence over Cap1, and only the Cap1 path checks the
                            ' exclusion lists and rest days. Example: Cap2 = 2, SueldoDiario = 400
                            ' and PrimaDominical = 0.25 give Total 200; with UMA_ = 80 the ceiling
                            ' is 160, so Exento is 160 and Gravado 40.
                            If .Item("19").Cap2 <> 0 Then
                                .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                'INICIALIZAR VARIABLE UMA_ CON LOS PARAMETROS UMA DEL UMA_DIARIO
                                Dim UMA_ As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' The ceiling scales with the day count, and a Total at or under
                                ' it is fully exempt.
                                If .Item("19").Total > (UMA_ * .Item("19").Cap2) Then
                                    ' EX19 is assigned rather than added, so it holds only the
                                    ' amount computed in this call.
                                    .Item("EX19").Total = UMA_ * .Item("19").Cap2
                                    .Item("19").Exento = UMA_ * .Item("19").Cap2
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            ElseIf .Item("19").Cap1 <> 0 Then
                                ' InStr returns a match position, and any nonzero position counts
                                ' as found. Because the key is wrapped in commas, each exclusion
                                ' parameter must be comma-delimited with a leading and a trailing
                                ' comma for its first and last entries to match. A match clears
                                ' Capturado and jumps to Sale_Choro, leaving Total, Exento and
                                ' Gravado as they were.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then .Item("19").Capturado = False : GoTo Sale_Choro
                                ' The department and position lists use the same comma-wrapped
                                ' matching.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then .Item("19").Capturado = False : GoTo Sale_Choro
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then .Item("19").Capturado = False : GoTo Sale_Choro
                                'SE LE QUITA QUE PAGUE PRIMA DOMINICAL SI TIENE EL DOMINGO COMO DESCANSO
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : GoTo Sale_Choro
                                ' This line is reached only when the worker appears in none of the
                                ' lists and has DOMINGO as neither Descanso1 nor Descanso2.
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                'INICIALIZAR VARIABLE UMA_ CON LOS PARAMETROS UMA DEL UMA_DIARIO
                                Dim UMA_ As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .Item("19").Total > (UMA_ * .Item("19").Cap1) Then
                                    .Item("EX19").Total = UMA_ * .Item("19").Cap1
                                    .Item("19").Exento = UMA_ * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If

                            End If


                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

' This label is the target of the early exits above; the function ends here with no further
' changes.
Sale_Choro:

    End Function


    ''' <summary>
    ''' Pays vacation for concept 20 at SueldoDiario per day.
    ''' </summary>
    Public Function p_20_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    ' Captured with Cap1 days, it pays Cap1 × SueldoDiario and copies the days
                    ' into DVAC.Cap1; captured without Cap1, Cap2 is taken as the amount. When not
                    ' captured, the day count comes from DVAC.Total, and if that is zero or less
                    ' Total keeps its prior value.
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        End If
                    End If

                    ' The whole amount is taxable. This method does not add to PGR1, and
                    ' p_21_PRIMA_VACACIONAL_PROPORCIONAL_ later reads this Total.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Works like concept 20 but for 20A, and it always adds its Total to PGR1.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1

                    Else
                        ' A captured 20A with no Cap1 pays zero, and DVAC.Cap1 is overwritten with
                        ' that zero.
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    ' The uncaptured path multiplies by DVAC.Total without the positive check used
                    ' for concept 20, so Total is recomputed on every call.
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                End If

                .Item("PGR1").Total += .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

#Region "PRIMA VACACIONAL"

    ''' <summary>
    ''' VERIFICAR SI LA PRIMA VACACIONAL SE CALCULA DESDE EL INICIO O ANIVERSARIO
    ''' </summary>

    Public Function p_21_PRIMA_VACACIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Handles a captured vacation premium here and otherwise hands off according to
        ' gPARAMS02.TipoPrimaVacacional.
        Try

            With mCONCEPTOSANUALES
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS
                            'INICIALIZAR VARIABLE UMA_ CON LOS PARAMETROS UMA DEL UMA_DIARIO
                            Dim UMA_ As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            'VERIFICAR EXENTO DE LA PRIMA VACACIONAL
                            Dim EXEN_ As Double = UMA_ - (mCONCEPTOSANUALES.Item("EX21").AcumuladoAnual)
                            ' The yearly exempt ceiling is 15 × UMA_Diario or 15 ×
                            ' SalarioMinimoDf, chosen by Exento_UMA. What is left is that ceiling
                            ' minus the EX21 amount already accumulated in mCONCEPTOSANUALES,
                            ' floored at zero: a ceiling of 1500 with 1200 accumulated leaves 300.
                            If EXEN_ < 0 Then EXEN_ = 0

                            ' A captured premium uses only Cap2 as the amount; Cap1 and Cap3 are
                            ' ignored on this path.
                            If .Item("21").Capturado Then
                                If .Item("21").Cap2 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                Else
                                    .Item("21").Total = 0
                                End If
                                .Item("EX21").Total = 0
                                If .Item("21").Total > 0 Then
                                    ' Exento is the smaller of what is left and Total, so with 300
                                    ' left and Total 500, Exento is 300 and Gravado 200. When
                                    ' Total is zero only EX21 is reset, and Exento and Gravado
                                    ' keep their earlier values.
                                    If EXEN_ > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = EXEN_
                                        .Item("21").Exento = EXEN_
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If
                                ' Returning here skips the dispatch, and this path does not add
                                ' EX21 into EXEN as the two routines below do.
                                Exit Function
                            End If
                            ' P selects the proportional routine and A the anniversary routine;
                            ' any other value leaves concept 21 untouched.
                            Select Case gPARAMS02.TipoPrimaVacacional
                                Case "P"
                                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                Case "A"
                                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End Select


                        End With
                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the premium as a share of vacation pay, so concepts 20 and 20A must already be
    ''' calculated.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOSANUALES
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS
                            'EXENTO UMA MENSUAL
                            'INICIALIZAR VARIABLE UMA_ CON LOS PARAMETROS UMA DEL UMA_DIARIO
                            Dim mUMAMENUAL As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            ' When reached through p_21_PRIMA_VACACIONAL_ the concept is not
                            ' captured, so this branch applies only to direct calls. Cap1 is days
                            ' at 25% of SueldoDiario, Cap2 is an amount, and Cap3 is a percentage
                            ' of the 20 plus 20A totals.
                            If .Item("21").Capturado Then '--MANUAL
                                If .Item("21").Cap1 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * 0.25
                                ElseIf .Item("21").Cap2 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                ElseIf .Item("21").Cap3 <> 0 Then
                                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                                Else
                                    .Item("21").Total = 0
                                End If

                            Else
                                ' The default is 25% of vacation pay: a 20 Total of 4000 plus a
                                ' 20A Total of 0 gives 1000.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * 0.25
                            End If

                            'VERIFICAR SI YA SE ALCANZO EL EXCENTO DE LA PRIMA VACACIONAL PROPORCIONAL
                            If mCONCEPTOSANUALES IsNot Nothing Then
                                Dim mExentoAcumulado As Double
                                Dim mExentoRestante As Double

                                'MENSUAL PRIMA VACACIONAL

                                Dim mEXEN21 As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")

                                'GENERAR EXENTO DEL CONCEPTO
                                If mPERIODO.IsAnioInicio Then 'EL PERIODO ES ENERO PARA ACUMULAR
                                    ' In the period flagged IsAnioInicio the full ceiling is
                                    ' available and the accumulated EX21 is ignored.
                                    mExentoAcumulado = mUMAMENUAL
                                Else
                                    ' Equality is tested on the string forms of the two Doubles,
                                    ' so two values that print the same are treated as an
                                    ' exhausted ceiling.
                                    If mUMAMENUAL.ToString = mEXEN21.AcumuladoAnual.ToString() Then
                                        mExentoAcumulado = 0
                                    Else
                                        mExentoAcumulado = mUMAMENUAL - mEXEN21.AcumuladoAnual
                                    End If
                                End If
                                ' The floor at zero makes an accumulated amount above the ceiling
                                ' leave nothing exempt instead of a negative amount.
                                If mExentoAcumulado < 0 Then mExentoAcumulado = 0

                                mExentoRestante = mExentoAcumulado
                                '--------------------------------------------------------------------------------------------------
                                If mExentoRestante > .Item("21").Total Then
                                    ' Exento is the smaller of what is left and Total, so with 300
                                    ' left and Total 1000, Exento is 300 and Gravado 700.
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    If mExentoRestante > 0 Then
                                        .Item("EX21").Total = mExentoRestante
                                        .Item("21").Exento = mExentoRestante
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        ' With nothing left, a positive Total becomes fully
                                        ' taxable.
                                        If .Item("21").Total > 0 Then
                                            .Item("EX21").Total = 0
                                            .Item("21").Exento = 0
                                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                        End If

                                    End If
                                End If
                            Else
                                If mUMAMENUAL > .Item("21").Total And .Item("21").Total > 0 Then
                                    .Item("EX21").Total = mUMAMENUAL
                                    .Item("21").Exento = mUMAMENUAL
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If

                            ' This period's EX21 Total is added to the running EXEN accumulator.
                            .Item("EXEN").Total += .Item("EX21").Total
                        End With

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the premium once, in the period that contains the worker's anniversary, using seniority
    ''' rows from dbTIPOSINTEGRACION.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOSANUALES
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS
                            Dim mDiasVacaciones As Integer = 0
                            Dim mPorcentajePrima As Integer = 0
                            Dim mAnios As Double
                            Dim mDataRow() As DataRow
                            Dim mFechaAjustada As Date

                            Dim mExentoAcumulado As Double
                            Dim mExentoRestante As Double
                            Dim mEXEN21 As CLS_CONCEPTO

                            Dim mFechaAniversario As String
                            Dim mFechaPago As Date
                            Dim mFechaPeriodo As Date
                            Dim bMesPagado As Boolean = False

                            'INICIALIZAR VARIABLE UMA_ CON LOS PARAMETROS UMA DEL UMA_DIARIO
                            Dim UMA_ As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            'AJUSTE DE FECHA DE ANTIGÜEDAD SI NO ES AÑO BISIESTO Y ES EL 29 DE PEBRERO
                            mFechaAjustada = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                            ' FechaIngreso falls back to FechaAlta when it is unset. A 29 February
                            ' hire date is moved to 28 February when the period year is not a leap
                            ' year, so the anniversary string built below is a valid date.
                            If Not mPERIODO.IsBisiesto And mFechaAjustada.Day.ToString = "29" And mFechaAjustada.Month.ToString = "2" Then
                                mFechaAjustada = mFechaAjustada.AddDays(-1)
                            End If

                            'OBTENER MES DE ANIVERSARIO DEL TRABAJADOR
                            mFechaAniversario = mFechaAjustada.Day.ToString & "/" & mFechaAjustada.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim

                            ' PA uses the period's own dates as the window and always pays.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                                mFechaPago = mPERIODO.FechaInicial
                                mFechaPeriodo = mPERIODO.FechaFinal
                                bMesPagado = True
                            End If

                            ' IM and FM use the whole MesAcumula month, from day 1 to Dias_Mes,
                            ' but pay only in the first period of that month (IM) or the last
                            ' (FM). Any other frequency leaves bMesPagado False, so nothing is
                            ' computed. These strings, like mFechaAniversario, are turned into
                            ' dates by the current culture, so day-first order is assumed.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                mFechaPago = "1" & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                                mFechaPeriodo = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                                If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                                    bMesPagado = True
                                End If
                                If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                    bMesPagado = True
                                End If
                            End If


                            ' Pays only when the hire date is before the window start and the
                            ' anniversary falls between the window start and end, both inclusive.
                            If bMesPagado = True And mFechaAjustada < mFechaPago And mFechaPago <= CDate(mFechaAniversario) And mFechaPeriodo >= CDate(mFechaAniversario) Then
                                'OBTENER LOS ANIOS
                                mAnios = DateDiff(DateInterval.Day, CDate(mFechaAjustada), CDate(mPERIODO.FechaInicial).AddMonths(-2)) / 365
                                mAnios = Decimal.Truncate(CDec(mAnios))
                                mAnios += 1

                                'OBTENER LOS DIAS DE VACACIONES Y EL PORCENTAJE DE PRIMA VACACIONAL SEGUN SU ANIVERSARIO
                                mDataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAnios & "'")
                                If mDataRow.Length > 0 Then
                                    mDiasVacaciones = mDataRow(0).Item("dias_vacaciones")
                                    ' For 12 days, a SueldoDiario of 400 and 25%, the premium is
                                    ' 12 × 400 × 0.25 = 1200.
                                    mPorcentajePrima = mDataRow(0).Item("porcentaje_prima")
                                End If

                                'CALCULO DE LA PRIMA VACACIONAL
                                .Item("21").Total = mDiasVacaciones * mTRABAJADOR.SueldoDiario * (mPorcentajePrima / 100)

                                'VERIFICAR SI YA SE ALCANZO EL EXCENTO DE LA PRIMA VACACIONAL ANIVERSARIO
                                If mCONCEPTOSANUALES IsNot Nothing Then

                                    ' The ceiling and remainder follow the proportional routine:
                                    ' the full ceiling in the IsAnioInicio period, otherwise the
                                    ' ceiling minus accumulated EX21, compared through trimmed
                                    ' strings and floored at zero.
                                    mEXEN21 = mCONCEPTOSANUALES.Item("EX21")

                                    'GENERAR EXENTO DEL CONCEPTO
                                    If mPERIODO.IsAnioInicio Then 'EL PERIODO ES ENERO PARA ACUMULAR
                                        mExentoAcumulado = UMA_
                                    Else
                                        If UMA_.ToString.Trim = mEXEN21.AcumuladoAnual.ToString().Trim Then
                                            mExentoAcumulado = 0
                                        Else
                                            mExentoAcumulado = UMA_ - mEXEN21.AcumuladoAnual
                                        End If
                                    End If
                                    If mExentoAcumulado < 0 Then mExentoAcumulado = 0

                                    mExentoRestante = mExentoAcumulado

                                    ' Applies the same smaller-of rule; when Total is zero and
                                    ' nothing is left, no branch runs.
                                    If mExentoRestante > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    ElseIf mExentoRestante > 0 Then
                                        .Item("EX21").Total = mExentoRestante
                                        .Item("21").Exento = mExentoRestante
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    ElseIf mExentoRestante = 0 And .Item("21").Total > 0 Then
                                        .Item("EX21").Total = 0
                                        .Item("21").Exento = 0
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                Else
                                    If UMA_ > .Item("21").Total And .Item("21").Total > 0 Then
                                        .Item("EX21").Total = UMA_
                                        .Item("21").Exento = UMA_
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If
                            End If

                            ' Runs whether or not the anniversary branch above ran, adding
                            ' whatever EX21.Total holds to EXEN.
                            .Item("EXEN").Total += .Item("EX21").Total
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

#End Region 'PRIMA VACACION

End Class
