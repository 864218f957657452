' Computes a departing worker's settlement payroll (finiquito) as a subclass of
' CLS_CRYSTAL_SELMERO, supplying settlement variants of its concept formulas. Every method reads
' and writes entries of one shared CLS_COLLECTION_CONCEPTOS keyed by concept code. In most
' formulas a captured entry (the Capturado flag or a nonzero Cap1, Cap2 or Cap3) overrides the
' computed value, and the resulting Total is split into Exento and Gravado. Taxable parts are
' accumulated into PGR1, PGR2 or PGR3, exempt parts go into EX-prefixed entries and EXEN, and
' later steps read those totals. ProcesarCalculoFiniquito fixes the order: day counts, earnings,
' indemnity exemptions, totals, income tax, deductions, provisions and net pay.
Imports LORVAVEX.ESPIRIT.MOD_ENUMS
Imports LORVAVEX.Data
Imports System.Windows.Forms


Partial Public Class CLS_CRYSTAL_SELMERO_fin
    Inherits CLS_CRYSTAL_SELMERO

#Region "Tipo de Salario"
    Private OPERACION As String
#End Region

#Region "AC Horas Extras"

    ''' <summary>
    ''' Prices overtime for the settlement. Concept 10 is paid at double the hourly rate, 11 at
    ''' triple, and 17 and 18 at double the full daily wage. One exemption ceiling, five minimum
    ''' daily wages times FactorEX, is shared in order by 10, 17 and 18, so each later concept only
    ''' gets what EX10 (and then EX17) left. Taxable parts are added to PGR1, and EX10, EX17 and
    ''' EX18 are added to EXEN at the end.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                Dim x_Trabajador As CLS_TRABAJADOR = mTRABAJADOR

                Dim x_Periodo As CLS_PERIODO = mPERIODO

                Dim Valor As Double
                Dim FactorEX As Integer
                Dim HorasEXCalculo As Double

                ' Only 10, 11 and EX10 are reset here. PGR1 and EXEN are only ever added to, so
                ' amounts placed there by earlier steps are kept.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' Cap1 of 10 is the hour count: below 9 hours the factor is 1, from 9 up it is 2.
                ' With a minimum wage of 200, 6 hours give a ceiling of 200*5*1 = 1000 and 10
                ' hours give 2000. The same factor sets the ceiling for 17 and 18.
                FactorEX = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado = True Then

                    ' GetSalarioMinimo_ supplies the minimum wage that is used both for the
                    ' low-wage test and for the ceiling.
                    Valor = GetSalarioMinimo_(x_Trabajador, x_Periodo)
                    HorasEXCalculo = (Valor * 5) * FactorEX

                    If .Item("10").Cap1 <> 0 Then
                        ' The hourly rate is the daily wage over 8, paid double: a wage of 400 and
                        ' 6 hours give 400/8*2*6 = 600. When Cap1 is zero, Cap2 is taken as the
                        ' amount.
                        .Item("10").Total = x_Trabajador.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    Else
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' A worker earning no more than the minimum wage gets the whole amount exempt,
                    ' and nothing is added to PGR1.
                    If x_Trabajador.SueldoDiario <= Valor Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Above the minimum wage, half the amount is exempt up to the ceiling.
                        ' With 600 paid and a 1000 ceiling, 300 is exempt and 300 goes to PGR1.
                        ' With 2400 paid, half is 1200, which exceeds 1000, so 1000 is exempt and
                        ' 1400 is taxable.
                        If .Item("10").Total / 2 <= HorasEXCalculo Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = HorasEXCalculo
                            ' PGR1 gets everything above the ceiling, not just the non-exempt
                            ' half.
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total - HorasEXCalculo)
                            .Item("10").Exento = HorasEXCalculo
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        End If
                    End If
                End If

                If .Item("11").Capturado = True Then
                    ' Triple-rate hours have no exempt part: all of 11 is taxable and is added to
                    ' PGR1.
                    .Item("11").Total = x_Trabajador.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                End If

                If .Item("17").Capturado = True Then
                    Valor = GetSalarioMinimo_(x_Trabajador, x_Periodo)
                    HorasEXCalculo = (Valor * 5) * FactorEX

                    If .Item("17").Cap1 <> 0 Then
                        ' Unlike 10, concepts 17 and 18 multiply the full daily wage, not an
                        ' hourly rate, by 2 and Cap1. A wage of 300 and Cap1 of 2 give 1200.
                        .Item("17").Total = x_Trabajador.SueldoDiario * 2 * .Item("17").Cap1
                    Else
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    If x_Trabajador.SueldoDiario <= Valor Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The ceiling is shared with 10, so half of 17 is exempt only if it fits
                        ' next to EX10. With a ceiling of 1000 and EX10 of 300, a total of 800
                        ' gives 400+300 = 700, which fits. A total of 1600 gives 800+300, which
                        ' exceeds 1000, so EX17 becomes 1000-300 = 700.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= HorasEXCalculo Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = HorasEXCalculo - .Item("EX10").Total
                            ' The taxable remainder added to PGR1 is the total minus the capped
                            ' EX17: 1600-700 = 900.
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = HorasEXCalculo - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                If .Item("18").Capturado = True Then
                    Valor = GetSalarioMinimo_(x_Trabajador, x_Periodo)
                    HorasEXCalculo = (Valor * 5) * FactorEX

                    If .Item("18").Cap1 <> 0 Then
                        .Item("18").Total = x_Trabajador.SueldoDiario * 2 * .Item("18").Cap1
                    Else
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    If x_Trabajador.SueldoDiario <= Valor Then
                        .Item("EX18").Total = .Item("18").Total

                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Concept 18 takes whatever of the ceiling EX10 and EX17 left. A ceiling
                        ' of 1000 with EX10 of 300 and EX17 of 500 leaves 200 for EX18 when half
                        ' of 18 exceeds it.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= HorasEXCalculo Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = HorasEXCalculo - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = HorasEXCalculo - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If
                ' The exempt overtime reaches the payroll-wide exempt total only through these
                ' EXEN additions.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX10").Total
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX17").Total
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX18").Total
            End With

        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "AC CALCULA PRIMA DOMINICAL"

    ''' <summary>
    ''' Computes the Sunday premium 19 from one of three captures, tried in the order Cap3 (an
    ''' amount), Cap2 and then Cap1. Cap2 and Cap1 are counts multiplied by the daily wage and the
    ''' PrimaDominical factor. In every path the exempt cap is the minimum wage times the count in
    ''' Cap2 or Cap1, and the excess goes to PGR1. EX19 is added to EXEN at the end unless the Cap1
    ''' path exits early.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim x_Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim x_Periodo As CLS_PERIODO = mPERIODO

            Dim Diferencia As Double
            Dim Valor As Double

            With mCONCEPTOS

                Diferencia = .Item("DVIG").Total - .Item("DAUS").Total
                ' The block is entered for any nonzero capture or for the Capturado flag. A
                ' flagged entry whose three captures are all zero leaves 19 unchanged.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Cap3 <> 0 Or .Item("19").Capturado = True Then

                    If .Item("19").Cap3 <> 0 Then
                        .Item("19").Total = .Item("19").Cap3
                        Valor = GetSalarioMinimo_(x_Trabajador, x_Periodo)

                        ' The Cap3 path still bounds the exemption by Cap2. An amount of 500 with
                        ' Cap2 of 2 and a minimum wage of 200 gives 400 exempt and 100 taxable. A
                        ' Cap2 of zero makes the whole amount taxable.
                        If .Item("19").Total > Valor * .Item("19").Cap2 Then
                            .Item("EX19").Total = Valor * .Item("19").Cap2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (Valor * .Item("19").Cap2))
                            .Item("19").Exento = Valor * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    ElseIf .Item("19").Cap2 <> 0 Then
                        ' Cap2 Sundays times the daily wage times PrimaDominical: 4 Sundays, a
                        ' wage of 300 and a factor of 0.25 give 300. That is fully exempt against
                        ' 4*200 = 800.
                        .Item("19").Total = .Item("19").Cap2 * x_Trabajador.SueldoDiario * gPARAMS02.PrimaDominical
                        Valor = GetSalarioMinimo_(x_Trabajador, x_Periodo)

                        If .Item("19").Total > Valor * .Item("19").Cap2 Then
                            .Item("EX19").Total = Valor * .Item("19").Cap2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (Valor * .Item("19").Cap2))
                            .Item("19").Exento = Valor * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' Only a whole key of the exclusion list exits; a blank key never does.
                        ' Exit Function here also skips adding EX19 to EXEN.
                        If x_Trabajador.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & x_Trabajador.TipoTrabajador.Trim & ",") <> 0 Then Exit Function
                        If x_Trabajador.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & x_Trabajador.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                        If x_Trabajador.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & x_Trabajador.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                        ' A worker whose first or second rest day is DOMINGO gets no premium on
                        ' the Cap1 path. The early exit leaves 19 and EX19 as they were.
                        If x_Trabajador.Descanso1.Trim = "DOMINGO" Or x_Trabajador.Descanso2.Trim = "DOMINGO" Then Exit Function

                        .Item("19").Total = .Item("19").Cap1 * x_Trabajador.SueldoDiario * gPARAMS02.PrimaDominical
                        Valor = GetSalarioMinimo_(x_Trabajador, x_Periodo)

                        ' Same split as the other paths, with Cap1 serving as the Sunday count for
                        ' the cap.
                        If .Item("19").Total > Valor * .Item("19").Cap1 Then
                            .Item("EX19").Total = Valor * .Item("19").Cap1
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (Valor * .Item("19").Cap1))
                            .Item("19").Exento = Valor * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    End If

                End If

                ' EX19 is added whichever branch ran, including when no branch set it in this
                ' call.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX19").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Computes proportional vacation pay 20A. A capture is used as given: Cap1 days at the daily
    ''' wage, or else a Cap2 amount. Otherwise days accrue from the last work anniversary, or, for
    ''' settlement key F09, come from the FactoresDiferentes table. The resulting day count is
    ''' written to DVAC and seeds Cap1 of 21, so p_21_PRIMA_VACACIONAL_FIN_ must run after this
    ''' method.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        Try
            Dim x_Dias As Integer
            Dim x_DiasPagar As Double
            Dim x_DiasVacPorAnio As Double
            Dim x_VacProp As Double
            Dim x_VacPend As Double
            Dim x_PrimaVacacional As Double


            Dim x_Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS

                If .Item("20A").Capturado = True Then
                    'si se captura se queda lo que venga en captura
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * x_Trabajador.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If

                    ' Captured vacation pay has no exempt part and is added whole to PGR1.
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                Else
                    ' Trim means that a padded key such as "F09 " still takes the F09 branch.
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        'no hay captura y no se trata de cambio de patron 
                        Dim x_DiasVacFaltantes As Integer
                        Dim FechaUltimoAniversario As Date
                        x_VacProp = 0
                        ' fnUltimoAniversario receives the hire date. When the leaving date falls
                        ' before the date it returns, the previous year's anniversary is used so
                        ' that the day count does not go negative.
                        FechaUltimoAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                        If mFINIQUITO.FechaBaja < FechaUltimoAniversario Then
                            FechaUltimoAniversario = DateAdd(DateInterval.Year, -1, FechaUltimoAniversario)
                        End If

                        ' DateDiff plus 1 counts both end days: an anniversary on 1 March and a
                        ' leaving date of 10 March give 10 days.
                        x_DiasVacFaltantes = CInt(DateDiff(DateInterval.Day, FechaUltimoAniversario, mFINIQUITO.FechaBaja) + 1)
                        ' The daily accrual is the yearly vacation entitlement over 365. 12 days a
                        ' year over 100 elapsed days give 12/365*100 = 3.29 days.
                        x_DiasVacPorAnio = x_Trabajador.PrestacionVacaciones / 365
                        ' x_VacProp is 0 at this point, so the pending part is zero and the days
                        ' come only from the accrual.
                        x_VacPend = x_VacProp

                        x_VacProp = x_VacPend + (x_DiasVacPorAnio * x_DiasVacFaltantes)

                        x_DiasPagar = x_VacProp
                        x_PrimaVacacional = ((x_DiasPagar * x_Trabajador.SueldoDiario) + .Item("20A").Total) * (x_Trabajador.PrestacionPrimaVacacional / 100)

                        ' Cap1 keeps the fractional day count, and DVAC and concept 21 read it
                        ' below.
                        .Item("20A").Cap1 = x_VacProp

                        ' At a wage of 300, 3.29 days pay about 986.30, all taxable and added to
                        ' PGR1 on the next step.
                        .Item("20A").Total = (x_DiasPagar * x_Trabajador.SueldoDiario)
                        .Item("PGR1").Total = .Item("PGR1").Total + (x_DiasPagar * x_Trabajador.SueldoDiario)
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        ' Clearing 21 makes the block at the end reseed it with the new day count
                        ' instead of a leftover capture.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then 'Cambio de Patron

                        Dim x_AñosTrabajando As Integer
                        ' The days employed count both the hire date and the leaving date.
                        x_Dias = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' Integer division drops the fraction of a year: 548 days (1.50 years)
                        ' gives 1. The year count is never below 1.
                        x_AñosTrabajando = x_Dias \ 365
                        x_AñosTrabajando = IIf(x_AñosTrabajando <= 0, 1, x_AñosTrabajando)
                        x_VacProp = 0

                        Dim dt_Calculo As DataTable = Nothing

                        ' The lookup uses the company key, the fixed codes SAE and SA, and the
                        ' whole years. Only the first row is read, and a null VACACIONES_DIF gives
                        ' 0 days.
                        dt_Calculo = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", x_AñosTrabajando)

                        If dt_Calculo IsNot Nothing Then

                            ' An empty table makes Rows(0) throw. The catch at the end then
                            ' reports the error, and the F09 values below are not written.
                            Dim dr_Calculo As DataRow = dt_Calculo.Rows(0)

                            x_VacProp = IIf(Not IsDBNull(dr_Calculo("VACACIONES_DIF")), dr_Calculo("VACACIONES_DIF"), 0)

                        End If

                        .Item("20A").Cap1 = x_VacProp
                        ' The F09 amount is days times the daily wage and fully taxable, but this
                        ' branch adds nothing to PGR1.
                        .Item("20A").Total = x_VacProp * x_Trabajador.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    End If

                End If


                ' DVAC receives a day count, not money, whichever branch ran.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1

                ' 21 is seeded only when Cap3 and Cap1 are both zero and the flag is off. Setting
                ' Capturado to True sends p_21_PRIMA_VACACIONAL_FIN_ down its captured path with
                ' these days.
                If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

