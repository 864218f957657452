' Computes payroll concepts held in a shared CLS_COLLECTION_CONCEPTOS. Each function fills one
' keyed item's Total, Exento and Gravado in place, and most also add the result to a group
' accumulator item such as PGR1, PGR2, PGR3 or EXEN. Amounts come either from the captured fields
' Cap1 to Cap3 or from values already in the same collection, global parameters in gPARAMS02 and
' GetSalarioMinimo_. Accumulators are increased rather than set, so each function should run once
' per calculation. p_40, p_41 and p_42 need the items they read (01, 02, 14, DNOM and the other
' counts) already totalled.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_ALMEVEL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 as Total, so Cap1 0, Cap2 500 and Cap3 300
    ''' give 500. When all three are zero, Total keeps the value it had on entry, and that value is
    ''' still added to PGR1. The amount is wholly taxable: Exento is 0 and Gravado equals Total.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS

            Try


                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("24").Total

                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento

            Catch ex As Exception
                ' A failure is shown in a message box and swallowed. Fields already written,
                ' including an accumulator increase, stay as they are and the caller carries on;
                ' every function in this class handles errors the same way.
                MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
            End Try

        End With

    End Function

    ''' <summary>
    ''' Applies the same first-non-zero rule and PGR1 accumulation as p_24_FONDO_FIJO_ to item 25,
    ''' and the result is fully taxable.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS

            Try

                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("25").Total

                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento

            Catch ex As Exception
                MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
            End Try

        End With

    End Function

    ''' <summary>
    ''' Pays item 27 only when the period category is QUINCENAL and IsMesFin is set. In every other
    ''' period Total is forced to 0, PGR1 is not changed, and Exento and Gravado are left untouched.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS

            Try

                ' Resetting first means a non-qualifying period, or one where Cap1 to Cap3 are all
                ' zero, leaves Total at 0 rather than at a value from an earlier call.
                .Item("27").Total = 0

                ' Categoria must equal the text QUINCENAL. Because And does not short-circuit,
                ' IsMesFin is read even for other categories.
                If mPERIODO.Categoria = "QUINCENAL" And mPERIODO.IsMesFin Then

                    If .Item("27").Cap1 <> 0 Then
                        .Item("27").Total = .Item("27").Cap1
                    ElseIf .Item("27").Cap2 <> 0 Then
                        .Item("27").Total = .Item("27").Cap2
                    ElseIf .Item("27").Cap3 <> 0 Then
                        .Item("27").Total = .Item("27").Cap3
                    End If

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("27").Total

                    .Item("27").Exento = 0
                    .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

                End If

            Catch ex As Exception
                MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
            End Try

        End With

    End Function

    ''' <summary>
    ''' Uses only Cap1, and only when the item is flagged Capturado; otherwise Total is 0. PGR1 is
    ''' increased in both cases, so a non-captured item adds nothing to it.
    ''' </summary>
    Public Function p_27B_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS

            Try

                .Item("27B").Total = 0
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento

            Catch ex As Exception
                MessageBox.Show("p_27B_AYUDA_RENTA_ : " & ex.Message)
            End Try

        End With

    End Function

    ''' <summary>
    ''' Applies the first-non-zero rule to item 28 and adds the fully taxable Total to PGR1. If Cap1
    ''' to Cap3 are all zero, the entry Total is kept and added.
    ''' </summary>
    Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS

            Try

                If .Item("28").Cap1 <> 0 Then
                    .Item("28").Total = .Item("28").Cap1
                ElseIf .Item("28").Cap2 <> 0 Then
                    .Item("28").Total = .Item("28").Cap2
                ElseIf .Item("28").Cap3 <> 0 Then
                    .Item("28").Total = .Item("28").Cap3
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("28").Total

                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

            Catch ex As Exception
                MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
            End Try

        End With

    End Function

    ''' <summary>
    ''' Applies the same rule to item 29: the first non-zero capture field becomes Total, that Total
    ''' goes to PGR1, and all of it is taxable.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS

            Try

                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            Catch ex As Exception
                MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
            End Try

        End With
    End Function

    ''' <summary>
    ''' Overridable, so a derived class can replace this calculation. Total is Cap1 times
    ''' SueldoDiario, or, for a captured item whose Cap1 is zero, the amount in Cap2, or 0 when both
    ''' are zero. Only the part above the remaining exemption goes to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS
            Try

                ' A non-captured item always uses Cap1, so a zero Cap1 gives Total 0. For example,
                ' Cap1 15 with SueldoDiario 200 gives 3000 on either path.
                If .Item("30").Capturado Then
                    If Not .Item("30").Cap1 = 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf Not .Item("30").Cap2 = 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                '-- 30 Dias ---
                Dim lExentoSM As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

                ' The exemption is a yearly allowance: whatever EX30 has already accumulated in
                ' mANUALES is subtracted. With a minimum wage of 100 the limit is 3000, and after
                ' 1000 already exempt, 2000 remains.
                lExentoSM = lExentoSM - mANUALES.Item("EX30").AcumuladoAnual

                ' Floors the remainder at 0, so a used-up allowance never yields a negative
                ' exemption. IIf returns Object here, and under Option Strict Off it is converted
                ' back to Double.
                lExentoSM = IIf(lExentoSM < 0, 0, lExentoSM)

                ' Tracing the example: a Total of 2500 against the 2000 remaining sets EX30 to
                ' 2000, adds 500 to PGR2, and sets Exento to 2000 and Gravado to 500. A Total of
                ' 1500 takes the Else branch, is fully exempt and adds 0 to PGR2.
                If .Item("30").Total > lExentoSM Then

                    .Item("EX30").Total = lExentoSM
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)

                    .Item("30").Exento = lExentoSM
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                Else

                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)

                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                End If

            Catch ex As Exception
                MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
            End Try

        End With
    End Function

    ''' <summary>
    ''' Exempts up to 15 times the minimum wage on each call, with no reduction for earlier amounts
    ''' in the year, and sends the excess to PGR3.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS

            Try

                ' Only a captured item is recomputed from Cap1 to Cap3. Otherwise Total enters the
                ' exemption split with whatever value it already holds.
                If .Item("31").Capturado Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If

                End If

                '15 Dias
                Dim lExentoSM As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                ' With a minimum wage of 100 the limit is 1500. A Total of 2000 gives EX31 1500,
                ' adds 500 to PGR3 and sets Gravado to 500. A Total of 1200 is fully exempt and
                ' adds nothing to PGR3.
                If .Item("31").Total > lExentoSM Then

                    .Item("EX31").Total = lExentoSM
                    .Item("PGR3").Total = .Item("PGR3").Total + (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = lExentoSM
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                Else

                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total = .Item("PGR3").Total + (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                End If

            Catch ex As Exception
                MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
            End Try

        End With
    End Function

    ''' <summary>
    ''' A captured item takes Cap3 as a direct amount when it is non-zero, otherwise the product of
    ''' Cap1 and Cap2; for example, 4 and 250 give 1000. The whole Total is taxable and is added to
    ''' PGR2 whether or not it was recomputed.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS

            Try

                If .Item("31A").Capturado Then
                    If Not .Item("31A").Cap3 = 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If
                End If

                .Item("PGR2").Total = .Item("PGR2").Total + .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            Catch ex As Exception
                MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
            End Try

        End With
    End Function

    ''' <summary>
    ''' Only Cap1 and Cap2 are consulted here, and Cap3 is never read. A captured item with both
    ''' zero gets Total 0. The full Total is taxable and is added to PGR2.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS

            Try

                If mCONCEPTOS.Item("32B").Capturado Then
                    If .Item("32B").Cap1 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap1
                    ElseIf .Item("32B").Cap2 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap2
                    Else
                        .Item("32B").Total = 0
                    End If
                End If

                .Item("PGR2").Total = .Item("PGR2").Total + .Item("32B").Total

                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            Catch ex As Exception
                MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' A captured item takes the first non-zero of Cap1 to Cap3, else 0. A non-captured item
    ''' applies a gPARAMS02 rate to the combined Totals of items 01 and 02, so those must already be
    ''' calculated. The result is fully taxable and is not added to any PGR accumulator.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTO As CLS_CONCEPTO

        Try

            Dim mSalarioMinimo As Double = gPARAMS02.SalarioMinimoDf
            mCONCEPTO = mCONCEPTOS.Item("40")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else

                ' For example, 01 at 3000 and 02 at 500 with a rate of 0.1 give a Total of 350.
                Dim xBase As Double = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total)

                ' CategoriaFactor is trimmed before comparing, so "C " also selects
                ' PremioPuntualidadCp. Every other value, blank included, uses
                ' PremioPuntualidadSp.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    mCONCEPTO.Total = xBase * gPARAMS02.PremioPuntualidadCp
                Else
                    mCONCEPTO.Total = xBase * gPARAMS02.PremioPuntualidadSp
                End If

            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same structure as p_40_PremioPuntualidad for item 41, using PremioAsistenciaCp
    ''' or PremioAsistenciaSp as the rate on the Totals of 01 and 02.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTO As CLS_CONCEPTO

        Try

            Dim mSalarioMinimo As Double = gPARAMS02.SalarioMinimoDf
            mCONCEPTO = mCONCEPTOS.Item("41")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else

                Dim xBase As Double = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total)

                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    mCONCEPTO.Total = xBase * gPARAMS02.PremioAsistenciaCp
                Else
                    mCONCEPTO.Total = xBase * gPARAMS02.PremioAsistenciaSp
                End If

            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The result for item 42 is always capped at a limit derived from the minimum wage and is
    ''' treated as fully exempt: it is written to EX42, added to EXEN, and Gravado ends at 0. When
    ''' MOD_CALCULO is "F", the item is zeroed unless it is marked IsFiniquito.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal MOD_CALCULO As String)


        Dim mBase As Double = 0
        Dim mBase2 As Double = 0
        With mCONCEPTOS

            Try

                Dim mSMG As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                ' The limit is SMG times 30.4166 times 10 times 0.13, then halved. With SMG 100
                ' that is 3954.158, halved to 1977.079.
                Dim xLimite As Double = mSMG * 30.4166 * 10 * 0.13
                xLimite = xLimite / 2

                Dim mDiasPeriodo As Integer = _
                    mPERIODO.Dias

                Dim xTotal As Double

                If mCONCEPTOS.Item("42").Capturado Then

                    ' For a captured item only Cap1 counts: Cap2 and Cap3 are ignored, and a zero
                    ' Cap1 gives 0.
                    If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                        mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                        xTotal = mCONCEPTOS.Item("42").Total
                    Else
                        xTotal = 0
                        mCONCEPTOS.Item("42").Total = xTotal
                    End If

                    ' With mode "F", an item not flagged IsFiniquito is cleared completely and
                    ' marked not captured, so a later run computes it again from the base.
                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                        xTotal = 0
                        mCONCEPTOS.Item("42").Cap1 = xTotal
                        mCONCEPTOS.Item("42").Cap2 = xTotal
                        mCONCEPTOS.Item("42").Cap3 = xTotal
                        mCONCEPTOS.Item("42").Total = xTotal
                        mCONCEPTOS.Item("42").Capturado = False
                    End If

                    .Item("42").Exento = xTotal
                    .Item("42").Gravado = .Item("42").Total - .Item("42").Exento

                Else

                    ' A key is excluded only when it is a whole entry of the configured list, and a
                    ' blank key never is. Leaving here skips every later step: 42 keeps its
                    ' previous values and nothing is added to EX42 or EXEN.
                    If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                    ' Both checks remove spaces from the configured list but not from inside the
                    ' key. A list of "10, 20" therefore excludes key 20, while a key containing an
                    ' inner space never matches.
                    If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                    mBase = (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total)
                    mBase2 = mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DDESC").Total + mCONCEPTOS("SEPD").Total
                    Dim mBase3 As Double = mCONCEPTOS.Item("DAUS").Total

                    ' The base is DNOM plus DVAC, DIASC, DPEND, DDESC and SEPD, minus DAUS, and it
                    ' is floored at 0 below. For example, DNOM 15 and DAUS 2 with the rest at 0
                    ' give 13.
                    mBase = (mCONCEPTOS.Item("DNOM").Total + mBase2) - mBase3

                    If mBase <= 0 Then
                        mBase = 0
                    End If

                    '-- % --------------------------------------------------------------
                    Dim mPorcentaje As Double = 0
                    ' Only the first character of the trimmed type is tested: "S" selects
                    ' FondoAhorroSp, and anything else, an empty value included, selects
                    ' FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mPorcentaje = gPARAMS02.FondoAhorroSp
                    Else
                        mPorcentaje = gPARAMS02.FondoAhorroCp
                    End If
                    '-------------------------------------------------------------------------

                    xTotal = (mTRABAJADOR.SueldoDiario * mBase + mCONCEPTOS.Item("14").Total) * mPorcentaje

                    ' The amount is (SueldoDiario times base plus the Total of 14) times the rate;
                    ' SueldoDiario 200, base 13, 14 at 0 and rate 0.13 give 338. Cap1 is
                    ' overwritten with the base, so a non-captured item stores its computed base
                    ' there.
                    mCONCEPTOS.Item("42").Cap1 = mBase
                    mCONCEPTOS.Item("42").Total = xTotal

                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                        xTotal = 0
                        mCONCEPTOS.Item("42").Cap1 = xTotal
                        mCONCEPTOS.Item("42").Cap2 = xTotal
                        mCONCEPTOS.Item("42").Cap3 = xTotal
                        mCONCEPTOS.Item("42").Total = xTotal
                        mCONCEPTOS.Item("42").Capturado = False
                    End If
                End If

                ' The cap applies to captured amounts too: a captured 2500 against the 1977.079
                ' limit above becomes 1977.079.
                If xTotal > xLimite Then
                    xTotal = xLimite
                End If

                .Item("42").Total = xTotal
                .Item("EX42").Total = xTotal
                ' EXEN is increased rather than set, so it collects exempt amounts across
                ' concepts, and calling this function twice would add EX42 twice.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX42").Total

                .Item("42").Exento = xTotal
                .Item("42").Gravado = .Item("42").Total - .Item("42").Exento

            Catch ex As Exception
                MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
            End Try

        End With

    End Function

    ''' <summary>
    ''' A captured item takes the first non-zero of Cap1 to Cap3, while a non-captured item keeps
    ''' its Total. Exento and Gravado are both set to 0 whatever the Total, and nothing is added to
    ''' any accumulator.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mConcepto As CLS_CONCEPTO

        Try

            With mCONCEPTOS
                mConcepto = mCONCEPTOS.Item("42A")
                If mConcepto.Capturado Then
                    If mConcepto.Cap1 <> 0 Then
                        mConcepto.Total = mConcepto.Cap1
                    ElseIf mConcepto.Cap2 <> 0 Then
                        mConcepto.Total = mConcepto.Cap2
                    ElseIf mConcepto.Cap3 <> 0 Then
                        mConcepto.Total = mConcepto.Cap3
                    Else
                        mConcepto.Total = 0
                    End If
                End If

                mConcepto.Exento = 0
                mConcepto.Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The first non-zero of Cap1 to Cap3 becomes Total, with no Capturado check; if all are zero,
    ''' Total keeps its entry value. The full amount is taxable and is added to PGR1.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS

            Try

                If mCONCEPTOS.Item("43").Cap1 <> 0 Then
                    mCONCEPTOS.Item("43").Total = mCONCEPTOS.Item("43").Cap1
                ElseIf mCONCEPTOS.Item("43").Cap2 <> 0 Then
                    mCONCEPTOS.Item("43").Total = mCONCEPTOS.Item("43").Cap2
                ElseIf mCONCEPTOS.Item("43").Cap3 <> 0 Then
                    mCONCEPTOS.Item("43").Total = mCONCEPTOS.Item("43").Cap3
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("43").Total

                mCONCEPTOS.Item("43").Exento = 0
                mCONCEPTOS.Item("43").Gravado = mCONCEPTOS.Item("43").Total - mCONCEPTOS.Item("43").Exento

            Catch ex As Exception
                MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' A captured item uses the first non-zero of Cap1 to Cap3. Otherwise Total is the Saldo of
    ''' entry 54 in mSALDOS when that lookup returns an object. Exento and Gravado are both 0, and
    ''' no accumulator changes.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim mCONCEPTO As CLS_CONCEPTO
        With mANUALES

            Try

                mCONCEPTO = mCONCEPTOS.Item("44")

                If mCONCEPTO.Capturado Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    ' When the lookup yields Nothing, Saldo is not read and Total stays as it was
                    ' on entry.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        mCONCEPTO.Total = mSALDOS.Item("54").Saldo
                    End If
                End If

                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = 0

            Catch ex As Exception
                MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Mirrors p_44_DevolucionFondoAhorroTrabajador for item 44A, taking the non-captured amount
    ''' from the Saldo of entry 54A in mSALDOS. Exento and Gravado are both 0.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTO As CLS_CONCEPTO
        With mANUALES

            Try

                mCONCEPTO = mCONCEPTOS.Item("44A")

                If mCONCEPTO.Capturado Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        mCONCEPTO.Total = mSALDOS.Item("54A").Saldo
                    End If
                End If

                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = 0

            Catch ex As Exception
                MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
            End Try

        End With
    End Function

End Class
