' Calculates payroll concepts for one worker and period by writing Total, Exento and Gravado on
' entries of the shared concept collection, keyed by concept code. Most methods take a captured
' amount from the first non-zero of Cap1, Cap2, Cap3 when the concept is flagged Capturado, and
' otherwise apply a formula. Several cap the exempt part at a multiple of GetSalarioMinimo_ and
' add the excess to the PGR1, PGR2 or PGR3 accumulators, or add the exempt part to EXEN. Because
' these accumulators are added to rather than set, each method must run once per calculation, and
' p_44Z_LIQFAEMPTRAB_ must run after the entries it merges are filled. Every method catches its
' own exceptions and shows a message box, so assignments made before a failure stay in place and
' the caller is not told.
Partial Public Class CLS_VALMEVEL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Returns nothing; its result is the changes to concepts 30, EX30 and PGR2 in mCONCEPTOS, and
    ''' mANUALES is only read for the year's exempt amount so far.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' A captured Cap1 counts days and is multiplied by the daily wage, while Cap2 is a
            ' fixed amount; with both zero the total is 0.
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If mCONCEPTOS.Item("30").Cap2 <> 0 Then
                        mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                    Else
                        mCONCEPTOS.Item("30").Total = 0
                    End If
                End If
            Else
                ' When not captured, Cap1 is still read as a day count, so it must hold whatever
                ' value was loaded for the concept beforehand.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' The exempt ceiling for the year is 30 times the minimum-wage value, reduced below by
            ' what EX30 has already accumulated this year.
            Dim Limite As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

            Limite = Limite - mANUALES.Item("EX30").AcumuladoAnual
            ' The ceiling never goes negative; for example, a ceiling of 3000 with 3500 already
            ' exempt gives 0, so the whole bonus becomes taxable.
            Limite = IIf(Limite < 0, 0, Limite)

            ' Example: a ceiling of 3000 less 1000 accumulated leaves 2000, and a total of 2500
            ' gives EX30 = 2000, adds 500 to PGR2 and sets Gravado to 500.
            If mCONCEPTOS.Item("30").Total > Limite Then

                mCONCEPTOS.Item("EX30").Total = Limite

                mCONCEPTOS.Item("PGR2").Total = mCONCEPTOS.Item("PGR2").Total + (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)

                mCONCEPTOS.Item("30").Exento = Limite
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total

                ' In this branch EX30 equals Total, so PGR2 gains nothing and Gravado ends at 0.
                mCONCEPTOS.Item("PGR2").Total = mCONCEPTOS.Item("PGR2").Total + (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)

                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The ceiling here is 15 times the minimum-wage value and, unlike concept 30, is not reduced
    ''' by any annual accumulation.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' When the concept is not captured, Total keeps whatever value it already had
                ' before this call.
                If .Item("31").Capturado Then

                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    Else
                        If .Item("31").Cap2 <> 0 Then
                            .Item("31").Total = .Item("31").Cap2
                        Else
                            If .Item("31").Cap3 <> 0 Then
                                .Item("31").Total = .Item("31").Cap3
                            Else
                                .Item("31").Total = 0
                            End If
                        End If
                    End If
                End If



                Dim Limite As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                ' Example: a minimum-wage value of 100 gives a ceiling of 1500, so a total of 2000
                ' sets EX31 and Exento to 1500, adds 500 to PGR3 and sets Gravado to 500.
                If .Item("31").Total > Limite Then

                    .Item("EX31").Total = Limite

                    .Item("PGR3").Total = .Item("PGR3").Total + (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = Limite
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total

                    .Item("PGR3").Total = .Item("PGR3").Total + (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The whole amount is taxable: it always goes to PGR2 in full and Exento is forced to 0.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then

                    ' Cap3 acts as an override; with Cap3 zero the total is Cap1 times Cap2, for
                    ' example 10 times 50 giving 500.
                    If .Item("31A").Cap3 = 0 Then
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    Else
                        .Item("31A").Total = .Item("31A").Cap3
                    End If
                    .Item("PGR2").Total = .Item("PGR2").Total + .Item("31A").Total
                Else
                    ' Without capture the existing Total is added to PGR2 unchanged.
                    .Item("PGR2").Total = .Item("PGR2").Total + .Item("31A").Total
                End If


                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 takes priority over Cap2; without capture the existing Total is kept, and
    ''' either way the full amount is added to PGR2 and is taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    Else
                        If mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                            mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                        Else
                            mCONCEPTOS.Item("32B").Total = 0
                        End If
                    End If
                End If

                .Item("PGR2").Total = .Item("PGR2").Total + .Item("32B").Total

                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured amount comes from the first non-zero of Cap1, Cap2, Cap3; otherwise only the
    ''' branch 003, post 005 combination sets Total from Cap1, and any other worker keeps the
    ''' previous Total.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            Dim SalarioMinimo As Double = gPARAMS02.SalarioMinimoDf

            With mCONCEPTOS.Item("40")
                If .Capturado Then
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
                    ' Both keys are trimmed before comparing, so padded codes still match, and
                    ' both conditions must hold.
                    If mTRABAJADOR.ClaveSucursal.Trim = "003" And mTRABAJADOR.ClavePuesto.Trim = "005" Then
                        .Total = .Cap1
                    End If
                End If

                ' The whole award is taxable, so Gravado always equals Total.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same rules as p_40_PremioPuntualidad, applied to concept 41.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim SalarioMinimo As Double = gPARAMS02.SalarioMinimoDf

            With mCONCEPTOS.Item("41")
                If .Capturado Then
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
                    If mTRABAJADOR.ClaveSucursal.Trim = "003" And mTRABAJADOR.ClavePuesto.Trim = "005" Then
                        .Total = .Cap1
                    End If
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The amount, captured or computed, is capped at half of a limit built from the minimum-wage
    ''' value; the capped amount is recorded as fully exempt in 42 and EX42 and is added to EXEN.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                     ByVal MOD_CALCULO As String)

        Dim TotalPercepciones As Double = 0
        Dim TotalDeducciones As Double = 0
        Dim BaseFond As Double = 0

        Dim DiasTrab As Double = 0
        Dim DiasPeriodo As Integer
        Dim ConceptosPag As Double = 0, Limite As Double = 0, ValorPorc As Double

        Try

            With mPERIODO

                BaseFond = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                ' Example: a minimum-wage value of 100 gives 100 × 30.4166 × 10 × 0.13 = 3954.158,
                ' halved to 1977.079.
                Limite = BaseFond * 30.4166 * 10 * 0.13
                Limite = Limite / 2
                DiasPeriodo = .Dias

                With mCONCEPTOS

                    If mCONCEPTOS.Item("42").Capturado Then


                        ' Only Cap1 counts for a captured amount; Cap2 and Cap3 are ignored here.
                        If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                            mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                            ConceptosPag = mCONCEPTOS.Item("42").Total
                        Else
                            ConceptosPag = 0
                            mCONCEPTOS.Item("42").Total = ConceptosPag
                        End If


                        ' In mode "F", a concept not flagged IsFiniquito is cleared to zero in
                        ' every field and un-captured, so nothing is paid on that settlement.
                        If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                            ConceptosPag = 0
                            mCONCEPTOS.Item("42").Cap1 = ConceptosPag
                            mCONCEPTOS.Item("42").Cap2 = ConceptosPag
                            mCONCEPTOS.Item("42").Cap3 = ConceptosPag
                            mCONCEPTOS.Item("42").Total = ConceptosPag
                            mCONCEPTOS.Item("42").Capturado = False
                        End If

                        .Item("42").Exento = ConceptosPag
                        .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                    Else


                        DiasTrab = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                        TotalPercepciones = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total + .Item("DDESC").Total + .Item("SEPD").Total
                        TotalDeducciones = .Item("DAUS").Total

                        ' The day count used is DNOM plus DVAC, DIASC, DPEND, DDESC and SEPD minus
                        ' DAUS, floored at zero; for example 15 + 0 − 2 gives 13.
                        DiasTrab = .Item("DNOM").Total + TotalPercepciones - TotalDeducciones
                        If DiasTrab <= 0 Then DiasTrab = 0

                        ' The rate depends only on the first character of the trimmed worker type:
                        ' "S" selects FondoAhorroSp and anything else FondoAhorroCp.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            ValorPorc = gPARAMS02.FondoAhorroSp
                        Else
                            ValorPorc = gPARAMS02.FondoAhorroCp
                        End If

                        ' Example: daily wage 200, 13 days, concept 14 total 100 and rate 0.13
                        ' give (2600 + 100) × 0.13 = 351.
                        ConceptosPag = ((mTRABAJADOR.SueldoDiario * DiasTrab + .Item("14").Total) * ValorPorc)

                        ' Cap1 keeps the day count so the computed figure can be traced later.
                        .Item("42").Cap1 = DiasTrab
                        .Item("42").Total = ConceptosPag


                        'formula de finiquito
                        If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                            ConceptosPag = 0
                            mCONCEPTOS.Item("42").Cap1 = ConceptosPag
                            mCONCEPTOS.Item("42").Cap2 = ConceptosPag
                            mCONCEPTOS.Item("42").Cap3 = ConceptosPag
                            mCONCEPTOS.Item("42").Total = ConceptosPag
                            mCONCEPTOS.Item("42").Capturado = False
                        End If

                    End If


                    ' The cap applies to both the captured and the computed amount.
                    If ConceptosPag > Limite Then
                        ConceptosPag = Limite
                    End If

                    ' Total, EX42 and Exento all end equal to the capped amount, so Gravado is
                    ' always 0 and the addition to EXEN grows with each call.
                    .Item("42").Total = ConceptosPag

                    .Item("EX42").Total = ConceptosPag
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX42").Total

                    .Item("42").Exento = ConceptosPag
                    .Item("42").Gravado = .Item("42").Total - .Item("42").Exento

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured amount comes from the first non-zero of Cap1, Cap2, Cap3; otherwise Total is left
    ''' as loaded, and Exento and Gravado are both set to 0 whatever the total.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim Concepto As CLS_CONCEPTO

        Try

            Concepto = mCONCEPTOS.Item("42A")

            If Concepto.Capturado Then
                If Concepto.Cap1 <> 0 Then
                    Concepto.Total = Concepto.Cap1
                ElseIf Concepto.Cap2 <> 0 Then
                    Concepto.Total = Concepto.Cap2
                ElseIf Concepto.Cap3 <> 0 Then
                    Concepto.Total = Concepto.Cap3
                Else
                    Concepto.Total = 0
                End If
            End If

            Concepto.Exento = 0
            Concepto.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' There is no Capturado check: the first non-zero of Cap1, Cap2, Cap3 sets Total, and with all
    ''' three zero the previous Total stays.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If mCONCEPTOS.Item("43").Cap1 <> 0 Then
                    .Item("43").Total = mCONCEPTOS.Item("43").Cap1
                ElseIf mCONCEPTOS.Item("43").Cap2 <> 0 Then
                    .Item("43").Total = mCONCEPTOS.Item("43").Cap2
                ElseIf mCONCEPTOS.Item("43").Cap3 <> 0 Then
                    .Item("43").Total = mCONCEPTOS.Item("43").Cap3
                End If



                ' The full amount is added to PGR1 and is entirely taxable.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("43").Total

                mCONCEPTOS.Item("43").Exento = 0
                mCONCEPTOS.Item("43").Gravado = mCONCEPTOS.Item("43").Total - mCONCEPTOS.Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured, the total comes from the balance stored under 54 in mSALDOS if that entry
    ''' exists, and otherwise the previous Total stays.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mANUALES
                Dim Concepto As CLS_CONCEPTO = mCONCEPTOS.Item("44")

                If Concepto.Capturado Then
                    If Concepto.Cap1 <> 0 Then
                        Concepto.Total = Concepto.Cap1
                    ElseIf Concepto.Cap2 <> 0 Then
                        Concepto.Total = Concepto.Cap2
                    ElseIf Concepto.Cap3 <> 0 Then
                        Concepto.Total = Concepto.Cap3
                    Else
                        Concepto.Total = 0
                    End If
                Else
                    'seccion provicional mientras existe el 71
                    If Not mSALDOS.Item("54") Is Nothing Then Concepto.Total = mSALDOS.Item("54").Saldo
                End If

                ' Exento and Gravado are both forced to 0, so this amount adds to neither side.
                Concepto.Exento = 0
                Concepto.Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same rules as p_44_DevolucionFondoAhorroTrabajador, using concept 44A and the
    ''' balance stored under 54A.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES
                Dim Concepto As CLS_CONCEPTO = mCONCEPTOS.Item("44A")

                If Concepto.Capturado Then
                    If Concepto.Cap1 <> 0 Then
                        Concepto.Total = Concepto.Cap1
                    ElseIf Concepto.Cap2 <> 0 Then
                        Concepto.Total = Concepto.Cap2
                    ElseIf Concepto.Cap3 <> 0 Then
                        Concepto.Total = Concepto.Cap3
                    Else
                        Concepto.Total = 0
                    End If
                Else
                    'seccion provicional mientras existe el 71
                    If Not mSALDOS.Item("54A") Is Nothing Then Concepto.Total = mSALDOS.Item("54A").Saldo
                End If

                Concepto.Exento = 0
                Concepto.Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes concept 43, the same entry that p_43_ValesGasolina_ fills, so whichever runs later
    ''' decides its Total; Exento and Gravado are left untouched.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim Concepto As CLS_CONCEPTO = mCONCEPTOS.Item("43")

                ' When not captured, the total is the annual accumulation of 54 minus half of 71's
                ' total, because division binds first; for example 1000 − 400 / 2 = 800.
                If Concepto.Capturado Then
                    If Concepto.Cap1 <> 0 Then
                        Concepto.Total = Concepto.Cap1
                    ElseIf Concepto.Cap2 <> 0 Then
                        Concepto.Total = Concepto.Cap2
                    ElseIf Concepto.Cap3 <> 0 Then
                        Concepto.Total = Concepto.Cap3
                    Else
                        Concepto.Total = 0
                    End If
                Else
                    'seccion provicional mientras existe el 71
                    Concepto.Total = .Item("54").AcumuladoAnual - .Item("71").Total / 2
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as p_43_LiquidacionFondoAhorroTrabajador, but for concept 43A using the annual
    ''' accumulation of 54A.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Concepto As CLS_CONCEPTO = mCONCEPTOS.Item("43A")

                If Concepto.Capturado Then
                    If Concepto.Cap1 <> 0 Then
                        Concepto.Total = Concepto.Cap1
                    ElseIf Concepto.Cap2 <> 0 Then
                        Concepto.Total = Concepto.Cap2
                    ElseIf Concepto.Cap3 <> 0 Then
                        Concepto.Total = Concepto.Cap3
                    Else
                        Concepto.Total = 0
                    End If
                Else
                    'seccion provicional mientras existe el 71
                    Concepto.Total = .Item("54A").AcumuladoAnual - .Item("71").Total / 2
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Fusiona los parametros < 44> y <44A> y <28> si aplica 
        Try
            With mCONCEPTOS
                ' When captured with all three Cap values zero, Total keeps its previous value.
                Dim Concepto As CLS_CONCEPTO = mCONCEPTOS.Item("44Z")

                If Concepto.Capturado Then
                    If Concepto.Cap1 <> 0 Then
                        Concepto.Total = Concepto.Cap1
                    ElseIf Concepto.Cap2 <> 0 Then
                        Concepto.Total = Concepto.Cap2
                    ElseIf Concepto.Cap3 <> 0 Then
                        Concepto.Total = Concepto.Cap3
                    End If
                Else
                    ' Without capture, 44Z becomes the sum of 44, 44A and 28, so this method must
                    ' run after those three have been computed.
                    Concepto.Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The sources are zeroed in both branches so their amounts are not counted twice;
                ' a second call without capture therefore gives 0.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                ' The merged amount is recorded as neither exempt nor taxable.
                Concepto.Exento = 0
                Concepto.Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Grocery vouchers. The exempt part is capped at 30 daily minimum wages rounded to whole
    ''' units. The exempt amount is recorded under EX49 and concept 45, and the taxable excess is
    ''' added to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'En una regiones se paga como cantidad en otras como porecentajes, pero la primeara
        'cantidad tiene prioridad lo que quiere decir que en estasidtiuacviones el porcentaje
        'se ignora dandole prioridad a la canitdad
        'Dependiendo del tipo de trabajador (Sindicalizado / Confianzo) puede ser un porvcentaje del
        ' salario minimo se requiere el tipo de trabajador
        'si requiere el salario minim
        'el pago es quincena si y quincena no, por lo que hay un factor 15 dias que es faltante
        'por lo que el pago se calcula a 30 dias

        'la cantidad la venga en 45 independientemente del calculo, este solo se emplea cuando el 45
        'sea 0
        Dim Limite As Double
        Dim DiasPeriodo As Integer
        Dim DiasTrab As Integer
        Dim BaseSM As Double
        Dim BaseSM30 As Double
        Dim TotalPercepcion As Double = 0
        Dim ConceptosPag As Double = 0
        Dim Porc As Double = 0
        Try


            With mPERIODO
                With mCONCEPTOS
                    If mCONCEPTOS.Item("45").Capturado Then
                        ' The minimum-wage value is needed in both branches to build the exempt
                        ' ceiling.
                        BaseSM = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        BaseSM30 = 30 * BaseSM
                        ' Math.Round with no mode rounds halves to even, so 3007.5 becomes 3008
                        ' and 3006.5 becomes 3006.
                        BaseSM30 = Math.Round(BaseSM30, 0)

                        ' Only Cap1 is used as the captured amount, with no fallback to Cap2 or
                        ' Cap3.
                        mCONCEPTOS.Item("45").Total = mCONCEPTOS.Item("45").Cap1
                        ' Example: a ceiling of 3000 and a total of 3500 give EX49 = 3000 and add
                        ' 500 to PGR1.
                        ConceptosPag = IIf(mCONCEPTOS.Item("45").Total <= BaseSM30, mCONCEPTOS.Item("45").Total, BaseSM30)
                        mCONCEPTOS.Item("EX49").Total = ConceptosPag
                        mCONCEPTOS.Item("EXEN").Total = mCONCEPTOS.Item("EXEN").Total + mCONCEPTOS.Item("EX49").Total
                        mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("EX49").Total)
                        mCONCEPTOS.Item("45").Exento = ConceptosPag
                        mCONCEPTOS.Item("45").Gravado = mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("45").Exento
                    Else
                        'Integra faltas y vacaxiones con goce

                        DiasPeriodo = .Item("DVIG").Total + .Item("DVAC").Total

                        BaseSM = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        BaseSM30 = 30 * BaseSM
                        BaseSM30 = Math.Round(BaseSM30, 0)


                        ' The amount starts at zero, so payrolls outside the first sequence of
                        ' types 1 and 2 pay nothing.
                        ConceptosPag = 0
                        mCONCEPTOS.Item("45").Total = 0
                        'Por quincena
                        If mPERIODO.TipoNomina = 1 And mPERIODO.SecuenciaActual = 1 Or mPERIODO.TipoNomina = 2 And mPERIODO.SecuenciaActual = 1 Then
                            If mCONCEPTOS.Item("45").Capturado Then
                                ConceptosPag = mCONCEPTOS.Item("45").Cap1
                            Else
                                Porc = 0
                                'Tipo de trabajador
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    Porc = gPARAMS02.ValesDespensaSp
                                Else
                                    Porc = gPARAMS02.ValesDespensaCp
                                End If
                                ' Example: daily wage 200, 15 days, concept 14 total 0 and rate
                                ' 0.1 give (3000 + 0) × 0.1 = 300.
                                ConceptosPag = ((mTRABAJADOR.SueldoDiario * DiasPeriodo + .Item("14").Total) * Porc)
                            End If
                        End If

                        If ConceptosPag > BaseSM30 Then
                            ConceptosPag = BaseSM30
                        End If

                        ' Only a fraction above one half rounds up: 412.6 becomes 413, but 412.5
                        ' and 412.4 both become 412.
                        If ConceptosPag - Decimal.Truncate(ConceptosPag) > 0.5 Then
                            ConceptosPag = Decimal.Add(Decimal.Truncate(ConceptosPag), Decimal.One)
                        Else
                            ConceptosPag = Decimal.Truncate(ConceptosPag)
                        End If

                        mCONCEPTOS.Item("45").Total = ConceptosPag

                        ' The ceiling is a whole number and the amount was capped before rounding,
                        ' so rounding cannot lift it above the ceiling; here EX49 equals Total and
                        ' PGR1 gains nothing.
                        ConceptosPag = IIf(mCONCEPTOS.Item("45").Total <= BaseSM30, mCONCEPTOS.Item("45").Total, BaseSM30)

                        mCONCEPTOS.Item("EX49").Total = ConceptosPag

                        mCONCEPTOS.Item("EXEN").Total = mCONCEPTOS.Item("EXEN").Total + mCONCEPTOS.Item("EX49").Total

                        mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("EX49").Total)

                        mCONCEPTOS.Item("45").Exento = ConceptosPag
                        mCONCEPTOS.Item("45").Gravado = mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("45").Exento

                    End If
                End With

            End With
        Catch ex As Exception
            ' The message includes the worker's key so the failing record can be found in a batch
            ' run.
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

End Class
