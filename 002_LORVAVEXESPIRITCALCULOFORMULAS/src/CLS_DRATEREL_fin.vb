' Computes the final-payment concepts of a worker leaving on the CLS_FINIQUITO's FechaBaja,
' writing every result into the CLS_COLLECTION_CONCEPTOS passed in; each function reads and sets
' Total, Exento, Gravado and the captured fields Cap1 to Cap3 of one or a few concepts keyed by
' code. ProcesarCalculoFiniquito drives the run in a fixed order: day counters first, then
' perceptions, then perception totals, tax, deductions, employer provisions and final totals,
' because later steps read values that earlier ones left in the collection. The accumulators PGR1,
' PGR2, PGR3 and EXEN are shared state that perceptions add their taxed and exempt parts to, so
' running an adding step twice would count its amount twice. In many steps an entry marked
' Capturado, or with a nonzero Cap field, replaces the computed value. Each function catches its
' own errors and shows them in a message box, keeping whatever it had already written and letting
' the run go on.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

Partial Public Class CLS_DRATEREL_fin : Inherits CLS_DRATEREL

    Private OPERACION As String

    ''' <summary>
    ''' Fills concepts 10, 11, 17 and 18 from their captured fields and splits 10, 17 and 18 into
    ''' exempt and taxed parts that share one limit, mTopePrimer. Exempt parts land on EX10, EX17
    ''' and EX18 and are added to EXEN at the end; taxed parts are added to PGR1 as they are found.
    ''' Each of the four is computed only when its Capturado flag is set. mCONCEPTOSHrs is not read.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                Dim mSalMin As Double
                Dim mDiasZona As Integer
                Dim mTopePrimer As Double
                Dim mTrab As CLS_TRABAJADOR = mTRABAJADOR
                Dim mPer As CLS_PERIODO = mPERIODO

                ' 10, 11 and EX10 start from zero so an entry that is not captured ends at zero,
                ' and so the tests for 17 and 18 see EX10 as zero when 10 is not captured.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0


                ' mDiasZona doubles the limit once 10's Cap1 reaches 9, and it is read before the
                ' captured test: Cap1 6 gives 1, Cap1 12 gives 2. With a minimum of 200,
                ' mTopePrimer is then 200 × 5 × 1 = 1000 or 200 × 5 × 2 = 2000.
                mDiasZona = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then

                    ' The limit is worked out again inside each captured block from
                    ' GetSalarioMinimo_, so 17 and 18 still get a limit when 10 was not captured.
                    mSalMin = GetSalarioMinimo_(mTrab, mPer)
                    mTopePrimer = mSalMin * 5 * mDiasZona

                    ' Cap1 is a count priced from the daily wage; when it is zero Cap2 is taken as
                    ' a ready amount. Example: SueldoDiario 400 and Cap1 6 give 400 / 8 × 2 × 6 =
                    ' 600.
                    If Not .Item("10").Cap1 = 0 Then
                        .Item("10").Total = mTrab.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    Else
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' Three cases decide the exempt part. A wage at or below the minimum makes all
                    ' of 10 exempt and adds nothing to PGR1. Otherwise half is exempt while that
                    ' half fits the limit: total 600 and limit 1000 give exempt 300 and PGR1 plus
                    ' 300. Past the limit the exempt part is the limit itself: total 3000 and
                    ' limit 1000 give exempt 1000 and PGR1 plus 2000.
                    If mTrab.SueldoDiario <= mSalMin Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ElseIf .Item("10").Total / 2 <= mTopePrimer Then
                        .Item("EX10").Total = .Item("10").Total / 2
                        .Item("PGR1").Total = .Item("PGR1").Total + .Item("10").Total / 2
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        .Item("EX10").Total = mTopePrimer
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total - mTopePrimer)
                        .Item("10").Exento = mTopePrimer
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If

                End If


                If .Item("11").Capturado Then
                    ' 11 is priced at three times one eighth of the daily wage per unit of Cap1
                    ' and is fully taxed: SueldoDiario 400 and Cap1 2 give 400 / 8 × 3 × 2 = 300,
                    ' all added to PGR1.
                    .Item("11").Total = mTrab.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' 17 is priced on the whole daily wage, not an eighth of it, and its exempt part
                ' uses what is left of the same limit after EX10. Because 10 and 17 test the same
                ' wage against a limit computed the same way, EX10 does not exceed mTopePrimer
                ' when this block reaches its second or third case, so the remainder is not
                ' negative.
                If .Item("17").Capturado Then

                    mSalMin = GetSalarioMinimo_(mTrab, mPer)
                    mTopePrimer = mSalMin * 5 * mDiasZona

                    If Not .Item("17").Cap1 = 0 Then
                        .Item("17").Total = mTrab.SueldoDiario * 2 * .Item("17").Cap1
                    Else
                        .Item("17").Total = .Item("17").Cap2
                    End If


                    If mTrab.SueldoDiario <= mSalMin Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ' Half of 17 is exempt while that half plus EX10 fits the limit. Example:
                    ' limit 1000, EX10 300 and a 17 total of 1600: 800 + 300 = 1100 exceeds 1000,
                    ' so the third case gives EX17 700 and adds 1600 − 700 = 900 to PGR1.
                    ElseIf .Item("17").Total / 2 + .Item("EX10").Total <= mTopePrimer Then
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("PGR1").Total = .Item("PGR1").Total + .Item("17").Total / 2
                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        .Item("EX17").Total = mTopePrimer - .Item("EX10").Total
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total - .Item("EX17").Total)
                        .Item("17").Exento = mTopePrimer - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If

                End If

                ' 18 repeats the rule of 17 with both EX10 and EX17 taken off the limit first, so
                ' its exempt part is whatever remains of mTopePrimer after those two.
                If .Item("18").Capturado Then

                    mSalMin = GetSalarioMinimo_(mTrab, mPer)
                    mTopePrimer = mSalMin * 5 * mDiasZona

                    If Not .Item("18").Cap1 = 0 Then
                        .Item("18").Total = mTrab.SueldoDiario * 2 * .Item("18").Cap1
                    Else
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    If mTrab.SueldoDiario <= mSalMin Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    ' Example: limit 1000, EX10 300 and EX17 700 leave nothing; any nonzero 18
                    ' fails this test, and the third case gives EX18 0, so all of 18 goes to PGR1.
                    ElseIf .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= mTopePrimer Then
                        .Item("EX18").Total = .Item("18").Total / 2
                        .Item("PGR1").Total = .Item("PGR1").Total + .Item("18").Total / 2
                        .Item("18").Exento = .Item("18").Total / 2
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        .Item("EX18").Total = mTopePrimer - .Item("EX10").Total - .Item("EX17").Total
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total - .Item("EX18").Total)
                        .Item("18").Exento = mTopePrimer - .Item("EX10").Total - .Item("EX17").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If

                End If

                ' EXEN gathers the three exempt amounts once, after all blocks have set them.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX10").Total
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX17").Total
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX18").Total
            End With
        Catch ex As Exception
            ' On an error the rest of the method is skipped, so the concepts keep whatever was
            ' already written and EXEN may not receive the exempt amounts.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 19 from the first nonzero of Cap3, Cap2 and Cap1. Cap3 is a ready amount; Cap2 and
    ''' Cap1 are counts priced at SueldoDiario × gPARAMS02.PrimaDominical each. The exempt part is
    ''' one minimum wage per counted unit, the rest is added to PGR1, and EX19 is added to EXEN at
    ''' the end.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mSalMin As Double
        Dim mDiasPendiente As Double

        Try

            With mCONCEPTOS
                mDiasPendiente = .Item("DVIG").Total - .Item("DAUS").Total
                ' Nothing is computed unless some Cap field is nonzero or the entry is captured; a
                ' captured entry with all three Cap fields zero computes nothing either, since
                ' each inner test needs a nonzero field.
                If Not .Item("19").Cap1 = 0 Or Not .Item("19").Cap2 = 0 Or Not .Item("19").Cap3 = 0 Or .Item("19").Capturado Then
                    If Not .Item("19").Cap3 = 0 Then
                        ' With Cap3 set, the exempt limit still counts Cap2 units, so Cap2 zero
                        ' makes the whole Cap3 amount taxed. Example: Cap3 500, Cap2 2 and a
                        ' minimum of 200 give a limit of 400, EX19 400 and PGR1 plus 100.
                        .Item("19").Total = .Item("19").Cap3
                        mSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        If .Item("19").Total > mSalMin * .Item("19").Cap2 Then
                            .Item("EX19").Total = mSalMin * .Item("19").Cap2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - mSalMin * .Item("19").Cap2)
                            .Item("19").Exento = mSalMin * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    Else
                        If Not .Item("19").Cap2 = 0 Then
                            ' Example: Cap2 2, SueldoDiario 400 and PrimaDominical 0.25 give 200;
                            ' the limit is 2 × 200 = 400 for a minimum of 200, so all 200 is
                            ' exempt.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            mSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                            If .Item("19").Total > mSalMin * .Item("19").Cap2 Then
                                .Item("EX19").Total = mSalMin * .Item("19").Cap2
                                .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - mSalMin * .Item("19").Cap2)
                                .Item("19").Exento = mSalMin * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        Else
                            ' Only this Cap1 path checks whether the worker is excluded by type,
                            ' department, position or rest day; amounts from Cap2 and Cap3 are
                            ' paid without that check.
                            If Not .Item("19").Cap1 = 0 Then
                                ' InStr returns the position of the code in each list, and any
                                ' nonzero position counts as True. Only a whole entry matches.
                                If mTRABAJADOR.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") _
                                          OrElse mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") _
                                          OrElse mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") _
                                          OrElse mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                    ' An excluded worker leaves the function here, skipping the
                                    ' EXEN addition below, so 19 and EX19 keep whatever they held.
                                    ' The check is true when any non-empty key is a whole entry of
                                    ' its list, or when either trimmed rest day is DOMINGO.
                                    Exit Function
                                Else
                                    .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                    mSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                    If .Item("19").Total > mSalMin * .Item("19").Cap1 Then
                                        .Item("EX19").Total = mSalMin * .Item("19").Cap1
                                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - mSalMin * .Item("19").Cap1)
                                        .Item("19").Exento = mSalMin * .Item("19").Cap1
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    Else
                                        .Item("EX19").Total = .Item("19").Total
                                        .Item("19").Exento = .Item("19").Total
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                ' EXEN is added to even when no case ran, and then EX19 is whatever the entry
                ' already held.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX19").Total

            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fills 20A, copies its day count into DVAC and, when 21 has no capture of its own, copies the
    ''' same days into 21's Cap1 and marks 21 captured, which makes p_21_PRIMA_VACACIONAL_FIN_ take
    ''' its captured path. A captured 20A is priced from Cap1 days or taken from Cap2; otherwise the
    ''' days come from the span since the last anniversary or, for ClaveFiniquito F09, from the
    ''' FactoresDiferentes table.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mDiasIngreso As Integer
        Dim mDiasEjer As Double
        Dim mVacap2 As Double
        Dim mDiasEjerPart As Double
        Dim mVacTot As Double
        Dim newVal As System.Data.DataTable
        Dim mNewRow As System.Data.DataRow

        Try

            With mCONCEPTOS

                ' A captured 20A is fully taxed and added to PGR1. Cap1 is a day count here and
                ' Cap2 a ready amount, and Cap1 is left as entered, so DVAC below gets zero when
                ' only Cap2 was used.
                If .Item("20A").Capturado Then
                    If Not .Item("20A").Cap1 = 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        mDiasEjerPart = 0

                        ' The count starts at the anniversary date fnUltimoAniversario gives for
                        ' FechaIngreso; when FechaBaja comes before it, the start moves back one
                        ' year so the span is positive.
                        Dim fechaInicioVacaciones As DateTime = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                        If mFINIQUITO.FechaBaja < fechaInicioVacaciones Then
                            fechaInicioVacaciones = DateAdd(DateInterval.Year, -1, fechaInicioVacaciones)
                        End If

                        ' The day span includes both ends, and days accrue at PrestacionVacaciones
                        ' per 365. Example: start 1 March and FechaBaja 31 May give 91 + 1 = 92
                        ' days; PrestacionVacaciones 12 gives 12 / 365 × 92 ≈ 3.02 days, and a
                        ' wage of 400 gives about 1209.86, all taxed and added to PGR1.
                        mDiasIngreso = DateDiff(DateInterval.Day, fechaInicioVacaciones, mFINIQUITO.FechaBaja) + 1
                        mDiasEjer = mTRABAJADOR.PrestacionVacaciones / 365
                        mDiasEjerPart = mDiasEjerPart + mDiasEjer * mDiasIngreso
                        mVacTot = mDiasEjerPart * mTRABAJADOR.SueldoDiario
                        mVacap2 = (mVacTot + .Item("20A").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100)
                        .Item("20A").Cap1 = mDiasEjerPart
                        .Item("20A").Total = mVacTot
                        .Item("PGR1").Total = .Item("PGR1").Total + mVacTot
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        ' Clearing 21 here drops any earlier Cap1 or flag on 21, so the block at
                        ' the end reseeds 21 from these days unless 21 has a Cap3.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        ' For F09 the length of service becomes a whole number of years, at least
                        ' 1. CInt rounds to the nearest integer with halves to even, so 913
                        ' counted days give 2.50 and become 3, 900 days give 2.47 and become 2,
                        ' and 100 days give 0 and become 1.
                        mDiasIngreso = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        mDiasIngreso = CInt(mDiasIngreso / 365)
                        mDiasIngreso = Convert.ToInt32(Decimal.Truncate(mDiasIngreso)) : mDiasIngreso = IIf(mDiasIngreso <= 0, 1, mDiasIngreso)
                        mDiasEjerPart = 0

                        ' FactoresDiferentes is called with the company, two fixed codes and the
                        ' year count; VACACIONES_DIF of its first row gives the days, with DBNull
                        ' read as 0. A Nothing result leaves the days at 0, and a table with no
                        ' rows makes Rows(0) throw, which the Catch reports.
                        newVal = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mDiasIngreso)
                        If newVal IsNot Nothing Then
                            mNewRow = newVal.Rows(0)
                            mDiasEjerPart = IIf(Not IsDBNull(mNewRow("VACACIONES_DIF")), mNewRow("VACACIONES_DIF"), 0)
                        End If

                        ' In this path the amount is days times SueldoDiario, fully taxed, and
                        ' nothing is added to PGR1.
                        .Item("20A").Cap1 = mDiasEjerPart
                        .Item("20A").Total = mDiasEjerPart * mTRABAJADOR.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                End If
                ' DVAC mirrors 20A's Cap1 after whichever path set it.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1

                ' 21 is seeded only when it has no Cap3, no capture and no Cap1 of its own; after
                ' the computed non-F09 path the last two were just cleared, so only Cap3 can stop
                ' it.
                If mCONCEPTOS.Item("21").Cap3 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                    If mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sends a captured 21, or one with Cap3 set, to p_21_PRIMA_VACACIONAL_CAPTURADA_ and any other
    ''' to p_21_PRIMA_VACACIONAL_PROPORCIONAL_. Since p_20A_VacacionesProporcion may set 21's Cap1
    ''' and Capturado, it has to run before this for the seeded days to select the captured path.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21").Capturado Or Not .Item("21").Cap3 = 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 30 either from captured amounts or from days accrued in the termination year, then
    ''' splits it into exempt and taxed parts against a yearly limit, adding the taxed part to PGR2.
    ''' The exempt limit is thirty minimum wages less the EX30 already accumulated this year,
    ''' floored at zero, and it applies to captured amounts too.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            With mCONCEPTOS
                Dim mDiasIngreso As Integer
                Dim mDiasEjer As Double
                Dim mVacAguinaldo As Integer
                Dim mTrab As CLS_TRABAJADOR = mTRABAJADOR
                Dim mVacTot As Double
                Dim mFechaIn As Date
                Dim mSalMin As Double

                ' For 30 both Cap1 and Cap2 are ready amounts, unlike 20A where Cap1 is days; Cap1
                ' wins when nonzero.
                If .Item("30").Capturado Then
                    If Not .Item("30").Cap1 = 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf Not .Item("30").Cap2 = 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                        ' Counts from January 1 of the termination year.
                        mFechaIn = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

                        ' A worker hired during the termination year counts from FechaIngreso
                        ' instead.
                        If mFINIQUITO.FechaIngreso >= mFechaIn Then
                            mFechaIn = mFINIQUITO.FechaIngreso
                        End If

                        Dim mRows() As System.Data.DataRow, mDT As DataTable, mSql As String, mNumReg As Integer
                        ' Absences of types F, P, X and S between the start and FechaBaja are
                        ' counted one per matching row and taken off the days. The dates are
                        ' written as MM/dd/yyyy inside # marks, the date literal form
                        ' DataTable.Select filters accept. Without an absence table the count
                        ' stays 0.
                        mDT = mTrab.GetAusentismos()
                        If mDT IsNot Nothing Then
                            mSql = "(fecha_ausentismo>=#" & Format(mFechaIn, "MM/dd/yyyy") & "#)" & " AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"

                            mRows = mDT.Select(mSql)
                            mNumReg = mRows.Length
                        End If

                        ' The span runs from the start to FechaBaja inclusive, less absences; a
                        ' FechaBaja before the start gives 0. Example: 1 January to 31 March with
                        ' 3 absences gives 89 − 3 + 1 = 87 days; PrestacionAguinaldo 15 gives 15 /
                        ' 365 × 87 ≈ 3.58 days in Cap1 and, at a wage of 400, about 1430.14 in
                        ' Total.
                        mDiasIngreso = DateDiff(DateInterval.Day, mFechaIn, mFINIQUITO.FechaBaja) : mDiasIngreso = mDiasIngreso - mNumReg
                        If mFINIQUITO.FechaBaja >= mFechaIn Then mDiasIngreso = mDiasIngreso + 1 Else mDiasIngreso = 0
                        mDiasEjer = mTrab.PrestacionAguinaldo / 365
                        mVacAguinaldo = mDiasIngreso
                        mVacTot = mDiasEjer * mVacAguinaldo * mTrab.SueldoDiario
                        .Item("30").Cap1 = mDiasEjer * mVacAguinaldo
                        .Item("30").Total = mVacTot

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        ' F09 takes its days from AGUINALDO_DIF of the FactoresDiferentes row for
                        ' the whole-year count, rounded and floored at 1 as in
                        ' p_20A_VacacionesProporcion; mVacAguinaldo is an Integer, so a fractional
                        ' value there is rounded on assignment.
                        mDiasIngreso = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        mDiasIngreso = CInt(mDiasIngreso / 365)
                        mDiasIngreso = Convert.ToInt32(Decimal.Truncate(mDiasIngreso)) : mDiasIngreso = IIf(mDiasIngreso <= 0, 1, mDiasIngreso)
                        mVacAguinaldo = 0

                        Dim newVal As System.Data.DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mDiasIngreso)
                        If newVal IsNot Nothing Then
                            Dim mNewRow As System.Data.DataRow = newVal.Rows(0)
                            mVacAguinaldo = IIf(Not IsDBNull(mNewRow("AGUINALDO_DIF")), mNewRow("AGUINALDO_DIF"), 0)
                        End If

                        .Item("30").Cap1 = mVacAguinaldo
                        .Item("30").Total = mVacAguinaldo * mTrab.SueldoDiario
                    End If
                End If

                ' Example: a minimum of 200 gives 6000; with 2000 of EX30 already this year the
                ' limit is 4000. A 30 total of 1430 is all exempt, while a total of 5000 gives
                ' EX30 4000 and adds 1000 to PGR2.
                mSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                mSalMin = mSalMin - mANUALES.Item("EX30").AcumuladoAnual
                mSalMin = IIf(mSalMin < 0, 0, mSalMin)

                If .Item("30").Total > mSalMin Then
                    .Item("EX30").Total = mSalMin
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = mSalMin
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    ' In this case the taxed part is zero, so PGR2 is unchanged.
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 32 without splitting it; c_EXENTOS_INDEMNIZACION_ sets its exempt and taxed parts
    ''' later. For any ClaveFiniquito other than F05, a captured entry uses Cap1 as days at
    ''' SueldoDiario or Cap2 or Cap3 as amounts, and an uncaptured one takes the first nonzero of
    ''' four CLS_FINIQUITO fields. F05 ignores the captured flag and prices the same fields at Cap3
    ''' instead of SueldoDiario.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            With mCONCEPTOS.Item("32")

                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' Cap1 holds a day count in each case: an amount is divided back by the wage
                    ' and months are multiplied by 30. Example: AntiguedadMonto 12000 and a wage
                    ' of 400 give Cap1 30; IndemnizacionMeses 3 gives Cap1 90 and Total 36000.
                    ' When all four fields are zero, Total keeps its previous value.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' For F05 the daily rate is Cap3 as entered, so Cap3 has to be set before the
                    ' calculation; AntiguedadDias 45 and Cap3 300 give Cap1 45 and Total 13500.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * .Cap3
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 32A and adds all of it to PGR3, marking it taxed until c_EXENTOS_INDEMNIZACION_ later
    ''' resets Exento and Gravado. A captured entry takes Cap1 or Cap2 as an amount; otherwise it is
    ''' computed when ClaveFiniquito is F03 or the worker's Antiguedad is 15 or more, and left as it
    ''' was in any other case.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mDias As Double
        Dim mVSM As Double

        Try
            With mCONCEPTOS

                mVSM = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)


                If mCONCEPTOS.Item("32A").Capturado Then
                    If Not mCONCEPTOS.Item("32A").Cap1 = 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    ElseIf Not mCONCEPTOS.Item("32A").Cap2 = 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If
                Else
                    ' The years are AntiguedadDias / 365 with a fraction of 0.49 or more rounded
                    ' up and a smaller one kept as is: 2010 days give 5.507 and become 6, while
                    ' 2000 days give 5.479 and stay 5.479. Cap1 is those years times Antiguedad ×
                    ' 365, and Total is Cap1 times SueldoDiario.
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        mDias = mFINIQUITO.AntiguedadDias
                        mDias = mDias / 365
                        If mDias - Convert.ToDouble(Decimal.Truncate(mDias)) >= 0.49 Then
                            mDias = Convert.ToDouble(Decimal.Truncate(mDias) + 1)
                        Else
                            mDias = mFINIQUITO.AntiguedadDias / 365
                        End If
                        mCONCEPTOS.Item("32A").Cap1 = mDias * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If

                    ' This block does not depend on the F03 test and writes the same formula, so
                    ' when both conditions hold the result is the same, and either condition alone
                    ' is enough.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        mDias = mFINIQUITO.AntiguedadDias
                        mDias = mDias / 365
                        If mDias - Convert.ToDouble(Decimal.Truncate(mDias)) >= 0.49 Then
                            mDias = Convert.ToDouble(Decimal.Truncate(mDias) + 1)
                        Else
                            mDias = mFINIQUITO.AntiguedadDias / 365
                        End If
                        mCONCEPTOS.Item("32A").Cap1 = mDias * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If
                End If

                ' PGR3 receives the whole 32A Total, including a captured one or one left
                ' untouched.
                .Item("PGR3").Total = .Item("PGR3").Total + .Item("32A").Total
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes 32B from Cap1 or Cap2 when captured, otherwise keeps its Total, and adds all of it to
    ''' PGR2 as taxed.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    If Not .Item("32B").Cap1 = 0 Then
                        .Item("32B").Total = .Item("32B").Cap1
                    ElseIf Not .Item("32B").Cap2 = 0 Then
                        .Item("32B").Total = .Item("32B").Cap2
                    Else
                        .Item("32B").Total = 0
                    End If
                End If
                .Item("PGR2").Total = .Item("PGR2").Total + .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fills 33 at a daily base of SueldoDiario capped at twice gPARAMS02.SalarioMinimoZona.
    ''' Captured entries use Cap1 as days or Cap2 as an amount; otherwise it is computed for
    ''' ClaveFiniquito F03 or an Antiguedad of 15 or more, and left as it was in other cases. Exempt
    ''' and taxed parts are set later by c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mAños As Double
        Dim mSalMin As Double
        Try


            mSalMin = gPARAMS02.SalarioMinimoZona

            If mCONCEPTOS.Item("33").Capturado Then
                If Not mCONCEPTOS.Item("33").Cap1 = 0 Then
                    ' Example: a minimum of 200 makes the cap 400; a wage of 500 is priced at 400,
                    ' so Cap1 12 gives 4800, while a wage of 350 gives 4200.
                    If mTRABAJADOR.SueldoDiario > mSalMin * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (mSalMin * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf Not mCONCEPTOS.Item("33").Cap2 = 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                ' Years come from the CLS_FINIQUITO's Antiguedad with a fraction of 0.49 or more
                ' rounded up and a smaller one dropped, unlike p_32A, which keeps the fraction:
                ' 7.5 becomes 8 and 7.3 becomes 7. Total is base × PrimaAntiguedad × years, e.g.
                ' 400 × 12 × 8 = 38400, and Cap1 records PrimaAntiguedad.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mAños = mFINIQUITO.Antiguedad
                    If mAños - Convert.ToDouble(Decimal.Truncate(mAños)) >= 0.49 Then
                        mAños = Convert.ToDouble(Decimal.Truncate(mAños) + 1)
                    Else
                        mAños = Convert.ToDouble(Decimal.Truncate(mAños))
                    End If
                    If mTRABAJADOR.SueldoDiario > mSalMin * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mSalMin * 2) * mFINIQUITO.PrimaAntiguedad * mAños
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mAños
                    End If
                End If
                ' The test reads the worker's Antiguedad, but the years come from the
                ' CLS_FINIQUITO's Antiguedad; both blocks produce the same value, so this one only
                ' matters when ClaveFiniquito is not F03.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mAños = mFINIQUITO.Antiguedad
                    If mAños - Convert.ToDouble(Decimal.Truncate(mAños)) >= 0.49 Then
                        mAños = Convert.ToDouble(Decimal.Truncate(mAños) + 1)
                    Else
                        mAños = Convert.ToDouble(Decimal.Truncate(mAños))
                    End If
                    If mTRABAJADOR.SueldoDiario > mSalMin * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mSalMin * 2) * mFINIQUITO.PrimaAntiguedad * mAños
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mAños
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Takes 40B from Cap1 when captured and adds its Total, captured or not, to PGR1 as taxed. The
    ''' yearly, saldo and overtime collections are not read.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured 41A takes Cap2, or Cap1 when Cap2 is zero, and the same amount is copied to 53E;
    ''' the Total, captured or not, goes to PGR1 as taxed.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("41A").Capturado Then
                    If Not .Item("41A").Cap2 = 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 41C is Cap1 days at SueldoDiario and overwrites 40B with the same amount, fully
    ''' taxed. p_40B_PREMIO_PUNTUALIDAD_A_FIN_ runs earlier in ProcesarCalculoFiniquito and has
    ''' already added its own 40B to PGR1, so only 41C's Total is added here.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 44, all of it exempt, and sets EX44 to it. Captured entries take the first nonzero Cap
    ''' field; otherwise the 54 saldo, when present, plus this run's 42 Total. Because
    ''' p_44A_LiquidacionFondoAhorroEmpresa adds to EX44 in its computed path, this has to run
    ''' before it.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mConcepto As CLS_CONCEPTO

        Try
            mConcepto = mCONCEPTOS.Item("44")
            With mCONCEPTOS
                If mConcepto.Capturado Then
                    If Not mConcepto.Cap1 = 0 Then
                        mConcepto.Total = mConcepto.Cap1
                    ElseIf Not mConcepto.Cap2 = 0 Then
                        mConcepto.Total = mConcepto.Cap2
                    ElseIf Not mConcepto.Cap3 = 0 Then
                        mConcepto.Total = mConcepto.Cap3
                    Else
                        mConcepto.Total = 0
                    End If
                    mConcepto.Exento = mConcepto.Total
                    .Item("EX44").Total = mConcepto.Exento
                Else
                    ' Without a 54 saldo, Total and Exento start from what the entry already held
                    ' before 42 is added. Example: a saldo of 5000 and a 42 of 300 give Total and
                    ' Exento 5300.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        mConcepto.Total = mSALDOS.Item("54").Saldo
                        mConcepto.Exento = mSALDOS.Item("54").Saldo
                    End If
                    mConcepto.Total = mConcepto.Total + mCONCEPTOS.Item("42").Total
                    mConcepto.Exento = mConcepto.Exento + mCONCEPTOS.Item("42").Total
                    .Item("EX44").Total = mConcepto.Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_44_LiquidacionFondoAhorroTrabajador for 44A with the 54A saldo, adding 42 again.
    ''' Its computed path adds to EX44, so EX44 ends as the sum of both exempt amounts, while its
    ''' captured path replaces EX44 with 44A's amount alone.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mConcepto As CLS_CONCEPTO
        Try
            mConcepto = mCONCEPTOS.Item("44A")
            With mCONCEPTOS
                If mConcepto.Capturado Then
                    If Not mConcepto.Cap1 = 0 Then
                        mConcepto.Total = mConcepto.Cap1
                    ElseIf Not mConcepto.Cap2 = 0 Then
                        mConcepto.Total = mConcepto.Cap2
                    ElseIf Not mConcepto.Cap3 = 0 Then
                        mConcepto.Total = mConcepto.Cap3
                    Else
                        mConcepto.Total = 0
                    End If
                    mConcepto.Exento = mConcepto.Total
                    .Item("EX44").Total = mConcepto.Exento
                Else
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        mConcepto.Total = mSALDOS.Item("54A").Saldo
                        mConcepto.Exento = mSALDOS.Item("54A").Saldo
                    End If
                    mConcepto.Total = mConcepto.Total + mCONCEPTOS.Item("42").Total
                    mConcepto.Exento = mConcepto.Exento + mCONCEPTOS.Item("42").Total
                    .Item("EX44").Total = .Item("EX44").Total + mConcepto.Exento

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 45 and, unless Cap2 is set, splits it into exempt and taxed parts against a limit of
    ''' one zone minimum wage per counted day, taking this month's already paid 45 into account. The
    ''' exempt amount goes to EX49, EXEN and concept 49's Exento, and the taxed rest of 45 to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mVSM As Double
        Dim mTopeDVSM As Double, mTopeCrece As Double
        Dim mDVIG As Double, mDiasCalculo As Integer, mImporte As Double
        Try
            With mCONCEPTOS
                Dim mPer As CLS_PERIODO = mPERIODO
                mDVIG = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPer.Ejercicio, mPer.MesAcumula)
                mDVIG = mDVIG + CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPer.Ejercicio, mPer.MesAcumula)

                ' The day count prefers DNOM whenever it is nonzero and falls back to DVIG, then
                ' adds SEPD and DPEND; mDiasCalculo is an Integer, so fractional days are rounded
                ' on assignment. Example: DVIG 12, DNOM 0, SEPD 2 and DPEND 1 give 15 days. When
                ' DVIG and DNOM are both zero the count starts at 0.
                If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                    mDiasCalculo = .Item("DVIG").Total
                ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                    mDiasCalculo = .Item("DNOM").Total
                ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                    mDiasCalculo = .Item("DNOM").Total
                End If

                mDiasCalculo = mDiasCalculo + .Item("SEPD").Total + .Item("DPEND").Total
                mVSM = gPARAMS02.SalarioMinimoZona
                ' mTopeCrece works out to SalarioMinimoZona × days: 200 × 30 / 30 × 15 = 3000.
                mTopeCrece = mVSM * 30
                mTopeCrece = mTopeCrece / 30 * mDiasCalculo
                mImporte = 0
                .Item("45").Total = mImporte
                ' A captured entry uses Cap1 as the amount. Otherwise a worker type starting with
                ' S takes the ValesDespensaSp factor and any other the ValesDespensaCp factor:
                ' wage 400, 15 days and factor 0.1 give 600.
                If .Item("45").Capturado Then
                    mImporte = .Item("45").Cap1
                Else

                    If Mid(mTrabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mTopeDVSM = gPARAMS02.ValesDespensaSp
                    Else
                        mTopeDVSM = gPARAMS02.ValesDespensaCp
                    End If
                    mImporte = mTrabajador.SueldoDiario * mDiasCalculo * mTopeDVSM
                End If
                .Item("45").Total = mImporte
                ' The exempt split runs only for a nonzero amount with Cap2 zero, so a nonzero
                ' Cap2 leaves 45 set without touching EX49, EXEN or PGR1.
                If mImporte <> 0 And .Item("45").Cap2 = 0 Then
                    If mTopeCrece > 0 Then
                        If mImporte + mANUALES.Item("45").AcumuladoMensual > mTopeCrece Then
                            mImporte = mTopeCrece
                        End If
                    End If
                    If mImporte - Convert.ToDouble(Decimal.Truncate(mImporte)) > 0.5 Then
                        mImporte = Convert.ToDouble(Decimal.Truncate(mImporte) + 1)
                    Else
                        mImporte = Convert.ToDouble(Decimal.Truncate(mImporte))

                    End If

                    ' Exempt is the whole 45 total while it fits the limit together with what was
                    ' paid this month. Otherwise it is what is left of the limit after that.
                    mImporte = IIf(.Item("45").Total + mANUALES.Item("45").AcumuladoMensual <= mTopeCrece, .Item("45").Total, Math.Max(0, mTopeCrece - mANUALES.Item("45").AcumuladoMensual))

                    ' Example: a 45 total of 600, 2700 already this month and a limit of 3000 make
                    ' 3300, which is over, so the exempt part is 300 and PGR1 gets the other 300.
                    ' With nothing paid earlier in the month all 600 is exempt.
                    .Item("EX49").Total = mImporte
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX49").Total
                    .Item("PGR1").Total = .Item("PGR1").Total + (.Item("45").Total - .Item("EX49").Total)
                    .Item("49").Exento = mImporte
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 45A, taxed in full and added to PGR1. It starts from zero, so an uncaptured 45A stays
    ''' zero; a captured one takes Cap2 as an amount or prorates Cap1 over 30 by the day count,
    ''' capped at thirty minimum wages rounded to a whole number.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mDias As Double, mDiasBase As Double, mDVIG As Double
        Dim mImportePeriodo As Double
        Dim mVSM As Double, mTope As Double

        Try
            With mCONCEPTOS

                Dim mCONS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPER As CLS_PERIODO = mPERIODO
                .Item("45A").Total = 0
                mTrabajador.LoadKardexBasico()

                mDiasBase = System.DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
                ' The day count is DVIG, DVAC, SEPD and DPEND, less DAUS, plus DIASO, all from
                ' this run. Example: 12 + 2 + 2 + 1 − 1 + 0 = 16 days, so Cap1 900 gives 900 / 30
                ' × 16 = 480, under a limit of 6000 for a minimum of 200.
                mDVIG = mCONS.Item("DVIG").Total + mCONS.Item("DVAC").Total + mCONS.Item("SEPD").Total + mCONS.Item("DPEND").Total
                mDVIG = mDVIG - mCONS.Item("DAUS").Total
                mDVIG = mDVIG + mCONS.Item("DIASO").Total

                mImportePeriodo = mANU.Item("DVIG").AcumuladoMensual + mANU.Item("DVAC").AcumuladoMensual + mANU.Item("SEPD").AcumuladoMensual + mANU.Item("DPEND").AcumuladoMensual
                mImportePeriodo = mImportePeriodo - mANU.Item("DAUS").AcumuladoMensual
                mImportePeriodo = mImportePeriodo + mANU.Item("DIASO").AcumuladoMensual
                mDias = mDVIG + mImportePeriodo
                mVSM = GetSalarioMinimo_(mTrabajador, mPER)
                mTope = mVSM * 30
                mTope = Math.Round(mTope, 0)
                If mCONCEPTOS.Item("45A").Capturado Then
                    If Not mCONCEPTOS.Item("45A").Cap2 = 0 Then
                        mCONCEPTOS.Item("45A").Total = mCONCEPTOS.Item("45A").Cap2
                    Else
                        mCONCEPTOS.Item("45A").Total = mCONCEPTOS.Item("45A").Cap1 / 30 * mDVIG
                        If mCONCEPTOS.Item("45A").Total > mTope Then
                            mCONCEPTOS.Item("45A").Total = mTope
                        End If
                    End If
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + mCONCEPTOS.Item("45A").Total
                mCONCEPTOS.Item("45A").Exento = 0
                mCONCEPTOS.Item("45A").Gravado = mCONCEPTOS.Item("45A").Total - mCONCEPTOS.Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 49Y from the first nonzero Cap field when captured, otherwise from the 64 saldo when
    ''' present; no exempt part or accumulator is touched.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mConcepto As CLS_CONCEPTO

        Try
            mConcepto = mCONCEPTOS.Item("49Y")

            If mConcepto.Capturado Then
                If Not mConcepto.Cap1 = 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf Not mConcepto.Cap2 = 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf Not mConcepto.Cap3 = 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            Else
                If Not mSALDOS.Item("64") Is Nothing Then
                    mConcepto.Total = mSALDOS.Item("64").Saldo
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 49Z is computed, from the first nonzero Cap field; otherwise its Total is
    ''' left as it was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mConcepto As CLS_CONCEPTO

        Try
            mConcepto = mCONCEPTOS.Item("49Z")

            If mConcepto.Capturado Then
                If Not mConcepto.Cap1 = 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf Not mConcepto.Cap2 = 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf Not mConcepto.Cap3 = 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
    '' PAGOS IMPUESTOS POR PERIODO
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes this run's tax on the month's combined taxable base: PGR1 plus the PGR1 already
        ' accumulated this month, or a captured PGR1 Cap1 alone. IMP1 and CRED are each the
        ' month's figure less what is already accumulated this month, and their difference goes to
        ' 51 when positive or, prorated by days, to 51A otherwise. The function is Overridable, so
        ' a derived class can replace it.
        Dim mImpeus113 As Double, mImpeus115 As Double
        Dim mBASE As Double, mCuota As Double, mPorc As Double
        Dim mTabla113 As CLS_TABLAS_IMPUESTOS, mTabla114 As CLS_TABLAS_IMPUESTOS, mTabla115 As CLS_TABLAS_IMPUESTOS
        Dim mNumPeriodos As Integer
        Dim mDVIG As Double
        Dim mPercProyectar As Double
        Try
            mNumPeriodos = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
            ' mDVIG counts DVIG, DVAC, SEPD and DPEND and is used only to prorate a result that is
            ' not positive.
            mDVIG = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total

            If mNumPeriodos <= 0 Then mNumPeriodos = 1

            ' A captured PGR1 replaces both this run's PGR1 and the monthly accumulation, so its
            ' Cap1 has to hold the whole base to tax.
            If mCONCEPTOS.Item("PGR1").Capturado Then
                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                mPercProyectar = mCONCEPTOS.Item("PGR1").Total
            Else
                mPercProyectar = mCONCEPTOS.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
            End If

            '*** CALCULAR IMPUESTOS DEL PERIODO
            mTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPercProyectar)  '' SUELDOS
            mTabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPercProyectar)  '' SUBSIDIOS
            mTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPercProyectar)  '' CREDITO

            '******************** impuesto sueldos
            If mCONCEPTOS.Item("IMP1").Capturado Then
                mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
            Else
                mBASE = mTabla113.LimiteInferior : mCuota = mTabla113.CuotaFija
                mPorc = mTabla113.Excedente / 100
                ' Bracket formula: the base over LimiteInferior taxed at Excedente percent, plus
                ' CuotaFija. Example: base 10000, LimiteInferior 8000, Excedente 20 and CuotaFija
                ' 1000 give 2000 × 0.20 + 1000 = 1400; with 900 of IMP1 already this month, IMP1
                ' is 500.
                mImpeus113 = ((mPercProyectar - mBASE) * mPorc) + mCuota

                mCONCEPTOS.Item("IMP1").Total = mImpeus113 - mANUALES.Item("IMP1").AcumuladoMensual
            End If

            '******************** credito al salatio
            If mCONCEPTOS.Item("CRED").Capturado Then
                mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
            Else
                ' CRED is the CuotaFija of the table 115 row for the same base, less the CRED
                ' already accumulated this month.
                mCuota = mTabla115.CuotaFija
                'aqui pasa a anuales
                mCONCEPTOS.Item("CRED").Total = mCuota - mANUALES.Item("CRED").AcumuladoMensual
            End If

            ' Example: IMP1 500 and CRED 800 give −300, so 51 becomes 0 and 51A is −300 / 30 × 15
            ' = −150 for 15 days. A net of exactly zero also takes the second branch and gives 51A
            ' zero.
            mImpeus115 = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total

            If mImpeus115 > 0 Then
                mCONCEPTOS.Item("51").Total = mImpeus115
                mCONCEPTOS.Item("51A").Total = 0
            Else
                mCONCEPTOS.Item("51").Total = 0
                mImpeus115 = mImpeus115 / 30 * mDVIG
                mCONCEPTOS.Item("51A").Total = mImpeus115
            End If

            ' Captures of 51 and 51A override the result and zero the other one; if both are
            ' captured, the 51A capture is applied last and 51 ends at zero.
            If mCONCEPTOS.Item("51").Capturado Then
                mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                mCONCEPTOS.Item("51A").Total = 0
            End If

            If mCONCEPTOS.Item("51A").Capturado Then
                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                mCONCEPTOS.Item("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 53 takes a captured Cap1, or else 45's Total with a negative value read as zero, so it has
    ''' to run after p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    If .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 54B, when not captured, as saldos 54 and 54A plus twice this run's 42 Total, less
    ''' the 54B already accumulated this year, and only when a 54 saldo exists. Example: 5000 + 5000
    ''' + 2 × 300 − 1000 = 9600.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mAcumulado As Double
        Dim mConcepto As CLS_CONCEPTO

        Try
            mAcumulado = mANUALES.Item("54B").AcumuladoAnual
            mConcepto = mCONCEPTOS.Item("54B")

            If mConcepto.Capturado Then
                If Not mConcepto.Cap1 = 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf Not mConcepto.Cap2 = 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf Not mConcepto.Cap3 = 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            Else

                If Not mSALDOS.Item("54") Is Nothing Then
                    mConcepto.Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + mCONCEPTOS.Item("42").Total * 2 - mAcumulado
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 58 starting from zero. A captured entry takes Cap1; otherwise nothing is charged
    ''' unless DVIG is nonzero. The flat CuotaSindicalMonto applies to category S workers outside
    ''' companies 001, 002, 003, 004, 006, 009 and 012 when that amount is nonzero, and to company
    ''' 005 outside sucursal 005 in any category. Other category S workers pay three percent of the
    ''' wage per DNOM day in company 003, e.g. 400 × 0.03 × 15 = 180, or in company 009 with DNOM
    ''' above zero twice CuotaSindicalMonto less the month's accumulated 58A.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mVSM As Double
        Try
            Dim mCons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mAnua As CLS_COLLECTION_CONCEPTOS = mANUALES
            mVSM = gPARAMS02.SalarioMinimoZona
            mCons.Item("58").Total = 0
            If mCons.Item("58").Capturado Then
                mCons.Item("58").Total = mCons.Item("58").Cap1
            Else
                If Not mCons.Item("DVIG").Total = 0 Then

                    If (mTrab.CategoriaFactor.Trim = "S" And Not gPARAMS02.CuotaSindicalMonto = 0 And (Not mTrab.ClaveCompania.Trim = "001" And Not mTrab.ClaveCompania.Trim = "002" And Not mTrab.ClaveCompania.Trim = "003" And Not mTrab.ClaveCompania.Trim = "004" And Not mTrab.ClaveCompania.Trim = "006" And Not mTrab.ClaveCompania.Trim = "012" And Not mTrab.ClaveCompania.Trim = "009")) _
                       Or (mTrab.ClaveCompania.Trim = "005" And Not mTrab.ClaveSucursal.Trim = "005") Then
                        mCons.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf mTrab.CategoriaFactor.Trim = "S" Then
                        If mTrab.ClaveCompania.Trim = "003" Then
                            mCons.Item("58").Total = mTrab.SueldoDiario * 0.03 * mCons.Item("DNOM").Total
                        End If

                        If mTrab.ClaveCompania.Trim = "009" And mCons.Item("DNOM").Total > 0 Then
                            mCons.Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mAnua.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For companies 009 and 012, category S workers with at least one DNOM day get 58A from a
    ''' captured Cap1, or else whatever tops the month's accumulated 58A up to 69: 40 already gives
    ''' 29. Once the accumulation reaches 69, or for any other worker, 58A's Total is left as it
    ''' was, not set to zero.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mAnua As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR

            If mTrab.ClaveCompania.Trim = "009" Or mTrab.ClaveCompania.Trim = "012" Then
                If mTrab.CategoriaFactor.Trim = "S" And mCons.Item("DNOM").Total >= 1 Then
                    If mCons.Item("58A").Capturado Then
                        mCons.Item("58A").Total = mCons.Item("58A").Cap1
                    Else
                        If mAnua.Item("58A").AcumuladoMensual < 69 Then
                            mCons.Item("58A").Total = 69 - mAnua.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as the 58A function above, for 58B with a monthly target of 5: 3 already
    ''' accumulated gives 2, and 5 or more leaves the Total as it was.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mAnua As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR

            If mTrab.ClaveCompania.Trim = "009" Or mTrab.ClaveCompania.Trim = "012" Then
                If mTrab.CategoriaFactor.Trim = "S" And mCons.Item("DNOM").Total >= 1 Then
                    If mCons.Item("58B").Capturado Then
                        mCons.Item("58B").Total = mCons.Item("58B").Cap1
                    Else
                        If mAnua.Item("58B").AcumuladoMensual < 5 Then
                            mCons.Item("58B").Total = 5 - mAnua.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 66 is zero whenever 56's Total is zero, so d_56_CreditoInfonavit has to run first. A
    ''' captured entry takes the first nonzero Cap field, or zero; otherwise 66 tops the bimonthly
    ''' accumulated 66 up to gPARAMS02.PolizaSeguroInfonavit, e.g. 15 with 10 already gives 5, and
    ''' it is zero once that amount is reached.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mCONS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES

        Try
            If mCONS.Item("56").Total = 0 Then
                mCONS.Item("66").Total = 0
            Else
                If mCONS.Item("66").Capturado Then
                    If Not mCONS.Item("66").Cap1 = 0 Then
                        mCONS.Item("66").Total = mCONS.Item("66").Cap1
                    Else
                        If Not mCONS.Item("66").Cap2 = 0 Then
                            mCONS.Item("66").Total = mCONS.Item("66").Cap2
                        Else
                            If Not mCONS.Item("66").Cap3 = 0 Then
                                mCONS.Item("66").Total = mCONS.Item("66").Cap3
                            Else
                                mCONS.Item("66").Total = mCONS.Item("66").Cap1
                            End If
                        End If
                    End If
                Else
                    If mANU.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        mCONS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANU.Item("66").AcumuladoBimestral
                    Else
                        mCONS.Item("66").Total = 0
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 99 is set, from Cap1; otherwise its Total is left as it was.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONS.Item("99").Capturado Then
                mCONS.Item("99").Total = mCONS.Item("99").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTabla As System.Data.DataTable, mI_EF As Integer, mI_DC As Integer, mI_II As Integer
        Dim mFechaInicial As Date, mFechaFinal As Date
        Try
            Dim mCONS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            mI_DC = 0 : mI_II = 0 : mI_EF = 0
            If mCONS.Item("DINCAP").Capturado Then
                mCONS.Item("DINCAP").Total = mCONS.Item("DINCAP").Cap1
            Else

                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    mFechaInicial = mPERIODO.FechaCorteInicial
                    mFechaFinal = mPERIODO.FechaCorteFinal
                Else
                    mFechaInicial = mPERIODO.FechaInicial
                    mFechaFinal = mPERIODO.FechaFinal
                End If

                ' Example: a window of 1 to 15 June and a last movement on 10 June count only 10
                ' to 15 June; a movement outside the window leaves the window unchanged. Without
                ' an absence table the count is 0.
                If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                    mFechaInicial = mTRABAJADOR.FechaUltimoMov
                End If

                Dim mRows() As System.Data.DataRow, mSql As String, mNumReg As Integer

                mTabla = mTRABAJADOR.GetAusentismos()
                If mTabla IsNot Nothing Then
                    mSql = "(fecha_ausentismo>=#" & Format(mFechaInicial, "MM/dd/yyyy") & "#)" & " AND (fecha_ausentismo<=#" & Format(mFechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                    mRows = mTabla.Select(mSql)
                    mNumReg = mRows.Length
                End If
                mCONS.Item("DINCAP").Total = mNumReg
            End If
            Exit Function
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DIASF is set from Cap1 when captured; otherwise it is counted only when
    ''' gPARAMS02.PagoVigencia is NO, and left as it was for any other value. The function is
    ''' Overridable.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mI_F As Integer
        Dim mRows() As System.Data.DataRow, mStrSql As String
        Dim mFechaInicial, mFechaFinal As Date
        Try
            Dim mCONS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            mI_F = 0
            If mCONS.Item("DIASF").Capturado Then
                mCONS.Item("DIASF").Total = mCONS.Item("DIASF").Cap1
                Exit Function
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = mPERIODO.FechaCorteInicial
                        mFechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        mFechaInicial = mPERIODO.FechaInicial
                        mFechaFinal = mPERIODO.FechaFinal
                    End If

                    If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = mTRABAJADOR.FechaUltimoMov
                    End If

                    ' The count is the number of rows in the global gdtFALTAS whose cve146 equals
                    ' the worker's trimmed Clave, one day per row. ClaveTipoNomina 1 caps it at 6,
                    ' so 8 rows give 6. The result goes into both Cap1 and Total.
                    mStrSql = "(cve146='" & mTRABAJADOR.Clave.Trim & "')"

                    mRows = gdtFALTAS.Select(mStrSql)

                    mI_F = mRows.Length

                    If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mI_F > 6 Then
                        mI_F = 6
                    End If

                    mCONS.Item("DIASF").Cap1 = mI_F
                    mCONS.Item("DIASF").Total = mI_F
                End If
            End If
            Exit Function
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG from Cap1 when captured or when Cap1 is nonzero, else from DiasTrabajados less
    ''' DVAC, so DVAC has to be filled first. With gPARAMS02.PagoConfianza, a worker whose type is
    ''' not SA, in a period flagged IsMesFin with at least 15 days and with more than 15 worked
    ''' days, is held to 15 less DVAC. The result is floored at zero.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mBASE As Integer = 0


        Try
            With mCONCEPTOS

                If Not .Item("DVIG").Cap1 = 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    If gPARAMS02.PagoConfianza Then
                        If Not mTRABAJADOR.TipoTrabajador.Trim = "SA" And mPERIODO.IsMesFin Then
                            ' Example: 16 worked days and 3 vacation days give 15 − 3 = 12 in this
                            ' case, instead of 16 − 3 = 13.
                            If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                    End If
                End If

                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut dates into
    ''' DAUS and subtracts them from DVIG, flooring at zero. Because it subtracts, DVIG has to hold
    ''' the days before absences, and the function should run only once per calculation. Example:
    ''' DVIG 15 and 3 absences leave 12.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mMesAnterior As Integer, mAnioAnterior As Integer
        Dim mFechaInicial, mFechaFinal As Date
        Dim mI_A As Integer
        Try
            With mCONCEPTOS

                Dim mRows() As System.Data.DataRow

                mMesAnterior = CInt(mPERIODO.FechaCorteFinal.Month.ToString) - 1 : mAnioAnterior = CInt(mPERIODO.FechaCorteFinal.Year.ToString)
                If mMesAnterior <= 0 Then
                    mMesAnterior = 12 : mAnioAnterior = mAnioAnterior - 1
                End If

                mFechaInicial = New Date(mAnioAnterior, mMesAnterior, 23)
                mFechaFinal = New Date(mPERIODO.FechaCorteFinal.Year, mPERIODO.FechaCorteFinal.Month, 22)

                Dim mDT As DataTable, mSql As String, mNumReg As Integer
                mDT = mTRABAJADOR.GetAusentismos()
                If mDT IsNot Nothing Then
                    mSql = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#)" & " AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    mRows = mDT.Select(mSql)
                    mNumReg = mRows.Length
                End If

                .Item("DAUS").Total = 0
                mI_A = mNumReg

                .Item("DAUS").Total = mI_A
                'PERMISOS
                'INCAPACIDADES
                'FALTAS JUSTI INJUS
                'SUSPENSION
                .Item("DVIG").Total = .Item("DVIG").Total - .Item("DAUS").Total

                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net TOTA to a whole amount and moves the rounding difference into DEDU through
    ''' REDO, so PERC − DEDU still equals TOTA. Example: PERC 10000.60 and DEDU 2000.00 give
    ''' 8000.60; TOTA becomes 8001, REDO −0.40 and DEDU 1999.60. Math.Round rounds halves to even,
    ''' so 8000.50 becomes 8000 with REDO 0.50.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTOTA As Double, mREDO As Double
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                mTOTA = Math.Round(.Item("TOTA").Total, 0)
                mREDO = .Item("TOTA").Total - mTOTA
                mREDO = Math.Round(mREDO, 2)
                .Item("REDO").Total = mREDO
                .Item("TOTA").Total = mTOTA
                .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits 32, 32A and 33 into exempt and taxed parts under one shared limit of 90 ×
    ''' SalarioMinimoDf per year of Antiguedad, filling the exempt share in the order 32, 32A, 33.
    ''' It has to run after p_32_Indemnizacion, p_32A_INDEMNIZACION_20_DIAS_AÑO_ and
    ''' p_33_PRIMA_ANTIGUEDAD_, and it replaces the Exento and Gravado that p_32A set. It writes
    ''' EX32, EX32A and EX33 but adds nothing to EXEN or the PGR accumulators.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mAntiguedad As Integer, mVSMT As Double, mTope As Double
        Dim mTopeTotal As Double, mIND32 As Double, mIND32A As Double, mIND33 As Double
        Dim mEX32 As Double, mEX32A As Double, mEX33 As Double
        Try
            ' Antiguedad is rounded to whole years with halves to even, so 4.5 gives 4 and 5.5
            ' gives 6; zero years make the limit zero, and a positive total is then fully taxed.
            mAntiguedad = Math.Round(mTRABAJADOR.Antiguedad, 0)
            mVSMT = gPARAMS02.SalarioMinimoDf
            mTope = mVSMT * 90
            mTopeTotal = mTope * mAntiguedad
            Dim mTotales As Double = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total
            mIND32 = mCONCEPTOS.Item("32").Total
            mIND32A = mCONCEPTOS.Item("32A").Total
            mIND33 = mCONCEPTOS.Item("33").Total
            mEX32 = 0 : mEX32A = 0 : mEX33 = 0
            ' Example: SalarioMinimoDf 200 and 5 years give a limit of 90000. With 32 at 60000,
            ' 32A at 20000 and 33 at 30000 the total of 110000 is over, so EX32 is 60000, EX32A
            ' 20000 and EX33 the remaining 10000. When 32 alone reaches the limit, 32A and 33 get
            ' no exempt part.
            If mTotales > 0 Then
                If mTotales <= mTopeTotal Then
                    mEX32 = mIND32 : mEX32A = mIND32A : mEX33 = mIND33
                Else
                    If mIND32 >= mTopeTotal Then
                        mEX32 = mTopeTotal
                    Else
                        mEX32 = mIND32
                        If mIND32A >= mTopeTotal - mEX32 Then
                            mEX32A = mTopeTotal - mEX32
                        Else
                            mEX32A = mIND32A
                            If mIND33 >= mTopeTotal - mEX32 - mEX32A Then
                                mEX33 = mTopeTotal - mEX32 - mEX32A
                            Else
                                mEX33 = mIND33
                            End If
                        End If
                    End If
                End If
            Else
                mEX32 = 0
                mEX32A = 0
                mEX33 = 0
            End If
            mCONCEPTOS.Item("EX32").Total = mEX32
            mCONCEPTOS.Item("EX32A").Total = mEX32A
            mCONCEPTOS.Item("EX33").Total = mEX33
            mCONCEPTOS.Item("32").Exento = mEX32
            mCONCEPTOS.Item("32A").Exento = mEX32A
            mCONCEPTOS.Item("33").Exento = mEX33
            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the whole calculation on the shared collections in a fixed order; each step reads what
    ''' earlier steps left in mCONCEPTOS, so moving a call can change results. LiqPrestamos is
    ''' passed only to fnAplicaSaldoSyDeducciones, and the F passed to three calls is handed on as
    ''' given.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)

        Try
            With Me
                ' Day counters come first: later steps such as p_45_ValesDespensa_FIN,
                ' p_45A_ComplementoVales_FIN_ and d_51_ISPT_ProyectaSUBSMen_FIN read DVIG, DNOM,
                ' DVAC, SEPD, DPEND, DAUS and DIASO.
                .c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' SEPD is computed only for SEMANAL periods whose TipoNomina is not 6; for other
                ' periods it keeps whatever value it already had when later steps add it to day
                ' counts.
                If mPERIODO.Categoria.Trim = "SEMANAL" And Not mPERIODO.TipoNomina.ToString.Trim = "6" Then
                    .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' Perception steps such as p_10_HORAS_EXTRAS_FIN and p_19_PRIMA_DOMINICAL_FIN_ add
                ' their taxed parts to PGR1 and exempt parts to EXEN as they run, so PGR1 builds
                ' up through this block.
                .p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_20A_VacacionesProporcion runs just before p_21_PRIMA_VACACIONAL_FIN_ because
                ' it may seed 21's Cap1 and Capturado, which decide p_21's path; it also sets
                ' DVAC, which p_45A_ComplementoVales_FIN_ and d_51_ISPT_ProyectaSUBSMen_FIN read
                ' later.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                .p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The three amounts c_EXENTOS_INDEMNIZACION_ splits are all set before it runs,
                ' which this order keeps.
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' p_40B_PREMIO_PUNTUALIDAD_A_FIN_ comes before p_41C_PREMIO_ASISTENCIA_CC_FIN_,
                ' which may overwrite 40B after it was counted in PGR1.
                .p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' p_42_FondoAhorro runs before p_44 and p_44A because both add 42's Total; 44
                ' precedes 44A so EX44 is assigned before it is added to.
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Perception totals are gathered only after every perception step;
                ' c_PERC_PERCEPCIONES_ runs again near the end, after deductions and provisions.
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'VALORES SALDO y DEDUCCIONES
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
                ' Values 1 and 3 both run d_51_ISPT_ProyectaSUBSMen_FIN and 2 runs
                ' d_51_ISPT_Proyecta; any other value runs none of the tax functions here.
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case 1
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2
                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select

                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' d_53_VALES_DESPENSA_FIN reads the 45 Total that p_45_ValesDespensa_FIN set
                ' earlier.
                .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The 56 step and the 66 step run only when DVIG is positive;
                ' d_66_SEGURO_VIVIENDA_FIN_ reads 56's Total, so it comes after
                ' d_56_CreditoInfonavit.
                If mCONCEPTOS.Item("DVIG").Total > 0 Then
                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If

                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' d_58_CUOTA_SINDICAL_FIN_ reads the month's accumulated 58A from mANUALES, not
                ' this run's 58A, so running it before the 58A step does not change its result.
                .d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                If mCONCEPTOS.Item("DVIG").Total > 0 Then
                    .d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End If

                .d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Empleador POR EMPLEADO
                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Employer provisions run after all deductions, and PERC and DEDU are computed
                ' again after them, before the final totals.
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With
        Catch ex As Exception
            ' The functions of this class catch their own errors and report them, so the run goes
            ' on past them; an error reaching this handler stops all remaining steps.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
