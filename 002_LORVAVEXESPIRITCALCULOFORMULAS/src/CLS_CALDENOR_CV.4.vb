' Computes one payroll earning concept per method for a worker and period, all working on the
' shared concept collection. Each method takes a captured amount (the Capturado flag and Cap1 to
' Cap3) or derives one from salary, day counts and gPARAMS02 parameters. It sets Total and splits
' it into Exento and Gravado. Several methods also add their taxable part to the shared
' accumulators PGR1 or PGR2 with +=, so calling one twice in the same calculation counts its
' amount twice. Exceptions are shown in a message box and swallowed, and any updates made before
' the failure stay in place.
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MOD_BASE_NCR
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.DESPENSA

Partial Public Class CLS_CALDENOR_CV
    Implements I_FORMULARIO



#Region " p_27B_AYUDA_GASOLINA_ "

    ''' <summary>
    ''' Total is not reset first, so an uncaptured 27B keeps whatever Total it already holds, and
    ''' that amount is still added to PGR1. For example, a captured Cap1 of 500 gives Total 500,
    ''' PGR1 grows by 500, and Gravado is 500.
    ''' </summary>
    Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If

                ' Exento is forced to 0 just below, so the whole Total is taxable and goes
                ' straight into the PGR1 accumulator.
                .Item("PGR1").Total += .Item("27B").Total

                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento

            End With

        Catch ex As Exception
            ' Because the error is swallowed here, the caller carries on, and PGR1 may already
            ' hold this concept's amount.
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region " p_27D_AYUDA_TRANSPORTE_ "

    Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS : With mPERIODO
                    ' Zeroing Total first means an uncaptured 27D adds nothing to PGR1 instead of
                    ' carrying over an earlier value.
                    mCONCEPTOS.Item("27D").Total = 0

                    If mCONCEPTOS.Item("27D").Capturado Then
                        mCONCEPTOS.Item("27D").Total = mCONCEPTOS.Item("27D").Cap1
                    End If

                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("27D").Total

                    mCONCEPTOS.Item("27D").Exento = 0
                    mCONCEPTOS.Item("27D").Gravado = mCONCEPTOS.Item("27D").Total - mCONCEPTOS.Item("27D").Exento
                End With : End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " p_27E_UTILES_ESCOLARES_ "

    Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS : With mPERIODO


                    ' Follows the same reset, capture, accumulate and fully-taxable sequence as
                    ' 27D.
                    mCONCEPTOS.Item("27E").Total = 0
                    If mCONCEPTOS.Item("27E").Capturado Then
                        mCONCEPTOS.Item("27E").Total = mCONCEPTOS.Item("27E").Cap1
                    End If

                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("27E").Total

                    mCONCEPTOS.Item("27E").Exento = 0
                    mCONCEPTOS.Item("27E").Gravado = mCONCEPTOS.Item("27E").Total - mCONCEPTOS.Item("27E").Exento
                End With : End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " p_28_AYUDA_DEFUNCION_ "

    Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS : With mPERIODO


                    ' Follows the same reset, capture, accumulate and fully-taxable sequence; with
                    ' no capture, 28 contributes 0 to PGR1.
                    mCONCEPTOS.Item("28").Total = 0
                    If mCONCEPTOS.Item("28").Capturado Then
                        mCONCEPTOS.Item("28").Total = mCONCEPTOS.Item("28").Cap1
                    End If

                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("28").Total

                    mCONCEPTOS.Item("28").Exento = 0
                    mCONCEPTOS.Item("28").Gravado = mCONCEPTOS.Item("28").Total - mCONCEPTOS.Item("28").Exento
                End With : End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " p_29_BONO_ "

    Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS : With mPERIODO


                    ' Also adds concept 29 to PGR1. p_29_OTRAS_PERCEPCIONES_ adds the same concept
                    ' again, so running both puts 29's Total into PGR1 twice.
                    mCONCEPTOS.Item("29").Total = 0
                    If mCONCEPTOS.Item("29").Capturado Then
                        mCONCEPTOS.Item("29").Total = mCONCEPTOS.Item("29").Cap1
                    End If

                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("29").Total

                    mCONCEPTOS.Item("29").Exento = 0
                    mCONCEPTOS.Item("29").Gravado = mCONCEPTOS.Item("29").Total - mCONCEPTOS.Item("29").Exento
                End With : End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region " p_29B_BONO_PRODUCTIVIDAD_ "

    Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS : With mPERIODO


                    ' Follows the same reset, capture, accumulate and fully-taxable sequence as
                    ' the other PGR1 concepts.
                    mCONCEPTOS.Item("29B").Total = 0
                    If mCONCEPTOS.Item("29B").Capturado Then
                        mCONCEPTOS.Item("29B").Total = mCONCEPTOS.Item("29B").Cap1
                    End If

                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("29B").Total

                    mCONCEPTOS.Item("29B").Exento = 0

                    mCONCEPTOS.Item("29B").Gravado = mCONCEPTOS.Item("29B").Total - mCONCEPTOS.Item("29B").Exento


                End With : End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region " P_29_OTRAS_PERCEPCIONES_ "

    ''' <summary>
    ''' Ignores the Capturado flag and takes the first nonzero of Cap1, Cap2 and Cap3. For example,
    ''' Cap1 0 and Cap2 250 gives 250. If all three are 0, Total is left unchanged rather than
    ''' zeroed.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            With mCONCEPTOS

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
#End Region

#Region " P_30_AGUINALDO_ "

    ''' <summary>
    ''' When captured, a nonzero Cap1 is a number of days multiplied by SueldoDiario, Cap2 is an
    ''' amount, and neither gives 0. When not captured, Cap1 is always treated as days. The
    ''' exemption is what is left of 30 daily units after the exemption already used this year (EX30
    ''' in mANUALES).
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' Exento_UMA selects the UMA daily value or the minimum wage as the unit; the annual
            ' cap is 30 of those units.
            Dim PARTE_EXENTA As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            ' Comparing the two values as text treats amounts that print the same as equal, so the
            ' remaining exemption becomes exactly 0 instead of a tiny floating-point residue.
            ' Otherwise, for example, a cap of 3000 less 1200 already used leaves 1800.
            If CStr(PARTE_EXENTA) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                PARTE_EXENTA = 0
            Else
                PARTE_EXENTA -= mANUALES.Item("EX30").AcumuladoAnual
            End If

            ' If the year's accumulated exemption already exceeds the cap, the difference is
            ' negative and is clamped to 0, so the whole payment becomes taxable.
            PARTE_EXENTA = IIf(PARTE_EXENTA <= 0, 0, PARTE_EXENTA)

            ' Example: remaining exemption 1800 and Total 5000 give EX30 1800, PGR2 plus 3200,
            ' Exento 1800 and Gravado 3200.
            If mCONCEPTOS.Item("30").Total > PARTE_EXENTA Then

                mCONCEPTOS.Item("EX30").Total = PARTE_EXENTA
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)

                mCONCEPTOS.Item("30").Exento = PARTE_EXENTA
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' The whole payment fits in the remaining exemption, so EX30 equals Total and PGR2
                ' grows by 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)

                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region " P_30_AGUINALDONOM_ TSS_ "

    ''' <summary>
    ''' Unlike p_30_AGUINALDO_, captured Cap1 is an amount and not days. The 30-unit limit is
    ''' applied in full without subtracting the annual accumulation, and PGR2 is not touched; only
    ''' 30, its split and EX30 are written.
    ''' </summary>
    Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS : With mTRABAJADOR : With mPERIODO

                        Dim dias_ag, mesfin As Integer
                        Dim _dias_factor_ag As DataRow()
                        Dim dias_factor_ag As Integer
                        Dim calc_agui As Double

                        Dim VALOR_ACTUAL As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim LIMITE_ACTUAL As Double = VALOR_ACTUAL * 30

                        ' Uses the month of the period's start date, so only a period starting in
                        ' a 31-day month can earn the extra day below.
                        Dim Dias_Mes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        If mCONCEPTOS.Item("30").Capturado Then
                            mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1
                            ' A Total equal to the limit falls to the Else branch and gives the
                            ' same split: Exento equals the limit and Gravado is 0.
                            If LIMITE_ACTUAL > mCONCEPTOS.Item("30").Total Then
                                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                                mCONCEPTOS.Item("30").Gravado = 0
                            Else
                                mCONCEPTOS.Item("30").Exento = LIMITE_ACTUAL
                                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - LIMITE_ACTUAL
                            End If
                            mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento
                        Else
                            mesfin = 0
                            ' The extra day applies only when every condition holds: a 31-day
                            ' month, a category starting with Q, a month-end period, a worker type
                            ' starting with C, and the PagoConfianza parameter set.
                            If Dias_Mes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                                mesfin = 1
                            End If

                            ' Completed years plus one: a hire late in one year with a period
                            ' ending early two calendar years later gives 1 + 1 = 2, and that
                            ' number must match the antiguedad column of the integration table.
                            dias_ag = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1


                            ' Single quotes in the worker type are doubled so the DataTable filter
                            ' expression stays valid. The seniority is compared as a quoted text
                            ' value.
                            _dias_factor_ag = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & dias_ag & "'")

                            ' With no matching row, dias_factor_ag and calc_agui stay 0, so the
                            ' computed aguinaldo is 0 and entirely exempt.
                            If _dias_factor_ag.Length > 0 Then
                                dias_factor_ag = _dias_factor_ag(0)("dias_aguinaldo")
                                ' Uses the first matching row. The / operator yields a fractional
                                ' daily factor, for example 15 days / 365 = 0.0411.
                                calc_agui = dias_factor_ag / 365
                            End If

                            ' Cap1 is overwritten with the derived factor, so after this call it
                            ' holds the factor and no longer any earlier value.
                            mCONCEPTOS.Item("30").Cap1 = calc_agui
                            ' Example: factor 15/365, DNOM 15, DPEND 0, mesfin 1 and SueldoDiario
                            ' 400 give 15 × 16 × 400 / 365 ≈ 263.01.
                            mCONCEPTOS.Item("30").Total = (calc_agui * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + mesfin) * mTRABAJADOR.SueldoDiario)

                            If LIMITE_ACTUAL > mCONCEPTOS.Item("30").Total Then
                                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                                mCONCEPTOS.Item("30").Gravado = 0
                            Else
                                mCONCEPTOS.Item("30").Exento = LIMITE_ACTUAL
                                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - LIMITE_ACTUAL
                            End If
                            mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento
                        End If

                    End With : End With : End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region " p_31_PTU_PAGO_ "

    ''' <summary>
    ''' When captured, Total is the first nonzero of Cap1 to Cap3, or 0. When not captured, Total is
    ''' left as it was. Inside the nested With blocks, .Item refers to mCONCEPTOS, the innermost
    ''' one.
    ''' </summary>
    Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR : With mPERIODO : With mCONCEPTOS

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

                        ' The exemption is 15 daily units (UMA or minimum wage). No annual
                        ' accumulation is subtracted here, unlike the mANUALES-based aguinaldo
                        ' method.
                        Dim EXENTO_PTU_A_PAGO As Double = IIf(.Item("31").Exento_UMA,
                                                                gPARAMS02.UMA_Diario * 15,
                                                                gPARAMS02.SalarioMinimoDf * 15)

                        ' Example: a UMA of 100 gives a 1500 limit; a Total of 2000 sets EX31 to
                        ' 1500, adds 500 to PGR2 and splits 1500 exempt and 500 taxable.
                        If .Item("31").Total > EXENTO_PTU_A_PAGO Then

                            .Item("EX31").Total = EXENTO_PTU_A_PAGO
                            .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)


                            .Item("31").Exento = EXENTO_PTU_A_PAGO
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else

                            ' Payment within the limit is fully exempt, so PGR2 grows by 0.
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)

                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                        End If

                    End With : End With : End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region " p_31A_GRATIFICACION_ESPECIAL_ "

    ''' <summary>
    ''' Like 27B, Total is not zeroed first, so an uncaptured 31A keeps its previous Total and that
    ''' is added to PGR1.
    ''' </summary>
    Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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