#Region "BD Prima Vacacional"

    ''' <summary>
    ''' Chooses how vacation premium 21 is computed. The Capturado flag or a nonzero Cap3 sends it
    ''' to p_21_PRIMA_VACACIONAL_CAPTURADA_, and anything else goes to
    ''' p_21_PRIMA_VACACIONAL_PROPORCIONAL_. Because p_20A_VacacionesProporcion may set the flag
    ''' beforehand, the captured path is the one taken whenever it seeded 21.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim x_Periodo As CLS_PERIODO = mPERIODO

                If .Item("21").Capturado = True Or .Item("21").Cap3 <> 0 Then
                    Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, x_Periodo, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, x_Periodo, mCONCEPTOS, mCONCEPTOSANUALES)
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

#End Region

#Region "BE Aguinaldo Proporcional"

    ''' <summary>
    ''' Computes the year-end bonus 30 for the settlement. A capture is taken as an amount.
    ''' Otherwise days are prorated over the current calendar year net of absences, or taken from
    ''' FactoresDiferentes for key F09. The exemption is 30 minimum wages minus what EX30 already
    ''' exempted this year, and the taxable rest goes to PGR2 rather than PGR1.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        Try
            With mCONCEPTOS
                Dim x_Trabajador As CLS_TRABAJADOR = mTRABAJADOR
                Dim x_Periodo As CLS_PERIODO = mPERIODO

                Dim x_DiasPagar As Integer
                Dim x_Valor As Double
                Dim x_Aguinaldo As Double
                Dim val As Double


                ' Cap1 and Cap2 are both read as amounts here, Cap1 first. All three captures zero
                ' give a total of 0.
                If .Item("30").Capturado = True Then

                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If

                Else

                    Dim FechaInicio As Date

                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then ' no es cambio de patron

                        ' The window starts on 1 January of the leaving year.
                        FechaInicio = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

                        ' A worker hired during the leaving year is counted from the hire date
                        ' instead of 1 January.
                        If mFINIQUITO.FechaIngreso >= FechaInicio Then FechaInicio = mFINIQUITO.FechaIngreso

                        Dim Query As Integer = 0
                        ' Absence rows are fetched once and filtered in memory. If GetAusentismos
                        ' returns Nothing, Query stays 0 and no days are deducted.
                        Dim Datos As DataTable = x_Trabajador.GetAusentismos()


                        If Datos IsNot Nothing Then

                            Dim Seleccion() As DataRow
                            ' DataTable.Select expects dates between # signs in month-first order,
                            ' hence the fixed MM/dd/yyyy format. Only absence types F, P, X and S
                            ' reduce the bonus days.
                            Dim Filtro As String = "(fecha_ausentismo>=#" & Format(FechaInicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            Seleccion = Datos.Select(Filtro)
                            Query = Seleccion.Length

                        End If

                        ' Example: from 1 January to 31 March of a non-leap year DateDiff gives
                        ' 89. Two absences make 87, and the +1 below for the inclusive end makes
                        ' 88.
                        x_DiasPagar = DateDiff(DateInterval.Day, FechaInicio, mFINIQUITO.FechaBaja)
                        x_DiasPagar = x_DiasPagar - Query

                        ' A leaving date before the window start yields 0 days instead of a
                        ' negative count.
                        If mFINIQUITO.FechaBaja >= FechaInicio Then
                            x_DiasPagar = x_DiasPagar + 1
                        Else
                            x_DiasPagar = 0
                        End If

                        ' This is the bonus days earned per calendar day. With 15 yearly days and
                        ' 88 days worked, 15/365*88 = 3.62 days, and at a wage of 300 the bonus is
                        ' about 1084.93.
                        x_Aguinaldo = x_Trabajador.PrestacionAguinaldo / 365
                        x_DiasPagar = CInt(x_DiasPagar)

                        val = x_Aguinaldo * x_DiasPagar * x_Trabajador.SueldoDiario
                        ' Cap1 records the bonus days and Total records the money.
                        .Item("30").Cap1 = (x_Aguinaldo * x_DiasPagar)
                        .Item("30").Total = val

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then 'Cambio de Patron

                        Dim x_NoAñosCP As Integer
                        ' The whole years employed, at least 1, select the FactoresDiferentes row,
                        ' as in the vacation calculation.
                        x_DiasPagar = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        x_NoAñosCP = x_DiasPagar \ 365
                        x_NoAñosCP = IIf(x_NoAñosCP <= 0, 1, x_NoAñosCP)
                        x_DiasPagar = 0

                        Dim dt_Calculo As DataTable = Nothing

                        dt_Calculo = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", x_NoAñosCP)

                        If dt_Calculo IsNot Nothing Then

                            Dim dr_Calculo As DataRow = dt_Calculo.Rows(0)

                            ' x_DiasPagar is an Integer, so a fractional AGUINALDO_DIF is rounded
                            ' when it is assigned.
                            x_DiasPagar = IIf(Not IsDBNull(dr_Calculo("AGUINALDO_DIF")), dr_Calculo("AGUINALDO_DIF"), 0)

                        End If

                        .Item("30").Cap1 = x_DiasPagar
                        .Item("30").Total = x_DiasPagar * x_Trabajador.SueldoDiario

                    End If

                End If

                ' The exempt ceiling is 30 minimum wages minus the year's accumulated EX30,
                ' floored at 0. With a minimum wage of 200 and 1000 already exempt, 6000-1000 =
                ' 5000. A bonus of 6500 then gives 5000 exempt and 1500 added to PGR2.
                x_Valor = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30)
                x_Valor = x_Valor - mANUALES.Item("EX30").AcumuladoAnual
                x_Valor = IIf(x_Valor < 0, 0, x_Valor)

                If .Item("30").Total > x_Valor Then
                    .Item("EX30").Total = x_Valor
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = x_Valor
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' Within the ceiling the whole bonus is exempt, and the addition to PGR2 is 0.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

