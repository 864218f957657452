' Computes individual payroll concepts (overtime, bonuses, back pay, holidays worked and similar)
' for one worker and one period, writing every result into the shared concept collection rather
' than returning it. Each method reads a concept's captured inputs (Capturado, Cap1, Cap2), sets
' its Total and then splits Total into Exento and Gravado, mostly by halving up to a cap of 5 or
' 10 times gPARAMS02.UMA_Diario. Most methods then add into running accumulator items such as
' "PGR1", "EX10", "EX17" and "EXEN" with "+=" style updates, so each method should run once per
' calculation or the accumulators double-count. Some methods read items other methods fill first:
' p_10C reads the Exento of "10", "17" and "18", and p_13 and p_16 read day counts such as "DVIG"
' and "DIASF". Any exception is shown in a message box and swallowed, leaving the collection
' partly updated.
Partial Public Class CLS_TELVEDEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Splits a holiday payment of Dias days at double the daily wage into exempt and taxable
    ''' parts, capping the exemption at 5 UMA per day and honouring the exemption already used
    ''' (AcumEx). The nExentos argument is ignored as passed because it is overwritten before use.
    ''' When Dias is zero or negative, every slot stays 0.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        ' Slots: 0 total, 1 exempt, 2 taxable, 3 running exempt after this payment; slot 4 is
        ' never written.
        Dim x(4) As Double
        Try
            With mPERIODO
                With mTRABAJADOR
                    If Dias > 0 Then
                        Dim Exen As Double
                        Dim UMA As Double = gPARAMS02.UMA_Diario
                        ' Rounds a fractional day count up to whole days for the cap: 2.5
                        ' truncates to 2, its remainder 0.5 is above 0, so nExentos becomes 3; an
                        ' exact 2 stays 2.
                        nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                        ' With UMA 100 and nExentos 3, the exemption cap is 100 * 5 * 3 = 1,500.
                        Exen = UMA * 5 * nExentos
                        ' Holiday pay is double the daily wage per day: a wage of 300 over 2 days
                        ' gives 1,200.
                        x(0) = .SueldoDiario * 2 * Dias
                        ' At or below one UMA of daily wage the whole amount is exempt; x(2) is
                        ' set only by the running cap below. Above it, half is exempt up to Exen.
                        ' With UMA 100 and Exen 500, a total of 1,400 gives 500 exempt and 900 taxable.
                        If .SueldoDiario <= UMA Then
                            x(1) = x(0)
                            x(3) = x(0)
                        Else
                            If x(0) / 2 <= Exen Then
                                x(1) = x(0) / 2
                                x(2) = x(0) / 2
                                x(3) = x(0) / 2
                            Else
                                x(1) = Exen
                                x(2) = x(0) - Exen
                                x(3) = Exen
                            End If
                        End If
                        ' Caps the combined exemption: with Exen 500, AcumEx 300 and a new exempt
                        ' 500, the sum 800 exceeds 500, so exempt becomes 200, taxable becomes
                        ' total minus 200, and the running figure is pinned at 500. If AcumEx
                        ' alone exceeds Exen, exempt floors at 0 and the whole total is taxable.
                        If AcumEx + x(3) > Exen Then
                            x(1) = Exen - AcumEx
                            If x(1) < 0 Then x(1) = 0
                            x(2) = x(0) - x(1)
                            x(3) = Exen
                        Else
                            x(3) = AcumEx + x(3)
                        End If
                    End If
                End With
            End With
            ' On an exception the message box is shown and no Return runs, so the caller receives
            ' Nothing instead of an array.
            Return x
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double hours paid as a plain amount: a captured Cap1 replaces Total, otherwise the Total
    ''' already stored is kept. The exempt part is always 0, so the whole amount is taxable.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If

                ' Both splits are reset first so that a zero Total leaves no stale exempt or
                ' taxable amount from an earlier run.
                .Item("10A").Exento = 0
                .Item("10A").Gravado = 0

                ' Adds to PGR1 only when there is an amount; the addition to EX10 is 0 because
                ' Exento is fixed at 0 just above.
                If .Item("10A").Total <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("10A").Total
                    .Item("10A").Exento = 0
                    .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
                    .Item("EX10").Total = .Item("EX10").Total + .Item("10A").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured double hours with the exemption split. When the concept is not captured, Exento and
    ''' Gravado are left at 0 and Total is not touched. This method adds to EX10 but does not add
    ''' Total to PGR1.
    ''' </summary>
    Public Function p_10B_HorasDoblesCapturadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim UMA As Double = gPARAMS02.UMA_Diario
                        ' The cap here is one day's worth, 5 UMA; with UMA 100 that is 500.
                        Dim Exen As Double = UMA * 5 * 1
                        .Item("10B").Exento = 0
                        .Item("10B").Gravado = 0
                        If .Item("10B").Capturado Then
                            .Item("10B").Total = .Item("10B").Cap1
                            ' A worker earning at most one UMA a day has the whole amount exempt.
                            ' Otherwise half is exempt up to the cap: wage 300, Total 1,400, half
                            ' 700 is above 500, so 500 is exempt and 900 taxable.
                            If mTRABAJADOR.SueldoDiario <= UMA Then
                                .Item("10B").Exento = .Item("10B").Total
                                .Item("10B").Gravado = 0
                            Else
                                If .Item("10B").Total / 2 <= Exen Then
                                    .Item("10B").Exento = .Item("10B").Total / 2
                                    .Item("10B").Gravado = .Item("10B").Total / 2
                                Else
                                    .Item("10B").Exento = Exen
                                    .Item("10B").Gravado = .Item("10B").Total - Exen
                                End If
                            End If
                            ' EX10 collects exempt overtime from several concepts so later steps
                            ' can test it against the cap.
                            .Item("EX10").Total = .Item("EX10").Total + .Item("10B").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10B_HorasDoblesCapturadas : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed overtime from a captured hour count, valued at twice an hourly rate taken as the daily
    ''' wage divided by 7. Nothing happens unless the concept is captured and the computed Total is
    ''' nonzero. Adds its exempt part to EX10 and EXEN but not its Total to PGR1.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mEX10 As Double
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        If mCONCEPTOS.Item("10C").Capturado Then
                            ' Cap1 hours at double the hourly rate: wage 700 gives 100 an hour, so
                            ' 3 hours give 3 * 100 * 2 = 600.
                            .Item("10C").Total = mCONCEPTOS.Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                            .Item("10C").Exento = 0
                            .Item("10C").Gravado = 0
                            Dim mUMA As Double = gPARAMS02.UMA_Diario
                            Dim mExen As Double = 5 * mUMA
                            If .Item("10C").Total <> 0 Then
                                ' At or below one UMA of daily wage the whole Total is exempt, and
                                ' the cross-concept check below is skipped.
                                If mTRABAJADOR.SueldoDiario <= mUMA Then
                                    .Item("10C").Exento = .Item("10C").Total
                                    .Item("10C").Gravado = 0
                                Else
                                    If .Item("10C").Total / 2 <= mExen Then
                                        .Item("10C").Exento = .Item("10C").Total / 2
                                        .Item("10C").Gravado = .Item("10C").Total / 2
                                    Else
                                        .Item("10C").Exento = mExen
                                        .Item("10C").Gravado = .Item("10C").Total - mExen
                                    End If
                                    ' The exempt amounts already set on concepts "10", "17" and
                                    ' "18" must be computed before this runs, since they decide
                                    ' whether any room is left under the cap.
                                    mEX10 = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                                    If mEX10 > mExen Then
                                        ' If those concepts already exceed the cap, mExen - mEX10
                                        ' is negative and is floored to 0, so this concept gets no
                                        ' exemption and its whole Total becomes taxable. When
                                        ' their sum is at or below the cap, the split above stands
                                        ' even if the two together pass it.
                                        .Item("10C").Exento = mExen - mEX10
                                        If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    End If
                                End If
                                ' Adding to both EX10 and EXEN keeps the overtime subtotal and the
                                ' general exempt total in step.
                                mCONCEPTOS.Item("EX10").Total = mCONCEPTOS.Item("EX10").Total + mCONCEPTOS.Item("10C").Exento
                                mCONCEPTOS.Item("EXEN").Total = mCONCEPTOS.Item("EXEN").Total + mCONCEPTOS.Item("10C").Exento
                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured triple hours: Cap1 becomes both Total and Gravado, so the whole amount is taxable.
    ''' Exento is not written here, so it keeps whatever value it already had. Nothing is added to
    ''' PGR1 or changed when the concept is not captured.
    ''' </summary>
    Public Function p_11A_HorasTriplesCapturadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mUMA As Double = gPARAMS02.UMA_Diario
                        Dim mExen As Double = mUMA * 5 * 1
                        If .Item("11A").Capturado Then
                            .Item("11A").Total = .Item("11A").Cap1
                            .Item("11A").Gravado = .Item("11A").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_11A_HorasTriplesCapturadas : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Salary advance: Cap1 is a number of days at the daily wage and Cap2 a fixed amount added on
    ''' top; the result is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A zero Cap1 keeps the Total already stored instead of clearing it, so Cap2
                    ' is then added to that previous value.
                    If .Item("12").Cap1 <> 0 Then
                        .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    ' Cap1 2, wage 300 and Cap2 50 give 2 * 300 + 50 = 650.
                    .Item("12").Total = .Item("12").Total + .Item("12").Cap2
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("12").Total

                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Bonus amount: a captured Cap1 replaces Total, otherwise the stored Total is used. It is
    ''' fully taxable and always added to PGR1.
    ''' </summary>
    Public Function P_12A_BONOS_EJECT_2006(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("12A").Capturado Then
                    .Item("12A").Total = .Item("12A").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("12A").Total
                .Item("12A").Exento = 0
                .Item("12A").Gravado = .Item("12A").Total - .Item("12A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_12A_BONOS_EJECT_2006 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Gratuity: a captured Cap1 is used as is; otherwise only the listed positions get an amount
    ''' prorated by the days actually paid. The result is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PagoDias As Double
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Paid days are the period's working, vacation, pending and extra day
                        ' counts minus each absence-type count; these day items must be filled
                        ' before this method runs.
                        PagoDias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total
                        PagoDias = PagoDias - mCONCEPTOS.Item("DINCAP").Total
                        PagoDias = PagoDias - mCONCEPTOS.Item("DIASF").Total
                        PagoDias = PagoDias - mCONCEPTOS.Item("DIASJ").Total
                        PagoDias = PagoDias - mCONCEPTOS.Item("DIASM").Total
                        PagoDias = PagoDias - mCONCEPTOS.Item("DIAST").Total
                        PagoDias = PagoDias - mCONCEPTOS.Item("DIASP").Total
                        PagoDias = PagoDias - mCONCEPTOS.Item("DIASR").Total
                        PagoDias = PagoDias - mCONCEPTOS.Item("DIASS").Total
                        PagoDias = PagoDias - mCONCEPTOS.Item("DIASX").Total
                        If .Item("13").Capturado Then
                            .Item("13").Total = .Item("13").Cap1
                        Else
                            'si es trabajador por tiempo ponerle comision
                            Dim Pisos As Double
                            ' Wrapping both the list and the trimmed key in commas makes InStr
                            ' match a whole key only, so a fragment of a code or an empty key does
                            ' not match.
                            If InStr(",001001,001002,001003,", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                ' 16 per period prorated by paid days: a 7-day period with 5 paid
                                ' days gives 16 / 7 * 5 ≈ 11.43. Any other position leaves Pisos
                                ' at 0, so Total becomes 0.
                                Pisos = 16 / mPERIODO.Dias
                                Pisos = Pisos * PagoDias
                            End If
                            .Item("13").Total = Pisos
                        End If
                        .Item("PGR1").Total = .Item("PGR1").Total + .Item("13").Total

                        .Item("13").Exento = 0
                        .Item("13").Gravado = .Item("13").Total - .Item("13").Exento

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Back pay with separate taxable (Cap1) and exempt (Cap2) amounts. Total is their sum, but
    ''' only the taxable part goes to PGR1 and the exempt part goes to EXEN.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'cada vez que sube el sueldo se debe de capturar el retroactivo
            'de lo contrario la integracion salarial del IMSS se modifica
            Dim MONTO_GRAVADO As Double
            Dim MONTO_EXENTO As Double
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then
                    MONTO_GRAVADO = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then
                    MONTO_EXENTO = .Item("14").Cap2
                End If

                ' Cap1 1,000 and Cap2 200 give Total 1,200, PGR1 +1,000 and EXEN +200. A zero
                ' capture leaves its part at 0.
                .Item("14").Total = MONTO_GRAVADO + MONTO_EXENTO
                .Item("PGR1").Total = .Item("PGR1").Total + MONTO_GRAVADO
                .Item("EXEN").Total = .Item("EXEN").Total + MONTO_EXENTO
                .Item("14").Exento = MONTO_EXENTO
                .Item("14").Gravado = MONTO_GRAVADO
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double shifts: Cap1 shifts at twice the daily wage plus a fixed Cap2 amount, fully taxable
    ''' and added to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("15").Capturado = True Then
                    If Not .Item("15").Cap1 = 0 Then
                        ' Both branches give the same figure, Cap1 * wage * 2, so a zero Cap1
                        ' yields 0 either way: Cap1 1 with wage 300 gives 600.
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                ' Cap2 is added after the shift amount, so a Cap2 of 100 on the example above
                ' gives 700.
                .Item("15").Total = .Item("15").Total + .Item("15").Cap2
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Transport amount: a captured Cap1 replaces Total, otherwise the stored Total is used; it is
    ''' fully taxable and added to PGR1.
    ''' </summary>
    Public Function P_15A_TRANSPORTE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("15A").Capturado Then
                    .Item("15A").Total = .Item("15A").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("15A").Total
                .Item("15A").Exento = 0
                .Item("15A").Gravado = .Item("15A").Total - .Item("15A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("P_15A_TRANSPORTE : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Compensation for the period: captured days or amount, or for three listed positions a fixed
    ''' monthly sum prorated by paid days. Total is replaced by the result on every call, so an
    ''' uncaptured worker in another position gets 0.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mPagoDias As Double
            Dim mDias As Double
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("16").Capturado Then
                            ' With both captures set, the Cap2 amount wins because it is checked
                            ' second: Cap1 2 at wage 300 would give 600, but a Cap2 of 450
                            ' replaces it.
                            If Not .Item("16").Cap1 = 0 Then
                                mPagoDias = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                            End If

                            If Not .Item("16").Cap2 = 0 Then
                                mPagoDias = .Item("16").Cap2
                            End If
                        Else
                            ' Paid days use the same formula as in p_13_GRATIFICACIONES_ and
                            ' depend on the same day items being filled first.
                            mDias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total
                            mDias = mDias - .Item("DINCAP").Total
                            mDias = mDias - .Item("DIASF").Total
                            mDias = mDias - .Item("DIASJ").Total
                            mDias = mDias - .Item("DIASM").Total
                            mDias = mDias - .Item("DIAST").Total
                            mDias = mDias - .Item("DIASP").Total
                            mDias = mDias - .Item("DIASR").Total
                            mDias = mDias - .Item("DIASS").Total
                            mDias = mDias - .Item("DIASX").Total

                            ' Only the whole listed position key matches; an empty key or a
                            ' fragment of a code does not. These three checks are independent Ifs.
                            If mTRABAJADOR.ClavePuesto.Trim = "001001" Then
                                ' 001002 in a 15-day period with 12 paid days gets 500 / 15 * 12 =
                                ' 400.
                                mPagoDias = 750 / mPERIODO.Dias
                                mPagoDias = mPagoDias * mDias
                            End If
                            If mTRABAJADOR.ClavePuesto.Trim = "001002" Then
                                mPagoDias = 500 / mPERIODO.Dias
                                mPagoDias = mPagoDias * mDias
                            End If
                            If mTRABAJADOR.ClavePuesto.Trim = "001003" Then
                                mPagoDias = 250 / mPERIODO.Dias
                                mPagoDias = mPagoDias * mDias
                            End If

                            ' Any DIASF or DIASS days cancel the prorated compensation entirely,
                            ' even when other days were paid.
                            If .Item("DIASF").Total + .Item("DIASS").Total <> 0 Then
                                mPagoDias = 0
                            End If
                        End If

                        ' Fully taxable, so Gravado equals Total and PGR1 grows by the full
                        ' amount.
                        .Item("16").Total = mPagoDias
                        .Item("PGR1").Total = .Item("PGR1").Total + .Item("16").Total
                        .Item("16").Exento = 0
                        .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Event pay: Total is always Cap1, whether or not the concept is flagged as captured, and is
    ''' fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("16A").Total = .Item("16A").Cap1
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("16A").Total
                    .Item("16A").Exento = 0
                    .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is always Cap1, regardless of Capturado, and is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("16B").Total = .Item("16B").Cap1
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("16B").Total
                    .Item("16B").Exento = 0
                    .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Extra beds amount: a captured Cap1 replaces Total, otherwise the stored Total is used; fully
    ''' taxable and added to PGR1.
    ''' </summary>
    Public Function P_16C_CAMAS_EXTRAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("16C").Capturado Then
                    .Item("16C").Total = .Item("16C").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("16C").Total
                .Item("16C").Exento = 0
                .Item("16C").Gravado = .Item("16C").Total - .Item("16C").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("P_16C_CAMAS_EXTRAS : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Single shift amount: a captured Cap1 replaces Total, otherwise the stored Total is used;
    ''' fully taxable and added to PGR1.
    ''' </summary>
    Public Function P_16D_TURNO_SENCILLO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("16D").Capturado Then
                    .Item("16D").Total = .Item("16D").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("16D").Total
                .Item("16D").Exento = 0
                .Item("16D").Gravado = .Item("16D").Total - .Item("16D").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("P_16D_TURNO_SENCILLO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holiday worked: Cap1 days at double wage plus a fixed Cap2, with half exempt up to 5 UMA for
    ''' fewer than 2 days and up to 10 UMA otherwise. There is no full exemption for low wages here,
    ''' unlike the overtime concepts.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim UMA As Double = gPARAMS02.UMA_Diario

                        ' Cap1 1 at wage 600 with Cap2 0 gives 1,200.
                        .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2
                        .Item("17").Total = .Item("17").Total + .Item("17").Cap2
                        .Item("PGR1").Total = .Item("PGR1").Total + .Item("17").Total

                        .Item("17").Exento = 0
                        ' With UMA 100: 1 day gives Total 1,200, half 600 above 500, so 500 exempt
                        ' and 700 taxable; 2 days give 2,400, half 1,200 above 1,000, so 1,000
                        ' exempt.
                        If .Item("17").Cap1 < 2 Then
                            If .Item("17").Total / 2 > UMA * 5 Then
                                .Item("17").Exento = UMA * 5
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If
                        Else
                            If .Item("17").Total / 2 > UMA * 10 Then
                                .Item("17").Exento = UMA * 10
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If
                        End If
                        ' EX17 accumulates exempt holiday amounts across 17, 17A and 17B.
                        .Item("EX17").Total = .Item("EX17").Total + .Item("17").Exento

                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rest day worked in place of vacation: Cap1 days at the single daily wage, with the same
    ''' half-up-to-5-or-10-UMA exemption as p_17. Total is not added to PGR1 here.
    ''' </summary>
    Public Function P_17A_DESC_FECT_X_VAC_SDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim UMA As Double = gPARAMS02.UMA_Diario

                        If .Item("17A").Capturado Then
                            .Item("17A").Total = .Item("17A").Cap1 * mTRABAJADOR.SueldoDiario
                            ' The day count itself is stored in DFXV for use by other concepts.
                            .Item("DFXV").Total = .Item("17A").Cap1
                        End If


                        .Item("17A").Exento = 0
                        .Item("17A").Gravado = 0

                        ' A zero Total leaves Exento and Gravado at 0 and adds nothing to EX17.
                        ' When not captured, the Total already stored is the one split.
                        If Not .Item("17A").Total = 0 Then
                            If .Item("17A").Cap1 < 2 Then
                                If .Item("17A").Total / 2 > UMA * 5 Then
                                    .Item("17A").Exento = UMA * 5
                                Else
                                    .Item("17A").Exento = .Item("17A").Total / 2
                                End If
                            Else
                                If .Item("17A").Total / 2 > UMA * 10 Then
                                    .Item("17A").Exento = UMA * 10
                                Else
                                    .Item("17A").Exento = .Item("17A").Total / 2
                                End If
                            End If
                            .Item("EX17").Total = .Item("EX17").Total + .Item("17A").Exento
                            .Item("17A").Gravado = .Item("17A").Total - .Item("17A").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("P_17A_DESC_FECT_X_VAC_SDO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured holiday-worked amount: Cap1 is taken as the money Total and split with the same
    ''' exempt tiers as p_17.
    ''' </summary>
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim UMA As Double = gPARAMS02.UMA_Diario

                        ' PGR1 is increased only when the concept is captured; an uncaptured
                        ' stored Total is still split below but not added to PGR1.
                        If .Item("17B").Capturado Then
                            .Item("17B").Total = .Item("17B").Cap1
                            .Item("PGR1").Total = .Item("PGR1").Total + .Item("17B").Total
                        End If


                        .Item("17B").Exento = 0
                        .Item("17B").Gravado = 0

                        If Not .Item("17B").Total = 0 Then
                            ' The tier test reads Cap1, the same field that holds the captured
                            ' amount, so any Cap1 of 2 or more uses the 10 UMA cap.
                            If .Item("17B").Cap1 < 2 Then
                                If .Item("17B").Total / 2 > UMA * 5 Then
                                    .Item("17B").Exento = UMA * 5
                                Else
                                    .Item("17B").Exento = .Item("17B").Total / 2
                                End If
                            Else
                                If .Item("17B").Total / 2 > UMA * 10 Then
                                    .Item("17B").Exento = UMA * 10
                                Else
                                    .Item("17B").Exento = .Item("17B").Total / 2
                                End If
                            End If
                            .Item("EX17").Total = .Item("EX17").Total + .Item("17B").Exento
                            .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function

End Class
