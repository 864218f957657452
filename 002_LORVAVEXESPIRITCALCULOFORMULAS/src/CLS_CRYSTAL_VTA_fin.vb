' Computes the concept amounts of a settlement payroll for one worker, adding settlement-specific
' earnings, deductions, day counts and exempt splits on top of the calculator this class inherits.
' Every method works on a shared concept collection keyed by code, setting Total and, for
' earnings, the Exento and Gravado split, while shared running sums such as PGR1, PGR2, PGR3 and
' EXEN grow with each call that adds to them. In most methods, captured input replaces the
' computed value; it is flagged by Capturado and carried in Cap1 to Cap3. ProcesarCalculoFiniquito
' runs the steps in a fixed order that later steps depend on: day counts, earnings, indemnity
' exemptions, earning totals, saldos and deductions, tax, further deductions, provisions and final
' totals. Each method catches its own exceptions and shows them in a message box, so a failing
' step leaves its concepts as far as it got and the run goes on.
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' The class declares only the settlement steps and the order that runs them; the other steps
''' ProcesarCalculoFiniquito calls through Me, such as p_01_Sueldo or d_52_Imss, come from
''' CLS_CRYSTAL_VTA or above.
''' </summary>
Public Class CLS_CRYSTAL_VTA_fin
    Inherits CLS_CRYSTAL_VTA
    Private OPERACION As String

#Region "PROCESA CALCULO DE NOMINA FINIQUITOS"
    ''' <summary>
    ''' Computes concepts 10 and 11 from captured hours and concepts 17 and 18 from captured days,
    ''' splitting 10, 17 and 18 between exempt and taxable under one shared cap. Exempt shares go to
    ''' EX10, EX17 and EX18 and are summed into EXEN at the end; taxable shares are added to PGR1.
    ''' Concept 17 is tested against the cap left after EX10, and 18 against what is left after EX10
    ''' and EX17, so the blocks must run in this order. The mCONCEPTOSHrs collection is not read.
    ''' </summary>
    Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim vTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
                Dim vPERIODO As CLS_PERIODO = mPERIODO

                ' Only 10, 11 and EX10 are zeroed; EX17 and EX18 keep whatever they hold on entry
                ' when 17 or 18 is not captured, and that value still reaches EXEN at the end of
                ' the method.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' Factor doubles the exempt cap once Cap1 of concept 10 reaches 9: with a minimum
                ' wage of 200 the cap is 200 × 5 × 1 = 1,000 for 6 hours and 2,000 for 10 hours.
                ' It is taken before any Capturado check, so the same factor also sets the caps
                ' for 17 and 18.
                Dim Factor As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                If .Item("10").Capturado Then
                    Dim SalMin As Double = GetSalarioMinimo_(vTRABAJADOR, vPERIODO)
                    ' The cap is five minimum daily wages times Factor, recomputed in each block
                    ' from the same inputs, so all three blocks see the same value.
                    Dim Exento As Double = SalMin * 5 * Factor
                    If .Item("10").Cap1 <> 0 Then
                        ' Cap1 holds hours: the daily wage over 8 gives an hourly rate, paid
                        ' double. With SueldoDiario 400 and 5 hours, 50 × 2 × 5 = 500. When hours
                        ' are zero Cap2 is taken as a ready amount.
                        .Item("10").Total = vTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    Else
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' Three cases: at or below the minimum wage the whole amount is exempt and
                    ' nothing goes to PGR1; otherwise half is exempt if that half fits under the
                    ' cap; otherwise exactly the cap is exempt. With Total 3,000 and a cap of
                    ' 1,000, half is 1,500, too much, so EX10 is 1,000 and PGR1 grows by 2,000.
                    If vTRABAJADOR.SueldoDiario <= SalMin Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ElseIf .Item("10").Total / 2 <= Exento Then
                        .Item("EX10").Total = .Item("10").Total / 2
                        ' PGR1 is only added to here, never reset, so it carries whatever earlier
                        ' steps of the run have put into it.
                        .Item("PGR1").Total += .Item("10").Total / 2
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        .Item("EX10").Total = Exento
                        .Item("PGR1").Total += (.Item("10").Total - Exento)
                        .Item("10").Exento = Exento
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If
                End If

                If .Item("11").Capturado Then
                    ' Concept 11 pays triple the hourly rate and is fully taxable, with no cap:
                    ' SueldoDiario 400 and 4 hours give 50 × 3 × 4 = 600, all added to PGR1. Only
                    ' Cap1 is read.
                    .Item("11").Total = vTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' Concept 17 is priced in whole days at double the daily wage rather than in
                ' hours; with SueldoDiario 400 and Cap1 2 the Total is 1,600.
                If .Item("17").Capturado Then
                    Dim SalMin As Double = GetSalarioMinimo_(vTRABAJADOR, vPERIODO)
                    Dim Exento As Double = SalMin * 5 * Factor
                    If .Item("17").Cap1 <> 0 Then
                        .Item("17").Total = vTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    Else
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    If vTRABAJADOR.SueldoDiario <= SalMin Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ' The half of 17 must fit in the cap together with what 10 already used. With
                    ' a cap of 1,000, EX10 600 and Total 1,000, 500 + 600 exceeds the cap, so EX17
                    ' becomes 400 and PGR1 grows by 600.
                    ElseIf .Item("17").Total / 2 + .Item("EX10").Total <= Exento Then
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("PGR1").Total += .Item("17").Total / 2
                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        .Item("EX17").Total = Exento - .Item("EX10").Total
                        .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                        .Item("17").Exento = Exento - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If

                ' Concept 18 follows the same rules as 17 but gets only the cap left after both
                ' EX10 and EX17.
                If .Item("18").Capturado Then
                    Dim SalMin As Double = GetSalarioMinimo_(vTRABAJADOR, vPERIODO)
                    Dim Exento As Double = SalMin * 5 * Factor
                    If .Item("18").Cap1 <> 0 Then
                        .Item("18").Total = vTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    Else
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    If vTRABAJADOR.SueldoDiario <= SalMin Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    ' Example: cap 2,000, EX10 800, EX17 700 and Total 1,200: 600 + 1,500 exceeds
                    ' 2,000, so EX18 is 500 and PGR1 grows by 700.
                    ElseIf .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= Exento Then
                        .Item("EX18").Total = .Item("18").Total / 2
                        .Item("PGR1").Total += .Item("18").Total / 2
                        .Item("18").Exento = .Item("18").Total / 2
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        .Item("EX18").Total = Exento - .Item("EX10").Total - .Item("EX17").Total
                        .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                        .Item("18").Exento = Exento - .Item("EX10").Total - .Item("EX17").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If
                End If
                ' All three exempt amounts feed EXEN whether or not their concepts were captured
                ' in this call.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function 'p10

    ''' <summary>
    ''' Computes concept 19 from one of three inputs, tested in order: Cap3 as a ready amount, Cap2
    ''' as a count paid at SueldoDiario × gPARAMS02.PrimaDominical, or Cap1 as a count paid the same
    ''' way but subject to exclusions. In each case the exempt part is one minimum wage per unit of
    ''' the count that priced it (Cap2 for the first two, Cap1 for the third), the excess goes to
    ''' PGR1, and EX19 is added to EXEN at the end.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vPERIODO As CLS_PERIODO = mPERIODO

            With mCONCEPTOS
                Dim DiasIncap As Double = .Item("DVIG").Total - .Item("DAUS").Total

                ' The block runs when any capture field is nonzero or the concept is flagged; if
                ' only Capturado is set with all three fields zero, no branch sets a Total and
                ' only EX19 is added to EXEN.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Cap3 <> 0 Or .Item("19").Capturado Then
                    If .Item("19").Cap3 <> 0 Then
                        .Item("19").Total = .Item("19").Cap3
                        Dim SalMin As Double = GetSalarioMinimo_(vTRABAJADOR, vPERIODO)
                        ' With Cap3 1,000, Cap2 3 and a minimum wage of 200 the cap is 600, so
                        ' EX19 is 600 and PGR1 grows by 400. A zero Cap2 here makes the cap zero
                        ' and the whole amount taxable.
                        If .Item("19").Total > SalMin * .Item("19").Cap2 Then
                            .Item("EX19").Total = SalMin * .Item("19").Cap2
                            .Item("PGR1").Total += (.Item("19").Total - SalMin * .Item("19").Cap2)
                            .Item("19").Exento = SalMin * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    Else
                        If .Item("19").Cap2 <> 0 Then
                            ' Example: Cap2 2, SueldoDiario 400 and PrimaDominical 0.25 give 200;
                            ' the cap is 2 minimum wages, so with a minimum wage of 200 all 200 is
                            ' exempt.
                            .Item("19").Total = .Item("19").Cap2 * vTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim SalMin As Double = GetSalarioMinimo_(vTRABAJADOR, vPERIODO)
                            If .Item("19").Total > SalMin * .Item("19").Cap2 Then
                                .Item("EX19").Total = SalMin * .Item("19").Cap2
                                .Item("PGR1").Total += (.Item("19").Total - SalMin * .Item("19").Cap2)
                                .Item("19").Exento = SalMin * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        Else
                            ' Only this Cap1 path checks the exclusion lists and rest days;
                            ' amounts entered through Cap2 or Cap3 are paid regardless of them.
                            If .Item("19").Cap1 <> 0 Then
                                ' Only a whole entry of the parameter lists matches. Exiting
                                ' here also skips adding EX19 to EXEN.
                                If vTRABAJADOR.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & vTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then Exit Function
                                If vTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & vTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                                If vTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & vTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                                ' A worker with DOMINGO as either rest day gets nothing from the
                                ' Cap1 path; the comparison is exact after trimming, so other
                                ' spellings do not match.
                                If vTRABAJADOR.Descanso1.Trim = "DOMINGO" Or vTRABAJADOR.Descanso2.Trim = "DOMINGO" Then Exit Function
                                .Item("19").Total = .Item("19").Cap1 * vTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                Dim SalMin As Double = GetSalarioMinimo_(vTRABAJADOR, vPERIODO)
                                If .Item("19").Total > SalMin * .Item("19").Cap1 Then
                                    .Item("EX19").Total = SalMin * .Item("19").Cap1
                                    .Item("PGR1").Total += (.Item("19").Total - SalMin * .Item("19").Cap1)
                                    .Item("19").Exento = SalMin * .Item("19").Cap1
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
                ' EX19 is added even when no branch ran, so it contributes whatever value it held
                ' on entry.
                .Item("EXEN").Total += .Item("EX19").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & ex.Message)
        End Try

    End Function 'p19

    ''' <summary>
    ''' Sets concept 20A for the settlement, then copies its day count into DVAC and, when concept
    ''' 21 has no input of its own, seeds 21 with the same days. Captured input is Cap1 days at the
    ''' daily wage or Cap2 as an amount. Otherwise settlement keys other than F09 accrue days from
    ''' the last anniversary to the leave date, and F09 reads a day figure from FactoresDiferentes
    ''' by whole years of service. Only the captured and non-F09 paths add 20A to PGR1; 20A is fully
    ''' taxable in every path.
    ''' </summary>
    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        With mCONCEPTOS
            Dim Antiguedad As Integer
            Dim DiasVacacioneAcumuladasAnteriormente As Double
            Dim ProvisionX_Dia As Double
            Dim DiasVacaciones As Double, MontoVacaciones As Double
            Dim PrimaVacacional As Double
            Dim DiasENTRE As Integer
            Try
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * vTRABAJADOR.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                Else
                    ' ClaveFiniquito is trimmed before the comparison, so padded keys still select
                    ' the F09 branch.
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        DiasVacacioneAcumuladasAnteriormente = 0

                        ' If the leave date falls before the returned date, the start moves back
                        ' one year so the counted span does not begin after the leave date.
                        Dim FechaCalculoMes As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        If mFINIQUITO.FechaBaja < FechaCalculoMes Then
                            FechaCalculoMes = DateAdd(DateInterval.Year, -1, FechaCalculoMes)
                        End If

                        ' The span counts both ends: from 1 March to 31 August DateDiff gives 183,
                        ' so DiasENTRE is 184.
                        DiasENTRE = DateDiff(DateInterval.Day, FechaCalculoMes, mFINIQUITO.FechaBaja) + 1
                        ' The yearly entitlement is spread evenly over 365 days. With 12 days a
                        ' year and 184 days counted, DiasVacaciones is 12 × 184 / 365 ≈ 6.05, and
                        ' at SueldoDiario 400 the amount is about 2,419.73.
                        ' DiasVacacioneAcumuladasAnteriormente is zero on this path, so only the
                        ' current span counts.
                        ProvisionX_Dia = vTRABAJADOR.PrestacionVacaciones / 365

                        DiasVacaciones = DiasVacacioneAcumuladasAnteriormente
                        DiasVacaciones += ProvisionX_Dia * DiasENTRE
                        MontoVacaciones = DiasVacaciones * vTRABAJADOR.SueldoDiario
                        PrimaVacacional = (MontoVacaciones + .Item("20A").Total) * (vTRABAJADOR.PrestacionPrimaVacacional / 100)
                        ' Cap1 keeps the fractional days, which later become DVAC and the seed for
                        ' concept 21.
                        .Item("20A").Cap1 = DiasVacaciones
                        .Item("20A").Total = MontoVacaciones
                        .Item("PGR1").Total += MontoVacaciones
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        ' Clearing 21's Cap1 and flag here makes the seeding step below copy the
                        ' freshly accrued days into concept 21, unless 21 has a Cap3.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                    Else
                        If mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            Antiguedad = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                            ' Integer division keeps whole years only. Example: 1,643 days / 365
                            ' = 4.501, giving 4. The minimum is 1 year.
                            Antiguedad \= 365
                            Antiguedad = System.Convert.ToInt32(Decimal.Truncate(Antiguedad))
                            Antiguedad = IIf(Antiguedad <= 0, 1, Antiguedad)
                            DiasVacaciones = 0
                            ' Only the first row of the returned table is read; a null
                            ' VACACIONES_DIF gives zero days, and so does a Nothing table. An
                            ' empty table makes Rows(0) throw, the handler shows the message, and
                            ' DVAC and concept 21 are left untouched for this call.
                            Dim TablaX As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Antiguedad)
                            If TablaX IsNot Nothing Then
                                Dim R As DataRow = TablaX.Rows(0)
                                DiasVacaciones = IIf(IsDBNull(R.Item("VACACIONES_DIF")) = False, R("VACACIONES_DIF"), 0)
                            End If
                            ' This path stores days and amount but does not add to PGR1.
                            .Item("20A").Cap1 = DiasVacaciones
                            .Item("20A").Total = DiasVacaciones * vTRABAJADOR.SueldoDiario
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        End If
                    End If
                End If

                ' DVAC receives the day count from every path; when 20A was captured as an amount
                ' through Cap2, Cap1 is zero and DVAC is set to zero.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1

                ' Seeding happens only when 21 has no Cap3, no Cap1 and no flag. Setting Capturado
                ' True makes p_21_PRIMA_VACACIONAL_FIN_, which runs next in the driver, take its
                ' captured path with Cap1 equal to the vacation days.
                If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
            End Try
        End With

    End Function 'p20A_PROPORCIONAL

    ''' <summary>
    ''' Chooses between the captured and the proportional calculation of concept 21, both defined
    ''' outside this class. Because p_20A_VacacionesProporcion can flag 21 as captured, the captured
    ''' path is the usual one after it; the proportional path runs only when 21 has neither flag nor
    ''' Cap3 at this point.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim vPERIODO As CLS_PERIODO = mPERIODO
                Dim ConceptosxAcumX As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(vTRABAJADOR, vPERIODO, mCONCEPTOS, ConceptosxAcumX)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(vTRABAJADOR, vPERIODO, mCONCEPTOS, ConceptosxAcumX)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function 'p21

    ''' <summary>
    ''' Computes concept 30 for the settlement and splits it against a yearly exemption. Captured
    ''' input is Cap1 or Cap2 taken directly as an amount. Otherwise keys other than F09 accrue days
    ''' from 1 January or the hire date, whichever is later, to the leave date, less counted
    ''' absences, at the yearly entitlement over 365; F09 reads a day figure from FactoresDiferentes
    ''' by whole years of service. The exempt share goes to EX30 and the taxable rest to PGR2 in
    ''' every path.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim Antiguedad As Integer
                Dim dtAusentismos As DataTable
                Dim DiasAguinaldoAcumulado As Integer
                Dim FechaInicial As Date
                Dim DiasTotales As Integer
                Dim ValAus As Integer
                Dim vPERIODO As CLS_PERIODO = mPERIODO
                Dim sWhere As String
                Dim Rows() As DataRow

                Dim vTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR

                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' The count starts on 1 January of the leaving year.
                        FechaInicial = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

                        ' A worker hired during the leave year starts counting on the hire date
                        ' instead.
                        If mFINIQUITO.FechaIngreso >= FechaInicial Then
                            FechaInicial = mFINIQUITO.FechaIngreso
                        End If

                        dtAusentismos = vTRABAJADOR.GetAusentismos
                        If dtAusentismos IsNot Nothing Then
                            ' The filter keeps absence rows dated within the counting window, both
                            ' ends included, with types F, P, X or S; each matching row counts as
                            ' one day. Dates are written as #MM/dd/yyyy# literals, the form
                            ' DataTable.Select reads. Without an absence table ValAus stays zero.
                            sWhere = "(fecha_ausentismo>=#" & Format(FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            Rows = dtAusentismos.Select(sWhere)
                            ValAus = Rows.Length
                        End If

                        ' Example in a non-leap year: from 1 January to a leave date of 30 June
                        ' DateDiff gives 180; with 4 absences and the inclusive day added,
                        ' DiasTotales is 177. At 15 days a year that is 177 × 15 / 365 ≈ 7.27
                        ' days, and at SueldoDiario 400 about 2,909.59.
                        DiasTotales = DateDiff(DateInterval.Day, FechaInicial, mFINIQUITO.FechaBaja)
                        DiasTotales -= ValAus

                        ' A hire date after the leave date leaves the window empty, so the count
                        ' is forced to zero rather than going negative.
                        If mFINIQUITO.FechaBaja >= FechaInicial Then
                            DiasTotales += 1
                        Else
                            DiasTotales = 0
                        End If

                        Dim ProvisionX_Dia As Double = vTRABAJADOR.PrestacionAguinaldo / 365
                        Dim DiasAguinaldo1 As Integer = DiasTotales
                        Dim MontoAguinaldo1 As Double = ProvisionX_Dia * DiasAguinaldo1 * vTRABAJADOR.SueldoDiario
                        .Item("30").Cap1 = ProvisionX_Dia * DiasAguinaldo1
                        .Item("30").Total = MontoAguinaldo1
                    Else
                        If mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            ' Whole years of service are computed as in
                            ' p_20A_VacacionesProporcion: inclusive days, integer-divided by 365,
                            ' with a minimum of 1.
                            Antiguedad = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                            Antiguedad \= 365
                            Antiguedad = System.Convert.ToInt32(Decimal.Truncate(Antiguedad))
                            Antiguedad = IIf(Antiguedad <= 0, 1, Antiguedad)
                            DiasAguinaldoAcumulado = 0
                            ' As with vacations, only the first row is read, a null AGUINALDO_DIF
                            ' gives zero, and an empty table throws into the handler, skipping the
                            ' exempt split below for this call.
                            Dim TablaX As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Antiguedad)
                            If TablaX IsNot Nothing Then
                                Dim R As DataRow = TablaX.Rows(0)
                                DiasAguinaldoAcumulado = IIf(IsDBNull(R.Item("AGUINALDO_DIF")) = False, R.Item("AGUINALDO_DIF"), 0)
                            End If
                            .Item("30").Cap1 = DiasAguinaldoAcumulado
                            .Item("30").Total = DiasAguinaldoAcumulado * vTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If

                ' The exemption is 30 minimum wages a year less what EX30 has already exempted
                ' this year, never below zero. With a minimum wage of 200 the cap is 6,000; after
                ' 1,000 already exempted, 5,000 remain, so a Total of 7,000 gives EX30 5,000 and
                ' adds 2,000 to PGR2.
                Dim Exento As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                Exento -= mANUALES.Item("EX30").AcumuladoAnual
                Exento = IIf(Exento < 0, 0, Exento)
                If .Item("30").Total > Exento Then
                    .Item("EX30").Total = Exento
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = Exento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' When the whole amount fits under the cap, everything is exempt and PGR2
                    ' gains zero.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try

    End Function 'p30

    ''' <summary>
    ''' Computes concept 32 for the settlement; it sets no exempt share and adds nothing to the PGR
    ''' sums. Captured input is honoured only for keys other than F05: Cap1 as days at the daily
    ''' wage, then Cap2, then Cap3 as amounts. Otherwise the first nonzero source among
    ''' AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias and AntiguedadDias sets both the day
    ''' count in Cap1 and the Total; under F05 the rate is Cap3 instead of SueldoDiario. If no
    ''' source is nonzero, Cap1 and Total keep their entry values.
    ''' </summary>
    Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                ' ClaveFiniquito is compared here without trimming, unlike the F09 tests above.
                ' Under F05 the captured branch is skipped even when Capturado is set, and the F05
                ' branch below uses Cap3 as the daily rate.
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then

                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' A ready amount is turned back into days: 12,000 at a daily wage of
                            ' 400 gives Cap1 30.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months count as 30 days each: 3 months at 400 a day give Cap1 90 and
                            ' a Total of 36,000.
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Here Cap3 acts as the daily rate: AntiguedadMonto 12,000 with Cap3
                            ' 500 gives Cap1 24.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * .Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try


    End Function 'p32

    ''' <summary>
    ''' Computes concept 32A; its Total is added to PGR3 as fully taxable, and
    ''' c_EXENTOS_INDEMNIZACION_ later overwrites its Exento and Gravado. Captured input is Cap1 or
    ''' Cap2 as an amount. Otherwise two independent tests, key F03 and the worker's Antiguedad of
    ''' at least 15, each compute the same value, so when both hold the second simply writes it
    ''' again; when neither holds the Total keeps its entry value.
    ''' </summary>
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim SalMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                If mCONCEPTOS.Item("32A").Capturado Then
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        Dim Dias As Double = mFINIQUITO.AntiguedadDias
                        Dias = Dias / 365
                        ' Years of service are rounded up when the fraction is 0.49 or more, and
                        ' otherwise kept with their fraction rather than truncated: 2,010 days
                        ' give 5.507 and become 6, while 2,000 days give 5.479 and stay 5.479.
                        If Dias - Decimal.Truncate(Dias) >= 0.49 Then
                            Dias = Decimal.Truncate(Dias) + 1
                        Else
                            Dias = mFINIQUITO.AntiguedadDias / 365
                        End If
                        ' Cap1 is the rounded years times the worker's Antiguedad times 365, and
                        ' Total prices Cap1 at SueldoDiario.
                        mCONCEPTOS.Item("32A").Cap1 = Dias * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        Dim Dias As Double = mFINIQUITO.AntiguedadDias
                        Dias = Dias / 365
                        If Dias - Decimal.Truncate(Dias) >= 0.49 Then
                            Dias = Decimal.Truncate(Dias) + 1
                        Else
                            Dias = mFINIQUITO.AntiguedadDias / 365
                        End If
                        mCONCEPTOS.Item("32A").Cap1 = Dias * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If
                End If
                ' PGR3 receives the Total on every path, including an unchanged entry value when
                ' no test applied.
                .Item("PGR3").Total += .Item("32A").Total
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try

    End Function 'p32a
    ''' <summary>
    ''' Sets concept 32B from Cap1 or Cap2 as an amount when captured; otherwise Total keeps its
    ''' entry value. Either way the Total is added to PGR2 and marked fully taxable.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try

    End Function 'p32B

    ''' <summary>
    ''' Computes concept 33 with the daily rate capped at twice gPARAMS02.SalarioMinimoZona.
    ''' Captured input is Cap1 as days at the capped rate or Cap2 as an amount. Otherwise key F03 or
    ''' the worker's Antiguedad of at least 15 prices mFINIQUITO.PrimaAntiguedad per rounded year of
    ''' service, the two tests giving the same result when both hold. Nothing is added to PGR or
    ''' EXEN here; the exempt split comes from c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim SMG As Double = gPARAMS02.SalarioMinimoZona
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' With SalarioMinimoZona 200 the rate is capped at 400: a worker earning 500 a
                    ' day is priced at 400, one earning 350 at 350.
                    If mTRABAJADOR.SueldoDiario > SMG * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (SMG * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Dim Antiguedad As Double = mFINIQUITO.Antiguedad
                    ' Unlike concept 32A, a fraction below 0.49 is dropped: 7.48 years become 7
                    ' and 7.6 become 8.
                    If Antiguedad - Decimal.Truncate(Antiguedad) >= 0.49 Then
                        Antiguedad = Decimal.Truncate(Antiguedad) + 1
                    Else
                        Antiguedad = System.Convert.ToDouble(Decimal.Truncate(Antiguedad))
                    End If

                    If mTRABAJADOR.SueldoDiario > SMG * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Example: capped rate 400, PrimaAntiguedad 12 and 8 rounded years give
                        ' 400 × 12 × 8 = 38,400; Cap1 holds the 12.
                        mCONCEPTOS.Item("33").Total = SMG * 2 * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    End If
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    Dim Antiguedad As Double = mFINIQUITO.Antiguedad
                    If Antiguedad - Decimal.Truncate(Antiguedad) >= 0.49 Then
                        Antiguedad = Decimal.Truncate(Antiguedad) + 1
                    Else
                        Antiguedad = System.Convert.ToDouble(Decimal.Truncate(Antiguedad))
                    End If
                    If mTRABAJADOR.SueldoDiario > SMG * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = SMG * 2 * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function 'p33

    ''' <summary>
    ''' Sets concept 40B from Cap1 when captured, then adds its Total to PGR1 as fully taxable.
    ''' p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs after this in the driver and can overwrite 40B's Total,
    ''' Exento and Gravado; that later value is not added to PGR1 by this method.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("40B").Capturado Then

                    .Item("40B").Total = .Item("40B").Cap1

                End If
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try

    End Function 'p40b

    ''' <summary>
    ''' When captured, concept 41A takes Cap2 if nonzero, else Cap1, as an amount and mirrors it
    ''' into 53E. The Total is then added to PGR1 as fully taxable, captured or not.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, concept 41C is Cap1 days at SueldoDiario, copied into 40B with zero exempt:
    ''' with Cap1 2 and a daily wage of 400 both hold 800. Only 41C's Total is added to PGR1 here.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * vTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 44 entirely exempt and mirrors the exempt amount into EX44. Captured input is
    ''' the first nonzero of Cap1 to Cap3. Otherwise the Total is the saldo of concept 54 plus this
    ''' run's concept 42. EX44 is assigned here, while p_44A_LiquidacionFondoAhorroEmpresa adds to
    ''' it on its uncaptured path, so this method must run before that one for EX44 to hold both
    ''' parts.
    ''' </summary>
    Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' Without a saldo 54 entry, concept 42 is added on top of whatever Total and
                    ' Exento held on entry.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_44_LiquidacionFondoAhorroTrabajador for concept 44A, using saldo 54A. On the
    ''' uncaptured path the exempt amount is added to EX44, so with saldo 54 of 3,000, saldo 54A of
    ''' 3,000 and concept 42 of 200, EX44 ends at 3,200 + 3,200 = 6,400 when concept 44 ran first.
    ''' On the captured path EX44 is assigned, replacing what concept 44 put there.
    ''' </summary>
    Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45 and its exempt share, recorded under EX49 and concept 49. The day count
    ''' comes from DNOM when it is nonzero, else from DVIG, plus SEPD and DPEND. The amount is Cap1
    ''' when captured, else SueldoDiario × days × a factor chosen by worker type. The exempt cap is
    ''' SalarioMinimoZona per day counted; the exempt part goes to EX49 and EXEN and the taxable
    ''' rest to PGR1.
    ''' </summary>
    Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim vTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            vTRABAJADOR = mTRABAJADOR
            Dim DiasPeriodoTotales As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(vTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
            DiasPeriodoTotales += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(vTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)

            With mCONCEPTOS
                Dim DiasPeriodo As Integer
                ' When both DVIG and DNOM are zero DiasPeriodo stays zero; SEPD and DPEND are
                ' still added.
                If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                    DiasPeriodo = .Item("DVIG").Total
                ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                    DiasPeriodo = .Item("DNOM").Total
                ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                    DiasPeriodo = .Item("DNOM").Total
                End If

                DiasPeriodo = DiasPeriodo + .Item("SEPD").Total + .Item("DPEND").Total
                Dim SalarioMinimo As Double = gPARAMS02.SalarioMinimoZona
                ' Multiplying by 30 and dividing by 30 cancels, so the cap is SalarioMinimoZona ×
                ' days: 200 × 15 gives 3,000.
                Dim ValeDespensa As Double = SalarioMinimo * 30
                ValeDespensa = ValeDespensa / 30 * DiasPeriodo
                Dim Capturado1 As Double = 0
                Dim FactorNormal As Double
                .Item("45").Total = Capturado1
                If .Item("45").Capturado Then
                    Capturado1 = .Item("45").Cap1
                Else
                    ' A worker type starting with S uses ValesDespensaSp, any other
                    ' ValesDespensaCp. With SueldoDiario 400, 15 days and a factor of 0.1 the
                    ' amount is 600.
                    If Mid(vTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        FactorNormal = gPARAMS02.ValesDespensaSp
                    Else
                        FactorNormal = gPARAMS02.ValesDespensaCp
                    End If
                    Capturado1 = vTRABAJADOR.SueldoDiario * DiasPeriodo * FactorNormal
                End If
                .Item("45").Total = Capturado1

                ' The exempt split runs only for a nonzero amount with Cap2 zero; a nonzero Cap2
                ' leaves concept 45 out of EX49, EXEN and PGR1 entirely.
                If Capturado1 <> 0 And .Item("45").Cap2 = 0 Then
                    If ValeDespensa > 0 Then
                        If Capturado1 + mANUALES.Item("45").AcumuladoMensual > ValeDespensa Then
                            Capturado1 = ValeDespensa
                        End If
                    End If
                    If Capturado1 - Decimal.Truncate(Capturado1) > 0.5 Then
                        Capturado1 = Decimal.Truncate(Capturado1) + 1
                    Else
                        Capturado1 = Decimal.Truncate(Capturado1)
                    End If
                    Dim monto As Double
                    ' The exemption uses Total, not the rounded value. With a cap of 1,500, 1,000
                    ' already this month and a Total of 600, the sum exceeds the cap, so the
                    ' exempt amount is the 500 left under the cap.
                    monto = IIf(.Item("45").Total + mANUALES.Item("45").AcumuladoMensual <= ValeDespensa, .Item("45").Total, Math.Max(ValeDespensa - mANUALES.Item("45").AcumuladoMensual, 0.0))
                    .Item("EX49").Total = monto
                    .Item("EXEN").Total += .Item("EX49").Total

                    ' PGR1 receives 45's Total less the exempt part, so with 600 and 500 exempt it
                    ' gains 100.
                    .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)
                    .Item("49").Exento = monto
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & vTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function 'p45

    ''' <summary>
    ''' Computes concept 45A, fully taxable and added to PGR1. Captured input is Cap2 as an amount;
    ''' otherwise, for company 003 only, Cap1 is prorated by the period's days over 30 or over the
    ''' month's length, then capped at 30 minimum wages rounded to whole units. Other companies get
    ''' zero unless Cap2 is set, and uncaptured 45A stays zero. LoadKardexBasico is called on the
    ''' worker before the counts are taken.
    ''' </summary>
    Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim vTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            With mCONCEPTOS
                vTRABAJADOR = mTRABAJADOR
                Dim vMesPeriodoAnterior As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim vPERIODO As CLS_PERIODO = mPERIODO

                ' Zeroing first means any path that sets nothing leaves 45A at zero rather than an
                ' earlier value, and PGR1 gains nothing.
                .Item("45A").Total = 0
                vTRABAJADOR.LoadKardexBasico()

                ' Days in the month of the period's start date, such as 28 for February in a
                ' non-leap year or 31 for March.
                Dim DiasDelMes As Double = DateTime.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))

                ' Days of the current period are vigentes plus vacation, seventh-day and pending
                ' days, less absences, plus DIASO. With DVIG 13, DVAC 2, DAUS 1 and the rest zero
                ' this is 14.
                Dim DiasPeriodoActualTotales As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DiasPeriodoActualTotales = DiasPeriodoActualTotales - .Item("DAUS").Total + .Item("DIASO").Total
                Dim DiasPeriodoAnteriorTotales As Double = vMesPeriodoAnterior.Item("DVIG").AcumuladoMensual + vMesPeriodoAnterior.Item("DVAC").AcumuladoMensual + vMesPeriodoAnterior.Item("SEPD").AcumuladoMensual + vMesPeriodoAnterior.Item("DPEND").AcumuladoMensual
                DiasPeriodoAnteriorTotales = DiasPeriodoAnteriorTotales - vMesPeriodoAnterior.Item("DAUS").AcumuladoMensual + vMesPeriodoAnterior.Item("DIASO").AcumuladoMensual

                Dim DiasAcumuladosVales As Double = DiasPeriodoActualTotales + DiasPeriodoAnteriorTotales

                Dim SalarioMinimo As Double = GetSalarioMinimo_(vTRABAJADOR, vPERIODO)
                Dim ValoresTotales As Double = SalarioMinimo * 30
                ValoresTotales = Math.Round(ValoresTotales, 0)

                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        If vTRABAJADOR.ClaveCompania.Trim = "003" Then
                            If vTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                ' Category C prorates over a flat 30 days, others over the real
                                ' month: with Cap1 3,000 and 14 days that is 1,400, or about
                                ' 1,354.84 in a 31-day month.
                                .Item("45A").Total = (.Item("45A").Cap1 / 30) * DiasPeriodoActualTotales
                            Else
                                .Item("45A").Total = (.Item("45A").Cap1 / DiasDelMes) * DiasPeriodoActualTotales
                            End If
                        End If
                        ' The cap is applied only on the Cap1 path; a Cap2 amount is used as
                        ' given.
                        If .Item("45A").Total > ValoresTotales Then
                            .Item("45A").Total = ValoresTotales
                        End If
                    End If
                End If

                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try


    End Function 'p45A
    ''' <summary>
    ''' Sets concept 49Y from the first nonzero of Cap1 to Cap3 when captured, else from the saldo
    ''' of concept 64 when that entry exists. No exempt share or PGR sum is touched here.
    ''' </summary>
    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Y")
                Dim x As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If .Capturado Then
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
                    If mSALDOS.Item("64") IsNot Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 49Z only when captured, from the first nonzero of Cap1 to Cap3; otherwise its
    ''' Total keeps its entry value.
    ''' </summary>
    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Z")
                Dim x As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the month's tax as the tariff on the whole month's taxable sum, less tax already
    ''' withheld this month, offset by the table subsidy less subsidy already given this month. A
    ''' positive net goes to concept 51; a negative net goes to 51A, scaled by the period's days
    ''' over 30. Captured values of PGR1, IMP1, CRED, 51 and 51A replace the computed ones, and a
    ''' captured 51A is applied last. The driver calls this for ISPTProyectaPeriodo 1 or 3.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim vTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            vTRABAJADOR = mTRABAJADOR

            With mCONCEPTOS
                Dim vPERIODO As CLS_PERIODO = mPERIODO
                Dim vMesPeriodoAnterior As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim PerNumerodeperiodos As Integer = (vPERIODO.SecuenciasMes - vPERIODO.SecuenciaActual) + 1

                ' DiasTrabaja counts vigentes, vacation, seventh-day and pending days and is used
                ' only to scale a negative net below.
                Dim DiasTrabaja As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total

                If PerNumerodeperiodos <= 0 Then PerNumerodeperiodos = 1

                Dim DatosTablaImpuesto1 As CLS_TABLAS_IMPUESTOS
                Dim DatosTablaImpuesto2 As CLS_TABLAS_IMPUESTOS
                Dim DatosTablaImpuesto3 As CLS_TABLAS_IMPUESTOS

                Dim Subtotal As Double
                ' A captured PGR1 replaces the run's taxable sum and is taxed alone, without the
                ' month's accumulated PGR1.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    Subtotal = .Item("PGR1").Total
                Else
                    Subtotal = .Item("PGR1").Total + vMesPeriodoAnterior.Item("PGR1").AcumuladoMensual
                End If


                ' All three tables are looked up by the same Subtotal; the tariff comes from the
                ' first and the subsidy amount from the third.
                DatosTablaImpuesto1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Subtotal) 'Obtener Tabla ISPT
                DatosTablaImpuesto2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Subtotal) 'Obtener Tabla ISPT
                DatosTablaImpuesto3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Subtotal) 'Obtener Cedula 115 Limite Inferior 

                Dim Monto1, Monto2 As Double
                Dim Impuesto As Double
                Dim LimInf As Double
                Dim CuotaFija As Double
                Dim Porc As Double

                'Impuesto en la tarifa de impuesto.
                If .Item("IMP1").Capturado Then
                    .Item("IMP1").Total = .Item("IMP1").Cap1
                Else
                    LimInf = DatosTablaImpuesto1.LimiteInferior
                    CuotaFija = DatosTablaImpuesto1.CuotaFija
                    Porc = DatosTablaImpuesto1.Excedente / 100
                    ' Example: Subtotal 10,000, LimiteInferior 8,000, Excedente 20 and CuotaFija
                    ' 1,000 give 2,000 × 0.2 + 1,000 = 1,400; with 300 already withheld this month
                    ' IMP1 is 1,100.
                    Monto1 = (Subtotal - LimInf) * Porc
                    Monto2 = Monto1 + CuotaFija
                    .Item("IMP1").Total = Monto2 - vMesPeriodoAnterior.Item("IMP1").AcumuladoMensual
                End If
                '...................................................................................................

                'Impuesto en el subsidio al empleo
                If .Item("CRED").Capturado Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                Else
                    CuotaFija = DatosTablaImpuesto3.CuotaFija
                    ' The subsidy is the third table's CuotaFija less the month's accumulated
                    ' CRED, so a later period in the same month only gets the difference.
                    .Item("CRED").Total = (CuotaFija - vMesPeriodoAnterior.Item("CRED").AcumuladoMensual)
                End If
                '...................................................................................................

                'Por ultimo...
                Impuesto = .Item("IMP1").Total - .Item("CRED").Total
                ' Example: IMP1 100 and CRED 400 give -300; with 15 days counted 51A is -150, kept
                ' negative, and 51 is zero.
                If Impuesto > 0 Then
                    .Item("51").Total = Impuesto
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    Impuesto = (Impuesto / 30) * DiasTrabaja
                    .Item("51A").Total = Impuesto
                End If

                ' Captures are applied after the calculation, 51 then 51A, so if both are flagged
                ' 51A wins and 51 ends at zero.
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado Then
                    .Item("51A").Total = .Item("51A").Cap1
                    .Item("51").Total = 0
                End If
                '...................................................................................................

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & vTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 53 mirrors concept 45's Total, clamped at zero, unless captured from Cap1.
    ''' p_45_ValesDespensa_FIN must run earlier in the run for the mirror to see this period's
    ''' value.
    ''' </summary>
    Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Sets concept 54B from the first nonzero of Cap1 to Cap3 when captured. Otherwise, when saldo
    ''' 54 exists, the Total is saldo 54 plus saldo 54A (zero when absent) plus twice this run's
    ''' concept 42, less the year's accumulated 54B: 5,000 + 5,000 + 2 × 200 − 1,000 gives 9,400.
    ''' Without saldo 54 the Total keeps its entry value.
    ''' </summary>
    Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim FondoAhorroNomina54ACumulado As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
                Dim x As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If .Capturado Then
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
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0.0, mSALDOS.Item("54A").Saldo) + (x.Item("42").Total * 2) - FondoAhorroNomina54ACumulado
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 58 after zeroing it; a captured Cap1 replaces the result. Uncaptured, it is
    ''' computed only when DVIG is nonzero, so a period with no vigente days deducts nothing.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim vTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            With mCONCEPTOS
                Dim vPERIODO As CLS_PERIODO = mPERIODO
                vTRABAJADOR = mTRABAJADOR
                Dim vMesPeriodoAnterior As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim SMG As Double = gPARAMS02.SalarioMinimoZona
                .Item("58").Total = 0
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else

                    If .Item("DVIG").Total <> 0 Then
                        ' And binds tighter than Or, so the fixed CuotaSindicalMonto applies
                        ' either to category S workers with a nonzero amount in a company outside
                        ' the listed codes, or to company 005 outside sucursal 005 regardless of
                        ' category or amount. Both sides are evaluated, since Or and And do not
                        ' short-circuit.
                        If (vTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And _
                                        (vTRABAJADOR.ClaveCompania.Trim <> "001" And vTRABAJADOR.ClaveCompania.Trim <> "002" And _
                                         vTRABAJADOR.ClaveCompania.Trim <> "003" And vTRABAJADOR.ClaveCompania.Trim <> "004" And _
                                         vTRABAJADOR.ClaveCompania.Trim <> "006" And vTRABAJADOR.ClaveCompania.Trim <> "012" And _
                                         vTRABAJADOR.ClaveCompania.Trim <> "009")) Or _
                                        (vTRABAJADOR.ClaveCompania.Trim = "005" And vTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        ElseIf vTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            If vTRABAJADOR.ClaveCompania.Trim = "003" Then
                                .Item("58").Total = vTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                            End If
                            If vTRABAJADOR.ClaveCompania.Trim = "009" And .Item("DNOM").Total > 0 Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - vMesPeriodoAnterior.Item("58A").AcumuladoMensual
                            End If
                        End If
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For companies 009 and 012, category S workers with at least one payroll day, tops concept
    ''' 58A up to 69 for the month: with 40 already deducted the Total is 29. Once the month reaches
    ''' 69 the Total is not set and keeps its entry value; a captured Cap1 replaces the top-up.
    ''' </summary>
    Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim vPERIODO As CLS_PERIODO = mPERIODO
                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If vTRABAJADOR.ClaveCompania.Trim = "009" Or vTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If vTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            If vANUALES.Item("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - vANUALES.Item("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as concept 58A with a monthly target of 5: with 2 already deducted the Total is 3.
    ''' </summary>
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim vPERIODO As CLS_PERIODO = mPERIODO
                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If vTRABAJADOR.ClaveCompania.Trim = "009" Or vTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If vTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            If vANUALES.Item("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5 - vANUALES.Item("58B").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 66 is computed only when concept 56 is nonzero, so 56 must be set before this runs;
    ''' otherwise it is zeroed. Captured input is the first nonzero of Cap1 to Cap3, zero when none.
    ''' Uncaptured, it tops the bimonthly accumulated amount up to gPARAMS02.PolizaSeguroInfonavit:
    ''' with 15 due and 10 already deducted the Total is 5, and nothing once the bimester is
    ''' covered.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                Dim vANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        If vANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - vANUALES.Item("66").AcumuladoBimestral
                        Else
                            .Item("66").Total = 0
                        End If
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 99 is set from Cap1 only when captured; otherwise its Total is left as is.
    ''' </summary>
    Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim vPERIODO As CLS_PERIODO = mPERIODO
                If .Item("99").Capturado Then .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DINCAP from Cap1 when captured, else counts absences of type I. The window is the
    ''' period's cut-off dates when gPARAMS02.TipoCorteIncapacidades is A, else the period's own
    ''' dates; each matching absence row counts as one day, and no absence table gives zero.
    ''' </summary>
    Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim vPERIODO As CLS_PERIODO = mPERIODO
                Dim _FECHAINI_ As Date, _FECHAFIN_ As Date
                Dim II1 As Integer = 0
                Dim IncapASEG As Integer = 0
                Dim DII As Integer = 0
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        _FECHAINI_ = vPERIODO.FechaCorteInicial
                        _FECHAFIN_ = vPERIODO.FechaCorteFinal
                    Else
                        _FECHAINI_ = vPERIODO.FechaInicial
                        _FECHAFIN_ = vPERIODO.FechaFinal
                    End If
                    ' A last movement inside the window moves its start: for a window of the 1st
                    ' to the 15th and a movement on the 10th, only rows from the 10th to the 15th
                    ' count.
                    If vTRABAJADOR.FechaUltimoMov >= _FECHAINI_ And vTRABAJADOR.FechaUltimoMov <= _FECHAFIN_ Then _FECHAINI_ = vTRABAJADOR.FechaUltimoMov

                    Dim dtAusentismos As DataTable = vTRABAJADOR.GetAusentismos
                    If dtAusentismos IsNot Nothing Then
                        Dim sWhere As String = "(fecha_ausentismo>=#" & Format(_FECHAINI_, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(_FECHAFIN_, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                        Dim Rows() As DataRow = dtAusentismos.Select(sWhere)
                        DII = Rows.Length
                    End If
                    .Item("DINCAP").Total = DII
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts DIASF unless captured, and only when gPARAMS02.PagoVigencia is NO; with any other
    ''' value DIASF keeps its entry value. The count is the number of gdtFALTAS rows whose cve146
    ''' equals the trimmed worker key, with no date condition in the filter, and payroll type 1 caps
    ''' it at 6.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim vPERIODO As CLS_PERIODO = mPERIODO
                Dim _FECHAINI_ As Date, _FECHAFIN_ As Date
                Dim DF As Integer = 0
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            _FECHAINI_ = vPERIODO.FechaCorteInicial
                            _FECHAFIN_ = vPERIODO.FechaCorteFinal
                        Else
                            _FECHAINI_ = vPERIODO.FechaInicial
                            _FECHAFIN_ = vPERIODO.FechaFinal
                        End If
                        If vTRABAJADOR.FechaUltimoMov >= _FECHAINI_ And vTRABAJADOR.FechaUltimoMov <= _FECHAFIN_ Then _FECHAINI_ = vTRABAJADOR.FechaUltimoMov
                        Dim WHERE As String = "(cve146='" & vTRABAJADOR.Clave.Trim & "')"
                        Dim ROWS() As DataRow = gdtFALTAS.Select(WHERE)
                        DF = ROWS.Length
                        ' Example: 8 matching rows on payroll type 1 give 6; on any other type
                        ' they stay 8. Cap1 and Total both receive the count.
                        If vTRABAJADOR.ClaveTipoNomina.Trim = "1" And DF > 6 Then DF = 6
                        .Item("DIASF").Cap1 = DF
                        .Item("DIASF").Total = DF
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets DVIG from Cap1 when captured or when Cap1 is nonzero; otherwise from the worker's
    ''' DiasTrabajados less DVAC. Under gPARAMS02.PagoConfianza, workers of any type other than SA
    ''' in a month-end period of at least 15 days are held to 15 days before DVAC is removed. The
    ''' result never goes below zero.
    ''' </summary>
    Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim vTRABAJADOR As CLS_TRABAJADORc = Nothing
        Dim Prty As Integer = 0
        Try
            vTRABAJADOR = mTRABAJADOR
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    If gPARAMS02.PagoConfianza Then
                        'Si el periodo es por quincena y es tipo de trabajador por confianza se limitan los dias trabajados a 15
                        If vTRABAJADOR.TipoTrabajador.Trim <> "SA" And vPERIODO.IsMesFin Then
                            ' Example: 16 days worked, 3 vacation days and a 15-day period: the
                            ' cap applies and DVIG is 12; with 14 days worked it would be 11.
                            If vPERIODO.Dias >= 15 And vTRABAJADOR.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = vTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = vTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = vTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                    End If
                End If
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & vTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE inside the period's cut-off dates into DAUS
    ''' and subtracts them from DVIG, floored at zero. DVIG must already hold its value, and a
    ''' second call in the same run would subtract the absences again.
    ''' </summary>
    Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                Dim dtAusentismos As DataTable
                Dim Ausentismos1 As Integer
                Dim Mes44 As Integer
                Dim Ano1 As Integer
                Dim FechaBuscar As Date, FechaBuscar1 As Date
                Mes44 = CInt(vPERIODO.FechaCorteFinal.Month.ToString) - 1
                Ano1 = vPERIODO.FechaCorteFinal.Year.ToString
                If Mes44 <= 0 Then
                    Mes44 = 12
                    Ano1 -= 1
                End If
                FechaBuscar = New Date(Ano1, Mes44, 23)
                FechaBuscar1 = New Date(vPERIODO.FechaCorteFinal.Year, vPERIODO.FechaCorteFinal.Month, 22)
                dtAusentismos = vTRABAJADOR.GetAusentismos
                Dim sWhere As String
                Dim Rows() As DataRow
                If dtAusentismos IsNot Nothing Then
                    ' Each matching row counts as one day; with no absence table the count stays
                    ' zero and DVIG is unchanged.
                    sWhere = "(fecha_ausentismo>=#" & Format(vPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(vPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    Rows = dtAusentismos.Select(sWhere)
                    Ausentismos1 = Rows.Length
                End If
                .Item("DAUS").Total = 0
                .Item("DAUS").Total = Ausentismos1
                .Item("DVIG").Total -= .Item("DAUS").Total

                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rounds the net pay TOTA, PERC less DEDU, to whole units and books the difference in REDO,
    ''' which is added to DEDU so that PERC less DEDU still equals the rounded TOTA. With a net of
    ''' 10,234.60 TOTA becomes 10,235, REDO -0.40 and DEDU drops by 0.40; with 10,234.40 REDO is
    ''' 0.40. Math.Round rounds halves to even, so 10,234.50 becomes 10,234.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Dim TotalInteros As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim TOTA_REDO As Double = .Item("TOTA").Total - TotalInteros
                TOTA_REDO = Math.Round(TOTA_REDO, 2)
                .Item("REDO").Total = TOTA_REDO
                .Item("TOTA").Total = TotalInteros
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits one shared exemption across concepts 32, 32A and 33, consumed in that order, and
    ''' writes the results to EX32, EX32A and EX33 and to each concept's Exento and Gravado. It must
    ''' run after all three are priced, which the driver does.
    ''' </summary>
    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TotalIndemnizacion As Double
            Dim Indemnizacion As Double, Indemnizacion1 As Double, Indemnizacion2 As Double
            Dim Exento As Double, Exento1 As Double, Exento2 As Double, Exento3 As Double, Antiguedad As Integer, VecesMinimoPagoIMSS As Double
            ' Math.Round rounds halves to even before the Integer assignment, so 4.5 years give 4
            ' and 5.5 give 6.
            Antiguedad = Math.Round(mTRABAJADOR.Antiguedad, 0)
            VecesMinimoPagoIMSS = gPARAMS02.SalarioMinimoDf
            ' The cap is 90 times gPARAMS02.SalarioMinimoDf per year of service: 200 and 5 years
            ' give 90,000.
            Exento = VecesMinimoPagoIMSS * 90 * Antiguedad

            TotalIndemnizacion = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total
            Indemnizacion = mCONCEPTOS.Item("32").Total
            Indemnizacion1 = mCONCEPTOS.Item("32A").Total
            Indemnizacion2 = mCONCEPTOS.Item("33").Total

            Exento1 = 0
            Exento2 = 0
            Exento3 = 0
            If TotalIndemnizacion > 0 Then
                ' Example with a cap of 90,000: 32 of 60,000, 32A of 20,000 and 33 of 30,000 total
                ' 110,000; 32 and 32A are fully exempt, 33 gets the 10,000 left, and its Gravado
                ' is 20,000.
                If TotalIndemnizacion <= Exento Then
                    Exento1 = Indemnizacion
                    Exento2 = Indemnizacion1
                    Exento3 = Indemnizacion2
                Else
                    ' When 32 alone reaches the cap it takes it all, and 32A and 33 stay fully
                    ' taxable.
                    If Indemnizacion >= Exento Then
                        Exento1 = Exento
                    Else
                        Exento1 = Indemnizacion
                        If Indemnizacion1 >= Exento - Exento1 Then
                            Exento2 = Exento - Exento1
                        Else
                            Exento2 = Indemnizacion1
                            If Indemnizacion2 >= Exento - Exento1 - Exento2 Then
                                Exento3 = Exento - Exento1 - Exento2
                            Else
                                Exento3 = Indemnizacion2
                            End If
                        End If
                    End If
                End If
            Else
                ' A zero or negative total leaves all three exempt amounts at zero, so each
                ' Gravado equals its Total.
                Exento1 = 0
                Exento2 = 0
                Exento3 = 0
            End If
            mCONCEPTOS.Item("EX32").Total = Exento1
            mCONCEPTOS.Item("EX32A").Total = Exento2
            mCONCEPTOS.Item("EX33").Total = Exento3

            mCONCEPTOS.Item("32").Exento = Exento1
            mCONCEPTOS.Item("32A").Exento = Exento2
            mCONCEPTOS.Item("33").Exento = Exento3

            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Runs one settlement calculation step by step on the shared collections. LiqPrestamos is
    ''' passed only to fnAplicaSaldoSyDeducciones, and several shared steps receive the literal "F".
    ''' Any exception that escapes a step stops the remaining steps and is shown once.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mFINIQUITO As CLS_FINIQUITO, _
                     ByVal LiqPrestamos As Boolean)

        'LiqPrestamos = para liquidar prestamos
        Try
            With Me

                ' Day counts come first because the earnings and deductions below read them.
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
                ' The seventh-day count runs only for SEMANAL periods whose payroll type is not 6.
                If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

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

                ' p_10_HORAS_EXTRAS_FIN adds to PGR1 and EXEN, which keep growing through the
                ' earnings steps that follow.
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
                ' Vacation days run before concept 21 so that p_21_PRIMA_VACACIONAL_FIN_ sees the
                ' days p_20A_VacacionesProporcion seeds into it.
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
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ' The indemnity exemption runs after concepts 32, 32A and 33 are priced, since it
                ' reads their Totals.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' 41C runs after 40B, so a 40B value copied from 41C is not added to PGR1 by the
                ' 40B step.
                .p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Concept 45 is computed here so that d_53_VALES_DESPENSA_FIN, later among the
                ' deductions, can mirror it.
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Percepciones de Provisiones - Agregar nuevas percepciones antes de estas 
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Earning totals are taken before the tax step below reads PGR1.
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
                ' ISPTProyectaPeriodo 1 and 3 both use this class's monthly method and 2 the
                ' inherited projection; any other value computes no tax in this run.
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case 1
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2
                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Facilidades Administrativas 
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' d_56_CreditoInfonavit and d_66_SEGURO_VIVIENDA_FIN_ run only when DVIG is
                ' positive; the latter also needs concept 56 nonzero.
                If mCONCEPTOS.Item("DVIG").Total > 0 Then .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                If mCONCEPTOS.Item("DVIG").Total > 0 Then .d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Provisions run after the deductions and before the final totals.
                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Earnings are totaled a second time after the deductions and provisions, followed
                ' by deductions and the closing totals.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            End With
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub
End Class
