' Computes individual payroll perception concepts for one worker and period by reading captured
' amounts (Capturado, Cap1 to Cap3) or parameters from gPARAMS02, then writing Total, Exento and
' Gravado on entries of the shared mCONCEPTOS collection. Several methods also add their amount to
' the running accumulators PGR1 or PGR2 in that same collection, so calling one twice for a period
' adds it twice. Day counts such as DNOM, DVIG, DAUS, DPEND and DIAST are read from the collection
' and must already hold this period's values. Aguinaldo and PTU cap their exempt part with a
' multiple of GetSalarioMinimo_ and record it in EX30 or EX31. Each method catches any exception,
' shows it in a message box and skips its remaining steps without rethrowing.
Imports LORVAVEX.ESPIRIT.BASEDEDATOSCompartida
Imports LORVAVEX.ESPIRIT.CONTPAQ
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CRYSTAL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Bonus 29 is rebuilt from scratch on each call: Total is reset, then takes Cap1 only when
    ''' captured, so an uncaptured bonus is 0. The whole amount is taxable and is added to PGR1.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPER As CLS_PERIODO
                mPER = mPERIODO
                ' The reset keeps a value from a previous call from leaking into this period when
                ' the concept is not captured.
                .Item("29").Total = 0

                If mCONCEPTOS.Item("29").Capturado = True Then
                    .Item("29").Total = .Item("29").Cap1


                End If
                ' PGR1 receives the full Total because Exento is fixed at 0 just below.
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function
    '*****************************************************************************
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try


            With mCONCEPTOS
                Dim mPER As CLS_PERIODO
                mPER = mPERIODO
                ' Same pattern as p_29_BONO_ for key 29B: reset, take Cap1 if captured, add all of
                ' it to PGR1 as taxable.
                .Item("29B").Total = 0

                If mCONCEPTOS.Item("29B").Capturado = True Then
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
    ''' Writes to the same key "29" as p_29_BONO_ but does not reset Total first. The first non-zero
    ''' of Cap1, Cap2 and Cap3 wins. If all three are 0, Total keeps whatever it already held and
    ''' that value is still added to PGR1. If both this method and p_29_BONO_ run for one period,
    ''' PGR1 receives concept 29 twice.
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
    '*****************************************************************************
    '30) AGUINALDO
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Exempt ceiling for this call, reduced by what EX30 has already exempted this year.
        Dim mSM As Double

        Try
            'Se paga en el mes, sino es capturado
            If mCONCEPTOS.Item("30").Capturado = True Then
                ' Cap1 is read as a number of days and multiplied by the daily salary. Cap2 is
                ' read as a ready amount. Example: Cap1 = 15 with SueldoDiario = 200 gives Total =
                ' 3000.
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2

                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                ' When not captured, Cap1 is still treated as days, so the same formula as the
                ' first captured branch applies.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario

            End If


            ' Example: if GetSalarioMinimo_ returns 100, the base ceiling is 3000. With
            ' EX30.AcumuladoAnual = 1000, mSM becomes 2000.
            mSM = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            mSM = mSM - mANUALES.Item("EX30").AcumuladoAnual

            ' Once the yearly exemption is used up, the ceiling is clamped to 0, which makes the
            ' whole aguinaldo taxable.
            mSM = IIf(mSM < 0, 0, mSM)

            ' Continuing the example, Total 3000 > 2000, so EX30 = Exento = 2000, Gravado = 1000
            ' and PGR2 grows by 1000. Only the taxable part reaches PGR2.
            If mCONCEPTOS.Item("30").Total > mSM Then
                mCONCEPTOS.Item("EX30").Total = mSM
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total

                mCONCEPTOS.Item("30").Exento = mSM
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento

            Else
                ' At or under the ceiling, everything is exempt, so PGR2 is increased by 0 and
                ' Gravado is 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total

                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Per-period accrual of aguinaldo. It sets only Total (and Cap1 when not captured) and does
    ''' not touch Exento, Gravado, EX30 or the PGR accumulators. mFactor stays 0 when no matching
    ''' row is found, which yields a Total of 0.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mFactor As Double
        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc
                Dim mPER As CLS_PERIODO
                mTRAB = mTRABAJADOR
                mPER = mPERIODO
                ' Despite its name, this holds the number of days in the month of the period's
                ' start date. It is used only to test for a 31-day month.
                Dim mDiasDelAño As Integer = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
                'Se paga en el mes, sino es capturado
                If mCONCEPTOS.Item("30").Capturado = True Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1
                Else
                    Dim mAguinaldoDias As Integer = 0
                    ' One extra day is added only when all five conditions hold: the month has 31
                    ' days, the category starts with Q, the period ends the month, the worker type
                    ' starts with C, and PagoConfianza is set. VB And evaluates every operand.
                    If mDiasDelAño = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin = True And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then mAguinaldoDias = 1
                    ' Completed years plus one: hired in December with the period ending the next
                    ' January gives 0 + 1 = 1.
                    Dim mAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' Single quotes in the worker type are doubled so they cannot break the
                    ' DataTable filter expression. Seniority is compared as a quoted value. Only
                    ' the first matching row is used.
                    Dim mRow() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAntiguedad & "'")
                    If mRow.Length > 0 Then
                        Dim mDiasAguinaldo As Integer = CInt(mRow(0).Item("dias_aguinaldo"))
                        ' Dividing with / gives a Double even from two integers. Example: 15 days
                        ' gives 15/365 ≈ 0.0411.
                        mFactor = mDiasAguinaldo / 365
                    End If
                    ' Cap1 is overwritten with the factor, so after this call it no longer holds a
                    ' captured value.
                    mCONCEPTOS.Item("30").Cap1 = mFactor
                    ' Example: factor 15/365, DNOM 15, DPEND 0, extra day 1 and SueldoDiario 365
                    ' give 15/365 × 16 × 365 = 240.
                    mCONCEPTOS.Item("30").Total = mFactor * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + mAguinaldoDias) * mTRAB.SueldoDiario
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try

    End Function
    '*****************************************************************************
    '31) PARTICIPACION DE UTILIDADES DE EMPRESAS (PTU)
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Exempt ceiling for PTU, equal to 15 times the value from GetSalarioMinimo_.
        Dim mSalMin As Double

        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO
            Dim mCON As CLS_COLLECTION_CONCEPTOS

            mTRAB = mTRABAJADOR
            mPER = mPERIODO
            mCON = mCONCEPTOS

            'Se paga en el mes, sino es capturado
            If mCON.Item("31").Capturado = True Then
                ' The first non-zero of Cap1, Cap2 and Cap3 is used. When the concept is not
                ' captured, Total is left unchanged and still goes through the exemption split
                ' below.
                If mCON.Item("31").Cap1 <> 0 Then
                    mCON.Item("31").Total = mCON.Item("31").Cap1
                ElseIf mCON.Item("31").Cap2 <> 0 Then
                    mCON.Item("31").Total = mCON.Item("31").Cap2
                ElseIf mCON.Item("31").Cap3 <> 0 Then
                    mCON.Item("31").Total = mCON.Item("31").Cap3

                Else
                    mCON.Item("31").Total = 0
                End If
            End If

            ' Unlike p_30_AGUINALDO_, no yearly accumulated exemption is subtracted here, so each
            ' call gets the full ceiling.
            mSalMin = GetSalarioMinimo_(mTRAB, mPER) * 15

            'ExentoPTU
            If mCON.Item("31").Total > mSalMin Then
                mCON.Item("EX31").Total = mSalMin
                mCON.Item("PGR2").Total += mCON.Item("31").Total - mCON.Item("EX31").Total

                mCON.Item("31").Exento = mSalMin
                mCON.Item("31").Gravado = mCON.Item("31").Total - mCON.Item("31").Exento

            Else
                mCON.Item("EX31").Total = mCON.Item("31").Total
                mCON.Item("PGR2").Total += mCON.Item("31").Total - mCON.Item("EX31").Total

                mCON.Item("31").Exento = mCON.Item("31").Total
                mCON.Item("31").Gravado = mCON.Item("31").Total - mCON.Item("31").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes Cap1 when captured; otherwise Total keeps its prior value. In either case the amount
    ''' is added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                'Capturado
                If mCONCEPTOS.Item("31A").Capturado = True Then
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
    '*****************************************************************************
    '32) Gratificación por Retiro
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Retirement bonus: Cap1 is preferred over Cap2, and 0 is used if both are 0. It is summed
        ' into PGR2 rather than PGR1 and is fully taxable.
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
    ''' Punctuality bonus. It writes only to concept 40 and does not add to PGR1 or PGR2. The result
    ''' is capped at one minimum salary per paid day.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mDIAS As Double
        Dim mTRAB As CLS_TRABAJADORc
        Dim mSALMIN As Double, mSALFRO As Double
        Dim mTOTAL As Double
        Dim concepto As CLS_CONCEPTO

        'Sacar Salario Minimo de DA y Zona
        Try
            '******************************************
            mTRAB = mTRABAJADOR
            mSALMIN = gPARAMS02.SalarioMinimoDf
            mSALFRO = gPARAMS02.SalarioMinimoZona

            mDIAS = mCONCEPTOS.Item("DNOM").Total
            ' Ceiling = SalarioMinimoDf × DNOM days. Example: 100 × 15 = 1500.
            mTOTAL = mSALMIN * mDIAS
            concepto = mCONCEPTOS.Item("40")
            '******************************************
            'puntualidad por asistencia
            If concepto.Capturado = True Then
                If concepto.Cap1 <> 0 Then
                    concepto.Total = concepto.Cap1
                ElseIf concepto.Cap2 <> 0 Then
                    concepto.Total = concepto.Cap2
                ElseIf concepto.Cap3 <> 0 Then
                    concepto.Total = concepto.Cap3
                Else
                    concepto.Total = 0
                End If
            Else
                ' For category C, the rate-based Cp is checked before the fixed Cc amount. For
                ' other categories, Sp is checked before Sc. If no parameter is positive, Total
                ' keeps its prior value.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    If gPARAMS02.PremioPuntualidadCp > 0 Then
                        ' Example: SalarioMinimoDf 100, Cp 0.1, DVIG 15, DAUS 1 gives 100 × 0.1 ×
                        ' 14 = 140.
                        concepto.Total = mSALMIN * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                    ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                        concepto.Total = gPARAMS02.PremioPuntualidadCc
                    End If
                Else
                    If gPARAMS02.PremioPuntualidadSp > 0 Then
                        concepto.Total = mSALMIN * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                    ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                        ' Sc is a fortnightly amount prorated by days worked. Example: 300 / 15 ×
                        ' 14 = 280.
                        concepto.Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                    End If
                End If
            End If

            ' This zeroing runs after the captured branch as well, so a captured amount is also
            ' discarded for this company and worker type.
            If mTRAB.ClaveCompania.Trim = "007" And mTRAB.TipoTrabajador.Trim = "COC" Then
                concepto.Total = 0

            End If
            '*******************************************
            If concepto.Total >= mTOTAL Then
                concepto.Total = mTOTAL
            End If

            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
            '**************************************************
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    'Premio de puntualidad A
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Number of absences beyond DIAST, floored at 0. A positive value removes the premium for
        ' the listed company 001 positions.
        Dim mTOTAL As Double

        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc
                mTRAB = mTRABAJADOR

                'Se paga en el mes, sino es capturado
                If mCONCEPTOS.Item("40B").Capturado = True Then
                    ' When not captured, Total starts from whatever it already held. It is
                    ' replaced only if a company/position rule below matches.
                    mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                Else
                    mTOTAL = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                    mTOTAL = IIf(mTOTAL < 0, 0, mTOTAL)

                    ' Mid(…, 1, n) compares the first n characters of the trimmed position key.
                    ' The 188, 187, 32 and 0122187 prefixes cannot overlap, so at most one amount
                    ' applies.
                    If mTRAB.ClaveCompania.Trim = "001" And Mid(mTRAB.ClavePuesto.Trim, 1, 3) = "188" Then
                        'Mantenimiento
                        mCONCEPTOS.Item("40B").Total = 300
                    End If
                    If mTRAB.ClaveCompania.Trim = "001" And Mid(mTRAB.ClavePuesto.Trim, 1, 3) = "187" Then
                        'Almacen
                        mCONCEPTOS.Item("40B").Total = 200

                    End If
                    If mTRAB.ClaveCompania.Trim = "001" And Mid(mTRAB.ClavePuesto.Trim, 1, 2) = "32" Then
                        'Clientes
                        mCONCEPTOS.Item("40B").Total = 200
                    End If
                    If mTRAB.ClaveCompania.Trim = "001" And Mid(mTRAB.ClavePuesto.Trim, 1, 7) = "0122187" Then
                        mCONCEPTOS.Item("40B").Total = 200
                    End If

                    ' This absence check must come after the amount rules, because it overrides
                    ' them. Example: position 188…, DAUS 2, DIAST 1 gives mTOTAL 1, so Total
                    ' becomes 0. With DAUS 1 it stays at 300.
                    If mTRAB.ClaveCompania.Trim = "001" And (Mid(mTRAB.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRAB.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTRAB.ClavePuesto.Trim, 1, 3) = "187" Or Mid(mTRAB.ClavePuesto.Trim, 1, 7) = "0122187") Then
                        'Clientes sin descansos | Mantenimiento | Almacen

                        If mTOTAL > 0 Then mCONCEPTOS.Item("40B").Total = 0

                    End If
                    ' Applies to a different company than the rules above, so it never conflicts
                    ' with them.
                    If mTRAB.ClaveCompania.Trim = "005" And mTRAB.ClaveSucursal.Trim = "012" And Mid(mTRAB.ClavePuesto.Trim, 1, 3) = "188" Then
                        'Premio puntualidad
                        mCONCEPTOS.Item("40B").Total = 100
                    End If
                End If

                ' PGR1 receives the final amount, including a captured one.
                .Item("PGR1").Total += .Item("40B").Total
                mCONCEPTOS.Item("40B").Exento = 0
                mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try

    End Function
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mDIAS As Double
        Dim mTRAB As CLS_TRABAJADORc
        Dim mSALMIN As Double, mSALFRO As Double
        Dim mTOTAL As Double
        Dim concepto As CLS_CONCEPTO

        Try
            'Sacar Salario Minimo de DA y Zona
            '******************************************
            mTRAB = mTRABAJADOR
            mSALMIN = gPARAMS02.SalarioMinimoDf
            mSALFRO = gPARAMS02.SalarioMinimoZona

            mDIAS = mCONCEPTOS.Item("DNOM").Total
            mTOTAL = mSALMIN * mDIAS
            concepto = mCONCEPTOS.Item("41")
            '******************************************
            'Premio de asistencia
            If concepto.Capturado = True Then
                If concepto.Cap1 <> 0 Then
                    concepto.Total = concepto.Cap1
                ElseIf concepto.Cap2 <> 0 Then
                    concepto.Total = concepto.Cap2
                ElseIf concepto.Cap3 <> 0 Then
                    concepto.Total = concepto.Cap3

                Else
                    concepto.Total = 0
                End If
            Else
                'Premio de asistencia
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    If gPARAMS02.PremioAsistenciaCp > 0 Then
                        concepto.Total = mSALMIN * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                    ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                        concepto.Total = gPARAMS02.PremioAsistenciaCc
                    End If
                Else
                    If gPARAMS02.PremioAsistenciaSc > 0 Then
                        ' Example: Sc 300 with DVIG 15 and DAUS 0 gives 300 / 15 × 15 = 300.
                        concepto.Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                    ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                        concepto.Total = mSALMIN * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                    End If
                End If
            End If

            If mTRAB.ClaveCompania.Trim = "007" And mTRAB.TipoTrabajador.Trim = "COC" Then
                concepto.Total = 0

            End If
            '*******************************************
            If concepto.Total >= mTOTAL Then
                concepto.Total = mTOTAL
            End If

            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
            '**************************************************
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function
    'Premio de asistencia A
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc
                Dim mPERIODO_ As CLS_PERIODO

                mTRAB = mTRABAJADOR
                mPERIODO_ = mPERIODO
                'Se paga en el mes, sino es capturado
                If mCONCEPTOS.Item("41A").Capturado = True Then
                    ' When captured, Cap2 takes priority over Cap1. When not captured, Total keeps
                    ' its prior value, and month-end amounts below are added on top.
                    If mCONCEPTOS.Item("41A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap2
                    Else
                        mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap1
                    End If
                End If

                ' For company 012 at month end only, characters 5 to 7 of the position key select
                ' an extra amount that is added, not assigned. Example: a position whose
                ' characters 5 to 7 are 610 adds 150 to a captured 200, giving 350. A key shorter
                ' than 5 characters matches none.
                If mTRAB.ClaveCompania.Trim = "012" And mPERIODO_.IsMesFin = True Then
                    If Mid(mTRAB.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRAB.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRAB.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total = .Item("41A").Total + 100
                    End If
                    If Mid(mTRAB.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRAB.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total = .Item("41A").Total + 150
                    End If
                    If Mid(mTRAB.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRAB.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTRAB.ClavePuesto.Trim, 5, 3) = "616" Or Mid(mTRAB.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTRAB.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRAB.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total = .Item("41A").Total + 80
                    End If
                End If
                ' Concept 53E is set to the same final amount, so it always mirrors 41A after this
                ' call.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try

    End Function

End Class
