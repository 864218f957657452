' Computes the per-period amount of individual pay concepts in a shared CLS_COLLECTION_CONCEPTOS
' keyed by concept code, writing each concept's Total, Exento and Gravado. Each method first looks
' at captured input (Capturado, Cap1 to Cap3) and otherwise derives the amount from the worker's
' daily wage, day counts held as other concepts ("DNOM", "DVIG", "DAUS", "DIAST", "DPEND"), the
' annual collection and the global gPARAMS02 parameters. Most methods also add into the running
' concepts "PGR1" or "PGR2" with +=, so running a method twice in one calculation adds its amount
' twice. Every method catches its own errors and only shows them in a message box, so concepts
' already written before a failure keep their new values.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_CRYSTAL_NAR_033 : Implements I_FORMULARIO

    'CONCEPTOS PERCEPCIONES

    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Gets concept "27D" from its captured first value only, with nothing exempt. The same
        ' four steps are used by 27E, 28, 29 and 29B below.
        Try
            With mConceptos
                ' Zeroing first means an uncaptured concept adds nothing to PGR1, even if Total
                ' still held a value from an earlier run.
                .Item("27D").Total = 0
                If (.Item("27D").Capturado) Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If
                ' Adds the whole Total to PGR1, since no part of this concept is exempt.
                .Item("PGR1").Total += .Item("27D").Total

                ' With Exento fixed at zero, Gravado always comes out equal to Total.
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With

        Catch ex As Exception
            ' The error is only shown, not rethrown, so the caller carries on with whatever this
            ' method had already written.
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same steps as p_27D_AYUDA_TRANSPORTE_ for concept "27E": reset, captured Cap1, add to PGR1,
    ''' fully taxed.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                .Item("27E").Total = 0
                If (.Item("27E").Capturado) Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If
                .Item("PGR1").Total += .Item("27E").Total

                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same steps as p_27D_AYUDA_TRANSPORTE_ for concept "28".
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                .Item("28").Total = 0
                If (.Item("28").Capturado) Then
                    .Item("28").Total = .Item("28").Cap1
                End If
                .Item("PGR1").Total += .Item("28").Total

                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same steps as p_27D_AYUDA_TRANSPORTE_ for concept "29". p_29_OTRAS_PERCEPCIONES_ also writes
    ''' "29" and adds it to PGR1, so if both run in one calculation the amount reaches PGR1 twice.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                .Item("29").Total = 0
                If (.Item("29").Capturado) Then
                    .Item("29").Total = .Item("29").Cap1
                End If
                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same steps as p_27D_AYUDA_TRANSPORTE_ for concept "29B".
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                .Item("29B").Total = 0
                If (.Item("29B").Capturado) Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If
                .Item("PGR1").Total += .Item("29B").Total

                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills concept "29" from the first non-zero of Cap1, Cap2 and Cap3 without checking Capturado
    ''' and without resetting Total first.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Example: Cap1 = 0, Cap2 = 250, Cap3 = 400 gives Total 250. When all three are
                ' zero, Total keeps the value it had before the call, and that value is what gets
                ' added to PGR1.
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Works out concept "30" and splits it into an exempt part capped by an annual allowance of 30
    ''' daily units, less what the annual collection already holds under "EX30". Only the taxed part
    ''' goes to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Select Case True

                ' For a captured concept, Cap1 counts days and is multiplied by the daily wage,
                ' while Cap2 is a direct amount used only when Cap1 is zero.
                Case mCONCEPTOS.Item("30").Capturado
                    If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                        mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                        mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                    Else
                        mCONCEPTOS.Item("30").Total = 0
                    End If
                Case Else
                    ' When nothing was captured, Cap1 is still read as days, so Total is 0 unless
                    ' Cap1 holds a value from elsewhere.
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End Select

            ' The allowance is 30 times either the daily UMA or the daily minimum wage, chosen by
            ' the concept's Exento_UMA flag.
            Dim mExento30 As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            ' Compares the text forms, so an allowance already used up exactly gives 0 even if the
            ' two Doubles differ in their last bits. Otherwise the annual amount is subtracted,
            ' and the clamp below keeps the result from going negative.
            If CStr(mExento30) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                mExento30 = 0
            Else
                mExento30 = mExento30 - mANUALES.Item("EX30").AcumuladoAnual
            End If
            mExento30 = IIf(mExento30 <= 0, 0, mExento30)

            ' Example: UMA_Diario 100 gives an allowance of 3000. With 1000 already accumulated,
            ' 2000 remains. A Total of 2500 then gives EX30 = 2000, Exento 2000, Gravado 500, and
            ' adds 500 to PGR2.
            If mCONCEPTOS.Item("30").Total > mExento30 Then
                mCONCEPTOS.Item("EX30").Total = mExento30
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mExento30
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' The whole Total fits in the remaining allowance, so all of it is exempt and PGR2
                ' gets 0 added.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Alternative calculation for concept "30". It uses the full 30-unit allowance without
    ''' subtracting the annual "EX30" amount, and it adds nothing to PGR2. "EX30" receives this
    ''' period's exempt part.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mTRABAJADOR01 = mTRABAJADOR
                Dim mPERIODO01 = mPERIODO

                Dim mExento30 As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mMontoExento As Double = mExento30 * 30

                ' The number of days in the period's starting month feeds the one-day extra in the
                ' uncaptured branch.
                Dim mDaysInMonth As Integer = DateTime.DaysInMonth(Year(mPERIODO01.FechaInicial), Month(mPERIODO01.FechaInicial))

                If .Item("30").Capturado Then

                    ' A captured amount is taken from Cap1 as money. It is not multiplied by the
                    ' daily wage as in p_30_AGUINALDO_.
                    .Item("30").Total = .Item("30").Cap1

                    ' The exempt part is the smaller of Total and the 30-unit allowance, and the
                    ' remainder is taxed.
                    If mMontoExento > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mMontoExento
                        .Item("30").Gravado = .Item("30").Total - mMontoExento
                    End If
                    .Item("EX30").Total = .Item("30").Exento

                Else

                    Dim mVariable As Integer = 0

                    ' Adds one extra day only when the month has 31 days, the period category
                    ' starts with "Q", the period ends a month, the worker type starts with "C"
                    ' and gPARAMS02.PagoConfianza is set. VB's And evaluates every operand even
                    ' when an earlier one is False.
                    If mDaysInMonth = 31 And Mid(mPERIODO01.Categoria, 1, 1) = "Q" And mPERIODO01.IsMesFin And Mid(mTRABAJADOR01.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then mVariable = 1

                    ' Seniority is the completed years plus one. A hire in December with a period
                    ' ending the next January gives 0 + 1 = 1.
                    Dim mDATEDIFF As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' Looks up the days of this concept for the worker type and seniority year in
                    ' dbTIPOSINTEGRACION. When no row matches, the factor stays 0 and Total
                    ' becomes 0.
                    Dim dias As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mDATEDIFF & "'")

                    Dim Suma As Integer = 0
                    Dim AguinaldoCalculado As Double = 0
                    If (dias.Length > 0) Then
                        Suma = dias(0)("dias_aguinaldo")
                        ' Turns the table's yearly days into a per-day factor. Example: 15 days
                        ' gives 15 / 365 ≈ 0.0411.
                        AguinaldoCalculado = (Suma / 365)
                    End If

                    ' Cap1 is overwritten with the computed factor, so a later reader of Cap1 sees
                    ' a fraction rather than a captured value.
                    .Item("30").Cap1 = AguinaldoCalculado
                    ' Example: factor 0.0411 with DNOM 15, DPEND 0 and one extra day gives 16
                    ' days. At a daily wage of 500 that is 0.0411 × 16 × 500 ≈ 328.77. With a 3000
                    ' allowance, all of it is exempt.
                    .Item("30").Total = (AguinaldoCalculado * (.Item("DNOM").Total + .Item("DPEND").Total + mVariable)) * mTRABAJADOR01.SueldoDiario

                    If mMontoExento > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mMontoExento
                        .Item("30").Gravado = .Item("30").Total - mMontoExento
                    End If
                    .Item("EX30").Total = .Item("30").Exento

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works out concept "31" with an exempt cap of 15 daily units, added to PGR2 only for the
    ''' taxed part.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim mtra = mTRABAJADOR
                Dim mper = mPERIODO
                Dim mcon = mCONCEPTOS
                Dim mCapturado As Double
                Dim mExento15 As Double
                Dim MEX31 As Double

                Select Case True

                    ' Takes the first non-zero of Cap1, Cap2 and Cap3, or 0. When the concept is
                    ' not captured, the empty Case Else leaves Total as it was before the call.
                    Case .Item("31").Capturado
                        If .Item("31").Cap1 <> 0 Then
                            .Item("31").Total = .Item("31").Cap1
                        ElseIf .Item("31").Cap2 <> 0 Then
                            .Item("31").Total = .Item("31").Cap2
                        ElseIf .Item("31").Cap3 <> 0 Then
                            .Item("31").Total = .Item("31").Cap3
                        Else
                            .Item("31").Total = 0
                        End If
                    Case Else

                End Select

                ' The cap is 15 times the daily UMA or the daily minimum wage. It does not use the
                ' annual collection, so it applies afresh on every call.
                mCapturado = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' Example: UMA_Diario 100 gives a cap of 1500. A Total of 2000 gives EX31 = 1500,
                ' Gravado 500, and adds 500 to PGR2. A Total of 1200 is fully exempt and adds 0.
                If .Item("31").Total > mCapturado Then

                    .Item("EX31").Total = mCapturado
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = mCapturado
                    .Item("31").Gravado = (.Item("31").Total - .Item("31").Exento)

                Else

                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = (.Item("31").Total - .Item("31").Exento)

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept "31A" is fully taxed and added to PGR1. Total is not reset, so an uncaptured concept
    ''' keeps and re-adds its previous Total.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If

                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Concept "32B" takes Cap1, else Cap2, else 0 when captured. Its whole Total goes to PGR2 with
    ''' nothing exempt, and when uncaptured the prior Total is kept.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If

                End If

                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept "40" from captured values or from the gPARAMS02 rates, capped at one daily
    ''' unit per payroll day. It adds to neither PGR1 nor PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mConcepto As CLS_CONCEPTO, mUMA As Double, mSALARIOMINIMO As Double, mDIAS_NOM As Double, mTOPE_DEL_CONCEPTO As Double
            With mTRABAJADOR

                ' Chooses the daily UMA when the concept's AplicaUma is the text "SI", otherwise
                ' the daily minimum wage. The same choice is the base for the rate and for the
                ' cap.
                mUMA = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                mSALARIOMINIMO = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                mDIAS_NOM = mCONCEPTOS.Item("DNOM").Total
                ' Example: a daily value of 100 and DNOM 15 give a cap of 1500. The cap is applied
                ' only in the uncaptured branch, so a captured amount may exceed it.
                mTOPE_DEL_CONCEPTO = (mUMA * mDIAS_NOM)

            End With

            mConcepto = mCONCEPTOS.Item("40")
            With mConcepto

                Select Case True
                    Case .Capturado
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Case Else
                        ' Workers whose CategoriaFactor is "C" use the Cp/Cc parameters and the
                        ' rest use Sp/Sc. A positive rate wins over a flat amount, and if neither
                        ' is positive, Total keeps its prior value.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                ' The rate is applied to the daily value for each worked day.
                                ' Example: 100 × 0.1 × (DVIG 15 − DAUS 2) = 130.
                                .Total = mUMA * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = mUMA * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                ' Spreads a fixed amount over 15 days by attendance. Example: Sc
                                ' 300 gives 20 per day, so with 13 days Total is 260.
                                .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If
                        If .Total >= mTOPE_DEL_CONCEPTO Then .Total = mTOPE_DEL_CONCEPTO
                End Select
                ' Fully taxed: Exento is zero and Gravado equals Total.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Computes concept "40B" from Cap1 when captured, or from fixed amounts by company, branch and
    ''' position-code prefix. It then adds the result to PGR1 with nothing exempt.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                ' The inner With makes the leading-dot members refer to the worker, which is why
                ' the concepts are written through mCONCEPTOS by name.
                With mTRABAJADOR
                    If mCONCEPTOS.Item("40B").Capturado Then
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                    Else

                        Dim mDif As Double
                        ' The difference between DAUS and DIAST is clamped at zero, and a positive
                        ' value cancels the amount for company "001" below.
                        mDif = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                        mDif = IIf(mDif < 0, 0, mDif)

                        ' The position-code prefixes are checked in turn, and the last match sets
                        ' the amount. When no rule matches, Total keeps its prior value and that
                        ' is what reaches PGR1.
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 300
                        End If
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "187" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 2) = "32" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If

                        If .ClaveCompania.Trim = "001" And (Mid(.ClavePuesto.Trim, 1, 3) = "188" Or Mid(.ClavePuesto.Trim, 1, 2) = "32" Or Mid(.ClavePuesto.Trim, 1, 3) = "187") Then

                            ' Example: position "18801" at company "001" gives 300. With DAUS 3
                            ' and DIAST 1 the difference is 2, so Total becomes 0. With DAUS 1 and
                            ' DIAST 1 the 300 stands.
                            If Not mDif <= 0 Then
                                mCONCEPTOS.Item("40B").Total = 0
                            End If

                        End If

                        ' This rule runs after the company "001" rules and is not affected by the
                        ' DAUS/DIAST difference.
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "012" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 100
                        End If

                    End If

                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40B").Total
                    mCONCEPTOS.Item("40B").Exento = 0
                    mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same calculation as p_40_PremioPuntualidad for concept "41", using the PremioAsistencia
    ''' parameters, with a cap and no addition to PGR1 or PGR2.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mConcepto As CLS_CONCEPTO
            Dim mtra = mTRABAJADOR

            Dim mUMA As Double, mSALARIOMINIMO As Double, mDIAS_NOM As Double, mTOPE_DEL_CONCEPTO As Double
            With mTRABAJADOR

                mUMA = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                mSALARIOMINIMO = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                mDIAS_NOM = mCONCEPTOS.Item("DNOM").Total
                mTOPE_DEL_CONCEPTO = (mUMA * mDIAS_NOM)

            End With

            mConcepto = mCONCEPTOS.Item("41")
            With mConcepto

                Select Case True
                    Case .Capturado
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Case Else
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = mUMA * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        Else
                            ' For workers outside category "C", the flat-over-15-days parameter Sc
                            ' is checked before the rate Sp, which is the reverse of
                            ' p_40_PremioPuntualidad. When both are positive, Sc decides.
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = mUMA * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If
                        ' Example: DNOM 15 at 100 per day caps Total at 1500. A computed 1800 is
                        ' cut to 1500, while a captured value is not capped.
                        If .Total >= mTOPE_DEL_CONCEPTO Then .Total = mTOPE_DEL_CONCEPTO
                End Select
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function

End Class
