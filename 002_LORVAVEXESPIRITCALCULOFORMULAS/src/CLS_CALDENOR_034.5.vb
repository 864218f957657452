' Computes the payroll concepts for fuel, transport, school supplies, funeral aid, bonuses,
' year-end bonus, profit sharing, special and retirement gratuities, and punctuality awards. Each
' method reads and writes entries of a shared CLS_COLLECTION_CONCEPTOS keyed by concept code. Each
' method sets Total, then splits it into Exento and Gravado, and most add the taxable amount into
' the PGR1 or PGR2 accumulators. Because of that, the accumulators are only right if they are
' reset before the batch and each method runs once per worker and period. Errors are shown in a
' MessageBox and swallowed, so the caller gets no signal and later methods still run on whatever
' values were left.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_NOMINAS
Imports LORVAVEX.ESPIRIT.MOD_SINDICATO
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CALDENOR_034
    Implements I_FORMULARIO
    ''' <summary>
    ''' When 27B is captured, Total takes Cap1. Otherwise Total is not reset here and keeps whatever
    ''' value the entry already held, and that value is still added to PGR1. The whole amount is
    ''' treated as taxable (Exento 0, Gravado equal to Total).
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado = True Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If

                .Item("PGR1").Total += .Item("27B").Total

                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function


    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Zeroing first means a concept that is not captured contributes nothing to PGR1
                ' and reports zero Gravado.
                .Item("27D").Total = 0
                If .Item("27D").Capturado = True Then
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
    ''' Same pattern as 27D: reset, take Cap1 if captured, add to PGR1, fully taxable.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27E").Total = 0
                If .Item("27E").Capturado = True Then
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
    ''' Same pattern for concept 28: reset, take Cap1 if captured, add to PGR1, fully taxable.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("28").Total = 0
                If .Item("28").Capturado = True Then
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
    ''' Same reset-and-capture pattern for concept 29, whose Total is added to PGR1 as fully
    ''' taxable.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29").Total = 0
                If .Item("29").Capturado = True Then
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
    ''' Same reset-and-capture pattern for 29B, added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29B").Total = 0
                If .Item("29B").Capturado = True Then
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
    ''' Writes the same concept 29 as p_29_BONO_, but ignores Capturado and takes the first nonzero
    ''' of Cap1, Cap2, Cap3. If all three are zero, Total is left as it was rather than cleared.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Overridable, so a derived calculator can replace the year-end bonus rule. It needs mANUALES
    ''' to hold EX30 with the exemption already used this year.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            ' When captured, a nonzero Cap1 is a number of days priced at SueldoDiario, and Cap2
            ' is a direct amount. When not captured, Cap1 is still read as days.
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

            ' The annual exemption ceiling is 30 days of either the daily UMA or the minimum wage,
            ' chosen by the concept's Exento_UMA flag.
            Dim mEXENTO30 As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            ' Comparing the string forms means an exemption already fully used gives exactly zero
            ' remaining. Otherwise the used part is subtracted, and the next line clamps any
            ' negative result to zero.
            If CStr(mEXENTO30) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                mEXENTO30 = 0
            Else
                mEXENTO30 = mEXENTO30 - mANUALES.Item("EX30").AcumuladoAnual
            End If
            mEXENTO30 = IIf(mEXENTO30 <= 0, 0, mEXENTO30)

            ' Example: UMA_Diario 100 gives a ceiling of 3000; with 1000 accumulated, 2000
            ' remains. A Total of 2500 then gives EX30 2000, Exento 2000, Gravado 500, and PGR2
            ' grows by 500.
            If mCONCEPTOS.Item("30").Total > mEXENTO30 Then
                mCONCEPTOS.Item("EX30").Total = mEXENTO30
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mEXENTO30
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' Total fits within the remaining exemption, so all of it is exempt and PGR2 grows
                ' by zero.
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
    ''' Per-payroll version of the year-end bonus. It prorates the yearly bonus days over the days
    ''' paid in this period. Unlike p_30_AGUINALDO_, it does not add to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                Dim mEXENTO As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The cap here is the full 30 days reduced by what has already been accumulated
                ' this year, as in p_30_AGUINALDO_.
                Dim cExentoAno As Double = mEXENTO * 30 - mANUALES.Item("EX30").AcumuladoAnual
                ' Example: a daily value of 100 gives 3000; with 1200 already exempted this year,
                ' cExentoAno is 1800, and it never drops below zero.
                cExentoAno = IIf(cExentoAno <= 0, 0, cExentoAno)
                ' Days in the month of the period's start date. It is used only to decide the
                ' extra bonus day below.
                Dim diasPeriodo As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' A captured Cap1 is taken as the amount itself and split against the remaining
                ' annual exemption. EX30 mirrors the exempt part so it can be accumulated for
                ' later periods.
                If .Item("30").Capturado = True Then
                    .Item("30").Total = .Item("30").Cap1

                    If cExentoAno > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = cExentoAno
                        .Item("30").Gravado = .Item("30").Total - cExentoAno
                    End If

                    .Item("EX30").Total = .Item("30").Exento

                Else

                    Dim bono As Integer = 0

                    ' One extra day is paid only in a 31-day month, for a category starting with
                    ' Q, at month end, for a worker type starting with C, and when PagoConfianza
                    ' is on.
                    If diasPeriodo = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                        If gPARAMS02.PagoConfianza Then
                            bono = 1
                        End If
                    End If

                    Dim cAntiguedad As Integer
                    Dim mAguinaldo As DataRow()
                    Dim ValAguinaldo As Integer
                    Dim mFactor As Double

                    ' Completed years plus one. A worker hired late in one year stays in
                    ' seniority 1 until the first anniversary.
                    cAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                    ' Looks up the bonus-days row for the worker type and seniority. Single quotes
                    ' in the type are doubled so they cannot break the filter expression.
                    mAguinaldo = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & cAntiguedad & "'")

                    ' If no row matches, mFactor stays 0, so both the stored factor and the bonus
                    ' come out as zero.
                    If mAguinaldo.Length > 0 Then

                        ValAguinaldo = CInt(mAguinaldo(0)!dias_aguinaldo)
                        mFactor = ValAguinaldo / 365

                    End If

                    ' Cap1 is overwritten with the computed factor, so a later reader of Cap1 sees
                    ' the factor rather than captured input.
                    .Item("30").Cap1 = mFactor
                    ' Example: 15 bonus days gives 15/365 ≈ 0.0411. With DNOM 15, DPEND 0 and bono
                    ' 1 that is 16 × 0.0411 ≈ 0.6575 days, and at SueldoDiario 200 the Total is
                    ' about 131.51.
                    .Item("30").Total = (mFactor * (.Item("DNOM").Total + .Item("DPEND").Total + bono)) * mTRABAJADOR.SueldoDiario

                    ' When the cap equals Total, the Else branch gives the same result: all
                    ' exempt, Gravado 0.
                    If cExentoAno > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = cExentoAno
                        .Item("30").Gravado = .Item("30").Total - cExentoAno
                    End If

                    .Item("EX30").Total = .Item("30").Exento

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Profit-sharing payment. When captured, the first nonzero of Cap1, Cap2, Cap3 is used. When
    ''' not captured, Total keeps its existing value.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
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

                Dim mEXENTO31 As Double
                ' The exemption is 15 days of UMA or minimum wage for this payment alone; unlike
                ' the year-end bonus, no annual accumulation is subtracted.
                mEXENTO31 = IIf(.Item("31").Exento_UMA = True, CDbl(gPARAMS02.UMA_Diario * 15), CDbl(gPARAMS02.SalarioMinimoDf * 15))

                ' Example: UMA_Diario 100 gives 1500 exempt. A Total of 2000 puts 500 into PGR2
                ' and Gravado; a Total of 1200 is fully exempt.
                If .Item("31").Total > mEXENTO31 Then
                    .Item("EX31").Total = mEXENTO31
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = mEXENTO31
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Total takes Cap1; otherwise it keeps its prior value. The amount goes to PGR1
    ''' and is fully taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("31A").Capturado = True Then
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
    ''' Cap1, then Cap2, then zero when captured; the prior value is kept when not captured. Unlike
    ''' the other gratuities, the whole Total goes to PGR2 and is fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Punctuality award. It is fully taxable and is not added to PGR1 or PGR2 here.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mTRABAJADOR
                '-----------------------------------------------------------------
                '       PREMIO DE PUNTUALIDAD
                '-----------------------------------------------------------------
                Dim vUma As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim vUmaPtaje As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim vDiasNOm As Double = mCONCEPTOS.Item("DNOM").Total

                ' Ceiling for the computed award: one daily UMA or minimum wage per payroll day
                ' (DNOM).
                Dim vCalculoMax As Double = vUma * vDiasNOm

                With mCONCEPTOS.Item("40")

                    ' Captured amounts take the first nonzero of Cap1 to Cap3 and are not subject
                    ' to vCalculoMax.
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
                        ' Category C uses the Cp or Cc parameters, and all others use Sp or Sc.
                        ' Per-day rates are multiplied by the daily base and by days in force
                        ' minus absences. If no parameter is positive, Total keeps its prior
                        ' value.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = vUma * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = vUma * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                ' Sc is spread over 15 days. Example: Sc 150, DVIG 15, DAUS 2
                                ' gives 10 × 13 = 130.
                                .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If

                        ' Example: vUma 100 and DNOM 15 cap the award at 1500, so a computed 1800
                        ' becomes 1500.
                        If .Total >= vCalculoMax Then
                            .Total = vCalculoMax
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
    ''' Second punctuality award. When captured, Total is Cap1. Otherwise fixed amounts apply to
    ''' company "001" and certain job keys, and any other worker keeps the prior Total.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("40B").Capturado = True Then
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                    Else


                        ' Absence days net of DIAST, clamped at zero. Any positive remainder
                        ' cancels the award below.
                        Dim cDiasAusent As Double = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                        cDiasAusent = IIf(cDiasAusent < 0, 0, cDiasAusent)

                        ' The rules run in sequence, so when a job key matches more than one rule,
                        ' the last matching assignment wins.
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 325
                        End If
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "187" Then
                            mCONCEPTOS.Item("40B").Total = 325
                        End If
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 2) = "32" Then
                            mCONCEPTOS.Item("40B").Total = 400
                        End If
                        If .ClaveCompania.Trim = "001" And .ClavePuesto.Trim = "018332" Then
                            mCONCEPTOS.Item("40B").Total = 400
                        End If
                        If .ClaveCompania.Trim = "001" And .ClavePuesto.Trim = "0122187" Then
                            mCONCEPTOS.Item("40B").Total = 325
                        End If

                        ' Same set of job keys as above. Example: DAUS 2 and DIAST 2 leave 0 net
                        ' absences, so the award is kept; DAUS 3 would zero it.
                        If .ClaveCompania.Trim = "001" And (Mid(.ClavePuesto.Trim, 1, 3) = "188" Or Mid(.ClavePuesto.Trim, 1, 2) = "32" Or Mid(.ClavePuesto.Trim, 1, 3) = "187" Or .ClavePuesto.Trim = "018332" Or .ClavePuesto.Trim = "0122187") Then
                            If cDiasAusent > 0 Then
                                mCONCEPTOS.Item("40B").Total = 0
                            End If
                        End If

                    End If


                    ' The award is fully taxable and is not added to PGR1 or PGR2 here.
                    mCONCEPTOS.Item("40B").Exento = 0
                    mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function
End Class
