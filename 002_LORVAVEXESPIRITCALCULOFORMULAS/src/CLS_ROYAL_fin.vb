' Computes a worker's finiquito concepts on top of the CLS_ROYAL formulas, and every method reads
' and writes one shared CLS_COLLECTION_CONCEPTOS keyed by concept code. Payment methods typically
' set a concept's Total and split it into Exento and Gravado. They then post the exempt share to
' an EX entry and to EXEN, and the taxable share to PGR1, or to PGR2 for concept 30. A concept
' marked Capturado takes its user-entered Cap1 to Cap3 values instead of the formula.
' ProcesarCalculoFiniquito fixes the order: day counts, payments, the tax and deduction steps that
' read their totals, then final totals.
Imports System.Math
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Methods marked Overrides replace the CLS_ROYAL versions through virtual dispatch, so base-class
''' code that calls them on an instance of this class also gets these formulas.
''' </summary>
Public Class CLS_ROYAL_fin
    Inherits LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_ROYAL

    ''' <summary>
    ''' HORAS EXTRAS (10, 11, 17, 18)
    ''' </summary>
    Overrides Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Prices the captured concepts 10, 11, 17 and 18 from the daily wage and splits them into
        ' exempt and taxable parts under one shared cap, filling EX10, EX17 and EX18. The order
        ' matters. For 17, the exempt room is the cap minus EX10. For 18, it is the cap minus EX10
        ' and EX17. So 10 must be settled before 17, and 17 before 18.
        Dim lrConcepto As CLS_CONCEPTO
        Dim lrCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lrTRABAJADOR As CLS_TRABAJADOR
        Dim lrPERIODO As CLS_PERIODO

        Try
            lrCONCEPTOS = mCONCEPTOS
            lrTRABAJADOR = mTRABAJADOR
            lrPERIODO = mPERIODO
            With lrCONCEPTOS
                ' Zeroing 10, 11 and EX10 first keeps values from an earlier run from carrying
                ' into this one when a concept is not captured now.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' The cap multiplier is 1 when Cap1 of concept 10 is below 9 and 2 otherwise, and
                ' the same multiplier feeds the caps of 17 and 18. Example: Cap1 6 gives 1, so
                ' with a GetSalarioMinimo_ value of 200 the cap is 200 × 5 × 1 = 1000.
                Dim lngValor As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado = True Then
                    Dim lreSalarioMinimo As Double = GetSalarioMinimo_(lrTRABAJADOR, lrPERIODO)
                    Dim ldbTopeLey As Double = lreSalarioMinimo * 5 * lngValor
                    ' The hourly rate is the daily wage over 8, doubled, then multiplied by Cap1.
                    ' Example: SueldoDiario 400 gives 50 per hour and 100 at double rate, so Cap1
                    ' 6 gives a Total of 600.
                    .Item("10").Total = ((lrTRABAJADOR.SueldoDiario / 8) * 2) * .Item("10").Cap1

                    ' A daily wage at or below the minimum wage makes the whole amount exempt,
                    ' adds nothing to PGR1 and never consults the cap.
                    If lrTRABAJADOR.SueldoDiario <= lreSalarioMinimo Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the amount is exempt while that half fits under the cap.
                        ' Continuing the example: half of 600 is 300, which is within the 1000
                        ' cap. So EX10 and Exento are 300, Gravado is 300, and PGR1 grows by 300.
                        If (.Item("10").Total / 2) <= ldbTopeLey Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            lrConcepto = .Item("PGR1")
                            lrConcepto.Total += (.Item("10").Total / 2)

                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' When half exceeds the cap, only the cap is exempt and everything
                            ' above it goes to PGR1. Example: Total 2400 with cap 1000 gives
                            ' Exento 1000 and adds 1400 to PGR1.
                            .Item("EX10").Total = ldbTopeLey
                            lrConcepto = .Item("PGR1")
                            lrConcepto.Total += (.Item("10").Total - ldbTopeLey)

                            .Item("10").Exento = ldbTopeLey
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                If .Item("11").Capturado = True Then
                    ' Concept 11 is paid at three times the hourly rate and is wholly taxable: its
                    ' full Total goes to PGR1 and Exento is 0. Example: SueldoDiario 400 and Cap1
                    ' 2 give 400 / 8 × 3 × 2 = 300.
                    .Item("11").Total = ((lrTRABAJADOR.SueldoDiario / 8) * 3) * .Item("11").Cap1
                    lrConcepto = .Item("PGR1")
                    lrConcepto.Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If


                If .Item("17").Capturado = True Then
                    Dim lreSalarioMinimo As Double = GetSalarioMinimo_(lrTRABAJADOR, lrPERIODO)
                    Dim ldbTopeLey As Double = lreSalarioMinimo * 5 * lngValor

                    ' Concept 17 recomputes the same minimum wage and cap as 10 but is priced per
                    ' unit at twice the daily wage, not per hour. Example: SueldoDiario 400 and
                    ' Cap1 1 give 800.
                    .Item("17").Total = lrTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1

                    If lrTRABAJADOR.SueldoDiario <= lreSalarioMinimo Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The half-exempt test includes what EX10 already used, so 10 and 17 share
                        ' one cap. Example: cap 1000, EX10 300 and Total 800 give 400 + 300 = 700,
                        ' which fits. So 400 is exempt and 400 goes to PGR1.
                        If ((.Item("17").Total / 2) + .Item("EX10").Total) <= ldbTopeLey Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            lrConcepto = .Item("PGR1")
                            lrConcepto.Total += (.Item("17").Total / 2)

                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' Otherwise only the room left under the cap after EX10 is exempt.
                            ' Example: cap 1000, EX10 800 and Total 800 give 400 + 800, which
                            ' exceeds 1000. So EX17 and Exento are 200 and 600 goes to PGR1.
                            .Item("EX17").Total = ldbTopeLey - .Item("EX10").Total
                            lrConcepto = .Item("PGR1")
                            lrConcepto.Total += (.Item("17").Total - .Item("EX17").Total)

                            .Item("17").Exento = ldbTopeLey - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                If .Item("18").Capturado = True Then
                    Dim lreSalarioMinimo As Double = GetSalarioMinimo_(lrTRABAJADOR, lrPERIODO)
                    Dim ldbTopeLey As Double = lreSalarioMinimo * 5 * lngValor

                    ' Concept 18 uses the same price of twice the daily wage per unit in Cap1 as
                    ' concept 17.
                    .Item("18").Total = lrTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1

                    If lrTRABAJADOR.SueldoDiario <= lreSalarioMinimo Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Here the remaining room subtracts both EX10 and EX17, so the three
                        ' concepts draw on one cap in the order 10, 17, 18.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= ldbTopeLey Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            lrConcepto = .Item("PGR1")
                            lrConcepto.Total += (.Item("18").Total / 2)

                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' Example: cap 1000, EX10 300, EX17 400 and Total 800 give 400 + 700,
                            ' which exceeds 1000. So EX18 and Exento are 300 and 500 goes to PGR1.
                            .Item("EX18").Total = ldbTopeLey - .Item("EX10").Total - .Item("EX17").Total
                            lrConcepto = .Item("PGR1")
                            lrConcepto.Total += (.Item("18").Total - .Item("EX18").Total)

                            .Item("18").Exento = ldbTopeLey - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If

                ' The exempt amounts reach EXEN only here, after all three caps are settled. EX10
                ' was zeroed above, so it adds nothing when 10 was not captured.
                lrConcepto = .Item("EXEN")
                lrConcepto.Total += .Item("EX10").Total

                lrConcepto = .Item("EXEN")
                lrConcepto.Total += .Item("EX17").Total

                lrConcepto = .Item("EXEN")
                lrConcepto.Total += .Item("EX18").Total
            End With

        Catch ex As Exception
            ' An error leaves whatever was already added to PGR1 and the EX entries in place. The
            ' message box is the only signal, and the caller goes on to its next step; the same
            ' holds for the other methods here.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prima dominical (19) : Se Captura el número de domingos laborados, -- Gravada
    ''' </summary>
    Overrides Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes concept 19 from a count of Sundays. It exempts up to one minimum wage per
        ' Sunday and sends the excess to PGR1. Cap2 takes precedence over Cap1 and skips the
        ' worker-type, department, position and rest-day exclusions that apply only to the Cap1
        ' path.
        Dim ldbValor As Double
        Dim lrConcepto As CLS_CONCEPTO
        Dim lrTRABAJADOR As CLS_TRABAJADORc
        Dim lrPERIODO As CLS_PERIODO
        Dim lrCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            lrTRABAJADOR = mTRABAJADOR
            lrPERIODO = mPERIODO
            lrCONCEPTOS = mCONCEPTOS
            ' The method prices something only when one of the counts is nonzero. If both are zero
            ' and the concept is merely captured, no branch sets Total, but EX19 is still added to
            ' EXEN below.
            If lrCONCEPTOS.Item("19").Cap1 <> 0 Or lrCONCEPTOS.Item("19").Cap2 <> 0 Or lrCONCEPTOS.Item("19").Capturado = True Then
                If lrCONCEPTOS.Item("19").Cap2 <> 0 Then
                    ' Example: Cap2 2, SueldoDiario 400 and a PrimaDominical parameter of 0.25
                    ' give 200. With a minimum wage of 250 the cap is 500, so all 200 is exempt
                    ' and nothing goes to PGR1.
                    lrCONCEPTOS.Item("19").Total = lrCONCEPTOS.Item("19").Cap2 * lrTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    ldbValor = GetSalarioMinimo_(lrTRABAJADOR, lrPERIODO)
                    ' Above the cap, the exempt share is exactly the minimum wage times the
                    ' Sundays. Example: Cap2 4, SueldoDiario 1000 and PrimaDominical 0.25 give
                    ' 1000. The cap is 4 × 200 = 800, so 800 is exempt and 200 goes to PGR1.
                    If lrCONCEPTOS.Item("19").Total > ldbValor * lrCONCEPTOS.Item("19").Cap2 Then
                        lrCONCEPTOS.Item("EX19").Total = ldbValor * lrCONCEPTOS.Item("19").Cap2
                        lrConcepto = lrCONCEPTOS.Item("PGR1")
                        lrConcepto.Total += (lrCONCEPTOS.Item("19").Total - ldbValor * lrCONCEPTOS.Item("19").Cap2)

                        lrCONCEPTOS.Item("19").Exento = ldbValor * lrCONCEPTOS.Item("19").Cap2
                        lrCONCEPTOS.Item("19").Gravado = lrCONCEPTOS.Item("19").Total - lrCONCEPTOS.Item("19").Exento
                    Else
                        lrCONCEPTOS.Item("EX19").Total = lrCONCEPTOS.Item("19").Total
                        lrCONCEPTOS.Item("19").Exento = lrCONCEPTOS.Item("19").Total
                        lrCONCEPTOS.Item("19").Gravado = lrCONCEPTOS.Item("19").Total - lrCONCEPTOS.Item("19").Exento
                    End If
                Else
                    If lrCONCEPTOS.Item("19").Cap1 <> 0 Then
                        ' A blank code matches nothing, and a code matches only a whole key of
                        ' the comma-separated parameter list. Exiting here also skips the
                        ' addition of EX19 to EXEN at the end.
                        If lrTRABAJADOR.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & lrTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                            Exit Function
                        End If
                        If lrTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & lrTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                            Exit Function
                        End If
                        If lrTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & lrTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                            Exit Function
                        End If
                        ' A worker whose first or second rest day is DOMINGO gets no amount. The
                        ' check trims the value and compares it case-sensitively. Like the exits
                        ' above, it also skips the EXEN posting.
                        If lrTRABAJADOR.Descanso1.Trim = "DOMINGO" Or lrTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            Exit Function
                        End If
                        ' Same pricing and cap as the Cap2 branch, with Cap1 as the Sunday count.
                        lrCONCEPTOS.Item("19").Total = lrCONCEPTOS.Item("19").Cap1 * lrTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        ldbValor = GetSalarioMinimo_(lrTRABAJADOR, lrPERIODO)
                        If lrCONCEPTOS.Item("19").Total > ldbValor * lrCONCEPTOS.Item("19").Cap1 Then

                            lrCONCEPTOS.Item("EX19").Total = ldbValor * lrCONCEPTOS.Item("19").Cap1
                            lrConcepto = lrCONCEPTOS.Item("PGR1")
                            lrConcepto.Total += (lrCONCEPTOS.Item("19").Total - ldbValor * lrCONCEPTOS.Item("19").Cap1)

                            lrCONCEPTOS.Item("19").Exento = ldbValor * lrCONCEPTOS.Item("19").Cap1
                            lrCONCEPTOS.Item("19").Gravado = lrCONCEPTOS.Item("19").Total - lrCONCEPTOS.Item("19").Exento
                        Else
                            lrCONCEPTOS.Item("EX19").Total = lrCONCEPTOS.Item("19").Total
                            lrCONCEPTOS.Item("19").Exento = lrCONCEPTOS.Item("19").Total
                            lrCONCEPTOS.Item("19").Gravado = lrCONCEPTOS.Item("19").Total - lrCONCEPTOS.Item("19").Exento
                        End If
                    End If
                End If

            End If
            ' This runs on every path that does not exit early. So EX19 is posted to EXEN even
            ' when concept 19 was not priced in this call.
            lrConcepto = lrCONCEPTOS.Item("EXEN")
            lrConcepto.Total += lrCONCEPTOS.Item("EX19").Total

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Pays concept 20A as a wholly taxable amount. A captured Cap1 is taken as an amount, and Cap2
    ''' as days times the daily wage. Otherwise the days accrued since the last hire anniversary are
    ''' priced. Either way the whole Total is added to PGR1 and Exento is 0.
    ''' </summary>
    Function p_20A_VACACIONES_prop_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ldbDiasVacaciones As Double
        Dim lonDiasTranscurridos As Integer
        Dim ldbFactorDiario As Double
        Dim ldbPrimaVacacional As Double
        Dim ldbImporte As Double
        Dim ldtULTIMO_ANIVERSARIO As Date

        Try
            With mCONCEPTOS
                If .Item("20A").Capturado = True Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1
                    ElseIf .Item("20A").Cap2 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap2 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("20A").Total = 0
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                Else
                    ' The anniversary is found relative to the current date. When FechaBaja falls
                    ' before it, the previous year's anniversary is used, so the count starts on
                    ' or before the termination date.
                    ldtULTIMO_ANIVERSARIO = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)
                    If mTRABAJADOR.FechaBaja < ldtULTIMO_ANIVERSARIO Then
                        ldtULTIMO_ANIVERSARIO = DateAdd(DateInterval.Year, -1, ldtULTIMO_ANIVERSARIO)
                    End If
                    ' The +1 counts both the anniversary and FechaBaja, so a termination on the
                    ' anniversary itself gives 1 day.
                    lonDiasTranscurridos = DateDiff(DateInterval.Day, ldtULTIMO_ANIVERSARIO, mTRABAJADOR.FechaBaja) + 1
                    ' The entitlement accrues evenly over 365 days. Example: PrestacionVacaciones
                    ' 12 and 73 days elapsed give 12 / 365 × 73 = 2.4 days. With SueldoDiario 400
                    ' the Total is 960.
                    ldbFactorDiario = mTRABAJADOR.PrestacionVacaciones / 365
                    ldbDiasVacaciones = ldbFactorDiario * lonDiasTranscurridos
                    ldbImporte = ldbDiasVacaciones * mTRABAJADOR.SueldoDiario
                    ldbPrimaVacacional = (ldbImporte + .Item("20A").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                    ' Cap1 is overwritten with the computed days, so the accrued day count is
                    ' stored next to the amount.
                    .Item("20A").Cap1 = ldbDiasVacaciones
                    .Item("20A").Total = ldbImporte
                    .Item("PGR1").Total += ldbImporte
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_ROYAL_fin.p_20A_VACACIONES_prop_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Prices concept 20B only when it is captured: Cap1 days times the daily wage, wholly taxable
    ''' and added to PGR1. When the concept is not captured, nothing is read or written.
    ''' </summary>
    Function p_20B_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("20B").Capturado = True Then
                    If .Item("20B").Cap1 <> 0 Then
                        .Item("20B").Total = .Item("20B").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("20B").Total = 0
                    End If
                    .Item("PGR1").Total += .Item("20B").Total
                    .Item("20B").Exento = 0
                    .Item("20B").Gravado = .Item("20B").Total - .Item("20B").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_VACACIONES_  : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' AGUINALDO (30) -- Exenta y gravada
    ''' </summary>
    Overrides Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes concept 30 either from a captured amount or from the days between the year
        ' start and FechaBaja. Absences and incapacity records are subtracted from those days. It
        ' then exempts up to 30 minimum wages, less what mANUALES shows as already exempted this
        ' year, and posts the excess to PGR2 rather than PGR1.
        Dim i, lonDiasTrabajados, lonFaltas As Integer
        Dim ldtFechaIniAguinaldo As Date
        Dim ldbValorDiarioPrestacion As Double
        Dim ldbImporte As Double
        Dim ldbTOPE_LEY As Double
        Dim lrConcepto As CLS_CONCEPTO
        Dim dtAUSENT As DataTable
        Dim strSelect As String
        Dim lonNOregsINCAP As Integer
        Dim lrTRABAJADOR As CLS_TRABAJADOR
        Dim lrPERIODO As CLS_PERIODO
        Dim lrCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            lrCONCEPTOS = mCONCEPTOS
            lrTRABAJADOR = mTRABAJADOR
            lrPERIODO = mPERIODO

            If lrCONCEPTOS.Item("30").Capturado = True Then
                If lrCONCEPTOS.Item("30").Cap1 <> 0 Then
                    lrCONCEPTOS.Item("30").Total = lrCONCEPTOS.Item("30").Cap1      ''Indica el usuario el pago en exceso
                ElseIf lrCONCEPTOS.Item("30").Cap2 <> 0 Then
                    lrCONCEPTOS.Item("30").Total = lrCONCEPTOS.Item("30").Cap2      ''Indica el usuario el pago en exceso
                Else
                    lrCONCEPTOS.Item("30").Total = 0
                End If
            Else
                ' The start of the year comes from the year of FechaBaja.
                ldtFechaIniAguinaldo = New Date(lrTRABAJADOR.FechaBaja.Year, 1, 1)
                ' A worker hired during the termination year is counted from the hire date instead
                ' of from the start of that year.
                If lrTRABAJADOR.FechaIngreso >= ldtFechaIniAguinaldo Then
                    ldtFechaIniAguinaldo = lrTRABAJADOR.FechaIngreso
                End If
                lonFaltas = 0
                lonNOregsINCAP = 0
                dtAUSENT = lrTRABAJADOR.GetAusentismos()
                If dtAUSENT Is Nothing = False Then
                    ' Date literals between # in a DataTable expression read as month/day/year,
                    ' hence the MM/dd/yyyy format. Only absence types F, P, X and S inside the
                    ' range reduce the days.
                    strSelect = "(fecha_ausentismo>=#" & Format(ldtFechaIniAguinaldo, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(lrTRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                    lonFaltas = (dtAUSENT.Select(strSelect)).Length
                End If

                If gdtINCAPACIDADES Is Nothing = False Then
                    ' Single quotes in the worker key are doubled so the filter string stays well
                    ' formed. Here the dates are quoted as dd/MM/yyyy text rather than written as
                    ' # literals.
                    strSelect = "(CLAVE_TRABAJADOR = '" & Replace(lrTRABAJADOR.Clave, "'", "''") & "') and (fecha>='" & Format(ldtFechaIniAguinaldo, "dd/MM/yyyy") & "' and fecha<='" & Format(lrTRABAJADOR.FechaBaja, "dd/MM/yyyy") & "')"
                    lonNOregsINCAP = (gdtINCAPACIDADES.Select(strSelect)).Length
                End If

                ' Example: FechaBaja 90 days after the start, with 3 absences and 2 incapacity
                ' records, gives 90 − 5 = 85, plus 1 inclusive day = 86. A FechaBaja before the
                ' start sets the count to 0 instead of a negative number.
                lonDiasTrabajados = DateDiff(DateInterval.Day, ldtFechaIniAguinaldo, lrTRABAJADOR.FechaBaja)
                lonDiasTrabajados -= (lonFaltas + lonNOregsINCAP)
                If lrTRABAJADOR.FechaBaja >= ldtFechaIniAguinaldo Then
                    lonDiasTrabajados += 1 ' agregar un dia
                Else
                    lonDiasTrabajados = 0
                End If
                ' Example continued: PrestacionAguinaldo 15 gives 15 / 365 × 86 ≈ 3.53 days, which
                ' Cap1 stores. With SueldoDiario 400 the Total is about 1413.70.
                ldbValorDiarioPrestacion = lrTRABAJADOR.PrestacionAguinaldo / 365
                i = lonDiasTrabajados

                ldbImporte = ldbValorDiarioPrestacion * i * lrTRABAJADOR.SueldoDiario
                lrCONCEPTOS.Item("30").Cap1 = (ldbValorDiarioPrestacion * i)
                lrCONCEPTOS.Item("30").Total = ldbImporte
            End If

            ' The cap is 30 minimum wages minus the EX30 already accumulated for the year, floored
            ' at zero. Example: minimum wage 200 gives 6000. With 1000 accumulated the cap is
            ' 5000, so a Total of 7000 yields EX30 5000 and adds 2000 to PGR2.
            ldbTOPE_LEY = GetSalarioMinimo_(lrTRABAJADOR, lrPERIODO) * 30
            ldbTOPE_LEY -= mANUALES.Item("EX30").AcumuladoAnual
            ldbTOPE_LEY = IIf(ldbTOPE_LEY < 0, 0, ldbTOPE_LEY)

            If lrCONCEPTOS.Item("30").Total > ldbTOPE_LEY Then
                lrCONCEPTOS.Item("EX30").Total = ldbTOPE_LEY
                lrConcepto = lrCONCEPTOS.Item("PGR2")
                lrConcepto.Total += (lrCONCEPTOS.Item("30").Total - lrCONCEPTOS.Item("EX30").Total)
                lrCONCEPTOS.Item("30").Exento = ldbTOPE_LEY
                lrCONCEPTOS.Item("30").Gravado = lrCONCEPTOS.Item("30").Total - lrCONCEPTOS.Item("30").Exento
            Else
                lrCONCEPTOS.Item("EX30").Total = lrCONCEPTOS.Item("30").Total
                ' In this branch the whole Total is exempt, so PGR2 grows by zero.
                lrConcepto = lrCONCEPTOS.Item("PGR2")
                lrConcepto.Total += (lrCONCEPTOS.Item("30").Total - lrCONCEPTOS.Item("EX30").Total)
                lrCONCEPTOS.Item("30").Exento = lrCONCEPTOS.Item("30").Total
                lrCONCEPTOS.Item("30").Gravado = lrCONCEPTOS.Item("30").Total - lrCONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_ROYAL_fin.p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices concept 32. A captured Cap1 is days times the daily wage, and Cap2 is a direct
    ''' amount. Otherwise mFINIQUITO supplies the value, with IndemnizacionMonto taking precedence
    ''' over months, and months over days. The exempt split is set later by
    ''' c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Function p_32_GRATIFICACION_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                If .Item("32").Capturado = True Then
                    If .Item("32").Cap1 <> 0 Then
                        .Item("32").Total = .Item("32").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("32").Cap2 <> 0 Then
                        .Item("32").Total = .Item("32").Cap2
                    Else
                        .Item("32").Total = 0
                    End If
                Else
                    ' A direct amount is turned back into days for Cap1 by dividing by the daily
                    ' wage, and months count as 30 days each. Example: IndemnizacionMeses 3 with
                    ' SueldoDiario 400 gives Cap1 90 and Total 36000. When all three mFINIQUITO
                    ' fields are 0, Total keeps its previous value.
                    If mFINIQUITO.IndemnizacionMonto <> 0 Then
                        mCONCEPTOS.Item("32").Cap1 = (mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario)
                        mCONCEPTOS.Item("32").Total = mFINIQUITO.IndemnizacionMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        mCONCEPTOS.Item("32").Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                        mCONCEPTOS.Item("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    End If


                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_ROYAL_fin.p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same precedence as concept 32 but reads the Antiguedad fields of mFINIQUITO:
    ''' AntiguedadMonto first, then AntiguedadMeses at 30 days each, then AntiguedadDias. Its exempt
    ''' share is also set later by c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Function p_32A_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                If .Item("32A").Capturado = True Then
                    If .Item("32A").Cap1 <> 0 Then
                        .Item("32A").Total = .Item("32A").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("32A").Cap2 <> 0 Then
                        .Item("32A").Total = .Item("32A").Cap2
                    Else
                        .Item("32A").Total = 0
                    End If
                Else
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("32A").Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                        mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadMeses * 30
                        mCONCEPTOS.Item("32A").Total = (mFINIQUITO.AntiguedadMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadDias
                        mCONCEPTOS.Item("32A").Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_ROYAL_fin.p_32A_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Prices concept 33 with a daily base capped at twice the minimum wage, so a higher wage is
    ''' replaced by that cap. A captured Cap1 is a day count and Cap2 a direct amount. Otherwise
    ''' Total is base × PrimaAntiguedad × Antiguedad, and Cap1 keeps PrimaAntiguedad.
    ''' </summary>
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim ldbValorSalMinimo As Double
        Try
            ldbValorSalMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            With mCONCEPTOS
                If .Item("33").Capturado = True Then
                    If .Item("33").Cap1 <> 0 Then
                        If mTRABAJADOR.SueldoDiario > ldbValorSalMinimo * 2 Then
                            .Item("33").Total = .Item("33").Cap1 * (ldbValorSalMinimo * 2)

                        Else
                            .Item("33").Total = .Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Item("33").Cap2 <> 0 Then
                        .Item("33").Total = .Item("33").Cap2
                    Else
                        .Item("33").Total = 0
                    End If
                Else
                    ' Example: minimum wage 200 and SueldoDiario 500, which exceeds 400, give a
                    ' base of 400. PrimaAntiguedad 12 and Antiguedad 3.5 then give 400 × 12 × 3.5
                    ' = 16800. With SueldoDiario 350 the base is the wage itself, giving 350 × 12
                    ' × 3.5 = 14700.
                    If mTRABAJADOR.SueldoDiario > ldbValorSalMinimo * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (ldbValorSalMinimo * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_ROYAL_fin.p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays concept 44 as wholly exempt. A captured concept takes the first nonzero of Cap1 to
    ''' Cap3. Otherwise it takes the saldo under key 54, when present, plus this run's concept 42.
    ''' EX44 is assigned here and p_44A adds to it, so this method runs before p_44A, and p_42 runs
    ''' before both.
    ''' </summary>
    Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim lrCONCEPTO As CLS_CONCEPTO
        Try

            lrCONCEPTO = mCONCEPTOS.Item("44")
            If lrCONCEPTO.Capturado Then
                If lrCONCEPTO.Cap1 <> 0 Then
                    lrCONCEPTO.Total = lrCONCEPTO.Cap1
                ElseIf lrCONCEPTO.Cap2 <> 0 Then
                    lrCONCEPTO.Total = lrCONCEPTO.Cap2
                ElseIf lrCONCEPTO.Cap3 <> 0 Then
                    lrCONCEPTO.Total = lrCONCEPTO.Cap3
                Else
                    lrCONCEPTO.Total = 0
                End If
                ' Exento is increased, not assigned, so the captured Total adds to whatever Exento
                ' already held.
                lrCONCEPTO.Exento += lrCONCEPTO.Total
                mCONCEPTOS.Item("EX44").Total = lrCONCEPTO.Exento
            Else
                ' Without a saldo entry for 54, Total and Exento keep their prior values before
                ' concept 42 is added.
                If mSALDOS.Item("54") Is Nothing = False Then
                    lrCONCEPTO.Total = mSALDOS.Item("54").Saldo
                    lrCONCEPTO.Exento = mSALDOS.Item("54").Saldo
                End If

                lrCONCEPTO.Total += mCONCEPTOS.Item("42").Total
                lrCONCEPTO.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total = lrCONCEPTO.Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_44 for the saldo under key 54A. It adds its exempt amount to EX44 instead of
    ''' assigning it, so EX44 ends as the sum of both when p_44 has run first.
    ''' </summary>
    Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim lrCONCEPTO As CLS_CONCEPTO
        Try

            lrCONCEPTO = mCONCEPTOS.Item("44A")
            If lrCONCEPTO.Capturado Then
                If lrCONCEPTO.Cap1 <> 0 Then
                    lrCONCEPTO.Total = lrCONCEPTO.Cap1
                ElseIf lrCONCEPTO.Cap2 <> 0 Then
                    lrCONCEPTO.Total = lrCONCEPTO.Cap2
                ElseIf lrCONCEPTO.Cap3 <> 0 Then
                    lrCONCEPTO.Total = lrCONCEPTO.Cap3
                Else
                    lrCONCEPTO.Total = 0
                End If
                lrCONCEPTO.Exento += lrCONCEPTO.Total
                mCONCEPTOS.Item("EX44").Total += lrCONCEPTO.Exento
            Else
                If mSALDOS.Item("54A") Is Nothing = False Then
                    lrCONCEPTO.Total = mSALDOS.Item("54A").Saldo
                    lrCONCEPTO.Exento = mSALDOS.Item("54A").Saldo
                End If


                ' Concept 42's total is added here as well as in p_44, so it is counted once in
                ' each of 44 and 44A.
                lrCONCEPTO.Total += mCONCEPTOS.Item("42").Total
                lrCONCEPTO.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total += lrCONCEPTO.Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' VALES DE DESPENSA (49)
    ''' </summary>
    Overrides Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes concept 45 prorated over the days counted, exempts up to one minimum wage per
        ' day, and posts the rest to PGR1. The day count is read from DVIG, DVAC and DPEND and
        ' from the worker's previous DVIG and DVAC. So those day totals must already be set when
        ' this runs.
        Dim ldbDIAS As Double
        Dim ldbDiasMes As Double
        Dim ldbExento As Double
        Dim ldbValor As Double
        Dim ldbDespensaTope As Double
        Dim ldbTOPE_LEY As Double
        Dim ldbImporte As Double
        Dim lrConcepto As CLS_CONCEPTO
        Dim lrTRABAJADOR As CLS_TRABAJADORc
        Dim lrPERIODO As CLS_PERIODO
        Dim lrCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            lrPERIODO = mPERIODO
            lrTRABAJADOR = mTRABAJADOR
            lrCONCEPTOS = mCONCEPTOS

            ldbDIAS = lrCONCEPTOS.Item("DVIG").Total + lrCONCEPTOS.Item("DVAC").Total + lrTRABAJADOR.DVIG_anterior + lrTRABAJADOR.DVAC_anterior + lrCONCEPTOS.Item("DPEND").Total
            ldbValor = GetSalarioMinimo_(lrTRABAJADOR, lrPERIODO)
            ldbTOPE_LEY = ldbValor * 15.2
            ldbTOPE_LEY = Math.Round(ldbTOPE_LEY, 0)

            If lrCONCEPTOS.Item("45").Capturado Then
                If lrCONCEPTOS.Item("45").Cap1 <> 0 Then
                    ldbImporte = lrCONCEPTOS.Item("45").Cap1
                Else
                    ldbImporte = 0
                End If
            Else
                ' A movement of type A or R dated inside the period replaces the day count with
                ' the days from that date to FechaFinal, both included. DateDiff with DayOfYear
                ' counts days the same way as Day.
                If (lrTRABAJADOR.UltimoMovimiento = "A" Or lrTRABAJADOR.UltimoMovimiento = "R") And (lrTRABAJADOR.FechaUltimoMov >= lrPERIODO.FechaInicial And lrTRABAJADOR.FechaUltimoMov <= lrPERIODO.FechaFinal) Then
                    ldbDIAS = DateDiff(DateInterval.DayOfYear, lrTRABAJADOR.FechaUltimoMov, lrPERIODO.FechaFinal) + 1
                End If

                ' Types SA and SB use the ValesDespensaSc ceiling and all others ValesDespensaCc.
                ' The monthly ceiling is spread over the days in the month of FechaInicial.
                ' Example: ceiling 1000 in a 30-day month with 15 days gives 500, while 31 counted
                ' days give 1033.33, which is capped to 1000.
                If lrTRABAJADOR.TipoTrabajador.Trim = "SA" Or lrTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                    ldbDespensaTope = gPARAMS02.ValesDespensaSc
                    ldbDiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    ldbImporte = ldbDespensaTope / ldbDiasMes * ldbDIAS
                    If ldbImporte > ldbDespensaTope Then
                        ldbImporte = ldbDespensaTope
                    End If
                Else
                    ldbDespensaTope = gPARAMS02.ValesDespensaCc
                    ldbDiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    ldbImporte = ldbDespensaTope / ldbDiasMes * ldbDIAS
                    If ldbImporte > ldbDespensaTope Then
                        ldbImporte = ldbDespensaTope
                    End If
                End If
            End If

            ' Rounds to whole units with an exact half going down, so 500.5 becomes 500 and 500.51
            ' becomes 501. A captured amount goes through the same rounding.
            If ldbImporte - Decimal.Truncate(CDec(ldbImporte)) > 0.5 Then
                ldbImporte = Decimal.Truncate(CDec(ldbImporte)) + 1
            Else
                ldbImporte = Decimal.Truncate(CDec(ldbImporte))
            End If

            lrCONCEPTOS.Item("45").Total = ldbImporte
            ' The exempt cap is one minimum wage per counted day. Example: minimum wage 200 and 15
            ' days give 3000, so a 500 amount is fully exempt. The exempt part goes to EX49 and
            ' EXEN, and any remainder goes to PGR1.
            ldbTOPE_LEY = ldbValor * ldbDIAS
            ldbExento = IIf(lrCONCEPTOS.Item("45").Total <= ldbTOPE_LEY, lrCONCEPTOS.Item("45").Total, ldbTOPE_LEY)

            lrCONCEPTOS.Item("EX49").Total = ldbExento
            lrConcepto = lrCONCEPTOS.Item("EXEN")
            lrConcepto.Total += lrCONCEPTOS.Item("EX49").Total
            lrConcepto = lrCONCEPTOS.Item("PGR1")
            lrConcepto.Total += (lrCONCEPTOS.Item("45").Total - lrCONCEPTOS.Item("EX49").Total)

            lrCONCEPTOS.Item("45").Exento = ldbExento
            lrCONCEPTOS.Item("45").Gravado = lrCONCEPTOS.Item("45").Total - lrCONCEPTOS.Item("45").Exento

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & lrTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds concept 70 wholly to PGR1 as taxable. Only a captured concept takes Cap1 as its Total;
    ''' otherwise whatever Total already holds is posted.
    ''' </summary>
    Function p_70_Diferencia_TipoCambio_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lrConcepto As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                If .Item("70").Capturado = True Then
                    .Item("70").Total = .Item("70").Cap1
                End If
                lrConcepto = .Item("PGR1")
                lrConcepto.Total += .Item("70").Total
                .Item("70").Exento = 0
                .Item("70").Gravado = .Item("70").Total - .Item("70").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_70_Diferencia_TipoCambio_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 51 from the PGR1 income. The income is scaled to a month of 30.4166 days,
    ''' looked up in the table from CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113, and the tax is scaled
    ''' back to the days paid. A captured 51 or 51A with a nonzero Cap1 bypasses the calculation,
    ''' and a captured IMP1 overrides IMP1 at the end.
    ''' </summary>
    Overloads Overrides Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim ldbIngresoNeto As Double
        Dim lrCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ldbCuotaFija As Double
        Dim ldbLimiteInferior As Double
        Dim ldbImpuesto As Double
        Dim ldbFactor As Double
        Dim lrTABLA_ISR As CLS_TABLAS_IMPUESTOS
        Dim lrPERIODO As CLS_PERIODO
        Dim ldbDivisor As Double
        Dim ldbDivisorAcumulado As Double
        Dim ldbISR As Double
        Dim lrTRABAJADOR As CLS_TRABAJADORc
        Dim lrANUALES As CLS_COLLECTION_CONCEPTOS

        Try
            lrTRABAJADOR = mTRABAJADOR
            lrCONCEPTOS = mCONCEPTOS
            lrPERIODO = mPERIODO
            lrANUALES = mANUALES

            If lrCONCEPTOS.Item("51").Capturado Then
                If lrCONCEPTOS.Item("51").Cap1 <> 0 Then
                    lrCONCEPTOS.Item("51").Total = lrCONCEPTOS.Item("51").Cap1
                End If
            ElseIf lrCONCEPTOS.Item("51A").Capturado = True Then
                If lrCONCEPTOS.Item("51A").Cap1 <> 0 Then
                    lrCONCEPTOS.Item("51A").Total = lrCONCEPTOS.Item("51A").Cap1
                End If
            Else
                '----[ Calcular el divisor de ingreso neto]-------------------------
                ldbDivisor = lrCONCEPTOS.Item("DVIG").Total + lrCONCEPTOS.Item("DVAC").Total + lrCONCEPTOS.Item("DPEND").Total
                ldbDivisorAcumulado = lrANUALES.Item("DVIG").AcumuladoMensual + lrANUALES.Item("DPEND").AcumuladoMensual + lrANUALES.Item("DVAC").AcumuladoMensual
                ' In the first period of a month, only this run's days and PGR1 are used.
                ' Otherwise the month's accumulated days and PGR1 from mANUALES are added, so the
                ' tax covers the month to date. With zero days the income is used unscaled.
                If lrPERIODO.IsMesInicio = True Then
                    If ldbDivisor > 0 Then
                        ' Example: PGR1 6000 over 15 days is 400 per day, giving a monthly income
                        ' of 400 × 30.4166 = 12166.64.
                        ldbIngresoNeto = (lrCONCEPTOS.Item("PGR1").Total / ldbDivisor) * 30.4166
                    Else
                        ldbIngresoNeto = lrCONCEPTOS.Item("PGR1").Total
                    End If
                Else
                    If ldbDivisor + ldbDivisorAcumulado > 0 Then
                        ldbIngresoNeto = ((lrCONCEPTOS.Item("PGR1").Total + lrANUALES.Item("PGR1").AcumuladoMensual) / (ldbDivisor + ldbDivisorAcumulado)) * 30.4166
                    Else
                        ldbIngresoNeto = lrCONCEPTOS.Item("PGR1").Total + lrANUALES.Item("PGR1").AcumuladoMensual
                    End If
                End If
                ' A PGR1 value captured in Cap1, Cap2 or Cap3 (the first nonzero one) replaces its
                ' Total. The monthly income is then recomputed from this run's days only, even in
                ' periods where the month's accumulated figures were used above.
                If lrCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                    lrCONCEPTOS.Item("PGR1").Total = lrCONCEPTOS.Item("PGR1").Cap1
                    ldbIngresoNeto = IIf(ldbDivisor > 0, (lrCONCEPTOS.Item("PGR1").Total / ldbDivisor) * 30.4166, lrCONCEPTOS.Item("PGR1").Total)
                ElseIf lrCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                    lrCONCEPTOS.Item("PGR1").Total = lrCONCEPTOS.Item("PGR1").Cap2
                    ldbIngresoNeto = IIf(ldbDivisor > 0, (lrCONCEPTOS.Item("PGR1").Total / ldbDivisor) * 30.4166, lrCONCEPTOS.Item("PGR1").Total)
                ElseIf lrCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                    lrCONCEPTOS.Item("PGR1").Total = lrCONCEPTOS.Item("PGR1").Cap3
                    ldbIngresoNeto = IIf(ldbDivisor > 0, (lrCONCEPTOS.Item("PGR1").Total / ldbDivisor) * 30.4166, lrCONCEPTOS.Item("PGR1").Total)
                End If

                lrTABLA_ISR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ldbIngresoNeto)
                ldbLimiteInferior = lrTABLA_ISR.LimiteInferior
                ldbCuotaFija = lrTABLA_ISR.CuotaFija
                ldbFactor = lrTABLA_ISR.Excedente / 100

                ' The excess over LimiteInferior is taxed at the Excedente percent, and CuotaFija
                ' is added. Example: income 12166.64 and a row with LimiteInferior 10000,
                ' Excedente 20 and CuotaFija 1000 give 2166.64 × 0.2 + 1000 = 1433.33.
                ldbImpuesto = (ldbIngresoNeto - ldbLimiteInferior) * ldbFactor + ldbCuotaFija

                If lrPERIODO.IsMesInicio = True Then
                    If ldbDivisor > 0 Then
                        ' The monthly tax is converted back to the days paid. Example continued:
                        ' 1433.33 / 30.4166 × 15 ≈ 706.85. In later periods of the month the same
                        ' scaling uses all accumulated days, and the IMP1 already withheld this
                        ' month is subtracted.
                        ldbImpuesto = (ldbImpuesto / 30.4166) * ldbDivisor
                    End If
                    lrCONCEPTOS.Item("IMP1").Total = ldbImpuesto
                Else
                    If ldbDivisor + ldbDivisorAcumulado > 0 Then
                        ldbImpuesto = (ldbImpuesto / 30.4166) * (ldbDivisor + ldbDivisorAcumulado)
                    End If
                    lrCONCEPTOS.Item("IMP1").Total = ldbImpuesto - lrANUALES.Item("IMP1").AcumuladoMensual
                End If

                ldbISR = lrCONCEPTOS.Item("IMP1").Total

                ' A zero or negative result leaves 51 at 0, and 51A is set to 0 in both branches.
                If ldbISR > 0 Then
                    lrCONCEPTOS.Item("51").Total = ldbISR
                    lrCONCEPTOS.Item("51A").Total = 0
                Else
                    lrCONCEPTOS.Item("51").Total = 0
                    lrCONCEPTOS.Item("51A").Total = 0
                End If
            End If
            ' This override replaces IMP1 after 51 has already been derived from the computed
            ' figure, so it changes IMP1 but not 51.
            If lrCONCEPTOS.Item("IMP1").Capturado Then
                If lrCONCEPTOS.Item("IMP1").Cap1 <> 0 Then
                    lrCONCEPTOS.Item("IMP1").Total = lrCONCEPTOS.Item("IMP1").Cap1
                ElseIf lrCONCEPTOS.Item("IMP1").Cap2 <> 0 Then
                    lrCONCEPTOS.Item("IMP1").Total = lrCONCEPTOS.Item("IMP1").Cap2
                ElseIf lrCONCEPTOS.Item("IMP1").Cap3 <> 0 Then
                    lrCONCEPTOS.Item("IMP1").Total = lrCONCEPTOS.Item("IMP1").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & lrTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Regalmento acticulo 86 (51)
    ''' </summary>
    Public Overrides Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Adds to concept 51 the extra tax on concepts 30, 21 and 04A when their Reglamento is 86.
        ' Each amount becomes a monthly share that is added to a month of ordinary salary. The
        ' rise in CalculoReglamento113_ tax, divided by that share, gives a rate that is applied
        ' to the whole amount. It follows d_51_ISPT_, which assigns the 51 total this adds to.
        Dim ldbValorTotalPRIMA_VACACIONAL As Double, ldbValorTotalIND As Double, ldbValorTotalAGUINALDO As Double
        Dim lrCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim IngresoAnual1 As Double
        Dim lngDiasMes As Integer
        Dim ldbIngresoMensual As Double
        Dim ldbIngresoMensual2 As Double
        Dim ImpuestoLey1 As New CLS_IMPUESTOS
        Dim ImpuestoLey2 As New CLS_IMPUESTOS
        Dim ImpuestoLey3 As New CLS_IMPUESTOS
        Dim ValorANUALIZADO As Double, TASA_IMPUESTO As Double, ImporteCalculado As Double
        Dim ImporteCalculadoPV As Double, ImporteCalculadoIND As Double
        Dim ingresoTotalAnual As Double, ingresoTotalAnual2 As Double

        Try
            lrCONCEPTOS = mCONCEPTOS

            ' The base income is the daily wage times the days in the month of FechaInicial, so
            ' IngresoAnual1 holds a monthly figure.
            lngDiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            IngresoAnual1 = mTRABAJADOR.SueldoDiario * lngDiasMes

            ImpuestoLey1.CalculoReglamento113_(IngresoAnual1)

            If lrCONCEPTOS.Item("30").Reglamento = 86 Then
                ldbValorTotalAGUINALDO = lrCONCEPTOS.Item("30").Total - lrCONCEPTOS.Item("EX30").Total
                ' Example: a taxable amount of 3650 gives 3650 / 365 × 30.4 = 304 per month. If
                ' adding 304 raises the tax by 30.40, the rate is 0.1, so 365 is added to 51.
                ldbIngresoMensual = ldbValorTotalAGUINALDO / 365 * 30.4
                ingresoTotalAnual = IngresoAnual1 + ldbIngresoMensual
                ImpuestoLey2.CalculoReglamento113_(ingresoTotalAnual)
                ValorANUALIZADO = ImpuestoLey2.ISPT - ImpuestoLey1.ISPT

                If ldbIngresoMensual <> 0 Then
                    TASA_IMPUESTO = ValorANUALIZADO / ldbIngresoMensual

                    ImporteCalculado = ldbValorTotalAGUINALDO * TASA_IMPUESTO
                Else
                    ImporteCalculado = 0
                End If

            Else
                ImporteCalculado = 0
            End If

            If lrCONCEPTOS.Item("21").Reglamento = 86 Then
                ' Concept 21 uses Total minus EX21, like concept 30, while 04A below uses its
                ' whole Total.
                ldbValorTotalPRIMA_VACACIONAL = lrCONCEPTOS.Item("21").Total - lrCONCEPTOS.Item("EX21").Total
                ldbIngresoMensual2 = ldbValorTotalPRIMA_VACACIONAL / 365 * 30.4
                ingresoTotalAnual2 = IngresoAnual1 + ldbIngresoMensual2
                ImpuestoLey3.CalculoReglamento113_(ingresoTotalAnual2)

                ValorANUALIZADO = ImpuestoLey3.ISPT - ImpuestoLey1.ISPT

                If ldbIngresoMensual2 <> 0 Then
                    TASA_IMPUESTO = ValorANUALIZADO / ldbIngresoMensual2

                    ImporteCalculadoPV = ldbValorTotalPRIMA_VACACIONAL * TASA_IMPUESTO
                Else
                    ImporteCalculadoPV = 0
                End If
            Else
                ImporteCalculadoPV = 0
            End If

            If lrCONCEPTOS.Item("04A").Reglamento = 86 Then
                ldbValorTotalIND = lrCONCEPTOS.Item("04A").Total
                ldbIngresoMensual2 = ldbValorTotalIND / 365 * 30.4
                ingresoTotalAnual2 = IngresoAnual1 + ldbIngresoMensual2
                ' ImpuestoLey3 is recalculated here, so reusing it after the concept 21 step does
                ' not carry over that step's result.
                ImpuestoLey3.CalculoReglamento113_(ingresoTotalAnual2)

                ValorANUALIZADO = ImpuestoLey3.ISPT - ImpuestoLey1.ISPT

                If ldbIngresoMensual2 <> 0 Then
                    TASA_IMPUESTO = ValorANUALIZADO / ldbIngresoMensual2

                    ImporteCalculadoIND = ldbValorTotalIND * TASA_IMPUESTO
                Else
                    ImporteCalculadoIND = 0
                End If
            Else
                ImporteCalculadoIND = 0

            End If

            ' The three amounts are added rather than assigned, so each call increases 51 by their
            ' sum.
            lrCONCEPTOS.Item("51").Total += (ImporteCalculado + ImporteCalculadoPV + ImporteCalculadoIND)

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Tabla Regalmento Así 79 (51)
    ''' </summary>
    Public Overrides Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Adds tax on PGR3 to concept 51 at the effective rate of a month of ordinary salary. That
        ' rate is the CalculoReglamento113_ tax on daily wage × days in the month, divided by that
        ' income. Example: monthly income 12000 taxed at 1200 gives a rate of 0.1, so a PGR3 of
        ' 5000 adds 500 to 51.
        Dim ingresoTotalAnual As Double
        Dim lrCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lngDiasMes As Integer
        Dim ldbTasaISR As Double = 0
        Dim ldbBaseImpAfectacion As Double
        Dim ldbImpuesto As Double
        Dim ImpuestoLey As New CLS_IMPUESTOS

        Try
            lrCONCEPTOS = mCONCEPTOS

            lngDiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ingresoTotalAnual = mTRABAJADOR.SueldoDiario * lngDiasMes


            ImpuestoLey.CalculoReglamento113_(ingresoTotalAnual)

            ldbTasaISR = ImpuestoLey.ISPT / ingresoTotalAnual

            ldbBaseImpAfectacion = lrCONCEPTOS.Item("PGR3").Total
            ldbImpuesto = ldbBaseImpAfectacion * ldbTasaISR

            lrCONCEPTOS.Item("51").Total += ldbImpuesto
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' CUOTA SINDICAL (58)
    ''' </summary>
    Overrides Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Only a captured concept is set: Cap1 becomes the Total, and a Cap1 of 0 sets it to 0. An
        ' uncaptured concept is left untouched, and ProcesarCalculoFiniquito calls this only when
        ' PERC is positive.
        Dim lrCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            lrCONCEPTOS = mCONCEPTOS
            With lrCONCEPTOS
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' S.V CROC (60)
    ''' </summary>
    Overrides Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured concept takes the first nonzero of Cap1 to Cap3, and if all three are zero
        ' its Total is not changed. ProcesarCalculoFiniquito calls this only when PERC is
        ' positive.
        Dim lrCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lrTRABAJADOR As CLS_TRABAJADORc

        Try
            lrCONCEPTOS = mCONCEPTOS
            lrTRABAJADOR = mTRABAJADOR

            If lrCONCEPTOS.Item("60").Capturado Then
                If lrCONCEPTOS.Item("60").Cap1 <> 0 Then
                    lrCONCEPTOS.Item("60").Total = lrCONCEPTOS.Item("60").Cap1
                ElseIf lrCONCEPTOS.Item("60").Cap2 <> 0 Then
                    lrCONCEPTOS.Item("60").Total = lrCONCEPTOS.Item("60").Cap2
                ElseIf lrCONCEPTOS.Item("60").Cap3 <> 0 Then
                    lrCONCEPTOS.Item("60").Total = lrCONCEPTOS.Item("60").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 wins when it is nonzero or the concept is captured, so a captured 0 gives a Total of 0.
    ''' Otherwise Cap2 applies, then Cap3.
    ''' </summary>
    Function d_71_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mACUMULADOS As CLS_COLLECTION_CONCEPTOS)
        Dim lrCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lrANUALES As CLS_COLLECTION_CONCEPTOS
        Dim lrConcepto As CLS_CONCEPTO
        Dim lrTRABAJADOR As CLS_TRABAJADOR
        Try
            lrTRABAJADOR = mTRABAJADOR
            lrCONCEPTOS = mCONCEPTOS
            lrANUALES = mACUMULADOS

            If lrCONCEPTOS.Item("71").Cap1 <> 0 Or lrCONCEPTOS.Item("71").Capturado = True Then
                lrCONCEPTOS.Item("71").Total = lrCONCEPTOS.Item("71").Cap1
            ElseIf lrCONCEPTOS.Item("71").Cap2 <> 0 Then
                lrCONCEPTOS.Item("71").Total = lrCONCEPTOS.Item("71").Cap2
            ElseIf lrCONCEPTOS.Item("71").Cap3 <> 0 Then
                lrCONCEPTOS.Item("71").Total = lrCONCEPTOS.Item("71").Cap3
            Else
                ' With nothing entered, the amount is twice the year's accumulated 54 minus what
                ' 71 already paid, plus twice this run's 54. Example: accumulated 54 of 3000, 71
                ' paid of 1000 and a current 54 of 200 give 6000 − 1000 + 400 = 5400.
                lrCONCEPTOS.Item("71").Total = lrANUALES.Item("54").AcumuladoAnual * 2 - lrANUALES.Item("71").AcumuladoAnual
                lrConcepto = lrCONCEPTOS.Item("71")
                lrConcepto.Total += lrCONCEPTOS.Item("54").Total * 2
            End If

        Catch ex As Exception
            MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Overrides Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sets DAUS for the period from two absence counts that helper functions return for the
        ' worker and period dates, plus the tipo O records in gdtFALTAS within the period. When
        ' the first count is at least 1, a proportional fraction is also subtracted from the DVIG
        ' total left by earlier steps.
        Dim ldbValorFaltasAusent As Double
        Dim ldbValorFaltasOriginal As Double
        Dim ldbValorDiasIncapOR As Double
        Dim lrCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lrTRABAJADOR As CLS_TRABAJADORc
        Dim lrPERIODO As CLS_PERIODO
        Dim lonNOregsINC_OR As Integer = 0   'incapacicases entre el periodo (fechas) que son originales (no tienen fecha de historico)
        Dim strSelect As String
        Dim drINC_OR() As System.Data.DataRow    'incapacidades Originales, Si tienen la clave de periodo

        Try
            lrTRABAJADOR = mTRABAJADOR
            lrCONCEPTOS = mCONCEPTOS
            lrPERIODO = mPERIODO

            ldbValorFaltasAusent = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2(lrTRABAJADOR.Clave, lrPERIODO.FechaInicial, lrPERIODO.FechaFinal)
            ldbValorFaltasOriginal = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC21(lrTRABAJADOR.Clave, lrPERIODO.FechaInicial, lrPERIODO.FechaFinal)

            ' Quotes in the worker key are doubled so the filter parses. Dates are compared as
            ' dd/MM/yyyy text, and only rows of tipo O count.
            strSelect = "(cve146='" & Replace(lrTRABAJADOR.Clave, "'", "''") & "') and (fha194>='" & Format(lrPERIODO.FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(lrPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo='O')"
            drINC_OR = gdtFALTAS.Select(strSelect)
            lonNOregsINC_OR = drINC_OR.Length

            If ldbValorFaltasAusent >= 1 Then
                ' Example: 3 days give 3 × 0.1666 = 0.4998, which is taken from DVIG and added to
                ' DAUS together with the 3 days, the second count and the record count.
                ldbValorDiasIncapOR = ldbValorFaltasAusent * 0.1666   '1.6 inc / 10 dias = 0.1666 inc/dia , ldbValorFaltasAusent representa los dias de falta
                lrCONCEPTOS.Item("DVIG").Total -= ldbValorDiasIncapOR
                lrCONCEPTOS.Item("DAUS").Total = ldbValorFaltasOriginal + ldbValorFaltasAusent + ldbValorDiasIncapOR + lonNOregsINC_OR  '10 faltinas = 1 inca = 0.16 incapacidades
            Else
                ' Below one day no fraction is computed and DVIG is left unchanged.
                lrCONCEPTOS.Item("DAUS").Total = ldbValorFaltasOriginal + ldbValorFaltasAusent + lonNOregsINC_OR   '10 faltinas = 1 inca = 0.16 incapacidades
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Splits the combined total of concepts 32, 32A and 33 into exempt and taxable parts under one
    ''' cap of 90 times SalarioMinimoDf per year of Antiguedad. The cap is filled in the order 32,
    ''' 32A, 33, so this runs after all three are priced.
    ''' </summary>
    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim auxIngresoAnios As Integer
        Dim ldbValorSM As Double
        Dim ldbValor As Double
        Dim ldbValor32 As Double
        Dim ldbValor32A As Double
        Dim ldbValor33 As Double
        Dim ldbValorIND As Double
        Dim ldbValorIND2 As Double
        Dim ldbValorIND3 As Double
        Dim ldbValorOR As Double
        Try
            ' Math.Round rounds half to even, so 2.5 years count as 2 and 3.5 as 4. An Antiguedad
            ' of 0.5 or less counts as 0, which makes the cap 0.
            auxIngresoAnios = Math.Round(mTRABAJADOR.Antiguedad, 0)
            ldbValorSM = gPARAMS02.SalarioMinimoDf
            ldbValor = ldbValorSM * 90 * auxIngresoAnios
            ldbValorOR = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total
            ldbValor32 = mCONCEPTOS.Item("32").Total
            ldbValor32A = mCONCEPTOS.Item("32A").Total
            ldbValor33 = mCONCEPTOS.Item("33").Total
            ldbValorIND = 0
            ldbValorIND2 = 0
            ldbValorIND3 = 0
            If ldbValorOR > 0 Then
                ' Example: SalarioMinimoDf 200 and 3 years give a cap of 54000. With 32 at 40000,
                ' 32A at 20000 and 33 at 10000, the total of 70000 exceeds it. So 32 is fully
                ' exempt, 32A gets the remaining 14000, and 33 gets 0.
                If ldbValorOR <= ldbValor Then
                    ldbValorIND = ldbValor32
                    ldbValorIND2 = ldbValor32A
                    ldbValorIND3 = ldbValor33
                ElseIf ldbValor32 >= ldbValor Then
                    ldbValorIND = ldbValor
                Else
                    ldbValorIND = ldbValor32
                    If ldbValor32A >= ldbValor - ldbValorIND Then
                        ldbValorIND2 = ldbValor - ldbValorIND
                    Else
                        ldbValorIND2 = ldbValor32A
                        If ldbValor33 >= ldbValor - ldbValorIND - ldbValorIND2 Then
                            ldbValorIND3 = ldbValor - ldbValorIND - ldbValorIND2
                        Else
                            ldbValorIND3 = ldbValor33
                        End If
                    End If
                End If
            Else
                ' A combined total of zero or less leaves all three exempt amounts at 0.
                ldbValorIND = 0
                ldbValorIND2 = 0
                ldbValorIND3 = 0
            End If
            mCONCEPTOS.Item("EX32").Total = ldbValorIND
            mCONCEPTOS.Item("EX32A").Total = ldbValorIND2
            mCONCEPTOS.Item("EX33").Total = ldbValorIND3

            mCONCEPTOS.Item("32").Exento = ldbValorIND
            mCONCEPTOS.Item("32A").Exento = ldbValorIND2
            mCONCEPTOS.Item("33").Exento = ldbValorIND3

            ' Gravado is whatever remains of each Total after its exempt share.
            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For TipoPago EFECTIVO, trimmed and compared in upper case, sets FINI to PERC minus DEDU; any
    ''' other payment type leaves FINI unchanged.
    ''' </summary>
    Function c_TOTA_FINI_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lrCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                lrCONCEPTOS = mCONCEPTOS

                lrCONCEPTOS.Item("FINI").Total = lrCONCEPTOS.Item("PERC").Total - lrCONCEPTOS.Item("DEDU").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_FINI_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the same FINI = PERC − DEDU as the cash version, but for TARJETA or CHEQUE. The
    ''' payment types of the two methods do not overlap, so at most one of them sets FINI.
    ''' </summary>
    Function c_CHEQ_FINI_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lrCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                lrCONCEPTOS = mCONCEPTOS

                lrCONCEPTOS.Item("FINI").Total = lrCONCEPTOS.Item("PERC").Total - lrCONCEPTOS.Item("DEDU").Total

            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_FINI_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Returns the last anniversary of the hire date strictly before today, using 28 Feb for a
    ''' 29 Feb hire date in non-leap years. The d/M/yyyy string is parsed with that exact
    ''' format, whatever the current culture.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim dia, mes As Integer
        Dim strFEC As String
        Dim ldtFEC As Date
        Dim lonDIAS As Integer

        mes = FechaIngreso.Month
        dia = FechaIngreso.Day

        If mes = 2 And dia = 29 Then
            If DateTime.IsLeapYear(Date.Now.Year) = False Then
                ' Day and month are written without leading zeros, which the d/M/yyyy pattern
                ' below accepts.
                strFEC = CStr(dia - 1) & "/" & mes & "/" & Date.Now.Year.ToString
            Else
                strFEC = dia & "/" & mes & "/" & Date.Now.Year.ToString
            End If
        Else
            strFEC = dia & "/" & mes & "/" & Date.Now.Year.ToString
        End If


        ldtFEC = Date.ParseExact(strFEC, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' DateDiff counts whole days up to the current time, so an anniversary falling today gives
        ' 0 and the previous year is used.
        lonDIAS = DateDiff(DateInterval.Day, ldtFEC, Date.Now)

        If lonDIAS > 0 Then   'Periodo de aniversario-fecha es mejor a la fecha actual
            Return (ldtFEC)
        Else
            ' The leap-year check is repeated because the previous year may differ from the
            ' current one in having a 29 February.
            If mes = 2 And dia = 29 Then
                If DateTime.IsLeapYear(Date.Now.Year - 1) = False Then
                    strFEC = CStr(dia - 1) & "/" & mes & "/" & (Date.Now.Year - 1)
                Else
                    strFEC = dia & "/" & mes & "/" & (Date.Now.Year - 1)
                End If
            Else
                strFEC = dia & "/" & mes & "/" & (Date.Now.Year - 1)
            End If
            Return (Date.ParseExact(strFEC, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture))
        End If
    End Function

    ''' <summary>
    ''' Runs the whole finiquito for one worker in a fixed order: day counts, then payments, the
    ''' 32/32A/33 exempt split and fnAplicaPercepciones. PERC and the exempt totals follow, then
    ''' fnAplicaSaldoSyDeducciones, tax and other deductions, and final totals. Every step writes
    ''' into the same mCONCEPTOS, so reordering changes results. LiqPrestamos is passed only to
    ''' fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)

        Try
            With Me
                '' 1.- OPERACIONES PREVIAS
                .c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_DAUS_ subtracts from the DVIG total, and p_45 and d_51_ISPT_ read DVIG, DVAC
                ' and DPEND, so these day steps come first.
                .c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '' 2. PERCEPCIONES
                .p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The overtime formulas feed PGR1 and, through their EX entries, EXEN, so they run
                ' before the totals and the tax.
                .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20A_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20B_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Concept 30 reads mANUALES for the year's EX30 already exempted.
                .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_32_GRATIFICACION_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ' Must follow 32, 32A and 33, whose Totals it splits.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '' ESPECIFICOS***************************
                .p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_44 and p_44A both add concept 42's total, so p_42 runs first. p_44 assigns
                ' EX44 before p_44A adds to it.
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_70_Diferencia_TipoCambio_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '' APLICAR PERCEPCIONES 
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")  'Aplicar Perceciones


                ''ACUMULAR PERCEPCINOES GRAVADAS
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_PERC_PERCEPCIONES_ is called here, ahead of the deductions and the PERC test
                ' below, and again among the final totals.
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ''APLICA ALGUNAS DEDUCCIONES ESPECIFICAS PARA EL FINIQUITO
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                ''3 DEDUCCIONES
                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ' d_51x and d_51xx add to the 51 total assigned by d_51_ISPT_, so they must follow
                ' it.
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                .d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_54C_FONDO_AHORRO_DICIEMBRE_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The deductions 58, 58A and 60 apply only when PERC is positive at this point.
                If mCONCEPTOS.Item("PERC").Total > 0 Then
                    .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .d_60_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                .d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_60A_SEG_VIDA_CONFI_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65D_LIBROS_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_66_FUNCIONARIOS_Y_EMPLEADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                '' 4. TOTALES
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' This is the second call to c_PERC_PERCEPCIONES_, made after every deduction step
                ' has run.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_AJUS_AJUSTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With

        Catch ex As Exception
            ' An error raised by these calls themselves stops the remaining steps, while errors
            ' caught inside each step do not.
            MessageBox.Show("CLS_ROYAL_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
End Class
