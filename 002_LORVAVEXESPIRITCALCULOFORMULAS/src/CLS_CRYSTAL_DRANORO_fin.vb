' Computes one worker's payroll on leaving: each method fills entries of a concept collection
' keyed by code strings ("10", "20A", "EX30", "PGR1" and so on), setting each entry's Total,
' Exento and Gravado and sometimes its Cap1 to Cap3 fields. ProcesarCalculoFiniquito runs the
' methods in a fixed order: day counts, then earnings, then totals, deductions, provisions and
' final totals. Later methods read what earlier ones wrote. For example, "20A" feeds "21" and
' "DVAC", "45" feeds "49" and "53", and several earnings add their taxable part to the running
' "PGR1" total. Shared inputs come from gPARAMS02 and the global tables gdtFALTAS and
' gdtVACACIONESSALDOS. Each method here catches its own exceptions and shows a message box instead
' of rethrowing.
Option Strict Off

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

Partial Public Class CLS_CRYSTAL_DRANORO_fin
    Inherits CLS_CRYSTAL_DRANORO

#Region "FIELDS"
    Private OPERACION As String
#End Region

#Region "Functions"
    ''' <summary>
    ''' Splits overtime and doubled-pay days into exempt and taxable parts. "10" pays double the
    ''' hourly rate (SueldoDiario / 8), "11" pays triple, and "17" and "18" pay double the daily
    ''' salary. "10", "17" and "18" share one exempt cap of five daily minimum-wage or UMA amounts,
    ''' doubled when "10".Cap1 is 9 or more. So "17" checks how much of the cap "EX10" already used,
    ''' and "18" checks what "EX10" and "EX17" used. Taxable parts are added to "PGR1"; "11" is
    ''' wholly taxable.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) 'Pago de Horas Extras
        Try
            Dim mTrab As CLS_TRABAJADOR = mTRABAJADOR
            Dim mPerio As CLS_PERIODO = mPERIODO

            With mCONCEPTOS
                ' Only "10", "11" and "EX10" are zeroed on entry. An uncaptured "10" or "11"
                ' therefore ends at zero, and "17" and "18" start their cap checks from a fresh
                ' "EX10".
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' Cap1 below 9 gives factor 1 and 9 or more gives 2, which doubles each of the
                ' three caps below. Example: Cap1 = 12 gives 2, so with a daily minimum of 200 the
                ' cap is 200 × 5 × 2 = 2000.
                Dim EsPeriodoSemanal As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                Dim mSalMin As Double
                Dim mTope As Double
                If .Item("10").Capturado = True Then
                    ' Cap1 (hours) and Cap2 (a fixed amount) are alternatives. Hours are priced
                    ' only when no amount is given, and the amount is taken only when no hours are
                    ' given; with both set or both zero, Total stays at the zero set above.
                    ' Example: salary 400 and Cap1 = 4 give 400 / 8 × 2 × 4 = 400.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = mTrab.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' The Exento_UMA flag picks the UMA daily value instead of the minimum wage as
                    ' the cap base. The salary test on the next line always uses the minimum wage,
                    ' whatever the flag.
                    mSalMin = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mTope = (mSalMin * 5) * EsPeriodoSemanal
                    ' A worker earning at most the daily minimum wage gets the whole amount
                    ' exempt, and nothing is added to "PGR1".
                    If mTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the total is the exempt candidate. Example: total 400 and
                        ' cap 1000 give 200 ≤ 1000, so Exento = 200, Gravado = 200 and "PGR1"
                        ' grows by 200. With a total of 2400, 1200 > 1000, so Exento = 1000 and
                        ' the remaining 1400 is taxable.
                        If .Item("10").Total / 2 <= mTope Then
                            ' 100 % EXCENTO
                            .Item("EX10").Total = (.Item("10").Total / 2)
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total / 2)
                            .Item("10").Exento = (.Item("10").Total / 2)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' EXCENTO + GRAVABLE
                            .Item("EX10").Total = mTope
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total - mTope)
                            .Item("10").Exento = mTope
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                If .Item("11").Capturado = True Then
                    ' Triple-rate hours come from Cap1 only; Cap2 is ignored and the whole amount
                    ' is taxable. Example: salary 400 and 2 hours give 400 / 8 × 3 × 2 = 300.
                    .Item("11").Total = mTrab.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                If .Item("17").Capturado = True Then
                    ' Cap1 counts days at double the daily salary, with the same either/or rule
                    ' against Cap2 as "10". Unlike "10", Total is not reset on entry, so with both
                    ' fields set or neither it keeps whatever it held.
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = mTrab.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    mSalMin = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mTope = (mSalMin * 5) * EsPeriodoSemanal
                    If mTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The cap is shared with "10": half of this total plus what "EX10" already
                        ' took must fit under it. Example: cap 1000, "EX10" = 800 and total 600
                        ' give 300 + 800 = 1100 > 1000. So "EX17" = 200, and 600 − 200 = 400 goes
                        ' to "PGR1" and Gravado.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= mTope Then
                            ' 100 % EXCENTO
                            .Item("EX17").Total = (.Item("17").Total / 2)
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total / 2)
                            .Item("17").Exento = (.Item("17").Total / 2)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' EXCENTO + GRAVABLE
                            .Item("EX17").Total = mTope - .Item("EX10").Total
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = mTope - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                If .Item("18").Capturado = True Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = mTrab.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    mSalMin = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mTope = (mSalMin * 5) * EsPeriodoSemanal
                    If mTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' "18" is the third claimant on the same cap, after "EX10" and "EX17", and
                        ' only what is left of the cap is exempt. Example: cap 1000, "EX10" = 500,
                        ' "EX17" = 300 and total 800 give 400 + 800 > 1000. So "EX18" = 200 and
                        ' 600 is taxable.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= mTope Then
                            ' 100 % EXCENTO
                            .Item("EX18").Total = (.Item("18").Total / 2)
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total / 2)
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' EXCENTO + GRAVABLE
                            .Item("EX18").Total = mTope - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = mTope - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices Sunday work as days × daily salary × gPARAMS02.PrimaDominical. Up to one daily
    ''' minimum-wage or UMA amount per Sunday is exempt, and any excess is added to "PGR1". Cap2
    ''' takes precedence over Cap1, and only the Cap1 path applies the exclusion lists and the
    ''' rest-day check. With Capturado set but both fields zero, nothing is computed.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPerio As CLS_PERIODO = mPERIODO

            With mCONCEPTOS

                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                    If .Item("19").Cap2 <> 0 Then
                        ' Example: Cap2 = 2, salary 500 and a PrimaDominical factor of 0.25 give 2
                        ' × 500 × 0.25 = 250. With a daily minimum of 200 the exempt limit is 400,
                        ' so all 250 is exempt.
                        .Item("19").Total = .Item("19").Cap2 * mTrab.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim mSalMin As Double = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Above the limit, the exempt part is exactly the limit. Example: total
                        ' 500 against limit 400 gives Exento 400, and the other 100 goes to "PGR1"
                        ' and Gravado.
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
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' InStr does a substring search, so the trimmed worker type only has to
                        ' appear somewhere inside the parameter string. A match clears Capturado
                        ' and leaves the method with Total unchanged. The department, position and
                        ' rest-day checks below work the same way.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTrab.TipoTrabajador.Trim()) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTrab.ClaveDepartamento.Trim()) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTrab.ClavePuesto.Trim()) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        ' A worker whose first or second rest day is "DOMINGO" gets no Sunday
                        ' premium on this path.
                        If mTrab.Descanso1.Trim() = "DOMINGO" Or mTrab.Descanso2.Trim() = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' Same pricing and exempt split as the Cap2 path, with Cap1 as the number
                        ' of Sundays.
                        .Item("19").Total = .Item("19").Cap1 * mTrab.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim mSalMin As Double = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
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

            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the vacation amount "20A" and its day count in Cap1. It then copies the days to "DVAC"
    ''' and, when "21" was not entered by hand, to "21".Cap1. A captured "20A" uses Cap1 days ×
    ''' salary or the Cap2 amount. Otherwise, settlement keys other than "F09" accrue days since the
    ''' last anniversary, while "F09" reads a day count from the row FactoresDiferentes returns for
    ''' the years of service.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With mCons
                If .Item("20A").Capturado Then
                    ' Cap1 wins when nonzero; otherwise Cap2 is the amount, even when it is zero.
                    ' The captured amount is wholly taxable and added to "PGR1".
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTrab.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                Else

                    ' Clearing "21" here lets the check at the end of this method copy the newly
                    ' computed days into it.
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                        Dim maxDias As Double = 0
                        Dim g As Integer

                        ' If the leaving date is before the date fnUltimoAniversario returns, the
                        ' start moves back one year so that it is not after the leaving date.
                        Dim xAniversario As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        If mFINIQUITO.FechaBaja < xAniversario Then
                            xAniversario = DateAdd("yyyy", -1, xAniversario)
                        End If

                        ' Inclusive day count: the start and the leaving date both count, so
                        ' leaving on the start date gives 1.
                        g = (DateDiff("d", xAniversario, mFINIQUITO.FechaBaja)) + 1
                        Dim Dias As Integer = g

                        ' Vacation days accrue pro rata, at the annual entitlement / 365 per day.
                        ' Example: PrestacionVacaciones 12 over 73 days gives 12 / 365 × 73 = 2.4
                        ' days. At salary 500 that is 1200, wholly taxable and added to "PGR1".
                        Dim MontoDiario As Double = mTrab.PrestacionVacaciones / 365
                        Dim DiasVacaciones As Double = maxDias
                        DiasVacaciones += (MontoDiario * Dias)
                        Dim MontoImporteAguinaldo As Double = DiasVacaciones * mTrab.SueldoDiario
                        Dim MontoPrimaVacacional As Double = ((MontoImporteAguinaldo + .Item("20A").Total) * (mTrab.PrestacionPrimaVacacional / 100))

                        .Item("20A").Cap1 = DiasVacaciones
                        .Item("20A").Total = MontoImporteAguinaldo
                        .Item("PGR1").Total = .Item("PGR1").Total + MontoImporteAguinaldo
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento


                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                        ' Whole years of service: the inclusive day count is divided by 365 with
                        ' integer division, with a floor of 1. Example: 800 days give 2, and 200
                        ' days give 0, which is raised to 1.
                        Dim xAniversario As Integer = (DateDiff("d", mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja)) + 1
                        xAniversario \= 365
                        xAniversario = IIf(xAniversario <= 0, 1, xAniversario)

                        Dim DiasVacaciones As Double = 0
                        ' The year count selects the row and only the first row is read; a null
                        ' VACACIONES_DIF means 0 days. A table with no rows makes Rows(0) throw,
                        ' and the catch reports it before "20A" is set.
                        Dim DifiniquitosSA As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", xAniversario)
                        Dim DrDiferentesSA As DataRow

                        If Not DifiniquitosSA Is Nothing Then
                            DrDiferentesSA = DifiniquitosSA.Rows(0)
                            DiasVacaciones = IIf(Not IsDBNull(DrDiferentesSA("VACACIONES_DIF")), DrDiferentesSA("VACACIONES_DIF"), 0)
                        End If

                        .Item("20A").Cap1 = DiasVacaciones
                        ' This path prices the days at the daily salary but, unlike the other two
                        ' paths, does not add the amount to "PGR1".
                        .Item("20A").Total = DiasVacaciones * mTrab.SueldoDiario

                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                End If

                ' Copies the day count for later readers such as p_45A_ComplementoVales_FIN_. For
                ' a captured "20A" given only as a Cap2 amount, this is 0.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1

                ' Only an untouched "21" (not captured, with Cap1 and Cap3 zero) receives the
                ' vacation days; a hand-entered "21" is kept.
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
    ''' Pays the outstanding vacation balance "20B" as whole days × daily salary, wholly taxable. A
    ''' captured entry takes its day count from Cap1. Otherwise, when mFINIQUITO.PagaVac is "SI",
    ''' the worker's first row in gdtVACACIONESSALDOS supplies balance, entitlement and duration.
    ''' With no matching row, or with PagaVac other than "SI", everything is 0. The amount is not
    ''' added to "PGR1" here.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS

                Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPerio As CLS_PERIODO = mPERIODO
                Dim mFin As CLS_FINIQUITO = mFINIQUITO
                Dim drSaldosVac() As DataRow

                ' These counters are Integer, so a fractional Cap1 or table value is rounded to a
                ' whole number on assignment; Option Strict Off allows the implicit conversion.
                Dim Saldo As Integer = 0
                Dim Presta As Integer = 0
                Dim Duraci As Integer = 0

                If .Item("20B").Capturado = True Then
                    Saldo = .Item("20B").Cap1
                Else
                    If mFin.PagaVac = "SI" Then
                        ' Quotes in the worker key are doubled so that a key containing a quote
                        ' still forms a valid filter expression. Only the first matching row is
                        ' used.
                        drSaldosVac = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFin.ClaveTrabajador, "'", "''") & "'")
                        If drSaldosVac.Length > 0 Then
                            Saldo = drSaldosVac(0).Item("SALDO")
                            Presta = drSaldosVac(0).Item("PRESTACION")
                            Duraci = drSaldosVac(0).Item("DURACION")

                            mConcepto.Item("20B").Cap1 = Saldo
                            mConcepto.Item("20B").Cap2 = Presta
                            mConcepto.Item("20B").Cap3 = Duraci
                        End If
                    End If
                End If

                ' These writes run on every path. A captured entry therefore ends with Cap2 and
                ' Cap3 set to 0, and with Cap1 holding the rounded day count.
                .Item("20B").Cap1 = Saldo
                .Item("20B").Cap2 = Presta
                .Item("20B").Cap3 = Duraci
                .Item("20B").Total = Saldo * mTrab.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses how "21" is computed. The captured routine runs when the entry is marked captured or
    ''' Cap3 is nonzero; otherwise the proportional routine runs. p_20A_VacacionesProporcion usually
    ''' marks "21" captured with the vacation days, so it has to run first, as
    ''' ProcesarCalculoFiniquito does.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("21").Capturado = True Or .Item("21").Cap3 <> 0 Then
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
    ''' Computes "30" and splits it against a yearly exempt limit of 30 daily UMA or minimum-wage
    ''' amounts, less the "EX30" already accumulated this year in mANUALES. A captured entry uses
    ''' Cap1 or Cap2 as an amount, not a day count. Uncaptured "F09" settlements read days from
    ''' FactoresDiferentes by years of service. Other settlements accrue PrestacionAguinaldo / 365
    ''' per day from the window start to the leaving date, minus certain absences. The amount is not
    ''' added to "PGR1".
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mTrab As CLS_TRABAJADOR = mTRABAJADOR
            Dim mPerio As CLS_PERIODO = mPERIODO

            With mCONCEPTOS
                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' The window starts on 1 January of the leaving year.
                        Dim FechaInicioAgui As Date = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                        ' For a worker hired after 1 January, the window starts at the hire date
                        ' instead.
                        If mFINIQUITO.FechaIngreso >= FechaInicioAgui Then
                            FechaInicioAgui = mFINIQUITO.FechaIngreso
                        End If

                        'Restar Dias de Ausentismos
                        Dim mTablaAus As DataTable = mTrab.GetAusentismos()
                        Dim mDiasAuse As Integer = 0
                        If Not mTablaAus Is Nothing Then
                            ' DataTable filter expressions read #...# date literals as MM/dd/yyyy
                            ' whatever the culture. Each row of absence type F, P, X or S inside
                            ' the window, both ends included, removes one day.
                            Dim mFiltro As String = "(fecha_ausentismo>=#" & Format(FechaInicioAgui, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" _
                            & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"

                            Dim drAus() As DataRow = mTablaAus.Select(mFiltro)
                            mDiasAuse = drAus.Length
                        End If

                        ' Example: a 90-day window with 2 absence rows gives 88 days.
                        ' PrestacionAguinaldo 15 then gives 15 / 365 × 88 ≈ 3.616 days, and at
                        ' salary 500 the total is about 1808.22.
                        Dim Dias As Integer = (DateDiff("d", FechaInicioAgui, mFINIQUITO.FechaBaja) + 1) - mDiasAuse
                        Dim pDia As Double = mTrab.PrestacionAguinaldo / 365
                        Dim g As Integer = Dias

                        Dim DiasAgui As Double = pDia * g
                        Dim MontoImporteAguinaldo As Double = DiasAgui * mTrab.SueldoDiario

                        .Item("30").Cap1 = pDia * g
                        .Item("30").Total = MontoImporteAguinaldo
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        Dim VidaActiva As Integer
                        ' Years of service as in p_20A_VacacionesProporcion: inclusive days \ 365,
                        ' with a minimum of 1.
                        VidaActiva = (DateDiff("d", mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja)) + 1
                        VidaActiva \= 365
                        VidaActiva = IIf(VidaActiva <= 0, 1, VidaActiva)

                        ' DiasAgui is Integer, so a fractional AGUINALDO_DIF is rounded to whole
                        ' days, and a null value means 0. A table with no rows throws at Rows(0).
                        Dim DiasAgui As Integer = 0
                        Dim DifiniquitosSA As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", VidaActiva)
                        Dim DrDiferentesSA As DataRow

                        If Not DifiniquitosSA Is Nothing Then
                            DrDiferentesSA = DifiniquitosSA.Rows(0)
                            DiasAgui = IIf(Not IsDBNull(DrDiferentesSA("AGUINALDO_DIF")), DrDiferentesSA("AGUINALDO_DIF"), 0)
                        End If

                        .Item("30").Cap1 = DiasAgui
                        .Item("30").Total = DiasAgui * mTrab.SueldoDiario
                    End If
                End If
                ' Exempt limit left for the year: 30 daily amounts minus what was already exempt,
                ' never below 0. Example: UMA 100 gives 3000; with 1000 already exempt, 2000
                ' remains, so a total of 1808.22 is wholly exempt.
                Dim mUMAMinimo As Double = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                mUMAMinimo = mUMAMinimo - mANUALES.Item("EX30").AcumuladoAnual
                mUMAMinimo = IIf((mUMAMinimo < 0), 0, mUMAMinimo)

                ' A total exactly equal to a positive limit matches none of the three branches, so
                ' "EX30", Exento and Gravado keep their previous values.
                If .Item("30").Total > mUMAMinimo And mUMAMinimo > 0 Then
                    .Item("EX30").Total = mUMAMinimo
                    .Item("30").Exento = mUMAMinimo
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total < mUMAMinimo And mUMAMinimo > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf mUMAMinimo = 0 Then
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
    ''' Sets "32" days (Cap1) and amount. For keys other than "F05", a captured entry uses Cap1 days
    ''' × salary, else Cap2, else Cap3 as the amount. Uncaptured, it takes the first nonzero of
    ''' AntiguedadMonto, IndemnizacionMeses × 30 days, IndeminizacionDias and AntiguedadDias, priced
    ''' at the daily salary. "F05" uses the same order even when captured, but prices at the entry's
    ''' own Cap3. The key is compared untrimmed. No Exento or Gravado is set; the driver calls
    ''' c_EXENTOS_INDEMNIZACION_ later.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            With mCONCEPTOS.Item("32")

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

                        ' Fields are tried in the order below. If all four are zero, Cap1 and
                        ' Total keep their previous values.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' A fixed amount is converted back to days. Example: 9000 at salary
                            ' 300 gives Cap1 = 30.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Each month counts as 30 days. Example: 3 months at salary 300 give
                            ' 90 days and 27000.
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
                            ' For "F05" the daily rate is the entry's Cap3. Example:
                            ' AntiguedadMonto 9000 with Cap3 300 gives 30 days. With Cap3 at 0,
                            ' every path except the fixed-amount one yields a Total of 0.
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
    End Function

    ''' <summary>
    ''' Computes "32A" as days × daily salary, wholly taxable, where days = a year count × (worker
    ''' Antiguedad × 365). Uncaptured, the year count is AntiguedadDias / 365, rounded up to the
    ''' next whole year when its fraction is at least 0.49. The days-and-amount formula runs only
    ''' for "F03" settlements or workers with Antiguedad of 15 or more, and it then overrides
    ''' captured values. Otherwise Total stays at the captured Cap2 or its earlier value.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim mSalMin As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim valdiasaño As Double
                If .Item("32A").Capturado = True Then
                    ' Captured: Cap1 is the year count and Cap2 the amount.
                    valdiasaño = mCONCEPTOS.Item("32A").Cap1
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else
                    valdiasaño = mFINIQUITO.AntiguedadDias
                    valdiasaño = valdiasaño / 365
                    ' Example: 1000 days give 2.7397 years, and the fraction 0.7397 ≥ 0.49 rounds
                    ' this up to 3. 900 days give 2.4658; the fraction is below 0.49, so the
                    ' unrounded value is kept.
                    Dim valDiasAñoP As Double = (valdiasaño - Decimal.Truncate(valdiasaño))
                    If valDiasAñoP >= 0.49 Then
                        valdiasaño = Decimal.Truncate(valdiasaño) + 1
                    Else
                        valdiasaño = (mFINIQUITO.AntiguedadDias) / 365
                    End If
                End If

                ' A year count of zero or less leaves Cap1 and Total untouched. Example: 3 years
                ' with worker Antiguedad 2 gives Cap1 = 3 × 730 = 2190, and Total = 2190 × salary.
                If valdiasaño > 0 Then
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        mCONCEPTOS.Item("32A").Cap1 = valdiasaño * ((mTRABAJADOR.Antiguedad * 365))
                        mCONCEPTOS.Item("32A").Total = (mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("32A").Cap1))
                    End If
                    ' This test runs after the "F03" test, so an "F03" worker with Antiguedad ≥ 15
                    ' gets the same values written twice.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        mCONCEPTOS.Item("32A").Cap1 = valdiasaño * ((mTRABAJADOR.Antiguedad * 365))
                        mCONCEPTOS.Item("32A").Total = (mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("32A").Cap1))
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
    ''' Only a captured "32B" is set, to its Cap1 amount; otherwise Total is left as it was. No
    ''' exempt or taxable split is made here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado = True Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes "33" with the daily rate capped at twice the daily minimum wage, or twice the UMA
    ''' when AplicaUma is "SI". Captured: Cap1 days × capped rate, or the Cap2 amount. Uncaptured:
    ''' for "F03" settlements and for workers with Antiguedad of 15 or more, Total = capped rate ×
    ''' PrimaAntiguedad × settlement years. The years are rounded up when the fraction is at least
    ''' 0.49 and truncated otherwise. Other uncaptured cases leave "33" unchanged, and no Exento or
    ''' Gravado is set.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try


            Dim mSalMin As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim valaños As Double

            If mCONCEPTOS.Item("33").Capturado = True Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' Example: salary 600 against a daily minimum of 200 gives 600 > 400, so each
                    ' day is paid at 400.
                    If mTRABAJADOR.SueldoDiario > (mSalMin * 2) Then
                        mCONCEPTOS.Item("33").Total = (mCONCEPTOS.Item("33").Cap1 * (mSalMin * 2))
                    Else
                        mCONCEPTOS.Item("33").Total = (mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario)
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then

                    ' Years come from mFINIQUITO.Antiguedad. Example: 4.5 becomes 5 and 4.3
                    ' becomes 4. With PrimaAntiguedad 12 and rate 400, 5 years give 400 × 12 × 5 =
                    ' 24000.
                    valaños = mFINIQUITO.Antiguedad
                    Dim valanosP As Double = (valaños - Decimal.Truncate(valaños))
                    If valanosP >= 0.49 Then
                        valaños = Decimal.Truncate(valaños) + 1
                    Else
                        valaños = Decimal.Truncate(valaños)
                    End If

                    If mTRABAJADOR.SueldoDiario > (mSalMin * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((mSalMin * 2) * mFINIQUITO.PrimaAntiguedad * valaños)

                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * valaños)
                    End If
                End If
                ' The eligibility test reads the worker's Antiguedad, but the year count reads the
                ' settlement's. When both this and the "F03" test pass, identical values are
                ' written twice.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    valaños = mFINIQUITO.Antiguedad
                    Dim valanosP As Double = (valaños - Decimal.Truncate(valaños))
                    If valanosP >= 0.49 Then
                        valaños = Decimal.Truncate(valaños) + 1
                    Else
                        valaños = Decimal.Truncate(valaños)
                    End If

                    If mTRABAJADOR.SueldoDiario > (mSalMin * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((mSalMin * 2) * mFINIQUITO.PrimaAntiguedad * valaños)

                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * valaños)
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes a captured "40B" from Cap1. Then, captured or not, it adds the Total to "PGR1" as
    ''' wholly taxable. p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs later in the driver and may overwrite
    ''' "40B".Total; the amount already added here is not revised.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mCons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("40B").Total
                mCONCEPTOS.Item("40B").Exento = 0
                mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured "41A" takes Cap2 when nonzero, else Cap1, and the same amount is copied to "53E".
    ''' Captured or not, the Total is added to "PGR1" and is wholly taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                Dim mCons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("41A").Capturado = True Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41A").Total
                mCONCEPTOS.Item("41A").Exento = 0
                mCONCEPTOS.Item("41A").Gravado = mCONCEPTOS.Item("41A").Total - mCONCEPTOS.Item("41A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured "41C" is Cap1 days × daily salary, and the same amount replaces "40B" with no
    ''' exempt part. "41C" itself is then added to "PGR1" and made wholly taxable.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                Dim mCons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("41C").Capturado = True Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTrab.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    'COMENTARIO PARA QUE COINCIDA CFDI con RECIBO 
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41C").Total
                mCONCEPTOS.Item("41C").Exento = 0
                mCONCEPTOS.Item("41C").Gravado = mCONCEPTOS.Item("41C").Total - mCONCEPTOS.Item("41C").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets "44" and the exempt total "EX44". Captured: the first nonzero of Cap1, Cap2 and Cap3,
    ''' wholly exempt. Uncaptured: the "54" balance from mSALDOS plus this run's "42" total, all
    ''' exempt. Example: balance 5000 and "42" 300 give 5300 exempt. "EX44" is assigned here, while
    ''' p_44A_LiquidacionFondoAhorroEmpresa adds to it, so this method has to run first when both
    ''' are used.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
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
                    ' Assigned, not added, so this resets "EX44" for the run.
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else

                    ' Without a "54" balance, Total and Exento keep their prior values and "42" is
                    ' added on top.
                    If Not mSALDOS.Item("54") Is Nothing Then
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
    ''' Works like p_44_LiquidacionFondoAhorroTrabajador but with the "54A" balance, and adds its
    ''' exempt amount to "EX44" instead of replacing it, so "EX44" ends as the sum of both. Each of
    ''' the two methods adds this run's "42" total to its own entry.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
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
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If Not mSALDOS.Item("54A") Is Nothing Then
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
    ''' Computes "45" and copies it into "49", which carries the exempt/taxable split and "EX49".
    ''' The day count uses "DNOM" whenever it is nonzero, otherwise "DVIG", plus "SEPD" and "DPEND".
    ''' The exempt limit is one daily UMA or minimum-wage amount per day. A captured Cap1 is the
    ''' amount and is wholly exempt. Otherwise the amount is salary × days × a rate that depends on
    ''' whether the worker type starts with "S".
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTrab As CLS_TRABAJADORc
        Try
            mTrab = mTRABAJADOR

            With mCONCEPTOS

                Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                Dim SD As Double = mTrab.GetTrabajadorVigenteMesAnterior(mTrab.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)

                SD += mTrab.GetTrabajadorVigenteMesActual(mTrab.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)

                Dim TotalDiasDespensa As Integer = 0

                ' Example: "DVIG" 15 and "DNOM" 14 give 14, and both zero gives 0. CInt rounds a
                ' half to the even number.
                If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                    TotalDiasDespensa = CInt(.Item("DVIG").Total)
                ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                    TotalDiasDespensa = CInt(.Item("DNOM").Total)
                ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                    TotalDiasDespensa = CInt(.Item("DNOM").Total)
                End If

                TotalDiasDespensa = CInt(TotalDiasDespensa + .Item("SEPD").Total + .Item("DPEND").Total)

                Dim mValeSP As Double = IIf(mConcepto.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Multiplying by 30 and then dividing by 30 leaves one daily amount per day.
                ' Example: UMA 100 and 15 days give a limit of 1500.
                Dim mValeSPTope As Double = (mValeSP * 30)
                mValeSPTope = (mValeSPTope / 30) * TotalDiasDespensa

                Dim mValeCP As Double = 0

                Dim mValeCPTope As Double = 0

                .Item("45").Total = mValeCP

                If .Item("45").Capturado = True Then


                    ' A captured amount is exempt in full; the limit above is not applied on this
                    ' path.
                    mValeCP = .Item("45").Cap1

                    .Item("45").Total = mValeCP

                    .Item("49").Total = .Item("45").Total

                    .Item("EX49").Total = mValeCP

                    .Item("49").Exento = mValeCP
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                Else

                    ' Example: salary 500, 15 days and a rate of 0.1 give 750, which is below a
                    ' 1500 limit and so all exempt. An amount of 2000 against 1500 would leave 500
                    ' taxable.
                    If Mid(mTrab.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mValeCP = gPARAMS02.ValesDespensaSp
                    Else
                        mValeCP = gPARAMS02.ValesDespensaCp
                    End If
                    mValeCP = (mTrab.SueldoDiario * TotalDiasDespensa * mValeCP)

                    .Item("45").Total = mValeCP
                    mValeCPTope = IIf(.Item("45").Total <= mValeSPTope, .Item("45").Total, mValeSPTope)

                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = mValeCPTope
                    .Item("49").Exento = mValeCPTope
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes "45A", wholly taxable and added to "PGR1". It starts at zero and gets a value only
    ''' when captured: Cap2 directly, or, for company "005" branches "005" and "012" at month end,
    ''' Cap1 prorated by regular days worked. The prorated amount is capped at 30 daily UMA or
    ''' minimum-wage amounts, rounded to a whole number. Any other captured case without Cap2 stays
    ''' 0.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim mCons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
                Dim mANUA As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPerio As CLS_PERIODO = mPERIODO

                .Item("45A").Total = 0
                mTrab.LoadKardexBasico()
                Dim RegularDias As Double
                Dim VariableDias As Double
                Dim TotaDiasTrabajadosComplementoVales As Double
                ' Calendar days in the month of the period's start; this is the divisor for
                ' categories other than "C".
                Dim totalMes As Double = System.DateTime.DaysInMonth(Year(mPerio.FechaInicial), Month(mPerio.FechaInicial))

                ' Regular days are worked, vacation, seventh-day and pending days, minus absences,
                ' plus "DIASO". Example: 12 + 2 + 2 + 0 − 1 + 0 = 15. The result depends on "DVAC"
                ' having been written by p_20A_VacacionesProporcion.
                RegularDias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                RegularDias -= .Item("DAUS").Total
                RegularDias += .Item("DIASO").Total

                VariableDias = mANUA.Item("DVIG").AcumuladoMensual + mANUA.Item("DVAC").AcumuladoMensual + mANUA.Item("SEPD").AcumuladoMensual + mANUA.Item("DPEND").AcumuladoMensual
                VariableDias -= mANUA.Item("DAUS").AcumuladoMensual
                VariableDias += mANUA.Item("DIASO").AcumuladoMensual

                TotaDiasTrabajadosComplementoVales = RegularDias + VariableDias

                Dim mUmaDiarioComplemento As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mTopeomplenetoVales As Double = mUmaDiarioComplemento * 30
                ' Math.Round to 0 decimals rounds a half to the even number.
                mTopeomplenetoVales = Math.Round(mTopeomplenetoVales, 0)

                If .Item("45A").Capturado Then

                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        If mTrab.ClaveCompania.Trim = "005" And mPerio.IsMesFin = True And mTrab.ClaveSucursal.Trim = "005" Then
                            If mTrab.CategoriaFactor.Trim = "C" Then
                                ' Category "C" prorates over a fixed 30 days, other categories
                                ' over the actual month length. Example: Cap1 900 and 15 regular
                                ' days give 450 for "C"; in a 31-day month other categories get
                                ' 900 / 31 × 15 ≈ 435.48.
                                .Item("45A").Total = ((.Item("45A").Cap1 / 30) * RegularDias)
                            Else
                                .Item("45A").Total = ((.Item("45A").Cap1 / totalMes) * RegularDias)
                            End If
                        End If

                        If mTrab.ClaveCompania.Trim = "005" And mPerio.IsMesFin = True And mTrab.ClaveSucursal.Trim = "012" Then
                            If mTrab.CategoriaFactor.Trim = "C" Then
                                .Item("45A").Total = ((.Item("45A").Cap1 / 30) * RegularDias)
                            Else
                                .Item("45A").Total = ((.Item("45A").Cap1 / totalMes) * RegularDias)
                            End If
                        End If

                        ' The cap applies only inside this branch, so a Cap2 amount is never
                        ' capped.
                        If .Item("45A").Total > mTopeomplenetoVales Then
                            .Item("45A").Total = mTopeomplenetoVales
                        End If
                    End If

                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured "49Y" takes the first nonzero of Cap1, Cap2 and Cap3, else 0. Otherwise it takes
    ''' the "64" balance from mSALDOS; with no such balance, the Total is left as it was. No exempt
    ''' split is made.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS.Item("49Y")
                Dim mCons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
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
    ''' Only a captured "49Z" is set, to the first nonzero of Cap1, Cap2 and Cap3, or to 0.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS.Item("49Z")
                Dim mCons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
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

    ''' <summary>
    ''' Hands the whole tax calculation to CalculaISRFiniquitoIncisoC; the driver passes
    ''' AplicaPagoSubs from mFINIQUITO. The method is Overridable, so a subclass can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal AplicaPagoSubs As Boolean)
        Try

            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets "53" from a captured Cap1, otherwise from "45".Total with negatives raised to 0.
    ''' p_45_ValesDespensa_FIN therefore has to run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mCons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If .Item("53").Capturado = True Then
                    .Item("53").Total = mCons.Item("53").Cap1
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
    ''' Sets "54B". Captured: the first nonzero of Cap1, Cap2 and Cap3. Otherwise, when a "54"
    ''' balance exists: the "54" and "54A" balances plus twice this run's "42", minus what "54B"
    ''' already accumulated this year. Example: 5000 + 5000 + 2 × 300 − 1000 = 9600. With no "54"
    ''' balance, Total is left as it was.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mANUALESACUMULADOS_54B As Double
            mANUALESACUMULADOS_54B = mANUALES.Item("54B").AcumuladoAnual

            With mCONCEPTOS.Item("54B")
                Dim mCons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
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
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = (mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo) + (mCons.Item("42").Total * 2) - (mANUALESACUMULADOS_54B)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets "58", starting from 0. Captured: Cap1. Otherwise it is set only with a nonzero "DVIG"
    ''' and for category "S". The flat gPARAMS02.CuotaSindicalMonto applies when the company test
    ''' below passes. Failing that, company "003" pays 3% of salary per "DNOM" day, and company
    ''' "009" pays twice the flat amount less the month's accumulated "58A". All other cases stay 0.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim mCons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPeriodos As CLS_PERIODO = mPERIODO
                Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
                Dim mAnua As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim mSalMin As Double = IIf(mCons.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                .Item("58").Total = 0

                If .Item("58").Capturado = True Then
                    .Item("58").Total = .Item("58").Cap1

                Else

                    If .Item("DVIG").Total <> 0 Then

                        ' The flat fee needs category S and a nonzero amount, and either a
                        ' company outside the listed keys or company 005 outside branch 005.
                        If mTrab.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 _
                        And ((mTrab.ClaveCompania.Trim <> "001" _
                        And mTrab.ClaveCompania.Trim <> "002" _
                        And mTrab.ClaveCompania.Trim <> "003" _
                        And mTrab.ClaveCompania.Trim <> "004" _
                        And mTrab.ClaveCompania.Trim <> "006" _
                        And mTrab.ClaveCompania.Trim <> "012" _
                        And mTrab.ClaveCompania.Trim <> "009") _
                        Or (mTrab.ClaveCompania.Trim = "005" And mTrab.ClaveSucursal.Trim <> "005")) Then

                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        Else

                            If mTrab.CategoriaFactor.Trim = "S" Then

                                If mTrab.ClaveCompania.Trim = "003" Then
                                    ' Example: salary 400 and 15 payroll days give 400 × 0.03 × 15
                                    ' = 180.
                                    .Item("58").Total = (mTrab.SueldoDiario * 0.03) * .Item("DNOM").Total
                                End If

                                If mTrab.ClaveCompania.Trim = "009" And .Item("DNOM").Total > 0 Then
                                    ' Reads "58A" from the monthly accumulation in mANUALES, not
                                    ' this run's "58A", which d_58A_SEGURO_VIDA_CROC_FIN_ sets
                                    ' afterwards. Example: flat amount 50 with 30 accumulated
                                    ' gives 70.
                                    .Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mAnua.Item("58A").AcumuladoMensual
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
    ''' Tops "58A" up to 69 for the month, only for companies "009" and "012", category "S" and at
    ''' least one payroll day. Captured: Cap1. Otherwise the Total is 69 minus the month's
    ''' accumulated "58A"; for example, 40 accumulated gives 29. Once 69 or more has accumulated,
    ''' Total is not touched and keeps any earlier value.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mCons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
                Dim mAnua As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPeriodos As CLS_PERIODO = mPERIODO

                If mTrab.ClaveCompania.Trim = "009" Or mTrab.ClaveCompania.Trim = "012" Then

                    If mTrab.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58A").Capturado = True Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            If mAnua.Item("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - mAnua.Item("58A").AcumuladoMensual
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
    ''' Same rule as d_58A_SEGURO_VIDA_CROC_FIN_, applied to "58B" with a monthly target of 5; for
    ''' example, 3 accumulated gives 2.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                Dim mCons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
                Dim mAnua As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPeriodos As CLS_PERIODO = mPERIODO

                If mTrab.ClaveCompania.Trim = "009" _
                Or mTrab.ClaveCompania.Trim = "012" Then

                    If mTrab.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58B").Capturado = True Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            If mAnua.Item("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5 - mAnua.Item("58B").AcumuladoMensual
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
    ''' Sets "66" only when "56" has a nonzero Total, and to 0 otherwise. The driver calls it only
    ''' when "DVIG" is positive, and after d_56_CreditoInfonavit. Captured: the first nonzero of
    ''' Cap1, Cap2 and Cap3, falling back to Cap1, which is then 0. Otherwise it tops up to
    ''' gPARAMS02.PolizaSeguroInfonavit for the bimester. Example: a policy of 15 with 10
    ''' accumulated gives 5, and 15 or more accumulated gives 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try


            With mCONCEPTOS
                Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPerio As CLS_PERIODO = mPERIODO
                Dim mCons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mAnua As CLS_COLLECTION_CONCEPTOS = mANUALES

                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado = True Then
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
                        If mAnua.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mAnua.Item("66").AcumuladoBimestral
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
    ''' Only a captured "99" is set, to Cap1.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPerio As CLS_PERIODO = mPERIODO
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence rows of type "I" for the worker into "DINCAP", or uses Cap1 when captured.
    ''' The window is the cut dates when TipoCorteIncapacidades is "A", else the period dates, both
    ''' ends included.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                              ByVal mPERIODO As CLS_PERIODO, _
                                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPerio As CLS_PERIODO = mPERIODO
            Dim mDiasIncap1 As Integer = 0
            Dim mDiasIncap2 As Integer = 0

            With mCons
                If .Item("DINCAP").Capturado = True Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    Dim mFechaInicial As Date
                    Dim mFechaFinal As Date

                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mFechaInicial = mPerio.FechaCorteInicial
                        mFechaFinal = mPerio.FechaCorteFinal
                    Else
                        mFechaInicial = mPerio.FechaInicial
                        mFechaFinal = mPerio.FechaFinal
                    End If

                    ' If the worker's last movement falls inside the window, counting starts there
                    ' and earlier rows are skipped.
                    If mTrab.FechaUltimoMov >= mFechaInicial And mTrab.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = mTrab.FechaUltimoMov
                    End If

                    Dim mTable As DataTable = mTrab.GetAusentismos()
                    Dim mDiasAuse As Integer = 0
                    If Not mTable Is Nothing Then
                        Dim mFiltro As String = "(fecha_ausentismo>=#" & Format(mFechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" _
                        & Format(mFechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"

                        ' Each matching row counts as one day, so two rows for the same date count
                        ' twice.
                        Dim dr() As DataRow = mTable.Select(mFiltro)
                        mDiasAuse = dr.Length
                    End If
                    .Item("DINCAP").Total = mDiasAuse


                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets "DIASF" from Cap1 when captured. Otherwise, only when gPARAMS02.PagoVigencia is "NO",
    ''' it counts the gdtFALTAS rows whose cve146 equals the worker key and writes that count to
    ''' Cap1 and Total. For any other PagoVigencia value the entry is left unchanged.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPerio As CLS_PERIODO = mPERIODO
            Dim mDiasFaltas As Integer = 0
            With mCons
                If .Item("DIASF").Capturado = True Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else

                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim query As String
                        Dim dr() As DataRow
                        Dim mFechaInicial As Date
                        Dim mFechaFinal As Date

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaInicial = mPerio.FechaCorteInicial
                            mFechaFinal = mPerio.FechaCorteFinal
                        Else
                            mFechaInicial = mPerio.FechaInicial
                            mFechaFinal = mPerio.FechaFinal
                        End If

                        If mTrab.FechaUltimoMov >= mFechaInicial And mTrab.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = mTrab.FechaUltimoMov
                        End If

                        ' The filter matches on the worker key alone, so every row in gdtFALTAS
                        ' for the worker counts.
                        query = "(cve146='" & Replace(mTrab.Clave.Trim, "'", "''") & "')"
                        dr = gdtFALTAS.Select(query)
                        mDiasFaltas = dr.Length

                        ' Payroll type "1" is capped at 6 days; for example, 8 rows give 6.
                        If mTrab.ClaveTipoNomina.Trim = "1" And mDiasFaltas > 6 Then
                            mDiasFaltas = 6
                        End If

                        .Item("DIASF").Cap1 = mDiasFaltas
                        .Item("DIASF").Total = mDiasFaltas
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets worked days "DVIG". It uses Cap1 when captured or nonzero; otherwise it is the worker's
    ''' DiasTrabajados minus the vacation days in "DVAC", so "DVAC" must already be set. With
    ''' PagoConfianza on, a worker type other than "SA" at month end, in a period of at least 15
    ''' days with more than 15 days worked, is limited to 15 − "DVAC". The result never goes below
    ''' 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                           ByVal mPERIODO As CLS_PERIODO, _
                                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim DIASVIG As Integer = 0
        Dim mTrab As CLS_TRABAJADORc
        Dim mPerio As CLS_PERIODO
        Dim mCon As CLS_COLLECTION_CONCEPTOS
        Try
            mTrab = mTRABAJADOR
            mPerio = mPERIODO
            mCon = mCONCEPTOS

            With mCon
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    ' Cap1 is used even when only Capturado is set, so a captured zero yields 0
                    ' days.
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    If gPARAMS02.PagoConfianza Then
                        If (mTrab.TipoTrabajador.Trim <> "SA" And mPerio.IsMesFin = True) Then
                            ' Example: 16 days worked and 3 vacation days give 15 − 3 = 12; 14
                            ' worked gives 14 − 3 = 11.
                            If mPerio.Dias >= 15 And mTrab.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = (15 - .Item("DVAC").Total)
                            Else
                                .Item("DVIG").Total = (mTrab.DiasTrabajados - .Item("DVAC").Total)
                            End If
                        Else
                            .Item("DVIG").Total = (mTrab.DiasTrabajados - .Item("DVAC").Total)
                        End If
                    Else
                        .Item("DVIG").Total = (mTrab.DiasTrabajados - .Item("DVAC").Total)
                    End If

                End If
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut dates into
    ''' "DAUS", then subtracts that count from "DVIG", never going below 0. Because it subtracts in
    ''' place, it has to run after "DVIG" is set and only once per run.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                              ByVal mPERIODO As CLS_PERIODO, _
                                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR

            Dim mCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPerio As CLS_PERIODO = mPERIODO

            Dim mes_anterior As Integer = CInt(mPerio.FechaCorteFinal.Month.ToString) - 1
            Dim año As Integer = CInt(mPerio.FechaCorteFinal.Year.ToString)
            If mes_anterior <= 0 Then
                mes_anterior = 12
                año -= 1
            End If

            Dim FechaINICIALPeriodoSumarDias_ As Date = "23/" & mes_anterior & "/" & año
            Dim FechaFINALPeriodoSumarDias_ As Date = "22/" & mPerio.FechaCorteFinal.Month.ToString & "/" & mPerio.FechaCorteFinal.Year.ToString

            Dim mDiasAUSA As Integer = 0
            Dim mTable As DataTable = mTrab.GetAusentismos()
            If Not mTable Is Nothing Then
                Dim mFiltro As String = "(fecha_ausentismo>=#" & Format(mPerio.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" _
                & Format(mPerio.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                Dim dr() As DataRow = mTable.Select(mFiltro)
                mDiasAUSA = dr.Length
            End If

            mCon.Item("DAUS").Total = 0

            mCon.Item("DAUS").Total = mDiasAUSA

            ' Example: "DVIG" 15 with 3 absences gives 12; with 20 absences it gives 0.
            mCon.Item("DVIG").Total -= mCon.Item("DAUS").Total
            If mCon.Item("DVIG").Total < 0 Then
                mCon.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net pay "TOTA" ("PERC" − "DEDU") to a whole unit and books the difference as
    ''' "REDO" inside "DEDU", so "PERC" − "DEDU" still equals "TOTA". Example: 1234.56 becomes 1235
    ''' with "REDO" = −0.44, which lowers "DEDU" by 0.44. 1234.40 becomes 1234 with "REDO" = 0.40.
    ''' Math.Round rounds a half to the even number.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mCons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                Dim mTota As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim mRedo As Double = .Item("TOTA").Total - mTota
                mRedo = Math.Round(mRedo, 2)
                .Item("REDO").Total = mRedo
                .Item("TOTA").Total = mTota
                .Item("DEDU").Total += .Item("REDO").Total

            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to EXENTOS_INDEMNIZACION_G_. The driver calls it once "32", "32A", "32B" and "33"
    ''' have been set.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

#Region "FINIQUITO"


    ''' <summary>
    ''' Runs the whole settlement for one worker in dependency order: day counts, then earnings,
    ''' then the "PERC", "EXEN" and "PGR1" totals, then deductions, provisions and final totals.
    ''' Later steps read earlier results. For example, p_20A_VacacionesProporcion must precede
    ''' p_21_PRIMA_VACACIONAL_FIN_, p_45_ValesDespensa_FIN must precede d_53_VALES_DESPENSA_FIN, and
    ''' the tax step follows "PGR1". LiqPrestamos goes only to fnAplicaSaldoSyDeducciones.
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

            '----------- DIAS LABORADOS -----------
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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

            ' The seventh-day count runs only for "SEMANAL" periods whose payroll type is not "6".
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            '----------- PERCEPCIONES -----------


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
            ' Overtime adds taxable parts to "PGR1", so it has to come before the "PGR1" total at
            ' the end of this block.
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

            ' The vacation proportion comes before the "21" step because it fills "DVAC" and
            ' copies its days into "21".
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
            ' Runs after "32", "32A", "32B" and "33" have been computed.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Vouchers "45" are computed before the complement "45A" and before
            ' d_53_VALES_DESPENSA_FIN, which copies "45".
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The first totals come after the earnings calls above, so the tax step sees the
            ' taxable sum built so far.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '----------- DEDUCCIONES ----------"


            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Tax is computed after the earnings totals and before the other deductions.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The housing credit and its insurance "66" run only when worked days are positive;
            ' d_66_SEGURO_VIVIENDA_FIN_ reads "56".
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The fee step for company "009" reads only the monthly accumulation of "58A", so
            ' running it before d_58A_SEGURO_VIDA_CROC_FIN_ does not change its result.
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

            '----------- PROVISIONES ----------"
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' "PERC" is recomputed after the deductions and provisions, followed by "DEDU" and the
            ' remaining totals.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

#End Region

#End Region


End Class
