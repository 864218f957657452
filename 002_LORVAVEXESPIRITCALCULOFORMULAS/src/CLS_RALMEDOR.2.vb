' Computes the earnings concepts of one payroll run for one worker and period by writing each
' concept's Total, Exento and Gravado into the shared concept collection. Each method reads the
' inputs Cap1 to Cap3 of its concept, derives Total, adds the taxable share to the running total
' PGR1 and adds any exempt share to EXEN, so running a method twice counts its amount twice.
' Concepts 19 and 21 cap their exempt share using GetSalarioMinimo_. The proportional vacation
' premium of concept 21 reads the totals of concepts 20 and 20A, so those must be computed first.
' Errors are shown in a message box and swallowed, and any updates made before the failure stay in
' place.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_RALMEDOR
    Implements I_FORMULARIO

#Region "PERCEPCIONES"
    ''' <summary>
    ''' Fixed-amount pattern, also used by concepts 13A, 16, 22 and 24: the first non-zero of Cap1,
    ''' Cap2 and Cap3 becomes Total, so Cap1 = 0 and Cap2 = 500 give 500. When all three are zero,
    ''' Total keeps whatever it held before the call.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("13").Cap1 <> 0 Then
                    .Item("13").Total = .Item("13").Cap1
                ElseIf .Item("13").Cap2 <> 0 Then
                    .Item("13").Total = .Item("13").Cap2
                ElseIf .Item("13").Cap3 <> 0 Then
                    .Item("13").Total = .Item("13").Cap3
                End If

                ' PGR1 is only ever increased here, so it accumulates the taxable amounts of all
                ' concepts computed in this run.
                .Item("PGR1").Total += .Item("13").Total

                ' Exento is fixed at zero, so the whole amount is taxable and Gravado equals
                ' Total.
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero rule as concept 13, applied to concept 13A.
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Cap1 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf .Item("13A").Cap2 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf .Item("13A").Cap3 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If

                .Item("PGR1").Total += .Item("13A").Total

                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is the taxable part and Cap2 the exempt part; each counts as zero when not captured,
    ''' and Cap3 is ignored.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim lpgr As Double = 0
                Dim lexen As Double = 0

                If .Item("14").Cap1 <> 0 Then lpgr = .Item("14").Cap1
                If .Item("14").Cap2 <> 0 Then lexen = .Item("14").Cap2
                ' Example: Cap1 = 300 and Cap2 = 200 give Total 500, with 300 added to PGR1 and
                ' 200 added to EXEN.
                .Item("14").Total = lpgr + lexen

                .Item("PGR1").Total += lpgr
                .Item("EXEN").Total += lexen

                .Item("14").Exento = lexen
                .Item("14").Gravado = lpgr
            End With

        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Each double shift counted in Cap1 pays two daily wages: Cap1 = 2 and SueldoDiario = 400 give
    ''' 2 × 800 = 1600.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' A captured concept with Cap1 = 0 is forced to 0. An uncaptured one uses the same
                ' product, which is also 0 when Cap1 is 0.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero rule as concept 13, applied to concept 16.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("16").Cap1 <> 0 Then
                    .Item("16").Total = .Item("16").Cap1
                ElseIf .Item("16").Cap2 <> 0 Then
                    .Item("16").Total = .Item("16").Cap2
                ElseIf .Item("16").Cap3 <> 0 Then
                    .Item("16").Total = .Item("16").Cap3
                End If

                .Item("PGR1").Total += .Item("16").Total
                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sunday premium is days × SueldoDiario × gPARAMS02.PrimaDominical. The exempt ceiling is one
    ''' GetSalarioMinimo_ value per day.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pMP As CLS_TRABAJADORc : pMP = mTRABAJADOR
            Dim pP As CLS_PERIODO : pP = mPERIODO
            Dim pC As CLS_COLLECTION_CONCEPTOS : pC = mCONCEPTOS
            Dim mSMDF As Double

            With pC
                ' Matches when either day count is non-zero or the concept is flagged as captured.
                ' A captured concept with both counts zero matches, but neither inner branch
                ' writes anything.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                    ' Cap2 takes precedence over Cap1 and skips the exclusion lists that the Cap1
                    ' branch checks.
                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * pMP.SueldoDiario * gPARAMS02.PrimaDominical
                        mSMDF = GetSalarioMinimo_(pMP, pP)

                        ' Example: Cap2 = 2, SueldoDiario = 500 and PrimaDominical = 0.25 give
                        ' Total 250. With a minimum wage of 100 the ceiling is 200, so EX19 and
                        ' Exento get 200 and the 50 above it goes to PGR1 as Gravado.
                        If .Item("19").Total > (mSMDF * .Item("19").Cap2) Then
                            .Item("EX19").Total = mSMDF * .Item("19").Cap2
                            .Item("PGR1").Total += .Item("19").Total - (mSMDF * .Item("19").Cap2)
                            .Item("19").Exento = mSMDF * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    ElseIf .Item("19").Cap1 <> 0 Then

                        ' InStr tests whether the trimmed code appears anywhere inside the
                        ' parameter string, so this is a substring match and not an exact code
                        ' match. Exit Function leaves concept 19 untouched and also skips the EXEN
                        ' addition at the end.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, pMP.TipoTrabajador.Trim, vbBinaryCompare) Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, pMP.ClaveDepartamento.Trim, vbBinaryCompare) Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, pMP.ClavePuesto.Trim, vbBinaryCompare) Then Exit Function

                        .Item("19").Total = .Item("19").Cap1 * pMP.SueldoDiario * gPARAMS02.PrimaDominical
                        mSMDF = GetSalarioMinimo_(pMP, pP)

                        ' Same ceiling split as the Cap2 branch, but using the Cap1 day count.
                        If .Item("19").Total > (mSMDF * .Item("19").Cap1) Then
                            .Item("EX19").Total = mSMDF * .Item("19").Cap1
                            .Item("PGR1").Total += .Item("19").Total - (mSMDF * .Item("19").Cap1)
                            .Item("19").Exento = mSMDF * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If

                ' EX19 is added to EXEN as it stands, so on paths where no branch wrote it, the
                ' value it already held is added.
                .Item("EXEN").Total += .Item("EX19").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1, Cap2 and Cap3 are all day counts, tried in that order and multiplied by SueldoDiario;
    ''' for example Cap2 = 6 with SueldoDiario 300 gives 1800.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pMP As CLS_TRABAJADORc : pMP = mTRABAJADOR
            Dim pC As CLS_COLLECTION_CONCEPTOS : pC = mCONCEPTOS

            With pC
                If .Item("20").Cap1 <> 0 Then
                    .Item("20").Total = .Item("20").Cap1 * pMP.SueldoDiario
                    ' Only the Cap1 path copies its day count into DVAC.Cap1; the Cap2 and Cap3
                    ' paths leave DVAC untouched.
                    .Item("DVAC").Cap1 = .Item("20").Cap1
                ElseIf .Item("20").Cap2 <> 0 Then
                    .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                ElseIf .Item("20").Cap3 <> 0 Then
                    .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                ' With nothing captured, DVAC.Total is used as the day count. If that is not
                ' positive either, Total keeps its previous value.
                ElseIf .Item("DVAC").Total > 0 Then
                    .Item("20").Total = pMP.SueldoDiario * .Item("DVAC").Total
                End If

                .Item("PGR1").Total += .Item("20").Total
                .Item("20").Exento = 0
                .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Cap1 is a day count multiplied by SueldoDiario, Cap2 is a fixed amount, and
    ''' otherwise Total is 0. When not captured, the method accrues vacation days from the last hire
    ''' anniversary up to FechaBaja.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim pMP As CLS_TRABAJADORc = mTRABAJADOR
        Dim pC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try
            If pC.Item("20A").Capturado Then
                If pC.Item("20A").Cap1 <> 0 Then
                    pC.Item("20A").Total = pC.Item("20A").Cap1 * pMP.SueldoDiario
                ElseIf pC.Item("20A").Cap2 <> 0 Then
                    pC.Item("20A").Total = pC.Item("20A").Cap2
                Else
                    pC.Item("20A").Total = 0
                End If

                pC.Item("PGR1").Total += pC.Item("20A").Total
                pC.Item("20A").Exento = 0
                pC.Item("20A").Gravado = pC.Item("20A").Total - pC.Item("20A").Exento
            Else
                ' If FechaBaja falls before the anniversary returned by fnUltimoAniversario, the
                ' start moves back one year so the counted span does not begin after the exit
                ' date.
                Dim aniversario As Date = fnUltimoAniversario(pMP.FechaIngreso)
                If pMP.FechaBaja < aniversario Then
                    aniversario = DateAdd(DateInterval.Year, -1, aniversario)
                End If

                ' The +1 counts both the anniversary and FechaBaja, so identical dates give 1 day.
                Dim diasTrabajados As Int32 = DateDiff(DateInterval.Day, aniversario, pMP.FechaBaja) + 1
                ' Example: PrestacionVacaciones = 12 days per year over 73 days worked gives 12 /
                ' 365 × 73 = 2.4 days; at SueldoDiario 500 that is 1200.
                Dim vacacionesDiarias As Double = pMP.PrestacionVacaciones / 365
                Dim vacacionesPercibir As Double = vacacionesDiarias * diasTrabajados
                Dim vacacionesExento As Double = vacacionesPercibir * pMP.SueldoDiario
                Dim primaVacacional As Double = (vacacionesExento + pC.Item("20A").Total) * (pMP.PrestacionPrimaVacacional / 100)

                ' Cap1 is overwritten with the fractional accrued day count, so the captured input
                ' is replaced after this call. The amount stored in Total is treated as fully
                ' taxable.
                pC.Item("20A").Cap1 = vacacionesPercibir
                pC.Item("20A").Total = vacacionesExento

                pC.Item("PGR1").Total += vacacionesExento
                pC.Item("20A").Exento = 0
                pC.Item("20A").Gravado = pC.Item("20A").Total - pC.Item("20A").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' gPARAMS02.TipoPrimaVacacional selects "P" for proportional or "A" for the hire anniversary;
    ''' any other value leaves concepts 21, EX21 and EXEN untouched. mCONCEPTOSANUALES may be
    ''' Nothing, and both methods then cap the exemption per call instead of against the year's
    ''' accumulated exemption.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pMP As CLS_TRABAJADORc = mTRABAJADOR
            Dim pP As CLS_PERIODO = mPERIODO
            Dim cAnuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            If gPARAMS02.TipoPrimaVacacional = "P" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(pMP, pP, pC, cAnuales)
            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(pMP, pP, pC, cAnuales)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pMP As CLS_TRABAJADORc = mTRABAJADOR
            Dim pP As CLS_PERIODO = mPERIODO
            Dim cAnuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            ' The exempt ceiling is 15 times the GetSalarioMinimo_ value, for example 15 × 100 =
            ' 1500.
            Dim mSMG As Double = GetSalarioMinimo_(pMP, pP) * 15
            ' When captured, Total is Cap1 days × SueldoDiario × 25%, or the fixed amount in Cap2,
            ' or Cap3 percent of concepts 20 plus 20A, and otherwise 0.
            If pC.Item("21").Capturado Then
                If pC.Item("21").Cap1 <> 0 Then
                    pC.Item("21").Total = pC.Item("21").Cap1 * pMP.SueldoDiario * 0.25
                ElseIf pC.Item("21").Cap2 <> 0 Then
                    pC.Item("21").Total = pC.Item("21").Cap2
                ElseIf pC.Item("21").Cap3 <> 0 Then
                    pC.Item("21").Total = ((pC.Item("20").Total + pC.Item("20A").Total) * (pC.Item("21").Cap3 / 100))
                Else
                    pC.Item("21").Total = 0
                End If
            Else
                ' When not captured, Total is 25% of the vacation pay in concepts 20 and 20A,
                ' which must already be computed in this run; for example 1800 + 1200 gives 750.
                pC.Item("21").Total = (pC.Item("20").Total + pC.Item("20A").Total) * 0.25
            End If

            If cAnuales IsNot Nothing Then
                Dim ex21 As CLS_CONCEPTO = cAnuales.Item("EX21")
                Dim remanente As Double
                ' The remaining exemption is the full ceiling in the first period of the year.
                ' Otherwise it is the ceiling minus EX21's AcumuladoAnual, floored at zero.
                ' Example: with a ceiling of 1500 and 1200 already exempt, 300 remain; a Total of
                ' 500 then gives EX21 and Exento 300, and 200 goes to PGR1.
                If pP.IsAnioInicio Then
                    remanente = mSMG
                Else
                    remanente = mSMG - ex21.AcumuladoAnual
                End If
                If remanente < 0 Then remanente = 0
                ' When remanente equals Total the Else branch runs with the same outcome: the
                ' whole amount is exempt and nothing is added to PGR1.
                If remanente > pC.Item("21").Total Then
                    pC.Item("EX21").Total = pC.Item("21").Total
                    pC.Item("21").Exento = pC.Item("21").Total
                    pC.Item("21").Gravado = pC.Item("21").Total - pC.Item("21").Exento
                Else
                    pC.Item("EX21").Total = remanente
                    pC.Item("PGR1").Total += (pC.Item("21").Total - remanente)
                    pC.Item("21").Exento = remanente
                    pC.Item("21").Gravado = pC.Item("21").Total - pC.Item("21").Exento
                End If
            Else
                ' Without annual data the ceiling applies to this payment alone. A zero or
                ' negative Total takes the Else branch and is recorded as fully exempt.
                If mSMG < pC.Item("21").Total And pC.Item("21").Total > 0 Then
                    pC.Item("EX21").Total = mSMG
                    pC.Item("PGR1").Total += (pC.Item("21").Total - mSMG)
                    pC.Item("21").Exento = mSMG
                    pC.Item("21").Gravado = pC.Item("21").Total - pC.Item("21").Exento
                Else
                    pC.Item("EX21").Total = pC.Item("21").Total
                    pC.Item("21").Exento = pC.Item("21").Total
                    pC.Item("21").Gravado = pC.Item("21").Total - pC.Item("21").Exento
                End If
            End If

            ' EX21 is added to EXEN on every path through this method.
            pC.Item("EXEN").Total += pC.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Days and percentage come from dbTIPOSINTEGRACION, looked up by worker type and years of
    ''' service.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pMP As CLS_TRABAJADORc = mTRABAJADOR
            Dim pP As CLS_PERIODO = mPERIODO
            Dim cAnuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mSMG As Double = GetSalarioMinimo_(pMP, pP) * 15

            ' A FechaIngreso equal to Nothing, which is the default Date value, falls back to
            ' FechaAlta.
            Dim fechaIngreso As Date = IIf(pMP.FechaIngreso = Nothing, pMP.FechaAlta, pMP.FechaIngreso)

            ' Pays only when the worker joined before the period starts and the period spans
            ' the hire-date anniversary, built from fechaIngreso in the year of the period.
            ' In any other period concept 21 is left as it was.
            Dim fechaAniversario As Date = fechaIngreso.AddYears(pP.FechaFinal.Year - fechaIngreso.Year)
            ' For a period that crosses the year end, the anniversary in FechaFinal's year can lie
            ' after the period, so the anniversary in FechaInicial's year is used instead.
            If fechaAniversario > pP.FechaFinal Then fechaAniversario = fechaIngreso.AddYears(pP.FechaInicial.Year - fechaIngreso.Year)
            If fechaIngreso < pP.FechaInicial And pP.FechaInicial <= fechaAniversario And pP.FechaFinal >= fechaAniversario Then
                ' Years of service are the days from fechaIngreso to two months before the period
                ' start, divided by 365, truncated, plus one. Example: 1900 / 365 = 5.2, truncated
                ' to 5, gives service year 6 for the table lookup.
                Dim aniversario As Double = DateDiff(DateInterval.Day, fechaIngreso, pP.FechaInicial.AddMonths(-2)) / 365
                aniversario = Convert.ToDouble(Decimal.Truncate(aniversario))
                aniversario += 1

                Dim diasVacaciones As Int32 = 0
                Dim porcentajePrima As Int32 = 0
                ' Single quotes in the worker type are doubled so the DataTable.Select filter
                ' stays valid. antiguedad is compared against the year number as quoted text. With
                ' no matching row both values stay 0, so Total is 0.
                Dim row = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & aniversario & "'")
                If row.Length > 0 Then
                    diasVacaciones = row(0).Item("dias_vacaciones")
                    porcentajePrima = row(0).Item("porcentaje_prima")
                End If
                ' Example: 12 days × SueldoDiario 400 × 25 / 100 = 1200.
                pC.Item("21").Total = diasVacaciones * pMP.SueldoDiario * (porcentajePrima / 100)

                ' Same exemption split as the proportional method, against the ceiling of 15 ×
                ' GetSalarioMinimo_.
                If cAnuales IsNot Nothing Then
                    Dim ex21 As CLS_CONCEPTO = cAnuales.Item("EX21")
                    Dim remanente As Double
                    If pP.IsAnioInicio Then
                        remanente = mSMG
                    Else
                        remanente = mSMG - ex21.AcumuladoAnual
                    End If
                    If remanente < 0 Then remanente = 0
                    If remanente > pC.Item("21").Total Then
                        pC.Item("EX21").Total = pC.Item("21").Total
                        pC.Item("21").Exento = pC.Item("21").Total
                        pC.Item("21").Gravado = pC.Item("21").Total - pC.Item("21").Exento
                    Else
                        pC.Item("EX21").Total = remanente
                        pC.Item("PGR1").Total += (pC.Item("21").Total - remanente)
                        pC.Item("21").Exento = remanente
                        pC.Item("21").Gravado = pC.Item("21").Total - pC.Item("21").Exento
                    End If
                Else
                    If mSMG < pC.Item("21").Total And pC.Item("21").Total > 0 Then
                        pC.Item("EX21").Total = mSMG
                        pC.Item("PGR1").Total += (pC.Item("21").Total - mSMG)
                        pC.Item("21").Exento = mSMG
                        pC.Item("21").Gravado = pC.Item("21").Total - pC.Item("21").Exento
                    Else
                        pC.Item("EX21").Total = pC.Item("21").Total
                        pC.Item("21").Exento = pC.Item("21").Total
                        pC.Item("21").Gravado = pC.Item("21").Total - pC.Item("21").Exento
                    End If
                End If
            End If

            ' This line also runs when the period does not span the anniversary, adding whatever
            ' EX21's Total already holds to EXEN.
            pC.Item("EXEN").Total += pC.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Total is Cap1 days × SueldoDiario × Cap2 percent, which needs both to be
    ''' non-zero; for example 10 × 300 × 25 / 100 = 750. Failing that, Cap3 is used as a fixed
    ''' amount. Otherwise Total keeps its previous value, and the whole amount is taxable with no
    ''' exempt ceiling.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pMP As CLS_TRABAJADORc = mTRABAJADOR
            Dim pP As CLS_PERIODO = mPERIODO

            If pC.Item("21A").Capturado Then
                If pC.Item("21A").Cap1 <> 0 AndAlso pC.Item("21A").Cap2 <> 0 Then
                    pC.Item("21A").Total = pC.Item("21A").Cap1 * pMP.SueldoDiario * (pC.Item("21A").Cap2 / 100)
                ElseIf pC.Item("21A").Cap3 <> 0 Then
                    pC.Item("21A").Total = pC.Item("21A").Cap3
                End If
            End If

            pC.Item("PGR1").Total += pC.Item("21A").Total
            pC.Item("21A").Exento = 0
            pC.Item("21A").Gravado = pC.Item("21A").Total - pC.Item("21A").Exento
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero rule as concept 13, applied to concept 22.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If

                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is a weekly amount prorated by the day count in DVIG.Total, which must be set before
    ''' this runs; for example 700 / 7 × 5 = 500. Cap2 and Cap3 are fixed amounts.
    ''' </summary>
    Public Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = (.Item("23").Cap1 / 7) * .Item("DVIG").Total
                ElseIf .Item("23").Cap2 <> 0 Then
                    .Item("23").Total = .Item("23").Cap2
                ElseIf .Item("23").Cap3 <> 0 Then
                    .Item("23").Total = .Item("23").Cap3
                End If

                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero rule as concept 13, applied to concept 24.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If

                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function
#End Region

End Class
