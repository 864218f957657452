' Payroll concept calculators that each take one worker, one period and the collection of concepts
' keyed by code, and turn the captured inputs (Capturado, Cap1, Cap2, Cap3) into a Total that is
' then split into Exento and Gravado. Most routines also add their taxable part into a shared
' accumulator, PGR1 or PGR2, using +=, so each one must run once per calculation or that
' accumulator counts twice. Several read totals other concepts must already hold: DNOM, DPEND,
' DVIG, DAUS and DIAST. Every routine catches its own exceptions and shows them in a MessageBox
' tagged with its name, and none assigns a return value.
Imports VB = Microsoft.VisualBasic

Partial Public Class CLS_CRYSTAL_COL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Copies the captured Cap1 into Total and treats all of it as taxable, adding it to PGR1.
    ''' </summary>
    Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '-------------------------------------------------------
        'TOTALES POR ACUMULADOR DEL CONCEPTO 27B Ayuda GASOLINA
        '-------------------------------------------------------
        Try
            With mCONCEPTOS
                ' There is no reset before this test, so an uncaptured 27B keeps whatever Total it
                ' already carried.
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                ' Exento is set to zero just below, so the whole Total goes into PGR1 as taxable.
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & Ex.Message)
        End Try
    End Function
    Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '-----------------------------------------------------------
        'TOTALES POR ACUMULADOR DEL CONCEPTO 27D Ayuda Transporte
        '-----------------------------------------------------------
        Try
            With mCONCEPTOS
                ' The reset makes an uncaptured concept contribute zero to PGR1 instead of a stale
                ' amount.
                .Item("27D").Total = 0
                If .Item("27D").Capturado Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If
                .Item("PGR1").Total += .Item("27D").Total
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & Ex.Message)
        End Try
    End Function
    Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '-----------------------------------------------------------
        'TOTALES POR ACUMULADOR DEL CONCEPTO 27E Utiles Escolares
        '-----------------------------------------------------------
        Try
            With mCONCEPTOS
                ' Same pattern as 27D: reset, take Cap1 if captured, add all of it to PGR1, no
                ' exempt part.
                .Item("27E").Total = 0
                If .Item("27E").Capturado Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If
                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & Ex.Message)
        End Try
    End Function
    Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same reset-then-capture pattern as the 27 concepts, with the full amount added
                ' to PGR1.
                .Item("28").Total = 0
                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If
                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & Ex.Message)
        End Try
    End Function
    Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The total is worked out and split as in the other routines, but this routine
                ' does not add it to any PGR accumulator.
                .Item("29").Total = 0
                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_29_BONO_ : " & Ex.Message)
        End Try
    End Function
    Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Bono Por Productividad
        Try
            With mCONCEPTOS
                ' Reset first, so an uncaptured bonus adds nothing to PGR1.
                .Item("29B").Total = 0
                If .Item("29B").Capturado Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If
                .Item("PGR1").Total += .Item("29B").Total
                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & Ex.Message)
        End Try
    End Function
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '---------------------------------------------------------------------------------------------
        'TOTALES POR ACUMULADOR DEL CONCEPTO 29 OTRAS PERCEPCIONES
        '---------------------------------------------------------------------------------------------
        Try
            With mCONCEPTOS
                ' Takes the first non-zero of Cap1, Cap2 and Cap3 without checking Capturado; if
                ' all three are zero, Total keeps its prior value. p_29_BONO_ also writes item 29,
                ' so whichever of the two runs last sets its Total.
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
        Catch Ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & Ex.Message)
        End Try
    End Function

    Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '-----------------------
        'AGUINALDO PARA  LIQUIDAR
        '-----------------------
        Try
            With mCONCEPTOS
                ' When captured, Cap1 is read as days and multiplied by the daily wage, and Cap2
                ' as a ready amount. Cap1 wins when both are non-zero. The uncaptured path still
                ' uses Cap1 times the daily wage.
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                Dim mExentoAguinaldo As Double
                ' The yearly exempt ceiling is 30 times the daily UMA or the daily minimum wage,
                ' as the concept's Exento_UMA flag selects.
                mExentoAguinaldo = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' Subtracts the exempt amount already used this year (the annual accumulator of
                ' EX30). The two values are compared by their string forms, and a match sets the
                ' remainder straight to zero.
                If CStr(mExentoAguinaldo) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    mExentoAguinaldo = 0
                Else
                    mExentoAguinaldo -= mANUALES.Item("EX30").AcumuladoAnual
                End If
                ' Clamped at zero so an accumulator above the ceiling cannot yield a negative
                ' exemption. Example: ceiling 3000, already used 1000, giving 2000 left.
                mExentoAguinaldo = IIf(mExentoAguinaldo <= 0, 0, mExentoAguinaldo)

                ' Continuing the example with Total 5000: EX30 and Exento become 2000, and Gravado
                ' and the PGR2 increment are both 3000. A Total of 1500 would be fully exempt and
                ' add 0 to PGR2.
                If .Item("30").Total > mExentoAguinaldo Then
                    .Item("EX30").Total = mExentoAguinaldo
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = mExentoAguinaldo
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch Ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & Ex.Message)
        End Try
    End Function
    Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '---------------------------------------------------------------------
        'AGUINALDO
        '---------------------------------------------------------------------
        Dim mYear As Integer, mAguinaldoLey As Double
        Dim mBonoQuiciena As Integer
        Dim mFacAgui As Double, mRows() As DataRow
        Dim mAgui As Integer
        Try
            With mCONCEPTOS
                Dim mExentoAguinaldo As Double, mNumDayMonth As Integer
                ' The exemption here is the full 30-day ceiling each time. Unlike p_30_AGUINALDO_,
                ' it does not subtract the annual EX30 accumulator, and it does not touch PGR2.
                mExentoAguinaldo = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                mAguinaldoLey = mExentoAguinaldo * 30

                ' Days in the month where the period starts. Only a 31-day month can trigger the
                ' extra day below.
                mNumDayMonth = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                If .Item("30").Capturado Then
                    ' A captured amount is taken as is, then split against the 30-day ceiling. For
                    ' example, with a ceiling of 3000 and Cap1 of 2500, all 2500 is exempt.
                    .Item("30").Total = .Item("30").Cap1

                    If mAguinaldoLey > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mAguinaldoLey
                        .Item("30").Gravado = .Item("30").Total - mAguinaldoLey
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    mBonoQuiciena = 0
                    ' Adds one extra day for a fortnightly category ("Q" prefix) at month end in a
                    ' 31-day month, for worker types starting with "C", when PagoConfianza is on.
                    ' VB's And evaluates every operand, so all of these properties are read even
                    ' when the first test fails.
                    If mNumDayMonth = 31 And Mid$(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid$(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        mBonoQuiciena = 1
                    End If

                    ' Completed years of service plus one. A hire in December with a period
                    ' ending the next January gives 0 + 1 = 1. A first-year worker gets 1.
                    mYear = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' Looks up the bonus days for this worker type and years-of-service row. If no
                    ' row matches, mFacAgui keeps its default of 0 and the computed bonus is 0.
                    mRows = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mYear & "'")
                    If mRows.Length > 0 Then
                        mAgui = CInt(mRows(0)("dias_aguinaldo"))
                        ' Floating-point division. For example, 15 days gives 15/365 ≈ 0.0411 per
                        ' day worked.
                        mFacAgui = mAgui / 365
                    End If
                    ' The factor is stored back into Cap1, which overwrites the capture field on
                    ' this uncaptured path.
                    .Item("30").Cap1 = mFacAgui
                    ' Factor times days (worked days plus pending days plus the possible extra
                    ' day) times the daily wage. Example: 15/365 × (15 + 0 + 1) × 365 = 240.
                    .Item("30").Total = (mFacAgui) * (.Item("DNOM").Total + .Item("DPEND").Total + mBonoQuiciena) * mTRABAJADOR.SueldoDiario

                    ' Any amount up to the 30-day ceiling is fully exempt, and only the excess
                    ' over it is taxable. EX30 then mirrors the exempt part.
                    If mAguinaldoLey > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mAguinaldoLey
                        .Item("30").Gravado = .Item("30").Total - mAguinaldoLey
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With
        Catch Ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & Ex.Message)
        End Try
    End Function

    Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '---------------------------------------------------------------------
        'TOTALES POR ACUMULADOR DEL CONCEPTO 31 PAGO DE PARTICIPACION PERSONAL UTILIDAD
        '---------------------------------------------------------------------
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Picks the first non-zero of Cap1 to Cap3. When the concept is not
                        ' captured, Total keeps its prior value. Only the innermost With block
                        ' supplies .Item.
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

                        '--------EXENTO 15 UMAs 
                        Dim mExcento As Double
                        ' The exemption is 15 times the daily UMA or the daily minimum wage, as
                        ' Exento_UMA selects.
                        mExcento = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        ' Example with a daily base of 100, so the exemption is 1500. A Total of
                        ' 2000 gives EX31 1500, plus 500 taxable added to PGR2. A Total of 1000 is
                        ' fully exempt and adds 0.
                        If .Item("31").Total > mExcento Then
                            .Item("EX31").Total = mExcento
                            .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = mExcento
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        End If
                    End With
                End With
            End With
        Catch Ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & Ex.Message)
        End Try
    End Function

    Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '---------------------------------------------------------------------
        'TOTALES POR ACUMULADOR DEL CONCEPTO 31A GRATIFICACION ESPECIAL
        '---------------------------------------------------------------------
        Try
            With mCONCEPTOS
                ' No reset, so an uncaptured 31A keeps its previous Total, which is still added in
                ' full to PGR1.
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & Ex.Message)
        End Try
    End Function

    Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' 'GRATIFICACION DE ANTIGUEDAD
        Try
            With mCONCEPTOS
                ' Cap1 takes precedence over Cap2, and a captured concept with both zero becomes
                ' 0. Uncaptured, the earlier Total stands.
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                ' This amount goes to PGR2, not PGR1 as the other fully taxable concepts do here,
                ' and all of it is taxable.
                .Item("PGR2").Total += .Item("32B").Total

                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With

        Catch Ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & Ex.Message)
        End Try


    End Function
    Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mConcepto As CLS_CONCEPTO
            Dim mTrab As CLS_TRABAJADORc
            mTrab = mTRABAJADOR

            Dim mUMA As Double
            Dim mConstante As Double
            Dim mDias As Double
            Dim mRESULTADO As Double

            ' mUMA picks the daily UMA when AplicaUma is exactly "SI" and the daily minimum wage
            ' otherwise. mConstante gets the same value but is not read afterwards.
            mUMA = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mConstante = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mDias = mCONCEPTOS.Item("DNOM").Total
            ' The ceiling for the computed premium is that daily base times the DNOM total, so
            ' DNOM must already be calculated.
            mRESULTADO = mUMA * mDias

            mConcepto = mCONCEPTOS.Item("40")

            ' A captured premium takes the first non-zero Cap value and bypasses the ceiling
            ' entirely.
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
            Else
                'Premio por Puntualidad
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    ' For category "C", Cp acts as a rate on the daily wage times DVIG days, and
                    ' Cc acts as a fixed amount. Only one of them may be non-zero. If both are set
                    ' or both are zero, Total is left unchanged.
                    If gPARAMS02.PremioPuntualidadCp > 0 And gPARAMS02.PremioPuntualidadCc = 0 Then
                        mConcepto.Total = mTrab.SueldoDiario * gPARAMS02.PremioPuntualidadCp * mCONCEPTOS.Item("DVIG").Total
                    End If
                    If gPARAMS02.PremioPuntualidadCp = 0 And gPARAMS02.PremioPuntualidadCc > 0 Then
                        mConcepto.Total = gPARAMS02.PremioPuntualidadCc
                    End If
                End If
                ' Category "S" follows the same rules with the Sp and Sc parameters.
                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If gPARAMS02.PremioPuntualidadSp > 0 And gPARAMS02.PremioPuntualidadSc = 0 Then
                        mConcepto.Total = mTrab.SueldoDiario * gPARAMS02.PremioPuntualidadSp * mCONCEPTOS.Item("DVIG").Total
                    End If
                    If gPARAMS02.PremioPuntualidadSp = 0 And gPARAMS02.PremioPuntualidadSc > 0 Then
                        mConcepto.Total = gPARAMS02.PremioPuntualidadSc
                    End If
                End If
                ' Example: daily wage 200, rate 0.1 and 15 DVIG days give 300. A base of 100 times
                ' 15 DNOM days makes a ceiling of 1500, so 300 stands.
                If mConcepto.Total >= mRESULTADO Then
                    mConcepto.Total = mRESULTADO
                End If

            End If

            ' The premium is entirely taxable and is not added to PGR1 or PGR2 here.
            mConcepto.Exento = 0
            mConcepto.Gravado = mConcepto.Total - mConcepto.Exento
        Catch Ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & Ex.Message)
        End Try
    End Function

    Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim mFaltas As Double
                Dim mTrab As CLS_TRABAJADORc
                mTrab = mTRABAJADOR

                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    ' Absences are DAUS minus DIAST, floored at zero. For example, 2 minus 3 gives
                    ' 0 absences.
                    mFaltas = .Item("DAUS").Total - .Item("DIAST").Total
                    mFaltas = IIf(mFaltas < 0, 0, mFaltas)
                    ' These assignments run in sequence, so a later matching rule overrides an
                    ' earlier one. With none matching, Total keeps its prior value.
                    If mTrab.ClaveCompania.Trim = "001" And Mid$(mTrab.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 300
                    End If
                    If mTrab.ClaveCompania.Trim = "001" And Mid$(mTrab.ClavePuesto.Trim, 1, 3) = "187" Then
                        .Item("40B").Total = 200
                    End If
                    If mTrab.ClaveCompania.Trim = "001" And Mid$(mTrab.ClavePuesto.Trim, 1, 2) = "32" Then
                        .Item("40B").Total = 200
                    End If
                    ' Runs after the amount rules for company "001", so any absence cancels those
                    ' amounts. This covers every position prefix set above.
                    If mTrab.ClaveCompania.Trim = "001" And (Mid$(mTrab.ClavePuesto.Trim, 1, 3) = "188" Or Mid$(mTrab.ClavePuesto.Trim, 1, 2) = "32" Or Mid$(mTrab.ClavePuesto.Trim, 1, 3) = "187") Then
                        If mFaltas > 0 Then
                            .Item("40B").Total = 0
                        End If
                    End If
                    ' This rule has no absence check and runs last, so it pays 100 even when there
                    ' are absences.
                    If mTrab.ClaveCompania.Trim = "005" And mTrab.ClaveSucursal.Trim = "012" And Mid$(mTrab.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 100
                    End If
                End If
                ' The whole premium, whether captured or computed, is added to PGR1 as taxable.
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & Ex.Message)
        End Try
    End Function

End Class
