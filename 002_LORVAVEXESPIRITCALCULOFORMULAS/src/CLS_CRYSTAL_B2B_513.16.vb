' Calculates individual payroll perception concepts for one worker and period, reading and writing
' the shared concept collection by code. Each method sets a concept's Total from captured values
' (Cap1 to Cap3 when Capturado) or from worker data, gPARAMS02 parameters and day-count concepts
' such as DNOM, DPEND, DVIG and DAUS, which must already hold their totals. It then splits Total
' into Exento and Gravado. Many methods add into the accumulators PGR1 or PGR2 with +=, so running
' one twice adds its amount twice. No method returns a value; an exception shows a message box and
' leaves any items already written.
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports MinetraLogic

Partial Public Class CLS_CRYSTAL_B2B_513
    Implements I_FORMULARIO

    ''' <summary>
    ''' When captured, Cap1 becomes Total. When not captured, Total keeps whatever value it already
    ''' held, because this method does not clear it first. The full Total is added to PGR1 and is
    ''' fully taxable.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("27B").Capturado = True Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch exc As Exception
            ' The error is shown with the method name and not rethrown, so the caller continues
            ' with whatever totals were set before the failure.
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is cleared first, so a concept that is not captured contributes 0 to PGR1 instead of a
    ''' stale value. The mPERIODO With block supplies nothing to the calculation.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mPERIODO
                With mCONCEPTOS
                    .Item("27D").Total = 0
                    If .Item("27D").Capturado = True Then .Item("27D").Total = .Item("27D").Cap1

                    ' The accumulator is added to rather than assigned, so it collects every
                    ' concept processed in the same calculation.
                    .Item("PGR1").Total += .Item("27D").Total

                    .Item("27D").Exento = 0
                    .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
                End With

            End With
        Catch exc As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same clear, capture, accumulate and fully-taxable pattern as 27D, applied to
    ''' concept 27E.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mPERIODO
                With mCONCEPTOS
                    .Item("27E").Total = 0
                    If .Item("27E").Capturado = True Then .Item("27E").Total = .Item("27E").Cap1

                    .Item("PGR1").Total += .Item("27E").Total

                    .Item("27E").Exento = 0
                    .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
                End With

            End With
        Catch exc As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as 27D, applied to concept 28.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mPERIODO
                With mCONCEPTOS
                    .Item("28").Total = 0
                    If .Item("28").Capturado = True Then .Item("28").Total = .Item("28").Cap1

                    .Item("PGR1").Total += .Item("28").Total

                    .Item("28").Exento = 0
                    .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
                End With

            End With
        Catch exc As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Clears and captures concept 29 like its neighbours, but adds nothing to PGR1; its taxable
    ''' amount is recorded only on the concept itself.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mPERIODO
                With mCONCEPTOS
                    .Item("29").Total = 0
                    If .Item("29").Capturado = True Then .Item("29").Total = .Item("29").Cap1

                    .Item("29").Exento = 0
                    .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
                End With

            End With
        Catch exc As Exception
            MessageBox.Show("p_29_BONO_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the 27D pattern for concept 29B, including its addition to PGR1.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mPERIODO
                With mCONCEPTOS
                    .Item("29B").Total = 0
                    If .Item("29B").Capturado = True Then .Item("29B").Total = .Item("29B").Cap1

                    .Item("PGR1").Total += .Item("29B").Total

                    .Item("29B").Exento = 0
                    .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
                End With

            End With
        Catch exc As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes to the same concept 29 as p_29_BONO_, ignoring Capturado. Total takes the first
    ''' non-zero of Cap1, Cap2 and Cap3; for example Cap1 0 and Cap2 500 gives 500. If all three are
    ''' zero, Total keeps its prior value, and that value is still added to PGR1.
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
        Catch exc As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the year-end bonus on concept 30 and tracks its yearly exempt portion on EX30,
    ''' using mANUALES for the amount already exempted this year.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' When captured, Cap1 is read as a number of days and multiplied by the daily wage,
            ' while Cap2 is taken as a direct amount; if both are zero, Total is 0.
            If mCONCEPTOS.Item("30").Capturado = True Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                ' When not captured, Cap1 is still used as days. With Cap1 at 15 and SueldoDiario
                ' at 200, Total is 3000.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' The yearly exempt ceiling is 30 daily units, either UMA or the minimum wage, chosen
            ' by the concept's Exento_UMA flag.
            Dim mExento As Double = IIf(
                mCONCEPTOS.Item("30").Exento_UMA,
                gPARAMS02.UMA_Diario * 30,
                gPARAMS02.SalarioMinimoDf * 30)

            ' The ceiling is compared with the annual accumulated exemption by their string forms;
            ' if the two match, nothing remains. Otherwise the accumulated amount is subtracted,
            ' and a negative result is raised to 0 below.
            If CStr(mExento) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                mExento = 0
            Else
                mExento -= mANUALES.Item("EX30").AcumuladoAnual
            End If

            mExento = IIf(mExento <= 0, 0, mExento)

            ' With a ceiling of 3000, 1000 already accumulated and a Total of 3000, the remaining
            ' exemption is 2000. EX30 becomes 2000, Gravado becomes 1000, and PGR2 grows by 1000.
            If mCONCEPTOS.Item("30").Total > mExento Then
                mCONCEPTOS.Item("EX30").Total = mExento
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mExento
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' When Total fits within the remaining exemption, all of it is exempt, and PGR2
                ' receives 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch exc As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' A per-payroll variant of the bonus. Its exempt cap is 30 daily units per call and is not
    ''' reduced by annual accumulations, so mANUALES is not read.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim mExento As Double = IIf(
                            .Item("30").Exento_UMA,
                            gPARAMS02.UMA_Diario,
                            gPARAMS02.SalarioMinimoDf)

                        Dim mExentoPeriodo As Double = mExento * 30
                        ' The days in the month are taken from the month of the period's start
                        ' date.
                        Dim mDIasMes As Integer = Date.DaysInMonth( _
                            Year(mPERIODO.FechaInicial), _
                            Month(mPERIODO.FechaInicial))

                        'Obteniendo el factor de aguinaldo
                        If .Item("30").Capturado = True Then
                            .Item("30").Total = .Item("30").Cap1
                            If mExentoPeriodo > .Item("30").Total Then
                                .Item("30").Exento = .Item("30").Total
                                .Item("30").Gravado = 0
                            Else
                                .Item("30").Exento = mExentoPeriodo
                                .Item("30").Gravado = .Item("30").Total - mExentoPeriodo
                            End If
                            .Item("EX30").Total = .Item("30").Exento
                        Else
                            Dim mVacacionesMas As Integer = 0
                            ' Adds one extra day only when all five conditions hold: a 31-day
                            ' month, a period category starting with "Q", a month-end period, a
                            ' worker type starting with "C", and the PagoConfianza parameter.
                            If mDIasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" _
                                And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" _
                                And gPARAMS02.PagoConfianza = True Then
                                mVacacionesMas = 1
                            End If

                            ' Seniority counts completed years up to the period end, and the
                            ' +1 makes the first year 1. Someone hired in December whose
                            ' period ends the next January gets 1.
                            Dim AntSistema As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            Dim ResultadoVacaciones() As DataRow = Nothing
                            Dim FactorVacaciones As Double = 0
                            Dim DiasVacaciones As Integer = 0

                            ' DataTable.Select filters the integration table by worker type and
                            ' seniority. Single quotes in the type are doubled to keep the filter
                            ' literal valid, and seniority is compared as a quoted value.
                            ResultadoVacaciones = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & AntSistema & "'")

                            ' Only the first matching row is used. If no row matches, the factor
                            ' stays 0, so Total and Exento both end at 0.
                            If ResultadoVacaciones.Length > 0 Then
                                DiasVacaciones = CType(ResultadoVacaciones(0).Item("dias_aguinaldo"), Integer)
                                FactorVacaciones = DiasVacaciones / 365
                            End If


                            ' The computed factor overwrites Cap1, so the concept carries the
                            ' factor used rather than any earlier captured value.
                            .Item("30").Cap1 = FactorVacaciones
                            ' With 15 bonus days the factor is 15/365. With DNOM 15, DPEND 0, one
                            ' extra day and a daily wage of 200, Total = 15/365 × 16 × 200 ≈
                            ' 131.51.
                            .Item("30").Total = FactorVacaciones * (.Item("DNOM").Total + .Item("DPEND").Total + mVacacionesMas) * mTRABAJADOR.SueldoDiario

                            ' When Total equals the cap, the else branch still gives Exento equal
                            ' to the cap and Gravado 0. EX30 mirrors the exempt part but, unlike
                            ' p_30_AGUINALDO_, nothing is added to PGR2.
                            If mExentoPeriodo > .Item("30").Total Then
                                .Item("30").Exento = .Item("30").Total
                                .Item("30").Gravado = 0
                            Else
                                .Item("30").Exento = mExentoPeriodo
                                .Item("30").Gravado = .Item("30").Total - mExentoPeriodo
                            End If
                            .Item("EX30").Total = .Item("30").Exento


                        End If
                    End With
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Profit-sharing payment. When captured, Total is the first non-zero of Cap1 to Cap3, or 0;
    ''' when not captured, Total keeps its prior value.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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


                        ' The exemption is 15 daily units of UMA or the minimum wage. It applies
                        ' per call and is not reduced by anything accumulated earlier.
                        Dim Ua As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                        ' With a UMA of 100, Ua is 1500. A Total of 2000 then gives EX31 and
                        ' Exento of 1500, Gravado of 500, and adds 500 to PGR2; a Total of 1000 is
                        ' fully exempt.
                        If .Item("31").Total > Ua Then
                            .Item("EX31").Total = Ua
                            .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = Ua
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
        Catch exc As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Like 27B, this does not clear Total, so an uncaptured concept keeps and accumulates its
    ''' prior value. The full amount is taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("31A").Capturado = True Then .Item("31A").Total = .Item("31A").Cap1

                .Item("PGR1").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With
        Catch exc As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Total is Cap1 if non-zero, else Cap2, else 0; when not captured, Total is
    ''' left as it was.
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

                ' The whole Total goes to PGR2 rather than PGR1, because no exempt part is
                ' separated.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' The punctuality bonus comes from captured values or from gPARAMS02 rates. Only computed
    ''' amounts are capped at one daily unit per payroll day: Factor × DNOM.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR
                Dim Factor As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mPeriodoFactor As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mDNOM As Double = mCONCEPTOS.Item("DNOM").Total
                Dim mTopePeriodo As Double = Factor * mDNOM
                With mCONCEPTOS.Item("40")
                    ' Captured amounts use the first non-zero of Cap1 to Cap3 and skip the cap.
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
                        ' Category "C" uses the rate Cp as a share of a daily unit per paid day
                        ' (DVIG − DAUS + DPEND), or else a flat Cc. With Factor 100, Cp 0.1, DVIG
                        ' 15, DAUS 2 and DPEND 0, the result is 100 × 0.1 × 13 = 130.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = Factor * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = Factor * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                ' For other categories, Sp works like Cp; otherwise Sc is spread
                                ' over 15 days. Sc 450 with 13 paid days gives 30 × 13 = 390. If
                                ' no rate is positive, Total keeps its prior value.
                                .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            End If
                        End If

                        ' With Factor 100 and DNOM 15, the cap is 1500. The bonus is fully taxable
                        ' and, unlike 40B, it is not added to PGR1.
                        If .Total >= mTopePeriodo Then
                            .Total = mTopePeriodo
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

    ''' <summary>
    ''' When not captured, fixed amounts are assigned by company, branch and position-code prefix.
    ''' If no rule matches, Total keeps its prior value.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                With mTRABAJADOR

                    If mCONCEPTOS.Item("40B").Capturado = True Then
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                    Else
                        ' Absences are DAUS minus DIAST, floored at 0; for example, 3 and 1 give
                        ' 2.
                        Dim mInasistencias As Double = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                        mInasistencias = IIf(mInasistencias < 0, 0, mInasistencias)

                        ' The rules run in order and later ones overwrite earlier ones. A position
                        ' starting "32" matches any code with that prefix.
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 300
                        End If

                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "187" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If

                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 2) = "32" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If

                        ' For company 001 positions 188, 32 and 187, any positive absence count
                        ' zeroes the amount set above.
                        If .ClaveCompania.Trim = "001" And (Mid(.ClavePuesto.Trim, 1, 3) = "188" _
                            Or Mid(.ClavePuesto.Trim, 1, 2) = "32" Or Mid(.ClavePuesto.Trim, 1, 3) = "187") Then
                            If mInasistencias > 0 Then
                                mCONCEPTOS.Item("40B").Total = 0
                            End If
                        End If


                        ' This amount is assigned after the absence check, so company 005, branch
                        ' 012 receives it even with absences.
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "012" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 100
                        End If
                    End If


                    ' Captured and computed amounts alike go fully into PGR1 as taxable.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40B").Total
                    mCONCEPTOS.Item("40B").Exento = 0
                    mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                End With
            End With

        Catch exc As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' The attendance bonus mirrors p_40_PremioPuntualidad with its own rates and the same
    ''' DNOM-based cap for computed amounts. It is fully taxable and is not added to PGR1.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim Factor As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mPeriodoFactor As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mDNOM As Double = mCONCEPTOS.Item("DNOM").Total
                Dim mTopePeriodo As Double = Factor * mDNOM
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
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = Factor * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        Else
                            ' For categories other than "C", the flat rate Sc is checked before
                            ' the percentage Sp, the reverse of the punctuality bonus, so when
                            ' both are positive Sc/15 per paid day wins.
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = Factor * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            End If
                        End If

                        If .Total >= mTopePeriodo Then
                            .Total = mTopePeriodo
                        End If
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

End Class