#End Region

#Region "BG Indemnizacion"

    ''' <summary>
    ''' Computes indemnity 32. A capture counts only when the settlement key is not F05: Cap1 is
    ''' days at the daily wage, and Cap2 or Cap3 is an amount. Otherwise the first nonzero of
    ''' AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias and AntiguedadDias sets the days in
    ''' Cap1 and the amount in Total. For F05 the daily rate is Cap3 instead of the wage. No exempt
    ''' split or PGR update happens here; c_EXENTOS_INDEMNIZACION_ does the split later.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        Try
            With mCONCEPTOS.Item("32")

                ' A captured entry with key F05 falls into the else branch and is recalculated
                ' with Cap3 as its daily rate.
                If .Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then

                    If .Cap1 <> 0 Then
                        ' Cap1 days at the daily wage: 20 days at 400 give 8000.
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

                        ' When all four settlement fields are zero, 32 keeps its previous Cap1 and
                        ' Total in both branches.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' A fixed amount is stored together with its day equivalent: 12000 at
                            ' a wage of 400 gives Cap1 of 30.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto

                            'es mas indemnizacion meses
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months count as 30 days: 3 months give 90 days and, at 400 a day,
                            ' 36000.
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario

                            'es mas indemnizacion dias
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario

                            'es mas antiguedad dias
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario


                        End If
                    Else
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' For F05 the daily rate is Cap3: an amount of 9000 with Cap3 of 300
                            ' gives Cap1 of 30.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto

                            'es mas indemnizacion meses
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3

                            'es mas indemnizacion dias
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3

                            'es mas antiguedad dias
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
    ''' Computes indemnity 32A of 20 days per year. A capture is an amount, Cap1 first and then
    ''' Cap2. Otherwise it is computed when the key is F03 or seniority is at least 15. Both
    ''' conditions run the same formula, so meeting both gives the same result. The full total is
    ''' added to PGR3 and marked taxable, and c_EXENTOS_INDEMNIZACION_ later replaces that split.
    ''' </summary>
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try

            With mCONCEPTOS

                Dim Valor As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                ' Cap1 is an amount here, not a day count.
                If mCONCEPTOS.Item("32A").Capturado = True Then
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If
                Else

                    If mFINIQUITO.ClaveFiniquito = "F03" Then

                        Dim y_DiasIndemnizacion As Double
                        y_DiasIndemnizacion = mFINIQUITO.AntiguedadDias
                        ' Years of service come from AntiguedadDias. A fractional part of 0.49 or
                        ' more rounds up to the next whole year; otherwise the fraction is kept.
                        ' 2010/365 = 5.51 becomes 6, while 2000/365 = 5.48 stays 5.48.
                        y_DiasIndemnizacion = y_DiasIndemnizacion / 365

                        ' Decimal.Truncate takes a Decimal, so the Double converts implicitly here
                        ' and back when it is stored.
                        If y_DiasIndemnizacion - Decimal.Truncate(y_DiasIndemnizacion) >= 0.49 Then
                            y_DiasIndemnizacion = Decimal.Add(Decimal.Truncate(y_DiasIndemnizacion), Decimal.One)
                        Else
                            y_DiasIndemnizacion = mFINIQUITO.AntiguedadDias / 365
                        End If

                        ' Cap1 is the year figure times Antiguedad*365. With 6 and an Antiguedad
                        ' of 5.5 it is 6*2007.5 = 12045, and Total multiplies that by the daily
                        ' wage.
                        mCONCEPTOS.Item("32A").Cap1 = (y_DiasIndemnizacion * (mTRABAJADOR.Antiguedad * 365))
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                    End If

                    ' This block runs after the F03 block and, when both conditions hold,
                    ' overwrites its results with the same values.
                    If mTRABAJADOR.Antiguedad >= 15 Then

                        Dim y_DiasIndemnizacion As Double
                        y_DiasIndemnizacion = mFINIQUITO.AntiguedadDias
                        y_DiasIndemnizacion = y_DiasIndemnizacion / 365

                        If y_DiasIndemnizacion - Decimal.Truncate(y_DiasIndemnizacion) >= 0.49 Then
                            y_DiasIndemnizacion = Decimal.Add(Decimal.Truncate(y_DiasIndemnizacion), Decimal.One)
                        Else
                            y_DiasIndemnizacion = mFINIQUITO.AntiguedadDias / 365
                        End If

                        mCONCEPTOS.Item("32A").Cap1 = (y_DiasIndemnizacion * (mTRABAJADOR.Antiguedad * 365))
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                    End If


                End If

                ' PGR3 receives the whole 32A amount, captured or computed. When neither condition
                ' held, whatever Total the entry already had is added.
                mCONCEPTOS.Item("PGR3").Total = mCONCEPTOS.Item("PGR3").Total + mCONCEPTOS.Item("32A").Total
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the retirement bonus 32B. A captured Cap1 or Cap2 is an amount, and without a
    ''' capture the existing Total stays. The whole amount is added to PGR2 and is fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If mCONCEPTOS.Item("32B").Capturado = True Then

                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If

                End If

                mCONCEPTOS.Item("PGR2").Total = mCONCEPTOS.Item("PGR2").Total + mCONCEPTOS.Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "BG Prima antiguedad"

    ''' <summary>
    ''' Computes the seniority premium 33, with the daily base capped at twice SalarioMinimoZona. A
    ''' capture is Cap1 days at the capped base or a Cap2 amount. Otherwise, for key F03 or
    ''' seniority of 15 or more, Total is the base times PrimaAntiguedad times the rounded years,
    ''' and Cap1 stores PrimaAntiguedad. No PGR total or exempt split is set here;
    ''' c_EXENTOS_INDEMNIZACION_ sets the split.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        Try
            Dim Valor As Double = gPARAMS02.SalarioMinimoZona
            Dim antiguedad As Double

            If mCONCEPTOS.Item("33").Capturado = True Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' With a zone minimum of 200 the base is at most 400: a wage of 500 uses 400,
                    ' and a wage of 350 uses 350.
                    If mTRABAJADOR.SueldoDiario > Valor * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (Valor * 2)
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

                    antiguedad = mFINIQUITO.Antiguedad
                    ' Years round up at a fraction of 0.49 or more and are truncated otherwise,
                    ' unlike 32A, which keeps the fraction. 7.6 becomes 8 and 7.4 becomes 7.
                    If antiguedad - Decimal.Truncate(antiguedad) >= 0.49 Then
                        antiguedad = Decimal.Add(Decimal.Truncate(antiguedad), Decimal.One)
                    Else
                        antiguedad = Decimal.Truncate(antiguedad)
                    End If

                    If mTRABAJADOR.SueldoDiario > Valor * 2 Then

                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Example: a base of 400, a PrimaAntiguedad of 12 and 8 years give
                        ' 400*12*8 = 38400.
                        mCONCEPTOS.Item("33").Total = (Valor * 2) * mFINIQUITO.PrimaAntiguedad * antiguedad

                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad

                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * antiguedad

                    End If


                End If

                ' Same computation as the F03 block. When both conditions hold it repeats it with
                ' identical inputs.
                If mTRABAJADOR.Antiguedad >= 15 Then

                    antiguedad = mFINIQUITO.Antiguedad
                    If antiguedad - Decimal.Truncate(antiguedad) >= 0.49 Then
                        antiguedad = Decimal.Add(Decimal.Truncate(antiguedad), Decimal.One)
                    Else
                        antiguedad = Decimal.Truncate(antiguedad)
                    End If

                    If mTRABAJADOR.SueldoDiario > Valor * 2 Then

                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (Valor * 2) * mFINIQUITO.PrimaAntiguedad * antiguedad

                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad

                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * antiguedad

                    End If


                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function


