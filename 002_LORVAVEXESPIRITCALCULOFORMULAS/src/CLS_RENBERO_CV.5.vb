' Computes payroll earning concepts for one worker and one period. Each method reads the captured
' inputs of one concept (Capturado, Cap1 to Cap3) from the shared CLS_COLLECTION_CONCEPTOS, keyed
' by concept code, and writes Total, Exento and Gravado back into the same collection. Many
' methods also add their total to an accumulator concept, PGR1 or PGR2, with +=, so calling a
' method twice in one calculation counts its amount twice. Concepts 30 and 31 split exempt from
' taxable using the daily UMA or minimum wage in gPARAMS02 and record the exempt part in EX30 or
' EX31. Each method catches its own errors and shows them in a message box, so a failure can leave
' a concept partly written while the caller carries on; every method returns Nothing.
Imports LORVAVEX.ESPIRIT.FORMULAS

Partial Public Class CLS_RENBERO_CV
    Implements I_FORMULARIO
    ''' <summary>
    ''' Fully taxable captured amount: Cap1 becomes the total, it is added to PGR1, and Gravado
    ''' equals Total because Exento is forced to zero.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Total is not zeroed first, so when the concept is not captured, any value it
                ' already held is passed on into PGR1 unchanged.
                If .Item("27B").Capturado Then .Item("27B").Total = .Item("27B").Cap1
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Total is reset to zero first, so an uncaptured concept contributes nothing to PGR1; a
    ''' captured one takes Cap1 and is fully taxable.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mPERIODO
                With mCONCEPTOS
                    .Item("27D").Total = 0

                    If .Item("27D").Capturado Then .Item("27D").Total = .Item("27D").Cap1

                    ' The accumulation reads PGR1 and adds to it, so the order among the concept
                    ' methods does not matter, but each may run only once per calculation.
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("27D").Total

                    .Item("27D").Exento = 0
                    .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same reset, capture, accumulate and fully taxable pattern as 27D, applied to concept 27E.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mPERIODO
                With mCONCEPTOS
                    .Item("27E").Total = 0

                    If .Item("27E").Capturado Then .Item("27E").Total = .Item("27E").Cap1

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("27E").Total
                    .Item("27E").Exento = 0
                    .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Same reset, capture, accumulate and fully taxable pattern, applied to concept 28.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mPERIODO
                With mCONCEPTOS
                    .Item("28").Total = 0

                    If .Item("28").Capturado Then .Item("28").Total = .Item("28").Cap1

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("28").Total
                    .Item("28").Exento = 0
                    .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Same pattern for concept 29; p_29_OTRAS_PERCEPCIONES_ also writes concept 29 and adds it to
    ''' PGR1.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mPERIODO
                With mCONCEPTOS
                    .Item("29").Total = 0

                    If .Item("29").Capturado Then .Item("29").Total = .Item("29").Cap1

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("29").Total
                    .Item("29").Exento = 0
                    .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Same reset, capture, accumulate and fully taxable pattern, applied to concept 29B.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mPERIODO
                With mCONCEPTOS
                    .Item("29B").Total = 0

                    If .Item("29B").Capturado Then .Item("29B").Total = .Item("29B").Cap1

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("29B").Total
                    .Item("29B").Exento = 0
                    .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Ignores Capturado and takes the first nonzero of Cap1, Cap2 and Cap3: with Cap1 = 0, Cap2 =
    ''' 500 and Cap3 = 200 the total is 500. When all three are zero, Total keeps its previous
    ''' value. Because p_29_BONO_ uses the same concept and also adds to PGR1, a calculation that
    ''' runs both adds concept 29 to PGR1 twice.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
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
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Cap1 means days and is multiplied by SueldoDiario, while Cap2 is a direct amount used only
    ''' when Cap1 is zero. An uncaptured concept still uses Cap1 times SueldoDiario.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            If mCONCEPTOS("30").Capturado Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' The exemption cap is 30 days of either daily UMA or the minimum wage, chosen by the
            ' concept's Exento_UMA flag.
            Dim mSumary As Double = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' Whatever is already accumulated as exempt this year under EX30 is taken off the cap.
            ' The comparison is done on string forms, so values whose text matches exactly leave a
            ' remaining cap of zero.
            If CStr(mSumary) = CStr(mANUALES("EX30").AcumuladoAnual) Then mSumary = 0 Else mSumary = mSumary - mANUALES("EX30").AcumuladoAnual

            ' Once the year's exemption is used up, the difference turns negative and is clamped
            ' to zero, so the whole payment becomes taxable.
            mSumary = IIf(mSumary <= 0, 0, mSumary)

            ' Example: with a cap of 3000, 1000 already exempt and a Total of 5000, the remaining
            ' cap is 2000. EX30 and Exento become 2000, and Gravado and the addition to PGR2 are
            ' both 3000.
            If mCONCEPTOS("30").Total > mSumary Then
                mCONCEPTOS("EX30").Total = mSumary
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mSumary
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                ' The whole amount fits under the remaining cap, so it is all exempt and PGR2
                ' gains zero.
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Writes Exento, Gravado and EX30 but, unlike p_30_AGUINALDO_, adds nothing to PGR2. Here Cap1
    ''' is a direct amount when captured; otherwise the total is accrued from a per-year factor.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Here the 30-day exempt cap is reduced by the amount already exempted
                        ' earlier in the year, and never goes below zero.
                        Dim mUMA As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mAguinaldo As Double = mUMA * 30 - mANUALES("EX30").AcumuladoAnual
                        If mAguinaldo < 0 Then mAguinaldo = 0
                        ' Number of days in the month in which the period starts; it is only used
                        ' to check whether that month has 31 days.
                        Dim mDiasDef As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        If .Item("30").Capturado Then
                            .Item("30").Total = .Item("30").Cap1
                            ' When the remaining cap equals the total, the Else branch runs and
                            ' gives the same split: everything exempt and Gravado zero.
                            If mAguinaldo > .Item("30").Total Then
                                .Item("30").Exento = .Item("30").Total
                                .Item("30").Gravado = 0
                            Else
                                .Item("30").Exento = mAguinaldo
                                .Item("30").Gravado = .Item("30").Total - mAguinaldo
                            End If

                            ' EX30 mirrors the exempt part so that annual accumulations can later
                            ' reduce the cap.
                            .Item("EX30").Total = .Item("30").Exento
                        Else
                            Dim mAdeudo As Integer = 0


                            ' Adds one extra day only when all five conditions hold: a 31-day
                            ' month, a period category starting with "Q", a month-end period, a
                            ' worker type starting with "C", and PagoConfianza set.
                            If mDiasDef = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then mAdeudo = 1

                            ' DateDiff by year counts calendar-year boundaries crossed, so one is
                            ' taken off when the anniversary has not been reached by the period end.
                            ' An entry in December and a period ending the next January give 1.
                            Dim mAniosTrab As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            If mAniosTrab > 1 AndAlso DateAdd(DateInterval.Year, mAniosTrab - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then mAniosTrab -= 1

                            Dim MyRow() As DataRow
                            Dim myValue As Integer
                            Dim mContrato As Double

                            ' Looks up the integration factor row for the trimmed worker type and
                            ' the computed years of service. Single quotes are doubled so that the
                            ' type is a valid literal in the DataTable filter expression.
                            MyRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAniosTrab & "'")

                            ' Only the first matching row is read. With no match, mContrato keeps
                            ' its default of zero, so the concept total computes to zero.
                            If MyRow.Length > 0 Then
                                myValue = MyRow(0)("dias_aguinaldo")
                                ' VB "/" is floating-point division, so 15 days gives a daily
                                ' accrual factor of about 0.0411 rather than zero.
                                mContrato = myValue / 365
                            End If
                            ' In this branch Cap1 is overwritten with the factor, so it no longer
                            ' holds a captured value afterwards.
                            .Item("30").Cap1 = mContrato
                            ' Example: factor 15/365, DNOM 15, DPEND 0 and mAdeudo 1 give 16 days;
                            ' 16 × 15/365 × a SueldoDiario of 400 ≈ 263.01.
                            .Item("30").Total = mContrato * (mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total + mAdeudo) * mTRABAJADOR.SueldoDiario

                            If mAguinaldo > .Item("30").Total Then
                                .Item("30").Exento = .Item("30").Total
                                .Item("30").Gravado = 0
                            Else
                                .Item("30").Exento = mAguinaldo
                                .Item("30").Gravado = .Item("30").Total - mAguinaldo
                            End If
                            .Item("EX30").Total = .Item("30").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' When the concept is captured, the first nonzero of Cap1, Cap2 and Cap3 is used, or zero if
    ''' all are zero. When it is not captured, Total keeps its prior value.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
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

                        ' The cap is 15 days of UMA or minimum wage. Unlike concept 30, it is not
                        ' reduced by any annual exempt accumulation.
                        Dim mSumary As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                        ' Example: with a cap of 1500 and a Total of 2000, EX31 and Exento become
                        ' 1500, and Gravado and the addition to PGR2 are both 500.
                        If .Item("31").Total > mSumary Then
                            .Item("EX31").Total = mSumary
                            .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = mSumary
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Same capture, PGR1 accumulation and fully taxable pattern as 27B; without capture, the prior
    ''' Total is kept.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then .Item("31A").Total = .Item("31A").Cap1
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Captured Cap1 is preferred, then Cap2, otherwise zero. The whole amount is fully taxable and
    ''' is added to PGR2 rather than PGR1.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If mCONCEPTOS("32B").Capturado Then
                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If
                End If
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS("32B").Exento = 0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Writes the total and a fully taxable split but adds nothing to PGR1 or PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mTRABAJADOR
                Dim mUMA As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mSM As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mDNOM As Double = mCONCEPTOS("DNOM").Total
                ' Ceiling for a computed premium: the chosen daily rate times the DNOM days, for
                ' example 100 × 15 = 1500.
                Dim mMaxDeduccion As Double = mUMA * mDNOM

                With mCONCEPTOS("40")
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
                        ' Workers whose CategoriaFactor is "C" get either a per-day factor of the
                        ' rate over effective days (DVIG minus DAUS) or a fixed Cc amount. If
                        ' neither parameter is positive, Total keeps its prior value.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = mUMA * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = mUMA * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                ' The Sc amount is prorated over 15 days: with Sc = 300, DVIG 15
                                ' and DAUS 2, the result is 300 / 15 × 13 = 260.
                                .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                            End If
                        End If

                        ' Only computed totals are capped; a captured amount is taken as entered
                        ' even if it is above the ceiling.
                        If .Total >= mMaxDeduccion Then .Total = mMaxDeduccion
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' A captured Cap1 is used directly. Otherwise fixed amounts are assigned from the trimmed
    ''' company key, branch key and position prefix, and the result is added to PGR1 as fully
    ''' taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("40B").Capturado Then
                        .Item("40B").Total = .Item("40B").Cap1
                    Else
                        ' Absences are counted as DAUS minus DIAST, never below zero.
                        Dim mFaltas As Double = .Item("DAUS").Total - .Item("DIAST").Total
                        mFaltas = IIf(mFaltas < 0, 0, mFaltas)

                        ' The later rules overwrite the earlier ones, so their order decides which
                        ' amount applies when several match. If none matches, Total keeps its
                        ' prior value.
                        If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then .Item("40B").Total = 300
                        If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187" Then .Item("40B").Total = 200
                        If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Then .Item("40B").Total = 200
                        ' Any absence cancels the amounts set by the three rules above. This check
                        ' comes before the next rule, so an amount set by that rule is not
                        ' cancelled.
                        If mTRABAJADOR.ClaveCompania.Trim = "001" And (Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187") Then
                            If mFaltas > 0 Then .Item("40B").Total = 0
                        End If
                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then .Item("40B").Total = 100

                    End If

                    .Item("PGR1").Total += .Item("40B").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Mirrors p_40_PremioPuntualidad for concept 41 and the attendance parameters, including the
    ''' DNOM-based ceiling and the fully taxable split, with no PGR accumulation.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mTRABAJADOR
                Dim mUMA As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mSM As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mDNOM As Double = mCONCEPTOS("DNOM").Total
                Dim mMaxDeduccion As Double = mUMA * mDNOM

                With mCONCEPTOS("41")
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
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = mUMA * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        Else
                            ' Unlike concept 40, non-"C" workers check Sc before Sp. With Sp alone
                            ' at 0.1, a daily rate of 100 and 13 effective days, the premium is
                            ' 130.
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = mUMA * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                            End If
                        End If

                        If .Total >= mMaxDeduccion Then .Total = mMaxDeduccion
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
        Return Nothing
    End Function
End Class
