' Computes one worker's settlement by reading and writing concept entries in shared collections,
' under string keys such as "10", "EX10", "PGR1" or "DVIG". ProcesarCalculoFiniquito fixes the
' order of the steps. Day counts come first, then the income formulas, then the totals and the
' exempt and taxable summaries, then tax and deductions, and last the provisions and final totals.
' Later formulas read what earlier ones wrote: DVIG and related day counts feed the voucher
' formulas, EX10 and EX17 limit the later overtime exemptions, 20A seeds 21, and 42 feeds the
' savings-fund settlements. Most income formulas split Total into Exento and Gravado, with the
' exempt part bounded by a daily reference from gPARAMS02 times a number of days. A settlement key
' of "F09" switches vacations and the year-end bonus to day counts looked up in a table.
Imports LORVAVEX.ESPIRIT.CALCULO.ANUALIZADO
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
''' <summary>
''' Settlement formulas layered on CLS_RENVOTIX. Every routine reads and writes concepts by
''' key in the shared collections. Cap1, Cap2 and Cap3 hold entered values, Capturado marks a manual
''' entry, and Total, Exento and Gravado hold the result. Keys starting with EX keep exempt parts,
''' and PGR1 accumulates taxable parts. The Functions return no value and show errors in a message
''' box instead of raising them.
''' </summary>
Public Class CLS_RENVOTIX_fin
    Inherits CLS_RENVOTIX


    Dim OPERACION As String

#Region "Formulas de Finiquito Y Liquidacion (X)"

    ''' <summary>
    ''' Works through concepts 10, 11, 17 and 18 in that order, because 17 and 18 share one
    ''' exemption cap with 10. The exempt amount already given to EX10 (and then EX17) reduces the
    ''' room left for the next concept. Exempt parts go to the EX keys, and the taxable parts are
    ''' added to PGR1. mCONCEPTOSHrs is not read here.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mT As CLS_TRABAJADOR = mTRABAJADOR
                Dim mP As CLS_PERIODO = mPERIODO
                Dim UMA_Dia As Double
                Dim SMG_Dia As Double
                Dim Exento As Double
                Dim Tope As Double
                Dim Factor As Integer

                ' Clears the totals this routine owns, so a repeated call starts from zero. If
                ' neither input branch for 10 applies below, its Total stays 0.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' Factor is taken from concept 10's Cap1 only and is then reused for 17 and 18.
                ' For example, Cap1 = 6 gives Factor 1, so the cap is 5 reference days, and Cap1 =
                ' 12 gives Factor 2, so the cap is 10 reference days.
                Factor = IIf(.Item("10").Cap1 < 9, 1, 2)

                'pago regular (dobles)
                If .Item("10").Capturado Then
                    ' Cap1 holds hours and Cap2 must be zero. The hourly rate is the daily wage
                    ' divided by 8, paid at double rate. For example, a wage of 400 and 6 hours
                    ' gives 400 / 8 * 2 * 6 = 600. If Cap1 and Cap2 are both set, or both zero,
                    ' Total keeps the 0 set above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        'Calculo automatico
                        .Item("10").Total = mT.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If
                    ' Cap2 is used when no hours are given: it is the amount to pay, taken as
                    ' entered.
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        'Calculo automatico
                        .Item("10").Total = .Item("10").Cap2
                    End If


                    ' The Exento_UMA flag on each concept chooses between the UMA daily value and
                    ' the minimum-wage daily value as the reference amount.
                    UMA_Dia = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Cap for the exempt part. For example, a reference of 100 with Factor 1 gives
                    ' 100 * 5 * 1 = 500.
                    Exento = UMA_Dia * 5 * Factor

                    ' Workers paid at or below the minimum daily wage get the whole amount as
                    ' exempt. Nothing is added to PGR1 in this case, and Gravado comes out as 0.
                    If mT.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        'Todas las horas seran exentas
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Half of the payment is exempt when that half fits under the cap. For
                        ' example, a Total of 600 gives a half of 300, which is under 500, so EX10
                        ' = 300 and PGR1 grows by 300.
                        If (.Item("10").Total / 2) <= Exento Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' Otherwise the exempt part stops at the cap. For example, a Total of
                            ' 1200 has a half of 600, which is over 500, so EX10 = 500 and the
                            ' other 700 is taxable.
                            .Item("EX10").Total = Exento
                            .Item("PGR1").Total += .Item("10").Total - Exento
                            .Item("10").Exento = Exento
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                'pago triples
                If .Item("11").Capturado Then
                    'Calculo automatico
                    .Item("11").Total = mT.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    ' Triple-rate hours get no exemption: the whole amount goes to PGR1, and
                    ' Exento is set to 0 below.
                    .Item("PGR1").Total += .Item("11").Total

                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                'Pago Dobles Festivos sindical CAP1 = # DE HORAS
                If .Item("17").Capturado Then
                    ' For concept 17, Cap1 is multiplied by the full daily wage at double rate,
                    ' with no division by 8 as in concept 10. For example, a wage of 400 and Cap1
                    ' = 2 gives 1600.
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        'Calculo automatico
                        .Item("17").Total = mT.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        'Calculo automatico
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    ' The cap is rebuilt from 17's own Exento_UMA flag, but Factor still comes
                    ' from concept 10's Cap1.
                    UMA_Dia = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Exento = UMA_Dia * 5 * Factor

                    If mT.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        'Todas las horas seran exentas
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else

                        ' The exempt part that concept 10 has already used counts against the same
                        ' cap. For example, with a cap of 500, EX10 = 300 and a Total for 17 of
                        ' 300, the half is 150, and 150 + 300 = 450 fits, so 150 is exempt.
                        If ((.Item("17").Total / 2) + .Item("EX10").Total) <= Exento Then
                            'Existen exentos y gravados
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' When the half does not fit, 17 gets only the room the cap has left.
                            ' For example, 500 - 300 = 200 is exempt, and the rest of 17's Total
                            ' goes to PGR1.
                            .Item("EX17").Total = Exento - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = Exento - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If

                End If

                'Pago Dobles Festivos sindical CAP1 = # DE HORAS
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        'Calculo automatico
                        .Item("18").Total = mT.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        'Calculo automatico
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    UMA_Dia = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Exento = UMA_Dia * 5 * Factor

                    If mT.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        'Todas las horas seran exentas
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Concept 18 checks the shared cap after both EX10 and EX17 have been
                        ' taken out, so it must be computed after 17.
                        If ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= Exento Then
                            'Existen exentos y gravados
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' The room left for 18 is the cap minus EX10 minus EX17. For example,
                            ' 500 - 300 - 150 = 50 is exempt, and the remainder of 18's Total is
                            ' taxable.
                            .Item("EX18").Total = Exento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = Exento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If

                End If

            End With
        Catch ex As Exception
            ' The error is shown and not raised again, so any writes made before the failure stay
            ' in the collection.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sunday premium. When Cap2 is set, it is used as the number of Sundays and the exclusion
    ''' checks are skipped. When only Cap1 is set, the worker type, department, job and rest-day
    ''' exclusions run first. The routine does nothing unless Cap1, Cap2 or Capturado is set.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                    ' Cap2 takes priority over Cap1. The amount is Sundays * daily wage * the
                    ' PrimaDominical rate. The exempt part is limited to one reference day per
                    ' Sunday. For example, with 2 Sundays, a wage of 400, a rate of 0.25 and a
                    ' reference of 100, the Total is 200 and the cap is 200, so all of it is
                    ' exempt.
                    If .Item("19").Cap2 <> 0 Then
                        'Calculo automatico
                        .Item("19").Total = .Item("19").Cap2 * mT.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim TOPE As Double
                        TOPE = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Only the part above the per-Sunday cap is taxable and added to PGR1. For
                        ' example, a Total of 300 against a cap of 200 gives 100 taxable.
                        If .Item("19").Total > (TOPE * .Item("19").Cap2) Then
                            .Item("EX19").Total = TOPE * .Item("19").Cap2
                            .Item("PGR1").Total += .Item("19").Total - (TOPE * .Item("19").Cap2)
                            .Item("19").Exento = TOPE * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ' The Cap1 path applies the exclusion lists before paying anything.
                    ElseIf .Item("19").Cap1 <> 0 Then
                        'No pagar prima dominical a los trabajadores 
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mT.TipoTrabajador.Trim) <> 0 Then
                            ' InStr looks for the trimmed worker type anywhere inside the
                            ' parameter string, so a match clears Capturado and leaves the routine
                            ' with Total unchanged. The department and job checks below work the
                            ' same way.
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mT.ClaveDepartamento.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mT.ClavePuesto.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        'VALIDO DE UNA MANERA FORZADA PARA QUE SOLO ENTRE UNA VEZ SI EL TRABAJADOR TIENE DESCANSO EL DOMINGO
                        If mT.Descanso1.Trim = "DOMINGO" Or mT.Descanso2.Trim = "DOMINGO" Then
                            ' A worker whose rest day, first or second, is Sunday gets no premium
                            ' through this path. Capturado is cleared so the concept is not
                            ' treated as entered.
                            .Item("19").Capturado = False
                            Exit Function
                        End If


                        'Calculo automatico
                        .Item("19").Total = .Item("19").Cap1 * mT.SueldoDiario * gPARAMS02.PrimaDominical
                        ' Same formula and cap as the Cap2 path, using Cap1 as the number of
                        ' Sundays.
                        Dim TOPE As Double
                        TOPE = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > (TOPE * .Item("19").Cap1) Then
                            .Item("EX19").Total = TOPE * .Item("19").Cap1
                            .Item("PGR1").Total += .Item("19").Total - (TOPE * .Item("19").Cap1)
                            .Item("19").Exento = TOPE * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            ' Reports errors without raising them, as every routine here does.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Proportional vacation pay. An entered value is used as days or as an amount. Otherwise the
    ''' days are computed, either in proportion to the time since the last anniversary or, for
    ''' settlement key F09, from the factor table. In every case 20A's Cap1 ends up in DVACF and can
    ''' seed concept 21.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            'Mejoras 2011, Entre otras, Vacaciones proporcionales por cada trabajador de  forma automatica y puedan ser reemplazados por incapacidad y faltas del trabajador.
            With mCONCEPTOS
                If .Item("20A").Capturado Then
                    ' Cap1 is read as days at the daily wage and Cap2 as a ready amount. Either
                    ' way the whole amount is taxable, and this branch does not add it to PGR1.
                    If .Item("20A").Cap1 <> 0 Then
                        'Calculo automatico
                        .Item("20A").Total = .Item("20A").Cap1 * mT.SueldoDiario
                    Else
                        'Se captura el monto a pagar
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else
                    ' Settlement keys are compared after Trim, so padding on ClaveFiniquito does
                    ' not change which branch runs.
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                        ' Clears 21's entry so that the seeding step at the end of this routine
                        ' fills it again from the days computed here.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                        Dim DiasProfesional As Double = 0

                        ' The anniversary is taken from the hire date. If it falls after the
                        ' termination date, it is moved back one year below, so the count always
                        ' starts on or before termination.
                        Dim FechaAniversario As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                        If mFINIQUITO.FechaBaja < FechaAniversario Then
                            FechaAniversario = DateAdd(DateInterval.Year, -1, FechaAniversario)
                        End If

                        ' Days are counted inclusively. For example, an anniversary on the 1st and
                        ' a termination on the 10th of the same month gives 10 days.
                        Dim DiasTrabajados As Integer = DateDiff(DateInterval.Day, FechaAniversario, mFINIQUITO.FechaBaja) + 1

                        ' Vacation days earned per calendar day, from the worker's yearly
                        ' entitlement. For example, 12 days a year over 73 days worked gives 12 /
                        ' 365 * 73 = 2.4 days, which is 960 at a wage of 400.
                        Dim VacacionesDiario As Double = mT.PrestacionVacaciones / 365
                        Dim VacacionesTrab As Double = DiasProfesional

                        VacacionesTrab += VacacionesDiario * DiasTrabajados

                        Dim MontoVacaciones As Double = VacacionesTrab * mT.SueldoDiario
                        Dim MontoPrima As Double = (MontoVacaciones + .Item("20A").Total) * (mT.PrestacionPrimaVacacional / 100)

                        ' Cap1 keeps the fractional day count. DVACF and the prima-vacacional
                        ' seeding read this value.
                        .Item("20A").Cap1 = VacacionesTrab
                        .Item("20A").Total = MontoVacaciones
                        .Item("PGR1").Total += MontoVacaciones
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                        Dim AniosAntig As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' Integer division drops the fraction, so 547 and 548 inclusive days both
                        ' give 1 year. The Truncate below already sees a whole number.
                        AniosAntig = AniosAntig \ 365
                        AniosAntig = CInt(Decimal.Truncate(AniosAntig))
                        ' Forces at least one year, so a very short service still looks up the
                        ' first row of the factor table.
                        AniosAntig = IIf(AniosAntig <= 0, 1, AniosAntig)

                        Dim DiasTrabajados As Double = 0
                        ' Only the first returned row is read, and a null VACACIONES_DIF counts as
                        ' 0 days. A returned table with no rows makes Rows(0) throw, and the catch
                        ' below shows the error.
                        Dim FACTORES As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", AniosAntig)
                        If Not FACTORES Is Nothing Then
                            With FACTORES.Rows(0)
                                DiasTrabajados = IIf(Not IsDBNull(.Item("VACACIONES_DIF")), .Item("VACACIONES_DIF"), 0)
                            End With
                        End If
                        ' In the F09 path the table value is used directly as days at the daily
                        ' wage, with no proration and no PGR1 update.
                        .Item("20A").Cap1 = DiasTrabajados
                        .Item("20A").Total = DiasTrabajados * mT.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If

                End If

                ' DVACF copies 20A's Cap1 in every branch, including entered values.
                mCONCEPTOS.Item("DVACF").Total = .Item("20A").Cap1

                'Metemos las vacacion proporcional al dia 21 de prima vacacional para que se proporcione
                If (mCONCEPTOS.Item("21").Cap3 = 0 And Not mCONCEPTOS.Item("21").Capturado) Then
                    ' Seeds 21 only when 21 has no Cap3 and is not already entered. The two
                    ' calculated branches above cleared 21 first, so they always seed it. An
                    ' entered 20A leaves any user entry on 21 alone.
                    If (mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado) Then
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
    ''' Pays the stored vacation balance at the daily wage. An entered Cap1 is used as the balance.
    ''' Otherwise, when the settlement's PagaVac is "SI", the balance, entitlement and duration come
    ''' from gdtVACACIONESSALDOS.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim mT As CLS_TRABAJADORc = mTRABAJADOR
                Dim mP As CLS_PERIODO = mPERIODO
                Dim mF As CLS_FINIQUITO = mFINIQUITO
                Dim drVACACIONES() As DataRow

                Dim dSALDO As Integer = 0
                Dim dPRESTACION As Integer = 0
                Dim dDURACION As Integer = 0

                If .Item("20B").Capturado Then
                    ' Only Cap1 is taken from an entered concept. Cap2 and Cap3 are overwritten
                    ' with 0 further down.
                    dSALDO = .Item("20B").Cap1
                Else
                    If mF.PagaVac = "SI" Then
                        ' Single quotes in the worker key are doubled so the key stays one literal
                        ' inside the DataTable filter. Only the first matching row is used.
                        drVACACIONES = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mF.ClaveTrabajador, "'", "''") & "'")
                        If drVACACIONES.Length > 0 Then
                            dSALDO = drVACACIONES(0).Item("SALDO")
                            dPRESTACION = drVACACIONES(0).Item("PRESTACION")
                            dDURACION = drVACACIONES(0).Item("DURACION")
                            .Item("20B").Cap1 = dSALDO
                            .Item("20B").Cap2 = dPRESTACION
                            .Item("20B").Cap3 = dDURACION
                        End If
                    End If
                End If

                ' These three assignments always run, so the concept ends up with the local
                ' values. Because the locals are Integer, a fractional balance is rounded to the
                ' nearest whole day, with ties going to the even number.
                .Item("20B").Cap1 = dSALDO
                .Item("20B").Cap2 = dPRESTACION
                .Item("20B").Cap3 = dDURACION
                ' The balance is paid fully taxable. This routine does not add it to PGR1.
                .Item("20B").Total = dSALDO * mT.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Chooses the prima vacacional variant. An entered 21, or one with a Cap3, goes to the
    ''' captured formula, and anything else goes to the proportional one. p_20A normally marks 21 as
    ''' entered with its day count, so 20A must run before this routine.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mT As CLS_TRABAJADORc = mTRABAJADOR
                Dim mP As CLS_PERIODO = mPERIODO
                Dim mCA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mT, mP, mCONCEPTOS, mCA)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mT, mP, mCONCEPTOS, mCA)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Year-end bonus. An entered value is used as an amount. Otherwise it is prorated from January
    ''' 1 (or the hire date) to the termination date, less absences, or, for F09, taken from the
    ''' factor table. The exempt part is then limited by a 30-day cap minus the exemption already
    ''' used this year.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim mT As CLS_TRABAJADOR = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mF As CLS_FINIQUITO = mFINIQUITO
            With mCONCEPTOS
                If .Item("30").Capturado Then
                    ' Unlike most concepts here, Cap1 is treated as a ready amount, not as days.
                    ' Cap2 is used only when Cap1 is 0.
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    Dim FechaInicial As Date

                    ' "01/01/" reads the same in day-first and month-first cultures, so the CDate
                    ' conversion that follows gives January 1 either way.
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                        ' January 1 of the termination year, moved to the hire
                        ' date for workers hired later.
                        FechaInicial = CDate("01/01/" & mF.FechaBaja.Year.ToString)

                        If mF.FechaIngreso >= FechaInicial Then
                            FechaInicial = mF.FechaIngreso
                        End If

                        'DIAS TRABAJADOS
                        Dim drTRABAJADOS() As DataRow
                        ' Absences of types F, P, X and S inside the window reduce the days that
                        ' count toward the bonus. If no absence table is returned, the reduction
                        ' stays 0.
                        Dim dtTRABAJADOS As DataTable = mT.GetAusentismos()
                        Dim Criterio As String
                        Dim iDiasTrabajador As Integer
                        If Not dtTRABAJADOS Is Nothing Then
                            ' DataTable.Select date literals between # signs are read as
                            ' month/day/year, which is why the dates are formatted MM/dd/yyyy.
                            Criterio = "(fecha_ausentismo>=#" & Format(FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & _
                                    Format(mF.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            drTRABAJADOS = dtTRABAJADOS.Select(Criterio)
                            iDiasTrabajador = drTRABAJADOS.Length
                        End If

                        ' Inclusive days from the start date to termination, minus the absences
                        ' counted above. For example, Jan 1 to Mar 14 is 73 days, and 3 absences
                        ' leave 70.
                        Dim dias As Integer = DateDiff(DateInterval.Day, FechaInicial, mF.FechaBaja) + 1
                        dias -= iDiasTrabajador

                        ' Bonus days earned per calendar day. For example, 15 days a year over 73
                        ' days gives 3 days, so Cap1 = 3 and the Total is 1200 at a wage of 400.
                        Dim AguinaldoDiario As Double = mT.PrestacionAguinaldo / 365
                        Dim AguinaldoTrab As Integer = dias
                        Dim MontoAguinaldo As Double = AguinaldoDiario * AguinaldoTrab * mT.SueldoDiario

                        .Item("30").Cap1 = AguinaldoDiario * AguinaldoTrab
                        .Item("30").Total = MontoAguinaldo
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        ' Same years-of-service rule as for vacations: inclusive days / 365,
                        ' truncated to whole years, minimum 1.
                        Dim AniosAntig As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        AniosAntig = AniosAntig \ 365
                        AniosAntig = CInt(Decimal.Truncate(AniosAntig))
                        AniosAntig = IIf(AniosAntig <= 0, 1, AniosAntig)

                        Dim DiasAgui As Integer = 0
                        ' Same lookup as for vacations, reading AGUINALDO_DIF from the first row.
                        ' A null value counts as 0 days.
                        Dim FACTORES As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", AniosAntig)
                        If Not FACTORES Is Nothing Then
                            With FACTORES.Rows(0)
                                DiasAgui = IIf(Not IsDBNull(.Item("AGUINALDO_DIF")), .Item("AGUINALDO_DIF"), 0)
                            End With
                        End If

                        .Item("30").Cap1 = DiasAgui
                        .Item("30").Total = DiasAgui * mT.SueldoDiario

                    End If

                End If


                ' The yearly exempt allowance is 30 days of the chosen reference, reduced on the
                ' next line by the EX30 already accumulated this year.
                Dim Tope As Double = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                'Tope restante del año
                Tope -= mANUALES.Item("EX30").AcumuladoAnual

                ' A negative remainder is clamped to 0, which selects the fully taxable branch
                ' below.
                Tope = IIf(Tope < 0, 0, Tope)

                ' For example, a reference of 100 gives a cap of 3000. With 1000 already used,
                ' 2000 is left, so a Total of 2500 gives 2000 exempt and 500 taxable. This routine
                ' does not add the taxable part to PGR1.
                If .Item("30").Total > Tope And Tope > 0 Then
                    .Item("EX30").Total = Tope
                    .Item("30").Exento = Tope
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= Tope And Tope > 0 Then
                    'Todo el Total del conceptos es exento
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf Tope = 0 Then
                    ' With no allowance left, the whole bonus is taxable.
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Severance amount for concept 32. For settlement key F05, the daily rate is 32's own Cap3
    ''' instead of the worker's wage, and that key ignores Capturado. The computed sources are tried
    ''' in order: AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias, then AntiguedadDias, and
    ''' the first nonzero one wins. Only Cap1 and Total are set here; Exento and Gravado are not
    ''' touched.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim mF As CLS_FINIQUITO = mFINIQUITO
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS.Item("32")
                ' Entered values are used as days (Cap1) or as amounts (Cap2, then Cap3). This
                ' branch applies only when the key is not F05.
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mT.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        If mF.AntiguedadMonto <> 0 Then
                            ' A fixed amount is turned back into days for display. For example,
                            ' 12000 at a wage of 400 gives Cap1 = 30.
                            .Cap1 = mF.AntiguedadMonto / mT.SueldoDiario
                            .Total = mF.AntiguedadMonto
                        ElseIf mF.IndemnizacionMeses <> 0 Then
                            ' Months count as 30 days each: IndemnizacionMeses 3 gives 90 days.
                            .Cap1 = mF.IndemnizacionMeses * 30
                            .Total = mF.IndemnizacionMeses * 30 * mT.SueldoDiario
                        ElseIf mF.IndeminizacionDias <> 0 Then
                            .Cap1 = mF.IndeminizacionDias
                            .Total = mF.IndeminizacionDias * mT.SueldoDiario
                        ElseIf mF.AntiguedadDias <> 0 Then
                            .Cap1 = mF.AntiguedadDias
                            .Total = mF.AntiguedadDias * mT.SueldoDiario
                        End If
                    Else
                        ' For F05, Cap3 on concept 32 is the daily rate. For example, Cap3 = 500
                        ' and 90 days gives 45000. If none of the four sources is nonzero, Total
                        ' keeps its earlier value.
                        If mF.AntiguedadMonto <> 0 Then
                            .Cap1 = mF.AntiguedadMonto / .Cap3
                            .Total = mF.AntiguedadMonto
                        ElseIf mF.IndemnizacionMeses <> 0 Then
                            .Cap1 = mF.IndemnizacionMeses * 30
                            .Total = mF.IndemnizacionMeses * 30 * .Cap3
                        ElseIf mF.IndeminizacionDias <> 0 Then
                            .Cap1 = mF.IndeminizacionDias
                            .Total = mF.IndeminizacionDias * .Cap3
                        ElseIf mF.AntiguedadDias <> 0 Then
                            .Cap1 = mF.AntiguedadDias
                            .Total = mF.AntiguedadDias * .Cap3
                        End If
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Twenty-days-per-year severance. First it works out a year count: the entered Cap1, or
    ''' service days / 365 rounded up when the fraction is at least 0.49. It then rebuilds Cap1 and
    ''' Total for key F03 or for workers whose Antiguedad is 15 or more. The result is fully
    ''' taxable.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            With mCONCEPTOS
                Dim mT As CLS_TRABAJADORc = mTRABAJADOR
                Dim mP As CLS_PERIODO = mPERIODO
                Dim mF As CLS_FINIQUITO = mFINIQUITO

                Dim TOPE As Double = IIf(.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim Dias As Double
                ' Entered values give the year count (Cap1) and a provisional Total (Cap2). The
                ' Total is replaced below when the F03 or Antiguedad rule applies.
                If .Item("32A").Capturado Then

                    Dias = .Item("32A").Cap1
                    .Item("32A").Total = .Item("32A").Cap2
                Else
                    'Calculo automatico
                    Dias = mF.AntiguedadDias
                    ' Service days become years. For example, 3850 days gives 10.55, which rounds
                    ' up to 11. 800 days gives 2.19, which is kept as a fraction, since the Else
                    ' branch recomputes the same quotient.
                    Dias = Dias / 365
                    'Si la fraccion de año es mayor o igual a medio año, se toma en cuenta el año completo.
                    If ((Dias - Decimal.Truncate(Dias)) >= 0.49) Then
                        Dias = Decimal.Truncate(Dias) + 1
                    Else
                        Dias = mF.AntiguedadDias / 365
                    End If

                End If

                ' Nothing is recalculated for zero or negative years, but Exento and Gravado are
                ' still set after the If.
                If Dias > 0 Then

                    ' The F03 block and the Antiguedad block below use the same formula. When both
                    ' apply, the second write gives the same values.
                    If mF.ClaveFiniquito = "F03" Then
                        .Item("32A").Cap1 = Dias * (mT.Antiguedad * 365)
                        .Item("32A").Total = mT.SueldoDiario * .Item("32A").Cap1
                    End If

                    If mT.Antiguedad >= 15 Then
                        .Item("32A").Cap1 = Dias * (mT.Antiguedad * 365)
                        .Item("32A").Total = mT.SueldoDiario * .Item("32A").Cap1
                    End If

                End If
                ' No exemption is applied here, and the amount is not added to PGR1 in this
                ' routine.
                .Item("32A").Exento = 0
                .Item("32A").Gravado = .Item("32A").Total - .Item("32A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies an entered Cap1 as the amount. When the concept is not entered, Total is left as it
    ''' was and no exempt or taxable split is made.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("32B").Capturado Then .Item("32B").Total = .Item("32B").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Seniority premium. The daily base is the worker's wage, capped at twice the reference (UMA
    ''' or minimum wage, chosen by AplicaUma). Entered days or amounts are used as they are.
    ''' Otherwise the days per year from PrimaAntiguedad are multiplied by the rounded years of
    ''' service, for key F03 or when the worker's Antiguedad is at least 15.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim TOPE As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim Years As Double
            With mCONCEPTOS

                If .Item("33").Capturado Then
                    If .Item("33").Cap1 <> 0 Then
                        ' Daily base cap. For example, with a reference of 100, a wage of 250 is
                        ' over 200, so the base is 200 and Cap1 = 12 gives a Total of 2400.
                        If mTRABAJADOR.SueldoDiario > (TOPE * 2) Then
                            .Item("33").Total = .Item("33").Cap1 * (TOPE * 2)
                        Else
                            .Item("33").Total = .Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Item("33").Cap2 <> 0 Then
                        .Item("33").Total = .Item("33").Cap2
                    Else
                        .Item("33").Total = 0
                    End If
                Else
                    'Calculo automatico para liquidacion
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        ' Years come from the settlement's Antiguedad and round up when the
                        ' fraction is at least 0.49. For example, 5.6 becomes 6 and 5.3 becomes 5.
                        Years = mFINIQUITO.Antiguedad
                        'Si la fraccion de año es mayor o igual a medio año, se toma en cuenta el año completo.
                        If ((Years - Decimal.Truncate(Years)) >= 0.49) Then
                            Years = Decimal.Truncate(Years) + 1
                        Else
                            Years = Decimal.Truncate(Years)
                        End If
                        If mTRABAJADOR.SueldoDiario > (TOPE * 2) Then
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            ' Cap1 records the days-per-year factor, not the total days. For
                            ' example, a factor of 12, a base of 150 and 6 years gives 150 * 12 *
                            ' 6 = 10800.
                            .Item("33").Total = (TOPE * 2) * mFINIQUITO.PrimaAntiguedad * Years
                        Else
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Years
                        End If
                    End If

                    ' The condition reads the worker's Antiguedad, while the years below come from
                    ' the settlement's Antiguedad. This block runs whatever the settlement key is,
                    ' and when F03 has already applied it writes the same values again.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        Years = mFINIQUITO.Antiguedad
                        'Si la fraccion de año es mayor o igual a medio año, se toma en cuenta el año completo.
                        If ((Years - Decimal.Truncate(Years)) >= 0.49) Then
                            Years = Decimal.Truncate(Years) + 1
                        Else
                            Years = Decimal.Truncate(Years)
                        End If
                        If mTRABAJADOR.SueldoDiario > (TOPE * 2) Then
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = (TOPE * 2) * mFINIQUITO.PrimaAntiguedad * Years
                        Else
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Years
                        End If
                    End If
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function



    ''' <summary>
    ''' Punctuality bonus. An entered Cap1 becomes the Total. Whatever Total then holds, entered or
    ''' not, is added to PGR1 and marked fully taxable. Calling it again therefore adds to PGR1
    ''' again.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim mT As CLS_TRABAJADORc = mTRABAJADOR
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
    End Function

    ''' <summary>
    ''' Attendance bonus. Cap2, when nonzero, is preferred over Cap1 as the amount, and the amount
    ''' is also copied to 53E. As in p_40B, the current Total is always added to PGR1 as taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim mT As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41A").Capturado = True Then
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
    ''' Cap1 is days at the daily wage. The result is also written over concept 40B's Total, Exento
    ''' and Gravado. ProcesarCalculoFiniquito calls this after p_40B, so 40B's earlier addition to
    ''' PGR1 is not changed by that copy.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim mT As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mT.SueldoDiario
                    'Hace lo mismo que el concepto 41A, no se porque este concepto se usa en otro contrato.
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
    ''' Settles the worker's savings fund as fully exempt. An entered value takes the first nonzero
    ''' of Cap1, Cap2 and Cap3. Otherwise it takes saldo 54 plus the current contribution in concept
    ''' 42. EX44 is set with =, and p_44A then adds to it, so this routine must run first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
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

                    ' [ Suma la aportacion extraordinaria y el complemento que se da al final ]
                    If mSALDOS.Item("54") IsNot Nothing Then
                        ' Total and Exento start from the stored balance. If no balance 54 exists,
                        ' they keep whatever they held before and 42 is added on top.
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    .Total = .Total + mCONCEPTOS.Item("42").Total
                    .Exento = .Exento + mCONCEPTOS.Item("42").Total

                    mCONCEPTOS.Item("EX44").Total = .Exento

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Company side of the savings fund. Same rules as p_44 but with saldo 54A. It adds to EX44, so
    ''' it must run after p_44, which resets EX44.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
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

                    mCONCEPTOS.Item("EX44").Total += .Exento

                Else

                    ' [ Suma la aportacion extraordinaria y el complemento que se da al final ]
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    .Total = .Total + mCONCEPTOS.Item("42").Total
                    .Exento = .Exento + mCONCEPTOS.Item("42").Total

                    mCONCEPTOS.Item("EX44").Total += .Exento

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Grocery vouchers. The result is written into concepts 45 and 49 as well as EX49 and PSGR.
    ''' Days eligible are DVIG + SEPD + DPEND, so those day counts must be computed earlier. The
    ''' exempt cap is 30 reference days, chosen by 45's Exento_UMA flag.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mA As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mP As CLS_PERIODO = mPERIODO
            Dim TOPE As Double
            Dim DiasVigencia As Integer
            Dim Porcentaje As Double
            Dim DiasMes As Integer
            Dim VALOR As Double
            Dim DiasVigenciaAjuste As Integer
            Dim ValorAjuste As Double
            Dim ValorFinal As Double

            Dim ValeAutoriz As Double = 0

            Dim TrabajadorVigenteMesAnterior As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mT.Clave.Trim, mP.Ejercicio, mP.MesAcumula)
            Dim TrabajadorVigenteMesActual As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mT.Clave.Trim, mP.Ejercicio, mP.MesAcumula)

            'Calculamos los dias del mes.
            Dim dMesesDias As Integer = DateTime.DaysInMonth(Year(mP.FechaInicial), Month(mP.FechaInicial))
            ' Days eligible in this period. For example, 13 days in force plus 2 seventh days
            ' gives 15.
            DiasVigencia = mC.Item("DVIG").Total
            DiasVigencia = DiasVigencia + mC.Item("SEPD").Total + mC.Item("DPEND").Total


            TOPE = IIf(mC.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            TOPE = TOPE * 30
            VALOR = 0
            With mC
                .Item("45").Total = VALOR

                ' An entered Cap1 is paid as it is and treated as fully exempt in 49, with no cap
                ' and no PSGR update.
                If .Item("45").Capturado Then
                    VALOR = .Item("45").Cap1
                    .Item("45").Total = VALOR

                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = VALOR
                    .Item("49").Exento = VALOR
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                Else
                    'Se calcula
                    If Mid(mT.TipoTrabajador.Trim, 1, 1) = "S" Then
                        ' Si es de base
                        Porcentaje = gPARAMS02.ValesDespensaSp
                        ' Worker types whose first letter is S get the fixed monthly amount
                        ' ValesDespensaSc, prorated by the days in the month of the period start.
                        ' For example, 1500 / 30 * 15 = 750.
                        VALOR = (gPARAMS02.ValesDespensaSc / dMesesDias) * DiasVigencia
                    Else
                        'Si es de confianza o alta gerencia
                        Porcentaje = gPARAMS02.ValesDespensaCp
                        ' Other workers get wage * days * percentage. For example, 400 * 15 * 0.10
                        ' = 600.
                        VALOR = mT.SueldoDiario * DiasVigencia * Porcentaje
                    End If

                    .Item("45").Total = VALOR

                    ' The exempt part is the smaller of the amount and the 30-day cap. For
                    ' example, with a cap of 3000, an amount of 750 is fully exempt.
                    TOPE = IIf(.Item("45").Total <= TOPE, .Item("45").Total, TOPE)

                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = TOPE
                    .Item("49").Exento = TOPE
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                    ' The excess over the cap goes to PSGR, not to PGR1.
                    .Item("PSGR").Total += .Item("49").Total - .Item("49").Exento

                End If
            End With
        Catch ex As Exception

            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Voucher complement. It pays only when entered: Cap2 as an amount, or Cap1 as a monthly
    ''' amount prorated over 30 days and capped at 30 reference days. The result is fully taxable
    ''' and added to PGR1. When the concept is not entered, the Total stays 0.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mT As CLS_TRABAJADORc = mTRABAJADOR
                Dim mA As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mP As CLS_PERIODO = mPERIODO

                ' Starts from 0, so an unentered concept adds nothing to PGR1 below.
                .Item("45A").Total = 0


                mT.LoadKardexBasico()

                Dim UMA As Double
                Dim DIAS As Double
                Dim TOPE As Double
                Dim DiasMes As Double
                DiasMes = DateTime.DaysInMonth(Year(mP.FechaInicial), Month(mP.FechaInicial))
                ' Period days for proration: days in force + vacation + seventh day + pending
                ' days, minus absences, plus DIASO days. For example, 13 + 0 + 2 + 0 - 1 + 1 = 15.
                DIAS = mC.Item("DVIG").Total + mC.Item("DVAC").Total + mC.Item("SEPD").Total + mC.Item("DPEND").Total
                DIAS = DIAS - mC.Item("DAUS").Total
                DIAS = DIAS + mC.Item("DIASO").Total

                Dim DIAS_ACUM As Double
                DIAS_ACUM = mA.Item("DVIG").AcumuladoMensual + mA.Item("DVAC").AcumuladoMensual + mA.Item("SEPD").AcumuladoMensual + mA.Item("DPEND").AcumuladoMensual
                DIAS_ACUM = DIAS_ACUM - mA.Item("DAUS").AcumuladoMensual
                DIAS_ACUM = DIAS_ACUM + mA.Item("DIASO").AcumuladoMensual

                Dim DIAS_MES As Double = DIAS + DIAS_ACUM
                UMA = IIf(mC.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                TOPE = UMA * 30
                ' Math.Round with MidpointRounding.ToEven rounds the cap to a whole number, with
                ' halves going to the even number. For example, 3000.5 becomes 3000.
                TOPE = Math.Round(TOPE, MidpointRounding.ToEven)

                'Hay diferentes bases de calculo de Vales de despensa (Recibo, 30 dias, dias del mes), las colocamos todas con estos nombres
                'para validar si existe se utiliza. Cuando vaya a ser reglamento 86, no la utilzo porque ya tiene todas agrupadas en su formula

                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' For example, Cap1 = 900 and DIAS = 15 gives 900 / 30 * 15 = 450, which
                        ' stays under the cap.
                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * DIAS
                        If .Item("45A").Total > TOPE Then
                            .Item("45A").Total = TOPE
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
    End Function



    ''' <summary>
    ''' Savings-box settlement. An entered value takes the first nonzero of Cap1, Cap2 and Cap3.
    ''' Otherwise it takes the stored balance 64, and with no such balance the Total is left as it
    ''' was. No exempt or taxable split is made here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS.Item("49Y")
                Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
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
                    'Caducidad del saldo es dic2010
                    If Not mSALDOS.Item("64") Is Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Savings-box interest. It is set only from entered values; an unentered concept keeps its
    ''' existing Total.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS.Item("49Z")
                Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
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

#End Region


#Region "Inciso C. Calculo de ISPT (X)"

    ''' <summary>
    ''' Overridable, so a derived class can replace the whole tax step. This version passes
    ''' everything, including the settlement's AplicaPagoSubs flag, to
    ''' MOD_FUNCIONES.CalculaISRFiniquitoIncisoC.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                           ByVal mPERIODO As CLS_PERIODO, _
                                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                           ByVal AplicaPagoSubs As Boolean)
        ''Para empresas fuera de decreto
        ''Proyecta SUBS Ajustado

        Try
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

#End Region


#Region "FinalizarNOMINA"


    ''' <summary>
    ''' Grocery voucher deduction. It is the entered Cap1, or otherwise concept 45's Total with
    ''' negative values replaced by 0. It therefore has to run after p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    'Exentos los vales de despensa, @2013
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
    ''' Refund of the savings fund. It adds balances 54 and 54A (with 54A as 0 when missing), plus
    ''' twice the current 42 contribution, and subtracts the amount already accumulated this year
    ''' under 54B. For example, 5000 + 5000 + 2 * 300 - 0 = 10600. It is computed only when balance
    ''' 54 exists; otherwise an unentered Total is left unchanged.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim c_42 As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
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
                    'Caducidad del saldo es dic2010
                    ' [ Suma la aportacion extraordinaria y el complemento que se da al final ]
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0, mSALDOS.Item("54A").Saldo) + (mC.Item("42").Total * 2) - c_42
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mP As CLS_PERIODO = mPERIODO
                Dim mT As CLS_TRABAJADORc = mTRABAJADOR
                Dim mA As CLS_COLLECTION_CONCEPTOS = mANUALES
                ' TOPE is not used later in this routine. The Total is reset to 0 on the next
                ' line, so a worker matching no rule pays nothing.
                Dim TOPE As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("58").Total = 0

                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else

                    ' The dues apply only when the worker has days in force in this period.
                    If (.Item("DVIG").Total <> 0) Then

                        ' The first group needs category S, a nonzero CuotaSindicalMonto and a
                        ' company outside the listed keys. The group after Or stands on its own:
                        ' company 005 with a branch other than 005 pays the fixed amount whatever
                        ' its category.
                        If (mT.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mT.ClaveCompania.Trim <> "001" And mT.ClaveCompania.Trim <> "002" And mT.ClaveCompania.Trim <> "003" And mT.ClaveCompania.Trim <> "004" And mT.ClaveCompania.Trim <> "006" And mT.ClaveCompania.Trim <> "012" And mT.ClaveCompania.Trim <> "009")) Or (mT.ClaveCompania.Trim = "005" And mT.ClaveSucursal.Trim <> "005") Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                        Else

                            If mT.CategoriaFactor.Trim = "S" Then

                                If mT.ClaveCompania.Trim = "003" Then
                                    ' Company 003 pays 3% of the daily wage per payroll day. For
                                    ' example, 400 * 0.03 * 15 = 180.
                                    .Item("58").Total = (mT.SueldoDiario * 0.03) * .Item("DNOM").Total
                                End If

                                If mT.ClaveCompania.Trim = "009" And .Item("DNOM").Total > 0 Then
                                    ' Company 009 pays twice the fixed amount less what concept
                                    ' 58A has already accumulated this month in the annual
                                    ' collection. For example, 2 * 50 - 30 = 70.
                                    .Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mA.Item("58A").AcumuladoMensual
                                End If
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
    ''' For companies 009 and 012, category S and at least one payroll day, this tops the month's
    ''' 58A up to 69. For example, 40 already taken gives 29. At 69 or more the Total is not
    ''' assigned and keeps its previous value.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mA As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mP As CLS_PERIODO = mPERIODO
                Dim mT As CLS_TRABAJADORc = mTRABAJADOR
                If (mT.ClaveCompania.Trim = "009" Or mT.ClaveCompania.Trim = "012") Then
                    If mT.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1

                        Else
                            'calculo de seguro de vida
                            If mA.Item("58A").AcumuladoMensual < 69 Then

                                .Item("58A").Total = (69 - mA.Item("58A").AcumuladoMensual)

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
    ''' Same top-up rule as 58A, applied to 58B with a monthly ceiling of 5. For example, 2 already
    ''' taken gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mA As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mP As CLS_PERIODO = mPERIODO
                Dim mT As CLS_TRABAJADORc = mTRABAJADOR
                If (mT.ClaveCompania.Trim = "009" Or mT.ClaveCompania.Trim = "012") Then
                    If mT.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1

                        Else
                            'Descuento de Otros
                            If mA.Item("58B").AcumuladoMensual < 5 Then

                                .Item("58B").Total = (5 - mA.Item("58B").AcumuladoMensual)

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
    ''' Applies only when deduction 56 is nonzero, so it must follow d_56. ProcesarCalculoFiniquito
    ''' also calls it only when DVIG is positive. The unentered amount tops the bimonthly
    ''' accumulation up to PolizaSeguroInfonavit. For example, a policy of 300 with 100 already
    ''' taken gives 200, and at or above the policy the Total is 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mA As CLS_COLLECTION_CONCEPTOS = mANUALES

            If mC.Item("56").Total <> 0 Then
                If mC.Item("66").Capturado Then
                    If mC.Item("66").Cap1 <> 0 Then
                        mC.Item("66").Total = mC.Item("66").Cap1
                    ElseIf mC.Item("66").Cap2 <> 0 Then
                        mC.Item("66").Total = mC.Item("66").Cap2
                    ElseIf mC.Item("66").Cap3 <> 0 Then
                        mC.Item("66").Total = mC.Item("66").Cap3
                    Else
                        ' All three inputs are zero here, so this sets the Total to 0.
                        mC.Item("66").Total = mC.Item("66").Cap1
                    End If
                Else
                    If mA.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        mC.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mA.Item("66").AcumuladoBimestral
                    Else
                        mC.Item("66").Total = 0
                    End If
                End If
            Else
                mC.Item("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Overdraft deduction. It is set only from an entered Cap1; otherwise the existing Total
    ''' stays.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim mT As CLS_TRABAJADORc = mTRABAJADOR
                Dim mP As CLS_PERIODO = mPERIODO
                Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim SbGirProy As Double

                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function


