' Works out the settlement amounts for each pay concept of a departing worker, on top of the base
' calculator it inherits. Every method reads and writes entries of one shared concept collection,
' keyed by code strings such as "10", "EX10" or "PGR1", setting Total, Exento and Gravado and
' often adding the taxed part to "PGR1". Exempt limits come from the UMA or the minimum wage in
' gPARAMS02, chosen per concept. ProcesarCalculoFiniquito fixes the order: day counters, then
' perceptions, then exempt, taxed and tax totals, then deductions, provisions and final totals.
' Later steps read Totals that earlier ones wrote, so the order matters. Each method here catches
' its own exceptions and shows them in a MessageBox, so a failure leaves that concept partly
' written while the sequence goes on.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.CALCULO.FALTAS

Public Class CLS_CRYSTAL_CIS_506_fin
    Inherits CLS_CRYSTAL_CIS_506

#Region "TIEMPO EXTRA"


    Private OPERACION As String

    ''' <summary>
    ''' Prices double overtime (concept 10), triple overtime (11) and concepts 17 and 18, and splits
    ''' each into exempt and taxed parts. Concepts 10, 17 and 18 share one exempt ceiling, so 17 is
    ''' measured against what 10 already used, and 18 against both. The exempt shares land in EX10,
    ''' EX17 and EX18. The taxed shares are added to PGR1, except for workers at or below the
    ''' minimum wage, whose whole amount stays exempt.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim miConceptos As CLS_COLLECTION_CONCEPTOS
            miConceptos = mCONCEPTOS
            Dim miTrabajador As CLS_TRABAJADOR
            Dim miPeriodo As CLS_PERIODO
            miTrabajador = mTRABAJADOR
            miPeriodo = mPERIODO

            ' Only these three Totals are zeroed on entry. Concepts 17 and 18 and EX17 keep their
            ' previous Total until a branch below writes them, and the test for concept 18 reads
            ' EX17.
            miConceptos.Item("10").Total = 0
            miConceptos.Item("11").Total = 0
            miConceptos.Item("EX10").Total = 0
            ' The factor comes from concept 10's Cap1 and also sizes the limits for 17 and 18.
            ' Cap1 of 8 gives 1; Cap1 of 10 gives 2, which doubles the exempt limit. It is
            ' computed before Capturado is checked, so an uncaptured concept 10 with Cap1 0 gives
            ' 1.
            Dim Factor1020 As Integer = IIf(miConceptos.Item("10").Cap1 < 9, 1, 2)
            If miConceptos.Item("10").Capturado Then
                ' Cap1 holds hours and Cap2 a fixed amount. Only one of them may be nonzero: if
                ' both are set or both are zero, Total stays at the 0 written above.
                If miConceptos.Item("10").Cap1 <> 0 And _
                    miConceptos.Item("10").Cap2 = 0 Then

                    ' Hourly rate is SueldoDiario / 8, paid at double. With SueldoDiario 400 and
                    ' Cap1 4 hours: 400 / 8 = 50, times 2 times 4 = 400.
                    miConceptos.Item("10").Total = miTrabajador.SueldoDiario / 8 * 2 * miConceptos.Item("10").Cap1
                End If
                If miConceptos.Item("10").Cap1 = 0 And _
                    miConceptos.Item("10").Cap2 <> 0 Then

                    miConceptos.Item("10").Total = miConceptos.Item("10").Cap2
                End If

                ' Exento_UMA selects whether the exempt base is the daily UMA or the minimum wage.
                ' With a base of 100 and a factor of 1, the ceiling is 500.
                Dim TASA_10_20 As Double = IIf(miConceptos.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The ceiling is five days of the chosen base, times the factor from concept 10's
                ' Cap1.
                Dim LIMITE_EX_10_20 As Double = TASA_10_20 * 5 * Factor1020
                ' This test always compares against SalarioMinimoDf, even when the limit above was
                ' built on the UMA. A worker at or below it gets the whole Total exempt, Gravado
                ' 0, and nothing added to PGR1.
                If miTrabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    miConceptos.Item("EX10").Total = miConceptos.Item("10").Total
                    miConceptos.Item("10").Exento = miConceptos.Item("10").Total
                    miConceptos.Item("10").Gravado = miConceptos.Item("10").Total - miConceptos.Item("10").Exento
                    'After application of the standard quantity, the exempted / taxed values to the 10th concept are established.
                Else
                    ' Half of the overtime is the exempt candidate, capped by the ceiling. With
                    ' Total 400, half is 200 and 200 ≤ 500, so EX10 = 200, PGR1 gains 200, Exento
                    ' 200 and Gravado 200. With Total 1200, half is 600 > 500, so the else branch
                    ' makes EX10 = 500, PGR1 gains 700 and Gravado is 700.
                    If miConceptos.Item("10").Total / 2 <= LIMITE_EX_10_20 Then
                        miConceptos.Item("EX10").Total = miConceptos.Item("10").Total / 2
                        ' PGR1 is only ever added to in this file, never zeroed, so its starting
                        ' value depends on whatever ran earlier in the sequence.
                        miConceptos.Item("PGR1").Total += miConceptos.Item("10").Total / 2
                        miConceptos.Item("10").Exento = miConceptos.Item("10").Total / 2
                        miConceptos.Item("10").Gravado = miConceptos.Item("10").Total - miConceptos.Item("10").Exento
                    Else
                        ' Over the ceiling, exactly the ceiling is exempt and everything above it,
                        ' not just the second half, becomes taxed.
                        miConceptos.Item("EX10").Total = LIMITE_EX_10_20
                        miConceptos.Item("PGR1").Total += miConceptos.Item("10").Total - LIMITE_EX_10_20
                        miConceptos.Item("10").Exento = LIMITE_EX_10_20
                        miConceptos.Item("10").Gravado = miConceptos.Item("10").Total - miConceptos.Item("10").Exento
                    End If
                    'After application of the exempt limit, the exempt and taxed values to the 10th concept are established.
                End If
                '--------------------------------------
                'end of section for concept 10------
                '--------------------------------------
            End If
            '****
            'Start of section for concept 11-------
            '****
            If miConceptos.Item("11").Capturado Then
                'Concept 11 is fully taxed.
                miConceptos.Item("11").Total = miTrabajador.SueldoDiario / 8 * 3 * miConceptos.Item("11").Cap1
                ' Concept 11 is hours at triple rate and uses Cap1 only. With SueldoDiario 400 and
                ' Cap1 2: 400 / 8 = 50, times 3 times 2 = 300, all of it added to PGR1.
                miConceptos.Item("PGR1").Total += miConceptos.Item("11").Total
                miConceptos.Item("11").Exento = 0
                miConceptos.Item("11").Gravado = miConceptos.Item("11").Total - miConceptos.Item("11").Exento
                '------------------------------------------
                'end of section for concept 11-------------
                '------------------------------------------
            End If
            ' Concept 17 follows the same capture rule as concept 10. Because its Total is not
            ' zeroed on entry, a capture with both caps set or both zero keeps its previous Total.
            If miConceptos.Item("17").Capturado Then
                If miConceptos.Item("17").Cap1 <> 0 And _
                    miConceptos.Item("17").Cap2 = 0 Then

                    ' Cap1 counts days paid at double the daily wage: 400 × 2 × 1 day = 800.
                    miConceptos.Item("17").Total = miTrabajador.SueldoDiario * 2 * miConceptos.Item("17").Cap1
                End If
                If miConceptos.Item("17").Cap1 = 0 And _
                    miConceptos.Item("17").Cap2 <> 0 Then

                    miConceptos.Item("17").Total = miConceptos.Item("17").Cap2
                End If

                Dim TASA_17_18 As Double = IIf(miConceptos.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Same five-day ceiling as concept 10, scaled by the Factor1020 taken from concept
                ' 10, but the base comes from concept 17's own Exento_UMA flag.
                Dim LIMITE_EX_17_18 As Double = TASA_17_18 * 5 * Factor1020
                If miTrabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    miConceptos.Item("EX17").Total = miConceptos.Item("17").Total
                    miConceptos.Item("17").Exento = miConceptos.Item("17").Total
                    miConceptos.Item("17").Gravado = miConceptos.Item("17").Total - miConceptos.Item("17").Exento
                Else
                    ' The exempt half of 17 must fit in the ceiling together with EX10. With a
                    ' ceiling of 500, EX10 of 200 and Total of 800: 400 + 200 = 600 > 500. The
                    ' else branch then gives EX17 = 300, PGR1 gains 500, and Gravado is 500.
                    If miConceptos.Item("17").Total / 2 + miConceptos.Item("EX10").Total <= LIMITE_EX_17_18 Then
                        miConceptos.Item("EX17").Total = miConceptos.Item("17").Total / 2
                        miConceptos.Item("PGR1").Total += miConceptos.Item("17").Total / 2
                        miConceptos.Item("17").Exento = miConceptos.Item("17").Total / 2
                        miConceptos.Item("17").Gravado = miConceptos.Item("17").Total - miConceptos.Item("17").Exento
                    Else
                        ' Only the room left after EX10 is exempt. When EX10 already fills the
                        ' ceiling, EX17 becomes 0 and the whole Total goes to PGR1.
                        miConceptos.Item("EX17").Total = LIMITE_EX_17_18 - miConceptos.Item("EX10").Total
                        miConceptos.Item("PGR1").Total += miConceptos.Item("17").Total - miConceptos.Item("EX17").Total
                        miConceptos.Item("17").Exento = LIMITE_EX_17_18 - miConceptos.Item("EX10").Total
                        miConceptos.Item("17").Gravado = miConceptos.Item("17").Total - miConceptos.Item("17").Exento
                    End If
                End If
            End If
            '******************
            '****
            If miConceptos.Item("18").Capturado Then
                ' Concept 18 repeats concept 17's capture rule: Cap1 days at double daily wage, or
                ' Cap2 as a fixed amount.
                If miConceptos.Item("18").Cap1 <> 0 And _
                    miConceptos.Item("18").Cap2 = 0 Then

                    miConceptos.Item("18").Total = miTrabajador.SueldoDiario * 2 * miConceptos.Item("18").Cap1
                End If
                If miConceptos.Item("18").Cap1 = 0 And _
                    miConceptos.Item("18").Cap2 <> 0 Then

                    miConceptos.Item("18").Total = miConceptos.Item("18").Cap2
                End If

                Dim TASA_17_18 As Double = IIf(miConceptos.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim LIMITE_EX_17_18 As Double = TASA_17_18 * 5 * Factor1020

                If miTrabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    miConceptos.Item("EX18").Total = miConceptos.Item("18").Total
                    miConceptos.Item("18").Exento = miConceptos.Item("18").Total
                    miConceptos.Item("18").Gravado = miConceptos.Item("18").Total - miConceptos.Item("18").Exento
                Else

                    ' The ceiling is now shared three ways. Half of 18 plus EX10 plus EX17 must
                    ' fit. With a ceiling of 500, EX10 200, EX17 300 and Total 400, the sum is
                    ' 700, so the else branch leaves 0 exempt and sends all 400 to PGR1.
                    If miConceptos.Item("18").Total / 2 + miConceptos.Item("EX10").Total + miConceptos.Item("EX17").Total <= LIMITE_EX_17_18 Then
                        miConceptos.Item("EX18").Total = miConceptos.Item("18").Total / 2
                        miConceptos.Item("PGR1").Total += miConceptos.Item("18").Total / 2
                        miConceptos.Item("18").Exento = miConceptos.Item("18").Total / 2
                        miConceptos.Item("18").Gravado = miConceptos.Item("18").Total - miConceptos.Item("18").Exento

                    Else
                        ' The remaining room after EX10 and EX17 is exempt. If those two already
                        ' exceed this concept's ceiling, which can happen when 18 uses a different
                        ' base flag, the result is negative.
                        miConceptos.Item("EX18").Total = LIMITE_EX_17_18 - miConceptos.Item("EX10").Total - miConceptos.Item("EX17").Total
                        miConceptos.Item("PGR1").Total += miConceptos.Item("18").Total - miConceptos.Item("EX18").Total
                        miConceptos.Item("18").Exento = LIMITE_EX_17_18 - miConceptos.Item("EX10").Total - miConceptos.Item("EX17").Total
                        miConceptos.Item("18").Gravado = miConceptos.Item("18").Total - miConceptos.Item("18").Exento
                    End If
                    'After application of the exempt limit, the exempt and taxed values to the 18th concept are established.
                End If
            End If
            '----------------------------------------
            'end of section for concepts 17 and 18------
            '----------------------------------------
        Catch ex As Exception
            ' One exception ends the whole method, so the concepts after the failing one are not
            ' computed in that run.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "VACACIONES"

    ''' <summary>
    ''' Computes the Sunday premium (concept 19) from a count of Sundays. Cap2 is used first and
    ''' bypasses all exclusions. Cap1 applies only after excluding listed worker types, departments,
    ''' positions and workers who rest on Sunday. The exempt amount is one UMA or minimum-wage day
    ''' per Sunday, and the excess goes to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miTrabajador As CLS_TRABAJADORc
            Dim miPeriodo As CLS_PERIODO
            Dim miConceptos As CLS_COLLECTION_CONCEPTOS
            miTrabajador = mTRABAJADOR
            miPeriodo = mPERIODO
            miConceptos = mCONCEPTOS

            ' The method acts when either cap is nonzero, even if Capturado is False, so a
            ' leftover Cap1 alone triggers it.
            If miConceptos.Item("19").Cap1 <> 0 Or _
                miConceptos.Item("19").Cap2 <> 0 Or _
                    miConceptos.Item("19").Capturado Then

                ' The Cap2 path skips the exclusion lists and the Sunday-rest check that the Cap1
                ' path applies.
                If miConceptos.Item("19").Cap2 <> 0 Then
                    miConceptos.Item("19").Total = miConceptos.Item("19").Cap2 * miTrabajador.SueldoDiario * gPARAMS02.PrimaDominical

                    ' The exempt limit is one day of the chosen base for each Sunday counted in
                    ' Cap2.
                    Dim LIMITEEXENTO19 As Double = IIf(miConceptos.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' With Cap2 2, SueldoDiario 600, PrimaDominical 0.25 and a base of 100: Total
                    ' is 300, the limit is 200, so EX19 is 200 and PGR1 gains 100. With
                    ' SueldoDiario 400, Total is 200, which is not above 200, so it is all exempt.
                    If miConceptos.Item("19").Total > LIMITEEXENTO19 * miConceptos.Item("19").Cap2 Then
                        miConceptos.Item("EX19").Total = LIMITEEXENTO19 * miConceptos.Item("19").Cap2
                        miConceptos.Item("PGR1").Total += miConceptos.Item("19").Total - LIMITEEXENTO19 * miConceptos.Item("19").Cap2
                        miConceptos.Item("19").Exento = LIMITEEXENTO19 * miConceptos.Item("19").Cap2
                        miConceptos.Item("19").Gravado = miConceptos.Item("19").Total - miConceptos.Item("19").Exento
                    Else
                        miConceptos.Item("EX19").Total = miConceptos.Item("19").Total
                        miConceptos.Item("19").Exento = miConceptos.Item("19").Total
                        miConceptos.Item("19").Gravado = miConceptos.Item("19").Total - miConceptos.Item("19").Exento
                    End If

                ElseIf miConceptos.Item("19").Cap1 <> 0 Then

                    'Si pertenece a la lista de trabajadores que NO deben pagar prima dominical, se anula el doble pago
                    'y se paga solamente lo que le corresponde como día normal trabajado.
                    If miTrabajador.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & miTrabajador.TipoTrabajador.Trim & ",") <> 0 Then
                        ' An excluded worker type leaves with Capturado cleared and Total
                        ' untouched, so this method writes no amount for concept 19.
                        miConceptos.Item("19").Capturado = False
                        Exit Function
                    End If

                    ' Each exclusion list has its spaces removed and is wrapped in commas, and the
                    ' key is searched as ",key,". This keeps partial codes from matching: a list
                    ' "A1, B2" becomes ",A1,B2,", and a key "A" is searched as ",A," and not
                    ' found. A blank key skips its check.
                    If miTrabajador.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & miTrabajador.ClaveDepartamento.Trim & ",") <> 0 Then
                        miConceptos.Item("19").Capturado = False
                        Exit Function
                    End If

                    If miTrabajador.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & miTrabajador.ClavePuesto.Trim & ",") <> 0 Then
                        miConceptos.Item("19").Capturado = False
                        Exit Function
                    End If

                    'Si el domingo es el descanso del trabajador, se anula la cantidad capturada y se regresa dicha cantidad 
                    'como días laborado en el concepto días vigentes. No se paga doble, solamente es el costo normal.
                    If miTrabajador.Descanso1.Trim = "DOMINGO" Or _
                        miTrabajador.Descanso2.Trim = "DOMINGO" Then
                        ' The match is exact and case-sensitive after trimming, so only the text
                        ' "DOMINGO" in either rest-day field triggers the exit.
                        miConceptos.Item("19").Capturado = False
                        Exit Function
                    End If

                    ' Same formula as the Cap2 path, now with Cap1 Sundays, reached only after
                    ' every exclusion passed.
                    miConceptos.Item("19").Total = miConceptos.Item("19").Cap1 * miTrabajador.SueldoDiario * gPARAMS02.PrimaDominical

                    Dim LIMITEEXENTO19 As Double = IIf(miConceptos.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' With Cap1 3, a base of 100 and Total 450, the limit is 300, so 300 is exempt
                    ' and 150 goes to PGR1.
                    If miConceptos.Item("19").Total > LIMITEEXENTO19 * miConceptos.Item("19").Cap1 Then
                        miConceptos.Item("EX19").Total = LIMITEEXENTO19 * miConceptos.Item("19").Cap1
                        miConceptos.Item("PGR1").Total += miConceptos.Item("19").Total - LIMITEEXENTO19 * miConceptos.Item("19").Cap1
                        miConceptos.Item("19").Exento = LIMITEEXENTO19 * miConceptos.Item("19").Cap1
                        miConceptos.Item("19").Gravado = miConceptos.Item("19").Total - miConceptos.Item("19").Exento
                    Else
                        miConceptos.Item("EX19").Total = miConceptos.Item("19").Total
                        miConceptos.Item("19").Exento = miConceptos.Item("19").Total
                        miConceptos.Item("19").Gravado = miConceptos.Item("19").Total - miConceptos.Item("19").Exento
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

#End Region

#Region "SECCION DE VACACIONES Y PRIMA VACACIONAL"
    ''' <summary>
    ''' Pays vacation days owed at termination (concept 20A) and publishes the day count in DVAC.
    ''' When concept 21 is neither captured nor has Cap3 set, the same count is copied into 21.Cap1
    ''' for the vacation premium. Three paths exist: a manual capture; a proportional accrual since
    ''' the last work anniversary for every settlement type except "F09"; and, for "F09", a day
    ''' count read from FactoresDiferentes by years of service.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim miTrabajador = mTRABAJADOR
            Dim miConceptos = mCONCEPTOS
            ' Captured: Cap1 is days at the daily wage, otherwise Cap2 is a fixed amount. The
            ' result is fully taxed and added to PGR1.
            If miConceptos.Item("20A").Capturado Then
                If miConceptos.Item("20A").Cap1 <> 0 Then
                    miConceptos.Item("20A").Total = miConceptos.Item("20A").Cap1 * miTrabajador.SueldoDiario
                Else
                    miConceptos.Item("20A").Total = miConceptos.Item("20A").Cap2
                End If
                miConceptos.Item("PGR1").Total += miConceptos.Item("20A").Total
                miConceptos.Item("20A").Exento = 0
                miConceptos.Item("20A").Gravado = miConceptos.Item("20A").Total - miConceptos.Item("20A").Exento
            Else
                ' The inner test below repeats this one's opposite, so the second branch is
                ' reached exactly when the key is "F09".
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' Clearing concept 21 here lets the block at the end copy the computed days
                    ' into it and mark it captured.
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False
                    Dim mFactorVacaciones As Double
                    Dim mDiasAniversario As Integer
                    Dim miVacVencidas As Double
                    Dim miVac As Double
                    Dim mPrimaVac As Double

                    mFactorVacaciones = 0

                    ' If the anniversary found falls after FechaBaja, the next step moves it back
                    ' a year, so counting always starts from the anniversary on or before the
                    ' termination date.
                    Dim mFechaUltimoAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                    If mFINIQUITO.FechaBaja < mFechaUltimoAniversario Then
                        mFechaUltimoAniversario = DateAdd(DateInterval.Year, -1, mFechaUltimoAniversario)
                    End If

                    ' The day count is inclusive, so both ends count. An anniversary on the 10th
                    ' of one month and a termination on the 9th of the next 30-day month give 29 +
                    ' 1 = 30 days.
                    mDiasAniversario = DateDiff(DateInterval.Day, mFechaUltimoAniversario, mFINIQUITO.FechaBaja) + 1
                    ' Daily accrual is the yearly entitlement divided by 365. With 12 days a year
                    ' and 30 days elapsed: 12 / 365 × 30 ≈ 0.986 days.
                    miVacVencidas = miTrabajador.PrestacionVacaciones / 365
                    miVac = mFactorVacaciones
                    miVac += miVacVencidas * mDiasAniversario
                    ' Despite its name, mPrimaVac holds the vacation pay itself: 0.986 days × 400
                    ' ≈ 394.52.
                    mPrimaVac = miVac * miTrabajador.SueldoDiario

                    Dim Vac_Prima_Vac As Double
                    Vac_Prima_Vac = (mPrimaVac + miConceptos.Item("20A").Total) * (miTrabajador.PrestacionPrimaVacacional / 100)
                    ' Cap1 keeps the fractional day count, which then feeds DVAC and possibly
                    ' 21.Cap1. Total keeps the money amount.
                    miConceptos.Item("20A").Cap1 = miVac
                    miConceptos.Item("20A").Total = mPrimaVac
                    miConceptos.Item("PGR1").Total += mPrimaVac
                    miConceptos.Item("20A").Exento = 0
                    miConceptos.Item("20A").Gravado = miConceptos.Item("20A").Total - miConceptos.Item("20A").Exento
                Else
                    ' In the "F09" path the amount is not added to PGR1, unlike in the other two
                    ' paths.
                    If mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False
                        Dim mDiasAfiliacion As Integer

                        ' Inclusive days of service, later reduced to whole years for the table
                        ' lookup.
                        mDiasAfiliacion = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' Integer division drops the fraction, so 584 days (1.6 years) give 1
                        ' year.
                        mDiasAfiliacion = mDiasAfiliacion \ 365

                        ' A worker with under 365 days is treated as one year, so the lookup never
                        ' asks for year 0.
                        mDiasAfiliacion = IIf(mDiasAfiliacion <= 0, 1, mDiasAfiliacion)

                        'Application of the conciliation according to the years of work.
                        Dim mDiferencias As Double = 0
                        ' FactoresDiferentes is queried with the company key, "SAE", "SA" and the
                        ' years. Only the first returned row is read; a table with no rows makes
                        ' Rows(0) throw, and the exception ends in this method's Catch.
                        Dim mTablaDif = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mDiasAfiliacion)
                        If mTablaDif IsNot Nothing Then
                            Dim mFilaDif As DataRow
                            mFilaDif = mTablaDif.Rows(0)
                            mDiferencias = IIf(Not IsDBNull(mFilaDif.Item("VACACIONES_DIF")), mFilaDif.Item("VACACIONES_DIF"), 0)
                        End If

                        ' A DBNull VACACIONES_DIF gives 0 days and a zero amount.
                        miConceptos.Item("20A").Cap1 = mDiferencias
                        miConceptos.Item("20A").Total = mDiferencias * miTrabajador.SueldoDiario


                        miConceptos.Item("20A").Exento = 0
                        miConceptos.Item("20A").Gravado = miConceptos.Item("20A").Total - miConceptos.Item("20A").Exento
                    End If
                End If
            End If

            ' DVAC always takes 20A.Cap1, whichever path ran. In a capture with Cap2 only, Cap1 is
            ' 0, so DVAC is 0 even when money is paid.
            mCONCEPTOS.Item("DVAC").Total = miConceptos.Item("20A").Cap1
            'Set vacation and vacation prime in cap1 of concept 21 as they turned into days of vacations and vacation premium of the finishing.
            If mCONCEPTOS.Item("21").Cap3 = 0 And _
                Not mCONCEPTOS.Item("21").Capturado Then

                ' This repeats the Capturado test of the enclosing If. The copy happens only when
                ' 21 has no Cap3, no Cap1 and no capture. After either automatic path has cleared
                ' 21, that reduces to Cap3 being 0.
                If mCONCEPTOS.Item("21").Cap1 = 0 And _
                    Not mCONCEPTOS.Item("21").Capturado Then

                    ' Marking 21 as captured sends p_21_PRIMA_VACACIONAL_FIN_ down its captured
                    ' branch with these days, so that call must come after this method.
                    mCONCEPTOS.Item("21").Cap1 = miConceptos.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pays the remaining vacation balance (concept 20B) at the daily wage and treats all of it as
    ''' taxed. The balance is either captured in Cap1 or, when the settlement pays vacations, read
    ''' from the gdtVACACIONESSALDOS table for the worker. Cap1 to Cap3 are always rewritten on exit
    ''' from the three locals.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mFINIQUITO As CLS_FINIQUITO)

        Try

            Dim miConceptos = mCONCEPTOS
            Dim miTrabajador = mTRABAJADOR
            Dim miPeriodo = mPERIODO
            Dim miFiniquito = mFINIQUITO
            ' These are Integer locals, so a fractional balance or Cap1 is rounded to whole days
            ' on assignment, with halves going to the even number (2.5 gives 2, 3.5 gives 4).
            Dim saldo As Integer = 0
            Dim prestacion As Integer = 0
            Dim duracion As Integer = 0
            ' In the captured case prestacion and duracion stay 0, so the assignments after the If
            ' clear Cap2 and Cap3.
            If miConceptos.Item("20B").Capturado Then
                saldo = miConceptos.Item("20B").Cap1
            Else
                ' The string compare is exact, so only "SI" loads the balance. Any other value
                ' leaves saldo at 0 and the Total at 0.
                If miFiniquito.PagaVac = "SI" Then
                    ' The filter quotes the worker key as a string literal. When several rows
                    ' match, the first one returned is used.
                    Dim vacaciones = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" + miFiniquito.ClaveTrabajador + "'")
                    If vacaciones.Length > 0 Then
                        saldo = vacaciones(0).Item("SALDO")
                        prestacion = vacaciones(0).Item("PRESTACION")
                        duracion = vacaciones(0).Item("DURACION")
                        miConceptos.Item("20B").Cap1 = saldo
                        miConceptos.Item("20B").Cap2 = prestacion
                        miConceptos.Item("20B").Cap3 = duracion
                    End If
                End If
            End If

            ' These writes repeat the ones inside the lookup branch, so the caps always reflect
            ' the locals, including zeros.
            miConceptos.Item("20B").Cap1 = saldo
            miConceptos.Item("20B").Cap2 = prestacion
            miConceptos.Item("20B").Cap3 = duracion
            ' The whole amount is taxed, but it is not added to PGR1 here, unlike concept 20A.
            miConceptos.Item("20B").Total = saldo * miTrabajador.SueldoDiario
            miConceptos.Item("20B").Exento = 0
            miConceptos.Item("20B").Gravado = miConceptos.Item("20B").Total

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Chooses between the captured and proportional premium calculations, both inherited. Because
    ''' p_20A_VacacionesProporcion can mark concept 21 as captured with the settlement's vacation
    ''' days, this method must run after it to take the captured branch.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miConceptos As CLS_COLLECTION_CONCEPTOS
            Dim miTrabajador As CLS_TRABAJADORc
            Dim miPeriodo As CLS_PERIODO
            Dim miConceptosAnuales As CLS_COLLECTION_CONCEPTOS
            miConceptos = mCONCEPTOS
            miTrabajador = mTRABAJADOR
            miPeriodo = mPERIODO
            miConceptosAnuales = mCONCEPTOSANUALES
            ' Cap3 alone is enough to select the captured branch, even when Capturado is False.
            If miConceptos.Item("21").Capturado Or miConceptos.Item("21").Cap3 <> 0 Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(miTrabajador, miPeriodo, miConceptos, miConceptosAnuales)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(miTrabajador, miPeriodo, miConceptos, miConceptosAnuales)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function


#End Region


#Region "SECCION PROPORCIONAL DEL AGUINALDO Y LA INDEMNIZACION"


    ''' <summary>
    ''' Computes the proportional year-end bonus (concept 30) and its exempt and taxed split. If
    ''' captured, Cap1 or Cap2 is the amount. Otherwise, every settlement type except "F09" accrues
    ''' the yearly entitlement day by day from the later of 1 January and the hire date, minus
    ''' absence records. "F09" reads a day count by years of service. The exempt cap is 30 days of
    ''' UMA or minimum wage, less what EX30 already accumulated this year.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim miConceptos As CLS_COLLECTION_CONCEPTOS
            Dim miTrabajador As CLS_TRABAJADOR
            Dim miPeriodo As CLS_PERIODO
            miConceptos = mCONCEPTOS
            miTrabajador = mTRABAJADOR
            miPeriodo = mPERIODO
            If miConceptos.Item("30").Capturado Then
                ' In the captured case Cap1 is taken as money, not days, and wins over Cap2.
                If miConceptos.Item("30").Cap1 <> 0 Then
                    miConceptos.Item("30").Total = miConceptos.Item("30").Cap1
                ElseIf miConceptos.Item("30").Cap2 <> 0 Then
                    miConceptos.Item("30").Total = miConceptos.Item("30").Cap2
                Else
                    miConceptos.Item("30").Total = 0
                End If

            Else 'No captura manual del concepto 30 ---------------------
                ' Non-"F09" path: accrue from the start of the year, or from the hire date if it
                ' is later.
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    Dim miFechaAguinaldo As Date
                    ' The count starts on 1 January of the termination year.
                    miFechaAguinaldo = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                    ' A hire date on or after 1 January moves the start to the hire date, so
                    ' first-year workers accrue only from when they joined.
                    If mFINIQUITO.FechaIngreso >= miFechaAguinaldo Then
                        miFechaAguinaldo = mFINIQUITO.FechaIngreso
                    End If

                    'Se restan los dias por faltas que hayan sido tomados en cuenta en el aguinaldo y se capturaron 
                    'en el historico, a fin de que no pasen doblemente descontante al aguinaldo.
                    Dim tblAusentismos = miTrabajador.GetAusentismos()
                    ' Each matching absence row counts as one day off the accrual, whatever it
                    ' records.
                    Dim fAusentismos() As DataRow
                    Dim filtroFALTAS As String
                    Dim dFaltasA = 0
                    ' When GetAusentismos returns Nothing, no days are subtracted.
                    If tblAusentismos IsNot Nothing Then
                        ' DataTable.Select reads dates between # as month/day/year, hence the
                        ' MM/dd/yyyy format. Only absence types F, P, X and S reduce the bonus.
                        filtroFALTAS = "(fecha_ausentismo>=#" & Format(miFechaAguinaldo, "MM/dd/yyyy") & "#) AND " & _
                                         "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                          "(tipo_ausentismo IN ('F','P','X','S'))"
                        fAusentismos = tblAusentismos.Select(filtroFALTAS)
                        dFaltasA = fAusentismos.Length
                    End If
                    Dim mDiasAguinaldo As Integer
                    Dim mAñoCompleto As Double
                    Dim mDiasMedios As Integer
                    Dim mAguinaldoProporcional As Double

                    ' Inclusive days from the start to FechaBaja. From 1 January to 30 June of a
                    ' non-leap year this gives 181.
                    mDiasAguinaldo = DateDiff(DateInterval.Day, miFechaAguinaldo, mFINIQUITO.FechaBaja) + 1
                    ' With 2 absence rows, 181 becomes 179.
                    mDiasAguinaldo = mDiasAguinaldo - dFaltasA
                    ' Daily accrual of bonus days: an entitlement of 15 gives 15 / 365 ≈ 0.0411.
                    mAñoCompleto = miTrabajador.PrestacionAguinaldo / 365
                    mDiasMedios = mDiasAguinaldo
                    ' Continuing the example: 0.0411 × 179 ≈ 7.36 days, times SueldoDiario 400 ≈
                    ' 2942.47.
                    mAguinaldoProporcional = mAñoCompleto * mDiasMedios * miTrabajador.SueldoDiario

                    ' Cap1 records the fractional bonus days and Total the money.
                    miConceptos.Item("30").Cap1 = mAñoCompleto * mDiasMedios
                    miConceptos.Item("30").Total = mAguinaldoProporcional

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    Dim mDiasTrabajados As Integer
                    ' "F09" path: whole years of service for the table lookup, with the same
                    ' integer division and one-year floor as in p_20A.
                    mDiasTrabajados = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    ' As in p_20A, integer division drops the fraction, so 584 days give 1 year.
                    mDiasTrabajados = mDiasTrabajados \ 365

                    mDiasTrabajados = IIf(mDiasTrabajados <= 0, 1, mDiasTrabajados)

                    Dim mDiferencias = 0
                    ' Same lookup as in p_20A, reading AGUINALDO_DIF instead. A table with no rows
                    ' makes Rows(0) throw into the Catch.
                    Dim mTablaDif = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mDiasTrabajados)
                    If mTablaDif IsNot Nothing Then
                        Dim mFilaDif As DataRow
                        mFilaDif = mTablaDif.Rows(0)
                        mDiferencias = IIf(Not IsDBNull(mFilaDif.Item("AGUINALDO_DIF")), mFilaDif.Item("AGUINALDO_DIF"), 0)
                    End If

                    ' Here Cap1 is days from the table and the amount is those days at the daily
                    ' wage. A DBNull gives 0.
                    miConceptos.Item("30").Cap1 = mDiferencias
                    miConceptos.Item("30").Total = mDiferencias * miTrabajador.SueldoDiario
                End If

            End If

            '**********************************************************************
            'Sección de aplicación de tópicos exentos y gravados para el aguinaldo.

            Dim miTopeExento30 As Double = IIf(miConceptos.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            ' Exemption already used this year in EX30 reduces the cap. With 1000 used, 2000
            ' remains, so a bonus of 2942.47 splits into 2000 exempt and 942.47 taxed.
            miTopeExento30 -= mANUALES.Item("EX30").AcumuladoAnual

            ' Flooring matters because the branches below test for a positive limit, and a limit
            ' of exactly zero sends the whole bonus to taxed. A Total equal to a positive
            ' remaining limit is wholly exempt.
            miTopeExento30 = IIf(miTopeExento30 < 0, 0, miTopeExento30)

            'Verifica si el aguinaldo es mayor al tope exento restante (30 veces la UMA o el salario mínimo diario)
            'para gravarlo en base al límite.

            If miConceptos.Item("30").Total > miTopeExento30 And miTopeExento30 > 0 Then
                'Donde el concepto 30 excede el tope exento, se asigna el limite restante que puede
                'quedar exento, como exento.

                miConceptos.Item("EX30").Total = miTopeExento30
                ' Only the remaining room is exempt. The taxed part is kept in Gravado and is not
                ' added to PGR1 in this method.
                miConceptos.Item("30").Exento = miTopeExento30
                miConceptos.Item("30").Gravado = miConceptos.Item("30").Total - miConceptos.Item("30").Exento
            ElseIf miConceptos.Item("30").Total <= miTopeExento30 And miTopeExento30 > 0 Then
                'Donde el concepto 30 es menor o igual que el tope exento restante, se asigna el monto total del concepto 30
                'como exento.

                miConceptos.Item("EX30").Total = miConceptos.Item("30").Total
                ' A bonus of 1500 against 2000 of room is wholly exempt and leaves Gravado at 0.
                miConceptos.Item("30").Exento = miConceptos.Item("30").Total
                miConceptos.Item("30").Gravado = miConceptos.Item("30").Total - miConceptos.Item("30").Exento

            ElseIf miTopeExento30 = 0 Then
                'Donde el tope exento restante es cero, se desplaza la totalidad del monto del concepto 30 como gravado.

                miConceptos.Item("EX30").Total = 0
                ' With no room left, EX30 is 0 and the whole bonus is taxed.
                miConceptos.Item("30").Exento = 0
                miConceptos.Item("30").Gravado = miConceptos.Item("30").Total - miConceptos.Item("30").Exento

            End If


        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the compensation amount (concept 32) and its day count. It does not set Exento or
    ''' Gravado; c_EXENTOS_INDEMNIZACION_ runs later for that. For every settlement type except
    ''' "F05", a manual capture wins, and otherwise the settlement's own fields are tried in a fixed
    ''' priority. For "F05" the capture is ignored, and the same fields are priced at the daily rate
    ''' held in Cap3 instead of SueldoDiario.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            Dim miConcepto As CLS_CONCEPTO
            miConcepto = mCONCEPTOS.Item("32")
            ' A captured concept with key "F05" falls into the Else, so its Cap1 and Cap2 are
            ' recalculated and only Cap3 is kept, as the rate.
            If miConcepto.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                ' Cap1 is days at the daily wage; Cap2 and Cap3 are direct amounts, taken in that
                ' order.
                If miConcepto.Cap1 <> 0 Then
                    miConcepto.Total = miConcepto.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf miConcepto.Cap2 <> 0 Then
                    miConcepto.Total = miConcepto.Cap2
                ElseIf miConcepto.Cap3 <> 0 Then
                    miConcepto.Total = miConcepto.Cap3
                Else
                    miConcepto.Total = 0
                End If
            Else
                ' Priority: a fixed amount, then months (30 days each), then compensation days,
                ' then seniority days. If all four are zero, Cap1 and Total keep their previous
                ' values.
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    'If the settlement is not F05, the compensation is calculated.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' A fixed amount is turned back into days for Cap1: 12000 / 400 = 30 days.
                        miConcepto.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        miConcepto.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Three months become 90 days, and 90 × 400 = 36000.
                        miConcepto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        miConcepto.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        miConcepto.Cap1 = mFINIQUITO.IndeminizacionDias
                        miConcepto.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        miConcepto.Cap1 = mFINIQUITO.AntiguedadDias
                        miConcepto.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If

                Else
                    'If the settlement is F05, the amount is calculated with the daily rate captured in Cap3.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' In "F05" every amount uses Cap3 as the daily rate, so Cap3 must already
                        ' hold that rate before this runs.
                        miConcepto.Cap1 = mFINIQUITO.AntiguedadMonto / miConcepto.Cap3
                        miConcepto.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        miConcepto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        miConcepto.Total = mFINIQUITO.IndemnizacionMeses * 30 * miConcepto.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        miConcepto.Cap1 = mFINIQUITO.IndeminizacionDias
                        miConcepto.Total = mFINIQUITO.IndeminizacionDias * miConcepto.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        miConcepto.Cap1 = mFINIQUITO.AntiguedadDias
                        miConcepto.Total = mFINIQUITO.AntiguedadDias * miConcepto.Cap3
                    End If

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the 20-days-per-year compensation (concept 32A) and always records it as fully
    ''' taxed. If captured, Cap1 is taken as the yearly factor and Cap2 as the amount. Otherwise the
    ''' factor comes from the settlement's seniority days. A recalculation replaces the amount only
    ''' for settlement "F03" or for workers with 15 or more years of seniority, captured or not.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            Dim miConceptos As CLS_COLLECTION_CONCEPTOS
            miConceptos = mCONCEPTOS

            Dim Salario20Dias As Double

            Salario20Dias = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim DiasXAñoTrabajado As Double

            ' In the captured case Total comes straight from Cap2, but the block after the If can
            ' still replace it.
            If mCONCEPTOS.Item("32A").Capturado Then
                DiasXAñoTrabajado = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                ' Seniority days divided by 365 give fractional years.
                DiasXAñoTrabajado = mFINIQUITO.AntiguedadDias

                DiasXAñoTrabajado /= 365

                ' A fraction of 0.49 or more rounds up, and anything below keeps the exact
                ' fraction rather than truncating. 2025 days give about 5.548, which becomes 6;
                ' 1900 days give about 5.205, which stays 5.205.
                If (DiasXAñoTrabajado - Convert.ToDouble(Decimal.Truncate(DiasXAñoTrabajado))) >= 0.49 Then
                    DiasXAñoTrabajado = Decimal.Truncate(DiasXAñoTrabajado) + 1
                Else
                    DiasXAñoTrabajado = mFINIQUITO.AntiguedadDias / 365
                End If

            End If

            ' A factor of 0 or below skips the recalculation and keeps whatever Total is already
            ' set.
            If DiasXAñoTrabajado > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    'Daño Moral.
                    mCONCEPTOS.Item("32A").Cap1 = DiasXAñoTrabajado * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
                ' This runs independently of the "F03" test above, so when both hold the amount is
                ' computed twice with the same formula.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    'Cap1 takes the number of days according to the years of seniority.
                    mCONCEPTOS.Item("32A").Cap1 = DiasXAñoTrabajado * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If
            ' Exento is always 0, and Gravado equals Total whether or not a recalculation
            ' happened.
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Retirement gratuity (concept 32B) is only ever the captured Cap1. Otherwise its Total is
    ''' left as it was, with no exempt or taxed split set here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miConceptos As CLS_COLLECTION_CONCEPTOS
            miConceptos = mCONCEPTOS

            If miConceptos.Item("32B").Capturado Then
                miConceptos.Item("32B").Total = miConceptos.Item("32B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the seniority premium (concept 33). The daily wage used is capped at twice the UMA
    ''' or minimum wage, chosen by AplicaUma. If captured, Cap1 days or Cap2 as an amount are used.
    ''' Otherwise the premium is computed only for settlement "F03" or for workers with 15 or more
    ''' years of seniority, as days per year times years rounded to whole years.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim Salario34Semanas As Double

            ' Only the exact text "SI" selects the UMA; any other value uses the minimum wage.
            Salario34Semanas = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim AntiguedadAñoEntero As Double

            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' With a base of 100, the wage cap is 200. A SueldoDiario of 400 is priced at
                    ' 200 a day, while one of 180 keeps 180.
                    If mTRABAJADOR.SueldoDiario > (Salario34Semanas * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (Salario34Semanas * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                ' If neither this nor the seniority test below holds, Cap1 and Total are not
                ' touched.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    '********************************************************************************************
                    'For the daño moral settlement the seniority is rounded to the nearest whole year.
                    AntiguedadAñoEntero = mFINIQUITO.Antiguedad

                    ' Seniority years round up at a fraction of 0.49 or more and are truncated
                    ' below it: 15.49 gives 16, and 15.48 gives 15.
                    If (AntiguedadAñoEntero - Convert.ToDouble(Decimal.Truncate(AntiguedadAñoEntero))) >= 0.49 Then
                        AntiguedadAñoEntero = Decimal.Truncate(AntiguedadAñoEntero) + 1
                    Else
                        AntiguedadAñoEntero = Decimal.Truncate(AntiguedadAñoEntero)
                    End If

                    ' Example: base 100, SueldoDiario 400, PrimaAntiguedad 12, and seniority 15.6,
                    ' rounded to 16. That gives 200 × 12 × 16 = 38400, with Cap1 12.
                    If mTRABAJADOR.SueldoDiario > (Salario34Semanas * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (Salario34Semanas * 2) * mFINIQUITO.PrimaAntiguedad * AntiguedadAñoEntero
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * AntiguedadAñoEntero
                    End If
                End If
                ' The test uses the worker's Antiguedad, while the rounding uses the settlement's
                ' Antiguedad. When both this and the "F03" test hold, the same formula runs again
                ' with the same result.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    '********************************************************************************************
                    AntiguedadAñoEntero = mFINIQUITO.Antiguedad

                    ' Same 0.49 rounding rule as in the "F03" block.
                    If (AntiguedadAñoEntero - Convert.ToDouble(Decimal.Truncate(AntiguedadAñoEntero))) >= 0.49 Then
                        AntiguedadAñoEntero = Decimal.Truncate(AntiguedadAñoEntero) + 1
                    Else
                        AntiguedadAñoEntero = Decimal.Truncate(AntiguedadAñoEntero)
                    End If

                    If mTRABAJADOR.SueldoDiario > (Salario34Semanas * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (Salario34Semanas * 2) * mFINIQUITO.PrimaAntiguedad * AntiguedadAñoEntero
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * AntiguedadAñoEntero
                    End If

                End If

            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function


#End Region

#Region "SECCION PREMIOS Y PRODUCTIVIDAD"


    ''' <summary>
    ''' Punctuality bonus A (concept 40B): a captured Cap1 replaces Total. Otherwise the Total left
    ''' by earlier methods is kept. In every case that Total is added to PGR1 and treated as fully
    ''' taxed.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim miConceptos = mCONCEPTOS
            Dim miTrabajador = mTRABAJADOR

            ' p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs later and can overwrite 40B's Total, Exento and
            ' Gravado after this method has already added the old Total to PGR1.
            If (miConceptos.Item("40B").Capturado = True) Then
                miConceptos.Item("40B").Total = miConceptos.Item("40B").Cap1
            End If
            '****
            'Se carga la cantidad a la percepción mensual gravada (PGR1)
            miConceptos.Item("PGR1").Total += miConceptos.Item("40B").Total
            ' Zero exempt means Gravado equals Total.
            miConceptos.Item("40B").Exento = 0
            miConceptos.Item("40B").Gravado = miConceptos.Item("40B").Total - miConceptos.Item("40B").Exento
            '-----------------------------------------------
            'end of section for concept 40B---------
            '-----------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attendance bonus A (concept 41A): a captured Cap2 amount wins over Cap1. The result is
    ''' mirrored into concept 53E, and whatever 41A Total stands is added to PGR1 as fully taxed.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim miConceptos = mCONCEPTOS
            Dim miTrabajador = mTRABAJADOR

            If (miConceptos.Item("41A").Capturado = True) Then

                ' Cap2 is checked first, so with both caps set the Cap2 amount is used.
                If (miConceptos.Item("41A").Cap2 <> 0) Then
                    miConceptos.Item("41A").Total = miConceptos.Item("41A").Cap2
                Else
                    miConceptos.Item("41A").Total = miConceptos.Item("41A").Cap1
                End If

                ' 53E receives the amount only in the captured case; otherwise it keeps its
                ' previous value.
                miConceptos.Item("53E").Total = miConceptos.Item("41A").Total

            End If
            '****
            'Cargar la cantidad a la percepción mensual gravada (PGR1)
            miConceptos.Item("PGR1").Total += miConceptos.Item("41A").Total
            ' The PGR1 addition uses the Total even when not captured, so an amount set earlier in
            ' the sequence is also taxed.
            miConceptos.Item("41A").Exento = 0
            miConceptos.Item("41A").Gravado = miConceptos.Item("41A").Total - miConceptos.Item("41A").Exento
            '****
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Attendance bonus CC (concept 41C): captured days in Cap1 are priced at the daily wage and
    ''' copied into concept 40B as fully taxed. Only 41C's own Total is added to PGR1 here.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim miConceptos = mCONCEPTOS
            Dim miTrabajador = mTRABAJADOR

            If (miConceptos.Item("41C").Capturado = True) Then
                ' Cap1 is days: 3 × 400 = 1200.
                miConceptos.Item("41C").Total = miConceptos.Item("41C").Cap1 * miTrabajador.SueldoDiario
                ' This replaces 40B's Total after p_40B_PREMIO_PUNTUALIDAD_A_FIN_ has already
                ' added its previous value to PGR1.
                miConceptos.Item("40B").Total = miConceptos.Item("41C").Total
                miConceptos.Item("40B").Exento = 0
                miConceptos.Item("40B").Gravado = miConceptos.Item("40B").Total - miConceptos.Item("40B").Exento
            End If
            '****
            'Cargar la cantidad a la percepción mensual gravada (PGR1)
            miConceptos.Item("PGR1").Total += miConceptos.Item("41C").Total
            ' As with the other bonuses, the whole amount is taxed.
            miConceptos.Item("41C").Exento = 0
            miConceptos.Item("41C").Gravado = miConceptos.Item("41C").Total - miConceptos.Item("41C").Exento
            '****
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try

    End Function

#End Region


#Region "SECCION LIQUIDACION DE FONDOS DE AHORRO"

    ''' <summary>
    ''' Pays out the worker's savings fund (concept 44) as fully exempt and sets EX44 to that exempt
    ''' amount. If captured, the first nonzero of Cap1, Cap2 and Cap3 is used. Otherwise the amount
    ''' is the balance of fund "54" plus the current contribution in concept 42.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mConcepto As CLS_CONCEPTO
            mConcepto = mCONCEPTOS.Item("44")
            ' Cap1 to Cap3 are all read as money amounts, taken in order.
            If mConcepto.Capturado Then
                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf mConcepto.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mConcepto.Cap3 <> 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
                ' The whole captured amount is exempt.
                mConcepto.Exento = mConcepto.Total
                ' EX44 is assigned here, while p_44A_LiquidacionFondoAhorroEmpresa adds to it.
                ' This method must therefore run before that one, or the company share would be
                ' overwritten.
                mCONCEPTOS.Item("EX44").Total = mConcepto.Exento
            Else
                'Se carga la liquidación automática del fondo de ahorro
                If mSALDOS.Item("54") IsNot Nothing Then
                    ' When mSALDOS.Item returns Nothing for "54", Total keeps its previous value
                    ' and concept 42 is still added below.
                    mConcepto.Total = mSALDOS.Item("54").Saldo
                    mConcepto.Exento = mSALDOS.Item("54").Saldo
                End If
                'A la liquidación del fondo de ahorro, se incrementa la amortización de la prestamo del mismo nombre
                mConcepto.Total += mCONCEPTOS.Item("42").Total
                ' Concept 42's Total is added in both this method and
                ' p_44A_LiquidacionFondoAhorroEmpresa.
                mConcepto.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total = mConcepto.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out the company's savings fund contribution (concept 44A) as exempt, using the same
    ''' priority as concept 44 but with balance "54A". It adds its exempt part to EX44 instead of
    ''' replacing it.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mConcepto As CLS_CONCEPTO
            mConcepto = mCONCEPTOS.Item("44A")
            If mConcepto.Capturado Then
                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf mConcepto.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mConcepto.Cap3 <> 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
                mConcepto.Exento = mConcepto.Total
                ' The += here relies on EX44 having been set by
                ' p_44_LiquidacionFondoAhorroTrabajador in the same run.
                mCONCEPTOS.Item("EX44").Total += mConcepto.Exento
            Else
                'Se carga la liquidación automática del fondo de ahorro
                If mSALDOS.Item("54A") IsNot Nothing Then
                    ' With a balance of 5000 in "54A" and 250 in concept 42, Total and Exento
                    ' become 5250, and EX44 grows by 5250.
                    mConcepto.Total = mSALDOS.Item("54A").Saldo
                    mConcepto.Exento = mSALDOS.Item("54A").Saldo
                End If
                'A la liquidación del fondo de ahorro, se incrementa la amortización de la prestamo del mismo nombre
                mConcepto.Total += mCONCEPTOS.Item("42").Total
                mConcepto.Exento += mCONCEPTOS.Item("42").Total
                ' Same accumulation as in the captured branch.
                mCONCEPTOS.Item("EX44").Total += mConcepto.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


#End Region

#Region "VALES DE DESPENSA"

    ''' <summary>
    ''' Computes grocery vouchers (concept 45) for the days paid and mirrors the amount into concept
    ''' 49. Its exempt part goes to 49 and EX49, capped at one UMA or minimum-wage day per paid day.
    ''' A captured Cap1 amount is taken whole and fully exempt, with no cap.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim miTrabajador As CLS_TRABAJADORc
        Dim miConceptos As CLS_COLLECTION_CONCEPTOS
        Dim miPeriodo As CLS_PERIODO
        Dim miAnuales As CLS_COLLECTION_CONCEPTOS

        Try

            miPeriodo = mPERIODO
            miTrabajador = mTRABAJADOR
            miConceptos = mCONCEPTOS
            miAnuales = mANUALES

            Dim DiasTrabajadosPeriodo = 0

            ' These monthly counts are loaded from the worker class before the days are chosen
            ' below.
            Dim DiasVigentesMes As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(miTrabajador.Clave.Trim, miPeriodo.Ejercicio, miPeriodo.MesAcumula)

            DiasVigentesMes += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(miTrabajador.Clave.Trim, miPeriodo.Ejercicio, miPeriodo.MesAcumula)

            'Nomina de medio mes.
            If miConceptos.Item("DVIG").Total <> 0 And _
                miConceptos.Item("DNOM").Total = 0 Then

                ' DVIG only means a half-month payroll: its days are used.
                DiasTrabajadosPeriodo = miConceptos.Item("DVIG").Total
                'Finiquito
            ElseIf miConceptos.Item("DVIG").Total = 0 And _
                    miConceptos.Item("DNOM").Total <> 0 Then

                ' DNOM is used when only it is set, and also when both are set (next branch). When
                ' neither is set the count starts at 0.
                DiasTrabajadosPeriodo = miConceptos.Item("DNOM").Total

            ElseIf miConceptos.Item("DVIG").Total <> 0 And _
                    miConceptos.Item("DNOM").Total <> 0 Then

                DiasTrabajadosPeriodo = miConceptos.Item("DNOM").Total

            End If

            ' SEPD and DPEND days are added on top. For example 15 DNOM + 0 + 0 gives 15 paid
            ' days.
            DiasTrabajadosPeriodo = DiasTrabajadosPeriodo + miConceptos.Item("SEPD").Total + miConceptos.Item("DPEND").Total

            'The Food Tickets are regulated by UMA (UMA_DIARIO) or by the minimum wage.
            Dim TasaVales As Double = IIf(miConceptos.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The monthly cap is thirty days of the chosen base, then prorated to the paid days.
            Dim LimiteVales As Double = TasaVales * 30

            ' (rate × 30 / 30) × days reduces to rate × days: 100 × 15 = 1500.
            LimiteVales = (LimiteVales / 30) * DiasTrabajadosPeriodo

            Dim totvales45 As Double = 0


            ' Total is zeroed first, so it ends at 0 if anything below throws before it is set
            ' again.
            miConceptos.Item("45").Total = totvales45

            If miConceptos.Item("45").Capturado Then

                ' A captured amount bypasses the cap: all of it goes to EX49 and 49.Exento.
                totvales45 = miConceptos.Item("45").Cap1

                miConceptos.Item("45").Total = totvales45
                ' Concept 49 carries the voucher amount and its split. Concept 45 keeps only the
                ' Total, and d_53_VALES_DESPENSA_FIN later reads it.
                miConceptos.Item("49").Total = miConceptos.Item("45").Total
                miConceptos.Item("EX49").Total = totvales45
                miConceptos.Item("49").Exento = totvales45
                miConceptos.Item("49").Gravado = miConceptos.Item("49").Total - miConceptos.Item("49").Exento

            Else

                Dim factor As Double
                ' A worker type starting with "S" uses the ValesDespensaSp factor; any other type,
                ' including a blank one, uses ValesDespensaCp.
                If Mid(miTrabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
                    factor = (gPARAMS02.ValesDespensaSp)
                Else
                    factor = (gPARAMS02.ValesDespensaCp)
                End If

                ' With SueldoDiario 400, 15 days and a factor of 0.1: 400 × 15 × 0.1 = 600.
                totvales45 = miTrabajador.SueldoDiario * DiasTrabajadosPeriodo * factor

                miConceptos.Item("45").Total = totvales45

                'The exempt part is limited to the food voucher limit.
                Dim vales45exento As Double = IIf(miConceptos.Item("45").Total <= LimiteVales, miConceptos.Item("45").Total, LimiteVales)
                ' 600 against a cap of 1500 is wholly exempt. At 2000, EX49 would be 1500 and
                ' 49.Gravado 500.
                miConceptos.Item("49").Total = miConceptos.Item("45").Total
                ' EX49 is assigned, not added to, so each run replaces it.
                miConceptos.Item("EX49").Total = vales45exento
                miConceptos.Item("49").Exento = vales45exento
                miConceptos.Item("49").Gravado = miConceptos.Item("49").Total - miConceptos.Item("49").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & miTrabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the voucher complement (concept 45A) and always treats it as fully taxed, adding it
    ''' to PGR1. A captured Cap2 amount is used as is. The other paths apply only to company "006":
    ''' category "S" prorates Cap1 by the days paid, and uncaptured category "C" pays 10% of the
    ''' daily wage per day. Every prorated result is capped at 30 days of UMA or minimum wage,
    ''' rounded to whole units.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim miConceptos = mCONCEPTOS
            Dim miTrabajador = mTRABAJADOR
            Dim miAnuales = mANUALES
            Dim miPeriodo = mPERIODO
            ' Zeroed first, so any company or category that matches no rule below ends with 0.
            miConceptos.Item("45A").Total = 0
            ' LoadKardexBasico is called on the worker before any day counts are read.
            miTrabajador.LoadKardexBasico()

            Dim DiasDelPeriodo As Double
            Dim DiasAcumuladosMes As Double
            Dim DiasTotales As Double

            ' The calendar month of the period's start date sets the divisor, so a 15-day period
            ' in a 31-day month prorates by 15/31.
            Dim DiasDelMes As Double = Date.DaysInMonth(Year(miPeriodo.FechaInicial), Month(miPeriodo.FechaInicial))

            'paid days of period.
            DiasDelPeriodo = miConceptos.Item("DVIG").Total + miConceptos.Item("DVAC").Total + _
                             miConceptos.Item("SEPD").Total + miConceptos.Item("DPEND").Total

            ' Absence days (DAUS) are taken off the paid days.
            DiasDelPeriodo = DiasDelPeriodo - miConceptos.Item("DAUS").Total

            ' DIASO days are added back, so with DVIG 12, DVAC 3, SEPD 0, DPEND 0, DAUS 2 and
            ' DIASO 1 the period counts 14 days.
            DiasDelPeriodo = DiasDelPeriodo + miConceptos.Item("DIASO").Total

            'paid days accumulated in the month.
            DiasAcumuladosMes = miAnuales.Item("DVIG").AcumuladoMensual + miAnuales.Item("DVAC").AcumuladoMensual + _
                            miAnuales.Item("SEPD").AcumuladoMensual + miAnuales.Item("DPEND").AcumuladoMensual

            ' The same formula applied to the monthly accumulations from the annual collection.
            DiasAcumuladosMes = DiasAcumuladosMes - miAnuales.Item("DAUS").AcumuladoMensual

            DiasAcumuladosMes = DiasAcumuladosMes + miAnuales.Item("DIASO").AcumuladoMensual

            'total number of days.
            DiasTotales = DiasDelPeriodo + DiasAcumuladosMes

            ' Only the exact text "SI" in AplicaUma selects the UMA.
            Dim UMA_O_SALARIO As Double = IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The limit is 30 days of the base, then rounded: 108.57 × 30 = 3257.1 gives 3257.
            Dim TopeExento45A As Double = UMA_O_SALARIO * 30
            'Rounding of the limit to zero decimals
            TopeExento45A = Math.Round(TopeExento45A, 0)


            'Calculation of the food voucher complement according to the number of days of the month.
            If miConceptos.Item("45A").Capturado Then

                '*****Inicio Validación para la compañía 006
                If miConceptos.Item("45A").Cap2 <> 0 Then
                    ' A captured Cap2 is used as is, without the cap.
                    miConceptos.Item("45A").Total = miConceptos.Item("45A").Cap2
                Else
                    ' Without Cap2, only company "006" with category "S" gets an amount. Everyone
                    ' else stays at 0 from the reset.
                    If miTrabajador.ClaveCompania.Trim = "006" Then
                        If miTrabajador.CategoriaFactor.Trim = "S" Then
                            ' Cap1 is a monthly amount prorated by days: 3000 / 30 × 15 = 1500.
                            miConceptos.Item("45A").Total = miConceptos.Item("45A").Cap1 / DiasDelMes * DiasDelPeriodo

                        End If
                    End If
                    '*****Fin Validación para la compañía 006
                    If miConceptos.Item("45A").Total > TopeExento45A Then
                        ' The cap applies to the prorated amount.
                        miConceptos.Item("45A").Total = TopeExento45A
                    End If
                End If
            Else

                ' The uncaptured path also pays only company "006", and only category "C".
                If miTrabajador.ClaveCompania.Trim = "006" Then
                    If miTrabajador.CategoriaFactor.Trim = "C" Then
                        ' Ten percent of the daily wage per paid day: 400 × 0.1 × 15 = 600, then
                        ' capped.
                        miConceptos.Item("45A").Total = miTrabajador.SueldoDiario * 0.1 * DiasDelPeriodo
                        If miConceptos.Item("45A").Total > TopeExento45A Then
                            miConceptos.Item("45A").Total = TopeExento45A
                        End If
                    End If

                End If

            End If
            '****
            'Loading of the concept to the monthly taxed perception (PGR1).
            miConceptos.Item("PGR1").Total += miConceptos.Item("45A").Total
            ' No exempt part: the whole complement is taxed.
            miConceptos.Item("45A").Exento = 0
            miConceptos.Item("45A").Gravado = miConceptos.Item("45A").Total - miConceptos.Item("45A").Exento
            '----------------------------------------
            'end of section for concept 45A------
            '----------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

#End Region


#Region "CAJAS DE AHORRO"

    ''' <summary>
    ''' Pays out the savings box (concept 49Y): either the first nonzero captured cap, or the
    ''' balance of "64". No exempt or taxed split is set here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mConcepto As CLS_CONCEPTO
            mConcepto = mCONCEPTOS.Item("49Y")
            Dim miConceptos = mCONCEPTOS
            ' The caps are money amounts, tried in order. All three zero gives 0.
            If mConcepto.Capturado Then
                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf mConcepto.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mConcepto.Cap3 <> 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            Else
                'Charge the automatic liquidation of the saving fund.
                If mSALDOS.Item("64") IsNot Nothing Then
                    ' When mSALDOS.Item returns Nothing for "64", Total keeps its previous value.
                    mConcepto.Total = mSALDOS.Item("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings box interest (concept 49Z) is set only from a captured cap. Otherwise the method
    ''' leaves Total as it was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mConcepto As CLS_CONCEPTO
            mConcepto = mCONCEPTOS.Item("49Z")
            Dim miConceptos = mCONCEPTOS
            ' Same cap priority as 49Y: Cap1, then Cap2, then Cap3, else 0.
            If mConcepto.Capturado Then
                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf mConcepto.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mConcepto.Cap3 <> 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            Else
                'Liquiación automática de los intereses de la caja de ahorros
                'No se carga de manera automática, ya que no es claro cuanto generan los intereses
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

#End Region

#Region "ISPT - CALCULO DE DEDUCCIONES"


    ''' <summary>
    ''' Income tax for the settlement is handed entirely to
    ''' MOD_FUNCIONES.CalculaISRFiniquitoIncisoC. The caller runs this after PERC, EXEN and PGR1
    ''' have been totalled. Being Overridable lets a derived class replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                              ByVal mPERIODO As CLS_PERIODO,
                                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                              ByVal AplicaPagoSubs As Boolean)

        Try
            ' AplicaPagoSubs comes from the settlement record (mFINIQUITO.AplicaPagoSubs) in
            ' ProcesarCalculoFiniquito.
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

            '-----------------------------------
            'end of section  for Impuesto --------
            '-----------------------------------
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

#End Region

#Region "VALES DE DESPENSA PAGADOS"
    ''' <summary>
    ''' Grocery vouchers as a deduction (concept 53): a captured Cap1 amount, or else the same
    ''' amount as concept 45 so the vouchers given are deducted. A negative voucher total is
    ''' deducted as 0.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miConceptos As CLS_COLLECTION_CONCEPTOS
            miConceptos = mCONCEPTOS
            ' A capture replaces the mirror of concept 45 entirely.
            If miConceptos.Item("53").Capturado Then
                miConceptos.Item("53").Total = miConceptos.Item("53").Cap1
            Else
                ' Zero is kept as 0 and positive totals are copied, so the deduction never goes
                ' negative.
                If miConceptos.Item("45").Total < 0 Then
                    miConceptos.Item("53").Total = 0
                Else
                    'Liquidación de vales
                    miConceptos.Item("53").Total = miConceptos.Item("45").Total
                End If
                '----------------------------------------
                'end of section for concept 53-----
                '-----------------------------------------
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function


#End Region


#Region "DEVOLUCION DE FONDO DE AHORRO"

    ''' <summary>
    ''' Returns the savings fund to the worker (concept 54B). If captured, the first nonzero cap is
    ''' used. Otherwise the amount is the two fund balances plus twice the current contribution,
    ''' less the interest already accumulated in 54B for the year.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            'En fondo de ahorro el acumulado anual se maneja manual, en el mes diciembre.
            Dim mInteresAnual As Double
            ' This annual accumulation is taken off the automatic amount below.
            mInteresAnual = mANUALES.Item("54B").AcumuladoAnual

            Dim mConcepto As CLS_CONCEPTO
            Dim miConceptos As CLS_COLLECTION_CONCEPTOS
            mConcepto = mCONCEPTOS.Item("54B")
            miConceptos = mCONCEPTOS
            ' Captured amounts go in order Cap1, Cap2, Cap3; all zero gives 0.
            If mConcepto.Capturado Then
                'Se carga el monto retornado al trabajador por la compañia.
                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf mConcepto.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mConcepto.Cap3 <> 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            Else
                'Se carga de manera automática el saldo acumulado del fondo de ahorro, mas las aportaciones del mes
                'En este caso, se duplica la nómina del concepto 42, más el interes del trabajador y de la empresa (54 y 54A); 
                If mSALDOS.Item("54") IsNot Nothing Then
                    ' Only "54" is checked for Nothing; "54A" is read directly. With balances 5000
                    ' and 5000, a contribution of 250 and interest of 300: 5000 + 5000 + 500 − 300
                    ' = 10200.
                    mConcepto.Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + miConceptos.Item("42").Total * 2 - mInteresAnual
                End If
            End If
            '----------------------------------------
            'end of section for concept 54B-----
            '----------------------------------------
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

#End Region


#Region "CUOTA SINDICAL"

    ''' <summary>
    ''' Union dues (concept 58). Total is zeroed, then set from a captured Cap1. Otherwise it is set
    ''' only when DVIG is nonzero and the worker's company, branch and category match one of three
    ''' rules: a flat amount from gPARAMS02, 3% of wages, or a double flat amount less what concept
    ''' 58A accumulated this month.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miConceptos As CLS_COLLECTION_CONCEPTOS
            Dim miPeriodo As CLS_PERIODO
            Dim miTrabajador As CLS_TRABAJADORc
            Dim miAnuales As CLS_COLLECTION_CONCEPTOS
            miConceptos = mCONCEPTOS
            miPeriodo = mPERIODO
            miTrabajador = mTRABAJADOR
            miAnuales = mANUALES


            Dim SalarioMin58 As Double = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Starting from 0 means a worker who matches no rule owes nothing.
            miConceptos.Item("58").Total = 0
            '****
            'Carga de cuotas sindicales
            '****
            If miConceptos.Item("58").Capturado Then
                ' A capture replaces every rule below.
                miConceptos.Item("58").Total = miConceptos.Item("58").Cap1
            Else

                ' A worker with no DVIG days pays no automatic dues.
                If miConceptos.Item("DVIG").Total <> 0 Then
                    ' And binds tighter than Or, so this reads as (category "S" and a nonzero
                    ' amount and company outside the listed seven) or (company "005" and branch
                    ' not "005"). The second part applies whatever the category or the amount.
                    If miTrabajador.CategoriaFactor.Trim = "S" And _
                        gPARAMS02.CuotaSindicalMonto <> 0 And _
                        (miTrabajador.ClaveCompania.Trim <> "001" And _
                        miTrabajador.ClaveCompania.Trim <> "002" And _
                        miTrabajador.ClaveCompania.Trim <> "003" And _
                        miTrabajador.ClaveCompania.Trim <> "004" And _
                        miTrabajador.ClaveCompania.Trim <> "006" And _
                        miTrabajador.ClaveCompania.Trim <> "012" And _
                        miTrabajador.ClaveCompania.Trim <> "009") Or _
                        (miTrabajador.ClaveCompania.Trim = "005" And miTrabajador.ClaveSucursal.Trim <> "005") Then

                        ' The flat amount from gPARAMS02.CuotaSindicalMonto.
                        miConceptos.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else

                        ' The fallback rules apply only to category "S".
                        If miTrabajador.CategoriaFactor.Trim = "S" Then
                            If miTrabajador.ClaveCompania.Trim = "003" Then
                                ' Company "003": 3% of the daily wage per DNOM day: 400 × 0.03 ×
                                ' 15 = 180.
                                miConceptos.Item("58").Total = miTrabajador.SueldoDiario * 0.03 * miConceptos.Item("DNOM").Total
                            End If

                            If miTrabajador.ClaveCompania.Trim = "009" And miConceptos.Item("DNOM").Total > 0 Then
                                ' Company "009" with DNOM days: twice the flat amount less the
                                ' month's 58A accumulation. With an amount of 50 and 20 already
                                ' accumulated: 100 − 20 = 80.
                                miConceptos.Item("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - miAnuales.Item("58A").AcumuladoMensual
                            End If

                        End If
                    End If

                End If

            End If

            '----------------------------------------
            'end of section for concept 58-----
            '----------------------------------------
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Life insurance deduction (concept 58A) for companies "009" and "012", category "S", with at
    ''' least one DNOM day. Either the captured Cap1, or whatever is still missing to reach 69 in
    ''' the month.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miConceptos As CLS_COLLECTION_CONCEPTOS
            Dim miTrabajador As CLS_TRABAJADORc
            Dim miPeriodo As CLS_PERIODO
            Dim miAnuales As CLS_COLLECTION_CONCEPTOS
            miConceptos = mCONCEPTOS
            miAnuales = mANUALES
            miPeriodo = mPERIODO
            miTrabajador = mTRABAJADOR


            ' Workers outside these companies or conditions get no write to 58A, so its Total
            ' keeps its previous value.
            If miTrabajador.ClaveCompania.Trim = "009" Or miTrabajador.ClaveCompania.Trim = "012" Then
                If miTrabajador.CategoriaFactor.Trim = "S" And miConceptos.Item("DNOM").Total >= 1 Then
                    If miConceptos.Item("58A").Capturado Then
                        miConceptos.Item("58A").Total = miConceptos.Item("58A").Cap1
                    Else
                        ' Once 69 or more has accumulated this month, Total is not written at all.
                        If miAnuales.Item("58A").AcumuladoMensual < 69 Then
                            ' With 40 already accumulated: 69 − 40 = 29.
                            miConceptos.Item("58A").Total = 69 - miAnuales.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Other union deductions (concept 58B) follow the same rule as 58A: same companies and
    ''' conditions, a captured Cap1, or a top-up to 5 per month.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miConceptos As CLS_COLLECTION_CONCEPTOS
            Dim miTrabajador As CLS_TRABAJADORc
            Dim miPeriodo As CLS_PERIODO
            Dim miAnuales As CLS_COLLECTION_CONCEPTOS
            miConceptos = mCONCEPTOS
            miAnuales = mANUALES
            miPeriodo = mPERIODO
            miTrabajador = mTRABAJADOR

            If miTrabajador.ClaveCompania.Trim = "009" Or miTrabajador.ClaveCompania.Trim = "012" Then
                If miTrabajador.CategoriaFactor.Trim = "S" And miConceptos.Item("DNOM").Total >= 1 Then

                    If miConceptos.Item("58B").Capturado Then
                        miConceptos.Item("58B").Total = miConceptos.Item("58B").Cap1
                    Else
                        ' With 2 accumulated this month, 3 is deducted; at 5 or more Total is left
                        ' untouched.
                        If miAnuales.Item("58B").AcumuladoMensual < 5 Then
                            miConceptos.Item("58B").Total = 5 - miAnuales.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

#End Region


#Region "SEGURO DE VIVIENDA - BANCA PRIVADA"


    ''' <summary>
    ''' Housing insurance (concept 66) applies only when concept 56 has a nonzero Total this run;
    ''' otherwise it is 0. It is the first nonzero captured cap, or the gap between the
    ''' PolizaSeguroInfonavit premium and the bimonthly accumulation. The caller runs it only when
    ''' DVIG is above 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miTrabajador As CLS_TRABAJADORc
            Dim miPeriodo As CLS_PERIODO
            Dim miConceptos As CLS_COLLECTION_CONCEPTOS
            Dim miAnuales As CLS_COLLECTION_CONCEPTOS

            miTrabajador = mTRABAJADOR
            miPeriodo = mPERIODO
            miConceptos = mCONCEPTOS
            miAnuales = mANUALES

            ' Concept 56 must already be computed, which is why ProcesarCalculoFiniquito calls
            ' this after d_56_CreditoInfonavit.
            If miConceptos.Item("56").Total <> 0 Then
                If miConceptos.Item("66").Capturado Then
                    If miConceptos.Item("66").Cap1 <> 0 Then
                        miConceptos.Item("66").Total = miConceptos.Item("66").Cap1
                    ElseIf miConceptos.Item("66").Cap2 <> 0 Then
                        miConceptos.Item("66").Total = miConceptos.Item("66").Cap2
                    ElseIf miConceptos.Item("66").Cap3 <> 0 Then
                        miConceptos.Item("66").Total = miConceptos.Item("66").Cap3
                    Else
                        ' Reached only when all three caps are zero, so this assigns 0.
                        miConceptos.Item("66").Total = miConceptos.Item("66").Cap1
                    End If
                Else
                    ' With a premium of 15 and 10 already paid in the bimester, 5 is deducted; at
                    ' 15 or more it is 0.
                    If miAnuales.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        miConceptos.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - miAnuales.Item("66").AcumuladoBimestral
                    Else
                        miConceptos.Item("66").Total = 0
                    End If
                End If
            Else
                miConceptos.Item("66").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "DEDUCCION DE SOBRE GIRO DE EXPLOTACION"

    ''' <summary>
    ''' Overdraft deduction (concept 99) is only ever the captured Cap1; otherwise its Total is left
    ''' as it was.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miConceptos As CLS_COLLECTION_CONCEPTOS
            Dim miTrabajador As CLS_TRABAJADORc
            Dim miPeriodo As CLS_PERIODO
            miConceptos = mCONCEPTOS
            miTrabajador = mTRABAJADOR
            miPeriodo = mPERIODO
            If miConceptos.Item("99").Capturado Then
                miConceptos.Item("99").Total = miConceptos.Item("99").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

#End Region


#Region "SECCION DE CONCEPTOS DE ASISTENCIA Y AUSENTISMOS"

    ''' <summary>
    ''' Counts sick-leave days (DINCAP) as the number of absence rows of type "I" in the cut window,
    ''' or takes the captured Cap1. Overridable so a derived class can change the counting.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miTrabajador As CLS_TRABAJADORc
            Dim miConceptos As CLS_COLLECTION_CONCEPTOS
            Dim miPeriodo As CLS_PERIODO

            Dim IncDias As Integer
            Dim IncDiasComp As Integer

            Dim filtroIncapacidades As String

            miTrabajador = mTRABAJADOR
            miConceptos = mCONCEPTOS
            miPeriodo = mPERIODO
            IncDias = 0
            IncDiasComp = 0

            ' A capture replaces the count; Cap1 is not rewritten.
            If miConceptos.Item("DINCAP").Capturado Then
                miConceptos.Item("DINCAP").Total = miConceptos.Item("DINCAP").Cap1
            Else

                Dim mFechaInicialC As Date
                Dim mFechaFinalC As Date
                ' Only "A" selects the cut dates; any other value uses the period's own dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    mFechaInicialC = miPeriodo.FechaCorteInicial
                    mFechaFinalC = miPeriodo.FechaCorteFinal
                Else
                    mFechaInicialC = miPeriodo.FechaInicial
                    mFechaFinalC = miPeriodo.FechaFinal
                End If

                'fecha de baja
                If miTrabajador.FechaUltimoMov >= mFechaInicialC And _
                        miTrabajador.FechaUltimoMov <= mFechaFinalC Then
                    ' When the last movement date falls inside the window, counting starts there.
                    ' For a period from day 1 to 15 and a movement on day 10, only days 10 to 15
                    ' count.
                    mFechaInicialC = miTrabajador.FechaUltimoMov
                End If

                Dim miTabla As DataTable
                Dim misFilas() As DataRow
                miTabla = miTrabajador.GetAusentismos
                Dim numDiasIncap As Integer = 0
                ' GetAusentismos returning Nothing gives 0 days.
                If miTabla IsNot Nothing Then
                    filtroIncapacidades = "(fecha_ausentismo>=#" & Format(mFechaInicialC, "MM/dd/yyyy") & "#) AND " & _
                                         "(fecha_ausentismo<=#" & Format(mFechaFinalC, "MM/dd/yyyy") & "#) AND " & _
                                          "(tipo_ausentismo IN ('I'))"
                    ' Each matching row counts as one day. The filter dates are formatted
                    ' month-first, as DataTable.Select expects inside #.
                    misFilas = miTabla.Select(filtroIncapacidades)
                    numDiasIncap = misFilas.Length
                End If
                miConceptos.Item("DINCAP").Total = numDiasIncap

            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts unjustified absences (DIASF). If captured, Cap1 is used. Otherwise the rows for the
    ''' worker in the gdtFALTAS table are counted, and only when PagoVigencia is "NO". The count is
    ''' capped at 6 for payroll type "1" and written to both Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miTrabajador As CLS_TRABAJADORc
            Dim miConceptos As CLS_COLLECTION_CONCEPTOS
            Dim miPeriodo As CLS_PERIODO
            miTrabajador = mTRABAJADOR
            miConceptos = mCONCEPTOS
            miPeriodo = mPERIODO

            Dim DiasFalta As Integer = 0

            If miConceptos.Item("DIASF").Capturado Then
                miConceptos.Item("DIASF").Total = miConceptos.Item("DIASF").Cap1
            Else
                ' Any other PagoVigencia value leaves DIASF untouched when not captured.
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim miFechaInicialC As Date
                    Dim miFechaFinalC As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        miFechaInicialC = miPeriodo.FechaCorteInicial
                        miFechaFinalC = miPeriodo.FechaCorteFinal
                    Else
                        miFechaInicialC = miPeriodo.FechaInicial
                        miFechaFinalC = miPeriodo.FechaFinal
                    End If

                    'Baja del trabajador
                    If miTrabajador.FechaUltimoMov >= miFechaInicialC And _
                            miTrabajador.FechaUltimoMov <= miFechaFinalC Then
                        miFechaInicialC = miTrabajador.FechaUltimoMov
                    End If
                    Dim filtroFALTAS As String
                    Dim misFilas() As DataRow
                    ' The filter selects by the trimmed worker key in column cve146 alone. Every
                    ' row for the worker counts as one day.
                    filtroFALTAS = "(cve146='" & miTrabajador.Clave.Trim & "')"

                    ' gdtFALTAS must be loaded before this runs.
                    misFilas = gdtFALTAS.Select(filtroFALTAS)

                    DiasFalta = misFilas.Length
                    ' Payroll type "1" caps at 6: 8 rows give 6. Other types keep the full count.
                    If miTrabajador.ClaveTipoNomina.Trim = "1" And DiasFalta > 6 Then
                        DiasFalta = 6
                    End If
                    miConceptos.Item("DIASF").Cap1 = DiasFalta
                    miConceptos.Item("DIASF").Total = DiasFalta

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

#Region "Sección de deducciones por ausentismos."

    ''' <summary>
    ''' Works out paid days (DVIG) from the worker's worked days less vacation days (DVAC), unless
    ''' Cap1 or a capture gives them. With PagoConfianza on, non-"SA" workers in a month-end period
    ''' are capped at 15 days. The result is floored at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim miConceptos As CLS_COLLECTION_CONCEPTOS
        Dim miTrabajador As CLS_TRABAJADORc
        Dim miPeriodo As CLS_PERIODO
        Dim DiasVigentes As Integer = 0

        Try
            miTrabajador = mTRABAJADOR
            miPeriodo = mPERIODO
            miConceptos = mCONCEPTOS
            '********** PARAMETROS TIPO DE DIAS DE PAGO  **********
            If miConceptos.Item("DVIG").Cap1 <> 0 Or _
                miConceptos.Item("DVIG").Capturado Then

                ' Cap1 nonzero is enough, even when Capturado is False.
                miConceptos.Item("DVIG").Total = miConceptos.Item("DVIG").Cap1

            Else
                ' PagoConfianza off sends every worker to the plain DiasTrabajados − DVAC rule.
                If gPARAMS02.PagoConfianza Then

                    ' Only non-"SA" worker types in a month-end period take the 15-day cap.
                    If miTrabajador.TipoTrabajador.Trim <> "SA" And miPeriodo.IsMesFin Then

                        ' With a period of 16 days, DiasTrabajados 16 and DVAC 3: 15 − 3 = 12.
                        ' With DiasTrabajados 14 the else gives 14 − 3 = 11.
                        If miPeriodo.Dias >= 15 And miTrabajador.DiasTrabajados > 15 Then
                            miConceptos.Item("DVIG").Total = 15 - miConceptos.Item("DVAC").Total
                        Else
                            miConceptos.Item("DVIG").Total = miTrabajador.DiasTrabajados - miConceptos.Item("DVAC").Total
                        End If
                    Else
                        ' DVAC must already hold vacation days, or nothing is subtracted.
                        miConceptos.Item("DVIG").Total = miTrabajador.DiasTrabajados - miConceptos.Item("DVAC").Total
                    End If
                Else
                    miConceptos.Item("DVIG").Total = miTrabajador.DiasTrabajados - miConceptos.Item("DVAC").Total
                End If
            End If
            '-------------------------------------------
            'end of section for concept DVIG---------
            '-------------------------------------------
            If miConceptos.Item("DVIG").Total < 0 Then
                ' More vacation days than worked days would give a negative count, so it is
                ' floored at 0.
                miConceptos.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & miTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts absence rows (DAUS) of types F, I, O, P, R, S and PE between the period's cut dates,
    ''' then takes them off DVIG, flooring DVIG at 0.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim miConceptos As CLS_COLLECTION_CONCEPTOS
            Dim miPeriodo As CLS_PERIODO

            Dim filtroFALTAS As String
            Dim misFilas() As DataRow
            Dim miTabla As DataTable
            Dim miTrabajador As CLS_TRABAJADORc
            miTrabajador = mTRABAJADOR
            miConceptos = mCONCEPTOS
            miPeriodo = mPERIODO


            Dim dFaltas As Integer = 0

            ' The month before the cut's final month; a January cut gives 0, corrected below.
            Dim fechaCorteInicial As Integer = CInt(miPeriodo.FechaCorteFinal.Month.ToString()) - 1
            Dim anioCorte As Integer = miPeriodo.FechaCorteFinal.Year.ToString()

            ' January wraps to month 12 of the previous year.
            If fechaCorteInicial <= 0 Then
                fechaCorteInicial = 12
                anioCorte = anioCorte - 1
            End If

            ' These strings are written day-first and converted with the current culture's date
            ' order. The filter below uses the period's cut dates, not these.
            Dim fechaInicioCorte As Date = "23/" & fechaCorteInicial & "/" & anioCorte

            ' Same day-first conversion for the 22nd of the cut month.
            Dim fechaFinCorte As Date = "22/" & miPeriodo.FechaCorteFinal.Month.ToString() & "/" & miPeriodo.FechaCorteFinal.Year.ToString()

            miTabla = miTrabajador.GetAusentismos()
            If miTabla IsNot Nothing Then
                ' Absence types F, I, O, P, R, S and PE each count as one day per row.
                filtroFALTAS = "(fecha_ausentismo>=#" & Format(miPeriodo.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                                     "(fecha_ausentismo<=#" & Format(miPeriodo.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                                      "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                misFilas = miTabla.Select(filtroFALTAS)
                dFaltas = misFilas.Length
            End If
            miConceptos.Item("DAUS").Total = 0

            ' DAUS is replaced each run, so reruns do not pile up.
            miConceptos.Item("DAUS").Total = dFaltas
            'The absence days are subtracted from the current days (DVIG).
            miConceptos.Item("DVIG").Total -= miConceptos.Item("DAUS").Total
            '-----------------------------------------------------------
            'Control fence in case it is negative the number of days vigents.
            '-----------------------------------------------------------
            If miConceptos.Item("DVIG").Total < 0 Then
                ' With DVIG 15 and 3 absence rows, DVIG becomes 12; with 20 rows it would be −5
                ' and is set to 0.
                miConceptos.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function


#Region "TOTALIZACION DE IMPORTES A PAGAR"

    ''' <summary>
    ''' Rounds the net pay (TOTA) to whole units. The rounding difference is stored in REDO and
    ''' added to the deductions, so PERC − DEDU equals the rounded TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miConceptos As CLS_COLLECTION_CONCEPTOS
            miConceptos = mCONCEPTOS

            ' PERC and DEDU must already be totalled.
            miConceptos.Item("TOTA").Total = miConceptos.Item("PERC").Total - miConceptos.Item("DEDU").Total

            ' Math.Round rounds halves to even by default, so 5432.5 gives 5432 and 5433.5 gives
            ' 5434.
            Dim mTotaNumber As Double = Math.Round(miConceptos.Item("TOTA").Total, 0)

            ' With 5432.67: rounded 5433, difference −0.33.
            Dim redo As Double = miConceptos.Item("TOTA").Total - mTotaNumber

            redo = Math.Round(redo, 2)

            miConceptos.Item("REDO").Total = redo

            ' DEDU then grows by −0.33, so PERC − DEDU also comes to 5433.
            miConceptos.Item("TOTA").Total = mTotaNumber
            ' REDO can be negative, which lowers DEDU.
            miConceptos.Item("DEDU").Total += miConceptos.Item("REDO").Total

            '---------------------------------------------
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try

    End Function

#End Region


#End Region

#End Region

#Region "EXENTOS DE INDEMNIZACION"
    ''' <summary>
    ''' The exempt split for the compensation concepts is handed to EXENTOS_INDEMNIZACION_G_. The
    ''' caller runs this after concepts 32, 32A, 32B and 33 have their Totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The same three objects are passed through unchanged.
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "DETALLES DEL FINIQUITO"

    ''' <summary>
    ''' Runs the full settlement calculation for one worker over the shared collections, in an order
    ''' the methods depend on. Day counters come first, because perceptions read DVIG, DNOM, DVAC,
    ''' SEPD and the rest. Perceptions follow, then PERC, EXEN and PGR1 totals and income tax, then
    ''' deductions, provisions, and a final recount of PERC and DEDU. LiqPrestamos is passed only to
    ''' fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        mSALDOS As CLS_SALDOS_COLLECTION, _
                                        mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        mFINIQUITO As CLS_FINIQUITO, _
                                        LiqPrestamos As Boolean)
        ' An exception thrown straight from a call here stops every step after it. The methods in
        ' this class catch their own errors and return.
        Try

            '----------------------------------------------
            'Detalles de días y ausentismos.---------------
            Call c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The absence counters run before DVIG and DNOM so that those counts exist when the
            ' paid days are worked out.
            Call c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' This is the inherited DVIG counter, called after c_DVAC_DiasDeVacaciones has set
            ' DVAC.
            Call c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' DNOM is set here; p_45_ValesDespensa_FIN and the union deductions read it later.
            Call c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Se carga septimo dia, pero sólamente para trabajadores semanales, no para mediomes y quincenal.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                ' Payroll type "6" gets no SEPD even when its category is "SEMANAL". SEPD then
                ' keeps any value it already held, and the voucher methods add it in.
                Call c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            'Detalles de haberes.--------------------------
            Call p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Overtime comes before the Sunday premium and vacations; both add their taxed parts
            ' to PGR1.
            Call p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            Call p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            Call p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Prima dominical y vacaciones------
            Call p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_20_VACACIONES_ precedes the settlement vacation step, which then sets DVAC and may
            ' copy days into concept 21.
            Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Must come before p_21_PRIMA_VACACIONAL_FIN_, because it can mark concept 21 as
            ' captured.
            Call p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' The vacation balance needs the settlement record for PagaVac and the worker key.
            Call p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            'Prima vacacional------
            Call p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            ' The earlier-year premium runs right after the current premium.
            Call p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Premio por productividad------
            Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Gratificación------
            Call p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Pago en exceso-----
            Call p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Incentivo------
            Call p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Ayuda de renta------
            Call p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Ayuda de gasolina------
            Call p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Ayuda de transporte------
            Call p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Utiles escolares------
            Call p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Ayuda de defuncion------
            Call p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Bono------
            Call p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Bono de productividad------
            Call p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Otras percepciones------
            Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Aguinaldo------
            Call p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            'Gratificación extraordinaria------
            Call p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Indemnización------
            Call p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            'Indemnización 20 días por año------
            Call p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Concepts 32, 32A, 32B and 33 must all be set before the compensation exempt step
            ' below.
            Call p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Seniority premium reads the settlement type and seniority.
            Call p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' Splits the compensation concepts into exempt and taxed parts, after all of them are
            ' set.
            Call c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            'Premio de puntualidad---
            Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 40B adds its Total to PGR1 now; 41C below may later overwrite 40B.
            Call p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_41_PremioAsistencia runs before p_41A, which then uses or replaces 41A's Total.
            Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'Asistencia perfecta------
            Call p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Runs after 40B, so its copy into 40B is not added to PGR1 a second time.
            Call p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'Premio de productividad------
            Call p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'Productividad de ventas------
            Call p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Concept 42 must be computed before the savings fund payouts and
            ' d_54B_DevFondoAhorroTrabajador read it.
            Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Vales------
            Call p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Runs after the voucher step so that DVAC, DVIG and the other day concepts are final.
            Call p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Caja de ahorro------
            Call p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            ' The savings box payout comes after its interest, and the two are independent.
            Call p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Any remaining perceptions are applied before PERC is totalled.
            Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            'Ajuste del ejercicio anterior------
            Call p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Totalización de percepciones------
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Percepciones exentas del ISR------
            Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Percepción gravada------
            Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' LiqPrestamos reaches only this step, which runs after PGR1 and before income tax.
            Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' Income tax needs PERC, EXEN and PGR1, which were totalled just above.
            Call d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' The IMSS deduction comes after the tax regulation adjustments.
            Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            ' The voucher deduction mirrors concept 45, computed earlier in this run.
            Call d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Housing credit is deducted only for workers with paid days this run.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            Call d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The union deductions read DVIG and DNOM and the monthly 58A and 58B accumulations.
            Call d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' Housing insurance also needs concept 56 from d_56_CreditoInfonavit, which runs under
            ' the same DVIG test.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                Call d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            'Deducción de sobre giro del finiquito
            Call d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Ajuste del ejercicio anterior
            Call d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' Employer provisions are computed after every deduction.
            Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' PERC and DEDU are recounted so that the provisions and late deductions are included
            ' before the electronic payroll step.
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' c_CHEQ_NOMINA_ELECTRONICA_ and c_DOS_POR_CIENTO_SN_ then read these final totals.
            Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub


#End Region

End Class
