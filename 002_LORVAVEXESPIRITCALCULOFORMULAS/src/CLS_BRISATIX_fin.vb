' Calculates the amounts of a worker's leaving settlement. Each routine reads worker, period and
' settlement data, global parameters and data tables, and writes Total, Cap1 to Cap3, Exento and
' Gravado into named entries of one shared concept collection. ProcesarCalculoFiniquito drives a
' run in a fixed order: day counters first, then earning routines, then exemption and percepcion
' totals, tax, social security, deductions, provisions and final totals, mixing routines declared
' here with inherited ones. The routines pass results only through the collection, so their order
' matters: 20A's Cap1 feeds 21, EX10 limits 17 and 18, 44 assigns EX44 before 44A adds to it, and
' several routines add to PGR1. Each routine catches its own exceptions and shows a message box,
' so entries it had not yet written keep their earlier values and the run goes on.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Many routines here follow one pattern. When an entry is marked Capturado, its amount comes from
''' the first nonzero of Cap1, Cap2 or Cap3. Otherwise the amount is derived from worker, period and
''' settlement data. The result is then split into Exento and Gravado, and sometimes the taxable
''' part is also added to PGR1 or the exempt part stored in an EX entry.
''' </summary>
Public Class CLS_BRISATIX_fin : Inherits CLS_BRISATIX
    Private OPERACION As String
   
    ''' <summary>
    ''' Turns captured pending days (DPEND) into an amount on 05 and adds 05 to the taxable
    ''' accumulator PGR1. When DPEND is not captured, or its Cap1 is zero, 05 is not recomputed
    ''' here, yet its existing Total is still added to PGR1.
    ''' </summary>
    Public Function p_05_DiasPendientesFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim jPERIODO As CLS_PERIODO = mPERIODO
                '
                '.......INICIALIZACION DE VARIABLES
                '
                .Item("DPEND").Total = 0
                '
                '.......BUSCARLO PRIMERO EN LOS TURNOS LABORADOS
                '
                If .Item("DPEND").Capturado Then
                    '
                    If Not (.Item("DPEND").Cap1 = 0) Then
                        ' The captured day count becomes DPEND's Total. It is recomputed on every
                        ' run from Cap1, because the line above set Total back to zero.
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        '
                        If Mid(jPERIODO.Categoria, 1, 1) = "S" Then
                            ' For periods whose Categoria starts with "S", the days are scaled by
                            ' 1.1666. For example, 6 captured days become 6.9996 days.
                            .Item("DPEND").Total = .Item("DPEND").Total * 1.1666
                        End If

                        ' 05 records the scaled days in Cap1 and prices them at the daily salary.
                        ' For example, 6.9996 days at 300 per day gives 2099.88.
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If
                '
                '....ASIGNAR A PERCEPCION GRAVADA
                '
                .Item("PGR1").Total += .Item("05").Total
                ' 05 has no exempt part. The whole Total was just added to PGR1 and becomes
                ' Gravado.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch exc As Exception
            MessageBox.Show("p_05_DiasPendientesFIN : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices overtime entries 10, 17 and 18, and the triple-rate entry 11. For 10, 17 and 18 it
    ''' splits exempt from taxable against one shared cap. EX10 and EX17 record what earlier entries
    ''' already used, so 17 must be handled after 10, and 18 after both. Taxable parts are added to
    ''' PGR1, except when the daily salary is at or below SalarioMinimoDf, where the whole amount is
    ''' exempt.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Dim Cuotas As Integer
        Dim Exento As Double
        Dim NoExento As Double
        Dim UMADomingo As Double
        Dim Tope As Double
        Try
            With mCONCEPTOS
                Dim jTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
                Dim jPERIODO As CLS_PERIODO = mPERIODO
                '
                '
                .Item("10").Total = 0
                .Item("11").Total = 0
                ' Only 10, 11 and EX10 are reset; EX17 and EX18 keep earlier values until their
                ' entries are processed. Below, Cuotas is 1 when 10's Cap1 is under 9 and 2
                ' otherwise, and the cap is base times 5 times Cuotas. The base is UMA_Diario or
                ' SalarioMinimoDf, chosen by each entry's Exento_UMA flag. For example, a base of
                ' 100 with Cap1 of 10 gives a cap of 1000. The same Cuotas is used for 17 and 18.
                .Item("EX10").Total = 0
                '
                '....OBTENER TOPE POR CUOTAS
                '
                Cuotas = IIf(.Item("10").Cap1 < 9, 1, 2)
                '
                If .Item("10").Capturado Then
                    '
                    '...........CALCULAR LAS HORAS EXTRAS: HORAS CAPTURADAS AL 200%
                    '
                    If Not (.Item("10").Cap1 = 0) And .Item("10").Cap2 = 0 Then
                        ' Cap1 holds hours and pays them at double the hourly rate, where the
                        ' hourly rate is a day's salary over 8. For example, a salary of 400 gives
                        ' 50 an hour, so 10 hours give 400/8*2*10 = 1000. When both Cap1 and Cap2
                        ' are nonzero, neither branch runs and Total stays at the zero set above.
                        .Item("10").Total = jTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                        '
                    End If
                    '
                    If .Item("10").Cap1 = 0 And Not (.Item("10").Cap2 = 0) Then
                        ' With no hours but a Cap2 amount, that amount is taken as Total as it
                        ' stands.
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    '
                    '...........2003
                    '
                    UMADomingo = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, _
                                                        gPARAMS02.SalarioMinimoDf)
                    '
                    Exento = UMADomingo * 5 * Cuotas
                    '
                    If jTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        ' At or below SalarioMinimoDf the whole amount is exempt and nothing
                        ' reaches PGR1. EX10 then holds the full amount, which reduces the cap
                        ' left over for 17 and 18.
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        '
                        'NoExento
                        '
                        If .Item("10").Total / 2 <= Exento Then
                            ' Half of the amount is exempt as long as that half fits under the
                            ' cap, and the other half is taxable. For example, a Total of 1000
                            ' against a cap of 1000 gives EX10 500 and PGR1 +500.
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' When half exceeds the cap, only the cap is exempt. For example, a
                            ' Total of 3000 with a cap of 1000 gives EX10 1000 and PGR1 +2000.
                            .Item("EX10").Total = Exento
                            .Item("PGR1").Total += .Item("10").Total - Exento
                            .Item("10").Exento = Exento
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        End If
                    End If
                    '
                End If
                '
                '
                '
                If .Item("11").Capturado Then
                    '
                    .Item("11").Total = jTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    '
                    '....ASIGNAR A PERCEPCION GRAVADA
                    '
                    .Item("PGR1").Total += .Item("11").Total
                    ' 11 is priced at three times the hourly rate and is fully taxable, so its
                    ' whole Total goes to PGR1. For example, a salary of 400 and 2 hours give
                    ' 400/8*3*2 = 300.
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                '
                '
                If .Item("17").Capturado Then
                    '
                    '...........CALCULAR LAS HORAS DOBLE
                    '
                    If Not (.Item("17").Cap1 = 0) And .Item("17").Cap2 = 0 Then
                        ' For 17, Cap1 is a day count priced at twice the daily salary, not an
                        ' hour count. Unlike 10, Total is not reset at the start, so when both
                        ' Cap1 and Cap2 are nonzero the earlier Total is kept.
                        .Item("17").Total = jTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                        '
                    End If
                    '
                    If .Item("17").Cap1 = 0 And Not (.Item("17").Cap2 = 0) Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    '
                    '
                    '...........2003
                    '
                    UMADomingo = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, _
                                        gPARAMS02.SalarioMinimoDf)
                    '
                    Exento = UMADomingo * 5 * Cuotas
                    '
                    If jTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        ' Below the minimum salary 17 is fully exempt, the same as 10, and EX17
                        ' then counts fully against the cap seen by 18.
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        '
                        'NoExento
                        '
                        If .Item("17").Total / 2 + .Item("EX10").Total <= Exento Then
                            ' The cap is shared with 10: half of 17 plus what EX10 already used
                            ' must fit. For example, a cap of 1000, EX10 of 500 and a 17 Total of
                            ' 800 give 400+500 = 900, which fits, so EX17 is 400.
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' Only the part of the cap left after EX10 is exempt. For example, a
                            ' cap of 1000, EX10 of 500 and a Total of 1400 give EX17 500, and PGR1
                            ' grows by 900.
                            .Item("EX17").Total = Exento - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = Exento - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                        End If
                    End If
                    '
                End If
                '
                '
                If .Item("18").Capturado Then
                    '
                    If Not (.Item("18").Cap1 = 0) And .Item("18").Cap2 = 0 Then
                        ' 18 uses the same day pricing as 17: Cap1 days times twice the daily
                        ' salary, or Cap2 taken as the amount.
                        .Item("18").Total = jTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                        '
                    End If
                    '
                    If .Item("18").Cap1 = 0 And Not (.Item("18").Cap2 = 0) Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    '
                    '
                    '...........2003
                    '
                    UMADomingo = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, _
                                        gPARAMS02.SalarioMinimoDf)
                    '
                    Exento = UMADomingo * 5 * Cuotas
                    '
                    If jTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        '
                        'NoExento
                        '
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= Exento Then
                            ' The cap check for 18 subtracts both earlier exemptions, EX10 and
                            ' EX17, from the shared cap.
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' What is left of the cap after EX10 and EX17 becomes 18's exempt
                            ' part, and the rest of 18 goes to PGR1. For example, with a cap of
                            ' 1000 fully used by EX10 500 and EX17 500, EX18 becomes 0 and all of
                            ' 18 is taxable.
                            .Item("EX18").Total = Exento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = Exento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                        End If
                        ' When EX10 and EX17 together already exceed the cap, the subtraction
                        ' above is negative; this clamps only EX18's Total at zero.
                        If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0

                    End If
                    '
                End If

            End With
        Catch exc As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the vacation amount 20A, adds it to DVAC days and PGR1, and derives the premium 21
    ''' together with its exempt part. Captured values take priority. Otherwise, unless the
    ''' settlement key is "EXTRA", the day count is PrestacionVacaciones/365 times the days since
    ''' the last anniversary, less absences. p_21_PRIMA_VACACIONAL_FIN_ runs later in the same run
    ''' and recomputes 21 from the 20A.Cap1 written here.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mFINIQUITO As CLS_FINIQUITO, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim jTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim jCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim jPERIODO As CLS_PERIODO = mPERIODO
        Dim jANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
        Dim jCONCEPTO As CLS_CONCEPTO
        '
        Dim DatoMonto As Double
        Dim DatoCantidad As Double
        Dim DatoTotal As Double
        Dim DatoPrimaVacacional As Double
        Dim DiasMes As Integer

        ' The search start is built from day 1 of month 1, so the text reads the same in either
        ' day/month order.
        Try
            '
            Dim FechaBusqueda As Date = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)

            ' The absence window starts on 1 January of the leaving date's year. When the hire
            ' date is later, the window starts on the hire date.
            If Not mFINIQUITO.FechaIngreso < FechaBusqueda Then
                FechaBusqueda = mFINIQUITO.FechaIngreso
            End If

            ' The absence table comes from the worker. When it is Nothing, both counts below stay
            ' at 0 and no days are subtracted later.
            Dim TablaAusentismos As System.Data.DataTable = jTRABAJADOR.GetAusentismos
            Dim filtro As String
            Dim Resultados As System.Data.DataRow()

            Dim AusentismosOtorgadosProporcionalF05 As Integer
            Dim IncapacidadesF05 As Integer

            If Not TablaAusentismos Is Nothing Then
                ' DataTable filter expressions read #...# date literals in MM/dd/yyyy order, which
                ' is why the dates are formatted that way. Types F, P, X and S are counted
                ' together over the window from FechaBusqueda to the leaving date.
                filtro = "(fecha_ausentismo>=#" & Format(FechaBusqueda, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                Resultados = TablaAusentismos.Select(filtro)
                ' The number of matching rows is used directly as a number of days, one day per
                ' row.
                AusentismosOtorgadosProporcionalF05 = Resultados.Length
                '
                filtro = "(fecha_ausentismo>=#" & Format(FechaBusqueda, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                Resultados = TablaAusentismos.Select(filtro)
                IncapacidadesF05 = Resultados.Length
            End If
            '
            With mCONCEPTOS
                '
                If .Item("20A").Capturado Then
                    ' With only Cap2 set, Cap2 is the amount itself and no days are added to DVAC.
                    If Not .Item("20A").Cap2 = 0 And .Item("20A").Cap1 = 0 Then
                        .Item("20A").Total = .Item("20A").Cap2
                    Else
                        If Not (.Item("20A").Cap1 = 0) And .Item("20A").Cap2 = 0 Then
                            ' With only Cap1 set, Cap1 is a day count priced at the daily salary.
                            ' It is also added to DVAC and copied into 21.Cap1 for the premium.
                            .Item("20A").Total = .Item("20A").Cap1 * jTRABAJADOR.SueldoDiario
                            .Item("DVAC").Total += .Item("20A").Cap1
                            .Item("21").Cap1 = .Item("20A").Cap1
                        Else
                            ' Both zero clears the amount, DVAC and the premium's day count. When
                            ' both are nonzero, none of these branches runs and 20A keeps its
                            ' earlier Total.
                            If .Item("20A").Cap1 = 0 And .Item("20A").Cap2 = 0 Then
                                .Item("20A").Total = 0
                                .Item("DVAC").Total = 0
                                .Item("21").Cap1 = 0
                            End If
                        End If
                    End If
                    ' The captured vacation amount is fully taxable and goes into PGR1 in full.
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    '
                    '....CALCULAR LA PRIMA VACACIONAL
                    If Not (.Item("20A").Total = 0) Then
                        ' The premium on a captured amount is the worker's f_pvaca percent of 20A.
                        ' For example, 2400 at 25 gives 600, and Cap2 records the 25.
                        .Item("21").Cap2 = jTRABAJADOR.f_pvaca
                        .Item("21").Total = .Item("20A").Total * (jTRABAJADOR.f_pvaca / 100)
                    End If
                Else
                    ' For "EXTRA" settlements that are not captured, nothing is derived here. 20A
                    ' and 21 keep their earlier values, and the exemption step below still applies
                    ' to whatever 21 holds.
                    If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then
                        '
                        '....DEFINICION DE CONCEPTOS
                        DatoTotal = 0
                        Dim DatoCantidadUnitaria As Double = 0

                        '
                        Dim FechaAniversario As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        ' When the leaving date falls before the returned anniversary, the
                        ' anniversary is stepped back one year so the window ends on the leaving
                        ' date. The DateDiff below counts both ends, so an anniversary equal to
                        ' the leaving date gives 1 day; the week-start argument has no effect on a
                        ' day interval.
                        If mFINIQUITO.FechaBaja < FechaAniversario Then
                            FechaAniversario = DateAdd(DateInterval.Year, -1, FechaAniversario)
                        End If
                        '
                        DiasMes = DateDiff(DateInterval.Day, FechaAniversario, mFINIQUITO.FechaBaja, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) + 1

                        '
                        If jTRABAJADOR.Dias_AntiguedadVig > 0 Then
                            ' A positive Dias_AntiguedadVig on the worker replaces the counted
                            ' days entirely.
                            DiasMes = jTRABAJADOR.Dias_AntiguedadVig
                        End If
                        '
                        If jTRABAJADOR.TipoFactor <> "CE" And jTRABAJADOR.TipoFactor <> "SA" And jTRABAJADOR.TipoFactor <> "SE" And jTRABAJADOR.TipoFactor <> "CH" Then
                            ' Worker factors other than CE, SA, SE and CH subtract absences and
                            ' incapacities only when TipoNomina is 3, 5 or 6; for other payroll
                            ' types they subtract nothing. Note that the absences were counted
                            ' from FechaBusqueda, not from the anniversary.
                            If jPERIODO.TipoNomina = "3" Or jPERIODO.TipoNomina = "5" Or jPERIODO.TipoNomina = "6" Then
                                DiasMes = DiasMes - (AusentismosOtorgadosProporcionalF05 + IncapacidadesF05)
                            End If
                        Else
                            ' Factor types CE, SA, SE and CH subtract only the F/P/X/S absences,
                            ' never the incapacities.
                            DiasMes = DiasMes - AusentismosOtorgadosProporcionalF05
                        End If
                        ' Days earned are the yearly entitlement spread over 365 days, times the
                        ' days in the window. For example, 12 days a year over 146 days gives 4.8
                        ' days, and at a salary of 500 that is 2400.
                        DatoMonto = jTRABAJADOR.PrestacionVacaciones / 365
                        DatoCantidad = DatoCantidadUnitaria
                        DatoCantidad = DatoCantidad + DatoMonto * DiasMes
                        DatoTotal = DatoCantidad * jTRABAJADOR.SueldoDiario
                        DatoPrimaVacacional = (DatoTotal + .Item("20A").Total) * (jTRABAJADOR.PrestacionPrimaVacacional / 100)

                        ' DVAC is added to rather than replaced, so it keeps any vacation days
                        ' placed there by earlier routines in the run.
                        .Item("DVAC").Total += DatoCantidad
                        .Item("20A").Cap1 = DatoCantidad
                        .Item("20A").Total = DatoTotal
                        .Item("PGR1").Total += DatoTotal
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        '
                        If .Item("21").Capturado Then
                            '
                            If Not .Item("21").Cap1 = 0 Then
                                ' When 21 is captured, a nonzero Cap1 days value is priced at
                                ' salary times f_pvaca percent. Otherwise a Cap2 percent is
                                ' applied to the 20A just computed, or else Cap3 is taken as the
                                ' amount.
                                .Item("21").Total = .Item("21").Cap1 * jTRABAJADOR.SueldoDiario * (jTRABAJADOR.f_pvaca / 100)
                                .Item("21").Cap2 = jTRABAJADOR.f_pvaca
                            ElseIf Not .Item("21").Cap2 = 0 Then
                                .Item("21").Total = .Item("20A").Total * (.Item("21").Cap2 / 100)
                            ElseIf Not .Item("21").Cap3 = 0 Then
                                .Item("21").Total = .Item("21").Cap3
                            End If
                        Else
                            ' Without capture, the premium uses the same derived days. For
                            ' example, 4.8 days at 500 with f_pvaca 25 gives 600.
                            .Item("21").Cap1 = DatoCantidad
                            .Item("21").Cap2 = jTRABAJADOR.f_pvaca
                            .Item("21").Total = DatoCantidad * jTRABAJADOR.SueldoDiario * (jTRABAJADOR.f_pvaca / 100)
                        End If
                    End If
                End If
                '
                '..Prima Vacacional Proporcional (21)
                If .Item("21").Total > 0 Then
                    ' The exemption split runs only for a positive 21 Total. The cap is 15 days of
                    ' UMA_Diario or of SalarioMinimoDf, chosen by 21's Exento_UMA flag; for
                    ' example, a base of 100 gives 1500.
                    Dim xDatoImporte As Double
                    Dim xUMA As Double
                    Dim xExcedente As Double
                    '
                    xUMA = IIf(.Item("21").Exento_UMA, _
                                    gPARAMS02.UMA_Diario * 15, _
                                        gPARAMS02.SalarioMinimoDf * 15)
                    '
                    If jANUALES Is Nothing Then
                        ' Without annual accumulations the whole cap is available. Anything above
                        ' it goes to PGR1 and EX21.
                        If .Item("21").Total > xUMA Then
                            .Item("EX21").Total = xUMA
                            .Item("PGR1").Total += .Item("21").Total - xUMA
                            .Item("21").Exento = xUMA
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                        '
                        '....PERIODOS DEL PRINCIPIO
                        '
                    Else
                        ' With annual accumulations, the cap is reduced by the EX21 already
                        ' exempted this year, except in the period that starts the year. The
                        ' result is floored at zero. For example, a cap of 1500 with 1000 already
                        ' used leaves 500.
                        jCONCEPTO = jANUALES.Item("EX21")
                        If jPERIODO.IsAnioInicio Then
                            xDatoImporte = xUMA
                        Else
                            xDatoImporte = xUMA - jCONCEPTO.AcumuladoAnual
                        End If
                        '
                        If xDatoImporte < 0 Then xDatoImporte = 0

                        ' The comparison is strict, so a premium exactly equal to the remaining
                        ' cap goes to the other branch, where it is also fully exempt and adds 0
                        ' to PGR1.
                        If xDatoImporte > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            ' Only the remaining cap is exempt and the excess goes to PGR1. For
                            ' example, 500 remaining against a premium of 600 gives EX21 500 and
                            ' PGR1 +100.
                            .Item("EX21").Total = xDatoImporte
                            .Item("PGR1").Total += .Item("21").Total - xDatoImporte
                            .Item("21").Exento = xDatoImporte
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If
                '
            End With
        Catch exc As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices the vacation balance 20B at the daily salary. The day count comes from the captured
    ''' Cap1, or, when the settlement's PagaVac is "SI", from the first row for the worker in the
    ''' global table gdtVACACIONESSALDOS. 20B is fully taxable but is not added to PGR1 here.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                               , ByVal mPERIODO As CLS_PERIODO _
                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim jCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim jTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim jPERIODO As CLS_PERIODO = mPERIODO
                Dim jFINIQUITO As CLS_FINIQUITO = mFINIQUITO

                Dim Resultados As System.Data.DataRow()
                Dim SaldoVac As Integer = 0
                Dim Prestacion As Integer = 0
                Dim Duracion As Integer = 0

                If .Item("20B").Capturado Then
                    ' SaldoVac is an Integer, so a fractional captured Cap1 is rounded on
                    ' assignment, for example 2.5 becomes 2. Prestacion and Duracion stay 0 in the
                    ' captured case.
                    SaldoVac = .Item("20B").Cap1
                Else
                    ' With no capture and PagaVac not "SI", or no matching row, the balance stays
                    ' 0 and 20B's Total becomes 0.
                    If jFINIQUITO.PagaVac = "SI" Then

                        ' The worker key is placed inside quotes in the filter; only the first
                        ' matching row is read.
                        Resultados = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" _
                                                                & jFINIQUITO.ClaveTrabajador & "'")
                        If Resultados.Length > 0 Then

                            ' SALDO, PRESTACION and DURACION are converted to Integer on
                            ' assignment, so a DBNull value in any of them raises an exception,
                            ' which is reported by the catch below.
                            SaldoVac = Resultados(0).Item("SALDO")
                            Prestacion = Resultados(0).Item("PRESTACION")
                            Duracion = Resultados(0).Item("DURACION")

                            .Item("20B").Cap1 = SaldoVac
                            .Item("20B").Cap2 = Prestacion
                            .Item("20B").Cap3 = Duracion
                        End If
                    End If
                End If
                '
                .Item("20B").Cap1 = SaldoVac
                ' These lines run on every path, so captured Cap2 and Cap3 are overwritten with 0
                ' or with the looked-up values.
                .Item("20B").Cap2 = Prestacion
                .Item("20B").Cap3 = Duracion

                ' For example, a 5-day balance at a salary of 400 gives 2000, all of it Gravado.
                .Item("20B").Total = SaldoVac * jTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With

        Catch exc As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Recomputes the premium 21 and its exempt part. A captured 21 is priced from its own Cap
    ''' values and split against a 15-day cap, with no annual accumulations and no addition to PGR1.
    ''' Otherwise, unless the settlement key is "EXTRA", the work is handed to the proportional
    ''' routine.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim ExentoTerminos As Double
        Try

            With mCONCEPTOS
                Dim jCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim jTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim jPERIODO As CLS_PERIODO = mPERIODO
                Dim jCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                If .Item("21").Capturado Then
                    ' All three captured values at zero mean no premium. Cap2 is also cleared so
                    ' no stale percent remains.
                    If .Item("21").Cap1 = 0 And .Item("21").Cap2 = 0 And .Item("21").Cap3 = 0 Then
                        .Item("21").Total = 0
                        .Item("21").Cap2 = 0
                    Else
                        If Not (.Item("21").Cap3 = 0) Then
                            ' Cap3, as a fixed amount, takes priority over Cap1 and Cap2 here,
                            ' unlike the day-first order used in p_20A_VacacionesProporcion.
                            .Item("21").Total = .Item("21").Cap3
                        Else
                            If Not .Item("21").Cap1 = 0 Then
                                ' Cap1 days are priced at salary times f_pvaca percent, and Cap2
                                ' records the percent used. For example, 5 days at 400 with 25
                                ' gives 500.
                                .Item("21").Total = .Item("21").Cap1 * jTRABAJADOR.SueldoDiario * (jTRABAJADOR.f_pvaca / 100)
                                .Item("21").Cap2 = jTRABAJADOR.f_pvaca
                            ElseIf Not .Item("21").Cap2 = 0 Then
                                ' A Cap2 percent applies to the combined vacation amounts 20 and
                                ' 20A. For example, 20 of 1000 plus 20A of 2400 at 25 gives 850.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap2 / 100)
                            End If
                        End If
                    End If
                    '
                    '...LO EXENTO COMO 15 UMA
                    '
                    Dim UMAPrimaVac As Double = IIf(.Item("21").Exento_UMA, _
                                                        gPARAMS02.UMA_Diario * 15, _
                                                            gPARAMS02.SalarioMinimoDf * 15)
                    '
                    If .Item("21").Total > UMAPrimaVac Then
                        ' The cap is 15 times UMA_Diario or SalarioMinimoDf. Unlike
                        ' p_20A_VacacionesProporcion, this split neither reduces the cap by annual
                        ' accumulations nor adds the taxable part to PGR1.
                        .Item("EX21").Total = UMAPrimaVac
                        .Item("21").Exento = UMAPrimaVac
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                    '
                Else    '....DIFERENTE
                    ' Inside this Else, 21 is known to be not captured, so the proportional
                    ' routine is the one that runs. "EXTRA" settlements leave 21 untouched.
                    If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then

                        If .Item("21").Capturado Then
                            .Item("21").Cap2 = jTRABAJADOR.f_pvaca
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, _
                                                          mPERIODO, _
                                                          mCONCEPTOS, _
                                                          mCONCEPTOSANUALES)
                        Else
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_(mTRABAJADOR, _
                                                          mPERIODO, _
                                                          mCONCEPTOS, _
                                                          mCONCEPTOSANUALES)
                        End If
                    End If
                End If

            End With

        Catch exc As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Derives the premium 21 from the vacation days left in 20A.Cap1, or from the 20 and 20A
    ''' amounts when that day count is zero. It then splits 21 into exempt and taxable against a cap
    ''' of 15 days of UMA_Diario or SalarioMinimoDf. When annual accumulations are given, the EX21
    ''' already used this year is taken off the cap. Nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim ExentoTerminos As Double
        Try


            With mCONCEPTOS
                Dim jCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim jTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim jPERIODO As CLS_PERIODO = mPERIODO
                Dim jCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                Dim jCONCEPTO As CLS_CONCEPTO
                Dim StrFiniquito As String
                Dim Dias As Integer

                '
                '
                '.........LO EXENTO COMO 15 UMA
                '
                Dim UMAPrimaVac As Double = IIf(.Item("21").Exento_UMA, _
                                                    gPARAMS02.UMA_Diario * 15, _
                                                        gPARAMS02.SalarioMinimoDf * 15)
                ' The day count comes from p_20A_VacacionesProporcion, which stores the days it
                ' derived in 20A.Cap1, so that routine must run first.
                Dim VacacionesDiasProporcionales As Double = .Item("20A").Cap1
                If Not VacacionesDiasProporcionales = 0 Then
                    ' For example, 4.8 days at 500 with f_pvaca 25 gives 600. Cap3 is cleared
                    ' because no amount base is used.
                    .Item("21").Total = VacacionesDiasProporcionales _
                    * jTRABAJADOR.SueldoDiario * (jTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = VacacionesDiasProporcionales
                    .Item("21").Cap2 = jTRABAJADOR.f_pvaca
                    .Item("21").Cap3 = 0
                Else
                    ' With no day count, the premium is a percent of the 20 and 20A amounts, and
                    ' Cap3 keeps that base. For example, (1000 + 0) at 25 gives 250, with Cap3 =
                    ' 1000.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (jTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = 0
                    .Item("21").Cap2 = jTRABAJADOR.f_pvaca
                    .Item("21").Cap3 = .Item("20").Total + .Item("20A").Total
                End If


                ' With annual accumulations, the cap is reduced by this year's EX21 unless the
                ' period starts the year.
                If Not jCONCEPTOSANUALES Is Nothing Then
                    '
                    'xDatoImporte Variable manejada para comparar el excedente sobre UMA
                    '
                    Dim xDatoImporte As Double
                    jCONCEPTO = jCONCEPTOSANUALES.Item("EX21")
                    ' At the start of the year the earlier accumulation is ignored and the full
                    ' cap applies.
                    If jPERIODO.IsAnioInicio Then
                        xDatoImporte = UMAPrimaVac
                    Else
                        xDatoImporte = UMAPrimaVac - jCONCEPTO.AcumuladoAnual
                    End If
                    '
                    If xDatoImporte < 0 Then xDatoImporte = 0


                    ' A remaining cap larger than the premium exempts all of it. An equal or
                    ' smaller remaining cap goes to the Else branch.
                    If xDatoImporte > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        ' A positive remaining cap is exempt and the rest is Gravado. When the cap
                        ' is used up, Exento is zero and 21 is fully taxable.
                        If xDatoImporte > 0 Then
                            .Item("EX21").Total = xDatoImporte
                            .Item("21").Exento = xDatoImporte
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else
                    '
                    '....PERIODOS DEL PRINCIPIO
                    '
                    If .Item("21").Total > UMAPrimaVac And .Item("21").Total > 0 Then
                        ' Without annual accumulations, a premium above the full cap is exempt
                        ' only up to the cap. Otherwise, including a zero Total, Exento equals
                        ' Total.
                        .Item("EX21").Total = UMAPrimaVac
                        .Item("21").Exento = UMAPrimaVac
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                End If
            End With

        Catch exc As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the year-end bonus 30. A captured value gives days at the daily salary or a fixed
    ''' amount. Otherwise, unless the settlement key is "EXTRA", it is PrestacionAguinaldo/365 times
    ''' the days from the start of the leaving year (or the hire date) to the leaving date, less
    ''' absences. The result is split against a cap of 30 days of UMA_Diario or SalarioMinimoDf,
    ''' reduced by this year's EX30. Nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)


        Try
            '
            '   30 = AGUINALDO
            '
            '


            With mCONCEPTOS
                Dim jTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
                Dim jPERIODO As CLS_PERIODO = mPERIODO

                Dim cant_anual As Double
                Dim total_anual As Double
                Dim cant_dias As Integer
                Dim DiasMes As Integer
                Dim Uma As Double

                '
                If .Item("30").Capturado Then
                    ' Captured Cap1 is a day count priced at the daily salary and takes priority
                    ' over a Cap2 amount. Both zero give 0.
                    If Not (.Item("30").Cap1 = 0) Then
                        .Item("30").Total = .Item("30").Cap1 * jTRABAJADOR.SueldoDiario
                    Else
                        If Not (.Item("30").Cap2 = 0) Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If
                    End If
                Else
                    '
                    '...........SUELDO PROPORCIONAL
                    If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then
                        '
                        '....DECLARACION DE CONCEPTOS
                        '
                        Dim FechaBusqueda As Date = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)

                        ' The window starts on 1 January of the leaving date's year, or on
                        ' the hire date when that is later.
                        If Not mFINIQUITO.FechaIngreso < FechaBusqueda Then
                            FechaBusqueda = mFINIQUITO.FechaIngreso
                        End If

                        ' The absence window is the same as in p_20A_VacacionesProporcion: from
                        ' the later of year start and hire date to the leaving date.
                        Dim TablaAusentismos As System.Data.DataTable = jTRABAJADOR.GetAusentismos
                        Dim filtro As String
                        Dim Resultados As System.Data.DataRow()

                        Dim AusentismosOtorgadosProporcionalF05 As Integer = 0
                        Dim IncapacidadesF05 As Integer = 0


                        If Not TablaAusentismos Is Nothing Then
                            ' Only types F, P, X and S are counted. The number of rows is the
                            ' number of days subtracted below.
                            filtro = "(fecha_ausentismo>=#" & Format(FechaBusqueda, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            Resultados = TablaAusentismos.Select(filtro)
                            AusentismosOtorgadosProporcionalF05 = Resultados.Length
                        End If
                        '
                        '
                        If Not gdtINCAPACIDADES Is Nothing Then
                            ' This filter compares the FECHA column against dd/MM/yyyy text in
                            ' quotes, not #...# date literals as in the absence filter above.
                            filtro = "(CLAVE_TRABAJADOR = '" & jTRABAJADOR.Clave & "') and " & _
                                                                                "(fecha>='" & Format(FechaBusqueda, "dd/MM/yyyy") & "' and " & _
                                                                                "fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"

                            Resultados = gdtINCAPACIDADES.Select(filtro)
                            IncapacidadesF05 = Resultados.Length
                        End If

                        '
                        DiasMes = DateDiff(DateInterval.Day, FechaBusqueda, mFINIQUITO.FechaBaja, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) + 1
                        '
                        DiasMes = DiasMes - AusentismosOtorgadosProporcionalF05

                        ' The day count (DiasMes), computed above, covers both ends of the window
                        ' less the absence rows. For example, with 15 entitled days, a 146-day
                        ' window and no absences, the bonus is 15/365*146 = 6 days, and at a
                        ' salary of 400 that is 2400.
                        cant_anual = jTRABAJADOR.PrestacionAguinaldo / 365
                        cant_dias = DiasMes
                        total_anual = cant_anual * cant_dias * jTRABAJADOR.SueldoDiario

                        ' Cap1 keeps the fractional day count for the receipt, and Total keeps the
                        ' amount.
                        .Item("30").Cap1 = cant_anual * cant_dias
                        .Item("30").Total = total_anual

                    End If
                End If
                '
                '....exento
                '
                Uma = IIf(.Item("30").Exento_UMA, _
                            gPARAMS02.UMA_Diario * 30, _
                                gPARAMS02.SalarioMinimoDf * 30)
                ' The cap is reduced by the EX30 already exempted this year and floored at zero.
                ' mANUALES must not be Nothing here, or an exception is raised and the split is
                ' skipped. For example, 30 days of a base of 100 with 1000 used leaves 2000.
                Uma = Uma - mANUALES.Item("EX30").AcumuladoAnual
                Uma = IIf(Uma < 0, 0, Uma)
                ' An amount above a positive remaining cap is exempt up to the cap. For example,
                ' 2400 against 2000 gives Exento 2000 and Gravado 400.
                If .Item("30").Total > Uma And Uma > 0 Then
                    .Item("EX30").Total = Uma
                    .Item("30").Exento = Uma
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' An amount within the remaining cap is fully exempt.
                    If .Item("30").Total <= Uma And Uma > 0 Then
                        .Item("EX30").Total = .Item("30").Total
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    Else
                        ' When the cap is used up, the bonus is fully taxable. A negative Total
                        ' with a positive cap also lands in the branch above, as fully exempt.
                        If Uma = 0 Then
                            .Item("EX30").Total = 0
                            .Item("30").Exento = 0
                            .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                        End If
                    End If
                End If
            End With

        Catch exc As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & exc.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets the indemnity 32 from captured values, or from the first nonzero settlement field among
    ''' a money amount, months, days and seniority days. Cap1 holds the equivalent day count. For
    ''' settlement key "F05" the daily rate is 32's own Cap3 instead of the worker's daily salary,
    ''' and a captured entry is treated as not captured. No exemption split is made here;
    ''' c_EXENTOS_INDEMNIZACION_ runs after it in the run.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mFINIQUITO As CLS_FINIQUITO)
        '
        Try

            ' The With block works directly on 32's entry, so every unqualified member below
            ' belongs to that entry.
            With mCONCEPTOS.Item("32")
                '
                If .Capturado And (mFINIQUITO.ClaveFiniquito <> "F05") Then
                    ' The captured order is Cap1 days priced at the daily salary, then Cap2 as an
                    ' amount, then Cap3 as an amount, with 0 when all three are empty.
                    If Not (.Cap1 = 0) Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If Not (.Cap2 = 0) Then
                            .Total = .Cap2
                        Else
                            If Not (.Cap3 = 0) Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        ' A money amount is taken as Total, and Cap1 becomes the days it buys. For
                        ' example, 12000 at 400 per day gives Cap1 30.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            ' When all four settlement fields are zero, neither Cap1 nor Total is
                            ' written, so 32 keeps its earlier values.
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        ' For "F05", the Cap3 already on the entry is the daily rate. For example,
                        ' Cap3 300 and 20 days give 6000. A Cap3 of zero makes the money-amount
                        ' division below yield Infinity or NaN, since Double division does not
                        ' raise an exception.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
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

        Catch exc As Exception
            MessageBox.Show("p_32_Indemnizacion : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 32A and adds it to PGR3 as fully taxable. A captured Cap1 or Cap2 is taken as a plain
    ''' amount, not as days. Otherwise the days are the settlement's AntiguedadDias per year of the
    ''' worker's Antiguedad, priced at the daily salary.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim UMA As Double
        Try
            '
            ' 32a.GRATIFICACION FINIQUITOS 
            With mCONCEPTOS
                '
                UMA = IIf(.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                '
                If mCONCEPTOS.Item("32A").Capturado Then
                    ' Captured Cap1 is taken as money here, unlike 32, where Cap1 counts days.
                    If Not mCONCEPTOS.Item("32A").Cap1 = 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1

                    ElseIf Not mCONCEPTOS.Item("32A").Cap2 = 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If
                Else
                    ' The /365 and *365 cancel, so Cap1 is AntiguedadDias times Antiguedad. For
                    ' example, 20 days times 3.5 years gives 70 days, and at 400 per day the Total
                    ' is 28000.
                    mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadDias / 365 * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                End If
                '
                .Item("PGR3").Total += .Item("32A").Total
                ' 32A has no exempt part; the whole Total was added to PGR3 just above.
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
                '

            End With
        Catch exc As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & exc.Message)
        End Try
    End Function
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' 32b.GRATIFICACION RETIRO TOTAL 
            With mCONCEPTOS
                ' Only a captured 32B is priced, using Cap1 as the amount. Otherwise the entry is
                ' left as it is, and no exempt or taxable split is made.
                If mCONCEPTOS.Item("32B").Capturado Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
    
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 33 from days priced at the daily salary, with the rate limited to twice the UMA_Diario
    ''' or SalarioMinimoDf base (chosen by AplicaUma "SI"). Without capture, it is computed only for
    ''' an Antiguedad of 15 or more. No exemption split or PGR addition is made here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim UMA As Double
        Try
            ''....33 = PRIMA DE ANTIGUEDAD
            With mCONCEPTOS
                '
                UMA = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                '
                If mCONCEPTOS.Item("33").Capturado Then
                    ' Captured Cap1 counts days at the limited rate. For example, a base of 100
                    ' and a salary of 350 give a rate of 200, so 12 days give 2400.
                    If Not mCONCEPTOS.Item("33").Cap1 = 0 Then
                        ' The comparison is strict, so a salary exactly at twice the base is used
                        ' as it stands.
                        If mTRABAJADOR.SueldoDiario > UMA * 2 Then
                            mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (UMA * 2)
                        Else
                            mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf Not mCONCEPTOS.Item("33").Cap2 = 0 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                    Else
                        mCONCEPTOS.Item("33").Total = 0
                    End If
                Else
                    ' Below 15 nothing is written, so 33 keeps its earlier values. At 15 or more,
                    ' Total is rate times PrimaAntiguedad times Antiguedad. For example, 200 × 12
                    ' × 16 = 38400.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        If mTRABAJADOR.SueldoDiario > UMA * 2 Then
                            mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS.Item("33").Total = UMA * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                        Else
                            mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                        End If
                    End If
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 40 from captured values, or from the salary for days credited in the period times a
    ''' factor from the parameters. The factor is PremioPuntualidadCp when the worker's
    ''' CategoriaFactor is "C" and PremioPuntualidadSp otherwise. Any injustified-absence or
    ''' suspension days (DIASF or DIASS) cancel the whole amount. 40 is fully taxable but is not
    ''' added to PGR1 here.
    ''' </summary>
    Public Function p_40_PremioPuntualidad_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim DatoMonto As Double
        Dim DatoCantidad As Double
        Dim DatoTotal As Double
        Dim AdicionPuntualidad As Boolean
        Dim PremioPuntualidad As Double
        Dim FaltoTurno As Double
        Dim Quincena As Double
        Dim UMA As Double
        Dim UMADiario As Double = 1.16
        Dim tope As Double

        Dim Miconcepto As CLS_CONCEPTO

        Try
            UMA = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", _
                                              gPARAMS02.UMA_Diario, _
                                              gPARAMS02.SalarioMinimoDf)

            Miconcepto = mCONCEPTOS.Item("40")
            ' The day limit is 15 when the period's Categoria starts with "Q" and 6 otherwise.
            Quincena = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)

            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                PremioPuntualidad = gPARAMS02.PremioPuntualidadCp
            Else
                PremioPuntualidad = gPARAMS02.PremioPuntualidadSp
            End If

            With Miconcepto

                ' The captured order is Cap1, then Cap2, then Cap3, each taken as a plain amount.
                If (.Capturado) Then
                    '
                    '
                    If Not (.Cap1 = 0) Then
                        .Total = .Cap1
                    Else
                        If Not (.Cap2 = 0) Then
                            .Total = .Cap2
                        Else
                            If Not (.Cap3 = 0) Then
                                .Total = .Cap3
                            Else
                                .Total = 0

                            End If
                        End If
                    End If
                Else
                    ' Credited days add the day counters and the vacation days held in 20.Cap1, so
                    ' those routines must run first. The sum is then limited to the period length.
                    DatoTotal = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("20").Cap1 + _
                                mCONCEPTOS.Item("DPEND").Total + _
                                mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DIASZ").Total + _
                                mCONCEPTOS.Item("SEPD").Total
                    '
                    DatoTotal = IIf(DatoTotal > Quincena, Quincena, DatoTotal)
                    '
                    '....faltas y retardos
                    '
                    DatoTotal -= mCONCEPTOS.Item("DINCAP").Total
                    ' Deductions come after the limit, so a 17-day sum becomes 15 and then 14 with
                    ' one DINCAP day. The result is floored at zero and priced at salary times
                    ' factor; for example, 14 × 300 × 0.1 = 420.
                    DatoTotal -= mCONCEPTOS.Item("DIASJ").Total
                    DatoTotal -= mCONCEPTOS.Item("DIASR").Total
                    DatoTotal -= mCONCEPTOS.Item("DIASS").Total
                    DatoTotal -= mCONCEPTOS.Item("DIASX").Total
                    '
                    DatoTotal = IIf(DatoTotal < 0, 0, DatoTotal)
                    '
                    DatoMonto = mTRABAJADOR.SueldoDiario * DatoTotal
                    '
                    .Total = DatoMonto * PremioPuntualidad
                    '
                    If mCONCEPTOS.Item("DIASF").Total + _
                        mCONCEPTOS.Item("DIASS").Total > 0 Then

                        ' Any DIASF or DIASS day zeroes the amount even when days remain; DIASS is
                        ' already subtracted above and also triggers this.
                        .Total = 0

                    End If
                    '
                End If
                '
                .Exento = 0
                ' The exempt part is zero on every path, so Gravado equals Total.
                .Gravado = .Total - .Exento
            End With

        Catch exc As Exception
            MessageBox.Show("p_40_PremioPuntualidad_fin : " & exc.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets 41 the same way as 40. The credited days are limited to 15 or 6 and reduced by DINCAP,
    ''' DIASJ, DIASR, DIASS and DIASX. They are priced at the UMA_Diario or SalarioMinimoDf base
    ''' instead of the salary, times PremioAsistenciaCp or PremioAsistenciaSp. Unlike 40, there is
    ''' no cancellation for DIASF days.
    ''' </summary>
    Public Function p_41_PremioAsistencia_Fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim FaltoTurno As Double
        Dim AdicionAsistencia As Integer
        Dim ImporteAsistencia As Double
        Dim UMA As Double

        Dim Miconcepto As CLS_CONCEPTO
        Dim Puntualidad As Double
        Dim Quincena As Double
        Dim TotalDias As Double
        Try
            ' The base is chosen by 41's AplicaUma flag, "SI" meaning UMA_Diario.
            UMA = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", _
                                                gPARAMS02.UMA_Diario, _
                                                gPARAMS02.SalarioMinimoDf)

            Miconcepto = mCONCEPTOS.Item("41")

            Quincena = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)
            If Miconcepto.Capturado Then
                If Not (Miconcepto.Cap1 = 0) Then
                    Miconcepto.Total = Miconcepto.Cap1
                Else
                    If Not (Miconcepto.Cap2 = 0) Then
                        Miconcepto.Total = Miconcepto.Cap2
                    Else
                        If Not (Miconcepto.Cap3 = 0) Then
                            Miconcepto.Total = Miconcepto.Cap3
                        Else
                            Miconcepto.Total = 0
                        End If
                    End If

                End If
            Else
                ' The credited days are the same sum used by 40: DVIG, 20.Cap1, DPEND, DIASC,
                ' DIASZ and SEPD.
                TotalDias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("20").Cap1 + _
                             mCONCEPTOS.Item("DPEND").Total + _
                            mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DIASZ").Total + _
                             mCONCEPTOS.Item("SEPD").Total

                ' The limit applies before the deductions below, and the result is floored at zero
                ' after them.
                TotalDias = IIf(TotalDias > Quincena, Quincena, TotalDias)
                '
                '....faltas y retardos
                '
                TotalDias -= mCONCEPTOS.Item("DINCAP").Total
                TotalDias -= mCONCEPTOS.Item("DIASJ").Total
                TotalDias -= mCONCEPTOS.Item("DIASR").Total
                TotalDias -= mCONCEPTOS.Item("DIASS").Total
                TotalDias -= mCONCEPTOS.Item("DIASX").Total
                '
                TotalDias = IIf(TotalDias < 0, 0, TotalDias)
                '
                ImporteAsistencia = UMA * TotalDias
                '
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    ' For example, a base of 100, 14 days and a factor of 0.2 give 280. The factor
                    ' depends only on whether CategoriaFactor is "C".
                    Miconcepto.Total = ImporteAsistencia * gPARAMS02.PremioAsistenciaCp
                Else
                    Miconcepto.Total = ImporteAsistencia * gPARAMS02.PremioAsistenciaSp
                End If

            End If
            '
            Miconcepto.Exento = 0
            Miconcepto.Gravado = Miconcepto.Total - Miconcepto.Exento
        Catch exc As Exception
            MessageBox.Show("p_41_PremioAsistencia_Fin : " & exc.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pays out 44 from a captured amount, or from the balance stored under "54" plus 42's Total.
    ''' The whole amount is exempt, and EX44 is set, not added to, so this must run before
    ''' p_44A_LiquidacionFondoAhorroEmpresa adds to EX44.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS.Item("44")

                ' The captured order is Cap1, then Cap2, then Cap3, each taken as an amount.
                If .Capturado Then
                    If Not (.Cap1 = 0) Then
                        .Total = .Cap1
                    Else
                        If Not (.Cap2 = 0) Then
                            .Total = .Cap2
                        Else
                            If Not (.Cap3 = 0) Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                    ' A captured amount is fully exempt.
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else

                    ' When no balance "54" exists, Total and Exento are not reset, so 42 is added
                    ' on top of whatever the entry already held.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    '
                    '....si tiene aportacion de la empresa
                    '
                    .Total += mCONCEPTOS.Item("42").Total
                    ' For example, a balance of 5000 and 42 of 200 give a Total and Exento of
                    ' 5200, and EX44 becomes 5200.
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento

                End If

            End With

        Catch exc As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & exc.Message)
        End Try

    End Function
    ''' <summary>
    ''' Works the same way as p_44_LiquidacionFondoAhorroTrabajador for 44A, using balance "54A",
    ''' but adds its exempt part to EX44 instead of replacing it. It also adds 42's Total a second
    ''' time, on this entry.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim CapAhorro As Double
        Dim AportacionEmpresa As Double

        Try
            With mCONCEPTOS.Item("44A")

                If .Capturado Then
                    If Not (.Cap1 = 0) Then
                        .Total = .Cap1
                    Else
                        If Not (.Cap2 = 0) Then
                            .Total = .Cap2
                        Else
                            If Not (.Cap3 = 0) Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                    .Exento = .Total
                    ' EX44 is added to here, so it holds 44's exemption plus 44A's. For example,
                    ' 5200 + 3000 = 8200.
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else

                    ' A missing "54A" balance leaves Total and Exento as they were before 42 is
                    ' added.
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    '
                    '....si tiene aportacion de la empresa
                    '
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento

                End If

            End With

        Catch exc As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & exc.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 45 from captured Cap1, or from salary times days times a factor (ValesDespensaSp for
    ''' TipoTrabajador starting with "S", ValesDespensaCp otherwise). The amount is limited to a
    ''' monthly cap prorated to the days worked. It also writes the exempt and taxable parts onto 49
    ''' and EX49 using the same limit. When there are no positive days, the routine leaves all of
    ''' these untouched.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        '        45.VALES DE DESPENSA                                                  

        Dim DatoMonto As Double
        Dim DatoCantidad As Double
        Dim DatoTotal As Double
        Dim xComisiones As Double

        Dim Proyecta As Double

        Dim Pp1 As Double
        Dim PersoDiario As Double

        Dim PorcSp As Double
        Dim PorcCp As Double
        Dim AdicPuntual As Double
        Dim AdicPuntual1 As Double
        Dim AdicPuntual3 As Double
        Dim AdicAsist As Double
        Dim AdicAhorro As Double
        Dim ExentoDespensa As Double
        Dim ExentoLimite As Double
        Dim Exento As Double
        Dim Gravado As Double
        Dim UMA As Double
        Dim UMADomingo As Double
        Dim ExentoTerminos As Double
        Dim uno As Double
        Dim dato As Double
        Dim dato1 As Double

        Dim dato2 As Double
        Dim cantidad As Double
        Dim total As Double
        Dim cp2 As Double
        Dim importe As Double
        Dim FaltoTurno As Double
        Dim AdicionDespensa As Double
        Dim DiasTope30 As Double
        Dim DiasTope31 As Double

        Try

            Dim Prestamos As Double

            '
            With mCONCEPTOS
                Dim jTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim jPERIODO As CLS_PERIODO = mPERIODO

                Dim ValeTrab As Double
                Dim DatoAdmin As Double
                Dim DiasTrabajados As Double
                Dim DiasLaboradosValeDespensa As Double
                Dim IntegraDespensa As Double
                Dim IntegraSeptimo As Double
                Dim PorcIMSS As Double
                Dim IntegraPrimaDominical As Double
                Dim IntegraValeDespensa As Double


                Proyecta = 1.16
                ' Days are DVIG, DFXV, DPEND and DIASC, less every absence and incapacity counter
                ' listed below.
                DiasLaboradosValeDespensa = mCONCEPTOS.Item("DVIG").Total + _
                            mCONCEPTOS.Item("DFXV").Total + _
                            mCONCEPTOS.Item("DPEND").Total + _
                            mCONCEPTOS.Item("DIASC").Total
                DiasLaboradosValeDespensa -= mCONCEPTOS.Item("DINCAP").Total
                DiasLaboradosValeDespensa -= mCONCEPTOS.Item("DIASF").Total
                DiasLaboradosValeDespensa -= mCONCEPTOS.Item("DIASJ").Total
                DiasLaboradosValeDespensa -= mCONCEPTOS.Item("DIASM").Total
                DiasLaboradosValeDespensa -= mCONCEPTOS.Item("DIAST").Total
                DiasLaboradosValeDespensa -= mCONCEPTOS.Item("DIASP").Total
                DiasLaboradosValeDespensa -= mCONCEPTOS.Item("DIASR").Total

                DiasLaboradosValeDespensa -= mCONCEPTOS.Item("DIASS").Total
                DiasLaboradosValeDespensa -= mCONCEPTOS.Item("DIASX").Total
                '
                If DiasLaboradosValeDespensa <= 0 Then Exit Function
                '
                Dim DiasMes As Integer

                ' Reached only with positive days; zero or negative days returned above. The
                ' prorating divides by the number of days in the month of the period's first date,
                ' for example 28 in a February period.
                DiasMes = Date.DaysInMonth(Year(jPERIODO.FechaInicial), Month(jPERIODO.FechaInicial))
                '
                UMA = IIf(mCONCEPTOS.Item("45").Exento_UMA, _
                                                gPARAMS02.UMA_Diario, _
                                                gPARAMS02.SalarioMinimoDf)
                '
                UMADomingo = UMA * 30.4
                ' Rounds half up by hand: a fraction above 0.5 goes up, and exactly 0.5 or less
                ' goes down. For example, a base of 100 gives 100 × 30.4 = 3040 with no rounding
                ' needed.
                If UMADomingo - Decimal.Truncate(CDec(UMADomingo)) > 0.5 Then
                    UMADomingo = Decimal.Truncate(CDec(UMADomingo)) + 1
                Else
                    UMADomingo = Decimal.Truncate(CDec(UMADomingo))
                End If
                '
                UMADomingo = UMADomingo / DiasMes * DiasLaboradosValeDespensa
                ' The monthly cap is prorated to the days worked and rounded the same way. For
                ' example, 3040/30 × 15 = 1520.
                If UMADomingo - Decimal.Truncate(CDec(UMADomingo)) > 0.5 Then
                    UMADomingo = Decimal.Truncate(CDec(UMADomingo)) + 1
                Else
                    UMADomingo = Decimal.Truncate(CDec(UMADomingo))
                End If
                '


                If .Item("45").Capturado Then
                    '
                    .Item("45").Total = .Item("45").Cap1

                    ' A captured amount is exempt up to the prorated cap and the rest is Gravado.
                    ' For example, 1800 against 1520 gives Exento 1520 and Gravado 280.
                    ExentoLimite = IIf(.Item("45").Total <= UMADomingo, _
                                            .Item("45").Total, UMADomingo)
                    '
                    .Item("45").Exento = ExentoLimite
                    .Item("45").Gravado = .Item("45").Total - ExentoLimite

                    ' The same limit is copied to EX49 and to 49's Exento. 49's Gravado is
                    ' computed from 49's own Total, which is not set here.
                    mCONCEPTOS.Item("EX49").Total = ExentoLimite
                    .Item("49").Exento = ExentoLimite
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                Else

                    ValeTrab = 0
                    .Item("45").Total = 0

                    AdicPuntual = 0
                    ' The factor depends on the first letter of TipoTrabajador, "S" or anything
                    ' else.
                    If Mid(jTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        AdicPuntual = gPARAMS02.ValesDespensaSp
                    Else
                        AdicPuntual = gPARAMS02.ValesDespensaCp
                    End If
                    '
                    ValeTrab = jTRABAJADOR.SueldoDiario * DiasLaboradosValeDespensa * AdicPuntual
                    ' For example, 300 × 15 × 0.1 = 450, and the same rounding as above applies.
                    If ValeTrab - Decimal.Truncate(CDec(ValeTrab)) > 0.5 Then
                        ValeTrab = Decimal.Truncate(CDec(ValeTrab)) + 1
                    Else
                        ValeTrab = Decimal.Truncate(CDec(ValeTrab))
                    End If
                    '
                    If ValeTrab > UMADomingo Then ValeTrab = UMADomingo
                    '               
                    .Item("45").Total = ValeTrab
                    '
                    ExentoLimite = IIf(.Item("45").Total <= UMADomingo, _
                                        .Item("45").Total, UMADomingo)
                    ' The amount was already limited to the cap above, so in this branch Exento
                    ' always equals Total and Gravado is 0.
                    .Item("45").Exento = ExentoLimite
                    .Item("45").Gravado = .Item("45").Total - ExentoLimite
                    mCONCEPTOS.Item("EX49").Total = ExentoLimite
                    .Item("49").Exento = ExentoLimite
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End If

            End With
        Catch exc As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & exc.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pays out 49Y from a captured amount or from the balance stored under "64". With no capture
    ''' and no balance the entry is left as it is, and no exempt split is made.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        Try

            With mCONCEPTOS.Item("49Y")

                ' The captured order is Cap1, then Cap2, then Cap3, with 0 when all are empty.
                If .Capturado Then
                    If Not (.Cap1 = 0) Then
                        .Total = .Cap1
                    Else
                        If Not (.Cap2 = 0) Then
                            .Total = .Cap2
                        Else
                            If Not (.Cap3 = 0) Then
                                .Total = .Cap3
                            Else
                                .Total = 0

                            End If
                        End If
                    End If
                Else
                    If mSALDOS.Item("64") IsNot Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
                '
            End With
        Catch exc As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & exc.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets 49Z only when it is captured, taking the first nonzero of Cap1, Cap2 or Cap3. Otherwise
    ''' the entry is left as it is.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS.Item("49Z")

                If .Capturado Then
                    '
                    If Not (.Cap1 = 0) Then
                        .Total = .Cap1
                    Else
                        If Not (.Cap2 = 0) Then
                            .Total = .Cap2
                        Else
                            If Not (.Cap3 = 0) Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                    '
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & exc.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets 818 from captured Cap1. Otherwise, when concept 60 has a nonzero annual accumulation,
    ''' it is three days of salary limited to 350; for example, a salary of 100 gives 300 and a
    ''' salary of 200 gives 350. When the accumulation is zero, 818 keeps its earlier value.
    ''' mANUALES must not be Nothing.
    ''' </summary>
    Public Function p_818_UNIFORME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '

        Try

            With mCONCEPTOS
                Dim jCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                Dim jTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim jPERIODO As CLS_PERIODO = mPERIODO
                Dim jANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                '
                If .Item("818").Capturado Then
                    .Item("818").Total = .Item("818").Cap1
                Else
                    If Not mANUALES.Item("60").AcumuladoAnual = 0 Then
                        .Item("818").Total = IIf((jTRABAJADOR.SueldoDiario * 3) < 350, jTRABAJADOR.SueldoDiario * 3, 350)
                    End If

                End If
            End With
        Catch exc As Exception
            MessageBox.Show("p_818_UNIFORME_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes withholding 51 or 51A by projecting the taxable base PGR1 to a DiasProyecta-day
    ''' month, applying table rows found by base, and scaling tax and credit back to the period's
    ''' days. ProcesarCalculoFiniquito calls d_51_ISPT_ProyectaSUBSMen_FIN instead of this routine.
    ''' </summary>
    Overridable Function d_51_ISPT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Dim jTRABAJADOR As CLS_TRABAJADORc
        Dim jFINIQUITO As CLS_FINIQUITO
        Dim jCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim jPERIODO As CLS_PERIODO
        Dim jANUALES As CLS_COLLECTION_CONCEPTOS

        Dim TablasImpuestos As System.Data.DataTable
        Dim DiasActivo As Double
        Dim ConTrab As Double
        '
        Dim DiasMes As Double
        Dim DiasBim As Double
        Dim DiasProyecta As Double
        Dim TipoProceso As Double
        Dim TotalMes As Double
        Dim TotalBim As Double
        Dim Escala As Integer
        Dim LimiteInferior As Double
        Dim CuotaFija As Double
        Dim Excedente As Double
        Dim Impuesto As Double
        Dim Pcons1 As Double
        Dim Pcons2 As Double

        Dim IsptDiferencia As Double
        Dim dato_empleo As Double
        Dim Base_adicional As Double
        Dim SubsidioCausado As Double
        Dim SubsidioAplicado As Double
        Dim SubsidioAplicar As Double
        Dim SubsidioProporcional As Double

        Dim partida As CLS_IMPUESTOS_BASICO

        Dim ImpuestoNetoBim As Double
        Dim ImpuestoNetoMen As Double
        Dim ConAus As Double
        Dim ConInc As Double
        Dim ConConta As Double

        Dim DiasAguinaldo As Double
        Dim DiasPDetalles As Double
        Dim DiasPrimaVacacional As Double

        Dim SubsidioSalarioHora As Double
        Dim InicioRelLab As Date
        Dim FechaBajaRelLab As Date
        Dim PeriodoInicio As Date
        Dim ConTrabFiniquitos As Date
        Dim Subsidio As Double

        Try

            With mCONCEPTOS
                '
                ' - 51. Impuesto Sobre la Renta de la Quincena (sumar los importes de los dias pendientes, dias vigencia y vacaciones)
                '
                jTRABAJADOR = mTRABAJADOR
                jCONCEPTOS = mCONCEPTOS
                jPERIODO = mPERIODO
                jANUALES = mANUALES

                ' DiasProyecta is the day count of the projected month, and both projection and
                ' scaling use it.
                DiasProyecta = gPARAMS02.DiasProyecta

                Dim BaseIsrPeriodo As Double
                Dim BaseIsrAcumulada As Double
                Dim BaseIsrCalculo As Double
                Dim Bime1 As Double
                Dim Bime2 As Double
                Dim JasAus As CLS_TABLAS_IMPUESTOS

                ' Bime1 counts the period's paid days (DVIG, DVAC, DPEND), and the tax is scaled
                ' back to these days.
                Bime1 = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total

                ' Bime2 holds the same day types already accumulated this month. It enters only
                ' the period total, not the projection.
                Bime2 = jANUALES.Item("DVIG").AcumuladoMensual + _
                            jANUALES.Item("DVAC").AcumuladoMensual + _
                            jANUALES.Item("DPEND").AcumuladoMensual


                BaseIsrPeriodo = Bime1 + Bime2
                ' In the month-end period, the base is the real monthly total, not a projection:
                ' this month's accumulated PGR1 plus this period's.
                If jPERIODO.IsMesFin Then
                    BaseIsrCalculo = jANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total
                Else
                    '

                    If Bime1 > 0 Then
                        ' In other periods, PGR1 is projected: the daily average times the
                        ' projected month length. For example, 3000 over 15 days with a 30-day
                        ' month gives 6000. Zero paid days give a base of 0.
                        BaseIsrCalculo = .Item("PGR1").Total / Bime1 * DiasProyecta
                    Else
                        BaseIsrCalculo = 0
                    End If

                End If
                '
                If .Item("PGR1").Cap1 <> 0 Then
                    ' A captured PGR1 value replaces the Total and is always projected, even in
                    ' the month-end period. With zero paid days the Double division gives Infinity
                    ' or NaN rather than an exception.
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    BaseIsrCalculo = .Item("PGR1").Total / Bime1 * DiasProyecta
                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    BaseIsrCalculo = .Item("PGR1").Total / Bime1 * DiasProyecta
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    BaseIsrCalculo = .Item("PGR1").Total / Bime1 * DiasProyecta
                End If

                '--- partida de calculo
                Dim part_rango As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseIsrCalculo)
                ' The three lookups receive the same base. Only the first (range row) and third
                ' (credit row) are read below.
                Dim part_porcentaje As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseIsrCalculo)
                Dim part_empleo As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseIsrCalculo)

                LimiteInferior = part_rango.LimiteInferior
                CuotaFija = part_rango.CuotaFija
                Excedente = part_rango.Excedente / 100
                ' The tax is the fixed fee plus the rate on the excess over the lower limit, with
                ' Excedente read as a percent. For example, base 6000, limit 5000, rate 10 and fee
                ' 300 give 400.
                Impuesto = (BaseIsrCalculo - LimiteInferior) * Excedente + CuotaFija

                ' The monthly tax is scaled to the period's paid days. For example, 400/30 × 15 =
                ' 200. A captured Cap1 overrides the result.
                .Item("IMP1").Total = Impuesto / DiasProyecta * Bime1
                If .Item("IMP1").Capturado Then
                    .Item("IMP1").Total = .Item("IMP1").Cap1
                End If

                .Item("SUBS").Total = 0
                '

                Dim Cred As Double
                ' The credit row's CuotaFija is used as a monthly credit and scaled the same way.
                Cred = part_empleo.CuotaFija

                .Item("CRED").Total = Cred / DiasProyecta * Bime1
                If .Item("CRED").Capturado Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                End If

                Dim ImprimeISR As Double
                ' Tax minus credit decides the entry: a positive difference goes to 51, and a
                ' negative one goes to 51A as a negative number, with the other entry set to 0.
                ' Captured values override each.
                ImprimeISR = .Item("IMP1").Total - .Item("CRED").Total

                If ImprimeISR > 0 Then
                    .Item("51").Total = ImprimeISR
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = ImprimeISR
                End If

                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                End If

                If .Item("51A").Capturado Then
                    .Item("51A").Total = .Item("51A").Cap1
                End If


            End With
            '
        Catch exc As Exception
            MessageBox.Show("d_51_ISR_FIN_ (" & jTRABAJADOR.Clave.Trim & "): " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Passes all arguments unchanged to CalculaISRFiniquitoIncisoC. This is the withholding
    ''' routine ProcesarCalculoFiniquito calls, with AplicaPagoSubs taken from the settlement.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal AplicaPagoSubs As Boolean)

        Try
            ' Exceptions raised in the called routine are reported with this routine's name.
            Call CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)


        Catch exc As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the worker's social-security deduction 52. Several contribution parts come from the
    ''' latest rate row in dbPORCIMSS, each applied to SueldoIntegrado over counts of paid days. Two
    ''' parts use a salary limited to a multiple of the UMA_Diario or SalarioMinimoDf base. When the
    ''' daily salary is at or below SalarioMinimoDf, the sum goes to PCOSM and 52 is zero.
    ''' </summary>
    Public Function d_52_Imss_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Miconcepto As CLS_CONCEPTO
        Dim jTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR 
        Dim jCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim jPERIODO As CLS_PERIODO
        Dim jANUALES As CLS_COLLECTION_CONCEPTOS

        Dim Resultados As System.Data.DataRow
        Dim Gravable As Double
        Dim TotPtuAntes As Double
        Dim TotPtuDespues As Double
        Dim TotPtu As Double
        '
        Dim PorcFija As Double
        Dim PorcPrest As Double
        Dim PorcRetiro As Double

        Dim fechaburda As Date
        Dim BaseImss As Double
        Dim BaseRetiro As Double
        Dim Fecha As Date
        Dim Registro As Double
        Dim total As Double
        Dim BusquedaTabla As System.Data.DataRow()

        Dim Tope As Integer
        Dim UMA As Double
        Dim UMATope As Double
        Dim CalculoPtu As Double
        Dim fechaBusq As Date
        Dim Resultado As System.Data.DataRow
        Dim EmpActEconomicaPtu As String
        Dim EmpMatriz As String
        Dim Base As Double
        Dim ExenPtuImss As Double
        '
        Dim numero As Integer
        Dim importe As Double
        '
        Dim Dias As Double
        Dim BaseGrav As Double
        Dim Isn As Double
        Dim IsnMay As Double

        Const DiasMes31 As Double = 29
        Const DiasMes30 As Double = 28
        Const DiasMes29 As Double = 27

        Dim DiasActivo As Double
        Dim DiasIncap2 As Double
        Dim DiasAbsent2 As Double
        Dim DiasConta As Double
        Dim DiasConta2 As Double

        Dim DiasSueldo As Double
        Dim Dias15 As Integer
        '
        Dim IntegraPrima As Double
        Dim IntegraSeptimo As Double
        Dim IntegraComis As Double
        Dim IntegraSemanal As Double
        Dim IntegraRetroactivo As Double
        Dim IntegraHEx As Double

        '
        Dim Monto516Cp1 As Integer
        Dim Monto516Cp2 As Double
        Dim Monto516Cp3 As Double

        Dim BaseCuota As Double

        Dim Monto517Cp1 As Integer
        Dim Monto517Cp2 As Double
        Dim Monto517Cp3 As Double
        Dim RangoMonto16 As Integer
        Dim RiesgoPatron As Double
        Dim RiesgoTrabajador As Double

        Dim DiasLaboradosPagados As Double
        '         
        Try
            jCONCEPTOS = mCONCEPTOS
            jPERIODO = mPERIODO
            jANUALES = mANUALES

            ' The base for the 3-times threshold and the salary limits is chosen by 52's AplicaUma
            ' flag.
            UMA = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            UMATope = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim DiasProyecta As Double
            Dim DiasSumaMas As Double = 0
            '
            ''Si el mes es febrero, no existe la proyeccion, se suma de acuerdo al 
            'número de dias 
            DiasProyecta = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            '

            '------------ Aqui se deben dejar los Ausentismos de Faltas (P) y P.Especial (PE)de los registros manuales (ANUALES)anteriores antes de que empiece el periodo ---------
            DiasSumaMas = mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASP").AcumuladoMensual
            DiasSumaMas = DiasSumaMas - (mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual)

            '---------si se considero una semana de faltas como incapacidad de enf. general, por estar menor a 6 dias-------
            '          
            If DiasIncap2 >= 7 Then
                DiasSumaMas = DiasSumaMas - 7
            Else
                DiasSumaMas = 0
            End If

            Dim Dau As Double = mCONCEPTOS.Item("DAUS").Total
            Dim DiasSumaMasTodos As Double = DiasSumaMas + Dau

            DiasSumaMasTodos = IIf(DiasSumaMasTodos < 0, 0, DiasSumaMasTodos)
            '
            DiasSumaMasTodos = 0

            ' Paid days add the payroll, pending, paid-leave, seventh-day, DFXV, DPXP and DIASZ
            ' counters.
            Dim TotalTrabajado As Double = mCONCEPTOS.Item("DNOM").Total + _
                                             mCONCEPTOS.Item("DPEND").Total + _
                                             mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("SEPD").Total + _
                                             mCONCEPTOS.Item("DFXV").Total + mCONCEPTOS.Item("DPXP").Total + mCONCEPTOS.Item("DIASZ").Total

            Dim pago_cquinta As Double


            pago_cquinta = 0
            If DiasProyecta = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And _
                mPERIODO.IsMesFin And _
                Mid(jTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And _
                gPARAMS02.PagoConfianza Then
                pago_cquinta = 1
            End If

            With mCONCEPTOS.Item("52")
                '----se resta las incapacidades con goce e incapacidades en enf. gral. y accdientes 
                DiasActivo = TotalTrabajado - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                ' The first three day counts exclude incapacity days DINCAP, DIASM and DIAST from
                ' paid days, and the last two also exclude DAUS absences. For example, 15 paid
                ' days, 2 DINCAP and 1 DAUS give 13 and 12.
                DiasIncap2 = TotalTrabajado - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                DiasAbsent2 = TotalTrabajado - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                DiasConta = TotalTrabajado - Dau - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                DiasConta2 = TotalTrabajado - Dau - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)

                ' A captured entry takes Cap1 as the amount, and PCOSM and 52A are left as they
                ' are.
                If .Capturado Then
                    .Total = .Cap1
                Else
                    ' The integrated daily salary is the base for every part below.
                    BaseImss = jTRABAJADOR.SueldoIntegrado
                    '
                    ''...................... Empieza Nuevo Tabla Porcentajes IMSS
                    BusquedaTabla = dbPORCIMSS.Select("FECHA<='" & Now() & "'", "FECHA DESC")

                    ' The rows are filtered to FECHA no later than now and sorted newest first, so
                    ' the first row is the rate set currently in force. With no row, every rate
                    ' stays 0 and every part comes out 0.
                    If BusquedaTabla.Length > 0 Then
                        Resultados = BusquedaTabla(0)
                        ' A DBNull column counts as a rate of 0.
                        PorcFija = IIf(Not IsDBNull(Resultados.Item("cpt")), Resultados.Item("cpt"), 0)
                        PorcPrest = IIf(Not IsDBNull(Resultados.Item("pdt")), Resultados.Item("pdt"), 0)

                        PorcRetiro = IIf(Not IsDBNull(Resultados.Item("crpt")), Resultados.Item("crpt"), 0)
                        RiesgoTrabajador = IIf(Not IsDBNull(Resultados.Item("ivt")), Resultados.Item("ivt"), 0)
                        RiesgoPatron = IIf(Not IsDBNull(Resultados.Item("cvt")), Resultados.Item("cvt"), 0)

                        ' The two salary-limit multiples are Integers, so a fractional table value
                        ' is rounded on assignment.
                        Monto516Cp1 = IIf(Not IsDBNull(Resultados.Item("cvst")), Resultados.Item("cvst"), 0)

                        Monto517Cp1 = IIf(Not IsDBNull(Resultados.Item("ivst")), Resultados.Item("ivst"), 0)

                    End If

                    Dim jExentoPrestaMas As Double
                    Dim CuotaFija As Double
                    Dim Cuotas As Double
                    Dim Cuotas16 As Double

                    ''...Enfermedad y Maternidad
                    CuotaFija = (BaseImss - (UMA * 3)) * (PorcFija / 100) * DiasActivo
                    ' The first part applies only to the salary above three times the base. For
                    ' example, SBC 500 and a base of 100 give (500-300) × rate × days; a salary
                    ' below that threshold gives 0.
                    If CuotaFija < 0 Then CuotaFija = 0
                    ''...Gastos medicos
                    Cuotas = BaseImss * (PorcPrest / 100) * DiasIncap2
                    ''...Pensionados 
                    Cuotas16 = BaseImss * (PorcRetiro / 100) * DiasAbsent2

                    ' At or above the limit (multiple times base), the limit replaces the salary
                    ' for this part. For example, a multiple of 25 and a base of 100 cap the
                    ' salary at 2500.
                    If (jTRABAJADOR.SueldoIntegrado >= (Monto517Cp1 * UMA)) Then
                        Monto517Cp2 = UMA * Monto517Cp1 * (RiesgoTrabajador / 100) * DiasConta
                    Else
                        Monto517Cp2 = jTRABAJADOR.SueldoIntegrado * (RiesgoTrabajador / 100) * DiasConta
                    End If

                    ' The same limit rule applies with the second multiple and rate, over the day
                    ' count that also excludes absences.
                    If (jTRABAJADOR.SueldoIntegrado >= (Monto516Cp1 * UMA)) Then
                        Monto517Cp3 = UMA * Monto516Cp1 * (RiesgoPatron / 100) * DiasConta2
                    Else
                        Monto517Cp3 = jTRABAJADOR.SueldoIntegrado * (RiesgoPatron / 100) * DiasConta2
                    End If
                    '
                    If CuotaFija < 0 Then CuotaFija = 0
                    ' At or below the minimum salary, the sum is recorded as PCOSM instead of as
                    ' 52.
                    If jTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        '                   
                        mCONCEPTOS.Item("52").Total = 0
                        mCONCEPTOS.Item("PCOSM").Total = CuotaFija + Cuotas + Cuotas16 + Monto517Cp2 + Monto517Cp3
                    Else
                        '
                        mCONCEPTOS.Item("52").Total = CuotaFija + Cuotas + Cuotas16 + Monto517Cp2 + Monto517Cp3
                        mCONCEPTOS.Item("52A").Total = 0
                        '
                    End If
                End If
            End With

        Catch exc As Exception
            MessageBox.Show("d_52_Imss_fin : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 53 from captured Cap1, or copies 45's Total, so 45 must already be computed for the
    ''' copy to be meaningful.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                '
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & exc.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets 54B from captured values. Otherwise it uses the "54" balance plus twice 42's Total,
    ''' less the 54B accumulated this year, plus the "54A" balance when it exists. Without a "54"
    ''' balance the entry is left as it is, even if "54A" exists.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        Try

            Dim Ahorro As Double

            ' The annual accumulation is read before anything else, so mANUALES must not be
            ' Nothing even when 54B is captured.
            Ahorro = mANUALES.Item("54B").AcumuladoAnual
            '
            With mCONCEPTOS.Item("54B")
                '
                If .Capturado Then
                    If Not (.Cap1 = 0) Then
                        .Total = .Cap1
                    Else
                        If Not (.Cap2 = 0) Then
                            .Total = .Cap2
                        Else
                            If Not (.Cap3 = 0) Then
                                .Total = .Cap3
                            Else
                                .Total = 0

                            End If
                        End If
                    End If
                Else
                    '
                    If mSALDOS.Item("54") IsNot Nothing Then
                        ' For example, 5000 + 2 × 200 - 1000 = 4400, and a "54A" balance of 3000
                        ' raises it to 7400.
                        .Total = mSALDOS.Item("54").Saldo + mCONCEPTOS.Item("42").Total * 2 - Ahorro
                        If mSALDOS.Item("54A") IsNot Nothing Then .Total += mSALDOS.Item("54A").Saldo
                    End If
                    '
                End If
                '
            End With
        Catch exc As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 56 from captured values, or from the worker's credit type 1 to 4 over the days counted
    ''' for the credit. Types 1 and 4 apply a percent of SueldoIntegrado per day, type 2 prorates a
    ''' monthly amount over the days in the month, and type 3 applies a multiple of the UMA_Diario
    ''' or SalarioMinimoDf base over Dias_Bim. A Tipo_mov_infonavit of 1 gives 0, and other credit
    ''' types leave 56 unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim Miconcepto As CLS_CONCEPTO
        Dim jPERIODO As CLS_PERIODO = mPERIODO
        Dim jANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

        Dim xDatoMontoCredito As Double
        Dim xDatoCantidadCredito As Double
        Dim xDatoTotalCredito As Double

        Dim jCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim jTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

        Dim xDias As Double
        Dim xUMA As Double
        Dim DiasTrabajados As Double
        Dim ValorCredito As Double = 0
        Dim Resultados As System.Data.DataRow()
        Dim IntegraInfonavit As Double
        Dim Rango As Double
        Dim DiasPeriodo As Double

        Try

            '        56 .Infonavit (Siempre de la quincena)                                                     
            '


            DiasPeriodo = Date.DaysInMonth(jPERIODO.FechaInicial.Year, jPERIODO.FechaInicial.Month)

            With mCONCEPTOS.Item("56")

                ' The captured order is Cap1, then Cap2, then Cap3, each taken as an amount.
                If mCONCEPTOS.Item("56").Capturado Then
                    If Not (mCONCEPTOS.Item("56").Cap1 = 0) Then
                        mCONCEPTOS.Item("56").Total = mCONCEPTOS.Item("56").Cap1
                    Else
                        If Not (mCONCEPTOS.Item("56").Cap2 = 0) Then
                            mCONCEPTOS.Item("56").Total = mCONCEPTOS.Item("56").Cap2
                        Else
                            If Not (mCONCEPTOS.Item("56").Cap3 = 0) Then
                                mCONCEPTOS.Item("56").Total = mCONCEPTOS.Item("56").Cap3
                            Else
                                mCONCEPTOS.Item("56").Total = 0
                            End If
                        End If
                    End If
                Else

                    '......Tipo_mov_infonavit  1 estado baja ,0 estatus normal
                    If Not mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                        '....Tipo_credito 1 cuota fija CF ,2 gradual UMA, 3 por udio, 4 porcentaje sobre sdi, 0 ninguno ..........
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                            '......Validando Constante Infonavit Proporcional
                            If mTRABAJADOR.InfonavitProporcional Then
                                '
                                DiasTrabajados = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS.Item("DFXV").Total
                                '
                                Resultados = gdtFALTAS.Select("(cve146='" & jTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(jTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(jPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))")
                                '
                                Rango = Resultados.Length
                                ' With InfonavitProporcional set, days start from
                                ' DiasCalculoInfonavit plus DFXV. Absence rows (F, O, P, R, S in
                                ' gdtFALTAS) and incapacity rows (I, M, T in gdtINCAPACIDADES)
                                ' from the credit start date to the period's end are counted one
                                ' day per row. The filters compare dates as dd/MM/yyyy text.
                                Resultados = gdtINCAPACIDADES.Select("(CLAVE_TRABAJADOR='" & jTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(jTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(jPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))")
                                '
                                Rango += Resultados.Length

                                ' The row counts are subtracted, and the result is floored at
                                ' zero.
                                DiasTrabajados -= Rango

                                If DiasTrabajados <= 0 Then DiasTrabajados = 0
                            Else
                                ' Without the proportional flag, days are the period's paid
                                ' counters plus 20.Cap1, less DAUS and DINCAP. This count is not
                                ' floored, so it can go negative.
                                DiasTrabajados = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DIASC").Total + _
                                                mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total + _
                                                mCONCEPTOS.Item("DFXV").Total + mCONCEPTOS.Item("20").Cap1
                                DiasTrabajados = DiasTrabajados - (mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DINCAP").Total)
                            End If

                            ' Types 1 and 4 share the percent calculation. The percent comes from
                            ' the lookup table only for credits granted on or before the fixed
                            ' cutoff date below.
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                                If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then


                                    ' The base for the ratio is chosen by 56's AplicaUma flag.
                                    xUMA = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                    Dim Registro As Double
                                    Dim BusquedaTabla As DataRow()

                                    ' The table is searched by how many times the base the
                                    ' integrated salary is. For example, 400 over 100 gives 4,
                                    ' which matches the row with Rango_inferior < 4 <=
                                    ' Rango_superior.
                                    Registro = jTRABAJADOR.SueldoIntegrado / xUMA

                                    BusquedaTabla = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & Registro & " AND Rango_superior >= " & Registro)

                                    If BusquedaTabla.Length > 0 Then
                                        ' A ValorCredito of 20, 25 or 30 selects the table column
                                        ' with that name. Any other value is used directly as the
                                        ' percent. With no matching row, ValorCredito stays 0 and
                                        ' the deduction is 0.
                                        If mTRABAJADOR.ValorCredito = 20 Then
                                            ValorCredito = BusquedaTabla(0).Item("20%")
                                        ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                            ValorCredito = BusquedaTabla(0).Item("25%")
                                        ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                            ValorCredito = BusquedaTabla(0).Item("30%")
                                        Else : ValorCredito = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    ' Credits granted after the cutoff use ValorCredito directly
                                    ' as the percent.
                                    ValorCredito = mTRABAJADOR.ValorCredito
                                End If

                                ' For example, 20 percent of 400 × 15 days gives 1200.
                                .Total = ((ValorCredito) * (mTRABAJADOR.SueldoIntegrado * DiasTrabajados)) / 100
                                xDatoTotalCredito = ((mTRABAJADOR.SueldoIntegrado * DiasPeriodo) * (ValorCredito / 100))
                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                If DiasPeriodo > 0 Then
                                    ' The monthly amount is spread over the days in the month of
                                    ' the period's first date. For example, 3000/30 × 15 = 1500.
                                    .Total = mTRABAJADOR.ValorCredito / DiasPeriodo * DiasTrabajados
                                    xDatoTotalCredito = mTRABAJADOR.ValorCredito
                                    xDatoTotalCredito = xDatoTotalCredito / 30 * DiasPeriodo

                                Else
                                    .Total = 0
                                    xDatoTotalCredito = 0
                                End If
                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                xUMA = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' For example, a base of 100, ValorCredito 20 and Dias_Bim 60 give
                                ' 100 × 20 × 2/60 × 15 = 1000.
                                .Total = (xUMA * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim) * DiasTrabajados
                                xDatoTotalCredito = xUMA * mTRABAJADOR.ValorCredito
                                xDatoTotalCredito = xDatoTotalCredito / 30 * DiasPeriodo
                            End If
                        End If
                    Else
                        ' A Tipo_mov_infonavit of 1 zeroes 56 regardless of credit type.
                        .Total = 0
                    End If
                End If

            End With
        Catch exc As Exception
            MessageBox.Show("d_56_CreditoInfonavit_fin : " & exc.Message)
        End Try

    End Function
   
    ''' <summary>
    ''' Sets 59 from captured Cap1. Otherwise, when the DescuentoComedor parameter is on and the
    ''' worker's uso_comedor flag does not start with "N", it charges the Alimentos parameter per
    ''' counted day. Total is reset first, so a worker with no charge ends at 0.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_Fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try


            With mCONCEPTOS
                Dim jTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim jPERIODO As CLS_PERIODO = mPERIODO

                Dim Alimentacion As Double
                Dim TopeAlimentos As Double
                Dim UMA As Double
                Dim jCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                Dim Rango2 As Integer
                Dim resultado As System.Data.DataRow()
                Dim Consulta As String
                '        59  COMEDOR DE EMPLEADOS
                '
                UMA = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' The period's day limit is 15 when Categoria starts with "Q" and 6 otherwise.
                TopeAlimentos = UMA * 2 * 1.2

                Dim Dias As Integer
                '
                Dias = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)
                '
                .Item("59").Total = 0

                ' A captured Cap1 of zero gives no charge.
                If .Item("59").Capturado Then
                    If Not .Item("59").Cap1 = 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    ' Rango2 is an Integer, so fractional day sums are rounded on assignment.
                    Rango2 = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("20").Cap1 + _
                                 mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total + _
                                 mCONCEPTOS.Item("DIASZ").Total

                    ' The limit applies before the incapacity and DFXV days are subtracted.
                    Rango2 = IIf(Rango2 > Dias, Dias, Rango2)
                    ' For example, 17 days limited to 15, less 3, leave 12 days, which are stored
                    ' in Cap2 for the receipt.
                    Rango2 -= mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DFXV").Total + _
                                mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total

                    If Rango2 < 0 Then Rango2 = 0
                    .Item("59").Cap2 = Rango2

                    Dim AlimentoTra As String = ""

                    ' Only the first row for the worker in gdtDATOsEXTRAS is read. A missing row
                    ' or a DBNull flag leaves the flag empty, which counts as using the service.
                    resultado = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & jTRABAJADOR.Clave.Trim & "'")

                    If resultado.Length > 0 Then
                        AlimentoTra = IIf(Not IsDBNull(resultado(0).Item("uso_comedor")), resultado(0).Item("uso_comedor"), "")
                    End If

                    If gPARAMS02.DescuentoComedor And (Mid(AlimentoTra.Trim.ToUpper, 1, 1) <> "N") Then
                        ' For example, 12 days at 20 give a charge of 240.
                        .Item("59").Total = gPARAMS02.Alimentos * Rango2
                    End If

                End If
            End With
        Catch exc As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_Fin : " & exc.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets the incapacity days DINCAP from captured Cap1, or counts the worker's type-I rows in
    ''' gdtFALTAS over the period's window. It counts only when PagoVigencia is "NO". Otherwise
    ''' DINCAP is left as it is.
    ''' </summary>
    Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Si el concepto no esta capturado
        'calcular los dias de incapacidad
        Dim FechaIniciaInca As Date
        Dim TipoCorte As String
        Dim DiasIncap As Integer
        Dim Filtro As String
        Dim Resultados As System.Data.DataRow()
        Dim Rango As Double
        Dim jCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        '
        Dim IsCorteIncapacidades As Boolean
        Dim DiasIncapacidades As Integer
        Dim FechaInicialIncapacidades As Date
        Dim FechaFinalIncapacidades As Date
        Try

            Dim DatoTotal As Double
            Dim jTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            jCONCEPTOS = mCONCEPTOS
            Dim jPERIODO As CLS_PERIODO = mPERIODO
            '
            DiasIncapacidades = 0
            DatoTotal = 0
            '
            If jCONCEPTOS.Item("DINCAP").Capturado Then
                ' A captured Cap1 is used as the day count as it stands.
                jCONCEPTOS.Item("DINCAP").Total = jCONCEPTOS.Item("DINCAP").Cap1
            Else
                '
                If gPARAMS02.PagoVigencia = "NO" Then

                    ' TipoCorteIncapacidades "A" uses the period's cut dates, and any other value
                    ' uses its first and last dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaInicialIncapacidades = jPERIODO.FechaCorteInicial
                        FechaFinalIncapacidades = jPERIODO.FechaCorteFinal
                        '
                    Else    '///////////..... cambiado para valuar con varias tablas
                        FechaInicialIncapacidades = jPERIODO.FechaInicial
                        FechaFinalIncapacidades = jPERIODO.FechaFinal
                    End If

                    '
                    'PagoVigencia  'SI(VIGENCIA PAGADOS DIRECTAMENTE), 'NO(BUSCAR VIGENCIAS PARA PAGO PROPORCIONAL)')
                    '
                    If (jTRABAJADOR.FechaUltimoMov >= FechaInicialIncapacidades) And _
                        (jTRABAJADOR.FechaUltimoMov <= FechaFinalIncapacidades) Then
                        ' When the worker's last movement date falls inside the window, counting
                        ' starts there, so days before it are not counted.
                        FechaInicialIncapacidades = jTRABAJADOR.FechaUltimoMov
                    End If


                    ' The filter compares fha194 with dd/MM/yyyy text, and each matching row
                    ' counts as one day.
                    Filtro = "(cve146='" & jTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicialIncapacidades, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinalIncapacidades, "dd/MM/yyyy") & "') and (tipo ='I')"

                    '     Aqui busca en la Tabla de Faltas por incapacidades      
                    '
                    Resultados = gdtFALTAS.Select(Filtro)
                    DiasIncap = Resultados.Length
                    '
                    If Mid(jPERIODO.Categoria.Trim, 1, 1) = "S" And DiasIncap >= 6 Then
                        ' For periods whose Categoria starts with "S", six or more incapacity days
                        ' are counted as 7. For example, 6 rows give 7, and 5 rows stay 5.
                        DiasIncap = 7
                    End If
                    '
                    jCONCEPTOS.Item("DINCAP").Cap1 = DiasIncap

                    ' Cap1 and Total both get the count, so later readers of either see the same
                    ' value.
                    jCONCEPTOS.Item("DINCAP").Total = DiasIncap
                End If
                '
            End If
        Catch exc As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the worked days DVIG from Cap1 when it is nonzero or captured. Otherwise it uses the
    ''' worker's DiasTrabajados less vacation days DVAC. With the PagoConfianza parameter on, at
    ''' month end, for TipoTrabajador other than "SA", the days are limited to 15 when the period
    ''' has at least 15 days. The result is floored at zero.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim jTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim jPERIODO As CLS_PERIODO = mPERIODO
        Dim jCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim DiasTrabajados As Integer = 0
        Dim DiasCONTRATOLiq As Double
        Dim NO_LISTA As Boolean
        Try
            '
            '
            '
            If Not (jCONCEPTOS.Item("DVIG").Cap1 = 0) Or _
                jCONCEPTOS.Item("DVIG").Capturado Then
                ' A nonzero Cap1 is used even when Capturado is false.
                jCONCEPTOS.Item("DVIG").Total = jCONCEPTOS.Item("DVIG").Cap1
            Else
                '
                '
                If gPARAMS02.PagoConfianza Then
                    If jTRABAJADOR.TipoTrabajador.Trim <> "SA" And jPERIODO.IsMesFin Then
                        ' For example, a worker with 16 days and 3 DVAC days in a 16-day month-end
                        ' period gets 15 - 3 = 12.
                        If jPERIODO.Dias >= 15 And jTRABAJADOR.DiasTrabajados > 15 Then
                            jCONCEPTOS.Item("DVIG").Total = 15 - jCONCEPTOS.Item("DVAC").Total
                        Else
                            jCONCEPTOS.Item("DVIG").Total = jTRABAJADOR.DiasTrabajados - _
                                                            jCONCEPTOS.Item("DVAC").Total

                        End If

                    Else
                        jCONCEPTOS.Item("DVIG").Total = jTRABAJADOR.DiasTrabajados - _
                                                        jCONCEPTOS.Item("DVAC").Total

                    End If
                    '
                Else
                    ' Without PagoConfianza, every worker gets DiasTrabajados less DVAC.
                    jCONCEPTOS.Item("DVIG").Total = jTRABAJADOR.DiasTrabajados - _
                                                    jCONCEPTOS.Item("DVAC").Total
                End If
                '
            End If
            '
            If jCONCEPTOS.Item("DVIG").Total < 0 Then jCONCEPTOS.Item("DVIG").Total = 0
        Catch exc As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & jTRABAJADOR.Clave.Trim & "): " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the worker's absence rows of types F, I, O, P, R, S and PE between the period's cut
    ''' dates into DAUS, and subtracts them from DVIG, which is floored at zero. Because DVIG is
    ''' reduced in place, this must run after DVIG is set and only once per run.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim jTRABAJADOR As CLS_TRABAJADORc
        Dim jCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim jPERIODO As CLS_PERIODO

        Dim TablaAusentismos As System.Data.DataTable
        Dim filtro As String
        Dim Resultados As System.Data.DataRow()
        Dim Faltas As Integer

        Try
            jTRABAJADOR = mTRABAJADOR
            jCONCEPTOS = mCONCEPTOS
            jPERIODO = mPERIODO

            Dim FechaCorte1 As Date
            Dim FechaCorte2 As Date
            Dim JRango As Integer = CInt(jPERIODO.FechaCorteFinal.Month.ToString) - 1

            Dim KRango As Integer = jPERIODO.FechaCorteFinal.Year.ToString
            If JRango <= 0 Then
                JRango = 12
                KRango = KRango - 1
            End If
            FechaCorte1 = CDate("23/" & JRango & "/" & KRango)
            FechaCorte2 = CDate("22/" & jPERIODO.FechaCorteFinal.Month.ToString & "/" & jPERIODO.FechaCorteFinal.Year.ToString)


            ' With no absence table, the count stays at its default of 0 and DVIG is unchanged.
            TablaAusentismos = jTRABAJADOR.GetAusentismos
            '
            If Not TablaAusentismos Is Nothing Then
                ' As in the other absence filters, the dates are #...# literals in MM/dd/yyyy
                ' order. "PE" is included along with the single-letter types.
                filtro = "(fecha_ausentismo>=#" & Format(jPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(jPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                Resultados = TablaAusentismos.Select(filtro)
                Faltas = Resultados.Length
            End If

            mCONCEPTOS.Item("DAUS").Total = 0

            ' Each matching row counts as one absence day.
            mCONCEPTOS.Item("DAUS").Total = Faltas

            ' For example, 15 DVIG days with 2 absences leave 13, and 20 absences leave 0 after
            ' the floor below.
            mCONCEPTOS.Item("DVIG").Total -= mCONCEPTOS.Item("DAUS").Total
            'se restan los dias otorgados justificados y injustificados

            If mCONCEPTOS.Item("DVIG").Total < 0 Then mCONCEPTOS.Item("DVIG").Total = 0

        Catch exc As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & exc.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets the net amount TOTA to percepciones minus deducciones rounded to a whole unit. The
    ''' difference, rounded to cents, is stored in REDO and added to DEDU, so PERC minus DEDU then
    ''' equals the rounded TOTA. PERC and DEDU must already be totalled.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Redondeo As Double
        Try
            With mCONCEPTOS

                '
                '........ SE CAMBIO, YA QUE EL PAGO DE PERCEPCIONES - DEDUCCIONES CUADRA CON EL RECIBO
                '        QUE ESTA IMPRIMIENDO EL SIIGO, AL REDONDEAR AL INICIO LOS DECIMALES 


                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                Dim TotalRedondo As Double

                ' Math.Round with no mode rounds halves to even. For example, 1234.5 becomes 1234,
                ' and 1235.5 becomes 1236.
                TotalRedondo = Math.Round(.Item("TOTA").Total, 0)
                ' For example, 1234.56 rounds to 1235 and REDO is -0.44. Adding -0.44 to DEDU
                ' raises PERC minus DEDU to exactly 1235.
                Redondeo = .Item("TOTA").Total - TotalRedondo
                Redondeo = Math.Round(Redondeo, 2)
                ' REDO can be negative when the total was rounded up and positive when it was
                ' rounded down.
                .Item("REDO").Total = Redondeo
                '
                .Item("TOTA").Total = TotalRedondo
                '
                .Item("DEDU").Total += .Item("REDO").Total

            End With
        Catch exc As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & exc.Message)
        End Try

    End Function
    ''' <summary>
    ''' Passes the three arguments to EXENTOS_INDEMNIZACION_G_. In the run it comes after 32, 32A,
    ''' 32B and 33 have their totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            ' Exceptions from the called routine are reported with this routine's name.
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    
        Catch exc As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs one complete settlement calculation on the shared collection. The order of calls is
    ''' what makes it work: counters before the routines that read them, earnings before the
    ''' exemption and PGR1 totals, those totals before withholding, and deductions before the final
    ''' PERC, DEDU and net totals. Routines that add to an entry, such as PGR1, DVAC or EX44, are
    ''' called only once here. LiqPrestamos and "F" are passed on unchanged.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                     , ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                     , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                                     , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mFINIQUITO As CLS_FINIQUITO _
                                     , ByVal LiqPrestamos As Boolean)
        Try
            '.....PRIMERO CALCULAR LAS VARIABLES
            c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Day counters run first, because the earning and deduction routines read DINCAP,
            ' DAUS, DVIG, DVAC and the other day entries. DVAC comes before DVIG because DVIG is
            ' computed net of DVAC days.
            c_DIASJ_DiasFaltaJustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '
            c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' The second incapacity counter (with the full argument list) runs after the
            ' settlement version above, so whatever it writes to the incapacity entries is what
            ' the earnings see.
            c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '.....LUEGO SUELDO
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ' Base salary and its day-based adjustments run next, with "F" passed to p_01_Sueldo
            ' as the settlement mode.
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02J_DESCANSO_X_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '
            P_02K_PERMISOS_AL_50(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02L_FaltaJust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02M_DiasPagadosMas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04A_DESPENSA_CONTRATO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 05 adds to PGR1, so it must run before the PGR1 totals further down.
            p_05_DiasPendientesFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_05A_DESC_FESTIVO_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_05B_DEVOLUCION_DIAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_IncentivoProductividad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_PremioEficiencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_09_HorasNoTrabajadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Overtime runs before 20A, whose exempt and taxable splits also add to PGR1.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            P_12A_BONOS_EJECT_2006(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            P_15A_TRANSPORTE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            P_16C_CAMAS_EXTRAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_16D_TURNO_SENCILLO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_17A_DESC_FECT_X_VAC_SDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 20 comes before 20A, and 20A comes before 21: the premium reads both 20 and 20A
            ' Totals and 20A.Cap1.
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 20A adds its days to DVAC after the counters have already run, so routines called
            ' earlier saw DVAC without these days.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO, mANUALES)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' This recomputes 21 after 20A's own premium calculation, so the values written here
            ' are the ones kept.
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23A_SEGURO_DE_VIDA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_VACACIONES_NO_DISPONIBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_26_RembolsoResponsabilidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29A_DIF_DE_SALARIO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ''
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' The indemnity items are computed before their shared exemption step just below.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_35_PROPINAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '
            p_40_PremioPuntualidad_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 40 and 41 run here, after every day counter and 20.Cap1 they read is final.
            p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia_Fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 44 must precede 44A, because 44 assigns EX44 and 44A adds to it.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' 45 also writes EX49 and 49's split; deduction 53 copies 45's Total when it runs.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_57A_FONACOT2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_818_UNIFORME_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            ' p_890Z_AJUSTE_ runs here and again after fnAplicaPercepciones, so its second result
            ' is based on the entries as fnAplicaPercepciones leaves them.
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '
            '....VALIDACION SDO NETO
            fnAplicaPercepciones(mTRABAJADOR, _
                                mPERIODO, mCONCEPTOS, _
                                mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ''......AJUSTE PERC-DEDU
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Percepciones, exempt and PGR1 totals are formed before withholding, because the tax
            ' base is read from PGR1.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '...Aplica Deducciones Prestamos, Descuento Gas,Rembolso hosp
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, _
                                                mHORAsEXTRAS, LiqPrestamos, "F")
            ' Withholding comes before the social-security deduction and the other deductions,
            ' using AplicaPagoSubs from the settlement.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' The social-security deduction reads the day counters and the integrated salary, not
            ' PGR1.
            d_52_Imss_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' The housing-credit deduction runs before its adjustment and complement routines that
            ' follow it.
            d_56_CreditoInfonavit_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_59_COMEDOREMPLEADOS_Fin(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '
            d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_67B_DEUDORES_DIVERSOS2(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_73_CuotaEMME_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is totalled a second time and DEDU once, after every deduction. The last two
            ' calls run after these totals.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '
        Catch exc As Exception
            ' Each called routine shows its own message on failure, so this one is reached only by
            ' exceptions they do not catch. The remaining steps of the run are then skipped.
            MessageBox.Show("ProcesarCalculoFiniquito : " & exc.Message)
        End Try
    End Sub

End Class