#End Region

    ''' <summary>
    ''' Computes the punctuality award 40B. A capture sets Total from Cap1; otherwise the existing
    ''' Total is kept. The value is added whole to PGR1. p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs later
    ''' in ProcesarCalculoFiniquito and can rewrite 40B's Total and split after this PGR1 addition.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim x_Trabajador As CLS_TRABAJADORc = mTRABAJADOR


                If .Item("40B").Capturado = True Then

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
    ''' Computes the attendance award 41A. A captured Cap2 takes precedence over Cap1, and the
    ''' amount is copied into 53E. Any Total, captured or not, is added to PGR1 as taxable.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim x_Trabajador As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("41A").Capturado = True Then
                    'si se captura se queda lo que venga en captura
                    If .Item("41A").Cap2 <> 0 Then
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


#Region "Premio de Asistencia Centros Cambiarios"

    ''' <summary>
    ''' Computes award 41C as Cap1 days at the daily wage. The same amount is copied into 40B as
    ''' fully taxable, and 41C itself is added to PGR1.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim x_Trabajador As CLS_TRABAJADORc = mTRABAJADOR

                If mCONCEPTOS.Item("41C").Capturado = True Then
                    ' Example: 2 days at a wage of 300 give 600, which 40B also receives.
                    mCONCEPTOS.Item("41C").Total = mCONCEPTOS.Item("41C").Cap1 * x_Trabajador.SueldoDiario

                    mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total
                    mCONCEPTOS.Item("40B").Exento = 0
                    mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento

                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Liquidacion de Fondo de Ahorro"

    ''' <summary>
    ''' Computes the worker's savings-fund payout 44, which is fully exempt. A capture (Cap1, Cap2
    ''' or Cap3) sets the amount and overwrites EX44. Otherwise the saldo 54 balance, when present,
    ''' plus this run's concept 42 total becomes both Total and Exento. EX44 is replaced here, so
    ''' p_44A_LiquidacionFondoAhorroEmpresa, which adds to EX44 in its uncaptured path, has to run
    ''' after this method.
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

                    ' A captured payout is wholly exempt.
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    'si tiene captura se queda 
                    If mSALDOS.Item("54") IsNot Nothing Then
                        ' Without a saldo 54 entry, the previous Total and Exento remain and
                        ' concept 42 is added to them.
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo

                    End If
                    'saldo de fondo de ahorro
                    .Total = .Total + (mCONCEPTOS.Item("42").Total)
                    ' Exento follows Total, so the payout stays fully exempt.
                    .Exento = .Exento + (mCONCEPTOS.Item("42").Total)
                    mCONCEPTOS.Item("EX44").Total = .Exento

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the company savings-fund payout 44A, built like 44 but from saldo 54A plus concept
    ''' 42. Its uncaptured path adds its exempt amount to EX44, while a capture replaces EX44 with
    ''' 44A alone.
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
                    'si tiene captura se queda 
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo

                    End If
                    'saldo de fondo de ahorro
                    .Total = .Total + (mCONCEPTOS.Item("42").Total)
                    .Exento = .Exento + (mCONCEPTOS.Item("42").Total)
                    ' This adds to the EX44 that p_44 wrote, so EX44 ends up holding both payouts.
                    mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("EX44").Total + .Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


#End Region

    ''' <summary>
    ''' Computes grocery vouchers 45. A capture takes Cap1 as the amount; otherwise it is the daily
    ''' wage times payable days times a percentage chosen by worker type. The exempt part is limited
    ''' by a ceiling of one minimum wage per payable day, counting what mANUALES shows as already
    ''' paid this month.
    ''' </summary>
    Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Declared outside the Try so that the catch message can include the worker key.
        Dim x_Trabajador As CLS_TRABAJADORc = Nothing
        Try

            Dim mValeDespensaExcento As Double
            Dim x_DiasPagar As Integer
            Dim val As Double

            Dim Valor As Double
            Dim ValorDia As Double
            Dim Porcentaje As Double
            Dim Dias As Double
            x_Trabajador = mTRABAJADOR

            With mCONCEPTOS

                Dim dVig As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(x_Trabajador.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                dVig = dVig + CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(x_Trabajador.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)

                ' For payable days, DNOM wins whenever it is nonzero, DVIG is used only when DNOM
                ' is 0, and both zero leave 0.
                If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                    x_DiasPagar = CInt(.Item("DVIG").Total)
                ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                    x_DiasPagar = CInt(.Item("DNOM").Total)
                ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                    x_DiasPagar = CInt(.Item("DNOM").Total)
                End If

                ' Seventh days and pending days are added, and the Integer target rounds any
                ' fraction.
                x_DiasPagar = x_DiasPagar + .Item("SEPD").Total + .Item("DPEND").Total


                Valor = gPARAMS02.SalarioMinimoZona
                Dias = 30
                ' ValorDia is the zone minimum wage times payable days, since the *30 and /30
                ' cancel: 200 and 15 days give 3000.
                ValorDia = Valor * Dias
                ValorDia = ValorDia / 30 * x_DiasPagar
                val = 0
                .Item("45").Total = val
                If .Item("45").Capturado Then
                    val = .Item("45").Cap1
                Else

                    ' Worker types starting with S use ValesDespensaSp, and all others use
                    ' ValesDespensaCp.
                    If Mid(x_Trabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
                        Porcentaje = gPARAMS02.ValesDespensaSp
                    Else
                        Porcentaje = gPARAMS02.ValesDespensaCp
                    End If

                    ' Example: a wage of 300, 15 days and 10 % give 450.
                    val = (x_Trabajador.SueldoDiario * x_DiasPagar * Porcentaje)

                End If
                ' Total keeps the amount as computed or captured. The capping and rounding of val
                ' below do not write back to it.
                .Item("45").Total = val
                ' No exempt split is made when Cap2 holds a value or the amount is zero.
                If val <> 0 And .Item("45").Cap2 = 0 Then
                    If ValorDia > 0 Then
                        If val + mANUALES.Item("45").AcumuladoMensual > ValorDia Then
                            val = ValorDia
                        End If
                    End If

                    ' A fraction above 0.5 rounds up, while exactly 0.5 is truncated.
                    If val - Decimal.Truncate(val) > 0.5 Then
                        val = Decimal.Add(Decimal.Truncate(val), Decimal.One)
                    Else
                        val = Decimal.Truncate(val)
                    End If

                    ' The whole voucher amount is exempt while it plus this month's accumulation
                    ' stays within the cap. Otherwise the exempt part is what the cap leaves after
                    ' this month's earlier vouchers, never below 0. The exempt share is booked
                    ' under EX49, and the exempt/taxable split goes on 45 (49 is not set here).
                    mValeDespensaExcento = IIf(.Item("45").Total + mANUALES.Item("45").AcumuladoMensual <= ValorDia, .Item("45").Total, Math.Max(0, ValorDia - mANUALES.Item("45").AcumuladoMensual))
                    ' Example: a total of 3500, 1000 already paid this month and a ceiling of 3000
                    ' give an exempt part of 2000, and 1500 goes to PGR1.
                    .Item("EX49").Total = mValeDespensaExcento
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX49").Total
                    .Item("PGR1").Total = .Item("PGR1").Total + (.Item("45").Total - .Item("EX49").Total)
                    .Item("45").Exento = mValeDespensaExcento
                    .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & x_Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the voucher complement 45A. A Cap2 capture is the amount. With only Cap1, the
    ''' amount is prorated by days solely for company 005 in branches 005 or 012 during a month-end
    ''' period, and it is then capped at 30 minimum wages rounded to a whole number. The result is
    ''' added whole to PGR1 as taxable.
    ''' </summary>
    Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim x_Trabajador As CLS_TRABAJADORc
                x_Trabajador = mTRABAJADOR
                Dim x_Anuales As CLS_COLLECTION_CONCEPTOS

                Dim x_Periodo As CLS_PERIODO

                x_Anuales = mANUALES

                x_Periodo = mPERIODO

                ' The reset means an uncaptured entry, or a Cap1 capture outside the listed
                ' company and branches, contributes 0.
                .Item("45A").Total = 0

                'OBTIENE LA FECHA DE INICIO DE RELACION LABORAL
                x_Trabajador.LoadKardexBasico()

                ' The month length comes from the period's start date.
                Dim DiasDelMes As Double = Date.DaysInMonth(Year(x_Periodo.FechaInicial), Month(x_Periodo.FechaInicial))

                Dim dias As Double
                Dim diasMensual As Double
                Dim diasTotal As Double
                ' Period days are worked, vacation, seventh and pending days minus absences plus
                ' DIASO.
                dias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                dias = dias - .Item("DAUS").Total
                dias = dias + .Item("DIASO").Total

                diasMensual = x_Anuales.Item("DVIG").AcumuladoMensual + x_Anuales.Item("DVAC").AcumuladoMensual + x_Anuales.Item("SEPD").AcumuladoMensual + x_Anuales.Item("DPEND").AcumuladoMensual
                diasMensual = diasMensual - x_Anuales.Item("DAUS").AcumuladoMensual
                diasMensual = diasMensual + x_Anuales.Item("DIASO").AcumuladoMensual

                diasTotal = dias + diasMensual

                Dim Valor As Double
                Dim x_MontoTotal As Double
                Valor = GetSalarioMinimo_(x_Trabajador, x_Periodo)

                ' Ceiling example: a minimum wage of 200 gives 6000.
                x_MontoTotal = Valor * 30

                x_MontoTotal = Math.Round(x_MontoTotal, 0)

                If .Item("45A").Capturado Then

                    If .Item("45A").Cap2 <> 0 Then

                        .Item("45A").Total = .Item("45A").Cap2
                    Else

                        If x_Trabajador.ClaveCompania.Trim = "005" And x_Periodo.IsMesFin = True And x_Trabajador.ClaveSucursal.Trim = "005" Then

                            ' Category C prorates by 30 and the others by the real month length.
                            ' Cap1 of 900, 20 days and a 31-day month give 900/31*20 = 580.65,
                            ' while category C gives 600.
                            If x_Trabajador.CategoriaFactor.Trim = "C" Then
                                .Item("45A").Total = .Item("45A").Cap1 / 30 * dias
                            Else
                                .Item("45A").Total = .Item("45A").Cap1 / DiasDelMes * dias
                            End If

                        End If

                        If x_Trabajador.ClaveCompania.Trim = "005" And x_Periodo.IsMesFin = True And x_Trabajador.ClaveSucursal.Trim = "012" Then

                            If x_Trabajador.CategoriaFactor.Trim = "C" Then
                                .Item("45A").Total = .Item("45A").Cap1 / 30 * dias
                            Else
                                .Item("45A").Total = .Item("45A").Cap1 / DiasDelMes * dias
                            End If

                        End If

                        ' The ceiling applies only to this Cap1 path, not to a Cap2 amount.
                        If .Item("45A").Total > x_MontoTotal Then
                            .Item("45A").Total = x_MontoTotal
                        End If

                    End If
                End If

                ' Added to PGR1 with no exempt part, whichever path ran.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

#Region "Liquidacion de Fondo de Caja de Ahorro"

    '    Clave		Tipo		Descripcion
    '49X		FINIQ1		CAJA DE AHORRO
    '49Y		FINIQ1		LIQ CAJA DE AHORRO
    '49Z		FINIQ1		LIQ. INTERESES CAJA

    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Computes the savings-box payout 49Y. A capture sets the amount from the first nonzero of
        ' Cap1, Cap2 and Cap3; otherwise the saldo 64 balance is used when present. No exempt
        ' split or PGR total is touched.
        Try

            With mCONCEPTOS.Item("49Y")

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
                    'si tiene captura se queda 
                    If mSALDOS.Item("64") IsNot Nothing Then

                        ' Saldo 64 replaces Total, and without that entry the previous Total
                        ' stays.
                        .Total = mSALDOS.Item("64").Saldo

                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The savings-box interest 49Z comes only from a capture; without one the entry stays as it
    ''' was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("49Z")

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

