' Computes individual payroll concepts for one worker and period; each method reads and writes
' entries of the shared concepts collection by key. A typical method sets a concept's Total from
' its captured values Cap1 to Cap3, or from a formula over the worker's daily salary, day-count
' concepts (DNOM, DPEND, DVIG, DAUS, DIAST) and the global gPARAMS02 parameters, and then splits
' that Total into Exento and Gravado. Several methods add into the running accumulators PGR1 or
' PGR2. The two concept-30 methods read the annual EX30 entry and write the current EX30 entry.
' The day-count entries must already hold their values, and each method should run once per
' calculation. Every method catches its own exceptions and shows them in a message box instead of
' passing them to the caller.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_CALDENOR2
        Implements I_FORMULARIO

#Region "TRABAJADOR"

        ''' <summary>
        ''' When 27B is not captured, its Total is not reset here, so whatever Total it already
        ''' holds is what gets added to PGR1 and reported as taxable.
        ''' </summary>
        Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If .Item("27B").Capturado = True Then
                        .Item("27B").Total = .Item("27B").Cap1
                    End If
                    ' PGR1 is accumulated with +=, so it must start from its intended base before
                    ' these methods run, and calling a method twice adds its concept twice.
                    With .Item("PGR1")
                        .Total += mCONCEPTOS.Item("27B").Total
                    End With
                    ' The whole amount is taxable: with Exento fixed at 0, Gravado always equals
                    ' Total.
                    .Item("27B").Exento = 0
                    .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
                End With
            Catch er As Exception
                MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " + er.Message)
            End Try
        End Function


        ''' <summary>
        ''' Unlike p_27B_AYUDA_GASOLINA_, this method zeroes Total first, so an uncaptured 27D
        ''' contributes 0 to PGR1 rather than a leftover value.
        ''' </summary>
        Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    .Item("27D").Total = 0
                    If .Item("27D").Capturado = True Then
                        .Item("27D").Total = .Item("27D").Cap1
                    End If

                    With .Item("PGR1")
                        .Total += mCONCEPTOS.Item("27D").Total
                    End With

                    .Item("27D").Exento = 0
                    .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
                End With
            Catch er As Exception
                MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " + er.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same reset, capture and full-taxable pattern as p_27D_AYUDA_TRANSPORTE_, applied to
        ''' concept 27E.
        ''' </summary>
        Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    .Item("27E").Total = 0
                    If .Item("27E").Capturado = True Then
                        .Item("27E").Total = .Item("27E").Cap1
                    End If

                    With .Item("PGR1")
                        .Total += mCONCEPTOS.Item("27E").Total
                    End With

                    .Item("27E").Exento = 0
                    .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
                End With
            Catch er As Exception
                MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " + er.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same pattern for concept 28: an uncaptured concept ends with Total, Exento and Gravado
        ''' all 0.
        ''' </summary>
        Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    .Item("28").Total = 0
                    If .Item("28").Capturado = True Then
                        .Item("28").Total = .Item("28").Cap1
                    End If

                    With .Item("PGR1")
                        .Total += mCONCEPTOS.Item("28").Total
                    End With

                    .Item("28").Exento = 0
                    .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
                End With
            Catch er As Exception
                MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " + er.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same pattern for concept 29; p_29_OTRAS_PERCEPCIONES_ also writes concept 29 and adds it
        ''' to PGR1, so running both in one calculation adds concept 29 to PGR1 twice.
        ''' </summary>
        Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    .Item("29").Total = 0
                    If .Item("29").Capturado = True Then
                        .Item("29").Total = .Item("29").Cap1
                    End If

                    With .Item("PGR1")
                        .Total += mCONCEPTOS.Item("29").Total
                    End With

                    .Item("29").Exento = 0
                    .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
                End With
            Catch er As Exception
                MessageBox.Show("p_29_BONO_ : " + er.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same pattern for concept 29B; only Cap1 is read, even when Cap2 or Cap3 hold values.
        ''' </summary>
        Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    .Item("29B").Total = 0
                    If .Item("29B").Capturado = True Then
                        .Item("29B").Total = .Item("29B").Cap1
                    End If

                    With .Item("PGR1")
                        .Total += mCONCEPTOS.Item("29B").Total
                    End With

                    .Item("29B").Exento = 0
                    .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
                End With
            Catch er As Exception
                MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " + er.Message)
            End Try
        End Function

        'FUNCIONES NUEVAS CONCEPTOS PNL ======================================================================================
        Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Ignores Capturado and takes the first nonzero of Cap1, Cap2, Cap3; for example Cap1
            ' = 0, Cap2 = 500, Cap3 = 200 gives Total 500. If all three are zero, Total keeps its
            ' prior value.
            Try
                With mCONCEPTOS
                    If .Item("29").Cap1 <> 0 Then
                        .Item("29").Total = .Item("29").Cap1
                    ElseIf .Item("29").Cap2 <> 0 Then
                        .Item("29").Total = .Item("29").Cap2
                    ElseIf .Item("29").Cap3 <> 0 Then
                        .Item("29").Total = .Item("29").Cap3
                    End If
                    With .Item("PGR1")
                        .Total += mCONCEPTOS.Item("29").Total
                    End With
                    .Item("29").Exento = 0
                    .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
                End With
            Catch er As Exception
                MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " + er.Message)
            End Try
        End Function

#End Region

#Region "EMPLEADOS"

        ' =============================================================================
        Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            ' Cap1 is read as a number of days and multiplied by the daily salary: Cap1 = 15 with
            ' SueldoDiario 400 gives 6000. Cap2, used only when captured and Cap1 is zero, is
            ' taken as an amount as it stands.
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

                ' Grabar en el completo
                Dim mExento As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                ' The values are compared as strings, so the remaining exemption becomes 0 only
                ' when both print identically; otherwise the amount already exempted this year is
                ' subtracted. For example, a cap of 3000 with 1000 accumulated leaves 2000.
                If CStr(mExento) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then

                    mExento = 0
                Else
                    mExento -= mANUALES.Item("EX30").AcumuladoAnual
                End If

                ' Clamps a negative remainder, left when earlier periods exempted more than the
                ' cap, to 0 so it never reduces the taxable part.
                mExento = IIf(mExento <= 0, 0, mExento)

                ' Total 6000 against 2000 remaining gives EX30 2000, PGR2 += 4000, Exento 2000 and
                ' Gravado 4000. In the else branch everything is exempt and PGR2 grows by 0.
                If mCONCEPTOS.Item("30").Total > mExento Then
                    mCONCEPTOS.Item("EX30").Total = mExento
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                    mCONCEPTOS.Item("30").Exento = mExento
                    mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
                Else
                    mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                    mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                    mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento

                End If
            Catch er As Exception
                MessageBox.Show("p_30_AGUINALDO_ : " + er.Message)
            End Try
        End Function
        '	-------------------------------------------------------------------------
        Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            ' The nested With blocks make leading-dot members resolve to mPERIODO, the innermost,
            ' so .FechaInicial, .Categoria and .IsMesFin below are period properties. Unlike
            ' p_30_AGUINALDO_, this method never adds to PGR2.
            Try
                With mCONCEPTOS
                    With mTRABAJADOR
                        With mPERIODO

                            Dim mANTIGUEDAD, mDiasAguinaldo, mMesFin As Integer
                            ' This is the daily value. The yearly exemption is 30 of it, less what
                            ' was exempted earlier in the year.
                            Dim mExento As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' Remaining annual exemption: 30 daily units minus what EX30 has
                            ' accumulated this year. With a daily value of 100 and 1200
                            ' accumulated, 1800 remains.
                            Dim mExentoAguinaldo As Double = mExento * 30 - mANUALES.Item("EX30").AcumuladoAnual
                            mExentoAguinaldo = IIf(mExentoAguinaldo <= 0, 0, mExentoAguinaldo)

                            Dim mDiasMes As Integer
                            ' Length of the month in which the period starts; only a 31-day month
                            ' can add the extra day below.
                            mDiasMes = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

                            ' A captured value here is an amount taken directly from Cap1, not a
                            ' number of days as in p_30_AGUINALDO_.
                            If mCONCEPTOS.Item("30").Capturado = True Then
                                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1
                                ' Strict comparison; when the exemption equals Total, the else
                                ' branch still gives Exento = Total and Gravado 0.
                                If mExentoAguinaldo > mCONCEPTOS.Item("30").Total Then
                                    mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                                    mCONCEPTOS.Item("30").Gravado = 0
                                Else
                                    mCONCEPTOS.Item("30").Exento = mExentoAguinaldo
                                    mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mExentoAguinaldo
                                End If
                                ' EX30 records only this period's exempt part; p_30_AGUINALDO_
                                ' reads the annual EX30 accumulation.
                                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento

                            Else
                                mMesFin = 0

                                ' VB's And evaluates every operand. The extra day is set only when
                                ' all five hold: 31-day month, period category starting with Q, a
                                ' month-end period, worker type starting with C and PagoConfianza
                                ' enabled.
                                If mDiasMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                                    mMesFin = 1
                                End If

                                ' Completed years of service, plus 1. Hired in December with a
                                ' period ending the next January gives 1.
                                mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                                ' The trimmed worker type and the years-of-service value are the
                                ' two keys of the integration table lookup.
                                Dim mFACTOR As String = mTRABAJADOR.TipoTrabajador.Trim()
                                ' Single quotes in the worker type are doubled so the DataTable
                                ' filter expression stays valid; antiguedad is matched as text.
                                Dim mSELECT As String = "CLAVE_FACTOR = '" & mFACTOR.Replace("'", "''") & "' AND antiguedad = '" & CStr(mANTIGUEDAD) & "'"
                                Dim mData1() As DataRow = dbTIPOSINTEGRACION.Select(mSELECT)
                                Dim mCANTIDAD As Double
                                ' If no row matches, mCANTIDAD stays 0, so Total becomes 0 and all
                                ' of it is exempt.
                                If mData1.Length > 0 Then
                                    mDiasAguinaldo = CInt(mData1(0).Item("dias_aguinaldo"))
                                    ' Integer days divided with / give a fractional daily factor:
                                    ' 15 bonus days gives 15 / 365 ≈ 0.0411.
                                    mCANTIDAD = mDiasAguinaldo / 365
                                End If

                                ' Cap1 is overwritten with the computed factor, so after an
                                ' uncaptured run it no longer holds a user-entered value.
                                mCONCEPTOS.Item("30").Cap1 = mCANTIDAD
                                ' Factor × (paid days + pending days + extra day) × daily salary:
                                ' 15/365 × (15 + 0 + 1) × 365 = 240.
                                mCONCEPTOS.Item("30").Total = mCANTIDAD * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + mMesFin) * mTRABAJADOR.SueldoDiario
                                If mExentoAguinaldo > mCONCEPTOS.Item("30").Total Then
                                    mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                                    mCONCEPTOS.Item("30").Gravado = 0
                                Else
                                    mCONCEPTOS.Item("30").Exento = mExentoAguinaldo
                                    mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mExentoAguinaldo
                                End If
                                ' Same split as the captured branch, written again for the
                                ' computed Total.
                                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento

                            End If
                        End With
                    End With
                End With

            Catch er As Exception
                MessageBox.Show("p_30_AGUINALDONOM_ : " + er.Message)
            End Try

        End Function
        '
        Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' With mCONCEPTOS is the innermost block, so every .Item here refers to the concepts
            ' collection.
            Try
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS
                            ' When captured, Total is the first nonzero of Cap1, Cap2, Cap3, or 0;
                            ' when not captured, Total keeps its prior value.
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
                            ' The exemption is 15 daily units per call, with no deduction for
                            ' amounts exempted earlier in the year, unlike the concept-30 methods.
                            Dim mExento As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            ' With a daily value of 100 the cap is 1500; Total 2000 gives EX31
                            ' 1500, PGR2 += 500 and Gravado 500. Totals up to 1500 are fully
                            ' exempt.
                            If .Item("31").Total > mExento Then
                                .Item("EX31").Total = mExento
                                .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                                .Item("31").Exento = mExento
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
            Catch er As Exception
                MessageBox.Show("p_31_PTU_PAGO_ : " + er.Message)
            End Try
        End Function

        '---------------------------------------------
        Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' As in p_27B_AYUDA_GASOLINA_, Total is not reset when 31A is not captured, so a prior
            ' value flows into PGR1.
            Try
                With mCONCEPTOS
                    If .Item("31A").Capturado = True Then
                        .Item("31A").Total = .Item("31A").Cap1
                    End If
                    With .Item("PGR1")
                        .Total += mCONCEPTOS.Item("31A").Total
                    End With
                    .Item("31A").Exento = 0
                    .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

                End With
            Catch er As Exception
                MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " + er.Message)
            End Try
        End Function

        ' NOMINAS =========================================================================================
        Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Captured values come from Cap1, else Cap2, else 0. The full Total goes to PGR2
            ' rather than PGR1 and is entirely taxable.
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
                    With .Item("PGR2")
                        .Total += mCONCEPTOS.Item("32B").Total
                    End With
                    mCONCEPTOS.Item("32B").Exento = 0
                    mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
                End With
            Catch er As Exception
                MessageBox.Show("p_32B_GRATIF_RETIRO_() : " + er.Message)
            End Try
        End Function

        'Premio Puntualidad
        Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            ' The cap and the per-day rate use the UMA daily value only when the concept's
            ' AplicaUma text is exactly "SI"; otherwise they use the minimum daily wage.
            Try
                Dim mUMAValor, mMinValor, mBaseCalculoUMA, mDiasNorm As Double
                With mTRABAJADOR
                    'Se realiza formula para tomar en cuenta campo APLICA UMA
                    mUMAValor = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mMinValor = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' DNOM must already be computed, because the cap below is the daily value
                    ' times these days.
                    mDiasNorm = mCONCEPTOS("DNOM").Total
                    '----------------------------------------------------------------------------
                    mBaseCalculoUMA = mUMAValor * mDiasNorm

                    With mCONCEPTOS("40")
                        ' A captured amount is taken as entered, first nonzero of Cap1 to Cap3,
                        ' and is not limited by the cap.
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
                            ' Workers whose CategoriaFactor is "C" use the Cp rate per worked day,
                            ' else the fixed Cc amount. Others use the Sp rate, else Sc spread
                            ' over 15 days. If no parameter is positive, Total keeps its prior
                            ' value.
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                If gPARAMS02.PremioPuntualidadCp > 0 Then
                                    ' Worked days are vigent days minus absences: 100 × 0.1 × (15
                                    ' − 1) = 140.
                                    .Total = mUMAValor * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                                ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                    .Total = gPARAMS02.PremioPuntualidadCc
                                End If
                            Else
                                If gPARAMS02.PremioPuntualidadSp > 0 Then
                                    .Total = mUMAValor * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                                ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                    ' Sc is treated as an amount for 15 days: Sc 300 with 14
                                    ' worked days gives 300 / 15 × 14 = 280.
                                    .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                                End If
                            End If
                            ' The computed premium never exceeds daily value × DNOM; with 100 and
                            ' 15 days the cap is 1500.
                            If .Total >= mBaseCalculoUMA Then
                                .Total = mBaseCalculoUMA
                            End If
                        End If

                        .Exento = 0
                        .Gravado = .Total - .Exento
                    End With
                End With

            Catch er As Exception
                MessageBox.Show("p_40_PremioPuntualidad : " + er.Message)
            End Try
            ' The function is untyped, so it returns an Object and explicitly hands back Nothing.
            Return Nothing
        End Function
        ''' <summary>
        ''' A captured value is taken from Cap1. Otherwise a fixed amount is chosen from the
        ''' position key, and that amount is dropped when absences exceed DIAST.
        ''' </summary>
        Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS

                    If .Item("40B").Capturado = True Then
                        .Item("40B").Total = .Item("40B").Cap1
                    Else
                        Dim mDT_DT As Double
                        ' Absences beyond the DIAST allowance, clamped so a larger allowance gives
                        ' 0, not a negative count.
                        mDT_DT = .Item("DAUS").Total - .Item("DIAST").Total
                        mDT_DT = IIf(mDT_DT < 0, 0, mDT_DT)
                        ' The checks run in order and a later match overwrites an earlier one; a
                        ' key matching none of them leaves Total at its prior value.
                        If Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                            .Item("40B").Total = 325
                        End If
                        If Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187" Then
                            .Item("40B").Total = 325
                        End If
                        If Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Then
                            .Item("40B").Total = 400
                        End If
                        If mTRABAJADOR.ClavePuesto.Trim = "018332" Then
                            .Item("40B").Total = 400
                        End If
                        If mTRABAJADOR.ClavePuesto.Trim = "0122187" Then
                            .Item("40B").Total = 325
                        End If
                        ' Repeats the five position conditions so only keys that received a fixed
                        ' amount can lose it.
                        If Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" _
                        Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187" Or mTRABAJADOR.ClavePuesto.Trim = "018332" Or _
                   mTRABAJADOR.ClavePuesto.Trim = "0122187" Then
                            ' Position "32100" with DAUS 2 and DIAST 2 keeps 400; with DAUS 3 the
                            ' excess is 1 and Total drops to 0.
                            If mDT_DT > 0 Then
                                .Item("40B").Total = 0
                            End If
                        End If
                    End If

                    ' Fully taxable whether the amount was captured or computed.
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End With

            Catch er As Exception
                MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " + er.Message)
            End Try
            Return Nothing
        End Function
        'Premio Asistencia
        Public Overloads Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            ' Mirrors p_40_PremioPuntualidad with concept 41 and the PremioAsistencia parameters,
            ' including the same UMA or minimum-wage choice and the DNOM-based cap.
            Try
                Dim mUMAValor, mMinValor, mBaseCalculoUMA, mDiasNorm As Double

                With mTRABAJADOR
                    'Se realiza formula para tomar en cuenta campo APLICA UMA
                    mUMAValor = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mMinValor = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mDiasNorm = mCONCEPTOS("DNOM").Total
                    '----------------------------------------------------------------------------
                    mBaseCalculoUMA = mUMAValor * mDiasNorm

                    With mCONCEPTOS("41")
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
                                    .Total = mUMAValor * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                                ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                    .Total = gPARAMS02.PremioAsistenciaCc
                                End If
                            Else
                                ' For non-"C" workers this method tries the 15-day Sc amount
                                ' before the per-day Sp rate, the reverse of the order in
                                ' p_40_PremioPuntualidad.
                                If gPARAMS02.PremioAsistenciaSc > 0 Then
                                    .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                                ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                    .Total = mUMAValor * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                                End If
                            End If
                            ' Only computed totals are capped; captured totals from the branch
                            ' above pass through unchanged.
                            If .Total >= mBaseCalculoUMA Then
                                .Total = mBaseCalculoUMA
                            End If
                        End If

                        .Exento = 0
                        .Gravado = .Total - .Exento
                    End With
                End With

            Catch er As Exception
                MessageBox.Show("p_41_PremioAsistencia : " + er.Message)
            End Try
            ' Explicitly returns Nothing from the untyped function; callers get no value back.
            Return Nothing
        End Function
#End Region

    End Class
End Namespace
