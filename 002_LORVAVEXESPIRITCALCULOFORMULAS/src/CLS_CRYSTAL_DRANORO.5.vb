' Computes payroll earning concepts for one worker and period by setting Total, Exento and Gravado
' on items of a CLS_COLLECTION_CONCEPTOS keyed by concept code. Each method first picks a total,
' either from the concept's Capturado flag and captured values Cap1–Cap3 or from worker data,
' gPARAMS02 rates and day-count concepts such as "DNOM", "DVIG" and "DAUS". Most then add the
' total or its taxed excess into the shared sums "PGR1" or "PGR2" with +=, so calling a method
' twice in one run adds its amount twice. The bonus and PTU methods also write exempt companions
' "EX30" and "EX31". Every method catches any exception and only shows its message in a
' MessageBox, keeping whatever values were already written.
Partial Public Class CLS_CRYSTAL_DRANORO
    Implements I_FORMULARIO

#Region "   Percepciones"
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Total is not reset here, so when the concept is not captured its existing Total
                ' is kept and still added to "PGR1".
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                ' The whole amount goes to the "PGR1" sum; with Exento fixed at 0 below, Gravado
                ' always equals Total.
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                End With
                ' Zeroing first means an uncaptured concept contributes 0 to "PGR1" rather than a
                ' value left from an earlier run.
                .Item("27D").Total = 0
                If .Item("27D").Capturado Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If
                .Item("PGR1").Total += .Item("27D").Total
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same reset-then-capture pattern as p_27D_AYUDA_TRANSPORTE_: Cap1 when captured, otherwise 0,
    ''' fully taxed and added to "PGR1".
    ''' </summary>
    Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                End With
                .Item("27E").Total = 0
                If .Item("27E").Capturado Then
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
    ''' Follows the same reset, Cap1 and fully-taxed "PGR1" pattern for concept "28".
    ''' </summary>
    Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                End With
                .Item("28").Total = 0
                If .Item("28").Capturado Then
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
    ''' Concept "29" is also written by p_29_OTRAS_PERCEPCIONES_ below, and both add it to "PGR1".
    ''' </summary>
    Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                End With
                .Item("29").Total = 0
                If .Item("29").Capturado Then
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
    ''' Same pattern as the methods above, applied to concept "29B".
    ''' </summary>
    Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                End With
                .Item("29B").Total = 0
                If .Item("29B").Capturado Then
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
    ''' Ignores Capturado and takes the first nonzero of Cap1, Cap2, Cap3; if all three are 0, Total
    ''' is not reset and its previous value is used.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If Not .Item("29").Cap1 = 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf Not .Item("29").Cap2 = 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf Not .Item("29").Cap3 = 0 Then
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
    ''' Annual bonus with an exemption cap shared across the year through mANUALES("EX30"); only the
    ''' taxed excess is added to "PGR2".
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' When captured, Cap1 means days to multiply by SueldoDiario and Cap2 a ready amount;
            ' e.g. Cap1 15 with SueldoDiario 200 gives 3000. Uncaptured concepts always use Cap1
            ' as days.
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

            Dim slUMA As Double
            ' Yearly cap is 30 days of UMA or of the Mexico City minimum wage, chosen by
            ' Exento_UMA; a daily rate of 100 gives 3000.
            slUMA = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            ' When the cap and the year's accumulated exemption print the same, the remainder is
            ' set to exactly 0; otherwise the accumulated amount is subtracted.
            If CStr(slUMA) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                slUMA = 0.0#
            Else
                slUMA -= mANUALES("EX30").AcumuladoAnual
            End If
            ' Once the year's exemption is used up the remainder would be negative, so it is
            ' clamped to 0 and all of the bonus becomes taxed.
            slUMA = IIf(slUMA <= 0, 0, slUMA)
            ' Example: cap 3000, accumulated 1000, remainder 2000; Total 3000 gives EX30 2000,
            ' Gravado 1000 and adds 1000 to "PGR2". When Total fits, everything is exempt and
            ' "PGR2" gains 0.
            If mCONCEPTOS.Item("30").Total > slUMA Then
                mCONCEPTOS("EX30").Total = slUMA
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS.Item("30").Exento = slUMA
                mCONCEPTOS.Item("30").Gravado = (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento)
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento)
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Per-period bonus accrual. Each call compares against the full 30-day limit without reading
    ''' mANUALES, and it never touches "PGR2".
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mUMA_SDMG As Double
                Dim dLimite As Double
                Dim nMES_DIAS As Integer

                mUMA_SDMG = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                dLimite = mUMA_SDMG * 30

                ' The month length of the start date is used only for the extra-day rule on 31-day
                ' months below.
                nMES_DIAS = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Here Cap1 is an amount, not days. When the limit equals Total the else branch
                ' still yields Exento = Total and Gravado 0.
                If .Item("30").Capturado Then
                    .Item("30").Total = .Item("30").Cap1
                    If dLimite > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = dLimite
                        .Item("30").Gravado = .Item("30").Total - dLimite
                    End If
                    .Item("EX30").Total = .Item("30").Exento

                Else
                    Dim nFIN_MES_QUIN As Integer = 0
                    ' Adds one day for the 31st when the month has 31 days, the period category
                    ' starts with "Q", the period closes the month, the worker type starts with
                    ' "C" and PagoConfianza is set.
                    If nMES_DIAS = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And
                     gPARAMS02.PagoConfianza Then
                        nFIN_MES_QUIN = 1
                    End If

                    Dim llANIO As Integer
                    Dim dr As DataRow()
                    Dim vACUMULADO1 As Integer
                    Dim dPROPORCIONAL1 As Double

                    ' Completed years plus one: a worker hired in December whose period ends
                    ' the next January gets 0 + 1 = 1, so the lookup uses row antiguedad 1.
                    llANIO = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' Single quotes in the worker type are doubled so the DataTable filter stays
                    ' valid. If no row matches, dPROPORCIONAL1 stays 0 and the bonus is 0.
                    dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & _
                                                       "' AND antiguedad = '" & llANIO & "'")
                    If dr.Length > 0 Then
                        vACUMULADO1 = dr(0)("dias_aguinaldo")
                        ' Bonus days spread over a year, e.g. 15 / 365 ≈ 0.0411 per day paid. The
                        ' row value is stored in an Integer first.
                        dPROPORCIONAL1 = vACUMULADO1 / 365
                    End If

                    ' Overwrites Cap1 with the daily factor, so a later read of Cap1 sees this
                    ' factor instead of a captured value.
                    .Item("30").Cap1 = dPROPORCIONAL1


                    ' Example: factor 15/365, DNOM 15, DPEND 0, one extra day and SueldoDiario 365
                    ' give 15/365 × 16 × 365 = 240.
                    .Item("30").Total = dPROPORCIONAL1 * (.Item("DNOM").Total + .Item("DPEND").Total + nFIN_MES_QUIN) * mTRABAJADOR.SueldoDiario
                    If dLimite > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = dLimite
                        .Item("30").Gravado = .Item("30").Total - dLimite
                    End If

                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured, Total keeps its prior value. The 15-day exemption applies to each call on
    ''' its own, with no annual accumulation.
    ''' </summary>
    Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("31").Capturado Then
                            If Not .Item("31").Cap1 = 0 Then
                                .Item("31").Total = .Item("31").Cap1
                            ElseIf Not .Item("31").Cap2 = 0 Then
                                .Item("31").Total = .Item("31").Cap2
                            ElseIf Not .Item("31").Cap3 = 0 Then
                                .Item("31").Total = .Item("31").Cap3
                            Else
                                .Item("31").Total = 0
                            End If
                        End If

                        Dim mUMA_PTU As Double

                        ' Example: UMA 100 gives a cap of 1500; a Total of 2000 gives EX31 1500,
                        ' Gravado 500, and adds 500 to "PGR2".
                        mUMA_PTU = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        If .Item("31").Total > mUMA_PTU Then
                            .Item("EX31").Total = mUMA_PTU
                            .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = mUMA_PTU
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
    ''' Like 27B, Total is not reset, so an uncaptured concept keeps and adds its existing Total to
    ''' "PGR1".
    ''' </summary>
    Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Captured concepts take Cap1, else Cap2, else 0. The full amount is taxed and goes to "PGR2",
    ''' not "PGR1".
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    If Not mCONCEPTOS.Item("32B").Cap1 = 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf Not mCONCEPTOS.Item("32B").Cap2 = 0 Then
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
    ''' Punctuality bonus. It sets only concept "40" and adds nothing to "PGR1" or "PGR2". Computed
    ''' amounts are capped at one daily rate times the "DNOM" days.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim snULTIMO_SMG_DIARIO_ACT As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim snSMG As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim snSUELDO As Double = mCONCEPTOS("DNOM").Total
                Dim limite As Double = snSMG * snSUELDO
                Dim conceptoprocesar As CLS_CONCEPTO = mCONCEPTOS("40")
                With conceptoprocesar
                    ' Captured values are taken as given, and the limit is not applied to them.
                    If .Capturado Then
                        If Not .Cap1 = 0 Then
                            .Total = .Cap1
                        ElseIf Not .Cap2 = 0 Then
                            .Total = .Cap2
                        ElseIf Not .Cap3 = 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Category "C" uses Cp as a multiple of the daily rate per attended day
                        ' ("DVIG" minus "DAUS"), else the flat Cc. Other categories use Sp the
                        ' same way, else Sc prorated over 15 days. Example: rate 100, Sp 0.1, DVIG
                        ' 15, DAUS 1 gives 140. If no parameter is positive, Total is not reset.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = snSMG * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = snSMG * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                            End If
                        End If
                        ' Example: rate 100 and DNOM 15 give a limit of 1500, so any computed
                        ' amount above it is cut to 1500.
                        If .Total >= limite Then .Total = limite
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
    ''' When not captured, fixed amounts are chosen by ClaveCompania and ClavePuesto prefixes. A
    ''' later matching line overrides an earlier one, and if none matches Total keeps its prior
    ''' value.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    Dim llDIAS As Double
                    ' Absence days net of "DIAST", clamped at 0. Any positive result forfeits the
                    ' bonus for the company "001" positions below.
                    llDIAS = .Item("DAUS").Total - .Item("DIAST").Total
                    llDIAS = IIf(llDIAS < 0, 0, llDIAS)

                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then .Item("40B").Total = 300
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187" Then .Item("40B").Total = 200
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Then .Item("40B").Total = 200
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And (Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187") Then
                        If llDIAS > 0 Then .Item("40B").Total = 0
                    End If

                    ' This rule comes after the forfeit check, so absences do not zero it.
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then .Item("40B").Total = 100
                End If

                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Attendance bonus with the same cap and captured-value handling as p_40_PremioPuntualidad.
    ''' For non-"C" categories, however, the flat Sc rate is checked before the Sp multiple.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim snULTIMO_SMG_DIARIO_ACT As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim snSMG As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim snSUELDO As Double = mCONCEPTOS("DNOM").Total
            Dim limite As Double = snSMG * snSUELDO
            Dim conceptoprocesar As CLS_CONCEPTO = mCONCEPTOS("41")
            With conceptoprocesar
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            .Total = snSMG * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        ' Example: Sc 300, DVIG 15, DAUS 1 gives 300 / 15 × 14 = 280 before the
                        ' cap.
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = snSMG * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        End If
                    End If
                    If .Total >= limite Then .Total = limite
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
#End Region

End Class
