' Calculates a worker's final settlement by filling a collection of concepts keyed by code
' strings. Each concept carries capture inputs (Capturado, Cap1 to Cap3) and results (Total,
' Exento, Gravado). ProcesarCalculoFiniquito drives the run: day counters first, then earnings
' including the indemnity exemption split, then totals, and only when PERC is positive the
' deductions, tax and provisions. Later steps read Totals that earlier ones wrote, so the call
' order is part of the logic. Taxable excess collects in PGR1, PGR2 or PGR3 and exempt parts in
' EX-coded concepts. Each method catches its own exceptions, shows a message box and lets the run
' continue with partial results.
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports System.Math

Partial Public Class CLS_DRYCLEAN_fin
    Inherits CLS_DRYCLEAN

    Dim OPERACION As String

    ''' <summary>
    ''' Pays pending days (concept 05) from the DPEND count. Payment happens only when DPEND was
    ''' captured with a nonzero Cap1. DPEND.Total is reset first, so an uncaptured run leaves zero
    ''' pending days for later day-based steps. Concept 05 is fully taxable, and its Total is added
    ''' to PGR1 whether or not it was recomputed here.
    ''' </summary>
    Public Function p_05_DiasPendientesFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            ' PENDIENTES -------------------------------------------------------------------------------------------
            With mCONCEPTOS
                Dim mPERIODOc As CLS_PERIODO = mPERIODO

                .ITEM("DPEND").Total = 0
                If .ITEM("DPEND").Capturado = True Then
                    If .ITEM("DPEND").Cap1 <> 0 Then

                        .ITEM("DPEND").Total = .ITEM("DPEND").Cap1

                        ' For periods whose category starts with S, the captured days are scaled
                        ' by 1.1666. For example, 6 captured days become 6.9996. The scaled count
                        ' is both what 05 pays and what DPEND.Total keeps for the day sums in the
                        ' tax step.
                        If Mid(mPERIODOc.Categoria, 1, 1) = "S" Then
                            .ITEM("DPEND").Total = .ITEM("DPEND").Total * 1.1666
                        End If

                        ' 05 keeps the scaled day count in Cap1 next to its amount. For example,
                        ' 6.9996 days at a daily wage of 300 pay 2099.88.
                        .ITEM("05").Cap1 = .ITEM("DPEND").Total
                        .ITEM("05").Total = .ITEM("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If

                ' PGR1 is the running taxable base that the tax step later reads. Every earning
                ' that is not exempt must be added here.
                .ITEM("PGR1").Total = .ITEM("PGR1").Total + .ITEM("05").Total

                .ITEM("05").Exento = 0
                .ITEM("05").Gravado = .ITEM("05").Total - .ITEM("05").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DiasPendientesFIN : " & ex.Message)
        End Try
    End Function

    '-----------------------------------------------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------------------------------------------
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Splits overtime into exempt and taxable parts, covering double hours (10), triple hours
        ' (11) and the 17 and 18 concepts. Concepts 10, 17 and 18 share one exemption cap, applied
        ' in that order: 17 only gets the room EX10 left, and 18 only gets what EX10 and EX17
        ' left. Totals of 10, 11 and EX10 are zeroed first, so an uncaptured 10 contributes
        ' nothing to the later cap checks.
        Try

            'HORAS EXTRAS ---------------------------------------------------------------
            With mCONCEPTOs
                Dim Tope As Integer
                Dim SueldoMinimo As Double
                Dim ToperSueldoMinimo As Double

                .ITEM("10").Total = 0
                .ITEM("11").Total = 0
                .ITEM("EX10").Total = 0

                ' The cap multiplier depends only on the hours captured in concept 10. Fewer than
                ' 9 gives 1, and 9 or more gives 2, so 10 hours double the cap. Concepts 17 and 18
                ' reuse this same multiplier.
                Tope = IIf(.ITEM("10").Cap1 < 9, 1, 2)

                If .ITEM("10").Capturado = True Then

                    ' The cap is five times the GetSalarioMinimo_ value times the multiplier. For
                    ' example, with that value at 200 and multiplier 1, the cap is 1000.
                    SueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    ToperSueldoMinimo = SueldoMinimo * 5 * Tope

                    ' The hourly rate is the daily wage divided by 8, paid double. For example, a
                    ' 400 daily wage over 5 captured hours gives 400 / 8 * 2 * 5 = 500.
                    .ITEM("10").Total = (mTRABAJADOR.SueldoDiario / 8 * 2) * .ITEM("10").Cap1

                    ' A worker earning at or below the GetSalarioMinimo_ value gets all of 10
                    ' exempt and nothing added to PGR1. Otherwise half is exempt, up to the cap,
                    ' and the rest is taxable. With cap 1000, a total of 500 gives 250 exempt and
                    ' 250 to PGR1. A total of 3000 has a half of 1500, over the cap, so 1000 is
                    ' exempt and 2000 goes to PGR1.
                    If mTRABAJADOR.SueldoDiario <= SueldoMinimo Then
                        .ITEM("EX10").Total = .ITEM("10").Total
                        .ITEM("10").Exento = .ITEM("10").Total
                        .ITEM("10").Gravado = .ITEM("10").Total - .ITEM("10").Exento
                    ElseIf .ITEM("10").Total / 2 <= ToperSueldoMinimo Then
                        .ITEM("EX10").Total = .ITEM("10").Total / 2
                        .ITEM("PGR1").Total = .ITEM("PGR1").Total + (.ITEM("10").Total / 2)
                        .ITEM("10").Exento = .ITEM("10").Total / 2
                        .ITEM("10").Gravado = .ITEM("10").Total - .ITEM("10").Exento
                    Else
                        .ITEM("EX10").Total = ToperSueldoMinimo
                        .ITEM("PGR1").Total = .ITEM("PGR1").Total + (.ITEM("10").Total - ToperSueldoMinimo)
                        .ITEM("10").Exento = ToperSueldoMinimo
                        .ITEM("10").Gravado = .ITEM("10").Total - .ITEM("10").Exento
                    End If

                End If

                ' Triple hours are paid at the daily wage / 8 * 3 per hour and are fully taxable.
                ' For example, 400 / 8 * 3 * 2 hours = 300 is added to PGR1.
                If .ITEM("11").Capturado = True Then

                    .ITEM("11").Total = (mTRABAJADOR.SueldoDiario / 8 * 3) * .ITEM("11").Cap1

                    .ITEM("PGR1").Total = .ITEM("PGR1").Total + .ITEM("11").Total

                    .ITEM("11").Exento = 0
                    .ITEM("11").Gravado = .ITEM("11").Total - .ITEM("11").Exento

                End If

                '-----------------------------------------------------

                If .ITEM("17").Capturado = True Then
                    ' Concept 17 pays twice the daily wage per captured unit. Its half-exempt test
                    ' counts the EX10 already granted against the same cap. With cap 1000 and EX10
                    ' at 400, a total of 800 gives 400 + 400 <= 1000, so 400 is exempt. With EX10
                    ' at 700 the exempt part drops to 300, and 500 goes to PGR1.
                    SueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    ToperSueldoMinimo = SueldoMinimo * 5 * Tope

                    .ITEM("17").Total = (mTRABAJADOR.SueldoDiario * 2) * .ITEM("17").Cap1

                    If mTRABAJADOR.SueldoDiario <= SueldoMinimo Then
                        .ITEM("EX17").Total = .ITEM("17").Total
                        .ITEM("17").Exento = .ITEM("17").Total
                        .ITEM("17").Gravado = .ITEM("17").Total - .ITEM("17").Exento
                    ElseIf (.ITEM("17").Total / 2) + .ITEM("EX10").Total <= ToperSueldoMinimo Then
                        .ITEM("EX17").Total = .ITEM("17").Total / 2
                        .ITEM("PGR1").Total = .ITEM("PGR1").Total + (.ITEM("17").Total / 2)
                        .ITEM("17").Exento = .ITEM("17").Total / 2
                        .ITEM("17").Gravado = .ITEM("17").Total - .ITEM("17").Exento
                    Else
                        .ITEM("EX17").Total = ToperSueldoMinimo - .ITEM("EX10").Total
                        .ITEM("PGR1").Total = .ITEM("PGR1").Total + (.ITEM("17").Total - .ITEM("EX17").Total)
                        .ITEM("17").Exento = ToperSueldoMinimo - .ITEM("EX10").Total
                        .ITEM("17").Gravado = .ITEM("17").Total - .ITEM("17").Exento
                    End If
                End If
                '-----------------------------------------------------
                If .ITEM("18").Capturado = True Then
                    ' Concept 18 follows the same rule as 17, but the room left under the cap
                    ' subtracts both EX10 and EX17. With cap 1000, EX10 at 400 and EX17 at 400,
                    ' only 200 of an 18 total of 800 is exempt, and 600 goes to PGR1.
                    SueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    ToperSueldoMinimo = SueldoMinimo * 5 * Tope

                    .ITEM("18").Total = (mTRABAJADOR.SueldoDiario * 2) * .ITEM("18").Cap1

                    If mTRABAJADOR.SueldoDiario <= SueldoMinimo Then
                        .ITEM("EX18").Total = .ITEM("18").Total
                        .ITEM("18").Exento = .ITEM("18").Total
                        .ITEM("18").Gravado = .ITEM("18").Total - .ITEM("18").Exento
                    ElseIf (.ITEM("18").Total / 2) + .ITEM("EX10").Total + .ITEM("EX17").Total <= ToperSueldoMinimo Then
                        .ITEM("EX18").Total = .ITEM("18").Total / 2
                        .ITEM("PGR1").Total = .ITEM("PGR1").Total + (.ITEM("18").Total / 2)
                        .ITEM("18").Exento = .ITEM("18").Total / 2
                        .ITEM("18").Gravado = .ITEM("18").Total - .ITEM("18").Exento
                    Else
                        .ITEM("EX18").Total = ToperSueldoMinimo - .ITEM("EX10").Total - .ITEM("EX17").Total
                        .ITEM("PGR1").Total = .ITEM("PGR1").Total + (.ITEM("18").Total - .ITEM("EX18").Total)
                        .ITEM("18").Exento = ToperSueldoMinimo - .ITEM("EX10").Total - .ITEM("EX17").Total
                        .ITEM("18").Gravado = .ITEM("18").Total - .ITEM("18").Exento
                    End If
                End If


                '210921

                .ITEM("EXEN").Total = .ITEM("EXEN").Total + .ITEM("EX10").Total
                ' The exempt parts of 17 and 18 are added to EXEN after EX10, on top of whatever
                ' earlier steps already placed there.
                .ITEM("EXEN").Total = .ITEM("EXEN").Total + .ITEM("EX17").Total
                .ITEM("EXEN").Total = .ITEM("EXEN").Total + .ITEM("EX18").Total

            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function


    '-----------------------------------------------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------------------------------------------
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes proportional vacation pay (20A) and the vacation premium (21). The 21 exemption
        ' cap is 15 times the GetSalarioMinimo_ value, less the EX21 already accumulated this
        ' year. Absence days are counted before the branches because the formula branch subtracts
        ' them from the days worked. 20A is fully taxable into PGR1, and only the taxable excess
        ' of 21 is added there.
        Try
            'VACACIONES PROPORCIONALES EN FINIQUITO-----------------------------------------------------------------

            Dim TopeSalarioMinimo As Double
            Dim DIVac As Double
            Dim DiasVacacionesBase As Integer

            Dim PrimaVacacional As Double
            Dim NominaVac As Double
            Dim xPrima As Double

            Dim DiasVacaciones As Double
            Dim DiasLaborados As Integer
            Dim NewAsu As DataTable

            Dim AnivBaseIng As Date
            Dim Conc20A As CLS_CONCEPTO

            Dim TopeEX21 As Double
            Dim DiasNoLaborados As Integer
            Dim DiasNoLaboradosEsp As Integer

            With mCONCEPTOs
                Dim mTRABAJADOR1 = mTRABAJADOR
                Dim mPERIODO1 As CLS_PERIODO = mPERIODO

                ' The absence window starts on 1 January of the year of FechaBaja, or
                ' on the hire date if that is later. It ends at FechaBaja.
                AnivBaseIng = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                If mFINIQUITO.FechaIngreso >= AnivBaseIng Then
                    AnivBaseIng = mFINIQUITO.FechaIngreso
                End If

                NewAsu = mTRABAJADOR1.GetAusentismos()
                If NewAsu IsNot Nothing Then
                    Dim rowsAsusen() As DataRow
                    ' DataTable.Select expects date literals between # marks in month/day/year
                    ' order, regardless of the machine's culture. That is why the dates are
                    ' formatted MM/dd/yyyy here.
                    rowsAsusen = NewAsu.Select("(fecha_ausentismo>=#" & Format(AnivBaseIng, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))")
                    DiasNoLaborados = rowsAsusen.Length

                    rowsAsusen = NewAsu.Select("(fecha_ausentismo>=#" & Format(AnivBaseIng, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))")
                    DiasNoLaboradosEsp = rowsAsusen.Length

                End If

                ' With a capture, Cap1 is read as days paid at the daily wage, and the days are
                ' also copied to DVAC and to 21.Cap1. Otherwise Cap2 is read as a fixed amount.
                ' The premium is then 20A times f_pvaca percent. For example, 4000 at 25 gives
                ' 1000.
                If .ITEM("20A").Capturado = True Then

                    If .ITEM("20A").Cap1 <> 0 Then
                        .ITEM("20A").Total = .ITEM("20A").Cap1 * mTRABAJADOR1.SueldoDiario
                        .ITEM("DVAC").Total = .ITEM("20A").Cap1
                        .ITEM("21").Cap1 = .ITEM("20A").Cap1
                    ElseIf .ITEM("20A").Cap2 <> 0 Then
                        .ITEM("20A").Total = .ITEM("20A").Cap2
                    Else
                        .ITEM("20A").Total = 0
                    End If

                    .ITEM("PGR1").Total = .ITEM("PGR1").Total + .ITEM("20A").Total

                    .ITEM("20A").Exento = 0
                    .ITEM("20A").Gravado = .ITEM("20A").Total - .ITEM("20A").Exento

                    .ITEM("21").Cap2 = mTRABAJADOR1.f_pvaca
                    .ITEM("21").Total = .ITEM("20A").Total * (mTRABAJADOR1.f_pvaca / 100)

                Else
                    ' For EXTRA settlements the formula branch is skipped, so 20A and 21 keep the
                    ' values they entered with.
                    If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then
                        ' The calculation starts from the stored vacation day balance. The days
                        ' accrued since the last anniversary are then added to it.
                        DiasVacaciones = CLS_TRABAJADORc.GetSaldoDiasVacaciones(mTRABAJADOR1.Clave.Trim)

                        ' The accrual window is reset to the anniversary returned by
                        ' fnUltimoAniversario. If the termination date falls before that
                        ' anniversary, the window moves back one year, so it always ends on
                        ' FechaBaja. The absence counts above still use the January window.
                        AnivBaseIng = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                        If mFINIQUITO.FechaBaja < AnivBaseIng Then
                            AnivBaseIng = DateAdd(DateInterval.Year, -1, AnivBaseIng)
                        End If

                        ' Adding 1 makes both ends inclusive, so 1 January through 31 January
                        ' counts 31 days. A positive Dias_AntiguedadVig replaces this count
                        ' entirely.
                        DiasLaborados = DateDiff(DateInterval.Day, AnivBaseIng, mFINIQUITO.FechaBaja) + 1

                        If mTRABAJADOR1.Dias_AntiguedadVig > 0 Then
                            DiasLaborados = mTRABAJADOR1.Dias_AntiguedadVig
                        End If
                        ' For factor types other than CE, SA, SE and CH, both absence groups are
                        ' subtracted, but only on payroll types 3, 5 and 6. On other payroll types
                        ' nothing is subtracted. For those four factor types only the F/P/X/S
                        ' group is subtracted, on every payroll type.
                        If mTRABAJADOR1.TipoFactor <> "CE" And mTRABAJADOR1.TipoFactor <> "SA" And mTRABAJADOR1.TipoFactor <> "SE" And mTRABAJADOR1.TipoFactor <> "CH" Then

                            If mPERIODO1.TipoNomina = "3" Or _
                               mPERIODO1.TipoNomina = "5" Or _
                               mPERIODO1.TipoNomina = "6" Then
                                DiasLaborados = DiasLaborados - (DiasNoLaborados + DiasNoLaboradosEsp)
                            End If
                        Else
                            DiasLaborados = DiasLaborados - DiasNoLaborados
                        End If

                        ' Days accrue at PrestacionVacaciones / 365 per day worked. For example,
                        ' 12 days of entitlement and 200 days worked add 12 / 365 * 200, about
                        ' 6.58 days, to the balance. The resulting days times the daily wage give
                        ' the 20A amount.
                        DIVac = mTRABAJADOR1.PrestacionVacaciones / 365

                        DiasVacaciones = DiasVacaciones
                        DiasVacaciones = DiasVacaciones + (DIVac * DiasLaborados)

                        NominaVac = DiasVacaciones * mTRABAJADOR1.SueldoDiario
                        xPrima = (NominaVac + .ITEM("20A").Total) * (mTRABAJADOR1.PrestacionPrimaVacacional / 100)

                        ' DVAC receives the total vacation days, balance plus accrual. Later steps
                        ' that add DVIG and DVAC, such as the voucher calculation, read this
                        ' value.
                        .ITEM("DVAC").Total = DiasVacaciones

                        .ITEM("20A").Cap1 = DiasVacaciones
                        .ITEM("20A").Total = NominaVac


                        Conc20A = .ITEM("PGR1")
                        ' All of the vacation pay goes into PGR1 because 20A has no exempt part.
                        Conc20A.Total = Conc20A.Total + NominaVac


                        .ITEM("20A").Exento = 0
                        .ITEM("20A").Gravado = .ITEM("20A").Total - .ITEM("20A").Exento

                        ' The premium rates use four sources. A captured Cap1 is read as days at
                        ' f_pvaca percent. A captured Cap2 is read as a percentage applied to the
                        ' computed days. A captured Cap3 is a fixed amount. Without a capture, the
                        ' computed days are used at f_pvaca. For example, 6.58 days at a daily
                        ' wage of 300 and 25 percent give 493.50.
                        If .ITEM("21").Capturado = True Then
                            If .ITEM("21").Cap1 <> 0 Then
                                .ITEM("21").Total = .ITEM("21").Cap1 * mTRABAJADOR1.SueldoDiario * (mTRABAJADOR1.f_pvaca / 100)
                                .ITEM("21").Cap2 = mTRABAJADOR1.f_pvaca
                            ElseIf .ITEM("21").Cap2 <> 0 Then
                                .ITEM("21").Total = DiasVacaciones * mTRABAJADOR1.SueldoDiario * (.ITEM("21").Cap2 / 100)
                            ElseIf .ITEM("21").Cap3 <> 0 Then
                                .ITEM("21").Total = .ITEM("21").Cap3
                            End If
                        Else
                            .ITEM("21").Cap1 = DiasVacaciones
                            .ITEM("21").Cap2 = mTRABAJADOR1.f_pvaca
                            .ITEM("21").Total = DiasVacaciones * mTRABAJADOR1.SueldoDiario * (mTRABAJADOR1.f_pvaca / 100)
                        End If
                    End If
                End If

                ' The exemption split runs only for a positive premium. A zero or negative 21
                ' leaves EX21 and PGR1 untouched.
                If .ITEM("21").Total > 0 Then

                    ' The yearly cap is 15 times the GetSalarioMinimo_ value. For example, 200
                    ' gives 3000.
                    TopeSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR1, mPERIODO1) * 15

                    '210921   
                    If mANUALES IsNot Nothing Then
                        Conc20A = mANUALES.ITEM("EX21")
                        ' In the first period of the year the whole cap is available. Otherwise
                        ' the EX21 accumulated this year is subtracted, with a floor of 0. For
                        ' example, a cap of 3000 with 2500 already used leaves 500. A premium of
                        ' 800 then gives 500 exempt and 300 to PGR1.
                        If mPERIODO1.IsAnioInicio Then
                            TopeEX21 = TopeSalarioMinimo
                        Else
                            TopeEX21 = TopeSalarioMinimo - Conc20A.AcumuladoAnual
                        End If

                        If TopeEX21 < 0 Then TopeEX21 = 0

                        If TopeEX21 > .ITEM("21").Total Then
                            .ITEM("EX21").Total = .ITEM("21").Total
                            .ITEM("21").Exento = .ITEM("21").Total
                            .ITEM("21").Gravado = .ITEM("21").Total - .ITEM("21").Exento
                        Else
                            .ITEM("EX21").Total = TopeEX21
                            .ITEM("PGR1").Total = .ITEM("PGR1").Total + (.ITEM("21").Total - TopeEX21)

                            .ITEM("21").Exento = TopeEX21
                            .ITEM("21").Gravado = .ITEM("21").Total - .ITEM("21").Exento
                        End If

                    Else
                        ' Without annual data there is no year-to-date reduction, so each call may
                        ' exempt up to the full 15-times cap.
                        If .ITEM("21").Total > TopeSalarioMinimo Then
                            .ITEM("EX21").Total = TopeSalarioMinimo
                            .ITEM("PGR1").Total = .ITEM("PGR1").Total + (.ITEM("21").Total - TopeSalarioMinimo)

                            .ITEM("21").Exento = TopeSalarioMinimo
                            .ITEM("21").Gravado = .ITEM("21").Total - .ITEM("21").Exento
                        Else
                            .ITEM("EX21").Total = .ITEM("21").Total
                            .ITEM("21").Exento = .ITEM("21").Total
                            .ITEM("21").Gravado = .ITEM("21").Total - .ITEM("21").Exento
                        End If
                    End If


                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the vacation premium (21) on its own. A captured premium is split against 15 times
    ''' the GetSalarioMinimo_ value, with no year-to-date reduction, and its taxable excess goes to
    ''' PGR1. Uncaptured premiums on non-EXTRA settlements are handed to the inherited proportional
    ''' premium routine together with the annual collection.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODO1 As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOANUALES = mCONCEPTOSANUALES

                If .ITEM("21").Capturado = True Then
                    ' A captured Cap1 is read as days, paid at the daily wage and f_pvaca percent,
                    ' and Cap2 records the percentage used. A captured Cap3 is a fixed amount.
                    If .ITEM("21").Cap1 <> 0 Then
                        .ITEM("21").Total = .ITEM("21").Cap1 * mTRABAJADOR1.SueldoDiario * (mTRABAJADOR1.f_pvaca / 100)
                        .ITEM("21").Cap2 = mTRABAJADOR1.f_pvaca
                    ElseIf .ITEM("21").Cap2 <> 0 Then
                        .ITEM("21").Total = .ITEM("21").Cap1 * mTRABAJADOR1.SueldoDiario * (.ITEM("21").Cap2 / 100)
                    ElseIf .ITEM("21").Cap3 <> 0 Then
                        .ITEM("21").Total = .ITEM("21").Cap3
                    End If

                    ' For example, with the GetSalarioMinimo_ value at 200 the cap is 3000. A
                    ' premium of 3500 then gives 3000 exempt and 500 added to PGR1.
                    Dim TopeEX21 As Double = GetSalarioMinimo_(mTRABAJADOR1, mPERIODO1) * 15

                    If .ITEM("21").Total > TopeEX21 Then
                        .ITEM("EX21").Total = TopeEX21
                        .ITEM("PGR1").Total = .ITEM("PGR1").Total + (.ITEM("21").Total - TopeEX21)
                        .ITEM("21").Exento = TopeEX21
                        .ITEM("21").Gravado = .ITEM("21").Total - .ITEM("21").Exento
                    Else
                        .ITEM("EX21").Total = .ITEM("21").Total
                        .ITEM("21").Exento = .ITEM("21").Total
                        .ITEM("21").Gravado = .ITEM("21").Total - .ITEM("21").Exento
                    End If

                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then

                        If .ITEM("21").Capturado = True Then
                            .ITEM("21").Cap2 = mTRABAJADOR1.f_pvaca
                            Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR1, mPERIODO1, mCONCEPTOS, mCONCEPTOANUALES)
                        Else
                            Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR1, mPERIODO1, mCONCEPTOS, mCONCEPTOANUALES)
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the proportional year-end bonus (30). The exempt part is capped at 30 times the
    ''' GetSalarioMinimo_ value, less the EX30 accumulated this year. The taxable excess goes to
    ''' PGR2 rather than PGR1. The annual collection is read without a Nothing check, so a missing
    ''' one ends the method after Total is set and before the split.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try
            'AGUINALDO PROPORCIONAL FINIQUITO -----------------------------
            With mCONCEPTOS
                ' A captured Cap1 is read as days at the daily wage, and Cap2 as a fixed amount.
                ' If neither is nonzero, the bonus is 0.
                If .ITEM("30").Capturado = True Then

                    If .ITEM("30").Cap1 <> 0 Then
                        .ITEM("30").Total = .ITEM("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .ITEM("30").Cap2 <> 0 Then
                        .ITEM("30").Total = .ITEM("30").Cap2
                    Else
                        .ITEM("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then

                        'CALCULO ORIGINAL
                        Dim DiasNoLaborados As Integer
                        Dim DiasNoLaboradosEsp As Integer
                        Dim DiasLaborados As Integer
                        Dim AnivBaseIng As Date
                        Dim DIAg As Double
                        Dim NewAsu As DataTable
                        Dim DiasAguinaldo As Integer


                        ' This uses the same window as vacations: 1 January of the year of
                        ' FechaBaja, or the hire date if later, through FechaBaja inclusive.
                        AnivBaseIng = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                        If mFINIQUITO.FechaIngreso >= AnivBaseIng Then
                            AnivBaseIng = mFINIQUITO.FechaIngreso
                        End If

                        NewAsu = mTRABAJADOR.GetAusentismos()
                        If NewAsu IsNot Nothing Then
                            Dim rowsAsusen() As DataRow
                            rowsAsusen = NewAsu.Select("(fecha_ausentismo>=#" & Format(AnivBaseIng, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))")
                            DiasNoLaborados = rowsAsusen.Length
                        End If

                        ' The count is inclusive of both ends of the window. A positive
                        ' Dias_AntiguedadVig replaces it before absences are subtracted.
                        DiasLaborados = DateDiff(DateInterval.Day, AnivBaseIng, mFINIQUITO.FechaBaja) + 1

                        If mTRABAJADOR.Dias_AntiguedadVig > 0 Then
                            DiasLaborados = mTRABAJADOR.Dias_AntiguedadVig
                        End If

                        DiasLaborados = DiasLaborados - DiasNoLaborados

                        ' Bonus days accrue at PrestacionAguinaldo / 365 per day worked. For
                        ' example, 15 days of entitlement and 146 days worked give 6 bonus days.
                        ' At a daily wage of 300 that pays 1800, and Cap1 keeps the 6.
                        DIAg = mTRABAJADOR.PrestacionAguinaldo / 365
                        DiasAguinaldo = DiasLaborados
                        .ITEM("30").Cap1 = DIAg * DiasAguinaldo
                        .ITEM("30").Total = DIAg * DiasAguinaldo * mTRABAJADOR.SueldoDiario
                    End If
                End If


                Dim TopeSMin As Double
                ' For example, a GetSalarioMinimo_ value of 200 gives a cap of 6000. With 1000
                ' already exempt this year, 5000 remains. A bonus of 7000 then gives 5000 exempt
                ' and 2000 to PGR2. A negative remainder is raised to 0.
                TopeSMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                '210921
                TopeSMin = TopeSMin - mANUALES.ITEM("EX30").AcumuladoAnual

                TopeSMin = IIf(TopeSMin < 0, 0, TopeSMin)

                If .ITEM("30").Total > TopeSMin Then

                    .ITEM("EX30").Total = TopeSMin
                    .ITEM("PGR2").Total = .ITEM("PGR2").Total + (.ITEM("30").Total - .ITEM("EX30").Total)

                    .ITEM("30").Exento = TopeSMin
                    .ITEM("30").Gravado = .ITEM("30").Total - .ITEM("30").Exento
                Else
                    ' Under the cap the whole bonus is exempt, and the amount added to PGR2 is
                    ' zero.
                    .ITEM("EX30").Total = .ITEM("30").Total
                    .ITEM("PGR2").Total = .ITEM("PGR2").Total + (.ITEM("30").Total - .ITEM("EX30").Total)

                    .ITEM("30").Exento = .ITEM("30").Total
                    .ITEM("30").Gravado = .ITEM("30").Total - .ITEM("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    '--
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        ' Computes the indemnity (32); its exempt and taxable split is set later by
        ' c_EXENTOS_INDEMNIZACION_. Captured values apply unless the settlement key is F05.
        ' Otherwise the first nonzero settlement field is used, in this order: AntiguedadMonto,
        ' IndemnizacionMeses, IndeminizacionDias, AntiguedadDias. For F05 the same sources are
        ' priced at the captured Cap3 per day instead of the daily wage.
        Try
            'INDEMNIZACIÓN ----------------------------------------------------------
            With mCONCEPTOs.ITEM("32")
                If .Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' In the captured branch Cap1 is read as days at the daily wage, while Cap2
                    ' and Cap3 are fixed amounts.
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

                        ' A given amount is used as is, and the day count is derived by dividing
                        ' it by the daily wage. For example, 9000 at 300 gives 30 days. If every
                        ' source field is zero, Cap1 and Total keep the values they entered with.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then

                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto

                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then

                            ' When IndemnizacionMeses is nonzero, the day count is AntiguedadMeses
                            ' times 30. For example, 3 gives 90 days at the daily wage.
                            .Cap1 = mFINIQUITO.AntiguedadMeses * 30
                            .Total = (mFINIQUITO.AntiguedadMeses * 30) * mTRABAJADOR.SueldoDiario

                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then

                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario

                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then

                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario

                        End If

                    Else


                        ' Under F05 the per-day price comes from the concept's own Cap3. The day
                        ' count for a given amount is therefore amount / Cap3. For example, 9000
                        ' with Cap3 at 450 gives 20 days.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then

                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto

                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then

                            .Cap1 = mFINIQUITO.AntiguedadMeses * 30
                            .Total = (mFINIQUITO.AntiguedadMeses * 30) * .Cap3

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
    End Function


    ''' <summary>
    ''' Computes concept 32A and adds its whole Total to PGR3. It is marked as fully taxable here,
    ''' and c_EXENTOS_INDEMNIZACION_ later replaces its Exento and Gravado.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try
            Dim mCONCEPTOANUALES As CLS_CONCEPTO

            With mCONCEPTOs

                Dim SueldoMinimoTemp As Double
                SueldoMinimoTemp = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                ' In the captured branch Cap1 or Cap2 is taken directly as the amount, not as
                ' days.
                If mCONCEPTOs.ITEM("32A").Capturado = True Then

                    If mCONCEPTOs.ITEM("32A").Cap1 <> 0 Then
                        mCONCEPTOs.ITEM("32A").Total = mCONCEPTOs.ITEM("32A").Cap1
                    ElseIf mCONCEPTOs.ITEM("32A").Cap2 <> 0 Then
                        mCONCEPTOs.ITEM("32A").Total = mCONCEPTOs.ITEM("32A").Cap2
                    Else
                        mCONCEPTOs.ITEM("32A").Total = 0
                    End If

                Else
                    ' (AntiguedadDias / 365) * (Antiguedad * 365) reduces to AntiguedadDias *
                    ' Antiguedad. For example, 20 and 4 give 80 days. At a daily wage of 300 that
                    ' pays 24000.
                    mCONCEPTOs.ITEM("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOs.ITEM("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                End If
                mCONCEPTOANUALES = mCONCEPTOs.ITEM("PGR3")
                mCONCEPTOANUALES.Total = mCONCEPTOANUALES.Total + mCONCEPTOs.ITEM("32A").Total

                mCONCEPTOs.ITEM("32A").Exento = 0
                mCONCEPTOs.ITEM("32A").Gravado = mCONCEPTOs.ITEM("32A").Total - mCONCEPTOs.ITEM("32A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function


    '---
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Concept 32B only takes captured amounts, Cap1 first and then Cap2. When it is not
        ' captured, its Total is left as it came in. Whatever Total holds is added to PGR2 and
        ' treated as fully taxable.
        Try
            'GRATIFICACIÓN RETIRO ----------------------------------------------------------
            With mCONCEPTOs
                Dim mCONCEPTOANUALES As CLS_CONCEPTO
                If mCONCEPTOs.ITEM("32B").Capturado = True Then

                    If mCONCEPTOs.ITEM("32B").Cap1 <> 0 Then
                        mCONCEPTOs.ITEM("32B").Total = mCONCEPTOs.ITEM("32B").Cap1
                    ElseIf mCONCEPTOs.ITEM("32B").Cap2 <> 0 Then
                        mCONCEPTOs.ITEM("32B").Total = mCONCEPTOs.ITEM("32B").Cap2
                    Else
                        mCONCEPTOs.ITEM("32B").Total = 0
                    End If

                End If

                mCONCEPTOANUALES = mCONCEPTOs.ITEM("PGR2")
                mCONCEPTOANUALES.Total = mCONCEPTOANUALES.Total + mCONCEPTOs.ITEM("32B").Total

                mCONCEPTOs.ITEM("32B").Exento = 0
                mCONCEPTOs.ITEM("32B").Gravado = mCONCEPTOs.ITEM("32B").Total - mCONCEPTOs.ITEM("32B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the seniority premium (33). The daily rate is capped at twice the GetSalarioMinimo_
    ''' value, and the exempt split is left to c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try
            'PRIMA DE ANTIGUEDAD ----------------------------------------------------------
            Dim UMA As Double

            UMA = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            If mCONCEPTOs.ITEM("33").Capturado = True Then

                If mCONCEPTOs.ITEM("33").Cap1 <> 0 Then

                    ' For example, with that value at 200 and a daily wage of 500, the rate is
                    ' capped at 400. A Cap1 of 15 days then gives 6000. A wage of 350 is under the
                    ' 400 cap and is used as is.
                    If mTRABAJADOR.SueldoDiario > (UMA * 2) Then
                        mCONCEPTOs.ITEM("33").Total = mCONCEPTOs.ITEM("33").Cap1 * (UMA * 2)
                    Else
                        mCONCEPTOs.ITEM("33").Total = mCONCEPTOs.ITEM("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf mCONCEPTOs.ITEM("33").Cap2 <> 0 Then
                    mCONCEPTOs.ITEM("33").Total = mCONCEPTOs.ITEM("33").Cap2
                Else
                    mCONCEPTOs.ITEM("33").Total = 0
                End If
            Else
                ' Without a capture, the premium applies only from an Antiguedad of 15 upward;
                ' below that, 33 is left untouched. The Total is rate * PrimaAntiguedad *
                ' Antiguedad. For example, 400 * 12 * 16 = 76800. Cap1 stores PrimaAntiguedad, not
                ' the full day count.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    '210921
                    If mTRABAJADOR.SueldoDiario > (UMA * 2) Then
                        mCONCEPTOs.ITEM("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOs.ITEM("33").Total = (UMA * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else
                        mCONCEPTOs.ITEM("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOs.ITEM("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    'DEDUCCIONES -----------------------------------------------------------------

    '---
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' Settles the worker's savings fund (44) as a fully exempt amount. The amount is either
        ' captured or taken from the 54 balance plus this period's 42. This method sets EX44, and
        ' p_44A_LiquidacionFondoAhorroEmpresa then adds to it in its uncaptured branch, so this
        ' one must run first.
        Try
            'FONDO DE AHORRO POR TRABAJADOR ----------------------------------------------------------

            With mCONCEPTOs.ITEM("44")
                If .Capturado = True Then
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

                    mCONCEPTOs.ITEM("EX44").Total = .Exento
                Else
                    ' With no 54 balance, the existing Total and Exento are kept and 42 is still
                    ' added. For example, a balance of 5000 plus 500 from 42 gives 5500, all
                    ' exempt.
                    If mSALDOS.ITEM("54") IsNot Nothing Then
                        .Total = mSALDOS.ITEM("54").Saldo
                        .Exento = mSALDOS.ITEM("54").Saldo
                    End If

                    .Total = .Total + mCONCEPTOs.ITEM("42").Total
                    .Exento = .Exento + mCONCEPTOs.ITEM("42").Total

                    mCONCEPTOs.ITEM("EX44").Total = .Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Settles the company savings fund (44A) the same way, from the 54A balance. In the uncaptured
    ''' branch its exempt amount is added to the EX44 left by concept 44. The captured branch
    ''' assigns EX44 instead of adding to it.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                             ByVal mPERIODO As CLS_PERIODO, _
                                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            'FONDO DE AHORRO POR EMPRESA ----------------------------------------------------------

            With mCONCEPTOs.ITEM("44A")
                If .Capturado = True Then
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

                    mCONCEPTOs.ITEM("EX44").Total = .Exento
                Else
                    If mSALDOS.ITEM("54A") IsNot Nothing Then
                        .Total = mSALDOS.ITEM("54A").Saldo
                        .Exento = mSALDOS.ITEM("54A").Saldo
                    End If

                    .Total = .Total + mCONCEPTOs.ITEM("42").Total
                    .Exento = .Exento + mCONCEPTOs.ITEM("42").Total

                    mCONCEPTOs.ITEM("EX44").Total = mCONCEPTOs.ITEM("EX44").Total + .Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes grocery vouchers (45) as the daily wage times the days paid times a configured
    ''' factor. The amount is capped at 30 times the GetSalarioMinimo_ value and then rounded to a
    ''' whole amount. The part up to the cap is exempt and goes to EX49 and EXEN, and the rest is
    ''' taxable in PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            'FINIQUITO ----------------------------------------------------------
            With mCONCEPTOs
                Dim mPERIODOC As CLS_PERIODO = mPERIODO
                Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR

                Dim UMA As Double
                Dim DiasVig As Integer
                Dim SueldoMinimo As Double
                Dim DiasPeriodo As Double
                Dim SueldoMinimoMonto As Double
                Dim TopeSueldoMinimo As Double

                Dim TopeEXEN As Double

                ' DVIG and DVAC must already be final, because p_20A_VacacionesProporcion rewrites
                ' DVAC. Storing the sum in an Integer rounds it to whole days, and .5 goes to the
                ' even number.
                DiasVig = .ITEM("DVIG").Total + .ITEM("DVAC").Total
                SueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                ' The cap is rounded to a whole amount. For example, 207.45 * 30 = 6223.5 rounds
                ' to 6224 under the default rounding to even.
                TopeSueldoMinimo = (SueldoMinimo * 30)
                TopeSueldoMinimo = Math.Round(TopeSueldoMinimo, 0)
                UMA = 0

                .ITEM("45").Total = 0
                ' A captured Cap1 is the voucher amount itself. Otherwise a worker type starting
                ' with S uses ValesDespensaSp and any other type uses ValesDespensaCp. For
                ' example, 300 * 15 days * 0.1 = 450.
                If .ITEM("45").Capturado = True Then
                    UMA = .ITEM("45").Cap1
                Else
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        SueldoMinimoMonto = gPARAMS02.ValesDespensaSp
                        UMA = (mTRABAJADOR.SueldoDiario * DiasVig) * SueldoMinimoMonto
                    Else
                        SueldoMinimoMonto = gPARAMS02.ValesDespensaCp
                        UMA = (mTRABAJADOR.SueldoDiario * DiasVig) * SueldoMinimoMonto
                    End If
                End If

                If UMA > TopeSueldoMinimo Then
                    UMA = TopeSueldoMinimo
                End If


                ' Rounds to a whole amount, with an exact half going down. So 450.5 becomes 450,
                ' while 450.51 becomes 451.
                If UMA - Decimal.Truncate(UMA) > 0.5 Then
                    UMA = Decimal.Truncate(UMA) + 1
                Else
                    UMA = Decimal.Truncate(UMA)
                End If

                .ITEM("45").Total = UMA

                ' The amount was capped before rounding and the cap is a whole number, so it
                ' cannot exceed the cap here. The whole voucher is therefore exempt, and the
                ' taxable part added to PGR1 is zero.
                TopeEXEN = IIf(.ITEM("45").Total <= TopeSueldoMinimo, .ITEM("45").Total, TopeSueldoMinimo)

                .ITEM("EX49").Total = TopeEXEN
                .ITEM("EXEN").Total = .ITEM("EXEN").Total + .ITEM("EX49").Total
                .ITEM("PGR1").Total = .ITEM("PGR1").Total + (.ITEM("45").Total - .ITEM("EX49").Total)
                ' The exempt split is written to concept 45, where the amount itself is.
                .ITEM("45").Exento = TopeEXEN
                .ITEM("45").Gravado = .ITEM("45").Total - .ITEM("45").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    '---
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' Pays out the savings box (49Y) from captured values, or else from balance 64. No exempt
        ' or taxable split is made here.
        Try
            'LIQUIDACION CAJA DE AHORRO ----------------------------------------------------------
            With mCONCEPTOs.ITEM("49Y")
                Dim mCONCEPTOc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOs
                If .Capturado = True Then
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
                    ' The amount comes from the 64 balance, so that is the balance checked for
                    ' existence.
                    If mSALDOS.ITEM("64") IsNot Nothing Then
                        .Total = mSALDOS.ITEM("64").Saldo
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    '---
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' Concept 49Z is only set from captured values, Cap1 first, then Cap2, then Cap3. When it
        ' is not captured, its Total is left as it came in.
        Try

            'INTERESES CAJA DE AHORRO ----------------------------------------------------------

            With mCONCEPTOs.ITEM("49Z")
                Dim mCONCEPTOc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOs

                If .Capturado = True Then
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

    '-------------------------------------------------------


    Public Overridable Function d_51_ISPT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes tax for the run by projecting this run's PGR1 over DiasProyecta days. It looks
        ' up the tax tables for that base and scales the tax and credit back to the days paid. A
        ' positive difference becomes 51 and a negative one becomes 51A. ProcesarCalculoFiniquito
        ' calls the monthly variant below rather than this one.
        Try
            'ISR  --------------------------------------------------

            With mCONCEPTOs
                Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODOc As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOs
                Dim mCONCEPTOANUALESc As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim Base As Double
                Dim SubsidioNom As Double
                Dim Compensacion As Double
                Dim DiasPeriodo As Double
                Dim AcuNoImss As Double
                Dim AcuNoImssAcu As Double
                Dim AcuNoImssProyecta As Double

                Dim AcumuladoIMSS As Double
                Dim AcumuladoIMSSTD As Double
                Dim Factor As Double

                Dim SDFact As Double
                Dim DIST As Double
                Dim DiasProyecta As Double


                Dim ImpMen As Double
                Dim CredMen As Double
                Dim SubsidioMen As Double
                Dim ISRiAplicar As Double
                Dim ImpFav As Double

                Dim Tabla112 As DataTable
                Dim Tabla113 As CLS_TABLAS_IMPUESTOS
                Dim Tabla114 As CLS_TABLAS_IMPUESTOS
                Dim Tabla115 As CLS_TABLAS_IMPUESTOS

                Dim LimiteInf As Double
                Dim CuotaFija As Double
                Dim Exce As Double
                Dim ISRMarginal As Double

                Dim DIAS As Double
                Dim DTRA As Double
                Dim DTRAACT As Double

                DiasProyecta = gPARAMS02.DiasProyecta

                ' DIAS adds the days-worked, vacation and pending-day Totals of this run, which
                ' are the days the tax and credit are scaled back to.
                DIAS = .ITEM("DVIG").Total + _
                           .ITEM("DVAC").Total + _
                           .ITEM("DPEND").Total

                DTRA = mANUALES.ITEM("DVIG").AcumuladoMensual + _
                           mANUALES.ITEM("DVAC").AcumuladoMensual + _
                           mANUALES.ITEM("DPEND").AcumuladoMensual

                DTRAACT = DIAS + DTRA

                ' At month end the base is the month's accumulated PGR1 plus this run's, with no
                ' projection. Otherwise PGR1 is projected. For example, 3000 over 10 days with
                ' DiasProyecta at 30.4 gives 9120. With no days the base is 0.
                If mPERIODOc.IsMesFin = True Then
                    Base = mANUALES.ITEM("PGR1").AcumuladoMensual + .ITEM("PGR1").Total
                ElseIf DIAS > 0 Then
                    Base = .ITEM("PGR1").Total / DIAS * DiasProyecta
                Else
                    Base = 0
                End If

                ' A nonzero capture on PGR1 replaces its Total, and the base is projected again by
                ' days, even at month end.
                If .ITEM("PGR1").Cap1 <> 0 Then
                    .ITEM("PGR1").Total = .ITEM("PGR1").Cap1
                    Base = .ITEM("PGR1").Total / DIAS * DiasProyecta
                ElseIf .ITEM("PGR1").Cap2 <> 0 Then
                    .ITEM("PGR1").Total = .ITEM("PGR1").Cap2
                    Base = .ITEM("PGR1").Total / DIAS * DiasProyecta
                ElseIf .ITEM("PGR1").Cap3 <> 0 Then
                    .ITEM("PGR1").Total = .ITEM("PGR1").Cap3
                    Base = .ITEM("PGR1").Total / DIAS * DiasProyecta
                End If

                Tabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Base)
                Tabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Base)
                Tabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Base)

                LimiteInf = Tabla113.LimiteInferior
                CuotaFija = Tabla113.CuotaFija
                Exce = Tabla113.Excedente / 100

                ' The tax is (base − lower limit) × rate + fixed fee, with the table's Excedente
                ' read as a percentage. For example, a base of 9120, limit 8000, 20 percent and a
                ' fee of 600 give 824. Scaled back, 824 / 30.4 * 10 is about 271.05.
                ISRMarginal = (Base - LimiteInf) * (Exce) + CuotaFija
                .ITEM("IMP1").Total = (ISRMarginal / DiasProyecta) * DIAS

                ' CAMBIO PARA CAPTURA
                If .ITEM("IMP1").Capturado = True Then
                    If .ITEM("IMP1").Cap1 <> 0 Then
                        .ITEM("IMP1").Total = .ITEM("IMP1").Cap1
                    ElseIf .ITEM("IMP1").Cap2 <> 0 Then
                        .ITEM("IMP1").Total = .ITEM("IMP1").Cap2
                    ElseIf .ITEM("IMP1").Cap3 <> 0 Then
                        .ITEM("IMP1").Total = .ITEM("IMP1").Cap3
                    End If
                End If

                ' SUBS is zeroed, so only CRED offsets the tax in this variant.
                .ITEM("SUBS").Total = 0

                ' The credit is the CuotaFija of table 115, scaled back to the days paid like the
                ' tax. A nonzero Cap on CRED replaces it even when CRED is not marked as captured.
                SDFact = Tabla115.CuotaFija
                .ITEM("CRED").Total = (SDFact / DiasProyecta) * DIAS

                If .ITEM("CRED").Cap1 <> 0 Then
                    .ITEM("CRED").Total = .ITEM("CRED").Cap1
                ElseIf .ITEM("CRED").Cap2 <> 0 Then
                    .ITEM("CRED").Total = .ITEM("CRED").Cap2
                ElseIf .ITEM("CRED").Cap3 <> 0 Then
                    .ITEM("CRED").Total = .ITEM("CRED").Cap3
                End If

                ' The difference goes to 51 when it is positive. Otherwise 51A keeps the negative
                ' value. For example, 271.05 − 300 gives 51A = −28.95.
                DIST = .ITEM("IMP1").Total - (.ITEM("SUBS").Total + .ITEM("CRED").Total)

                If DIST > 0 Then
                    .ITEM("51").Total = DIST
                    .ITEM("51A").Total = 0
                Else
                    .ITEM("51").Total = 0
                    .ITEM("51A").Total = DIST
                End If
                '------
                If .ITEM("51").Capturado = True Then
                    If .ITEM("51").Cap1 <> 0 Then
                        .ITEM("51").Total = .ITEM("51").Cap1
                    ElseIf .ITEM("51").Cap2 <> 0 Then
                        .ITEM("51").Total = .ITEM("51").Cap2
                    ElseIf .ITEM("51").Cap3 <> 0 Then
                        .ITEM("51").Total = .ITEM("51").Cap3
                    End If
                End If

                ' Like CRED, 51A takes any nonzero Cap without checking Capturado. Concept 51 only
                ' does so when it is captured.
                If .ITEM("51A").Cap1 <> 0 Then
                    .ITEM("51A").Total = .ITEM("51A").Cap1
                ElseIf .ITEM("51A").Cap2 <> 0 Then
                    .ITEM("51A").Total = .ITEM("51A").Cap2
                ElseIf .ITEM("51A").Cap3 <> 0 Then
                    .ITEM("51A").Total = .ITEM("51A").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_FIN_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes tax on a month-to-date basis. The base is this run's PGR1 plus the PGR1 already
    ''' accumulated in the month. IMP1 is the table tax on that base less the IMP1 already recorded
    ''' in the month, and CRED is worked out the same way. A negative result is not kept, and
    ''' captured values are applied last. ProcesarCalculoFiniquito uses this variant.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'ISR  --------------------------------------------------

            With mCONCEPTOs
                Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODOc As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOs
                Dim mCONCEPTOANUALESc As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim Base As Double
                Dim SubsidioNom As Double
                Dim Compensacion As Double
                Dim DiasPeriodo As Double

                Dim AcumuladoIMSS As Double
                Dim AcumuladoIMSSTD As Double
                Dim Factor As Double

                Dim SDFact As Double
                Dim DIST As Double
                Dim DiasProyecta As Double
                Dim PeriodosFaltantesMes As Integer

                Dim ImpMen As Double
                Dim CredMen As Double
                Dim SubsidioMen As Double
                Dim ISRiAplicar As Double
                Dim ImpFav As Double


                Dim TablaISR As CLS_TABLAS_IMPUESTOS
                Dim Tabla113 As CLS_TABLAS_IMPUESTOS
                Dim Tabla114 As CLS_TABLAS_IMPUESTOS
                Dim Tabla115 As CLS_TABLAS_IMPUESTOS

                '---------------------------------------

                Dim LimiteInf As Double
                Dim CuotaFija As Double
                Dim Exce As Double
                Dim ISRMarginal As Double

                PeriodosFaltantesMes = mPERIODOc.SecuenciasMes - mPERIODOc.SecuenciaActual + 1

                If PeriodosFaltantesMes <= 0 Then
                    PeriodosFaltantesMes = 1
                End If

                If .ITEM("PGR1").Capturado = True Then

                    ' A captured PGR1 replaces this run's Total, and the month's accumulation is
                    ' not added to the base.
                    .ITEM("PGR1").Total = .ITEM("PGR1").Cap1
                    Base = .ITEM("PGR1").Total

                Else
                    'Toma en cuenta lo acumulado en el mes
                    Base = .ITEM("PGR1").Total + mANUALES.ITEM("PGR1").AcumuladoMensual
                End If

                TablaISR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Base)
                Tabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Base)
                Tabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Base)

                If .ITEM("IMP1").Capturado = True Then
                    .ITEM("IMP1").Total = .ITEM("IMP1").Cap1
                Else

                    LimiteInf = TablaISR.LimiteInferior
                    CuotaFija = TablaISR.CuotaFija
                    Exce = TablaISR.Excedente / 100

                    ISRMarginal = (Base - LimiteInf) * (Exce) + CuotaFija
                    ' The tax on the month-to-date base minus what the month already recorded
                    ' gives this run's share. For example, a table tax of 2500 with 1800 already
                    ' recorded leaves 700.
                    .ITEM("IMP1").Total = ISRMarginal - mANUALES.ITEM("IMP1").AcumuladoMensual
                End If

                If .ITEM("CRED").Capturado = True Then
                    .ITEM("CRED").Total = .ITEM("CRED").Cap1
                Else

                    SDFact = Tabla115.CuotaFija
                    .ITEM("CRED").Total = SDFact - mANUALES.ITEM("CRED").AcumuladoMensual
                End If


                DIST = .ITEM("IMP1").Total - .ITEM("CRED").Total
                If DIST > 0 Then
                    .ITEM("51").Total = DIST
                    .ITEM("51A").Total = 0
                Else
                    .ITEM("51").Total = 0
                    .ITEM("51A").Total = DIST
                End If

                ' A negative difference is cleared. Both 51 and 51A end at 0, and CRED is lowered
                ' to IMP1 so the net is zero. For example, IMP1 of 200 and CRED of 350 give −150,
                ' so CRED becomes 200.
                If .ITEM("51A").Total <> 0 Then
                    .ITEM("51").Total = 0
                    .ITEM("51A").Total = 0
                    .ITEM("CRED").Total = .ITEM("IMP1").Total
                End If

                '-
                If .ITEM("51").Capturado = True Then
                    .ITEM("51").Total = .ITEM("51").Cap1
                    .ITEM("51A").Total = 0
                End If

                ' The captured overrides run after the clearing step, so they take effect. If both
                ' 51 and 51A are captured, 51A is applied second and forces 51 to 0.
                If .ITEM("51A").Capturado = True Then
                    .ITEM("51A").Total = .ITEM("51A").Cap1
                    .ITEM("51").Total = 0
                End If
                If .ITEM("IMP1").Capturado = True Then
                    .ITEM("IMP1").Total = .ITEM("IMP1").Cap1
                End If

                If .ITEM("CRED").Capturado = True Then
                    .ITEM("CRED").Total = .ITEM("CRED").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 53 is either the captured Cap1 or the voucher amount from concept 45. Concept 45
    ''' must therefore be computed first, as ProcesarCalculoFiniquito does with
    ''' p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'VALES DE DESPENSA -----------------------------------------------------------
            With mCONCEPTOs
                Dim mCONCEPTOc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOs
                If .ITEM("53").Capturado = True Then
                    .ITEM("53").Total = .ITEM("53").Cap1
                Else
                    .ITEM("53").Total = .ITEM("45").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function


    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            'DEVOLUCION FONDO DE AHORRO POR TRABAJADOR ----------------------------------------------------------
            Dim TotalAporta As Double

            ' The annual collection must not be Nothing. It provides the 54B already deducted this
            ' year, which is subtracted from the refund.
            TotalAporta = mANUALES.ITEM("54B").AcumuladoAnual
            With mCONCEPTOs.ITEM("54B")
                Dim mCONCEPTOc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOs

                ' Captured values are taken as the amount, Cap1 first, then Cap2, then Cap3.
                ' Without a capture and with no 54 balance, Total is left as it came in.
                If .Capturado = True Then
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
                    If mSALDOS.ITEM("54") IsNot Nothing Then
                        ' The refund is both fund balances plus this period's 42 counted twice
                        ' (once each in 44 and 44A), less the 54B already deducted this year:
                        ' 5000 + 5000 + 500 − 500 = 10000. A missing 54A balance counts
                        ' as 0.
                        .Total = ((mSALDOS.ITEM("54").Saldo + If(mSALDOS.ITEM("54A") Is Nothing, 0, mSALDOS.ITEM("54A").Saldo)) + mCONCEPTOc.ITEM("42").Total * 2) - TotalAporta
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    '---------------
    '--------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------
    ' SECCION DE PAGOS Y DEDUCCIONES AUTOMATICAS

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'INCAPACIDAD ENFERMEDAD GENERAL ---------------------------------------------------------
            With mCONCEPTOs
                Dim donidio As DateTime
                Dim AL As DateTime
                Dim INCAPAC As Integer
                Dim INCAPACACT As Integer
                Dim rowArr() As DataRow
                Dim mSQL As String
                Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODOc As CLS_PERIODO = mPERIODO

                '---
                INCAPAC = 0
                INCAPACACT = 0
                '---
                If .ITEM("DINCAP").Capturado = True Then
                    .ITEM("DINCAP").Total = .ITEM("DINCAP").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then


                        ' TipoCorteIncapacidades "A" counts between the period's cut dates, and
                        ' any other value uses the period's own dates.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            donidio = mPERIODOc.FechaCorteInicial
                            AL = mPERIODOc.FechaCorteFinal
                        Else
                            donidio = mPERIODOc.FechaInicial
                            AL = mPERIODOc.FechaFinal
                        End If

                        ' If the worker's last movement falls inside the window, counting starts
                        ' there. Incapacity before that movement is not counted.
                        If mTRABAJADORc.FechaUltimoMov >= donidio And mTRABAJADORc.FechaUltimoMov <= AL Then
                            donidio = mTRABAJADORc.FechaUltimoMov
                        End If

                        ' Apostrophes in the worker key are doubled so the key cannot end the
                        ' quoted literal inside the Select filter.
                        mSQL = "(cve146='" & mTRABAJADORc.Clave.Trim.Replace("'", "''") & "') " & _
                               "and (fha194>='" & Format(donidio, "dd/MM/yyyy") & "' " & _
                               "and fha194<='" & Format(AL, "dd/MM/yyyy") & "') and (tipo ='I')"
                        rowArr = gdtFALTAS.Select(mSQL)
                        INCAPAC = rowArr.Length

                        ' For categories starting with S, a count of 6 or more becomes exactly 7.
                        ' So 6 and 8 both give 7, while 5 stays 5.
                        If Mid(mPERIODOc.Categoria.Trim, 1, 1) = "S" And INCAPAC >= 6 Then
                            INCAPAC = 7
                        End If

                        .ITEM("DINCAP").Cap1 = INCAPAC
                        .ITEM("DINCAP").Total = INCAPAC

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try

    End Function


    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim INCAPAC As Integer = 0
        ' These are declared before the Try so the Catch can put the worker key into its message.
        Dim mTRABAJADORc As CLS_TRABAJADORc = Nothing

        Try
            'CONCEPTO : 01 SUELDO -------------------------------------------------------
            'PERIODOS PAGADOS----------------------------------------------------------

            mTRABAJADORc = mTRABAJADOR
            Dim mPERIODOc As CLS_PERIODO = mPERIODO

            With mCONCEPTOs

                ' DVIG is taken from Cap1 when Cap1 is nonzero or the concept is captured, so a
                ' capture of 0 yields 0 days.
                If .ITEM("DVIG").Cap1 <> 0 Or .ITEM("DVIG").Capturado = True Then
                    .ITEM("DVIG").Total = .ITEM("DVIG").Cap1
                Else
                    ' Days worked are reduced by the vacation days already in DVAC. With
                    ' PagoConfianza on, at month end and for worker types other than SA, periods
                    ' of 15 or more days with more than 15 days worked pay 15 − DVAC. For example,
                    ' 16 worked and 3 on vacation give 12.
                    If gPARAMS02.PagoConfianza = True Then
                        If mTRABAJADORc.TipoTrabajador.Trim <> "SA" And mPERIODOc.IsMesFin Then
                            If mPERIODOc.Dias >= 15 And mTRABAJADORc.DiasTrabajados > 15 Then
                                .ITEM("DVIG").Total = 15 - .ITEM("DVAC").Total
                            Else
                                .ITEM("DVIG").Total = mTRABAJADORc.DiasTrabajados - .ITEM("DVAC").Total
                            End If

                        Else
                            .ITEM("DVIG").Total = mTRABAJADORc.DiasTrabajados - .ITEM("DVAC").Total
                        End If

                    Else
                        .ITEM("DVIG").Total = mTRABAJADORc.DiasTrabajados - .ITEM("DVAC").Total
                    End If
                End If

                ' The result is floored at 0, so vacation days greater than days worked give 0,
                ' not a negative count.
                If .ITEM("DVIG").Total < 0 Then
                    .ITEM("DVIG").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADORc.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE between the period's cut dates, one day per
    ''' row. The count is stored in DAUS and subtracted from DVIG, with a floor of 0. DVIG must
    ''' already hold its day count when this runs.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Efecto fin de mes
            '******************************************************
            'CONCEPTO : DAUS DIAS POR  AUSENTISMOS -------------------------------------------------------

            'TIPO DE AUSENTISMO

            'F = FALTA INJUSTIFICADA
            'I = INCAPACIDAD EG
            'O = PERMISO SOLIDARIO
            'P = PERMISO CON GOCE DE SUELDO
            'R = RETARDO
            'S = SUSPENDIDO


            Dim mes As Integer
            Dim año As Integer
            Dim AL As Date
            Dim donde As Date
            Dim NewAsu As DataTable
            Dim DIAS As Integer
            Dim mSQL As String
            Dim rowsAsusen() As DataRow
            Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODOc As CLS_PERIODO = mPERIODO

            With mCONCEPTOs

                mes = CInt(mPERIODOc.FechaCorteFinal.Month.ToString) - 1
                año = CInt(mPERIODOc.FechaCorteFinal.Year.ToString)
                If mes <= 0 Then
                    mes = 12
                    año = año - 1
                End If

                donde = New Date(año, mes, 23)
                AL = New Date(mPERIODOc.FechaCorteFinal.Year, mPERIODOc.FechaCorteFinal.Month, 22)
                NewAsu = mTRABAJADORc.GetAusentismos()


                If NewAsu IsNot Nothing Then
                    rowsAsusen = NewAsu.Select("(fecha_ausentismo>=#" & Format(mPERIODOc.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODOc.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))")
                    DIAS = rowsAsusen.Length
                End If

                ' DAUS is reset before assignment. With no absence table, the count stays 0 and
                ' DVIG is unchanged.
                .ITEM("DAUS").Total = 0
                .ITEM("DAUS").Total = DIAS

                .ITEM("DVIG").Total = .ITEM("DVIG").Total - .ITEM("DAUS").Total

                If .ITEM("DVIG").Total < 0 Then
                    .ITEM("DVIG").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Net pay TOTA is PERC − DEDU rounded to a whole amount. The rounding difference goes to REDO
    ''' and is added to DEDU, so PERC − DEDU again equals TOTA. For example, 5234.60 gives TOTA 5235
    ''' and REDO −0.40, and DEDU drops by 0.40. An exact half rounds to even.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' ASIGNACION DE VALORES AL TOTAL DE EFECTIVO  ----------------
        Try
            With mCONCEPTOs
                Dim TotalRedondeo As Double
                Dim TotalEntero As Double


                .ITEM("TOTA").Total = .ITEM("PERC").Total - .ITEM("DEDU").Total

                TotalEntero = Math.Round(.ITEM("TOTA").Total, 0)
                TotalRedondeo = .ITEM("TOTA").Total - TotalEntero

                TotalRedondeo = Math.Round(TotalRedondeo, 2)
                .ITEM("REDO").Total = TotalRedondeo

                .ITEM("TOTA").Total = TotalEntero


                .ITEM("DEDU").Total = .ITEM("DEDU").Total + .ITEM("REDO").Total

            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    '---
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' ASIGNACION DE VALORES EXENTOS DE INDEMNIZACION
        Dim SA As Double, S32A As Double
        Dim SIndem As Double, S32 As Double, S33 As Double
        Dim EX32A As Double, EX32 As Double, EX33 As Double
        Dim AñosAntiguedad As Integer = 0
        Dim UMA As Double

        ' Shares one exemption cap across 32, 32A and 33, in that order. The cap is the
        ' GetSalarioMinimo_ value times 90 times the rounded years of Antiguedad. Each concept
        ' takes what it can of the room the previous ones left. The three exempt parts are summed
        ' into EX32, and each concept's Gravado is its Total minus its Exento.
        Try


            With mCONCEPTOs
                ' Years are rounded to even at .5, so 2.5 gives 2 and 3.5 gives 4. For example, a
                ' value of 200 and 4.4 years give 200 * 90 * 4 = 72000.
                AñosAntiguedad = Math.Round(mTRABAJADOR.Antiguedad, 0)
                UMA = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 90 * AñosAntiguedad
                SIndem = .ITEM("32").Total + .ITEM("32A").Total + .ITEM("33").Total

                S32 = .ITEM("32").Total
                S32A = .ITEM("32A").Total
                S33 = .ITEM("33").Total

                EX32A = 0
                EX32 = 0
                EX33 = 0

                ' At or under the cap, all three concepts are fully exempt. The local names are
                ' crossed: EX32A holds the exempt part of 32 and EX32 holds that of 32A, which
                ' matches where they are written below.
                If SIndem > 0 Then
                    If SIndem <= UMA Then
                        EX32A = S32
                        EX32 = S32A
                        EX33 = S33
                    Else
                        ' For example, with a cap of 72000 and totals of 60000, 20000 and 10000,
                        ' concept 32 is exempt 60000, 32A gets the remaining 12000 and 33 gets 0.
                        ' If 32 alone reaches the cap, it takes all of it.
                        If S32 >= UMA Then
                            EX32A = UMA
                        Else
                            EX32A = S32
                            If S32A >= UMA - EX32A Then
                                EX32 = UMA - EX32A
                            Else
                                EX32 = S32A
                                If S33 >= UMA - EX32A - EX32 Then
                                    EX33 = UMA - EX32A - EX32
                                Else
                                    EX33 = S33
                                End If
                            End If
                        End If
                    End If
                Else
                    EX32a = 0
                    EX32 = 0
                    EX33 = 0
                End If

                ' EX32 ends as the sum of all three exempt parts, not only that of concept 32.
                mCONCEPTOs.ITEM("EX32").Total = EX32a
                mCONCEPTOs.ITEM("EX32").Total = mCONCEPTOs.ITEM("EX32").Total + EX32
                mCONCEPTOs.ITEM("EX32").Total = mCONCEPTOs.ITEM("EX32").Total + EX33

                mCONCEPTOs.ITEM("32").Exento = EX32a
                mCONCEPTOs.ITEM("32A").Exento = EX32
                mCONCEPTOs.ITEM("33").Exento = EX33

                mCONCEPTOs.ITEM("32").Gravado = mCONCEPTOs.ITEM("32").Total - mCONCEPTOs.ITEM("32").Exento
                mCONCEPTOs.ITEM("32A").Gravado = mCONCEPTOs.ITEM("32A").Total - mCONCEPTOs.ITEM("32A").Exento
                mCONCEPTOs.ITEM("33").Gravado = mCONCEPTOs.ITEM("33").Total - mCONCEPTOs.ITEM("33").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the full settlement calculation on the passed collections. Day counters run first, then
    ''' earnings in concept order, then c_EXENTOS_INDEMNIZACION_, PERC, exempt totals and PGR1.
    ''' Balances, deductions, tax and provisions follow only when PERC is positive. Each step reads
    ''' Totals set by earlier ones, so moving a call can change results.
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

            '*********************************************************

            With Me

                'CAMBIOS 2011


                .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASJ_DiasFaltaJustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' The settlement version of the incapacity count runs before the other day
                ' counters. Another incapacity method with the full argument list runs again after
                ' DNOM.
                .c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' DVAC is set here, and p_20A_VacacionesProporcion may later overwrite it with
                ' accrued vacation days. The voucher step reads that later value.
                .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)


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

                .p_02J_DESCANSO_X_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .P_02K_PERMISOS_AL_50(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02L_FaltaJust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_04A_DESPENSA_CONTRATO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                ' This is where DPEND is set and where concept 05 adds its pay to PGR1.
                .p_05_DiasPendientesFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .P_05A_DESC_FESTIVO_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                .p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .P_12A_BONOS_EJECT_2006(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                '<NO DOCUMENTADO>
                .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '</NO DOCUMENTADO>

                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .P_15A_TRANSPORTE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .P_16C_CAMAS_EXTRAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .P_16D_TURNO_SENCILLO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                .P_17A_DESC_FECT_X_VAC_SDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '-----------------------------------------------------
                'VARIO -----------------------------------------------

                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO, mANUALES)
                .p_20B_GRATIF_X_VACACIONES(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23A_SEGURO_DE_VIDA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29A_DIF_DE_SALARIO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' The bonus step needs a non-Nothing annual collection for the EX30 already used
                ' this year. Its taxable excess goes to PGR2.
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                ' This must follow 32, 32A and 33 because it reads their Totals to share out the
                ' exemption cap.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' The worker fund must run before the company fund. Concept 44 sets EX44, and 44A
                ' adds to it in its uncaptured branch.
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                ' Vouchers run after the vacation step so that DVIG + DVAC includes the accrued
                ' vacation days.
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)


                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' Earnings are totalled here for the positivity test below. PERC is totalled again
                ' near the end of the deduction stage.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' ASIGNACION DE VALORES AL TOTAL DE EXENTOS DE NOMINA  --------------------------
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '--------------------------------------------------------------------------------

                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '--------------------------------------------------------------------------------
                If mCONCEPTOs.ITEM("PERC").Total > 0 Then

                    ' From this call on, everything is skipped when PERC is zero or negative. In
                    ' that case no balance, deduction, tax or provision is computed for the run.
                    fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                    ' This variant computes tax month to date from PGR1 as the earning steps left
                    ' it.
                    .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOs, mANUALES)

                    .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOs)
                    .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOs, mSALDOS)

                    .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOs, mSALDOS)

                    .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOs, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' Deduction 53 copies voucher concept 45, which was computed in the earnings
                    ' stage above.
                    .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOs)

                    .d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOs, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOs, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOs)

                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOs)

                    .d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOs, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOs, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOs)
                    .d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOs, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOs)
                    .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOs, mANUALES)

                    .d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOs)

                    .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOs)
                    .d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOs)

                    .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOs)

                    .d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOs)

                    .d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOs, mSALDOS)
                    .d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOs)

                    .d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOs)

                    .d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOs)


                    .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOs, mANUALES)
                    .d_67B_DEUDORES_DIVERSOS2(mTRABAJADOR, mPERIODO, mCONCEPTOs)

                    .d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOs)
                    .d_73_CuotaEMME_(mTRABAJADOR, mPERIODO, mCONCEPTOs)


                    ''CONCEPTOS SOLO DE PROVISION IMSS - INFONAVIT - VALES DE RESTAURANT -----------------------
                    .d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOs)
                    .d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOs)
                    .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOs)
                    .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOs)

                    .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOs)
                    .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOs)

                    .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOs)

                    .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOs)

                    ' PERC and DEDU are totalled last so that the check figures below see every
                    ' amount set in this run.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOs)

                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOs)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOs)

                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOs)
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

End Class
