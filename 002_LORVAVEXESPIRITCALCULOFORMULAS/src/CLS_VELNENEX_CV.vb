' Computes the perception (earnings) concepts of one worker for one payroll period. Each function
' reads its concept's capture fields (Capturado, Cap1, Cap2, Cap3) in the shared concept
' collection and sets that concept's Total, Exento and Gravado. It also adds to accumulator
' concepts such as PGR1, EXEN, EX17 and EX21, so calling a function twice in one calculation
' counts the amount twice. Exemption ceilings come from gPARAMS02, using either the UMA daily
' value or the minimum wage. Concepts 20 and 20A must be computed before 21, because the
' proportional vacation premium reads their totals.
Imports NS_CALCULOS.MOD_ESQUEMAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_VELNENEX_CV
    Implements I_FORMULARIO

#Region "Percepciones"

    ''' <summary>
    ''' Takes the first non-zero capture, checking Cap1, then Cap2, then Cap3, as the whole amount.
    ''' For example, Cap1 = 0 and Cap2 = 500 gives Total 500, which is added to PGR1 and is fully
    ''' taxable. When all three captures are zero, Total keeps the value it already had, and that
    ''' value is still added to PGR1.
    ''' </summary>
    Function p_12_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If
                '''''''''''''''''''' ACTUALIZACION DE TOTALES '''''''''''''''''''''
                .Item("PGR1").Total += .Item("12").Total
                ' Nothing of this concept is exempt, so Gravado always equals Total.
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With

        Catch ex As Exception
            ' The exception is shown and then swallowed, so any Total or PGR1 update made before
            ' the failing step stays in place.
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same first-non-zero-capture rule as concept 12: the amount is fully taxable and is
    ''' added to PGR1.
    ''' </summary>
    Function p_13_GRATIFICACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("13").Cap1 <> 0 Then
                    .Item("13").Total = .Item("13").Cap1
                ElseIf .Item("13").Cap2 <> 0 Then
                    .Item("13").Total = .Item("13").Cap2
                ElseIf .Item("13").Cap3 <> 0 Then
                    .Item("13").Total = .Item("13").Cap3
                End If
                '''''''''''''''''''' ACTUALIZACION DE TOTALES '''''''''''''''''''''
                .Item("PGR1").Total += .Item("13").Total
                ' Exento is forced to zero, so the whole Total is taxable.
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same pattern for concept 13A: the first non-zero capture becomes Total, and all of
    ''' it is taxable through PGR1.
    ''' </summary>
    Function p_13A_GRATIFICACION_ESPECIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("13A").Cap1 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf .Item("13A").Cap2 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf .Item("13A").Cap3 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If
                '''''''''''''''''''' ACTUALIZACION DE TOTALES '''''''''''''''''''''
                .Item("PGR1").Total += .Item("13A").Total
                ' No exemption applies, so Gravado equals Total.
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Here the captures are added together instead of chosen by precedence. Cap1 is the taxable
    ''' part and Cap2 is the exempt part. For example, Cap1 = 1000 and Cap2 = 300 give Total 1300,
    ''' PGR1 + 1000, EXEN + 300, Exento 300 and Gravado 1000. Cap3 is ignored.
    ''' </summary>
    Function p_14_RETROACTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Both locals start at zero, so a zero capture contributes nothing to either part.
                Dim lGRAV As Double, lEXEN As Double
                If .Item("14").Cap1 <> 0 Then lGRAV = .Item("14").Cap1
                If .Item("14").Cap2 <> 0 Then lEXEN = .Item("14").Cap2
                .Item("14").Total = lGRAV + lEXEN
                '''''''''''''''''''' ACTUALIZACION DE TOTALES '''''''''''''''''''''
                .Item("PGR1").Total += lGRAV
                .Item("EXEN").Total += lEXEN
                .Item("14").Exento = lEXEN
                .Item("14").Gravado = lGRAV
            End With

        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 units at twice the daily wage. For example, Cap1 = 3 with SueldoDiario = 400 gives
    ''' 3 × 800 = 2400. Both branches give Cap1 × 2 × SueldoDiario, which is zero when Cap1 is zero.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    'el cap1 viene multiplicado por las horas que se tengan capturadas en el mov txt
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If


                '''''''''''''''''''' ACTUALIZACION DE TOTALES '''''''''''''''''''''
                .Item("PGR1").Total += .Item("15").Total
                ' The whole amount is taxable, and it was already added to PGR1 just above.
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Starts from the first non-zero capture when Capturado is set. Then, for workers whose type
    ''' starts with "S" and whose daily wage is above lPGRA, it pays 20% of the reference wage for
    ''' each DVIG day. That amount is added to a Cap1 capture, but it replaces a Cap2 or Cap3
    ''' capture.
    ''' </summary>
    Function p_16_COMPENSACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The reference wage is the UMA daily value only when AplicaUma is exactly
                    ' "SI". For example, lSALR = 100 gives lPGRA = 100 × 0.2 / 8.33 × 100 ≈
                    ' 240.10.
                    Dim lSALR As Double = IIf(.Item("16").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf),
                        lPGRA As Double = lSALR * 0.2 / 8.33 * 100
                    If .Item("16").Capturado Then  'Se ingreso un importe en la captura
                        If .Item("16").Cap1 <> 0 Then  'Es en base a Dias
                            .Item("16").Total = .Item("16").Cap1
                        ElseIf .Item("16").Cap2 <> 0 Then  'Es un importe unico
                            .Item("16").Total = .Item("16").Cap2
                        ElseIf .Item("16").Cap3 <> 0 Then  'Es en base a % de los movimientos variables
                            .Item("16").Total = .Item("16").Cap3
                        End If
                    End If
                    ' Example: SueldoDiario 300 is above 240.10, and with DVIG Total 15 the amount
                    ' is 100 × 0.2 × 15 = 300. Workers of any other type keep only the captured
                    ' amount.
                    If Mid$(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" And mTRABAJADOR.SueldoDiario > lPGRA Then
                        If .Item("16").Cap1 <> 0 Then  'Es en base a Dias
                            .Item("16").Total += lSALR * 0.2 * .Item("DVIG").Total
                        Else
                            .Item("16").Total = lSALR * 0.2 * .Item("DVIG").Total
                        End If
                    End If
                    '''''''''''''''''''' ACTUALIZACION DE TOTALES '''''''''''''''''''''
                    .Item("PGR1").Total += .Item("16").Total
                    ' No exemption applies, so the full Total is taxable.
                    .Item("16").Exento = 0
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses Cap1 as the amount. The whole Total goes into PGR1 before the exempt part is split off.
    ''' The exempt part is half the Total, capped at 5 reference wages when Cap1 is below 2 and at
    ''' 10 reference wages otherwise.
    ''' </summary>
    Function p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim lSALR As Double
                        ' UMA is used only when AplicaUma is exactly "SI"; any other value selects
                        ' the minimum wage.
                        lSALR = IIf(.Item("17B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("17B").Capturado Then  'Se ingreso un importe en la captura
                            .Item("17B").Total = .Item("17B").Cap1
                            '''''''''''''''''''' ACTUALIZACION DE TOTALES '''''''''''''''''''''
                            .Item("PGR1").Total += .Item("17B").Total
                        End If
                        ' Exento and Gravado are reset first, so a zero Total leaves both at zero.
                        ' When the concept is not captured, the Total it already holds is still
                        ' split below.
                        .Item("17B").Exento = 0
                        .Item("17B").Gravado = 0
                        If .Item("17B").Total <> 0 Then
                            ' The branch compares Cap1, which is the same value just copied into
                            ' Total. Example: Total 1500 with lSALR 100 takes the second branch;
                            ' half is 750, which is not above 1000, so Exento is 750 and Gravado
                            ' is 750.
                            If .Item("17B").Cap1 < 2 Then  'Es en base a una capturada
                                If .Item("17B").Total / 2 > lSALR * 5 Then
                                    .Item("17B").Exento = lSALR * 5
                                Else
                                    .Item("17B").Exento = .Item("17B").Total / 2
                                End If
                            Else  'Son dos
                                If .Item("17B").Total / 2 > lSALR * 10 Then
                                    .Item("17B").Exento = lSALR * 10
                                Else
                                    .Item("17B").Exento = .Item("17B").Total / 2
                                End If
                            End If

                            '''''''''''''''''''' ACTUALIZACION DE TOTALES '''''''''''''''''''''
                            .Item("EX17").Total += .Item("17B").Exento
                            ' The exempt part is added to EX17, and the remainder becomes Gravado.
                            ' PGR1 is not reduced by the exempt part.
                            .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' Errors are reported and swallowed, leaving any partial updates in place.
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs only when something was captured. Cap2 takes precedence over Cap1. Either value is a
    ''' day count multiplied by SueldoDiario and the PrimaDominical rate. Each day is exempt up to
    ''' one reference wage, and EX19 is assigned rather than accumulated. This function adds nothing
    ''' to PGR1.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim lSALR As Double

                        If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or _
                           .Item("19").Capturado Then  'Se ingreso un importe en la captura
                            If .Item("19").Cap2 <> 0 Then  'Es un importe unico desde la captura del usuario con un # de dias capturados
                                ' Example: Cap2 = 2, SueldoDiario 500, PrimaDominical 0.25 gives
                                ' Total 250. With lSALR 100 the exempt cap is 200, so Exento is
                                ' 200 and Gravado is 50.
                                .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                ' Exento_UMA is a flag here, unlike the "SI" text test used by
                                ' concepts 16 and 17B.
                                lSALR = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .Item("19").Total > lSALR * .Item("19").Cap2 Then  'Es un importe unico (considerando maximo de dias)
                                    .Item("EX19").Total = lSALR * .Item("19").Cap2
                                    .Item("19").Exento = lSALR * .Item("19").Cap2
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else  'Es un importe unico
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If

                            ' The Cap1 path, unlike the Cap2 path, first applies the exclusion
                            ' rules. An excluded worker gets Capturado = False and the function
                            ' returns with Total, Exento and Gravado unchanged.
                            ElseIf .Item("19").Cap1 <> 0 Then  'Es en base a Dias del Param Global
                                'no pagarles prima dominical a trabajadores dependiendo al tipo de trabajador.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If
                                'no pagarles prima dominical a trabajadores dependiendo al depto.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If
                                'no pagarles prima dominical a trabajadores dependiendo al puesto.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If
                                ' A worker whose first or second rest day is "DOMINGO" receives no
                                ' premium through this path.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If

                                ' Example: Cap1 = 2, wage 400 and rate 0.25 give 200. The cap of
                                ' 100 × 2 = 200 is not exceeded, so the whole amount is exempt and
                                ' Gravado is 0.
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                lSALR = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .Item("19").Total > lSALR * .Item("19").Cap1 Then  'Es en base a Dias
                                    .Item("EX19").Total = lSALR * .Item("19").Cap1
                                    .Item("19").Exento = lSALR * .Item("19").Cap1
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
            ' Errors are reported and swallowed.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is vacation days paid at SueldoDiario. Cap2 and Cap3 are ready amounts. With no
    ''' capture, the DVAC Total supplies the days, and only when it is positive; otherwise Total
    ''' keeps its prior value. Example: Cap1 = 6 at 400 gives 2400. The result is fully taxable.
    ''' </summary>
    Function p_20_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Cap1 <> 0 Then  'Es en base a Dias
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        ' Copies the captured days into DVAC.Cap1. Concept 20A writes the same
                        ' field, so whichever of the two runs last sets it.
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then  'Es un importe unico
                        .Item("20").Total = .Item("20").Cap2
                    ElseIf .Item("20").Cap3 <> 0 Then  'Es en base a % de los movimientos variables
                        .Item("20").Total = .Item("20").Cap3
                    Else
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        End If

                    End If
                    '''''''''''''''''''' ACTUALIZACION DE TOTALES '''''''''''''''''''''
                    .Item("PGR1").Total += .Item("20").Total
                    ' Vacation pay has no exemption.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 days are paid at SueldoDiario, and DVAC.Cap1 receives Cap1 even when it
    ''' is zero. When not captured, the DVAC Total is used directly as the day count. The amount is
    ''' fully taxable through PGR1.
    ''' </summary>
    Function p_20A_VAC_NO_DISF_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("20A").Capturado Then  'Es en base a Dias
                    If .Item("20A").Cap1 <> 0 Then  'Es en base a Dias
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                End If
                '''''''''''''''''''' ACTUALIZACION DE TOTALES '''''''''''''''''''''
                .Item("PGR1").Total += .Item("20A").Total
                ' No exemption applies, so Gravado equals Total.
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try

    End Function

    '21.- PRIMA VACACIONAL
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
          ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Chooses the calculation by TipoPrimaVacacional: "P" selects the proportional form and
        ' "A" the anniversary form. Any other value computes nothing, so concepts 21, EX21 and
        ' EXEN are left untouched.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If gPARAMS02.TipoPrimaVacacional = "P" Then  'calculo Proporcional()
                            Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then  'calculo ANIVERSARIO()
                            Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    '21.- PRIMA VACACIONAL PROPORCIONAL
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
          ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Derives Total, then splits it against a ceiling of 15 reference wages. When annual
        ' concepts are given, the exemption is limited to what remains of that ceiling for the
        ' year after the EX21 annual accumulation. Only the mixed exempt-and-taxable branch adds
        ' to PGR1.
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' The ceiling is 15 days of UMA or minimum wage. For example, a reference
                        ' wage of 100 gives 1500.
                        Dim lLIMIT As Double = IIf(.Item("21").Exento_UMA,
                                gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15), lANUALIMPORTE As Double
                        If .Item("21").Capturado Then  'Es en base a Dias
                            If .Item("21").Cap1 <> 0 Then  'Es en base a Dias
                                ' Pays a 25% premium on Cap1 days. For example, 10 days at 400
                                ' give 1000.
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * 0.25
                            ElseIf .Item("21").Cap2 <> 0 Then  'Es un importe unico
                                .Item("21").Total = .Item("21").Cap2
                            ElseIf .Item("21").Cap3 <> 0 Then  'Es en base a % de los movimientos variables

                                ' Cap3 is a percentage of the vacation totals already computed for
                                ' 20 and 20A, so those concepts must run first.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) _
                                                    * (.Item("21").Cap3 / 100)

                            Else
                                .Item("21").Total = 0
                            End If
                        Else
                            ' Without a capture, the premium is 25% of the concepts 20 and 20A
                            ' totals.
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * 0.25
                        End If
                        ' Resetting EX21 means a zero Total adds nothing to EXEN at the end.
                        .Item("EX21").Total = 0
                        If .Item("21").Total > 0 Then  'NOS ASEGURAMOS QUE TENGA IMPORTE
                            If Not IsNothing(mCONCEPTOSANUALES) Then  'EXISTEN CONCEPTOS ANTERIORES
                                Dim lCOND As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                                If mPERIODO.IsAnioInicio Then
                                    lANUALIMPORTE = lLIMIT
                                Else
                                    ' The two values are compared in their text form. When the
                                    ' texts are equal no room remains; otherwise the difference is
                                    ' used, and a negative difference is clamped to zero next.
                                    If lLIMIT.ToString = lCOND.AcumuladoAnual.ToString Then
                                        lANUALIMPORTE = 0
                                    Else
                                        lANUALIMPORTE = (lLIMIT - lCOND.AcumuladoAnual)
                                    End If
                                End If

                                If lANUALIMPORTE < 0 Then lANUALIMPORTE = 0
                                ' Example: ceiling 1500, accumulated 1200, so the room is 300. A
                                ' Total of 500 takes the mixed branch: Exento 300, Gravado 200,
                                ' and PGR1 + 200.
                                If lANUALIMPORTE > .Item("21").Total Then  'TODA EXCENTA
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    If lANUALIMPORTE > 0 Then
                                        'tenemos gravada y exenta
                                        .Item("EX21").Total = lANUALIMPORTE
                                        .Item("PGR1").Total += (.Item("21").Total - lANUALIMPORTE)
                                        .Item("21").Exento = lANUALIMPORTE
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = 0
                                        .Item("21").Exento = 0
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If

                                End If

                            Else
                                ' Without annual data, each payment is capped on its own. For
                                ' example, Total 1800 against a ceiling of 1500 gives Exento 1500
                                ' and Gravado 300.
                                If (.Item("21").Total > lLIMIT) And (.Item("21").Total > 0) Then
                                    .Item("EX21").Total = lLIMIT
                                    .Item("21").Exento = lLIMIT
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else 'TODA EXCENTA
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If

                            End If
                        End If
                        ' Whatever ended up in EX21 is added to EXEN, which is zero when there was
                        ' no premium.
                        .Item("EXEN").Total += .Item("EX21").Total

                    End With
                End With
            End With
        Catch ex As Exception
            ' Errors are reported and swallowed.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function

    '21.- PRIMA VACACIONAL ANIVERSARIO
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
          ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Pays the premium only when the hire anniversary in the exercise year falls inside the
        ' pay window. The vacation days and the premium percentage are looked up by worker type
        ' and seniority. The annual exempt split is the same as in the proportional form, except
        ' that PGR1 is never updated here.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS


                        Dim lDiasVaca As Integer = 0, lPrima As Integer = 0, lANUALIMPORTE As Double,
                    lRESU() As DataRow, lDias As Double,
                    lLIMIT As Double = IIf(.Item("21").Exento_UMA,
                                        gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        ' FechaIngreso is used unless it is Date.MinValue, in which case FechaAlta
                        ' is used. Both arguments of IIf are evaluated either way.
                        Dim lFECHAINGRESO As Date = IIf(mTRABAJADOR.FechaIngreso = Date.MinValue, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                        ' A February 29 hire date becomes February 28 in non-leap years, so
                        ' the anniversary built below exists. The shifted date is also used
                        ' for seniority.
                        If mPERIODO.IsBisiesto = False And lFECHAINGRESO.Day.ToString = "29" And
                        lFECHAINGRESO.Month.ToString = "2" Then
                            lFECHAINGRESO = lFECHAINGRESO.AddDays(-1)
                        End If
                        Dim lFECHAAPLICA As Date
                        Dim lFECHAINI As Date
                        Dim lFECHAFIN As Date
                        Dim lPAGAQUINCENA As Boolean = False

                        ' This and the month bounds below are built from their year, month and
                        ' day parts, whatever the current culture.
                        lFECHAAPLICA = New Date(mPERIODO.Ejercicio, lFECHAINGRESO.Month, lFECHAINGRESO.Day)

                        ' With "PA", the window is the period itself and the premium may be paid
                        ' in any period.
                        If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                            lFECHAINI = mPERIODO.FechaInicial
                            lFECHAFIN = mPERIODO.FechaFinal
                            lPAGAQUINCENA = True
                        End If
                        ' With "IM" or "FM", the window is the whole accumulation month. Payment
                        ' is allowed only in the first period of the month ("IM") or the last
                        ' period ("FM").
                        If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or
                        gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                            lFECHAINI = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, 1)
                            ' Dias_Mes must be the real day count of that month; otherwise the
                            ' constructor throws and the message at the end is shown.
                            lFECHAFIN = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, mPERIODO.Dias_Mes)
                            If mPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                                lPAGAQUINCENA = True
                            End If
                            If mPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                lPAGAQUINCENA = True
                            End If
                        End If

                        ' The worker must have been hired before the window starts, and the
                        ' anniversary must fall within the window, inclusive. Example: an
                        ' anniversary on the 10th and a period running from the 1st to the 15th
                        ' pays in that period. With any other frequency, the pay flag stays False
                        ' and nothing is paid.
                        If lPAGAQUINCENA = True And
                            lFECHAINGRESO < lFECHAINI And lFECHAINI <= lFECHAAPLICA And lFECHAFIN >= lFECHAAPLICA Then
                            ' Seniority is measured from the hire date to two months before the
                            ' period start, in 365-day years, then truncated and increased by one.
                            ' For example, 3000 days gives 8.22, which becomes 8 and then 9.
                            lDias = DateDiff(Microsoft.VisualBasic.DateInterval.Day, lFECHAINGRESO,
                                        mPERIODO.FechaInicial.AddMonths(-2)) / 365
                            lDias = Decimal.Truncate(lDias)
                            lDias = lDias + 1
                            ' Single quotes in the worker type are doubled so the filter
                            ' expression stays valid. antiguedad is compared as text.
                            lRESU = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") &
                                     "' AND " & "antiguedad = '" & lDias & "'")
                            ' When no row matches, both values stay at zero and Total becomes 0.
                            If lRESU.Length > 0 Then
                                lDiasVaca = lRESU(0)("dias_vacaciones")
                                lPrima = lRESU(0)("porcentaje_prima")
                            End If
                            ' Example: 12 days, wage 400 and 25% give 1200. lPrima is an Integer,
                            ' so the table percentage is converted to a whole number.
                            .Item("21").Total = lDiasVaca * mTRABAJADOR.SueldoDiario * (lPrima / 100)
                            ' The annual room works as in the proportional form: the full ceiling
                            ' at the start of the year, otherwise the ceiling minus the EX21
                            ' annual accumulation, clamped at zero.
                            If Not IsNothing(mCONCEPTOSANUALES) Then  'EXISTEN CONCEPTOS ANTERIORES
                                Dim lCOND As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                                If mPERIODO.IsAnioInicio Then
                                    lANUALIMPORTE = lLIMIT
                                Else
                                    If lLIMIT.ToString.Trim = lCOND.AcumuladoAnual.ToString.Trim Then
                                        lANUALIMPORTE = 0
                                    Else
                                        lANUALIMPORTE = lLIMIT - lCOND.AcumuladoAnual
                                    End If
                                End If

                                If lANUALIMPORTE < 0 Then lANUALIMPORTE = 0
                                If lANUALIMPORTE > .Item("21").Total Then  'TODA EXCENTA
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    ' The exempt part is the remaining room and the rest is
                                    ' Gravado. No amount is added to PGR1 here.
                                    If lANUALIMPORTE > 0 Then
                                        .Item("EX21").Total = lANUALIMPORTE
                                        .Item("21").Exento = lANUALIMPORTE
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        If lANUALIMPORTE = 0 Then
                                            .Item("EX21").Total = 0
                                            .Item("21").Exento = 0
                                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                        End If
                                    End If

                                End If

                            Else
                                ' Without annual data, each payment is capped at 15 reference
                                ' wages on its own.
                                If (.Item("21").Total > lLIMIT) And (.Item("21").Total > 0) Then
                                    .Item("EX21").Total = lLIMIT
                                    .Item("21").Exento = lLIMIT
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else 'TODA EXCENTA
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                        End If
                        ' EX21 is not reset in this form. Outside the pay window, EXEN therefore
                        ' receives whatever EX21 already holds.
                        .Item("EXEN").Total += .Item("EX21").Total
                    End With
                End With
            End With
        Catch ex As Exception
            ' Errors are reported and swallowed, including a failed date construction or table
            ' conversion.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

#End Region

End Class