#Region "AD Tabla de Impuestos"

    ''' <summary>
    ''' Computes the monthly income tax for the settlement. Taxable income is PGR1 plus this month's
    ''' accumulated PGR1. It is looked up in tax table 113 for ISR and in table 115 for the
    ''' employment subsidy, and the amounts already withheld or credited this month are subtracted.
    ''' A positive net goes to 51, and a negative net is prorated by days into 51A. Captures of
    ''' PGR1, IMP1, CRED, 51 or 51A override the computed values.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                Dim x_Trabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim x_Anuales As CLS_COLLECTION_CONCEPTOS
                x_Anuales = mANUALES

                Dim IsrEnTablas As Double
                Dim LimiteInferior As Double
                Dim CuotaFija As Double
                Dim Excedente As Double
                Dim SubsidioAlEmpleo As Double
                Dim x_Periodo As CLS_PERIODO
                x_Periodo = mPERIODO
                Dim CalculoParaProyeccion As Integer
                CalculoParaProyeccion = x_Periodo.SecuenciasMes - x_Periodo.SecuenciaActual + 1


                Dim Dias As Double
                Dias = 0
                ' These are the days used to prorate a net subsidy: worked, vacation, seventh and
                ' pending days.
                Dias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total

                Dim ImporteGravadoParaISR As Double

                If CalculoParaProyeccion <= 0 Then
                    CalculoParaProyeccion = 1
                End If


                ' A captured PGR1 replaces the month's base outright, without adding the monthly
                ' accumulation.
                If .Item("PGR1").Capturado = True Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    ImporteGravadoParaISR = .Item("PGR1").Total
                Else
                    ImporteGravadoParaISR = .Item("PGR1").Total + x_Anuales.Item("PGR1").AcumuladoMensual
                End If

                Dim x_Tabla As CLS_TABLAS_IMPUESTOS
                Dim x_Tablac114 As CLS_TABLAS_IMPUESTOS
                Dim x_Tablac115 As CLS_TABLAS_IMPUESTOS

                x_Tabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ImporteGravadoParaISR)
                x_Tablac114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ImporteGravadoParaISR)
                x_Tablac115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ImporteGravadoParaISR)


                'se obtiene el impuesto segun la tabla de impuestos
                If .Item("IMP1").Capturado = True Then
                    ' A captured IMP1 is used as is, with no monthly accumulation subtracted.
                    .Item("IMP1").Total = .Item("IMP1").Cap1
                Else
                    LimiteInferior = x_Tabla.LimiteInferior
                    CuotaFija = x_Tabla.CuotaFija
                    Excedente = x_Tabla.Excedente / 100
                    ' Example: a base of 10000, a lower limit of 8000, a rate of 20 % and a fixed
                    ' fee of 500 give 2000*0.2+500 = 900. With 300 already withheld this month,
                    ' IMP1 is 600.
                    IsrEnTablas = (ImporteGravadoParaISR - LimiteInferior) * Excedente + CuotaFija
                    .Item("IMP1").Total = IsrEnTablas - x_Anuales.Item("IMP1").AcumuladoMensual

                End If

                If .Item("CRED").Capturado = True Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                Else
                    ' The subsidy is the CuotaFija of table 115 for the same base, minus the
                    ' subsidy already credited this month.
                    SubsidioAlEmpleo = x_Tablac115.CuotaFija
                    .Item("CRED").Total = SubsidioAlEmpleo - x_Anuales.Item("CRED").AcumuladoMensual
                End If

                Dim x_ImporteParaISR As Double
                x_ImporteParaISR = .Item("IMP1").Total - .Item("CRED").Total
                ' A zero or negative net means the subsidy exceeds the tax. The difference is
                ' scaled from 30 days to the period days and kept negative in 51A: a net of -60
                ' over 15 days gives -30.
                If x_ImporteParaISR > 0 Then

                    .Item("51").Total = x_ImporteParaISR
                    .Item("51A").Total = 0

                Else
                    .Item("51").Total = 0
                    x_ImporteParaISR = (x_ImporteParaISR / 30) * Dias
                    .Item("51A").Total = x_ImporteParaISR

                End If


                ' A captured 51 wins over the computed split and clears 51A.
                If .Item("51").Capturado = True Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If


                ' This is checked after 51, so when both are captured 51A wins and 51 is zeroed.
                If .Item("51A").Capturado = True Then
                    .Item("51A").Total = .Item("51A").Cap1
                    .Item("51").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


