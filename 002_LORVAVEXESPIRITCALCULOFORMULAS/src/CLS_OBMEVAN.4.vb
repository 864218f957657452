' Computes payroll concept amounts for one worker in one period, writing Total, Exento and Gravado
' on entries of a concepts collection keyed by code strings. The simpler perceptions take a
' captured Cap1 when present, otherwise another concept's value or a formula, and add their Total
' into the PGR1 or PGR2 accumulators. The overtime routine merges time-extra records by week and
' splits each week's hours into double and triple hours. It then prices doubles, holidays, rest
' days and fixed hours through private helpers that return a Double array of amount, exempt,
' taxable and running exempt, while drawing down a weekly exempt allowance. Errors are shown in a
' message box rather than raised.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept 68A from its own captured Cap1, or otherwise from the Cap1 of concept 27H.
    ''' Negative or zero results become 0, and the whole amount is taxable.
    ''' </summary>
    Function d_68A_PrestamoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' When 68A is not captured, Cap1 of 27H is copied even if 27H was never
                    ' captured itself.
                    If .Item("68A").Capturado Then
                        .Item("68A").Total = .Item("68A").Cap1
                    Else
                        .Item("68A").Total = .Item("27H").Cap1
                    End If
                    ' Clamps the result so a negative source value never produces a negative
                    ' perception, for example -50 becomes 0.
                    If .Item("68A").Total <= 0 Then .Item("68A").Total = 0
                    .Item("68A").Exento = 0
                    .Item("68A").Gravado = .Item("68A").Total - .Item("68A").Exento
                End With
            End With
        Catch ex As Exception : MessageBox.Show("d_68A_PrestamoEspecial : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 overrides Total; otherwise the Total already on concept 07 is kept. Either
    ''' way that Total is added into PGR1, so calling this twice in one calculation counts it twice.
    ''' </summary>
    Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                ' PGR1 is a running accumulator that other perception methods also add into, so it
                ' must be cleared by the caller before the sequence starts.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

            End With
        Catch ex As Exception : MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as concept 07, applied to concept 08: the captured Cap1 overrides Total, the
    ''' Total is added to PGR1, and the amount is fully taxable.
    ''' </summary>
    Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento

            End With
        Catch ex As Exception : MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 08A as sixteen days of a guide daily rate minus what concept 31 already
    ''' paid, unless a captured value is given. The result is added into PGR2 and treated as fully
    ''' taxable.
    ''' </summary>
    Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim SalMinGuia As Double, Compensacion As Double
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Total is cleared first, so when 08A is not captured and concept 31 is zero,
                    ' the concept ends at 0 and adds nothing to PGR2.
                    .Item("08A").Total = 0
                    ' The worker's basic kardex is loaded before any concept values are read.
                    mTRABAJADOR.LoadKardexBasico()

                    If .Item("08A").Capturado Then
                        .Item("08A").Total = .Item("08A").Cap1
                    Else

                        ' AplicaUma = "SI" selects the UMA daily value, and any other text selects
                        ' the minimum wage. For example, a guide rate of 100 gives a Compensacion
                        ' of 1600.
                        SalMinGuia = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        Compensacion = SalMinGuia * 16

                        ' Only a nonzero concept 31 triggers the formula. For example, with
                        ' Compensacion 1600 and concept 31 at 1200, 08A is 400; the difference is
                        ' used as is, with no lower bound.
                        If .Item("31").Total <> 0 Then
                            .Item("08A").Total = (Compensacion - .Item("31").Total)
                        End If

                    End If
                    .Item("PGR2").Total += .Item("08A").Total
                    .Item("08A").Exento = 0
                    .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento



                End With
            End With
        Catch ex As Exception : MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds overtime, holiday, rest-day and fixed-hour concepts (10, 11, 15, 17, 18, 10C) from
    ''' the time-extra records. It accumulates exempt parts into EX10, EX17 and EX18, then adds
    ''' those into EXEN. It depends on the concepts having been cleared and on PGR1 and EXEN being
    ''' accumulators.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTIEMPoEXTRANORMK As CLS_TIEMPoEXTRA
        Dim DarExHrsDbl As Double
        Dim DarExHrsTrp As Double
        Dim EX10VSA As Double, EX10VSG As Double, AcumEx As Double, AcumHrsEx As Double
        Dim montoHorasDoblesTemp As Double()
        Dim montoHorasTriplesTemp As Double()
        Dim HorasDespensaTemp As Double()
        Dim HorasFijasTemp As Double()

        Dim mes As Integer
        Dim AcumulaHrsG As Double
        Dim AcumHrsTr As Double
        Dim nExentos As Integer

        ' With no time-extra collection the function returns immediately and leaves every concept
        ' unchanged, including any values from a previous run.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        ' Cap1 and Total are zeroed so the loops below can accumulate with +=. The
                        ' Exento fields of these concepts are not cleared here, so their +=
                        ' additions build on whatever value they hold on entry.
                        .Item("10").Cap1 = 0
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0

                        .Item("10C").Cap1 = 0
                        .Item("10C").Total = 0


                        .Item("11").Cap1 = 0
                        .Item("11").Total = 0

                        .Item("15").Cap1 = 0
                        .Item("15").Total = 0

                        .Item("17").Cap1 = 0
                        .Item("17").Total = 0
                        .Item("EX17").Total = 0

                        .Item("18").Cap1 = 0
                        .Item("18").Total = 0

                        .Item("EX18").Total = 0

                        .Item("HRSEX").Total = 0
                        .Item("HRSTR").Total = 0

                        AcumulaHrsG = 0
                        ' mhe collects one merged CLS_TIEMPoEXTRA per week, keyed by the week
                        ' number as text.
                        Dim mhe As CLS_TIEMPoEXTRA_COLLECTION = New CLS_TIEMPoEXTRA_COLLECTION
                        Dim semActual As Integer
                        Dim sw As Integer = 0
                        Dim CHrs As CLS_TIEMPoEXTRA

                        ' Records are merged only when they follow one another with the same
                        ' Semana, because semActual holds just the previous record's week. The
                        ' input is therefore expected in week order. sw ends as the number of
                        ' source records, not the number of weeks.
                        For Each someHrs As CLS_TIEMPoEXTRA In mCONCEPTOSHrs

                            sw += 1
                            If CInt(someHrs.Semana) <> semActual Then
                                CHrs = New CLS_TIEMPoEXTRA
                                CHrs.ClaveConcepto = someHrs.Semana.ToString
                            Else
                                ' For a repeated week, the merged record already stored under that
                                ' week key is fetched and summed into.
                                CHrs = mhe.Item(someHrs.Semana.ToString)
                            End If

                            CHrs.DescansoActuales += someHrs.DescansoActuales
                            CHrs.DescansoAnteriores += someHrs.DescansoAnteriores
                            CHrs.DescansoTotal += someHrs.DescansoTotal
                            CHrs.FestivoActual += someHrs.FestivoActual
                            CHrs.FestivoAnteriores += someHrs.FestivoAnteriores
                            CHrs.FestivoTotal += someHrs.FestivoTotal
                            CHrs.HorasExtraActuales += someHrs.HorasExtraActuales
                            CHrs.HorasExtraAnteriores += someHrs.HorasExtraAnteriores
                            CHrs.HorasExtraTotales += someHrs.HorasExtraTotales
                            CHrs.HorasExtra_fijas += someHrs.HorasExtra_fijas

                            CHrs.ClavePeriodo = someHrs.ClavePeriodo
                            CHrs.Semana = someHrs.Semana

                            mhe.Add(CHrs)
                            semActual = someHrs.Semana
                        Next
                        semActual = 0

                        ' VACD is the daily base for the exempt allowance. Concept 10's Exento_UMA
                        ' flag picks the UMA daily value; otherwise the minimum wage is used.
                        Dim VACD As Double = CDbl(IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))


                        For Each mhea As CLS_TIEMPoEXTRA In mhe
                            ' VACS is recreated on each pass, so every merged week starts with a
                            ' fresh allowance of 5 base days, or 10 when the period category
                            ' starts with Q. With a base of 100 that is 500 or 1000.
                            Dim nExe As Integer = CInt(IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5))
                            Dim VACS As Double = VACD * nExe
                            ' AcumulaHrsG carries the exempt amount used so far within one week
                            ' and restarts at 0 when the week changes.
                            If mhea.Semana <> semActual Then
                                AcumulaHrsG = 0
                            End If

                            ' AcumHrsEx is set to the record count sw and passed to the helpers as
                            ' their nExentos argument. SUB_DESCANSO_ multiplies its exempt cap by
                            ' this value.
                            AcumHrsEx = sw

                            ' Weekly hours up to 9 are doubles and the rest are triples; Q
                            ' categories use 18. For example, 12 weekly hours give 9 doubles and 3
                            ' triples, and 7 hours give 7 doubles and 0 triples.
                            Dim nExentosHE As Integer = CInt(IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9))
                            nExentos = nExentosHE

                            mhea.HorasExtraDobles += IIf(mhea.HorasExtraActuales >= nExentos, nExentos, mhea.HorasExtraActuales)
                            mhea.HorasExtraTriples += IIf(mhea.HorasExtraActuales >= nExentos, mhea.HorasExtraActuales - nExentos, 0)

                            If Not CHrs.IsSemanaTrunca Then


                                ' Index 0 is the double-hour amount, 1 its exempt part, 2 its
                                ' taxable part, and 3 the week's exempt total after this amount,
                                ' which is added into AcumulaHrsG.
                                montoHorasDoblesTemp = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mhea.HorasExtraDobles, 0, AcumHrsEx, AcumulaHrsG, .Item("10").Exento_UMA)

                                .Item("10").Cap1 += mhea.HorasExtraDobles
                                .Item("10").Total += montoHorasDoblesTemp(0)
                                AcumulaHrsG += montoHorasDoblesTemp(3)


                                EX10VSG = montoHorasDoblesTemp(1)

                                .Item("HRSEX").Total += mhea.HorasExtraDobles

                                ' When the exempt part reaches the remaining allowance, only VACS
                                ' is exempted and the allowance is used up. Otherwise the whole
                                ' exempt part counts, the taxable part goes to PGR1, and VACS
                                ' shrinks by the exempt amount, floored at 0.
                                If EX10VSG >= VACS Then
                                    .Item("EX10").Total += VACS
                                    .Item("10").Exento += VACS
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    VACS = 0
                                Else
                                    .Item("EX10").Total += montoHorasDoblesTemp(1)
                                    .Item("PGR1").Total += montoHorasDoblesTemp(2)
                                    .Item("10").Exento += montoHorasDoblesTemp(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    VACS -= montoHorasDoblesTemp(1)
                                    VACS = IIf(VACS <= 0, 0, VACS)
                                End If

                            End If

                            ' Triple hours are priced at three times the hourly wage (SueldoDiario
                            ' / 8) and are fully taxable. For example, a daily wage of 400 and 3
                            ' hours give 450.
                            montoHorasTriplesTemp = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mhea.HorasExtraTriples)

                            ' HorasDespensaTemp is computed from the triple hours but is not read
                            ' afterward in this method.
                            HorasDespensaTemp = SUB_HORAS_EXTRAS_DOBLES_01_(mTRABAJADOR, mhea.HorasExtraTriples)
                            .Item("HRSTR").Total += mhea.HorasExtraTriples

                            ' When TipoNomina is not "3", the triple hours are only recorded on
                            ' concept 15 as captured Cap1, with no amount set here. Payroll type
                            ' "3" prices them on concept 11 and adds them to PGR1 as fully
                            ' taxable.
                            If mPERIODO.TipoNomina <> "3" Then
                                .Item("15").Cap1 += mhea.HorasExtraTriples
                                .Item("15").Capturado = True
                            Else
                                .Item("11").Cap1 += mhea.HorasExtraTriples
                                .Item("11").Total += montoHorasTriplesTemp(0)
                                .Item("PGR1").Total += montoHorasTriplesTemp(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                            End If

                            'Festivos
                            Dim montoH As Double() = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mhea.FestivoActual, 0, AcumHrsEx, AcumulaHrsG, .Item("17").Exento_UMA)

                            ' Holiday amounts follow the same allowance logic as the doubles. They
                            ' draw on whatever VACS is left after the double hours of the same
                            ' week.
                            .Item("17").Cap1 += mhea.FestivoActual
                            .Item("17").Total += montoH(0)
                            AcumulaHrsG += montoH(3)


                            EX10VSG = montoH(1)
                            ' When the allowance is already exhausted, the inner branches only
                            ' recompute Gravado and keep VACS at 0; no exempt amount is added.
                            If EX10VSG >= VACS Then
                                If VACS > 0 Then
                                    .Item("EX17").Total += VACS
                                    .Item("17").Exento += VACS
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    VACS = 0
                                Else
                                    If .Item("17").Total <> Decimal.Zero Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        VACS = 0
                                    End If
                                End If
                            Else
                                ' A nonzero exempt part below the remaining allowance is fully
                                ' exempted, and the allowance is reduced by it.
                                If EX10VSG <> Decimal.Zero Then
                                    .Item("EX17").Total += EX10VSG
                                    .Item("17").Exento += EX10VSG
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    VACS -= EX10VSG
                                    VACS = IIf(VACS <= 0, 0, VACS)
                                Else
                                    If .Item("17").Total <> Decimal.Zero And EX10VSG > Decimal.Zero Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        VACS = 0
                                    End If
                                End If
                            End If


                            ' Rest days are priced and exempted the same way, using whatever VACS
                            ' the doubles and holidays left for this week.
                            Dim montoDescanso As Double() = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mhea.DescansoActuales, 0, AcumHrsEx, AcumulaHrsG, .Item("18").Exento_UMA)

                            .Item("18").Cap1 += mhea.DescansoActuales
                            .Item("18").Total += montoDescanso(0)
                            AcumulaHrsG += montoDescanso(3)

                            EX10VSG = montoDescanso(1)
                            If EX10VSG >= VACS Then
                                If VACS > 0 Then
                                    .Item("EX18").Total += VACS
                                    .Item("18").Exento += VACS
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    VACS = 0
                                Else
                                    If .Item("18").Total <> Decimal.Zero And EX10VSG > Decimal.Zero Then
                                        .Item("EX18").Total += 0
                                        .Item("18").Exento += 0
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        VACS = 0
                                    End If
                                End If
                            Else
                                If EX10VSG <> Decimal.Zero Then
                                    .Item("EX18").Total += EX10VSG
                                    .Item("18").Exento += EX10VSG
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    VACS -= EX10VSG
                                    VACS = IIf(VACS <= 0, 0, VACS)
                                Else
                                    If .Item("18").Total <> Decimal.Zero And EX10VSG >= Decimal.Zero Then
                                        .Item("EX18").Total += 0
                                        .Item("18").Exento += 0
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        VACS = 0
                                    End If

                                End If
                            End If

                            semActual = mhea.Semana

                            ' Fixed overtime hours use their own helper. It has no week
                            ' accumulation, so index 1, the exempt part, is what gets added to
                            ' AcumulaHrsG.
                            HorasFijasTemp = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mhea.HorasExtra_fijas, 0, AcumHrsEx, AcumulaHrsG, .Item("10C").Exento_UMA)
                            .Item("10C").Cap1 += mhea.HorasExtra_fijas
                            .Item("10C").Total += HorasFijasTemp(0)
                            AcumulaHrsG += HorasFijasTemp(1)

                            EX10VSG = HorasFijasTemp(1)
                            ' The fixed-hour exempt amount counts toward EX10, the same bucket as
                            ' the double hours, so EX10 holds the exempt parts of both concepts 10
                            ' and 10C.
                            If EX10VSG >= VACS And VACS > 0 Then
                                .Item("EX10").Total += VACS
                                .Item("10C").Exento += VACS
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                VACS = 0
                            ElseIf EX10VSG > Decimal.Zero And VACS > Decimal.Zero And EX10VSG < VACS Then
                                .Item("EX10").Total += HorasFijasTemp(1)
                                .Item("10C").Exento += HorasFijasTemp(1)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                ' The allowance here is reduced by the rest-day helper's exempt
                                ' value, montoDescanso(1), and then floored at 0.
                                VACS -= montoDescanso(1)
                                VACS = IIf(VACS <= 0, 0, VACS)
                            Else
                                If .Item("10C").Total <> Decimal.Zero And EX10VSG >= Decimal.Zero Then
                                    .Item("EX10").Total += 0
                                    .Item("10C").Exento += 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    VACS = 0
                                End If
                            End If
                            semActual = mhea.Semana

                        Next
                        ' EXEN receives the exempt totals of all weeks at once, after the loop has
                        ' finished.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total
                    End With
                End With
            End With
        Catch ex As Exception : MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices hours at double the hourly wage, which is SueldoDiario / 8. Index 0 and index 2 hold
    ''' the same amount, and indexes 1 and 3 stay 0, so the whole amount is taxable. Zero or
    ''' negative hours return an all-zero array.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal Horas As Double) As Double()
        With mTRABAJADOR
            Dim montoHrsExt(3) As Double
            Try
                If Horas > 0 Then
                    montoHrsExt(0) = ((.SueldoDiario / 8) * 2 * Horas)
                    montoHrsExt(2) = montoHrsExt(0)

                    montoHrsExt(2) = montoHrsExt(0)
                End If
                Return montoHrsExt
            Catch ex As Exception : MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message) : Exit Function
            End Try
        End With
    End Function
    ''' <summary>
    ''' Prices hours at triple the hourly wage, SueldoDiario / 8. The amount goes in both index 0
    ''' and index 2, so it is fully taxable. On an error it returns Nothing after showing the
    ''' message.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal Horas As Double) As Double()

        With mTRABAJADOR
            Dim montoHrsExt(3) As Double

            Try

                If Horas > 0 Then
                    montoHrsExt(0) = ((.SueldoDiario / 8) * 3 * Horas)
                    montoHrsExt(2) = montoHrsExt(0)

                    montoHrsExt(2) = montoHrsExt(0)
                End If
                Return montoHrsExt
            Catch ex As Exception : MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message) : Exit Function
            End Try
        End With
    End Function
    ''' <summary>
    ''' Returns [amount, exempt, taxable, week exempt so far]. The exempt part is half the amount,
    ''' capped at 5 or 10 base days depending on the category. A worker at or below the minimum wage
    ''' gets the whole amount exempt. MontoAnterior and nExentos are not used.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal Horas As Double, _
                           ByVal MontoAnterior As Double, _
                           ByVal nExentos As Integer,
                           ByVal AcumEx As Double,
                           ByVal ExentoUMA As Boolean) As Double()
        With mTRABAJADOR
            With mPERIODO
                Dim montoHrsExt(4) As Double
                Try

                    If Horas > 0 Then
                        Dim SalDiarioUMASemestral As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        Dim nExe As Double = CDbl(IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5))
                        Dim TopeExento As Double = SalDiarioUMASemestral * nExe

                        montoHrsExt(0) = ((mTRABAJADOR.SueldoDiario / 8) * 2 * Horas)
                        ' At or below the minimum wage, the whole amount is exempt and index 2
                        ' stays 0.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            montoHrsExt(1) = montoHrsExt(0)
                            montoHrsExt(3) = montoHrsExt(0)
                        ElseIf montoHrsExt(0) / 2 <= TopeExento Then
                            montoHrsExt(1) = montoHrsExt(0) / 2
                            montoHrsExt(2) = montoHrsExt(0) / 2
                            montoHrsExt(3) = montoHrsExt(0) / 2
                        Else
                            montoHrsExt(1) = TopeExento
                            montoHrsExt(2) = montoHrsExt(0) - (TopeExento)
                            montoHrsExt(3) = TopeExento
                        End If

                        ' The week's running exempt AcumEx limits this amount. Continuing the
                        ' example with AcumEx 100, 100 + 450 exceeds 500, so exempt becomes 400
                        ' and index 3 becomes 500. Index 2 is not recalculated.
                        If AcumEx + montoHrsExt(3) > TopeExento Then
                            montoHrsExt(1) = TopeExento - AcumEx
                            If montoHrsExt(1) < 0 Then montoHrsExt(1) = 0
                            montoHrsExt(3) = TopeExento
                        Else
                            montoHrsExt(3) = AcumEx + montoHrsExt(3)
                        End If

                    End If
                    Return montoHrsExt
                Catch ex As Exception : MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message) : Exit Function
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Prices fixed overtime as twice SueldoDiario / 7 per hour, with the exempt cap always 5 base
    ''' days whatever the category. Unlike the double-hour helper, it does not limit the result by
    ''' AcumEx, and index 3 holds only this amount's exempt share.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal Horas As Double, _
                           ByVal MontoAnterior As Double, _
                           ByVal nExentos As Integer,
                           ByVal AcumEx As Double,
                           ByVal ExentoUMA As Boolean) As Double()
        With mTRABAJADOR
            With mPERIODO
                Dim montoHrsExt(4) As Double
                Try

                    If Horas > 0 Then
                        Dim SalDiarioUMASemestral As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        Const nExe As Integer = 5
                        Dim TopeExento As Double = SalDiarioUMASemestral * nExe


                        ' Example: a daily wage of 350 and 4 hours give 350 / 7 × 2 × 4 = 400, of
                        ' which half (200) is exempt when the cap of 5 base days allows it.
                        montoHrsExt(0) = (mTRABAJADOR.SueldoDiario / 7) * 2 * Horas
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            montoHrsExt(1) = montoHrsExt(0)
                            montoHrsExt(3) = montoHrsExt(0)
                        ElseIf montoHrsExt(0) / 2 <= TopeExento Then
                            montoHrsExt(1) = montoHrsExt(0) / 2
                            montoHrsExt(2) = montoHrsExt(0) / 2
                            montoHrsExt(3) = montoHrsExt(0) / 2
                        Else
                            montoHrsExt(1) = TopeExento
                            montoHrsExt(2) = montoHrsExt(0) - (TopeExento)
                            montoHrsExt(3) = TopeExento
                        End If

                    End If
                    Return montoHrsExt
                Catch ex As Exception : MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message) : Exit Function
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Prices rest days at twice the daily wage per day and splits exempt and taxable like the
    ''' double-hour helper. The cap here is the base rate × 5 × nExentos, which the caller fills
    ''' with the record count.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal Dias As Double, _
                                    ByVal MontoAnterior As Double, _
                                    ByVal nExentos As Double,
                                    ByVal AcumEx As Double,
                                    ByVal ExentoUMA As Boolean) As Double()
        With mTRABAJADOR
            With mPERIODO
                Dim montoD(4) As Double
                Try

                    If Dias > 0 Then
                        Dim SalDiarioUMASemestral As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        ' Example: a base of 100 and nExentos 2 give TopeExento 1000. A daily wage
                        ' of 400 and 1 day give 800, so exempt is 400 and taxable is 400.
                        Dim TopeExento As Double = SalDiarioUMASemestral * 5 * nExentos

                        montoD(0) = (mTRABAJADOR.SueldoDiario * 2 * Dias)

                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            montoD(1) = montoD(0)
                            montoD(3) = montoD(0)
                        ElseIf montoD(0) / 2 <= TopeExento Then
                            montoD(1) = montoD(0) / 2
                            montoD(2) = montoD(0) / 2
                            montoD(3) = montoD(0) / 2
                        Else
                            montoD(1) = TopeExento
                            montoD(2) = montoD(0) - (TopeExento)
                            montoD(3) = TopeExento
                        End If


                        ' Clamps the exempt part against the amount already used, so the running
                        ' total in index 3 never exceeds TopeExento.
                        If AcumEx + montoD(3) > TopeExento Then
                            montoD(1) = TopeExento - AcumEx
                            If montoD(1) < 0 Then montoD(1) = 0
                            montoD(3) = TopeExento
                        Else
                            montoD(3) = AcumEx + montoD(3)
                        End If

                    End If
                    Return montoD
                Catch ex As Exception : MessageBox.Show("SUB_DESCANSO_ : " & ex.Message) : Exit Function
                End Try
            End With
        End With
    End Function

End Class
