' Computes the payroll amounts owed to a worker whose employment ends on FechaBaja, by reading and
' writing entries of one shared concept collection keyed by code strings such as "10", "20A",
' "PGR1" or "DVIG". Most methods follow the same pattern: when an entry is Capturado, its Total
' comes from the typed-in Cap1, Cap2 or Cap3 values; otherwise it is derived from the worker,
' period, settlement record, saved balances and the global gPARAMS02 parameters. Perceptions are
' then split into Exento and Gravado against a daily base chosen between UMA_Diario and
' SalarioMinimoDf, and taxable parts are often added into PGR1. ProcesarCalculoFiniquito fixes the
' order: day counts first, then perceptions, totals, tax and deductions, provisions and final
' totals, so later steps read what earlier ones wrote. Each method catches its own exceptions and
' shows a message box, so one failing step leaves its concepts partly updated and the sequence
' continues.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MIGRACION
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.FUNCIONES
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

Partial Public Class CLS_CRYSTAL_NAR_033_fin
    Inherits CLS_CRYSTAL_NAR_033

    Dim OPERACION As String

    ''' <summary>
    ''' Fills concepts 10, 11, 17 and 18 and their exempt mirrors EX10, EX17 and EX18. Concepts 10,
    ''' 17 and 18 share one exemption cap, consumed in that order: 17 subtracts what EX10 already
    ''' took and 18 subtracts EX10 and EX17. Concept 11 is always fully taxable. Taxable portions
    ''' are added into PGR1, so calling this twice without resetting PGR1 counts them twice. The
    ''' mCONCEPTOSHrs argument is not read here.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                Dim mTRABAJADORx As CLS_TRABAJADOR = mTRABAJADOR
                Dim mPERIODOKx = mPERIODO
                Dim mCONCEPTOSx = mCONCEPTOS

                ' Only 10, 11 and EX10 are zeroed at the start; 17, 18, EX17 and EX18 keep
                ' whatever Total they already had when they are not captured, and the caps for 17
                ' and 18 read EX10 and EX17 as they stand at that moment.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' The multiplier comes from Cap1 of concept 10 alone and is reused in the caps for
                ' 17 and 18: under 9 it is 1, from 9 on it is 2. IIf evaluates both branches
                ' before choosing, which is harmless here because both are constants.
                Dim ValorIIF As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then
                    ' Cap1 with no Cap2 prices hours at the daily wage divided by 8, doubled: 400
                    ' a day and 4 hours gives 400 / 8 * 2 * 4 = 400. Cap2 alone is taken as an
                    ' amount. When both are nonzero, or both are zero, neither branch runs and
                    ' Total stays at the 0 set above.
                    If (.Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0) Then
                        .Item("10").Total = mTRABAJADORx.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' The daily base is UMA_Diario when the concept's Exento_UMA flag is set,
                    ' otherwise SalarioMinimoDf; the flag is read per concept, so 10, 17 and 18
                    ' may use different bases.
                    Dim UMA_D As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Cap for the period: base * 5 * ValorIIF. With a base of 100 and ValorIIF 1
                    ' this is 500; with ValorIIF 2 it is 1000.
                    Dim UMA_DIAS As Double = UMA_D * 5 * ValorIIF

                    ' A worker whose daily wage is at or below SalarioMinimoDf gets the whole
                    ' amount as exempt, and nothing is added to PGR1 for this concept.
                    If mTRABAJADORx.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else

                        ' Only half of the amount is eligible for exemption. With Total 400 and
                        ' cap 500, half is 200, which fits, so EX10 = 200, Exento = 200, Gravado =
                        ' 200 and PGR1 grows by 200.
                        If .Item("10").Total / 2 <= UMA_DIAS Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else

                            ' When half the amount exceeds the cap, exactly the cap is exempt and
                            ' the rest is taxable: Total 1400, cap 500 gives Exento 500, Gravado
                            ' 900, PGR1 += 900.
                            .Item("EX10").Total = UMA_DIAS
                            .Item("PGR1").Total += (.Item("10").Total - UMA_DIAS)
                            .Item("10").Exento = UMA_DIAS
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If

                    End If

                End If

                If .Item("11").Capturado Then
                    ' Concept 11 is computed only when captured, at three times the hourly rate
                    ' with no exemption: 400 / 8 * 3 * 2 hours = 300, all of it added to PGR1 and
                    ' Gravado.
                    .Item("11").Total = mTRABAJADORx.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If


                'Segundo
                If .Item("17").Capturado Then
                    ' Unlike concept 10, Cap1 here is multiplied by the full daily wage without
                    ' dividing by 8: 400 * 2 * 1 = 800.
                    If (.Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0) Then
                        .Item("17").Total = mTRABAJADORx.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    Dim UMA_D As Double = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim UMA_DIAS As Double = UMA_D * 5 * ValorIIF

                    If mTRABAJADORx.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The cap is shared with concept 10. With cap 500, EX10 200 and Total 800,
                        ' half is 400 and 400 + 200 = 600 exceeds 500, so the else branch gives
                        ' EX17 = 500 - 200 = 300, Gravado 500 and PGR1 += 500.
                        If (.Item("17").Total / 2 + .Item("EX10").Total) <= UMA_DIAS Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' The remaining room is the cap minus what EX10 already used, and the
                            ' taxable remainder is Total minus that room.
                            .Item("EX17").Total = UMA_DIAS - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = UMA_DIAS - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If

                End If

                'Tercero
                If .Item("18").Capturado Then
                    ' Same pricing as concept 17: Cap1 times twice the daily wage, or Cap2 as an
                    ' amount.
                    If (.Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0) Then
                        .Item("18").Total = mTRABAJADORx.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    Dim UMA_D As Double = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim UMA_DIAS As Double = UMA_D * 5 * ValorIIF

                    If mTRABAJADORx.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' The third concept sees the room left after both EX10 and EX17. With cap
                        ' 500, EX10 200, EX17 300, nothing is left, so any amount for 18 is fully
                        ' taxable.
                        If (.Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total) <= UMA_DIAS Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = UMA_DIAS - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = UMA_DIAS - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If

                End If

            End With

        Catch ex As Exception
            ' The message only reports the error; totals already written before the failure stay
            ' in the collection.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 19 and its exempt mirror EX19 from either a day count in Cap2 or a count in
    ''' Cap1, with Cap2 taking priority. Only the Cap1 path applies the exclusion rules by worker
    ''' type, department, position and rest day. The exempt limit is the daily base times the number
    ''' of days, and only the excess is added to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODOx As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                Dim mCONCEPTOSx = mCONCEPTOS
                Dim UMA_D As Double
                ' Entered when either capture field is nonzero or the concept is flagged as
                ' captured; with both fields zero and the flag set, neither inner branch runs and
                ' nothing is written.
                If (.Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0) Or .Item("19").Capturado = True Then

                    If .Item("19").Cap2 <> 0 Then 'Si se capturo dias
                        ' Amount = days * daily wage * PrimaDominical. With 2 days, a wage of 400
                        ' and a rate of 0.25 this is 200.
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADORx.SueldoDiario * gPARAMS02.PrimaDominical

                        UMA_D = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' The test is strictly greater: with a base of 100 and 2 days the limit is
                        ' 200, so an amount of exactly 200 goes to the else branch and is fully
                        ' exempt.
                        If .Item("19").Total > (UMA_D * .Item("19").Cap2) Then
                            .Item("EX19").Total = UMA_D * .Item("19").Cap2

                            .Item("PGR1").Total += (.Item("19").Total - (UMA_D * .Item("19").Cap2))

                            .Item("19").Exento = UMA_D * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    ElseIf .Item("19").Cap1 <> 0 Then

                        'Si se captura la fecha de un domingo
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADORx.TipoTrabajador.Trim()) Then
                            ' An excluded worker gets Capturado cleared and the method returns
                            ' before Total, EX19 or PGR1 are touched, so those keep whatever
                            ' values they held before.
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADORx.ClaveDepartamento.Trim()) Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADORx.ClavePuesto.Trim()) Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' Workers whose first or second rest day is exactly "DOMINGO" after
                        ' trimming are excluded in the same way.
                        If mTRABAJADORx.Descanso1.Trim() = "DOMINGO" Or mTRABAJADORx.Descanso2.Trim() = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' Same formula as the Cap2 path, with Cap1 as the count: 1 * 400 * 0.25 =
                        ' 100, fully exempt when the base is 100 or more.
                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADORx.SueldoDiario * gPARAMS02.PrimaDominical

                        UMA_D = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If .Item("19").Total > (UMA_D * .Item("19").Cap1) Then
                            .Item("EX19").Total = UMA_D * .Item("19").Cap1
                            .Item("PGR1").Total += (.Item("19").Total - (UMA_D * .Item("19").Cap1))
                            .Item("19").Exento = UMA_D * .Item("19").Cap1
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
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 20A, then copies its Cap1 day count into DVAC and, when concept 21 is
    ''' neither captured nor holding Cap3, into 21's Cap1, marking 21 as captured. That seeding is
    ''' what makes p_21_PRIMA_VACACIONAL_FIN_ take its captured path, so this method must run before
    ''' it. Non-captured amounts are proportional to the days since the last anniversary, except for
    ''' settlement key "F09", which reads a day count from a factor table.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        Try

            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS
                ' A captured entry uses Cap1 as a day count times the daily wage, or Cap2 as an
                ' amount when Cap1 is 0; either way it is fully taxable and added to PGR1.
                If mCONCEPTOS.Item("20A").Capturado = True Then
                    If mCONCEPTOS.Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADORx.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                        ' Concept 21 is reset here so the seeding block at the end of the method
                        ' can fill it from the days computed below.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                        Dim DiasTrabajador As Double = 0
                        Dim DiasTrabajadosPactado As Integer
                        Dim fechaAniversario As Date
                        Dim Anio As Integer
                        Dim Quinquenio As Integer

                        Dim Porcentaje As Double

                        Dim Antiguedad As Double

                        Dim Dias As Double
                        Dim DiasV As Double
                        Dim DiasCap As Double

                        Dim Importe As Double
                        Dim Monto As Double

                        Dim PrimaVac As Double

                        Dim SaldoAnterior As Double = 0

                        Dim IDVacAdministrativo As Single

                        DiasV = 0

                        ' The window starts at the last anniversary of FechaIngreso; when
                        ' FechaBaja falls before that anniversary, the window is moved back one
                        ' year so it never starts after the end date.
                        fechaAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                        If mFINIQUITO.FechaBaja < fechaAniversario Then
                            fechaAniversario = DateAdd(DateInterval.Year, -1, fechaAniversario)
                        End If

                        ' DateDiff counts boundaries crossed, so + 1 makes the count inclusive: an
                        ' end date equal to the anniversary gives 1 day.
                        DiasTrabajadosPactado = DateDiff(DateInterval.Day, fechaAniversario, mFINIQUITO.FechaBaja) + 1

                        ' Days earned per calendar day of service. With PrestacionVacaciones 12
                        ' and 73 days in the window, DiasCap = 12 / 365 * 73 = 2.4 days, and
                        ' Importe = 2.4 * 400 = 960.
                        Porcentaje = mTRABAJADORx.PrestacionVacaciones / 365
                        DiasCap = SaldoAnterior
                        DiasCap = DiasCap + (Porcentaje * DiasTrabajadosPactado)
                        Importe = DiasCap * mTRABAJADORx.SueldoDiario

                        PrimaVac = (Importe + .Item("20A").Total) * (mTRABAJADORx.PrestacionPrimaVacacional / 100)

                        ' Cap1 keeps the fractional day count; DVAC and concept 21 receive this
                        ' same fractional value at the end of the method.
                        .Item("20A").Cap1 = DiasCap
                        .Item("20A").Total = Importe
                        .Item("PGR1").Total += Importe
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                        Dim DiasV As Double
                        Dim Anio As Integer
                        Dim IDVacAdministrativo As Single

                        ' Completed years from the inclusive day count by integer division: 800
                        ' days gives 800 \ 365 = 2. Anything under 365 days gives 0, which is
                        ' raised to 1 so the table lookup always asks for at least the first year.
                        Anio = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        Anio = Anio \ 365
                        Anio = IIf(Anio <= 0, 1, Anio)
                        DiasV = 0

                        ' Only the first row of the returned table is read. A table that is
                        ' returned but has no rows makes Rows(0) throw; the Catch then shows the
                        ' message and 20A keeps its earlier values.
                        Dim DT_ As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Anio)
                        If DT_ IsNot Nothing Then
                            Dim DR_ As DataRow = DT_.Rows(0)
                            ' A null VACACIONES_DIF becomes 0 days, and so a zero amount.
                            DiasV = IIf(Not IsDBNull(DR_.Item("VACACIONES_DIF")), DR_.Item("VACACIONES_DIF"), 0)
                        End If


                        ' In this path the amount is written as taxable but is not added into
                        ' PGR1, unlike the captured and proportional paths.
                        .Item("20A").Cap1 = DiasV
                        .Item("20A").Total = DiasV * mTRABAJADORx.SueldoDiario


                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                End If
                ' DVAC mirrors 20A.Cap1 on every path; for a captured entry priced from Cap2, Cap1
                ' is usually 0, so DVAC becomes 0.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1

                ' Both checks test the same Capturado flag; concept 21 is seeded only when it has
                ' no Cap3, no Cap1 and is not captured, which holds after either non-captured path
                ' above cleared it.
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

    ''' <summary>
    ''' Pays out a saved vacation balance as concept 20B at the daily wage, fully taxable and not
    ''' added into PGR1 here. The balance comes from Cap1 when captured, or from the
    ''' gdtVACACIONESSALDOS table when the settlement has PagaVac "SI". Cap2 and Cap3 receive the
    ''' PRESTACION and DURACION columns.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODOx As CLS_PERIODO = mPERIODO
                Dim mFINIQUITOx As CLS_FINIQUITO = mFINIQUITO
                Dim DR_() As DataRow
                ' These locals are Integer, so a fractional SALDO, PRESTACION or DURACION from the
                ' table, or a fractional Cap1, is rounded to a whole number on assignment.
                Dim SaldoV As Integer = 0
                Dim PrestacionV As Integer = 0
                Dim DiasV As Integer = 0

                If .Item("20B").Capturado = True Then
                    SaldoV = .Item("20B").Cap1
                Else
                    If mFINIQUITO.PagaVac = "SI" Then

                        ' Single quotes in the worker key are doubled so the key cannot break out
                        ' of the quoted literal in the DataTable filter.
                        DR_ = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                        ' Only the first matching row is used; with no match all three values stay
                        ' 0 and the total becomes 0.
                        If DR_.Length > 0 Then
                            SaldoV = DR_(0).Item("SALDO")
                            PrestacionV = DR_(0).Item("PRESTACION")
                            DiasV = DR_(0).Item("DURACION")

                            .Item("20B").Cap1 = SaldoV
                            .Item("20B").Cap2 = PrestacionV
                            .Item("20B").Cap3 = DiasV
                        End If

                    End If
                End If

                ' These assignments run on every path, so a captured entry ends with Cap2 and Cap3
                ' set to 0, because PrestacionV and DiasV are only filled from the table.
                .Item("20B").Cap1 = SaldoV
                .Item("20B").Cap2 = PrestacionV
                .Item("20B").Cap3 = DiasV
                ' Amount = balance * daily wage: 6 days at 400 gives 2400, all of it Gravado.
                .Item("20B").Total = SaldoV * mTRABAJADORx.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With


        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between the captured and proportional calculation of concept 21 from its Capturado
    ''' flag, which p_20A_VacacionesProporcion may have set.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODOx As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSANUALESx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                If .Item("21").Capturado = True Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADORx, mPERIODOx, mCONCEPTOSx, mCONCEPTOSANUALESx)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADORx, mPERIODOx, mCONCEPTOSx, mCONCEPTOSANUALESx)
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 30 and its exempt part EX30. When not captured, it takes a share of
    ''' PrestacionAguinaldo days proportional to the days worked in the year of FechaBaja, less
    ''' counted absences; key "F09" reads the days from a factor table. The exemption limit is 30
    ''' times the daily base, reduced by what EX30 has already accumulated this year. Concept 30 is
    ''' not added into PGR1 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        Try

            With mCONCEPTOS
                Dim mTRABAJADORx As CLS_TRABAJADOR = mTRABAJADOR
                Dim mPERIODOx As CLS_PERIODO = mPERIODO

                ' A captured entry is taken as an amount: Cap1 first, Cap2 when Cap1 is 0, else 0.
                If .Item("30").Capturado Then

                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If

                Else

                    Dim fechaIngreso As Date
                    Dim Dias As Integer
                    Dim Anio As Integer
                    Dim Porcentaje As Double
                    Dim Cantidad As Double
                    Dim DiasCap As Double
                    Dim Importe As Double
                    Dim DiasA As Integer

                    Dim rowsAusentismo As DataRow()
                    Dim condicionAusentismo As String
                    Dim tablaAusentismos As DataTable
                    Dim numAusentismo As Integer
                    Dim rowsMov As DataRow()
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' The window starts on 1 January of the year of FechaBaja. It starts at
                        ' FechaIngreso instead when the worker was hired later.
                        fechaIngreso = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

                        If mFINIQUITO.FechaIngreso >= fechaIngreso Then
                            fechaIngreso = mFINIQUITO.FechaIngreso
                        End If
                        ' When GetAusentismos returns Nothing, numAusentismo keeps its default of
                        ' 0 and no days are subtracted.
                        tablaAusentismos = mTRABAJADORx.GetAusentismos()
                        If tablaAusentismos IsNot Nothing Then
                            ' DataTable filters expect date literals between # signs in
                            ' month/day/year order; both ends are inclusive, and only absence
                            ' types F, P, X and S are counted.
                            condicionAusentismo = "(fecha_ausentismo>=#" & Format(fechaIngreso, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            rowsAusentismo = tablaAusentismos.Select(condicionAusentismo)
                            numAusentismo = rowsAusentismo.Length
                        End If

                        ' Inclusive day count minus absences. A 90-day window with 2 counted
                        ' absences leaves 88 days.
                        Dias = DateDiff(DateInterval.Day, fechaIngreso, mFINIQUITO.FechaBaja) + 1
                        Dias = Dias - numAusentismo

                        ' With PrestacionAguinaldo 15 and 88 days, Cap1 = 15 / 365 * 88 ≈ 3.62
                        ' days and Total ≈ 3.62 * 400 ≈ 1446.58.
                        Porcentaje = mTRABAJADORx.PrestacionAguinaldo / 365
                        DiasA = Dias
                        Cantidad = Porcentaje * DiasA
                        Importe = Cantidad * mTRABAJADORx.SueldoDiario


                        .Item("30").Cap1 = Porcentaje * DiasA
                        .Item("30").Total = Importe
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        Dim Monto As Double
                        ' Years of service by integer division of the inclusive day count, with a
                        ' minimum of 1, used as the lookup key for the factor table.
                        Anio = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        Anio = Anio \ 365
                        Anio = IIf(Anio <= 0, 1, Anio)
                        Dias = 0

                        Dim DT_ As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Anio)
                        If DT_ IsNot Nothing Then
                            Dim DR_ As DataRow = DT_.Rows(0)
                            ' A null AGUINALDO_DIF becomes 0 days; Dias is Integer, so a
                            ' fractional table value is rounded on assignment.
                            Dias = IIf(Not IsDBNull(DR_.Item("AGUINALDO_DIF")), DR_.Item("AGUINALDO_DIF"), 0)
                        End If


                        .Item("30").Cap1 = Dias
                        .Item("30").Total = Dias * mTRABAJADORx.SueldoDiario

                    End If
                End If

                ' Yearly limit = 30 * daily base, less the EX30 already accumulated this year,
                ' floored at 0. With a base of 100 and 1000 already exempt, 3000 - 1000 = 2000
                ' remains.
                Dim UMA_D As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                UMA_D = UMA_D - mANUALES.Item("EX30").AcumuladoAnual
                UMA_D = IIf(UMA_D < 0, 0, UMA_D)
                ' Amounts above the remaining limit get exactly the limit as exempt; with 2000
                ' remaining, a total of 2500 gives Exento 2000 and Gravado 500.
                If (.Item("30").Total > UMA_D) And (UMA_D > 0) Then
                    .Item("EX30").Total = UMA_D
                    .Item("30").Exento = UMA_D
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf (.Item("30").Total <= UMA_D) And (UMA_D > 0) Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf (UMA_D = 0) Then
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
    ''' Sets concept 32 from captured values or from the settlement record. The settlement key "F05"
    ''' changes the daily rate used: other keys price days at SueldoDiario, "F05" uses the concept's
    ''' own Cap3. No exempt or taxable split is made here.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        Try
            With mCONCEPTOS.Item("32")
                ' A captured entry is honoured only for keys other than "F05"; a captured entry
                ' with key "F05" falls through to the Else and is recomputed from the settlement
                ' record.
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' Cap1 is a day count at the daily wage; Cap2 and Cap3 are amounts; the first
                    ' nonzero one wins.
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
                        ' Sources are tried in a fixed order (AntiguedadMonto, IndemnizacionMeses,
                        ' IndeminizacionDias, AntiguedadDias), and the first nonzero one sets both
                        ' Cap1 and Total. When all are zero, Cap1 and Total keep their earlier
                        ' values.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' The amount is converted back to days: 12000 / 400 = 30 days in Cap1.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months count as 30 days each: 3 months gives Cap1 90 and Total 90 *
                            ' 400 = 36000.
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
                        ' For key "F05" the daily rate is the concept's own Cap3, so Cap3 must
                        ' hold a rate before this runs; 90 days at a Cap3 of 500 gives 45000.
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
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes concept 32A as a day count times the daily wage, from years of service in
    ''' AntiguedadDias rounded up when the fraction is 0.49 or more. The formula is applied only for
    ''' key "F03" or when the worker's Antiguedad is 15 or more, and in those cases it overwrites
    ''' captured values too. The result is fully taxable.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        Try
            With mCONCEPTOS
                Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim UMA_D As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim AntiguedadD As Double

                ' A captured entry takes years from Cap1 and the amount from Cap2; the amount
                ' stays as typed only if neither condition below applies.
                If mCONCEPTOS.Item("32A").Capturado Then
                    AntiguedadD = mCONCEPTOS.Item("32A").Cap1
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else
                    AntiguedadD = mFINIQUITO.AntiguedadDias
                    ' Days become years: 1700 / 365 ≈ 4.66, whose fraction 0.66 is at least 0.49,
                    ' so the value becomes 5.
                    AntiguedadD = AntiguedadD / 365
                    If (AntiguedadD - Convert.ToDouble(Decimal.Truncate(AntiguedadD))) >= 0.49 Then
                        AntiguedadD = Decimal.Truncate(AntiguedadD) + 1
                    Else
                        ' Below the 0.49 threshold the fractional value is kept rather than
                        ' truncated: 1600 / 365 ≈ 4.38 stays 4.38.
                        AntiguedadD = mFINIQUITO.AntiguedadDias / 365

                    End If
                End If

                ' Both tests apply the same formula, so a case that meets both yields the same
                ' values twice. Cap1 = years * worker Antiguedad * 365; for example 2 * 0.1 * 365
                ' = 73 days, and Total = 73 * 400 = 29200.
                If AntiguedadD > 0 Then
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        mCONCEPTOS.Item("32A").Cap1 = (AntiguedadD * (mTRABAJADOR.Antiguedad * 365))
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If

                    If mTRABAJADOR.Antiguedad >= 15 Then
                        mCONCEPTOS.Item("32A").Cap1 = (AntiguedadD * (mTRABAJADOR.Antiguedad * 365))
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If
                End If

                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into concept 32B's Total when captured; otherwise Total is left as it was. No
    ''' exempt or taxable split is made here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If (.Item("32B").Capturado) Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 33 at PrimaAntiguedad days per rounded year of service, with the daily rate
    ''' capped at twice the daily base. Only key "F03" or a worker Antiguedad of 15 or more triggers
    ''' the automatic calculation; otherwise a non-captured Total keeps its earlier value. Exempt
    ''' and taxable parts are not set here; ProcesarCalculoFiniquito runs c_EXENTOS_INDEMNIZACION_
    ''' after this.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try

            ' The base is UMA_Diario only when AplicaUma is exactly "SI"; any other value uses
            ' SalarioMinimoDf.
            Dim UMA_D As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim AntiguedadM As Double
            Dim Anio As Integer
            Dim AntiS As Double

            If mCONCEPTOS.Item("33").Capturado = True Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then

                    ' A captured day count is priced at the daily wage, or at twice the base when
                    ' the wage is higher: wage 400, base 100, 10 days gives 10 * 200 = 2000.
                    If mTRABAJADOR.SueldoDiario > (UMA_D * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (UMA_D * 2)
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
                    AntiS = mFINIQUITO.Antiguedad

                    ' Years round up from a fraction of 0.49: 4.6 becomes 5, while 4.3 truncates
                    ' to 4, unlike p_32A, which keeps the fraction.
                    If (AntiS - Convert.ToDouble(Decimal.Truncate(AntiS))) >= 0.49 Then
                        AntiS = Decimal.Truncate(AntiS) + 1
                    Else
                        AntiS = Decimal.Truncate(AntiS)
                    End If

                    ' With wage 400, base 100, PrimaAntiguedad 12 and 5 years, Total = 200 * 12 *
                    ' 5 = 12000 and Cap1 holds the 12 days per year.
                    If mTRABAJADOR.SueldoDiario > (UMA_D * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (UMA_D * 2) * mFINIQUITO.PrimaAntiguedad * AntiS
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad

                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * AntiS
                    End If

                End If
                ' This block runs independently of the "F03" test, so an "F03" settlement for a
                ' worker with Antiguedad 15 or more is computed twice, with the same result.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    AntiS = mFINIQUITO.Antiguedad

                    If (AntiS - Convert.ToDouble(Decimal.Truncate(AntiS))) >= 0.49 Then
                        AntiS = Decimal.Truncate(AntiS) + 1
                    Else
                        AntiS = Decimal.Truncate(AntiS)
                    End If

                    If mTRABAJADOR.SueldoDiario > (UMA_D * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (UMA_D * 2) * mFINIQUITO.PrimaAntiguedad * AntiS
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad

                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * AntiS
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 40B takes Cap1 as its amount; captured or not, the Total then held is added into
    ''' PGR1 as fully taxable, so a Total set earlier by another step is counted here too.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR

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
    ''' Computes concept 41A with Cap2 taking priority over Cap1 when captured, copies it into 53E,
    ''' and adds whatever Total 41A holds into PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If

                    ' Concept 53E receives the same amount only on the captured path; otherwise it
                    ' is left as it was.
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
    ''' A captured 41C is a day count at the daily wage, and its amount also replaces concept 40B's
    ''' Total, Exento and Gravado. ProcesarCalculoFiniquito runs p_40B_PREMIO_PUNTUALIDAD_A_FIN_
    ''' before this method, so the PGR1 addition made there used the earlier 40B Total; here PGR1
    ''' gains the 41C Total.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADORx.SueldoDiario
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
    ''' Sets concept 44 as a fully exempt amount, either captured or built from the saved balance
    ''' "54" plus the current concept 42 Total, and assigns EX44 from it. Because this method
    ''' assigns EX44 and p_44A_LiquidacionFondoAhorroEmpresa adds to it, this one must run first for
    ''' EX44 to hold the sum of both.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    ' Cap1, Cap2 and Cap3 are tried in that order as amounts; the first nonzero
                    ' one wins.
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
                    ' When there is no "54" balance, Total and Exento are not reset, so the
                    ' additions below build on whatever they already held.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    ' The current concept 42 amount is added to both Total and Exento: balance
                    ' 5000 plus 200 gives 5200 exempt.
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
    ''' Same as p_44_LiquidacionFondoAhorroTrabajador but for concept 44A and balance "54A", and it
    ''' adds into EX44 instead of assigning, so EX44 ends as the exempt amount of 44 plus that of
    ''' 44A.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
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
    ''' Computes concept 45 and mirrors it into concept 49 and EX49, with the exempt part limited to
    ''' one daily base per day counted. When not captured, the amount is the daily wage times those
    ''' days times a rate chosen by worker type. The day count prefers DNOM over DVIG and adds SEPD
    ''' and DPEND.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
                Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mANUALESx As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPERIODOx As CLS_PERIODO = mPERIODO

                Dim UMA_D As Double
                Dim UMA_MES As Double
                Dim TotaldiasV As Integer
                Dim ValeXdia As Double
                Dim Monto As Double
                Dim MontoEx As Double
                Dim MontoGr As Double
                Dim dias As Double
                Dim dex As Double
                Dim nominaAnt As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADORx.Clave.Trim(), mPERIODOx.Ejercicio, mPERIODOx.MesAcumula)
                nominaAnt = nominaAnt + CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADORx.Clave.Trim(), mPERIODOx.Ejercicio, mPERIODOx.MesAcumula)

                ' DNOM wins whenever it is nonzero; DVIG is used only when DNOM is 0; when both
                ' are 0 the count stays 0.
                If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                    TotaldiasV = .Item("DVIG").Total
                ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                    TotaldiasV = .Item("DNOM").Total
                ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                    TotaldiasV = .Item("DNOM").Total
                End If

                ' TotaldiasV is Integer, so fractional day counts are rounded on assignment.
                TotaldiasV = TotaldiasV + .Item("SEPD").Total + .Item("DPEND").Total

                UMA_D = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' UMA_MES / 30 brings the value back to the daily base, so MontoEx is simply base
                ' * days: 100 * 15 = 1500.
                UMA_MES = UMA_D * 30
                ValeXdia = UMA_MES / 30

                MontoEx = ValeXdia * TotaldiasV
                Monto = 0
                .Item("45").Total = Monto
                dex = MontoEx

                ' A captured Cap1 is taken as the whole amount and is fully exempt, without the
                ' MontoEx limit.
                If .Item("45").Capturado Then
                    Monto = .Item("45").Cap1
                    .Item("45").Total = Monto
                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = Monto
                    .Item("49").Exento = Monto
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                Else

                    Dim MontoVD As Double

                    ' Only the first character of the trimmed worker type is checked; "S" selects
                    ' ValesDespensaSp, anything else ValesDespensaCp.
                    If Mid(mTRABAJADORx.TipoTrabajador.Trim(), 1, 1) = "S" Then
                        MontoVD = gPARAMS02.ValesDespensaSp
                    Else
                        MontoVD = gPARAMS02.ValesDespensaCp
                    End If

                    ' Amount = wage * days * rate: 400 * 15 * 0.1 = 600.
                    Monto = mTRABAJADORx.SueldoDiario * TotaldiasV * MontoVD

                    .Item("45").Total = Monto
                    ' The exempt part is the smaller of the amount and MontoEx: 600 against 1500
                    ' gives 600 exempt and 0 taxable.
                    dex = IIf(.Item("45").Total <= MontoEx, .Item("45").Total, MontoEx)

                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = dex
                    .Item("49").Exento = dex
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45A, fully taxable and added into PGR1. Only the captured path produces an
    ''' amount: Cap2 directly, or Cap1 as a monthly amount prorated over the current days and capped
    ''' at 30 rounded daily bases. When not captured, 45A stays at the 0 set at the start, so it
    ''' still adds nothing to PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
                Dim mANUALESx As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPERIODOx As CLS_PERIODO = mPERIODO
                Dim UMA_MES As Double
                Dim TotaldiasV As Integer
                Dim Monto As Double

                .Item("45A").Total = 0

                mTRABAJADORx.LoadKardexBasico()
                Dim Dias As Double
                Dim DiasMes As Double
                Dim DiasN As Double
                Dim DiasAnt As Double
                Dim Mes As Double
                Mes = DateTime.DaysInMonth(Year(mPERIODOx.FechaInicial), Month(mPERIODOx.FechaInicial))

                ' Current days = DVIG + DVAC + SEPD + DPEND - DAUS + DIASO, all read from concepts
                ' computed earlier in ProcesarCalculoFiniquito.
                DiasN = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DiasN = DiasN - .Item("DAUS").Total
                DiasN = DiasN + .Item("DIASO").Total

                DiasAnt = mANUALESx.Item("DVIG").AcumuladoMensual + mANUALESx.Item("DVAC").AcumuladoMensual + mANUALESx.Item("SEPD").AcumuladoMensual + mANUALESx.Item("DPEND").AcumuladoMensual
                DiasAnt = DiasAnt - mANUALESx.Item("DAUS").AcumuladoMensual
                DiasAnt = DiasAnt + mANUALESx.Item("DIASO").AcumuladoMensual
                Dias = DiasN + DiasAnt

                Dim UMA_D As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                UMA_MES = UMA_D * 30
                ' Math.Round with no mode rounds halves to the even neighbour: a base of 100.45
                ' gives 3013.5, which becomes 3014.
                UMA_MES = Math.Round(UMA_MES, 0)
                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Cap1 is treated as a 30-day amount: 3000 / 30 * 12 days = 1200, under a
                        ' cap of 3014, so 1200 is kept.
                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * DiasN
                        If .Item("45A").Total > UMA_MES Then
                            .Item("45A").Total = UMA_MES
                        End If
                    End If

                Else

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
    ''' Sets concept 49Y from the first nonzero of Cap1, Cap2 and Cap3 when captured, otherwise from
    ''' the saved balance "64"; with no such balance, Total keeps its earlier value.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("49Y")
                Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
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
    ''' Sets concept 49Z from the first nonzero of Cap1, Cap2 and Cap3 only when captured; otherwise
    ''' Total is left unchanged.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("49Z")
                Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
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
    ''' Hands the tax calculation to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC; derived classes can
    ''' replace it. ProcesarCalculoFiniquito calls it after the perception, exempt and PGR1 totals
    ''' are computed.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets deduction 53 from Cap1 when captured; otherwise it mirrors concept 45, so
    ''' p_45_ValesDespensa_FIN must run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If .Item("53").Capturado = True Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    ' A negative 45 Total becomes a 0 deduction rather than a negative one.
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
    ''' Computes concept 54B from Cap1, Cap2 or Cap3 when captured; otherwise from both saved
    ''' balances plus twice the current concept 42, less the amount already accumulated this year in
    ''' 54B.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("54B")
                Dim Auto As Double = mANUALES.Item("54B").AcumuladoAnual
                Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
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
                        ' Runs only when the "54" balance exists. With 5000 and 5000 in balances,
                        ' 200 in concept 42 and 1000 accumulated: 5000 + 5000 + 400 - 1000 = 9400.
                        .Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + mCONCEPTOSx.Item("42").Total * 2 - Auto
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes deduction 58, reset to 0 first so that each path leaves either a computed value or
    ''' 0. A captured Cap1 wins; otherwise nothing is charged unless DVIG is nonzero, and the amount
    ''' then depends on CategoriaFactor, company key and branch key.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPERIODOx As CLS_PERIODO = mPERIODO
                Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
                Dim mANUALESx As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim UMA_D As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("58").Total = 0

                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else

                    If .Item("DVIG").Total <> 0 Then
                        ' VB gives And precedence over Or, and the parentheses make it explicit:
                        ' the fixed CuotaSindicalMonto applies to category "S" workers in
                        ' companies outside the listed keys when the amount is nonzero, or to any
                        ' worker of company "005" whose branch key is not "005".
                        If (mTRABAJADORx.CategoriaFactor.Trim() = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADORx.ClaveCompania.Trim() <> "001" And mTRABAJADORx.ClaveCompania.Trim() <> "002" And mTRABAJADORx.ClaveCompania.Trim() <> "003" And mTRABAJADORx.ClaveCompania.Trim() <> "004" And mTRABAJADORx.ClaveCompania.Trim() <> "006" And mTRABAJADORx.ClaveCompania.Trim() <> "012" And mTRABAJADORx.ClaveCompania.Trim() <> "009")) Or (mTRABAJADORx.ClaveCompania.Trim() = "005" And mTRABAJADORx.ClaveSucursal.Trim() <> "005") Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        Else

                            If mTRABAJADORx.CategoriaFactor.Trim() = "S" Then
                                If mTRABAJADORx.ClaveCompania.Trim() = "003" Then
                                    ' For company "003" the deduction is 3% of the daily wage per
                                    ' DNOM day: 400 * 0.03 * 15 = 180.
                                    .Item("58").Total = mTRABAJADORx.SueldoDiario * 0.03 * .Item("DNOM").Total
                                End If

                                If mTRABAJADORx.ClaveCompania.Trim() = "009" And .Item("DNOM").Total > 0 Then
                                    ' For company "009" it is twice CuotaSindicalMonto less the
                                    ' month's accumulated 58A: with an amount of 100 and 69
                                    ' accumulated, 200 - 69 = 131.
                                    .Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mANUALESx.Item("58A").AcumuladoMensual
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
    ''' For companies "009" and "012", category "S" and at least one DNOM day, sets deduction 58A
    ''' from Cap1 when captured, or tops the month up to 69 from what has already been accumulated.
    ''' Outside those conditions, or when the month already reaches 69, Total is left unchanged
    ''' rather than zeroed.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mANUALESx As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPERIODOx As CLS_PERIODO = mPERIODO
                Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR

                If mTRABAJADORx.ClaveCompania.Trim() = "009" Or mTRABAJADORx.ClaveCompania.Trim() = "012" Then

                    If mTRABAJADORx.CategoriaFactor.Trim() = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            ' With 40 already accumulated this month, the deduction is 69 - 40 =
                            ' 29.
                            If mANUALESx.Item("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - mANUALESx.Item("58A").AcumuladoMensual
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
    ''' Same rules as d_58A_SEGURO_VIDA_CROC_FIN_ for deduction 58B, with a monthly ceiling of 5: 2
    ''' accumulated gives 5 - 2 = 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mANUALESx As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPERIODOx As CLS_PERIODO = mPERIODO
                Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR

                If mTRABAJADORx.ClaveCompania.Trim() = "009" Or mTRABAJADORx.ClaveCompania.Trim() = "012" Then

                    If mTRABAJADORx.CategoriaFactor.Trim() = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            If mANUALESx.Item("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5 - mANUALESx.Item("58B").AcumuladoMensual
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
    ''' Sets deduction 66 only when deduction 56 holds a nonzero Total; otherwise it is 0.
    ''' ProcesarCalculoFiniquito calls it only when DVIG is above 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODOx As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mANUALESx As CLS_COLLECTION_CONCEPTOS = mANUALES

                If .Item("56").Total <> 0 Then
                    ' The first nonzero of Cap1, Cap2 and Cap3 is used; when all are 0, the
                    ' fallback assigns Cap1, which is 0.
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

                        ' Tops the bimester up to PolizaSeguroInfonavit: with a policy of 30 and
                        ' 10 already accumulated, 20 is deducted; at or above 30 the deduction is
                        ' 0.
                        If mANUALESx.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALESx.Item("66").AcumuladoBimestral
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
    ''' Copies Cap1 into deduction 99 when captured; otherwise Total is left unchanged.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODOx As CLS_PERIODO = mPERIODO

                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence rows of type "I" in the cut-off window and stores the count in DINCAP, unless
    ''' DINCAP is captured, in which case Cap1 is used. Each matching row counts as one day.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOx As CLS_PERIODO = mPERIODO
            Dim DiasV As Integer = 0
            Dim DRV_() As DataRow

            With mCONCEPTOS
                Dim fechaCorteInicio As Date
                Dim fechaCorteFin As Date
                Dim tablaAusentismos As DataTable
                Dim rowsAusentismos As DataRow()
                Dim condicionAusentistmo As String
                Dim numAusentismos As Integer = 0

                If mCONCEPTOS.Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else


                    ' TipoCorteIncapacidades "A" selects the period's cut-off dates; any other
                    ' value selects its regular start and end dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fechaCorteInicio = mPERIODOx.FechaCorteInicial
                        fechaCorteFin = mPERIODOx.FechaCorteFinal
                    Else
                        fechaCorteInicio = mPERIODOx.FechaInicial
                        fechaCorteFin = mPERIODOx.FechaFinal
                    End If

                    ' When the worker's last movement falls inside the window, counting starts
                    ' from that date instead, so absences before it are not counted.
                    If mTRABAJADOR.FechaUltimoMov >= fechaCorteInicio And mTRABAJADOR.FechaUltimoMov <= fechaCorteFin Then
                        fechaCorteInicio = mTRABAJADOR.FechaUltimoMov
                    End If

                    tablaAusentismos = mTRABAJADOR.GetAusentismos()
                    If tablaAusentismos IsNot Nothing Then
                        ' Both ends of the window are inclusive, and dates are written in
                        ' month/day/year order inside # signs as DataTable filters require.
                        condicionAusentistmo = "(fecha_ausentismo>=#" & Format(fechaCorteInicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(fechaCorteFin, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                        rowsAusentismos = tablaAusentismos.Select(condicionAusentistmo)
                        numAusentismos = rowsAusentismos.Length
                    End If
                    .Item("DINCAP").Total = numAusentismos


                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DIASF to the number of rows for this worker in the global gdtFALTAS table, unless
    ''' captured, and only when PagoVigencia is "NO". Otherwise DIASF is left as it was.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOx As CLS_PERIODO = mPERIODO
            Dim Dias As Integer = 0
            Dim DiasV As Integer = 0
            With mCONCEPTOS
                If mCONCEPTOS.Item("DIASF").Capturado Then

                    .Item("DIASF").Total = .Item("DIASF").Cap1

                Else

                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim fechaInicial As Date
                        Dim fechaFinal As Date

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fechaInicial = mPERIODOx.FechaCorteInicial
                            fechaFinal = mPERIODOx.FechaCorteFinal
                        Else
                            fechaInicial = mPERIODOx.FechaInicial
                            fechaFinal = mPERIODOx.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= fechaInicial And mTRABAJADOR.FechaUltimoMov <= fechaFinal Then
                            fechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        Dim linea As String
                        ' The filter matches only the worker key in column cve146, with quotes
                        ' doubled, and has no date condition, so every row in gdtFALTAS for that
                        ' worker is counted.
                        linea = "(cve146='" & Replace(mTRABAJADORx.Clave.Trim, "'", "''") & "')"

                        Dim tablaAusentismos As DataTable
                        Dim rowsAusentismos As DataRow()

                        tablaAusentismos = gdtFALTAS

                        rowsAusentismos = tablaAusentismos.Select(linea)
                        Dias = rowsAusentismos.Length

                        ' Payroll type "1" caps the count at 6 days: 8 rows give DIASF 6.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Dias > 6 Then
                            Dias = 6
                        End If

                        .Item("DIASF").Cap1 = Dias
                        .Item("DIASF").Total = Dias


                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives DVIG from DiasTrabajados less DVAC, unless Cap1 is nonzero or the entry is captured,
    ''' in which case Cap1 is used. When PagoConfianza is on, non-"SA" workers in a month-end period
    ''' with at least 15 period days and more than 15 worked days are limited to 15 days before DVAC
    ''' is subtracted. The result is floored at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJADORx As CLS_TRABAJADORc
        Dim mPERIODOx As CLS_PERIODO
        Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
        Dim DiasTrabajador As Integer = 0
        Try
            mTRABAJADORx = mTRABAJADOR
            mPERIODOx = mPERIODO
            mCONCEPTOSx = mCONCEPTOS

            With mCONCEPTOS
                If mCONCEPTOS.Item("DVIG").Cap1 <> 0 Or mCONCEPTOS.Item("DVIG").Capturado = True Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    If gPARAMS02.PagoConfianza = True Then ' Si es true pago a confianza
                        If mTRABAJADORx.TipoTrabajador.Trim <> "SA" And mPERIODOx.IsMesFin = True Then
                            ' With 18 worked days and 3 vacation days, the limited case gives 15 -
                            ' 3 = 12 rather than 18 - 3 = 15.
                            If mPERIODOx.Dias >= 15 And mTRABAJADORx.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = mTRABAJADORx.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = mTRABAJADORx.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else ' Si es false pago normal
                        .Item("DVIG").Total = mTRABAJADORx.DiasTrabajados - .Item("DVAC").Total
                    End If
                End If
                ' The floor also covers captured values, so a negative Cap1 ends as 0.
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If

            End With

        Catch ex As Exception
            ' mTRABAJADORx is assigned at the start of the Try, so it holds the worker in the
            ' message for any failure after that.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADORx.Clave.Trim & "): " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut-off dates,
    ''' stores the count in DAUS and subtracts it from DVIG, flooring DVIG at 0. Because it
    ''' subtracts from DVIG rather than recomputing it, calling it twice removes the absences twice.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim numDiasAusentismos As Integer
        Dim mTRABAJADORx As CLS_TRABAJADORc
        Dim mPERIODOx As CLS_PERIODO
        Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
        Try
            mTRABAJADORx = mTRABAJADOR
            mCONCEPTOSx = mCONCEPTOS
            mPERIODOx = mPERIODO

            Dim fechaCorte As DateTime
            Dim fechaCorteInicio As DateTime
            Dim fechaCorteFin As DateTime
            ' Month and year go through ToString and back to numbers; month 1 becomes 0, which the
            ' check below turns into month 12 of the previous year.
            Dim mes As Integer = mPERIODOx.FechaCorteFinal.Month.ToString() - 1
            Dim año As Integer = mPERIODOx.FechaCorteFinal.Year.ToString()

            If mes <= 0 Then
                mes = 12
                año -= 1
            End If

            ' CDate reads these day/month/year strings using the current culture's date order.
            fechaCorteInicio = CDate("23" & "/" & mes & "/" & año)
            fechaCorteFin = CDate("22" & "/" & mPERIODOx.FechaCorteFinal.Month.ToString & "/" & mPERIODOx.FechaCorteFinal.Year.ToString())

            Dim tablaAusentismos As DataTable = mTRABAJADORx.GetAusentismos()

            If tablaAusentismos IsNot Nothing Then
                Dim condicionAusentismos As String
                Dim rowsAusentismos As DataRow()

                ' Only the period's FechaCorteInicial and FechaCorteFinal bound this count, both
                ' inclusive; each matching row counts as one day.
                condicionAusentismos = "(fecha_ausentismo>=#" & Format(mPERIODOx.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODOx.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                rowsAusentismos = tablaAusentismos.Select(condicionAusentismos)
                numDiasAusentismos = rowsAusentismos.Length
            End If

            mCONCEPTOSx.Item("DAUS").Total = 0

            mCONCEPTOSx.Item("DAUS").Total = numDiasAusentismos

            ' DVIG must already hold its value before this runs; with DVIG 15 and 2 absences it
            ' drops to 13.
            mCONCEPTOSx.Item("DVIG").Total -= mCONCEPTOSx.Item("DAUS").Total

            If mCONCEPTOSx.Item("DVIG").Total < 0 Then
                mCONCEPTOSx.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Rounds the net pay to a whole amount and books the difference as REDO inside deductions so
    ''' that PERC - DEDU equals the rounded net. PERC and DEDU must already be computed.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Math.Round with no mode rounds halves to the even neighbour, so a net of 1234.5
                ' becomes 1234.
                Dim Entero As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim Redondeo As Double
                Redondeo = .Item("TOTA").Total - Entero
                Redondeo = Math.Round(Redondeo, 2)
                .Item("REDO").Total = Redondeo
                .Item("TOTA").Total = Entero
                ' With a net of 1234.56, Entero is 1235 and REDO is -0.44; adding -0.44 to DEDU
                ' lowers it, and PERC - DEDU becomes exactly 1235.
                .Item("DEDU").Total += .Item("REDO").Total

            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hands the exempt and taxable split of the indemnity concepts to EXENTOS_INDEMNIZACION_G_;
    ''' ProcesarCalculoFiniquito calls it after concepts 32, 32A, 32B and 33 are set.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the full calculation in a fixed order whose dependencies are visible in the methods
    ''' above: day counts first, then perceptions, the PERC, EXEN and PGR1 totals, tax and
    ''' deductions, provisions, and final totals. Each step writes into the shared mCONCEPTOS, and
    ''' most steps handle their own errors, so a failure inside one step does not stop the later
    ''' ones. Reordering calls can change results, for example p_20A before p_21, p_40B before
    ''' p_41C, p_45 before d_53, and p_33 before c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try

            '---  ausentismos

            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The day counts fill DIASF, DINCAP, DAUS, DVAC, DVIG, DNOM and related concepts that
            ' the perception methods below read.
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

            ' The seventh-day count runs only for "SEMANAL" periods whose payroll type is not "6";
            ' otherwise SEPD keeps its existing value.
            If mPERIODO.Categoria.Trim() = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim() <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            ' The "F" argument is passed to shared methods here and below, which receive it
            ' alongside the same collections.
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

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

            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Runs before p_19 and the other methods that add into PGR1, so all of them accumulate
            ' into the same PGR1 Total.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Must stay before p_21_PRIMA_VACACIONAL_FIN_, because it seeds concept 21 and sets
            ' the Capturado flag that decides which calculation p_21 uses.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' Runs after concepts 32, 32A, 32B and 33 have their Totals, since p_32, p_32B and
            ' p_33 set no exempt part themselves.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Runs after p_40B, so the 40B values it writes are not added into PGR1 a second time.
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Concept 45 must be set here before d_53_VALES_DESPENSA_FIN reads it in the
            ' deductions below.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' The percepciones and their totals, exempt part and taxable part are finished here,
            ' before any deduction or tax step reads them.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The settlement's AplicaPagoSubs flag is passed straight through to the tax
            ' calculation.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)


            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Deduction 56 runs only when DVIG is above 0; when it does not run,
            ' d_66_SEGURO_VIVIENDA_FIN_ sees whatever 56 held and, because of the same check
            ' below, does not run either.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The provision concepts are computed after all perceptions and deductions are in
            ' place.
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC is recomputed and DEDU computed after the deductions, so the final net and
            ' c_CHEQ_NOMINA_ELECTRONICA_ use updated totals.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' Only an error raised directly here, outside the steps' own handlers, reaches this
            ' message, and it stops the remaining steps.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
