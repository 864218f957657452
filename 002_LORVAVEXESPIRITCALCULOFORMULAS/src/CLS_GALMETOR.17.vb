' Payroll formulas for one worker and period. Each public function reads a named concept from the
' concepts collection and sets its Total, either from captured values (Capturado, Cap1 to Cap3) or
' from a computed rule. It then splits that Total into Exento and Gravado. Several functions also
' add the taxable part to the shared accumulators PGR1 or PGR2 in the same collection, so each
' should run once per calculation, after those accumulators are initialised and before anything
' reads them. Exceptions are shown in a message box and not rethrown, which can leave the
' collection partly updated.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CONCEPTOS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Imports LORVAVEX.ESPIRIT.CONCEPTOS
Imports LORVAVEX.ESPIRIT.NOMINA

Partial Public Class CLS_GALMETOR
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Total is reset to zero first, so an uncaptured concept contributes nothing. The captured
    ''' Cap1 is added in full to PGR1 and treated as fully taxable.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim P As CLS_PERIODO = mPERIODO

                .Item("27E").Total = 0
                If .Item("27E").Capturado Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("27E").Total

                .Item("27E").Exento = 0.0#
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento

            End With

        Catch ex As Exception : MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as p_27E_UTILES_ESCOLARES_ for concept 28: captured Cap1 or zero, added to
    ''' PGR1, fully taxable.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim P As CLS_PERIODO = mPERIODO

                .Item("28").Total = 0
                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("28").Total

                .Item("28").Exento = 0.0#
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

            End With

        Catch ex As Exception : MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same reset-then-capture pattern, but the amount goes to PGR2 rather than PGR1.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim P As CLS_PERIODO = mPERIODO

                .Item("29").Total = 0
                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If

                .Item("PGR2").Total = .Item("PGR2").Total + .Item("29").Total

                .Item("29").Exento = 0.0#
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With

        Catch ex As Exception : MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured Cap1 or zero, added to PGR1 and fully taxable.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim P As CLS_PERIODO = mPERIODO

                .Item("29B").Total = 0
                If .Item("29B").Capturado Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("29B").Total

                .Item("29B").Exento = 0.0#
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento

            End With

        Catch ex As Exception : MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Writes the same concept 29 as p_29_BONO_, but it takes the first nonzero of Cap1, Cap2 and
    ''' Cap3 regardless of Capturado, and it adds to PGR1 instead of PGR2. If all three are zero,
    ''' Total is not reset and keeps whatever value it already held, and that value is then added to
    ''' PGR1.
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

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("29").Total

                .Item("29").Exento = 0.0#
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With

        Catch ex As Exception : MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function

    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
      Try
            With mCONCEPTOS

                ' When captured, Cap1 is a number of days multiplied by the daily salary, and Cap2
                ' is a direct amount used only when Cap1 is zero. When not captured, Cap1 is still
                ' read as days.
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

                ' The exemption ceiling is 30 times SalarioMinimoZona, reduced below by what EX30
                ' has already accumulated this year. Example: a zone wage of 100 gives 3000, and
                ' with 1000 already exempt, 2000 remains.
                Dim E_EXENTO As Double = gPARAMS02.SalarioMinimoZona * 30


                'EL MES DE DICIEMBRE EL EXCENTO A 30 DIAS DE SMZ
                If CStr(E_EXENTO) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    ' Reached when the accumulated exemption, formatted as text, matches the full
                    ' 30-day ceiling, so no exemption remains.
                    E_EXENTO = 0
                Else
                    E_EXENTO = E_EXENTO - mANUALES.Item("EX30").AcumuladoAnual
                End If

                ' A zero or negative remainder becomes 0.01. Once the ceiling is used up, at most
                ' one cent of any further bonus is exempt and the rest is taxed.
                E_EXENTO = IIf(E_EXENTO <= 0, 0.01, E_EXENTO)

                ' Example with 2000 remaining: a bonus of 2500 puts 2000 in EX30 and Exento and
                ' adds 500 to PGR2 as Gravado. A bonus of 1500 is wholly exempt and adds nothing
                ' to PGR2.
                If .Item("30").Total > E_EXENTO Then
                    .Item("EX30").Total = E_EXENTO
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = E_EXENTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With

        Catch ex As Exception : MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unlike p_30_AGUINALDO_, the 30-day exemption ceiling here is not reduced by annual
    ''' accumulations, and nothing is added to PGR2. The split is written only to concept 30 and to
    ''' EX30.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mT As CLS_TRABAJADORc = mTRABAJADOR
                Dim P As CLS_PERIODO = mPERIODO

                Dim DIAS_DEL_AGUINALDO As Integer
                Dim CONFIANZA As Integer


                Dim DIAS_MES As Integer
                Dim F_AGUINALDO As Double


                Dim E_UMA As Double
                Dim E_UMA30 As Double


                E_UMA = gPARAMS02.SalarioMinimoZona
                E_UMA30 = E_UMA * 30


                ' Days in the month of the period's start date. This value is only used to decide
                ' the extra day below.
                DIAS_MES = DateTime.DaysInMonth(Year(P.FechaInicial), Month(P.FechaInicial))

                If .Item("30").Capturado Then

                    ' A captured Cap1 is taken as the amount itself, not as days as in
                    ' p_30_AGUINALDO_.
                    .Item("30").Total = .Item("30").Cap1
                    ' The amount is exempt up to 30 times the wage. When the two are equal, the
                    ' Else branch runs and gives the same full exemption with Gravado zero.
                    If E_UMA30 > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = E_UMA30
                        .Item("30").Gravado = .Item("30").Total - E_UMA30
                    End If


                    .Item("EX30").Total = .Item("30").Exento
                Else
                    CONFIANZA = 0
                    ' One extra day is added only when every condition holds: a 31-day month, a
                    ' period category starting with Q, a period that closes its month, a worker
                    ' type starting with C, and PagoConfianza enabled.
                    If DIAS_MES = 31 And Mid(P.Categoria, 1, 1) = "Q" And P.IsMesFin And Mid(mT.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                        CONFIANZA = 1
                    End If


                    ' Completed years counted by anniversaries, plus one. A worker hired in
                    ' December and paid the next January gets 1.
                    Dim AXTIG As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1


                    ' Looks up the table row for the worker type and the seniority year. Both
                    ' values are compared as quoted text inside the filter expression.
                    Dim DRSF() As Data.DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AXTIG & "'")


                    ' With no matching row, F_AGUINALDO stays at its default of zero, so Total
                    ' becomes zero. The factor spreads the yearly bonus days over 365 calendar
                    ' days.
                    If DRSF.Length > 0 Then
                        DIAS_DEL_AGUINALDO = CInt(DRSF(0)("dias_aguinaldo"))
                        F_AGUINALDO = DIAS_DEL_AGUINALDO / 365
                    End If


                    ' Cap1 is overwritten with the daily factor, replacing any earlier value, so
                    ' later readers of Cap1 see the factor rather than days or an amount.
                    .Item("30").Cap1 = F_AGUINALDO


                    ' Example: 15 bonus days give 15/365 ≈ 0.0411. With DNOM 15, DPEND 0 and the
                    ' extra day, that covers 16 days, and at a daily salary of 500 the Total is
                    ' about 328.77. That is below a ceiling of 3000, so it is fully exempt.
                    .Item("30").Total = F_AGUINALDO * (.Item("DNOM").Total + .Item("DPEND").Total + CONFIANZA) * mTRABAJADOR.SueldoDiario
                    If E_UMA30 > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = E_UMA30
                        .Item("30").Gravado = .Item("30").Total - E_UMA30
                    End If

                    .Item("EX30").Total = .Item("30").Exento
                End If


            End With

        Catch ex As Exception : MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, Total is the first nonzero of Cap1, Cap2 and Cap3, or zero. When not
    ''' captured, Total is left as already set and only its split is recomputed.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mT As CLS_TRABAJADORc = mTRABAJADOR
                Dim P As CLS_PERIODO = mPERIODO

                If mCONCEPTOS.Item("31").Capturado Then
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

                ' The exemption is 15 times the minimum wage returned by GetSalarioMinimo_ for
                ' this worker and period. Example: at 100 a day the limit is 1500, so a payment of
                ' 2000 puts 1500 in EX31 and adds 500 to PGR2, while a payment of 1200 is fully
                ' exempt.
                Dim F_EXENTO As Double = GetSalarioMinimo_(mT, P) * 15
                If .Item("31").Total > F_EXENTO Then
                    .Item("EX31").Total = F_EXENTO
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = F_EXENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If

            End With

        Catch ex As Exception : MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When not captured, Total is not reset, and whatever value it holds is added to PGR1. The
    ''' whole amount is taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("31A").Total

                .Item("31A").Exento = 0.0#
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With

        Catch ex As Exception : MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured amount uses Cap1, falls back to Cap2, and is otherwise zero; Cap3 is not read.
    ''' The full amount goes to PGR2 and is taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

                .Item("PGR2").Total = .Item("PGR2").Total + .Item("32B").Total

                mCONCEPTOS.Item("32B").Exento = 0.0#
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With

        Catch ex As Exception : MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "INCENTIVOS"

    ''' <summary>
    ''' A captured value wins outright and is not capped. Otherwise the amount comes from gPARAMS02
    ''' rates chosen by the worker's CategoriaFactor. Nothing is added to PGR1 or PGR2 here, and the
    ''' whole Total is marked taxable.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim fob As CLS_CONCEPTO
            Dim MT As CLS_TRABAJADORc = mTRABAJADOR

            Dim SMD As Double = gPARAMS02.SalarioMinimoDf
            Dim SMG As Double = gPARAMS02.SalarioMinimoZona

            Dim DT As Double = mCONCEPTOS.Item("DNOM").Total

            ' This value is used only as an upper limit on the computed Total, not as the exempt
            ' part: the SalarioMinimoDf wage times the DNOM days.
            Dim EXENTO As Double = SMD * DT

            With mCONCEPTOS
                fob = .Item("40")
                If fob.Capturado Then
                    If fob.Cap1 <> 0 Then
                        fob.Total = fob.Cap1
                    ElseIf fob.Cap2 <> 0 Then
                        fob.Total = fob.Cap2
                    ElseIf fob.Cap3 <> 0 Then
                        fob.Total = fob.Cap3
                    Else
                        fob.Total = 0
                    End If

                Else

                    ' For category C, the per-day rate Cp (a multiple of SMD for each day worked,
                    ' DVIG minus DAUS) takes priority over the fixed amount Cc. If neither is
                    ' positive, Total keeps its previous value.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            fob.Total = SMD * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then

                            fob.Total = gPARAMS02.PremioPuntualidadCc
                        End If

                    Else

                        ' Other categories try the rate Sp over SMD per worked day first.
                        ' Otherwise Sc is treated as a 15-day amount prorated by worked days.
                        ' Example: Sc 300 with DVIG 15 and DAUS 1 gives 300/15*14 = 280.
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            fob.Total = SMD * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            fob.Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If

                    End If

                    ' Example: SMD 100 and DNOM 15 cap the bonus at 1500. An Sp rate of 0.1 over
                    ' 14 worked days gives 140, which passes unchanged.
                    If fob.Total >= EXENTO Then fob.Total = EXENTO

                End If
                fob.Exento = 0
                fob.Gravado = fob.Total - fob.Exento
            End With

        Catch ex As Exception : MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets fixed amounts by company and position-code prefix. Later assignments override earlier
    ''' ones, and workers matching no rule keep whatever Total the concept already held. The result
    ''' is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                Dim MT As CLS_TRABAJADORc = mTRABAJADOR
                Dim DIF As Double

                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else

                    ' Absence days in excess of DIAST, clamped at zero. Any positive excess
                    ' cancels the amount for the company 001 positions below.
                    DIF = .Item("DAUS").Total - .Item("DIAST").Total
                    DIF = IIf(DIF < 0, 0, DIF)

                    If MT.ClaveCompania.Trim = "001" And Mid(MT.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 300
                    End If

                    If MT.ClaveCompania.Trim = "001" And Mid(MT.ClavePuesto.Trim, 1, 3) = "187" Then
                        .Item("40B").Total = 200
                    End If

                    If MT.ClaveCompania.Trim = "001" And Mid(MT.ClavePuesto.Trim, 1, 2) = "32" Then
                        .Item("40B").Total = 200
                    End If

                    ' Example: company 001, a position starting with 188, DAUS 2 and DIAST 0 give
                    ' DIF 2, so the 300 set above drops to 0. With DAUS equal to DIAST it stays
                    ' 300.
                    If MT.ClaveCompania.Trim = "001" And (Mid(MT.ClavePuesto.Trim, 1, 3) = "188" Or Mid(MT.ClavePuesto.Trim, 1, 2) = "32" Or Mid(MT.ClavePuesto.Trim, 1, 3) = "187") Then
                        If DIF > 0 Then
                            .Item("40B").Total = 0
                        End If
                    End If

                    ' This rule runs after the absence check, so its 100 is paid regardless of
                    ' DIF.
                    If MT.ClaveCompania.Trim = "005" And MT.ClaveSucursal.Trim = "012" And Mid(MT.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 100
                    End If

                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("40B").Total

                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With

        Catch ex As Exception : MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Built like p_40_PremioPuntualidad but with the PremioAsistencia parameters. A computed
    ''' amount is capped at SMD times DNOM. The result is fully taxable and not added to any
    ''' accumulator.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim fob As CLS_CONCEPTO
            Dim MT As CLS_TRABAJADORc = mTRABAJADOR

            Dim SMD As Double = gPARAMS02.SalarioMinimoDf
            Dim SMG As Double = gPARAMS02.SalarioMinimoZona

            Dim DT As Double = mCONCEPTOS.Item("DNOM").Total

            Dim EXENTO As Double = SMD * DT

            With mCONCEPTOS
                fob = .Item("41")
                If fob.Capturado Then
                    If fob.Cap1 <> 0 Then
                        fob.Total = fob.Cap1
                    ElseIf fob.Cap2 <> 0 Then
                        fob.Total = fob.Cap2
                    ElseIf fob.Cap3 <> 0 Then
                        fob.Total = fob.Cap3
                    Else
                        fob.Total = 0
                    End If
                Else

                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            fob.Total = SMD * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            fob.Total = gPARAMS02.PremioAsistenciaCc
                        End If

                    Else

                        ' For non-C categories the order is reversed from p_40_PremioPuntualidad:
                        ' the 15-day amount Sc is tried before the per-day rate Sp, so Sp applies
                        ' only when Sc is not positive.
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            fob.Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)

                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            fob.Total = SMD * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)

                        End If

                    End If

                    If fob.Total >= EXENTO Then
                        fob.Total = EXENTO
                    End If

                End If
                fob.Exento = 0
                fob.Gravado = fob.Total - fob.Exento
            End With

        Catch ex As Exception : MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function

#End Region

End Class