#End Region

    ''' <summary>
    ''' Computes the voucher deduction 53. A capture sets it from Cap1; otherwise it mirrors voucher
    ''' earning 45, with negatives turned into 0. It reads 45's Total, so it must run after
    ''' p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("53").Capturado = True Then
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

#Region "DE FONDO DE AHORRO"

    ''' <summary>
    ''' Computes the savings-fund return 54B. A capture sets the amount. Otherwise, only when saldo
    ''' 54 exists, it is saldo 54 plus saldo 54A (0 if absent) plus twice this run's concept 42,
    ''' minus the 54B already paid this year. Example: 5000 + 5000 + 2*200 - 1000 = 9400.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS
                Dim mAcumuladoAnualFa As Double = mANUALES.Item("54B").AcumuladoAnual
                With .Item("54B")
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
                        'si tiene captura se queda 

                        If mSALDOS.Item("54") IsNot Nothing Then
                            .Total = (mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") IsNot Nothing, mSALDOS.Item("54A").Saldo, 0) + (mCONCEPTOS.Item("42").Total * 2)) - mAcumuladoAnualFa

                        End If
                    End If
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


#End Region

    ''' <summary>
    ''' Computes union dues 58. Total starts at 0, a capture sets it from Cap1, and otherwise dues
    ''' apply only when DVIG is nonzero.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim x_Trabajador As CLS_TRABAJADORc = mTRABAJADOR

                Dim x_Periodo As CLS_PERIODO

                x_Periodo = mPERIODO
                Dim Porcentaje As Double = gPARAMS02.SalarioMinimoZona

                With mCONCEPTOS.Item("58")
                    .Total = 0
                    If .Capturado = True Then
                        .Total = .Cap1
                    Else
                        If mCONCEPTOS.Item("DVIG").Total <> 0 Then
                            ' And binds tighter than Or. The fixed CuotaSindicalMonto is therefore
                            ' charged either to category S workers when the amount is nonzero and
                            ' the company is none of 001, 002, 003, 004, 006, 009 or 012, or to
                            ' any company 005 worker outside branch 005, whatever the category or
                            ' amount.
                            If x_Trabajador.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (x_Trabajador.ClaveCompania.Trim <> "001" And x_Trabajador.ClaveCompania.Trim <> "002" _
                                And x_Trabajador.ClaveCompania.Trim <> "003" And x_Trabajador.ClaveCompania.Trim <> "004" _
                                And x_Trabajador.ClaveCompania.Trim <> "006" _
                                And x_Trabajador.ClaveCompania.Trim <> "012" _
                                And x_Trabajador.ClaveCompania.Trim <> "009") _
                                Or x_Trabajador.ClaveCompania.Trim = "005" And x_Trabajador.ClaveSucursal.Trim <> "005" Then
                                .Total = gPARAMS02.CuotaSindicalMonto
                            ElseIf x_Trabajador.CategoriaFactor.Trim = "S" Then
                                If x_Trabajador.ClaveCompania.Trim = "003" Then
                                    .Total = x_Trabajador.SueldoDiario * 0.03 * mCONCEPTOS.Item("DNOM").Total
                                End If
                                If x_Trabajador.ClaveCompania.Trim = "009" And mCONCEPTOS.Item("DNOM").Total > 0 Then
                                    .Total = (gPARAMS02.CuotaSindicalMonto * 2) - mANUALES.Item("58A").AcumuladoMensual
                                End If
                            End If
                        End If
                    End If
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the life insurance deduction 58A for companies 009 and 012, category S, with at
    ''' least one payroll day. Without a capture it tops the month up to 69: with 40 already
    ''' deducted it charges 29, and at 69 or more it leaves Total untouched.
    ''' </summary>
    Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim x_Trabajador As CLS_TRABAJADORc = mTRABAJADOR

                Dim x_Periodo As CLS_PERIODO

                x_Periodo = mPERIODO

                If x_Trabajador.ClaveCompania.Trim = "009" Or x_Trabajador.ClaveCompania.Trim = "012" Then

                    If x_Trabajador.CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then

                        With mCONCEPTOS.Item("58A")


                            If .Capturado = True Then
                                .Total = .Cap1
                            Else
                                If mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                    .Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                End If
                            End If
                        End With
                    End If
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same top-up scheme as 58A with a monthly target of 5, so 2 already deducted gives
    ''' 3.
    ''' </summary>
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim x_Trabajador As CLS_TRABAJADORc = mTRABAJADOR

                Dim x_Periodo As CLS_PERIODO

                x_Periodo = mPERIODO

                If x_Trabajador.ClaveCompania.Trim = "009" Or x_Trabajador.ClaveCompania.Trim = "012" Then

                    If x_Trabajador.CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then

                        With mCONCEPTOS.Item("58B")


                            If .Capturado = True Then
                                .Total = .Cap1
                            Else
                                If mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                    .Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                End If
                            End If
                        End With
                    End If
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes housing insurance 66, taken only when credit deduction 56 is nonzero and otherwise
    ''' set to 0. A capture uses the first nonzero of Cap1, Cap2 and Cap3. Otherwise it charges what
    ''' is missing from PolizaSeguroInfonavit in the bimester: a policy of 30 with 15 already
    ''' deducted gives 15.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim x_Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim x_Periodo As CLS_PERIODO = mPERIODO

            With mCONCEPTOS
                ' Without a nonzero deduction 56, 66 is forced to 0 even when it is captured.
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
                        If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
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

#Region "SOBREGIROS"

    ''' <summary>
    ''' Overdraft 99 is only loaded from Cap1 when captured; nothing is computed.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim x_Trabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim x_Periodo As CLS_PERIODO = mPERIODO
                Dim ClaveConcepto As String = "99"

                With .Item(ClaveConcepto)
                    If .Capturado = True Then
                        .Total = .Cap1
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "CX DIAS DE INCAPACIDADES PARA RASTREO_INCAPACIDADES"

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'la definicion de la nomina para finiquitos evita el cx del reloj checador
            With mCONCEPTOS
                Dim x_Trabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim x_Periodo As CLS_PERIODO = mPERIODO
                Dim ClaveConcepto As String = "DINCAP"

                Dim x_DiasIncapacidadEG As Integer = 0
                Dim x_FechaInicial As Date
                Dim x_FechaFinal As Date

                Dim x_DiasAusentismo1 As Integer = 0
                Dim x_DiasIncapacidades As Integer
                Dim x_DiasAusentismo As Integer = 0

                If .Item(ClaveConcepto).Capturado = True Then
                    .Item(ClaveConcepto).Total = .Item(ClaveConcepto).Cap1

                Else
                    'PROGRAMADO PARA TER
                    'UN NOMINA DE FINIQUITO, POR LO CUAL NO ES NECESARIO HACER CX AL RELAJ CHECADOR
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        x_FechaInicial = x_Periodo.FechaCorteInicial
                        x_FechaFinal = x_Periodo.FechaCorteFinal
                    Else
                        x_FechaInicial = x_Periodo.FechaInicial
                        x_FechaFinal = x_Periodo.FechaFinal
                    End If

                    ' A last movement date inside the window moves the window start to that date,
                    ' so days before it are not counted.
                    If x_Trabajador.FechaUltimoMov >= x_FechaInicial And x_Trabajador.FechaUltimoMov <= x_FechaFinal Then
                        x_FechaInicial = x_Trabajador.FechaUltimoMov
                    End If


                    Dim Datos As DataTable = x_Trabajador.GetAusentismos()

                    If Datos IsNot Nothing Then

                        Dim Seleccion() As DataRow
                        ' The # delimiters and MM/dd/yyyy format follow DataTable.Select date
                        ' syntax, and each matching row counts as one day.
                        Dim Filtro As String = "(fecha_ausentismo>=#" & Format(x_FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(x_FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                        Seleccion = Datos.Select(Filtro)
                        x_DiasAusentismo1 = Seleccion.Length

                    End If

                    .Item(ClaveConcepto).Total = x_DiasAusentismo1

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function
#End Region

#Region "CX DIAS DE FALTAS INJUSTIFICADAS"

    ''' <summary>
    ''' Counts unjustified absence days DIASF. A capture sets Total from Cap1. Otherwise the days
    ''' are counted only when PagoVigencia is NO, and the entry is left unchanged for any other
    ''' setting.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                Dim x_Trabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim x_Periodo As CLS_PERIODO = mPERIODO
                Dim ClaveConcepto As String = "DIASF"

                Dim x_FechaInicial As Date
                Dim x_FechaFinal As Date
                Dim x_DiasAusentismo1 As Integer = 0

                If .Item(ClaveConcepto).Capturado = True Then
                    .Item(ClaveConcepto).Total = .Item(ClaveConcepto).Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            x_FechaInicial = x_Periodo.FechaCorteInicial
                            x_FechaFinal = x_Periodo.FechaCorteFinal
                        Else
                            x_FechaInicial = x_Periodo.FechaInicial
                            x_FechaFinal = x_Periodo.FechaFinal
                        End If

                        If x_Trabajador.FechaUltimoMov >= x_FechaInicial And x_Trabajador.FechaUltimoMov <= x_FechaFinal Then
                            x_FechaInicial = x_Trabajador.FechaUltimoMov
                        End If

                        'no se toman en cuenta para el rell nomina ni cx
                        Dim Filtro As String = "(cve146='" & x_Trabajador.Clave.Trim & "')"
                        ' The count is the number of rows in the shared gdtFALTAS table whose
                        ' cve146 equals the worker key. The filter does not restrict by date.
                        Dim Seleccion() As DataRow
                        Seleccion = MOD_TABLAS.gdtFALTAS.Select(Filtro)
                        x_DiasAusentismo1 = Seleccion.Length

                        ' Payroll type 1 counts at most 6 days, so 9 rows give 6.
                        If x_Trabajador.ClaveTipoNomina.Trim = "1" And x_DiasAusentismo1 > 6 Then
                            x_DiasAusentismo1 = 6
                        End If

                        .Item(ClaveConcepto).Cap1 = x_DiasAusentismo1
                        .Item(ClaveConcepto).Total = x_DiasAusentismo1
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

#End Region

#Region "AX CALCULA DIAS TRABAJADOS"

    ''' <summary>
    ''' Computes worked days DVIG for the settlement. A nonzero Cap1 or the capture flag sets it
    ''' directly. Otherwise it is days worked minus vacation days, limited to 15 for non-SA workers
    ''' in a month-end period when PagoConfianza is on. Negative results are floored at 0.
    ''' </summary>
    Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DiasTOTALES As Integer = 0
        Dim x_Trabajador As CLS_TRABAJADORc = Nothing
        Try

            x_Trabajador = mTRABAJADOR
            Dim x_Periodo As CLS_PERIODO = mPERIODO

            With mCONCEPTOS
                ' A nonzero Cap1 counts as a capture even when the flag is off.
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado = True Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else

                    If gPARAMS02.PagoConfianza Then

                        If x_Trabajador.TipoTrabajador.Trim <> "SA" And x_Periodo.IsMesFin = True Then

                            ' Both the period length and the worked days must pass the threshold.
                            ' 16 days worked with 3 vacation days give 12, and 14 worked give 11.
                            If x_Periodo.Dias >= 15 And x_Trabajador.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = x_Trabajador.DiasTrabajados - .Item("DVAC").Total
                            End If

                        Else
                            .Item("DVIG").Total = x_Trabajador.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = x_Trabajador.DiasTrabajados - .Item("DVAC").Total
                    End If


                End If

                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & x_Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

#Region "C DIAS POR AUSENTISMO"

    ''' <summary>
    ''' Counts absence days DAUS over the period cut dates, then subtracts them from DVIG with a
    ''' floor of 0. It has to run after DVIG is set: a DVIG of 15 with 3 absences leaves 12.
    ''' </summary>
    Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim x_Trabajador As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS

                Dim mes As Integer
                Dim ano As Integer
                Dim Datos As DataTable
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                Dim x_Periodo As CLS_PERIODO = mPERIODO
                mes = CInt(x_Periodo.FechaCorteFinal.Month.ToString) - 1
                ano = CInt(x_Periodo.FechaCorteFinal.Year.ToString)

                If mes <= 0 Then
                    mes = 12
                    ano = ano - 1
                End If
                FechaInicial = "23/" & mes & "/" & ano

                FechaFinal = CDate("22/" & x_Periodo.FechaCorteFinal.Month.ToString & "/" & x_Periodo.FechaCorteFinal.Year.ToString)

                ' When GetAusentismos returns Nothing, DiasAusentismo keeps its Integer default of
                ' 0.
                Datos = x_Trabajador.GetAusentismos()


                Dim DiasAusentismo As Integer

                If Datos IsNot Nothing Then

                    Dim Seleccion() As DataRow
                    ' Both ends of the filter use the period cut dates.
                    Dim Filtro As String = "(fecha_ausentismo>=#" & Format(x_Periodo.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(x_Periodo.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    Seleccion = Datos.Select(Filtro)
                    'DIAS FALTA +DIAS ALTA POR ACCIDENTE DE TRABAJO + DIAS INCAPACIDAD EG + DIAS INCAPACIDAD MATERNIDAD
                    '+ DIAS INCAPACIDAD RT + DIAS PERMISO SOLIDARIO TOTAL + DIAS DE PERMISO SIN SUELDO TOTAL 
                    '+ DIAS DE PERMISO CON SUELDO TOTAL
                    DiasAusentismo = Seleccion.Length

                End If

                .Item("DAUS").Total = 0
                .Item("DAUS").Total = DiasAusentismo

                .Item("DVIG").Total = .Item("DVIG").Total - .Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

#End Region

#Region "CC TOTA NOMINA EN EFECTIVO"

    ''' <summary>
    ''' Computes net pay TOTA as PERC minus DEDU, rounded to a whole amount. The rounding residue
    ''' goes to REDO and is added to DEDU, so that PERC minus DEDU equals the rounded net.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Math.Round with no mode rounds halves to even. A net of 1234.56 gives 1235 and a
                ' REDO of -0.44, lowering DEDU; 1234.40 gives 1234 and a REDO of 0.40.
                Dim x_Entera As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim x_Residuo As Double = .Item("TOTA").Total - x_Entera
                x_Residuo = Math.Round(x_Residuo, 2)

                .Item("REDO").Total = x_Residuo
                .Item("TOTA").Total = x_Entera
                .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total

            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

#End Region
    ''' <summary>
    ''' Splits the exemption for indemnity 32, 20-day indemnity 32A and seniority premium 33 from a
    ''' single ceiling of 90 SalarioMinimoDf wages per year of service, used in that order. It sets
    ''' EX32, EX32A and EX33 and each concept's Exento and Gravado. It replaces the splits set by
    ''' the concept methods, so it must run after them.
    ''' </summary>
    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Years are rounded to a whole number with halves to even: 4.5 gives 4 and 5.5 gives
            ' 6.
            Dim x_Antiguedad As Integer = Math.Round(mTRABAJADOR.Antiguedad, 0)

            Dim x_SM As Double = gPARAMS02.SalarioMinimoDf
            ' Example: a wage of 200 and 5 years give 200*90*5 = 90000.
            Dim x_ExentoAntig As Double = (x_SM * 90) * x_Antiguedad

            Dim total As Double = (mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total)
            Dim Pagot20diasaño As Double = mCONCEPTOS.Item("32").Total
            Dim PagoAnual20dias As Double = mCONCEPTOS.Item("32A").Total
            Dim PagotAntiguedad As Double = mCONCEPTOS.Item("33").Total

            Dim EX_20DiasAño As Double = 0
            Dim EX_20diasAntiguedad As Double = 0
            Dim EX_Antiguedad As Double = 0

            ' A total of zero or less leaves every exemption at 0.
            If total > 0 Then

                'Datos del trabajador que no rebasan lo 
                If total <= x_ExentoAntig Then
                    ' When the sum fits under the ceiling, every concept is fully exempt.
                    EX_20DiasAño = Pagot20diasaño
                    EX_20diasAntiguedad = PagoAnual20dias
                    EX_Antiguedad = PagotAntiguedad
                Else
                    'total rebaso los 90 smdf    

                    If Pagot20diasaño >= x_ExentoAntig Then 'total rebaso los 90 smdf por concepto de 20 dias x año
                        ' If 32 alone reaches the ceiling it takes all of it, and 32A and 33 keep
                        ' 0 exempt.
                        EX_20DiasAño = x_ExentoAntig
                        'total no rebasa los 90 dias pero use su exento 
                        ' en la exencion de 20 dias por año
                    Else
                        ' Example with a ceiling of 90000: 32 = 70000 is exempt in full, 32A =
                        ' 15000 fits in the remaining 20000, and 33 = 10000 gets only the last
                        ' 5000.
                        EX_20DiasAño = Pagot20diasaño
                        ' total no rebaso los 90 dias por indemnizacion 
                        If PagoAnual20dias >= x_ExentoAntig - EX_20DiasAño Then
                            EX_20diasAntiguedad = x_ExentoAntig - EX_20DiasAño

                        Else
                            EX_20diasAntiguedad = PagoAnual20dias
                            If PagotAntiguedad >= x_ExentoAntig - EX_20DiasAño - EX_20diasAntiguedad Then
                                EX_Antiguedad = x_ExentoAntig - EX_20DiasAño - EX_20diasAntiguedad

                            Else
                                EX_Antiguedad = PagotAntiguedad

                            End If
                        End If
                    End If

                End If

            Else

                EX_20DiasAño = 0
                EX_20diasAntiguedad = 0
                EX_Antiguedad = 0

            End If

            mCONCEPTOS.Item("EX32").Total = EX_20DiasAño
            mCONCEPTOS.Item("EX32A").Total = EX_20diasAntiguedad
            mCONCEPTOS.Item("EX33").Total = EX_Antiguedad

            mCONCEPTOS.Item("32").Exento = EX_20DiasAño
            mCONCEPTOS.Item("32A").Exento = EX_20diasAntiguedad
            mCONCEPTOS.Item("33").Exento = EX_Antiguedad

            ' Gravado is the rest of each concept. These taxable amounts are not added to any PGR
            ' entry here.
            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

#Region "procesa calculo finiquito"

    ''' <summary>
    ''' Runs the whole settlement calculation in a fixed order over the shared concept collection.
    ''' Day counters come first because the earnings read them. p_20A comes before p_21, and the
    ''' indemnity concepts come before c_EXENTOS_INDEMNIZACION_. The earning, exempt and taxable
    ''' totals are built before income tax, which the later deductions follow. An exception that
    ''' escapes a step stops the rest of the sequence and is reported here, but the steps defined in
    ''' this file catch their own exceptions.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            ' Calls go through Me, so a derived class's overrides of the Overridable methods are
            ' the ones used.
            Dim c As CLS_CRYSTAL_SELMERO_fin = Me


            ' Day counters run first, because the earnings and deductions below read DIASF, DAUS,
            ' DVAC, DVIG and DNOM.
            c.c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c.c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c.c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)         'DIASO       Dias por Permiso Solidario  
            c.c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)        'DIASP       Dias por Permiso sin Sueldo
            c.c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)            'DIASR       Dias por Retardo
            c.c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)            'DIASS       Dias por Suspendido
            c.c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)            'DAUS      Dias por Ausentismos
            c.c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c.c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Dias de Descanso **
            c.c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)            'DIASX    Dias de Descanso Extra por Vacaciones
            c.c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)          'DVAC       Dias Vacaciones Pagadas
            c.c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)            'DVIG       Dias Vigencia
            c.c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Seventh-day counting runs only for SEMANAL periods whose payroll type is not 6.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c.c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)              'SEPD       Septimo Dia Pagado
            End If


            ' From here on each earning adds its taxable part to the PGR entries the totals read
            ' later.
            c.p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c.p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c.p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c.p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c.p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c.p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c.p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)         'RESTAR DIAS
            c.p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)         'RESTAR DIAS
            c.p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c.p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c.p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)          'RESTAR DIAS
            c.p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)              '-ACUMULADO EXENTO
            c.p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)              '-ACUMULADO EXENTO
            c.p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)           'DIAS PENDIENTES
            c.p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)          '-ACUMULADO SUELDO MES
            c.p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)               '-ACUMULADO SUELDO MES
            c.p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)              '-ACUMULADO SUELTO MES
            c.p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c.p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)       'ACUMULADO
            c.p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)       'ACUMULADO

            c.p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)           '-ACUMULADO EXENTO
            c.p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c.p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '-ACUMULADO EXENTO
            c.p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)             '-ACUMULADO EXENTO
            c.p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)               'SOLO PARA MES DE ABRIL      '-ACUMULADO EXENTO
            c.p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)            '-ACUMULADO PAGADO ANUAL
            c.p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c.p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c.p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c.p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            c.p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' This must follow p_20_VACACIONES_ and precede p_21, which reads the 21 capture it
            ' seeds.
            c.p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            c.p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c.p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c.p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)          'PREMIO DE PRODUCTIVIDAD
            c.p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c.p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c.p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                 'Incentivo
            c.p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)               'Ayuda de Renta
            c.p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)            'Ayuda de Gasolina
            c.p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)             'Ayuda de Transporte
            c.p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)             'Utiles Escolares

            c.p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c.p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                   'BONO PERIODO
            c.p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)            'BONO PRODUCTIVIDAD
            c.p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The year-end bonus puts its taxable part into PGR2 and reads the year's EX30 from
            ' mANUALES.
            c.p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)         'ANUALES

            c.p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)              'GRATIFICACION ESPECIAL F01 F02

            'indemnizaciones
            c.p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c.p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)            'ANUALES
            c.p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c.p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)            'ANUALES
            ' Runs after 32, 32A and 33 so that it sees their final totals.
            c.c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c.p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)        'PREMIO PUNT
            c.p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)       'PREMIO PUNT
            c.p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c.p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c.p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            c.p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)  'premio asistencia centros pagos fines semanas
            c.p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'Nueva seleccion
            c.p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'Nueva seleccion

            c.p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")            'fondo de ahorro

            'VALES DE GASOLINA
            c.p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'EXENCION DE VALES DE DESPENSA
            c.p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c.p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            c.p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)               'p
            c.p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            c.p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            c.p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                'Ajuste a sueldos Netos

            c.p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)        '2021 plus

            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            ' The earning, exempt and taxable totals are built before the tax step so that d_51
            ' sees the final PGR1.
            c.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Balance-driven deductions, with LiqPrestamos passed on, run after the totals and
            ' before income tax.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")


            ' Values 1 and 3 both use the monthly settlement variant and 2 uses
            ' d_51_ISPT_Proyecta; any other value computes no tax in this step.
            Select Case gPARAMS02.ISPTProyectaPeriodo
                Case 1
                    c.d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 2
                    c.d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 3
                    c.d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End Select

            c.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)            'ISPT DEL MES
            c.d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            c.d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)            'Ajuste al crédito al salario ISR
            c.d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Runs after p_45 so that it mirrors the final voucher total.
            c.d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c.d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            c.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The housing credit deduction is taken only when DVIG is positive after absences.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                c.d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            c.d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c.d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)         'Cuota Sindical
            c.d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c.d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            c.d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)            'DESCUENTO COMEDOR EMPLEADOS
            c.d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Housing insurance follows the same DVIG test and also needs deduction 56, which
            ' d_56_CreditoInfonavit may set above.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                c.d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            c.d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'SOLO CARGA CAPTURA

            ' Provisions come after all deductions, once the earnings and taxes are settled.
            c.c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c.c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c.c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c.c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c.c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)               'SAR PROVISION
            c.c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    'PRIMA DE VACACIONES

            ' PERC is recomputed after the provisions, and DEDU and the net pay follow from it.
            c.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)



        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub
#End Region


End Class
