' Computes payroll earning concepts for one worker and period by changing entries of a concept
' collection keyed by code, such as "27B", "30" or "40". Each method reads the entry's captured
' inputs (Capturado, Cap1 to Cap3) or derives an amount, sets Total, splits it into Exento and
' Gravado, and most add the taxable part to the running totals PGR1 or PGR2. The methods share the
' mutated mCONCEPTOS collection and the global gPARAMS02 values for daily UMA and minimum wage.
' Several read day counts (DNOM, DPEND, DVIG, DAUS, DIAST) that must already be filled, and
' aguinaldo reads EX30 from the annual collection. Errors are caught and shown in a message box,
' and no method returns a value, so callers see results only through the collection.
Imports System.Data.SqlClient
Imports System.Data
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports MINETRA.NOMINA.LOGIC

Partial Public Class CLS_CRYSTAL_SFO_028
    Implements I_FORMULARIO
#Region "CONCEPTOS"
    ''' <summary>
    ''' When captured, Total takes Cap1; otherwise Total keeps whatever value it held before the
    ''' call, because it is not reset here. The whole amount is taxable. Example: captured Cap1 =
    ''' 500 gives Total 500, Gravado 500 and PGR1 + 500.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado = True Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                ' PGR1 is accumulated with +=, so each call adds this concept's Total again;
                ' running the method twice on the same collection counts it twice.
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            ' Any exception, such as a concept code missing from the collection, is shown and
            ' swallowed, so fields assigned before the failure keep their new values.
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike 27B, Total is reset to 0 first, so an uncaptured concept ends at 0 and adds nothing
    ''' to PGR1. A captured Cap1 is taken as the amount and is fully taxable.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    mCONCEPTOS.Item("27D").Total = 0.0#
                    If mCONCEPTOS.Item("27D").Capturado = True Then
                        mCONCEPTOS.Item("27D").Total = mCONCEPTOS.Item("27D").Cap1
                    End If

                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("27D").Total
                    mCONCEPTOS.Item("27D").Exento = 0
                    mCONCEPTOS.Item("27D").Gravado = mCONCEPTOS.Item("27D").Total - mCONCEPTOS.Item("27D").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same reset, capture and accumulate sequence as 27D, applied to concept 27E: uncaptured gives
    ''' 0, captured gives Cap1, all of it taxable and added to PGR1.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO

                    mCONCEPTOS.Item("27E").Total = 0.0#
                    If mCONCEPTOS.Item("27E").Capturado = True Then
                        mCONCEPTOS.Item("27E").Total = mCONCEPTOS.Item("27E").Cap1
                    End If

                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("27E").Total
                    mCONCEPTOS.Item("27E").Exento = 0.0#
                    mCONCEPTOS.Item("27E").Gravado = mCONCEPTOS.Item("27E").Total - mCONCEPTOS.Item("27E").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same sequence for concept 28: Total is cleared, replaced by Cap1 only when captured, added
    ''' to PGR1, and left entirely taxable.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO

                    mCONCEPTOS.Item("28").Total = 0.0#
                    If mCONCEPTOS.Item("28").Capturado = True Then
                        mCONCEPTOS.Item("28").Total = mCONCEPTOS.Item("28").Cap1
                    End If

                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("28").Total
                    mCONCEPTOS.Item("28").Exento = 0.0#
                    mCONCEPTOS.Item("28").Gravado = mCONCEPTOS.Item("28").Total - mCONCEPTOS.Item("28").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 29 is reset and set from Cap1 when captured. p_29_OTRAS_PERCEPCIONES_ also writes
    ''' concept 29 and adds it to PGR1, so if both run on one collection, 29's Total reaches PGR1
    ''' twice.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    mCONCEPTOS.Item("29").Total = 0
                    If mCONCEPTOS.Item("29").Capturado = True Then
                        mCONCEPTOS.Item("29").Total = mCONCEPTOS.Item("29").Cap1
                    End If
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("29").Total
                    mCONCEPTOS.Item("29").Exento = 0
                    mCONCEPTOS.Item("29").Gravado = mCONCEPTOS.Item("29").Total - mCONCEPTOS.Item("29").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    mCONCEPTOS.Item("29B").Total = 0
                    If mCONCEPTOS.Item("29B").Capturado = True Then
                        mCONCEPTOS.Item("29B").Total = mCONCEPTOS.Item("29B").Cap1
                    End If
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("29B").Total
                    mCONCEPTOS.Item("29B").Exento = 0
                    mCONCEPTOS.Item("29B").Gravado = mCONCEPTOS.Item("29B").Total - mCONCEPTOS.Item("29B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Ignores Capturado and takes the first nonzero of Cap1, Cap2 and Cap3. Example: Cap1 = 0,
    ''' Cap2 = 250, Cap3 = 100 gives 250. If all three are 0, Total is not reset and keeps its prior
    ''' value.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    'IMSS NO CALCULADO
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Here Cap1 counts days and is multiplied by the daily salary, while Cap2 is a direct
        ' amount. Example: Cap1 = 15 and SueldoDiario = 400 give 6000. When not captured, Cap1 is
        ' still used as days, with no Cap2 fallback.
        Try
            If mCONCEPTOS.Item("30").Capturado = True Then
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
            ' The yearly exempt ceiling is 30 days of either the daily UMA or the daily minimum
            ' wage, chosen by the concept's Exento_UMA flag.
            Dim LimiteExento As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            ' The text forms are compared, so when the exemption already accumulated in EX30
            ' prints the same as the ceiling, nothing remains exempt; otherwise the accumulated
            ' amount is subtracted. Example: ceiling 3000 and accumulated 1200 leave 1800.
            If CStr(LimiteExento) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then ' el aguinaldo es el mes que mas tarde se paga
                LimiteExento = 0
            Else
                LimiteExento -= mANUALES.Item("EX30").AcumuladoAnual
            End If
            ' A negative remainder, as with ceiling 3000 and accumulated 3500 (giving -500), is
            ' clamped to 0 so Exento never goes below zero.
            LimiteExento = IIf(LimiteExento <= 0, 0, LimiteExento)


            ' Above the remaining limit, only the limit is exempt and the excess is taxable and
            ' added to PGR2. Example: Total 6000 and limit 1800 give EX30 1800, Gravado 4200, PGR2
            ' + 4200.
            If mCONCEPTOS.Item("30").Total > LimiteExento Then
                mCONCEPTOS.Item("EX30").Total = LimiteExento
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = LimiteExento
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' At or below the limit, the whole amount is exempt, so Gravado is 0 and PGR2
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


    'Funcion calculo aguinaldo nomina 19-10-22
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Unlike p_30_AGUINALDO_, the exempt limit is the full 30 days on every call and is not
        ' reduced by annual accumulation, the captured Cap1 is an amount rather than days, and
        ' nothing is added to PGR2. Inside the nested With blocks, unqualified members such as
        ' .FechaInicial, .Categoria and .IsMesFin resolve against mPERIODO, the innermost block.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim LimiteExentoDiario As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim LimiteExento As Double = LimiteExentoDiario * 30

                        ' Day count of the month in which the period starts, used only to detect
                        ' 31-day months for the extra day below.
                        Dim DiasMes As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

                        ' A captured Cap1 is the amount itself. When Total equals the limit, the
                        ' Else branch runs and gives Exento = limit and Gravado 0, the same result
                        ' as the first branch.
                        If mCONCEPTOS.Item("30").Capturado = True Then
                            mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1
                            If LimiteExento > mCONCEPTOS.Item("30").Total Then
                                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                                mCONCEPTOS.Item("30").Gravado = 0
                            Else
                                mCONCEPTOS.Item("30").Exento = LimiteExento
                                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - LimiteExento
                            End If
                            ' EX30 mirrors the exempt part so other concepts can read it. It is
                            ' replaced, not accumulated.
                            mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento
                        Else

                            Dim dia30Nom As Integer = 0
                            ' One extra day is added only when all five conditions hold: a 31-day
                            ' month, a period Categoria starting with "Q", IsMesFin set, a worker
                            ' type starting with "C", and the PagoConfianza parameter on.
                            If DiasMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                                dia30Nom = 1
                            End If

                            ' Completed years at the period end, plus 1. A start in December and a
                            ' period ending the next January gives 0 + 1 = 1.
                            Dim AntigueAguinaldo As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            Dim DiasAguinaldo30 As Integer
                            Dim FactorAguinaldo As Double
                            ' Looks up the aguinaldo days for the worker type and seniority, and
                            ' only the first matching row is used. With no match, DiasAguinaldo30
                            ' and FactorAguinaldo stay 0, so Total becomes 0 and everything below
                            ' is exempt. Example: dias_aguinaldo = 15 gives a factor of 15 / 365,
                            ' about 0.0411.
                            Dim filas30 As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AntigueAguinaldo & "'")
                            If filas30.Length > 0 Then
                                DiasAguinaldo30 = CInt(filas30(0)("dias_aguinaldo"))
                                FactorAguinaldo = DiasAguinaldo30 / 365
                            End If

                            ' Cap1 is overwritten with the computed factor, so after an uncaptured
                            ' run it holds a ratio, not an entered value.
                            mCONCEPTOS.Item("30").Cap1 = FactorAguinaldo
                            ' The factor is applied to paid days plus pending days plus the extra
                            ' day, times the daily salary. Example: factor 15/365, DNOM 15, DPEND
                            ' 0, extra day 1 and SueldoDiario 365 give 15/365 × 16 × 365 = 240.
                            mCONCEPTOS.Item("30").Total = FactorAguinaldo * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + dia30Nom) * mTRABAJADOR.SueldoDiario

                            ' Example: a daily limit of 100 gives a ceiling of 3000. A Total of
                            ' 240 is below it, so all 240 is exempt and Gravado is 0.
                            If LimiteExento > mCONCEPTOS.Item("30").Total Then
                                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                                mCONCEPTOS.Item("30").Gravado = 0
                            Else
                                mCONCEPTOS.Item("30").Exento = LimiteExento
                                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - LimiteExento
                            End If

                            mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento

                        End If


                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function

    'IMSS NO CALCULADO
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' When captured, the first nonzero of Cap1 to Cap3 is taken, or 0 if all are zero. When
        ' not captured, Total is not reset and keeps its prior value.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("31").Capturado = True Then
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

                        'salario minimo exento SAT 2023 propuesta
                        Dim LimiteExento As Double = IIf(.Item("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                        ' The ceiling is 15 days of daily UMA or minimum wage and is not reduced
                        ' by annual accumulation. Example: ceiling 1500 and Total 4000 give EX31
                        ' 1500, Gravado 2500, PGR2 + 2500. At or below the ceiling, all of it is
                        ' exempt.
                        If .Item("31").Total > LimiteExento Then
                            .Item("EX31").Total = LimiteExento
                            .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = LimiteExento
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
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the 27B pattern: no reset, Cap1 only when captured, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado = True Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0.0#
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured input takes Cap1, then Cap2, else 0. Uncaptured keeps the prior Total. Unlike the
    ''' other fully taxable concepts here, the amount goes to PGR2 rather than PGR1.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado = True Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0.0#
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    '30MIN
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Neither PGR1 nor PGR2 is updated here. The base rate is chosen by the text flag
        ' AplicaUma = "SI" rather than Exento_UMA, and LimiteExento and LimiteExentoDiario hold
        ' the same value.
        Try
            With mTRABAJADOR
                Dim LimiteExento As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim LimiteExentoDiario As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim salDiario As Double = mCONCEPTOS.Item("DNOM").Total

                ' Cap on the calculated premium: the daily rate times the paid days in DNOM.
                ' Example: rate 100 and DNOM 15 give 1500.
                Dim exentoPuntualidad As Double = LimiteExento * salDiario

                With mCONCEPTOS.Item("40")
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
                        ' For CategoriaFactor "C", a positive Cp rate pays rate × Cp × (DVIG −
                        ' DAUS) days, and otherwise a positive Cc is a fixed amount. Other
                        ' categories use Sp the same way as Cp, or Sc spread as Sc / 15 per day.
                        ' Example: Sc = 300, DVIG 15, DAUS 2 give 300 / 15 × 13 = 260. If no
                        ' parameter is positive, Total keeps its prior value.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then 'CONFIANZA
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = LimiteExento * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)

                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else 'SINDICATO
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = LimiteExento * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If

                        ' The cap applies only to calculated amounts; captured values pass through
                        ' unchanged even when they exceed it.
                        If .Total >= exentoPuntualidad Then
                            .Total = exentoPuntualidad
                        End If

                    End If

                    ' Although the cap uses the exempt-rate base, none of the premium is recorded
                    ' as exempt, so the whole Total is taxable.
                    .Exento = 0.0#
                    .Gravado = .Total - .Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Captured input takes Cap1 directly. Otherwise the amount depends only on company, branch
        ' and position prefixes, and any other worker keeps the prior Total because nothing is
        ' reset.
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    If mCONCEPTOS.Item("40B").Capturado = True Then
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                    Else
                        '/********* formula_Calculo_de_Nómina_SFO-28_010122******/
                        Dim diasIncapacidades As Double = (mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total)
                        ' Days counted as incapacity are DAUS minus DIAST, clamped at 0. Example:
                        ' DAUS 3 and DIAST 1 give 2.
                        diasIncapacidades = IIf(diasIncapacidades < 0, 0, diasIncapacidades)

                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 300
                        End If
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "187" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 2) = "32" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If
                        ' For company "001" positions 188, 187 and 32, any positive day count
                        ' wipes the amount just set. Example: position 188 with 2 days goes from
                        ' 300 to 0.
                        If .ClaveCompania.Trim = "001" And (Mid(.ClavePuesto.Trim, 1, 3) = "188" Or Mid(.ClavePuesto.Trim, 1, 2) = "32" Or Mid(.ClavePuesto.Trim, 1, 3) = "187") Then
                            If diasIncapacidades > 0 Then mCONCEPTOS.Item("40B").Total = 0 'si tienen faltas el premio será cero.
                        End If
                        ' This rule runs after the absence check, so company "005", branch "012",
                        ' position 188 always gets 100, whatever its absences.
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "012" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 100
                        End If
                        '/******************************************/
                    End If
                    ' The full amount, captured or calculated, goes to PGR1 and is entirely
                    ' taxable.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40B").Total
                    mCONCEPTOS.Item("40B").Exento = 0.0#
                    mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function

    '30MIN+HE
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same structure as p_40_PremioPuntualidad for concept 41, except that for non-"C"
        ' categories the per-period Sc amount is checked before the Sp rate. If both are positive,
        ' Sc / 15 × days wins. As with concept 40, PGR1 and PGR2 are not updated.
        Try
            With mTRABAJADOR
                Dim LimiteExento As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim LimiteExentoDiario As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim salDiario As Double = mCONCEPTOS.Item("DNOM").Total

                ' Example: daily rate 100 and DNOM 15 cap the calculated premium at 1500. Captured
                ' values are not capped.
                Dim exentoPuntualidad As Double = LimiteExento * salDiario

                With mCONCEPTOS.Item("41")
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
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then 'CONFIANZA
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = LimiteExento * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)

                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        Else 'SINDICATO
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = LimiteExento * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If

                        If .Total >= exentoPuntualidad Then
                            .Total = exentoPuntualidad
                        End If

                    End If

                    ' Exento is forced to 0, so even a capped calculated premium is fully taxable.
                    .Exento = 0.0#
                    .Gravado = .Total - .Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

#End Region

End Class