#End Region

#Region "Explicados"

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            Dim Dias As Integer = 0
            Dim DiasSueldo As Integer = 0


            If mC.Item("DINCAP").Capturado Then
                mC.Item("DINCAP").Total = mC.Item("DINCAP").Cap1
            Else
                Dim FechaInicial As Date
                Dim FechaFinal As Date

                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    'Se toma el corte de ausentismos
                    FechaInicial = mP.FechaCorteInicial
                    FechaFinal = mP.FechaCorteFinal
                Else
                    FechaInicial = mP.FechaInicial
                    FechaFinal = mP.FechaFinal
                End If


                'Se verifica si es alta en el periodo.
                If mT.FechaUltimoMov >= FechaInicial And mT.FechaUltimoMov <= FechaFinal Then
                    ' A worker hired or re-hired inside the window is counted only from that date
                    ' on.
                    FechaInicial = mT.FechaUltimoMov
                End If

                'Cargamos los ausentsimos dentro de las fechas del inicio y fin de semana.
                Dim drTRABAJADOR() As DataRow
                Dim dtTRABAJADOR As DataTable = mT.GetAusentismos()
                Dim Criterio As String
                If Not dtTRABAJADOR Is Nothing Then
                    ' Month/day/year formatting matches how DataTable.Select reads # date
                    ' literals. Each matching row counts as one day.
                    Criterio = "(fecha_ausentismo>=#" & Format(FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                    drTRABAJADOR = dtTRABAJADOR.Select(Criterio)
                    Dias = drTRABAJADOR.Length
                End If

                mC.Item("DINCAP").Total = Dias

            End If


        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unjustified absences. This is the entered Cap1, or, only when PagoVigencia is "NO", the
    ''' number of gdtFALTAS rows for the worker's key. For payroll type "1" the count is limited to
    ''' 6. Otherwise DIASF is left untouched.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Dias de faltas injustificadas
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO

            Dim Dias As Integer = 0
            If mC.Item("DIASF").Capturado Then
                mC.Item("DIASF").Total = mC.Item("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Criterio As String
                    Dim drTRABAJADOR() As DataRow
                    Dim FechaInicial As Date
                    Dim FechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        'Se toma el corte de ausentismos
                        FechaInicial = mP.FechaCorteInicial
                        FechaFinal = mP.FechaCorteFinal
                    Else
                        FechaInicial = mP.FechaInicial
                        FechaFinal = mP.FechaFinal
                    End If

                    'Se verifica si es alta en el periodo.
                    If mT.FechaUltimoMov >= FechaInicial And mT.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = mT.FechaUltimoMov
                    End If

                    ' Single quotes in the key are doubled so the filter expression stays valid.
                    ' The filter matches on the worker key alone.
                    Criterio = "(cve146='" & Replace(mT.Clave.Trim, "'", "''") & "')"
                    drTRABAJADOR = gdtFALTAS.Select(Criterio)
                    Dias = drTRABAJADOR.Length
                    'Reglamento 86
                    If mT.ClaveTipoNomina.Trim = "1" And Dias > 6 Then
                        ' For example, 8 recorded absences become 6 for payroll type "1".
                        Dias = 6
                    End If
                    mC.Item("DIASF").Cap1 = Dias
                    mC.Item("DIASF").Total = Dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Days in force. This is the entered Cap1, or otherwise the worker's DiasTrabajados minus
    ''' vacation days. Under PagoConfianza, in a month-end period, a worker whose type is not "SA"
    ''' gets at most 15 days when the period has 15 or more days and DiasTrabajados is over 15.
    ''' Negative results become 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mT As CLS_TRABAJADORc
        Dim mP As CLS_PERIODO
        Dim mC As CLS_COLLECTION_CONCEPTOS
        Dim Dias As Integer = 0

        Try
            mT = mTRABAJADOR
            mP = mPERIODO
            mC = mCONCEPTOS

            If mC.Item("DVIG").Cap1 <> 0 Or mC.Item("DVIG").Capturado Then
                mC.Item("DVIG").Total = mC.Item("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then
                    If mT.TipoTrabajador.Trim <> "SA" And mP.IsMesFin Then
                        ' For example, 16 days worked with DVAC = 3 gives 15 - 3 = 12, not 13.
                        If mP.Dias >= 15 And mT.DiasTrabajados > 15 Then
                            'Se paga de base, los que estaban por confianza y cambiaron al principio del mes
                            mC.Item("DVIG").Total = 15 - mC.Item("DVAC").Total
                        Else
                            mC.Item("DVIG").Total = mT.DiasTrabajados - mC.Item("DVAC").Total
                        End If

                    Else
                        mC.Item("DVIG").Total = mT.DiasTrabajados - mC.Item("DVAC").Total
                    End If
                Else
                    mC.Item("DVIG").Total = mT.DiasTrabajados - mC.Item("DVAC").Total
                End If
            End If
            ' Vacation days larger than the days worked would give a negative count, which is
            ' raised to 0.
            If mC.Item("DVIG").Total < 0 Then
                mC.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mT.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE between the period's cut-off dates. It
    ''' stores the count in DAUS and subtracts it from DVIG, so DVIG must already be set when this
    ''' runs. The result is raised to 0 if it goes negative.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Dias As Integer
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            Dim dtTRABAJADOR As DataTable
            Dim drTRABAJADOR() As DataRow
            Dim Criterio As String

            'Determino las fechas que debo considerar para el corte de mes de ausentismo
            Dim FechaInicial As Date
            Dim FechaFinal As Date
            Dim Mes As Integer = CInt(mP.FechaCorteFinal.Month.ToString) - 1
            Dim Año As Integer = mP.FechaCorteFinal.Year.ToString
            If Mes > 0 Then
            Else
                Mes = 12
                Año = Año - 1
            End If

            FechaInicial = "23" & "/" & Mes & "/" & Año
            FechaFinal = "22" & "/" & mP.FechaCorteFinal.Month.ToString & "/" & mP.FechaCorteFinal.Year.ToString

            'Cargamos los ausentsimos dentro de las fechas del inicio y fin de semana.
            dtTRABAJADOR = mT.GetAusentismos()
            If Not dtTRABAJADOR Is Nothing Then
                ' The filter uses FechaCorteInicial and FechaCorteFinal from the period. If no
                ' absence table is returned, Dias keeps its default of 0.
                Criterio = "(fecha_ausentismo>=#" & Format(mP.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & _
                        Format(mP.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                drTRABAJADOR = dtTRABAJADOR.Select(Criterio)
                Dias = drTRABAJADOR.Length
            End If

            mC.Item("DAUS").Total = 0
            mC.Item("DAUS").Total = Dias
            ' For example, DVIG 15 and 2 absences leave 13.
            mC.Item("DVIG").Total -= mC.Item("DAUS").Total

            If mC.Item("DVIG").Total < 0 Then
                mC.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Net pay rounded to whole units. The cents removed go to REDO and are added to DEDU, so PERC
    ''' - DEDU still equals the rounded TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Aplicamos redondeo @2013
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                ' Math.Round with no mode rounds halves to the even number, so 1234.5 becomes
                ' 1234.
                Dim EntTotal As Double = CDbl(Math.Round(.Item("TOTA").Total, 0))
                Dim Redondeo As Double = .Item("TOTA").Total - EntTotal
                Redondeo = CDbl(Math.Round(Redondeo, 2))
                .Item("REDO").Total = Redondeo
                .Item("TOTA").Total = EntTotal

                ' For example, a net of 1234.56 rounds to 1235 and REDO is -0.44. DEDU then falls
                ' by 0.44, so PERC - DEDU gives 1235.
                .Item("DEDU").Total += .Item("REDO").Total

            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function


    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Exempt parts for severance are worked out by MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_.
        ' ProcesarCalculoFiniquito calls this after concepts 32, 32A, 32B and 33 have their
        ' totals.
        Try
            'DEFINICION MONTO POR DESPIDO
            ''Por examinacion de algebra de un ajuste de Art 75 para inciso v) invertir tasa para EX71
            ''ART 50 es lo mismo que 161

            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

#End Region


#Region "PROCESO DE CALCULO DE FINIQUITO"

    ''' <summary>
    ''' Runs one full settlement. First come day counts, then incomes, then adjustments and the
    ''' income, exempt and taxable summaries, then tax, then deductions, then provisions and final
    ''' totals. Each step reads values left by earlier ones, so moving a call can change results.
    ''' LiqPrestamos goes only to fnAplicaSaldoSyDeducciones, and mFINIQUITO supplies the settlement
    ''' dates and keys to the vacation, bonus, severance and seniority formulas.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mFINIQUITO As CLS_FINIQUITO, _
                            ByVal LiqPrestamos As Boolean)

        Try
            'Inicio del Algoritmo (Pasos)

            'Obteniendo Faltas, Incapacidaces, Permisos y Vacaciones


            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Absence and leave day counts come first. The income formulas and voucher prorations
            ' later read DIASF, DINCAP, DAUS, DIASO and the related counts.
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'ItemPERCEPCIONES-2012
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'CALCULAMOS LOS DIAS DE AUSENTISMOS (XX)
            'PERIODO DE CORTE DIFERNTE AL PERIODO NOMINAL
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Rest, vacation and days-in-force counts follow the absence counts, and payroll days
            ' (DNOM) come after days in force.
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The seventh-day count is added only for weekly periods whose TipoNomina is not "6".
            ' The voucher formulas add SEPD to their day counts.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'PERIODO NOMINAL
            End If

            'Inician los conceptos de finiquito

            'Sueldo
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            'ok, Liquidaacion
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'Faltas injustificadas, se agrupan como ausentismo a excepcion de que sea99 (1018)
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'Incapacidad por enfermedad 
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'Incapacidad maternidad
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'Incapacidad trabajo
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'ItemPERCEPCIONES-2012
            'Permiso Solidario
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'ok
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'ok
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'ok
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'ok
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'ok, Liquidaacion
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'ok, Liquidaacion
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'ok, Liquidaacion
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            'OK LIQ
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'OK LIq
            'ITEM14 A LA 2013
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'ITEM14 A LA 2013
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' The overtime formula follows the compensation concepts. It needs no earlier overtime
            ' totals, since it clears 10, 11 and EX10 itself.
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'OK para LIQ
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            '2014 ok para LIQ
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            '2014
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '
            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Further down, p_20A must come before p_21_PRIMA_VACACIONAL_FIN_, because 20A seeds
            ' concept 21's days and marks it as entered.
            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'ok, 2014
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'ok, 2014
            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '2014 
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '2014 
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'ok, Liquidacgion
            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'ok, Liquidaacion
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'ok, Liquidaacion
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'ok, Liquidacegcion
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            'Se verifica si el trabajador cobra vacaciones
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            'Primas de vacaciones
            'ok, Liquidacion
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            'ok para LIQ
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'ok 2014
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'OK 2014
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'ok 2014
            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'OK, 2014
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'ok, 2014
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'ok, 2014
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'ok, 2014
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'ok, 2014
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'OK, 2014
            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'ok, 2014
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'ok, 2014
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'ok, 2014
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'ok, Liquidacion
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            'ok, 2014
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'ok, 2014
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            'ok, Liquidacion
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            'ok, Liquidacion
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'ok, Liquidacion
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            'ok, Liquidacion
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'ok, 2014
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'ok, Liquidacion
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'ok, 2014
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'ok, Liquidacion
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'ok 2014
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'ok, Liquidacion
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'ok 2014
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            'ok 2014
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'OK PARA LIq
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            'ok, 2014
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'ok, Loiquiidacion
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' p_42_FondoAhorro runs before both fund settlements, which add concept 42's Total.
            ' The worker settlement runs before this one, because it resets EX44 before this call
            ' adds to it.
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            'OK PARA LIQ
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'Ok, Liquidacion
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'ok, 2014
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'ok, Liquidacion
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            ' Savings-box interest and balance are settled after the voucher concepts. Neither
            ' reads values written by the other.
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            'Metodos de Ajuste**********************************************************************************************************************************************
            'ok, 2014
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'ok, Liquidacion
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'Metodos de Ajuste**********************************************************************************************************************************************
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F") 'mCONCEPTOS

            'ok, 2014
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'OK, 2014
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Aplicamos la formula correspondiente
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Aplicamos la formula correspondiente
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Metodos de Ajuste**********************************************************************************************************************************************
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F") 'mCONCEPTOS

            ' Tax is computed after PERC, EXEN and PGR1 have been summarized and saldos and
            ' deductions applied. The two rule steps that follow compare against this result.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            'Identificar el valor del ISPT2 vs. Calculo por Reglamento 86 para periodo menor de 30 dias
            'ok, Ultima prueba 2014
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Otro reglamento para relaizar calculo ISPT
            'ok, 2014
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' The d_52_Imss call and the voucher deduction d_53 follow the tax step. d_53 copies
            ' concept 45's Total, which p_45_ValesDespensa_FIN has already set.
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            ' Must stay after p_45_ValesDespensa_FIN, whose Total it copies.
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'inciso 53D
            d_53D_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'OK CUENTA CON MISMA FORMULATAN EN LIQ  ASI EN NOM
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            'ok, Para liquidacion
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Este concepto se pasa a d6 finiquitos y se maneja de forma exclusuiva en finiquitos
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                ' The credit deduction is taken only when the worker has days in force. d_66 below
                ' also depends on deduction 56 being nonzero.
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            'ok, Liquidacion
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The dues read the monthly 58A accumulation from mANUALES, not the current 58A.
            ' Running it before d_58A therefore does not use this period's life-insurance amount.
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            'ok, Liquidacion
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            'ok, Liquidacion
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'OK Para Liq, 2014
            'Nota en LIQ VERIFICAR SI AFECTA NETO EN LIQ
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Este concepto se pasa a d6 finiquitos y se maneja de forma exclusuiva en finiquitos
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                ' Like d_56, this deduction is taken only when the worker has days in force.
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If


            'Agregamos procedimiento para identificar si existen Sobregiros en la Bd, se agrega al final de las deducciones
            'ok, Liquidacion
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' The final adjustment runs after every deduction and before the provisions.
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Provisiones acumuladas
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Provisions for bonus, vacations, retirement savings and vacation premium are
            ' computed after all incomes and deductions are final.
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'ok, 2014
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'OK,2014
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'OK, 2014
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC and DEDU are summarized again just above, after the deductions and provisions,
            ' so these last steps see the final totals.
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' Formulas defined in this class catch their own errors and let the sequence continue.
            ' This handler catches whatever escapes a call, and the remaining steps are then
            ' skipped.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

#End Region


End Class