#End Region

#Region " p_32B_GRATIF_RETIRO_ "

    ''' <summary>
    ''' When captured, Total is Cap1 if nonzero, else Cap2, else 0. When not captured, Total is left
    ''' as it was.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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

                ' This concept accumulates into PGR2 rather than PGR1, and in full, since it has
                ' no exemption.
                .Item("PGR2").Total += .Item("32B").Total

                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region " p_40_PremioPuntualidad "

    ''' <summary>
    ''' Sets only concept 40 and adds nothing to PGR1 or PGR2. Captured values are taken as they
    ''' are, while computed values are capped at one daily unit per DNOM day.
    ''' </summary>
    Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim OBJ_40 As CLS_CONCEPTO

        Try

            With mTRABAJADOR
                ' The unit is UMA only when AplicaUma is exactly "SI"; any other value uses the
                ' minimum wage. Tope_UMAS below picks the same unit.
                Dim EX As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim Tope_UMAS As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim Dnom As Double = mCONCEPTOS.Item("DNOM").Total
                ' Example: a UMA of 100 and DNOM 15 give a cap of 1500.
                Dim Tope_Uma_Pago As Double = Tope_UMAS * Dnom


                OBJ_40 = mCONCEPTOS.Item("40")

                With OBJ_40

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

                        ' Category C uses the per-day factor Cp, or else the fixed amount Cc.
                        ' Other categories use Sp, or else Sc prorated over 15 days. Days counted
                        ' are DVIG minus DAUS. If no parameter is positive, Total keeps its prior
                        ' value.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = EX * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = EX * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                ' Example: Sc 300, DVIG 15 and DAUS 2 give 300 / 15 × 13 = 260.
                                .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If

                        ' The cap applies only on the computed path. A total exactly at the cap is
                        ' simply set to the cap.
                        If .Total >= Tope_Uma_Pago Then
                            .Total = Tope_Uma_Pago
                        End If
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function
#End Region

#Region " p_40B_PREMIO_PUNTUALIDAD_A_ "

    ''' <summary>
    ''' A captured Cap1 wins. Otherwise, company 001 positions get a fixed premium that is cancelled
    ''' by any unpaid absence. Other workers keep whatever Total they had, since it is never zeroed.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim DIAS_NOPAGADOS As Double

        Try
            With mCONCEPTOS : With mTRABAJADOR


                    If mCONCEPTOS.Item("40B").Capturado Then
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                    Else


                        ' Absence days already covered by DIAST are not treated as unpaid. The
                        ' result is clamped at 0, so more DIAST than DAUS cannot go negative.
                        DIAS_NOPAGADOS = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                        DIAS_NOPAGADOS = IIf(DIAS_NOPAGADOS < 0, 0, DIAS_NOPAGADOS)

                        ' These checks run in sequence, so a later match overrides an earlier one.
                        ' Prefix 188 or 187 or position 0122187 gives 300; prefix 32 or position
                        ' 018332 gives 400.
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 300
                        End If
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "187" Then
                            mCONCEPTOS.Item("40B").Total = 300
                        End If
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 2) = "32" Then
                            mCONCEPTOS.Item("40B").Total = 400
                        End If
                        If .ClaveCompania.Trim = "001" And .ClavePuesto.Trim = "018332" Then
                            mCONCEPTOS.Item("40B").Total = 400
                        End If
                        If .ClaveCompania.Trim = "001" And .ClavePuesto.Trim = "0122187" Then
                            mCONCEPTOS.Item("40B").Total = 300
                        End If


                        ' Repeats the same set of positions, so any worker who received a fixed
                        ' amount above loses all of it with even one unpaid day. For example, DAUS
                        ' 3 and DIAST 1 leave 2 unpaid days, so Total becomes 0.
                        If .ClaveCompania.Trim = "001" And
                            (Mid(.ClavePuesto.Trim, 1, 3) = "188" Or Mid(.ClavePuesto.Trim, 1, 2) = "32" _
                            Or Mid(.ClavePuesto.Trim, 1, 3) = "187" Or .ClavePuesto.Trim = "018332" _
                            Or .ClavePuesto.Trim = "0122187") Then

                            If DIAS_NOPAGADOS > 0 Then
                                mCONCEPTOS.Item("40B").Total = 0
                            End If

                        End If

                    End If

                    ' The premium is entirely taxable. It is not added to PGR1 or PGR2 here.
                    mCONCEPTOS.Item("40B").Exento = 0
                    mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento

                End With : End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try

    End Function
#End Region

End Class
