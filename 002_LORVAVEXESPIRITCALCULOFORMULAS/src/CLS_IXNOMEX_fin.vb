' Computes the concepts of one worker's final settlement by reading and writing items of a shared
' concepts collection. Each item is keyed by a code and carries Total, Exento, Gravado, Cap1 to
' Cap3 and a Capturado flag. ProcesarCalculoFiniquito drives the run: day counters first, then
' perceptions, the exempt split of indemnities, totals, deductions with income tax, and
' provisions, so each method reads totals written by earlier ones. Perception methods add taxable
' shares into PGR1, PGR2 or PGR3 and exempt shares into EX-prefixed items and EXEN, mostly with
' +=, so a second call adds again. A set Capturado flag or a nonzero Cap value usually replaces
' the automatic formula.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
''' <summary>
''' Final settlement (finiquito) formulas built on CLS_IXNOMEX. Each method reads and writes
''' concept items in the shared collection by code. Errors are shown in a message box and swallowed,
''' so a failing step can leave its items partly updated while the run goes on.
''' </summary>
Public Class CLS_IXNOMEX_fin
    Inherits CLS_IXNOMEX

    Dim OPERACION As String
    '_______________________________________________________________________________________________________________
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Prices overtime concepts 10 and 11 at multiples of an hourly rate of SueldoDiario / 8,
        ' and 17 and 18 at twice the full daily wage. It splits 10, 17 and 18 into exempt and
        ' taxable parts against one shared cap, dblSalarioMinHr. Concept 17 tests its half against
        ' what EX10 left of the cap, and 18 against what EX10 and EX17 left, so the blocks must
        ' keep this order. Taxable parts go to PGR1; exempt parts go to EX10, EX17 and EX18, and
        ' then into EXEN.
        Dim dblSalarioMin As Double
        Dim dblSalarioMinHr As Double
        Dim dblSalarioMinHrDoble As Double
        Dim intFactor As Integer
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADOR
                Dim PERIODO As CLS_PERIODO
                TRABAJADOR = mTRABAJADOR
                PERIODO = mPERIODO
                ' Only 10, 11 and EX10 are cleared here. When concept 10 isn't captured, EX10
                ' stays 0, and concepts 17 and 18 then compare against the full cap.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' The cap doubles once Cap1 of concept 10 reaches 9: Cap1 8 gives intFactor 1, and
                ' Cap1 10 gives 2. The factor comes from concept 10 even when only 17 or 18 are
                ' captured.
                intFactor = IIf(.Item("10").Cap1 < 9, 1, 2)
                '*************************************************************************************
                'Cálculo de horas (10)
                '*************************************************************************************
                If .Item("10").Capturado Then
                    dblSalarioMin = GetSalarioMinimo_(CType(TRABAJADOR, CLS_TRABAJADORc), PERIODO)
                    ' With a GetSalarioMinimo_ value of 200, the cap is 200 × 5 = 1,000 at factor
                    ' 1, or 2,000 at factor 2.
                    dblSalarioMinHr = dblSalarioMin * 5 * intFactor
                    If .Item("10").Cap1 <> 0 Then
                        ' Cap1 is multiplied by twice an eighth of the daily wage: SueldoDiario
                        ' 400 with Cap1 6 gives 400 / 8 × 2 × 6 = 600. A zero Cap1 makes Cap2 the
                        ' amount, taken as captured.
                        .Item("10").Total = TRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    Else
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' At or below the GetSalarioMinimo_ value, the whole amount is exempt, no cap
                    ' applies, and nothing goes to PGR1.
                    If TRABAJADOR.SueldoDiario <= dblSalarioMin Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Above it, half of the amount is exempt up to the cap and the rest is
                        ' taxable. With a cap of 1,000, a total of 600 gives 300 exempt and 300 to
                        ' PGR1. A total of 3,000 gives 1,000 exempt and 2,000 to PGR1.
                        If .Item("10").Total / 2 <= dblSalarioMinHr Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += (.Item("10").Total / 2)
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = dblSalarioMinHr
                            .Item("PGR1").Total += (.Item("10").Total - dblSalarioMinHr)
                            .Item("10").Exento = dblSalarioMinHr
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If
                '*************************************************************************************
                'Cálculo de horas (11)
                '*************************************************************************************
                If .Item("11").Capturado Then
                    ' Concept 11 is priced at three times an eighth of the daily wage per unit of
                    ' Cap1 and is wholly taxable. It feeds PGR1 only and adds nothing to EXEN.
                    .Item("11").Total = TRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    ''Exentos
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                '*************************************************************************************
                'Cálculo de horas (17)
                '*************************************************************************************
                If .Item("17").Capturado Then
                    ' The cap is recomputed exactly as for concept 10, still with concept 10's
                    ' intFactor. Unlike 10, concept 17 multiplies Cap1 by twice the full daily
                    ' wage rather than by an hourly fraction.
                    dblSalarioMin = GetSalarioMinimo_(CType(TRABAJADOR, CLS_TRABAJADORc), PERIODO)
                    dblSalarioMinHr = dblSalarioMin * 5 * intFactor
                    If .Item("17").Cap1 <> 0 Then
                        .Item("17").Total = TRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    Else
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    If TRABAJADOR.SueldoDiario <= dblSalarioMin Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Half of 17 is exempt only if it fits in what concept 10 left of the cap;
                        ' otherwise the exempt part is that remainder. With cap 1,000, EX10 300
                        ' and a total of 1,600: 800 + 300 exceeds 1,000, so EX17 is 700 and PGR1
                        ' gains 900.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= dblSalarioMinHr Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = dblSalarioMinHr - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = dblSalarioMinHr - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If
                '*************************************************************************************
                'Cálculo de horas (18)
                '*************************************************************************************
                If .Item("18").Capturado Then
                    dblSalarioMin = GetSalarioMinimo_(CType(TRABAJADOR, CLS_TRABAJADORc), PERIODO)
                    dblSalarioMinHr = dblSalarioMin * 5 * intFactor
                    ' Concept 18 uses 17's formula: Cap1 times twice the daily wage, or Cap2 as an
                    ' amount when Cap1 is 0.
                    If .Item("18").Cap1 <> 0 Then
                        .Item("18").Total = TRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    Else
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    If TRABAJADOR.SueldoDiario <= dblSalarioMin Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' The cap left for 18 subtracts both EX10 and EX17. With cap 1,000, EX10
                        ' 300, EX17 500 and a total of 600: 300 + 800 exceeds 1,000, so EX18 is
                        ' 200 and PGR1 gains 400.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= dblSalarioMinHr Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = dblSalarioMinHr - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = dblSalarioMinHr - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If
                ' EXEN is added to rather than set, so whatever earlier methods in the run put
                ' there is kept.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    '_______________________________________________________________________________________________________________
    Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Vigentes As Double
        Dim dblSalarioMin As Double
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            mCONCEPTO = mCONCEPTOS
            Vigentes = mCONCEPTO.Item("DVIG").Total - mCONCEPTO.Item("DAUS").Total
            ' The block runs when any Cap value is nonzero or the concept is captured. If the
            ' concept is captured but all three Caps are 0, no branch is chosen, so 19 and EX19
            ' keep their previous values.
            If mCONCEPTO.Item("19").Cap1 <> 0 Or mCONCEPTO.Item("19").Cap2 <> 0 Or mCONCEPTO.Item("19").Cap3 <> 0 Or mCONCEPTO.Item("19").Capturado Then
                If mCONCEPTO.Item("19").Cap3 <> 0 Then
                    mCONCEPTO.Item("19").Total = mCONCEPTO.Item("19").Cap3
                    dblSalarioMin = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                    ' Cap2 is the day count for the exempt cap even when the amount comes from
                    ' Cap3. Cap3 with Cap2 at 0 therefore makes the whole amount taxable. Example:
                    ' minimum 200, Cap2 2 and Cap3 500 give 400 exempt and 100 to PGR1.
                    If mCONCEPTO.Item("19").Total > dblSalarioMin * mCONCEPTO.Item("19").Cap2 Then
                        'SALARIO MÍNIMO
                        mCONCEPTO.Item("EX19").Total = dblSalarioMin * mCONCEPTO.Item("19").Cap2
                        ''Gravados
                        mCONCEPTO.Item("PGR1").Total += mCONCEPTO.Item("19").Total - (dblSalarioMin * mCONCEPTO.Item("19").Cap2)
                        mCONCEPTO.Item("19").Exento = dblSalarioMin * mCONCEPTO.Item("19").Cap2
                        mCONCEPTO.Item("19").Gravado = mCONCEPTO.Item("19").Total - mCONCEPTO.Item("19").Exento
                    Else
                        'Salario Minimo
                        mCONCEPTO.Item("EX19").Total = mCONCEPTO.Item("19").Total
                        mCONCEPTO.Item("19").Exento = mCONCEPTO.Item("19").Total
                        mCONCEPTO.Item("19").Gravado = mCONCEPTO.Item("19").Total - mCONCEPTO.Item("19").Exento
                    End If
                ElseIf mCONCEPTO.Item("19").Cap2 <> 0 Then
                    ' Cap2 days × SueldoDiario × PrimaDominical: 2 × 400 × 0.25 = 200. With a
                    ' minimum of 200 the cap is 400, so the whole 200 is exempt.
                    mCONCEPTO.Item("19").Total = mCONCEPTO.Item("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    dblSalarioMin = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                    If mCONCEPTO.Item("19").Total > dblSalarioMin * mCONCEPTO.Item("19").Cap2 Then
                        'SALARIO MÍNIMO
                        mCONCEPTO.Item("EX19").Total = dblSalarioMin * mCONCEPTO.Item("19").Cap2
                        ''Gravados
                        mCONCEPTO.Item("PGR1").Total += mCONCEPTO.Item("19").Total - (dblSalarioMin * mCONCEPTO.Item("19").Cap2)
                        mCONCEPTO.Item("19").Exento = dblSalarioMin * mCONCEPTO.Item("19").Cap2
                        mCONCEPTO.Item("19").Gravado = mCONCEPTO.Item("19").Total - mCONCEPTO.Item("19").Exento
                    Else
                        'Salario Minimo
                        mCONCEPTO.Item("EX19").Total = mCONCEPTO.Item("19").Total
                        mCONCEPTO.Item("19").Exento = mCONCEPTO.Item("19").Total
                        mCONCEPTO.Item("19").Gravado = mCONCEPTO.Item("19").Total - mCONCEPTO.Item("19").Exento
                    End If
                ElseIf mCONCEPTO.Item("19").Cap1 <> 0 Then
                    ' The exclusion lists are matched on whole comma-separated codes, and an empty
                    ' code matches none.
                    If TRABAJADOR.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & TRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then GoTo saleCALCULO_DOMINGO
                    If TRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & TRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then GoTo saleCALCULO_DOMINGO
                    If TRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & TRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then GoTo saleCALCULO_DOMINGO
                    ' A worker whose first or second rest day is DOMINGO gets no automatic
                    ' premium. Every GoTo here jumps to saleCALCULO_DOMINGO, past the EXEN update
                    ' at the end, so 19 and EX19 keep whatever values they held before this call.
                    If TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then GoTo saleCALCULO_DOMINGO

                    ' Same pricing as the Cap2 branch, with Cap1 as the day count. This is the
                    ' only branch that goes through the exclusion checks above.
                    mCONCEPTO.Item("19").Total = mCONCEPTO.Item("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    dblSalarioMin = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                    If mCONCEPTO.Item("19").Total > dblSalarioMin * mCONCEPTO.Item("19").Cap1 Then
                        'SALARIO MÍNIMO
                        mCONCEPTO.Item("EX19").Total = dblSalarioMin * mCONCEPTO.Item("19").Cap1
                        ''Gravados
                        mCONCEPTO.Item("PGR1").Total += mCONCEPTO.Item("19").Total - (dblSalarioMin * mCONCEPTO.Item("19").Cap1)
                        mCONCEPTO.Item("19").Exento = dblSalarioMin * mCONCEPTO.Item("19").Cap1
                        mCONCEPTO.Item("19").Gravado = mCONCEPTO.Item("19").Total - mCONCEPTO.Item("19").Exento
                    Else
                        'Salario Minimo
                        mCONCEPTO.Item("EX19").Total = mCONCEPTO.Item("19").Total
                        mCONCEPTO.Item("19").Exento = mCONCEPTO.Item("19").Total
                        mCONCEPTO.Item("19").Gravado = mCONCEPTO.Item("19").Total - mCONCEPTO.Item("19").Exento
                    End If
                End If
            End If
            ' Runs whether or not a branch above set EX19, so a concept with no input adds EX19's
            ' existing value to EXEN.
            mCONCEPTO.Item("EXEN").Total += mCONCEPTO.Item("EX19").Total
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & ex.Message)
        End Try
' Target of the exclusion jumps. Reaching it that way skips the EXEN update, and the method
' returns.
saleCALCULO_DOMINGO:
    End Function
    '_______________________________________________________________________________________________________________
    '_______________________________________________________________________________________________________________
    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim Dias As Integer
        Dim AvosCapturados As Double
        Dim dblPrimaDiasVac As Double
        Dim intDiasPorAño As Integer
        Dim intDiasTrabajados As Integer
        Dim intDiasTotales As Integer
        Dim dblDiasFaltantes As Double
        Dim dblDiasFinales As Double
        Dim dblTotalVacaciones As Double
        Dim dblTotalPrimaVacacional As Double
        Dim dblTotalVacFaltante As Double
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dtTbl As DataTable
        Dim dtrGral As DataRow
        Dim dblDiasEspecialVacCrecimiento As Decimal
        Dim intEjerAnt As Integer
        Dim dtmFechaAniv As DateTime
        TRABAJADOR = mTRABAJADOR
        CONCEPTOS = mCONCEPTOS
        Try
            '*****************************************************************************************************************************************
            'VACACIONES PROPORCION
            If CONCEPTOS.Item("20A").Capturado Then

                If CONCEPTOS.Item("20A").Cap1 <> 0 Then
                    CONCEPTOS.Item("20A").Total = CONCEPTOS.Item("20A").Cap1 * TRABAJADOR.SueldoDiario
                Else
                    CONCEPTOS.Item("20A").Total = CONCEPTOS.Item("20A").Cap2
                End If
                'Acumulados
                CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("20A").Total
                'Exentos
                CONCEPTOS.Item("20A").Exento = 0
                'Gravados
                CONCEPTOS.Item("20A").Gravado = CONCEPTOS.Item("20A").Total - CONCEPTOS.Item("20A").Exento
            Else

                'ASIGNACION AUTOMATICA
                '********************************************************************************************
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' dblDiasFaltantes stays 0 on this path, so dblDiasFinales holds only the days
                    ' accrued since the last anniversary.
                    dblDiasFaltantes = 0
                    ' The period runs from the last anniversary of hire on or before the termination
                    ' date, whatever the date of the run.
                    dtmFechaAniv = DateAdd(DateInterval.Year, MOD_FUNCIONES.AniosCumplidos(mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja), mFINIQUITO.FechaIngreso)

                    ''Dias trabajados
                    intDiasTrabajados = DateDiff(DateInterval.Day, dtmFechaAniv, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1

                    'DIAS DE PRIMA DE VACACIONES
                    dblPrimaDiasVac = TRABAJADOR.PrestacionVacaciones / 365

                    ' The DateDiff above counts whole days from the anniversary to FechaBaja, and
                    ' the + 1 includes both ends, so termination on the anniversary itself counts
                    ' as 1 day.
                    dblDiasFinales = dblDiasFaltantes

                    ' Days accrue at PrestacionVacaciones / 365 per calendar day. With 12 days a
                    ' year over 120 days, that is 12 / 365 × 120 ≈ 3.95 days, or about 1,578 at
                    ' SueldoDiario 400.
                    dblDiasFinales += dblPrimaDiasVac * intDiasTrabajados

                    dblTotalVacaciones = (dblDiasFinales * TRABAJADOR.SueldoDiario)
                    dblTotalPrimaVacacional = (dblTotalVacaciones + CONCEPTOS.Item("20A").Total) * (TRABAJADOR.PrestacionPrimaVacacional / 100)

                    ' Cap1 is overwritten with the fractional day count so that DVAC and concept
                    ' 21 receive days, while Total holds the amount.
                    CONCEPTOS.Item("20A").Cap1 = dblDiasFinales
                    CONCEPTOS.Item("20A").Total = dblTotalVacaciones

                    'Gravados
                    CONCEPTOS.Item("PGR1").Total += dblTotalVacaciones
                    'Exentos
                    CONCEPTOS.Item("20A").Exento = 0
                    'Gravados
                    CONCEPTOS.Item("20A").Gravado = CONCEPTOS.Item("20A").Total - CONCEPTOS.Item("20A").Exento

                    ' Clearing 21's Cap1 and Capturado lets the block near the end copy these
                    ' fresh days into 21. A value already there would otherwise block the copy.
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' For F09, years of service are the inclusive day count from hire to
                    ' termination divided by 365 with integer division: 800 days gives 2, and 300
                    ' days gives 0.
                    intDiasTrabajados = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                    intDiasTrabajados = intDiasTrabajados \ 365
                    intEjerAnt = Convert.ToInt32(Decimal.Truncate(intDiasTrabajados))
                    ' A result of 0 becomes 1, so service under a year still looks up year 1 in
                    ' the table.
                    intEjerAnt = IIf(intEjerAnt <= 0, 1, intEjerAnt)
                    dblDiasFinales = 0
                    ' Days are read from the first row's VACACIONES_DIF. A Nothing table or a
                    ' DBNull value leaves 0 days. An empty table makes Rows(0) throw; the Catch
                    ' reports it, and 20A and DVAC are not updated.
                    dtTbl = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", intEjerAnt)
                    If Not dtTbl Is Nothing Then
                        dtrGral = dtTbl.Rows(0)
                        dblDiasFinales = IIf(Not IsDBNull(dtrGral.Item("VACACIONES_DIF")), dtrGral.Item("VACACIONES_DIF"), 0)
                    End If
                    ' On this path, Total is days × SueldoDiario and is marked fully taxable.
                    ' Unlike the other automatic path, 21's Cap1 and Capturado are not cleared.
                    CONCEPTOS.Item("20A").Cap1 = dblDiasFinales
                    CONCEPTOS.Item("20A").Total = dblDiasFinales * TRABAJADOR.SueldoDiario
                    'Exentos
                    CONCEPTOS.Item("20A").Exento = 0
                    'Gravados
                    CONCEPTOS.Item("20A").Gravado = CONCEPTOS.Item("20A").Total - CONCEPTOS.Item("20A").Exento
                End If
            End If
            ' DVAC mirrors 20A's Cap1 on every path, so a captured amount in Cap2 with Cap1 at 0
            ' gives DVAC 0. DVAC is read later by p_45A_ComplementoVales_FIN_ and by
            ' d_51_ISPT_ProyectaSUBSMen_FIN.
            mCONCEPTOS.Item("DVAC").Total = CONCEPTOS.Item("20A").Cap1
            '********************************************************************************************
            'PRIMA VACACIONAL

            If mCONCEPTOS.Item("21").Cap3 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                ' Concept 21 gets 20A's days only when it has no Cap3, no Cap1 and no Capturado
                ' flag. Setting Capturado makes p_21_PRIMA_VACACIONAL_FIN_ take its captured path
                ' with these days. Both tests check Capturado, so the inner test only adds the
                ' Cap1 condition.
                If mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                    mCONCEPTOS.Item("21").Cap1 = CONCEPTOS.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 21, or a nonzero Cap3, goes to p_21_PRIMA_VACACIONAL_CAPTURADA_; anything else
    ''' goes to p_21_PRIMA_VACACIONAL_PROPORCIONAL_. p_20A_VacacionesProporcion runs just before
    ''' this and may mark 21 captured with its days, so the captured path follows whenever that copy
    ''' happened.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            ANUALES = mCONCEPTOSANUALES
            If CONCEPTOS.Item("21").Capturado Or CONCEPTOS.Item("21").Cap3 <> 0 Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, CONCEPTOS, ANUALES)
            Else
                'PRIMA VACACIONAL PROPORCION
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CONCEPTOS, ANUALES)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function
    '_______________________________________________________________________________________________________________
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADOR
        Dim PERIODO As CLS_PERIODO
        Dim AvosCapturados As Double
        Dim SueldoDiario As Double
        Dim SueldoMensual As Double
        Dim intDiasTrabajados As Integer
        Dim intDiasTotales As Integer
        Dim dblDiasFaltantes As Double
        Dim dblDiasFinales As Double
        Dim AguiAcumuladoAnual As Double
        Dim dblSalarioMinAg As Double
        Dim dtTbl As DataTable
        Dim dtrGral As DataRow
        Dim dblDiasEspecialAgui As Decimal
        Dim intEjerAnt As Integer
        Dim dblFactorAgui As Double
        Dim dtABAusentismos As DataTable
        Dim strCriterioDel As String
        Dim FechaInicio As Date
        Dim datFecha As Date
        Dim intTotDiasConsidera As Integer
        Dim intDiasRestar As Integer

        TRABAJADOR = mTRABAJADOR
        CONCEPTOS = mCONCEPTOS
        PERIODO = mPERIODO
        '*****************************************************************************************************************************************
        'AGUINALDO PROPORCION
        Dim arrFiltroAusentismos() As DataRow
        Dim strFiltro As String
        Dim lngCuantos As Integer
        Try
            If CONCEPTOS.Item("30").Capturado Then
                If Not CONCEPTOS.Item("30").Cap1 = 0 Then
                    'Dias proporcionales
                    CONCEPTOS.Item("30").Total = CONCEPTOS.Item("30").Cap1
                ElseIf Not CONCEPTOS.Item("30").Cap2 = 0 Then
                    CONCEPTOS.Item("30").Total = CONCEPTOS.Item("30").Cap2
                Else
                    CONCEPTOS.Item("30").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' Counting starts on 1 January of the termination year, or on the hire
                    ' date if later.
                    FechaInicio = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                    If mFINIQUITO.FechaIngreso >= FechaInicio Then
                        FechaInicio = mFINIQUITO.FechaIngreso
                    End If
                    ' Absences of types F, P, X and S dated inside the counting window reduce the
                    ' days, one per matching row. DataTable.Select needs the dates as MM/dd/yyyy
                    ' between # signs, and both ends are included. With no table, lngCuantos stays
                    ' 0.
                    dtABAusentismos = TRABAJADOR.GetAusentismos
                    If Not dtABAusentismos Is Nothing Then
                        strFiltro = "(fecha_ausentismo>=#" & Format(FechaInicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        arrFiltroAusentismos = dtABAusentismos.Select(strFiltro)
                        lngCuantos = arrFiltroAusentismos.Length
                    End If
                    ' Worked days are the whole-day difference, minus absences, plus 1 to include
                    ' both ends. Example: a 180-day difference with 4 absences gives 177. A
                    ' termination date before the start of the window gives 0.
                    intTotDiasConsidera = DateDiff(DateInterval.Day, FechaInicio, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                    intTotDiasConsidera = intTotDiasConsidera - lngCuantos
                    If mFINIQUITO.FechaBaja >= FechaInicio Then
                        intTotDiasConsidera += 1
                    Else
                        intTotDiasConsidera = 0
                    End If

                    ' Bonus days accrue at PrestacionAguinaldo / 365 per counted day. With 15 days
                    ' a year over 177 days, that is about 7.27 days, or about 2,910 at
                    ' SueldoDiario 400.
                    dblDiasFaltantes = TRABAJADOR.PrestacionAguinaldo / 365
                    intDiasTrabajados = intTotDiasConsidera

                    dblDiasFinales = dblDiasFaltantes

                    Dim dblTotalAguinaldo As Double
                    dblTotalAguinaldo = dblDiasFinales * intDiasTrabajados * TRABAJADOR.SueldoDiario
                    ' As in the vacation method, Cap1 keeps the day count and Total keeps the
                    ' amount.
                    CONCEPTOS.Item("30").Cap1 = dblDiasFinales * intDiasTrabajados
                    CONCEPTOS.Item("30").Total = dblTotalAguinaldo
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' For F09, years of service are derived as in p_20A_VacacionesProporcion: the
                    ' inclusive day count divided by 365 with integer division, raised to 1 when
                    ' the result is 0.
                    intDiasTrabajados = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                    intDiasTrabajados = intDiasTrabajados \ 365
                    intEjerAnt = Convert.ToInt32(Decimal.Truncate(intDiasTrabajados))

                    intEjerAnt = IIf(intEjerAnt <= 0, 1, intEjerAnt)

                    intDiasTrabajados = 0

                    dtTbl = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", intEjerAnt)
                    If Not dtTbl Is Nothing Then
                        dtrGral = dtTbl.Rows(0)
                        ' AGUINALDO_DIF is stored in an Integer, so VB conversion rounds a
                        ' fractional value, to the even number at .5, before it prices Total.
                        intDiasTrabajados = IIf(Not IsDBNull(dtrGral.Item("AGUINALDO_DIF")), dtrGral.Item("AGUINALDO_DIF"), 0)
                    End If
                    CONCEPTOS.Item("30").Cap1 = intDiasTrabajados
                    CONCEPTOS.Item("30").Total = intDiasTrabajados * TRABAJADOR.SueldoDiario
                End If
            End If
            '*****************************************************************
            'EXENTOS
            'PRIMER FASE
            dblSalarioMinAg = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            ' The exempt allowance is thirty times the GetSalarioMinimo_ value less the EX30
            ' already accumulated this year, floored at 0. A minimum of 200 gives 6,000; with
            ' 2,000 already exempt, 4,000 is left. A total of 5,000 then gives EX30 4,000 and PGR2
            ' 1,000.
            dblSalarioMinAg -= mANUALES.Item("EX30").AcumuladoAnual
            dblSalarioMinAg = IIf(dblSalarioMinAg < 0, 0, dblSalarioMinAg)


            ' This split runs for captured and automatic amounts alike.
            If CONCEPTOS.Item("30").Total > dblSalarioMinAg Then
                CONCEPTOS.Item("EX30").Total = dblSalarioMinAg
                CONCEPTOS.Item("PGR2").Total += CONCEPTOS.Item("30").Total - CONCEPTOS.Item("EX30").Total
                CONCEPTOS.Item("30").Exento = dblSalarioMinAg
                CONCEPTOS.Item("30").Gravado = CONCEPTOS.Item("30").Total - CONCEPTOS.Item("30").Exento
            Else
                ' When the whole total fits, PGR2 gains 0 and the concept is fully exempt.
                CONCEPTOS.Item("EX30").Total = CONCEPTOS.Item("30").Total
                CONCEPTOS.Item("PGR2").Total += CONCEPTOS.Item("30").Total - CONCEPTOS.Item("EX30").Total
                CONCEPTOS.Item("30").Exento = CONCEPTOS.Item("30").Total
                CONCEPTOS.Item("30").Gravado = CONCEPTOS.Item("30").Total - CONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
    '_______________________________________________________________________________________________________________
    '_______________________________________________________________________________________________________________
    Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        '**********************************************************************************************************************************************
        'INDEMNIZACION ****************************************************************************************************************************
        Dim dblTotalIndem As Double
        Dim SueldoIntegrado As Double
        Dim SueldoIntegrado30 As Double
        Dim SueldoIntegradoX365 As Double
        Dim PagoVacaciones As Double
        Dim dblSalarioMin99 As Double
        Try
            ' Computes indemnity concept 32. For any key but F05, a captured concept takes Cap1
            ' days × SueldoDiario, else Cap2, else Cap3 as an amount. An uncaptured concept takes
            ' the first nonzero of AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias and
            ' AntiguedadDias. F05 uses that same order whether or not it is captured, but prices
            ' days at Cap3 instead of SueldoDiario. c_EXENTOS_INDEMNIZACION_ sets Exento and
            ' Gravado later.
            With mCONCEPTOS.Item("32")
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' Cap1 is a day count priced at SueldoDiario, while Cap2 and Cap3 are amounts.
                    ' With all three at 0, Total is 0.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                    'Asignacion automática de preguntar al usuario
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' A ready amount still records a day count in Cap1 by dividing by
                        ' SueldoDiario: 12,000 at 400 a day gives 30.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        'MESES DE INDEMNIZACION
                        .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        ' Months count as 30 days each, so 3 months at 400 a day give Cap1 90 and
                        ' Total 36,000.
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario)
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = (mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario)
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = (mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario)
                    End If
                Else
                    ' With F05, Cap3 serves as the daily rate: AntiguedadMonto 10,000 with Cap3
                    ' 500 gives Cap1 20. If every source is 0, Cap1 and Total keep their previous
                    ' values.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        'MESES DE INDEMNIZACION
                        .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30 * .Cap3)
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = (mFINIQUITO.IndeminizacionDias * .Cap3)
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = (mFINIQUITO.AntiguedadDias * .Cap3)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
    '_______________________________________________________________________________________________________________
    '_______________________________________________________________________________________________________________
    '_______________________________________________________________________________________________________________
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Computes indemnity concept 32A. When captured, it takes Cap1, or else Cap2, as its
        ' amount. Otherwise it is filled only for key F03 or when the worker's Antiguedad is 15 or
        ' more. Both blocks do the same arithmetic, so when both apply the second only repeats the
        ' first. The whole Total goes to PGR3 and is marked taxable; c_EXENTOS_INDEMNIZACION_
        ' later resets its Exento and Gravado.
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim dblTotal As Double
        Dim dblSalarioMinFIN As Double
        CONCEPTOS = mCONCEPTOS
        Try
            dblSalarioMinFIN = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            '**********************************************************************************************************************************************************
            'INDEMNIZACION 
            'DE 20 DIAS AÑO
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
                    ''PARA RENUNCIA VOLUNTARIA
                    dblTotal = mFINIQUITO.AntiguedadDias
                    dblTotal = dblTotal / 365
                    ' Years are AntiguedadDias / 365. A fraction of 0.49 or more rounds up to the
                    ' next whole year, and a smaller fraction is kept as it is. 2,010 days give
                    ' 5.507, so 6; 2,000 days give 5.479, which stays 5.479.
                    If (dblTotal - Convert.ToDouble(Decimal.Truncate(dblTotal))) >= 0.49 Then
                        dblTotal = Decimal.Truncate(dblTotal) + 1
                    Else
                        dblTotal = mFINIQUITO.AntiguedadDias / 365
                    End If
                    ' Cap1 multiplies those years by Antiguedad × 365, and Total prices Cap1 at
                    ' SueldoDiario. With 730 days (2.0 years) and Antiguedad 2, Cap1 = 2 × 730 =
                    ' 1,460.
                    mCONCEPTOS.Item("32A").Cap1 = dblTotal * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                End If

                ' This test is independent of the F03 test above. When neither applies, 32A keeps
                ' its previous Cap1 and Total.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    dblTotal = mFINIQUITO.AntiguedadDias
                    dblTotal = dblTotal / 365
                    If (dblTotal - Convert.ToDouble(Decimal.Truncate(dblTotal))) >= 0.49 Then
                        dblTotal = Decimal.Truncate(dblTotal) + 1
                    Else
                        dblTotal = mFINIQUITO.AntiguedadDias / 365
                    End If
                    mCONCEPTOS.Item("32A").Cap1 = dblTotal * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                End If

            End If

            ' PGR3 gains the Total in every case, so an uncaptured 32A outside both conditions
            ' adds its previous Total.
            CONCEPTOS.Item("PGR3").Total += CONCEPTOS.Item("32A").Total

            'Exentos
            mCONCEPTOS.Item("32A").Exento = 0
            'Gravados
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento


        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    '_______________________________________________________________________________________________________________
    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes retirement gratuity 32B. A captured concept takes Cap1, or else Cap2, as its
        ' amount; an uncaptured one keeps its existing Total. In both cases the Total is added to
        ' PGR2 and marked fully taxable.
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dblSalarioMinFIN As Double
        Try
            CONCEPTOS = mCONCEPTOS

            '******************************************************************************************************************************************************
            'GRATIFICACION DE RETIRO
            'Entra en el calculo de ISPT
            If mCONCEPTOS.Item("32B").Capturado Then
                If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                Else
                    mCONCEPTOS.Item("32B").Total = 0
                End If
            End If
            CONCEPTOS.Item("PGR2").Total += CONCEPTOS.Item("32B").Total

            'Exentos
            mCONCEPTOS.Item("32B").Exento = 0
            'Gravados
            mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            '******************************************************************************************************************************************************

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    '_______________________________________________________________________________________________________________
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim Antig As Double
        Dim dblTotal As Double
        Dim dblSalarioMinFIN As Double
        Dim intAntig As Integer
        Try
            dblSalarioMinFIN = gPARAMS02.SalarioMinimoZona
            '******************************************************************************************************************************************
            'PRIMA DE ANTIGUEDAD
            'Monto Tope 2 sueldos minimos
            '*************************************************************************************************************************************************************************************
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' Example: a minimum of 250 gives a limit of 500. SueldoDiario 600 is above
                    ' it, so Cap1 10 gives 5,000; SueldoDiario 450 would give 4,500.
                    If mTRABAJADOR.SueldoDiario > dblSalarioMinFIN * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (dblSalarioMinFIN * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                ''Asignacion automatica para renuncia voluntaria 
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Antig = mFINIQUITO.Antiguedad
                    ' The fraction of mFINIQUITO.Antiguedad rounds up from 0.49 and is dropped
                    ' below it: 4.6 gives 5, and 4.3 gives 4.
                    If (Antig - Convert.ToDouble(Decimal.Truncate(Antig))) >= 0.49 Then
                        Antig = Decimal.Truncate(Antig) + 1
                    Else
                        Antig = Decimal.Truncate(Antig)
                    End If
                    If mTRABAJADOR.SueldoDiario > dblSalarioMinFIN * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Cap1 records PrimaAntiguedad, and Total multiplies it by the rounded
                        ' years and the capped rate: 12 × 5 × 500 = 30,000.
                        mCONCEPTOS.Item("33").Total = dblSalarioMinFIN * 2 * mFINIQUITO.PrimaAntiguedad * Antig
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antig
                    End If
                End If

                ' Same calculation as the F03 block, applied on seniority alone. If neither
                ' condition holds, 33 keeps its previous values.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    Antig = mFINIQUITO.Antiguedad
                    If (Antig - Convert.ToDouble(Decimal.Truncate(Antig))) >= 0.49 Then
                        Antig = Decimal.Truncate(Antig) + 1
                    Else
                        Antig = Decimal.Truncate(Antig)
                    End If
                    If mTRABAJADOR.SueldoDiario > dblSalarioMinFIN * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = dblSalarioMinFIN * 2 * mFINIQUITO.PrimaAntiguedad * Antig
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antig
                    End If
                End If
            End If
            '*************************************************************************************************************************************************************************************
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
    '_______________________________________________________________________________________________________________
    '##########################################################################################################################################################
    '##########################################################################################################################################################
    'Premio de puntualidad ##################################
    Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '*****************************************************************************************************************************************
        'PREMIO DE PUNTUALIDAD (40B)#####################################################################################
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim dblSalarioMin As Double
        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR

            ' Concept 40B takes Cap1 as its amount when captured; otherwise Total is left as it
            ' is. In both cases Total is added to PGR1 as wholly taxable.
            ' p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs later in the same run and may overwrite 40B's
            ' Total, Exento and Gravado without changing the PGR1 amount added here.
            If mCONCEPTOS.Item("40B").Capturado Then
                mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
            End If
            'Acumulados
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("40B").Total
            'Exentos
            mCONCEPTOS.Item("40B").Exento = 0
            'Gravados
            mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function
    '_______________________________________________________________________________________________________________
    '_______________________________________________________________________________________________________________
    Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '*****************************************************************************************************************************************
        'PREMIO DE ASISTENCIA (41A)#####################################################################################
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            ' When captured, concept 41A takes Cap2 if nonzero, else Cap1, as its amount and
            ' copies it into 53E. Its Total, captured or not, goes wholly to PGR1.
            If mCONCEPTOS.Item("41A").Capturado Then
                If Not mCONCEPTOS.Item("41A").Cap2 = 0 Then
                    'Monto Capturado
                    mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap2
                Else
                    'Dias proporcionales
                    mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap1
                End If
                'Conceptos que tambien se ven afectados
                mCONCEPTOS.Item("53E").Total = mCONCEPTOS.Item("41A").Total
            End If
            'Acumulados
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("41A").Total
            'Exentos
            mCONCEPTOS.Item("41A").Exento = 0
            'Gravados
            mCONCEPTOS.Item("41A").Gravado = mCONCEPTOS.Item("41A").Total - mCONCEPTOS.Item("41A").Exento
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function
    '_______________________________________________________________________________________________________________
    '_______________________________________________________________________________________________________________
    Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '*****************************************************************************************************************************************
        'PREMIO DE ASISTENCIA (41C)#####################################################################################
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            ' When captured, 41C is Cap1 days × SueldoDiario, and that same amount replaces 40B's
            ' Total as fully taxable. PGR1 gains 41C's Total here; the copy into 40B adds nothing
            ' more to PGR1.
            If mCONCEPTOS.Item("41C").Capturado Then
                mCONCEPTOS.Item("41C").Total = mCONCEPTOS.Item("41C").Cap1 * TRABAJADOR.SueldoDiario
                'Conceptos que tambien se ven afectados
                mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total
                'Exentos
                mCONCEPTOS.Item("40B").Exento = 0
                'Gravados
                mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
            End If
            'Acumulados
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("41C").Total
            'Exentos
            mCONCEPTOS.Item("41C").Exento = 0
            'Gravados
            mCONCEPTOS.Item("41C").Gravado = mCONCEPTOS.Item("41C").Total - mCONCEPTOS.Item("41C").Exento
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function
    '_______________________________________________________________________________________________________________
    Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim Concepto As CLS_CONCEPTO
        Try
            ' When captured, concept 44 takes the first nonzero of Cap1, Cap2 and Cap3 as its
            ' amount. Otherwise it is the saldo under key 54 plus this run's concept 42 Total.
            ' Every amount here is fully exempt, EX44 is set from it, and nothing goes to PGR1.
            Concepto = mCONCEPTOS.Item("44")
            '*****************************************************************************************************************************************
            'LIQUIDACION DE FONDO DE AHORRO (44)#################################################################
            If Concepto.Capturado Then
                If Concepto.Cap1 <> 0 Then
                    'DIAS PENDIENTES
                    Concepto.Total = Concepto.Cap1
                ElseIf Concepto.Cap2 <> 0 Then
                    Concepto.Total = Concepto.Cap2
                ElseIf Concepto.Cap3 <> 0 Then
                    'MONTO DE FONDO DE AHORRO NO CALCULADO
                    Concepto.Total = Concepto.Cap3
                Else
                    'NO CAPTURAR ESTE CONCEPTO
                    Concepto.Total = 0
                End If
                'Exentos
                Concepto.Exento = Concepto.Total
                'EXENTOS DEDUCIBLES DE ISR BASE IMSS
                mCONCEPTOS.Item("EX44").Total = Concepto.Exento
            Else
                ' Without a saldo 54, Total and Exento keep their previous values, and concept 42
                ' is added on top of them.
                If Not mSALDOS.Item("54") Is Nothing Then
                    Concepto.Total = mSALDOS.Item("54").Saldo
                    Concepto.Exento = mSALDOS.Item("54").Saldo
                End If
                Concepto.Total += mCONCEPTOS.Item("42").Total
                Concepto.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total = Concepto.Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    '_______________________________________________________________________________________________________________
    Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim Concepto As CLS_CONCEPTO
        Try
            '*****************************************************************************************************************************************
            'LIQUIDACION DE FONDO DE AHORRO (44A)#################################################################
            Concepto = mCONCEPTOS.Item("44A")
            ' Concept 44A follows 44's rules but reads saldo 54A. The captured path sets EX44 to
            ' this concept's exempt amount, replacing any earlier value. The automatic path adds
            ' to EX44, so after p_44_LiquidacionFondoAhorroTrabajador it holds both exempt
            ' amounts.
            If Concepto.Capturado Then
                If Concepto.Cap1 <> 0 Then
                    'DIAS PENDIENTES
                    Concepto.Total = Concepto.Cap1
                ElseIf Concepto.Cap2 <> 0 Then
                    Concepto.Total = Concepto.Cap2
                ElseIf Concepto.Cap3 <> 0 Then
                    'MONTO DE FONDO DE AHORRO NO CALCULADO
                    Concepto.Total = Concepto.Cap3
                Else
                    'NO CAPTURAR ESTE CONCEPTO
                    Concepto.Total = 0
                End If
                'Exentos
                Concepto.Exento = Concepto.Total
                'EXENTOS DEDUCIBLES DE ISR BASE IMSS
                mCONCEPTOS.Item("EX44").Total = Concepto.Exento
            Else
                If Not mSALDOS.Item("54A") Is Nothing Then
                    Concepto.Total = mSALDOS.Item("54A").Saldo
                    Concepto.Exento = mSALDOS.Item("54A").Saldo
                End If
                ' Concept 42's Total is added here too, so when 44 and 44A both run automatically,
                ' 42 is counted in each.
                Concepto.Total += mCONCEPTOS.Item("42").Total
                Concepto.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total += Concepto.Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    '_______________________________________________________________________________________________________________
    Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim DIASVIGENTES As Double
        Dim AvosCapturados As Double
        Dim dblDias As Integer
        Dim dblMontoVales As Double
        Dim dblMontoValesZona As Double
        Dim dblSalarioMin As Double
        Dim dblSalarioMinDF As Double
        Dim dblSalarioMinDiarioDF As Double
        Dim dblPrimaDescruentos As Double
        Dim decImporteNeto As Double


        Dim UnidadVales As Integer
        Try
            ' Computes concept 45: Cap1 when captured, otherwise SueldoDiario × days × a rate
            ' chosen by worker type. The exempt share is limited by SalarioMinimoZona per counted
            ' day, after deducting 45 already accumulated this month. EX49 and EXEN receive the
            ' exempt part, and PGR1 receives the rest.
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            ANUALES = mANUALES
            'DIAS VIGENTES DEL MES ANTERIOR
            DIASVIGENTES = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)

            'DIAS VIGENTES DEL MES ACTUAL
            DIASVIGENTES += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)


            ' The day count prefers DNOM when it is nonzero and falls back on DVIG. With both at 0
            ' it stays 0.
            If CONCEPTOS.Item("DVIG").Total <> 0 And CONCEPTOS.Item("DNOM").Total = 0 Then
                dblDias = CInt(CONCEPTOS.Item("DVIG").Total)
            ElseIf CONCEPTOS.Item("DVIG").Total = 0 And CONCEPTOS.Item("DNOM").Total <> 0 Then
                dblDias = CInt(CONCEPTOS.Item("DNOM").Total)
            ElseIf CONCEPTOS.Item("DVIG").Total <> 0 And CONCEPTOS.Item("DNOM").Total <> 0 Then
                dblDias = CInt(CONCEPTOS.Item("DNOM").Total)
            End If
            ' SEPD and DPEND are added, and dblDias is an Integer, so the sum is rounded: DNOM 15,
            ' SEPD 2 and DPEND 1 give 18.
            dblDias = dblDias + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total
            '*****************************************************************************************************************************************
            'VALES DE DESPENSA (45)##########################################################################################
            dblSalarioMinDF = gPARAMS02.SalarioMinimoZona
            ' The cap is SalarioMinimoZona × 30 / 30 × days, which reduces to SalarioMinimoZona
            ' per counted day: 250 over 18 days gives 4,500.
            dblSalarioMinDiarioDF = dblSalarioMinDF * 30
            dblSalarioMinDiarioDF = (dblSalarioMinDiarioDF / 30) * dblDias
            dblMontoVales = 0
            ' Total starts at 0, so a failure before the amount is stored leaves 45 at zero rather
            ' than at an old amount.
            CONCEPTOS.Item("45").Total = dblMontoVales
            If CONCEPTOS.Item("45").Capturado Then
                dblMontoVales = CONCEPTOS.Item("45").Cap1
            Else
                ' A worker type starting with S takes ValesDespensaSp; any other type takes
                ' ValesDespensaCp. The amount is SueldoDiario × days × rate, so 400 × 18 × 0.1 =
                ' 720.
                If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    dblMontoValesZona = gPARAMS02.ValesDespensaSp
                Else
                    dblMontoValesZona = gPARAMS02.ValesDespensaCp
                End If
                dblMontoVales = TRABAJADOR.SueldoDiario * dblDias * dblMontoValesZona
            End If
            CONCEPTOS.Item("45").Total = dblMontoVales

            ' The exempt split runs only for a nonzero amount with Cap2 at 0. Otherwise this
            ' concept leaves EX49, EXEN and PGR1 untouched.
            If dblMontoVales <> 0 And CONCEPTOS.Item("45").Cap2 = 0 Then
                If dblSalarioMinDiarioDF > 0 Then
                    If dblMontoVales + ANUALES.Item("45").AcumuladoMensual > dblSalarioMinDiarioDF Then
                        dblMontoVales = dblSalarioMinDiarioDF
                    End If
                End If

                If dblMontoVales - Convert.ToDouble(Decimal.Truncate(dblMontoVales)) > 0.5 Then
                    dblMontoVales = Decimal.Truncate(dblMontoVales) + 1
                Else
                    dblMontoVales = Decimal.Truncate(dblMontoVales)
                End If

                ' The exempt amount is the whole 45 total if it fits under the cap together with
                ' the month's accumulated 45. Otherwise it is what the cap leaves after the month's
                ' accumulated 45, never below 0. For example, a cap of 1,500, with 600 now and
                ' 1,000 already this month, gives 500 exempt.
                dblMontoVales = IIf(CONCEPTOS.Item("45").Total + ANUALES.Item("45").AcumuladoMensual <= dblSalarioMinDiarioDF, CONCEPTOS.Item("45").Total, Math.Max(0, dblSalarioMinDiarioDF - ANUALES.Item("45").AcumuladoMensual))
                ' The exempt share is stored in EX49 and added to EXEN.
                CONCEPTOS.Item("EX49").Total = dblMontoVales
                CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("EX49").Total

                ' The taxable share is 45's Total minus EX49. With the figures in the comment
                ' above, 600 − 500 = 100 goes to PGR1.
                CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("45").Total - CONCEPTOS.Item("EX49").Total
                'Exentos
                CONCEPTOS.Item("49").Exento = dblMontoVales
                'Gravados
                CONCEPTOS.Item("49").Gravado = CONCEPTOS.Item("49").Total - CONCEPTOS.Item("49").Exento

            End If
            '*****************************************************************************************************************************************
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim SueldoDiario As Double
        Dim Vacaciones As Double
        Dim TOTAL As Double
        Dim DiasDescontados As Double
        Dim DiasUltimoMes As Double
        Dim PagoConVales As Double
        Dim PagoSinVales As Double
        Dim SueldoDiarioMinimo As Double
        Dim SueldoDiarioMinimoMes As Double
        Dim PERIODO As CLS_PERIODO
        Try
            ' Concept 45A starts at 0 and stays there unless captured. A captured Cap2 is the
            ' amount itself. Otherwise Cap1 is a monthly amount prorated over this run's days and
            ' capped at a rounded month of the GetSalarioMinimo_ value. The Total goes wholly to
            ' PGR1.
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            ANUALES = mANUALES
            PERIODO = mPERIODO
            '*****************************************************************************************************************************************
            'COMPLEMENTO VALES DE DESPENSA (45A)#########################################################################################
            CONCEPTOS.Item("45A").Total = 0
            TRABAJADOR.LoadKardexBasico()
            DiasUltimoMes = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            ' Days are DVIG + DVAC + SEPD + DPEND − DAUS + DIASO, all from this run, so the day
            ' counters and p_20A_VacacionesProporcion (which sets DVAC) must run first. Example:
            ' 10 + 4 + 2 + 0 − 1 + 0 = 15.
            DiasDescontados = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total
            DiasDescontados -= CONCEPTOS.Item("DAUS").Total
            DiasDescontados += CONCEPTOS.Item("DIASO").Total
            PagoConVales = ANUALES.Item("DVIG").AcumuladoMensual + ANUALES.Item("DVAC").AcumuladoMensual + ANUALES.Item("SEPD").AcumuladoMensual + ANUALES.Item("DPEND").AcumuladoMensual
            PagoConVales -= ANUALES.Item("DAUS").AcumuladoMensual
            PagoConVales += ANUALES.Item("DIASO").AcumuladoMensual
            PagoSinVales = DiasDescontados + PagoConVales
            SueldoDiarioMinimo = GetSalarioMinimo_(TRABAJADOR, mPERIODO)
            ' The monthly cap is thirty times the GetSalarioMinimo_ value, rounded to a whole
            ' amount: 248.93 × 30 = 7,467.9, stored as 7,468.
            SueldoDiarioMinimoMes = SueldoDiarioMinimo * 30
            SueldoDiarioMinimoMes = Math.Round(SueldoDiarioMinimoMes, 0)

            '*****************************************************************************************************************************************
            If mCONCEPTOS.Item("45A").Capturado Then
                If mCONCEPTOS.Item("45A").Cap2 <> 0 Then
                    mCONCEPTOS.Item("45A").Total = mCONCEPTOS.Item("45A").Cap2
                Else
                    ' Cap1 is prorated per 30 days: 1,500 over 15 days gives 750, which is then
                    ' held to the monthly cap.
                    mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / 30) * DiasDescontados
                    If mCONCEPTOS.Item("45A").Total > SueldoDiarioMinimoMes Then mCONCEPTOS.Item("45A").Total = SueldoDiarioMinimoMes


                End If
            End If
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("45A").Total
            'Exentos
            CONCEPTOS.Item("45A").Exento = 0
            'Gravados
            CONCEPTOS.Item("45A").Gravado = CONCEPTOS.Item("45A").Total - CONCEPTOS.Item("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    '_______________________________________________________________________________________________________________
    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim Concepto As CLS_CONCEPTO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            ' When captured, concept 49Y takes the first nonzero Cap as its amount, or 0.
            ' Otherwise the saldo under key 64, if present, becomes Total. No exempt or PGR figure
            ' is set.
            Concepto = mCONCEPTOS.Item("49Y")
            CONCEPTOS = mCONCEPTOS
            '*****************************************************************************************************************************************
            'LIQUIDACION DE CAJA DE AHORRO(49Y)#################################################################
            If Concepto.Capturado Then
                If Concepto.Cap1 <> 0 Then
                    'DIAS PENDIENTES
                    Concepto.Total = Concepto.Cap1
                ElseIf Concepto.Cap2 <> 0 Then
                    Concepto.Total = Concepto.Cap2
                ElseIf Concepto.Cap3 <> 0 Then
                    'MONTO DE FONDO DE AHORRO NO CALCULADO
                    Concepto.Total = Concepto.Cap3
                Else
                    'NO CAPTURAR ESTE CONCEPTO
                    Concepto.Total = 0
                End If
            Else
                ' A missing saldo 64 leaves Total as it was.
                If Not mSALDOS.Item("64") Is Nothing Then Concepto.Total = mSALDOS.Item("64").Saldo
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    '_______________________________________________________________________________________________________________
    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim Concepto As CLS_CONCEPTO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            ' Concept 49Z has no automatic path. Only a captured concept changes Total, taking the
            ' first nonzero Cap, or 0.
            Concepto = mCONCEPTOS.Item("49Z")
            CONCEPTOS = mCONCEPTOS
            '*****************************************************************************************************************************************
            'LIQUIDACION DE INTERESES DE LA CAJA DE AHORRO(49Z)#################################################################
            If Concepto.Capturado Then
                If Concepto.Cap1 <> 0 Then
                    'DIAS PENDIENTES
                    Concepto.Total = Concepto.Cap1
                ElseIf Concepto.Cap2 <> 0 Then
                    Concepto.Total = Concepto.Cap2
                ElseIf Concepto.Cap3 <> 0 Then
                    'MONTO DE FONDO DE AHORRO NO CALCULADO
                    Concepto.Total = Concepto.Cap3
                Else
                    'NO CAPTURAR ESTE CONCEPTO
                    Concepto.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
    '_______________________________________________________________________________________________________________
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes monthly income tax for the settlement. The base is this run's PGR1 plus PGR1
        ' accumulated in the month, or a captured PGR1 Cap1 alone. That base selects rows from
        ' GetTablaImpuestos113 and GetTablaImpuestos115, and tax and credit already applied this
        ' month are subtracted. A positive net becomes 51; a net of zero or less becomes 51A,
        ' prorated by days over 30. Only PGR1 is read, so PGR2 and PGR3 do not enter this base.
        Dim gravable As Double
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim BaseGravable As Double
        Dim representacion As Double
        Dim tasadeimpuesto1 As Double
        Dim semanas As Double
        Dim ISPT As CLS_TABLAS_IMPUESTOS
        Dim SUBSIDIO As CLS_TABLAS_IMPUESTOS
        Dim CRED As CLS_TABLAS_IMPUESTOS
        Dim Calculo As Double
        Dim limiteInferior As Double
        Dim cuotaFija As Double
        Dim porcExcedente As Double
        Dim SUBSIDIOANTERIOR As Double
        Dim DiasVigentes As Double
        Dim MesesNomina As Integer
        Dim CREDITOANTERIOR As Double
        Dim TOTALISPT As Double
        Dim MesesTrabajados As Integer
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            ANUALES = mANUALES
            MesesNomina = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
            ' DiasVigentes (DVIG + DVAC + SEPD + DPEND) is used only to prorate a negative net
            ' into 51A.
            DiasVigentes = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total
            If MesesNomina <= 0 Then MesesNomina = 1

            ' A captured PGR1 replaces both the run's PGR1 Total and the monthly accumulated
            ' amount.
            If CONCEPTOS.Item("PGR1").Capturado Then
                CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap1
                gravable = CONCEPTOS.Item("PGR1").Total
            Else
                gravable = CONCEPTOS.Item("PGR1").Total + ANUALES.Item("PGR1").AcumuladoMensual
            End If
            ISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(gravable)
            SUBSIDIO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(gravable)
            CRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(gravable)
            If CONCEPTOS.Item("IMP1").Capturado Then
                CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap1
            Else
                'El sueldo mas el aguinaldo y la prima vacacional
                limiteInferior = ISPT.LimiteInferior
                cuotaFija = ISPT.CuotaFija
                ' Excedente is stored as a percentage, hence the division by 100.
                porcExcedente = ISPT.Excedente / 100

                ' Tax = (base − LimiteInferior) × rate + CuotaFija, less IMP1 already accumulated
                ' this month. With base 12,000, lower limit 10,000, rate 0.20 and fixed 1,000:
                ' 2,000 × 0.20 + 1,000 = 1,400. With 800 already withheld, IMP1 is 600.
                Calculo = ((gravable - limiteInferior) * porcExcedente) + cuotaFija
                CONCEPTOS.Item("IMP1").Total = Calculo - ANUALES.Item("IMP1").AcumuladoMensual
            End If
            If CONCEPTOS.Item("CRED").Capturado Then
                CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap1
            Else
                ' The credit is CuotaFija from the GetTablaImpuestos115 row for the same base,
                ' less credit already accumulated this month.
                CREDITOANTERIOR = CRED.CuotaFija
                CONCEPTOS.Item("CRED").Total = CREDITOANTERIOR - ANUALES.Item("CRED").AcumuladoMensual
            End If

            '########################################################################################################################################################################################
            'CALCULO DE ISPT MENSUAL CON EL SUBSIDIO
            '########################################################################################################################################################################################
            TOTALISPT = CONCEPTOS.Item("IMP1").Total - CONCEPTOS.Item("CRED").Total
            ' A positive difference is tax to withhold, stored in 51. A zero or negative
            ' difference stays negative in 51A, scaled per day: −300 over 15 days gives −150.
            If TOTALISPT > 0 Then
                CONCEPTOS.Item("51").Total = TOTALISPT
                CONCEPTOS.Item("51A").Total = 0
            Else
                CONCEPTOS.Item("51").Total = 0
                TOTALISPT = (TOTALISPT / 30) * DiasVigentes
                CONCEPTOS.Item("51A").Total = TOTALISPT
            End If

            ' Captured values override the computed pair. 51A is checked last, so if both are
            ' captured, 51A is kept and 51 is set to 0.
            If CONCEPTOS.Item("51").Capturado Then
                CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap1
                CONCEPTOS.Item("51A").Total = 0
            End If
            If CONCEPTOS.Item("51A").Capturado Then
                CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap1
                CONCEPTOS.Item("51").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    '_______________________________________________________________________________________________________
    Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '*****************************************************************************************************************************************
        'VALES DE DESPENSA (53)##########################################################################################
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            ' Unless captured with Cap1, concept 53 mirrors 45's Total, floored at 0, so it relies
            ' on p_45_ValesDespensa_FIN having run earlier.
            If CONCEPTOS.Item("53").Capturado Then
                CONCEPTOS.Item("53").Total = CONCEPTOS.Item("53").Cap1
            Else
                'Para que no sean negativo
                If CONCEPTOS.Item("45").Total < 0 Then
                    CONCEPTOS.Item("53").Total = 0
                Else
                    CONCEPTOS.Item("53").Total = CONCEPTOS.Item("45").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    '_______________________________________________________________________________________________________________
    Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '*****************************************************************************************************************************************
        'DEVOLUCION  DEL FONDO DE AHORRO (54B)#################################################################
        Dim Concepto As CLS_CONCEPTO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dblFANuevo As Double
        Try
            ' When captured, concept 54B takes the first nonzero Cap. Otherwise, if saldo 54
            ' exists, it is saldo 54 + saldo 54A (0 if missing) + twice concept 42's Total − 54B
            ' accumulated this year. Example: 5,000 + 5,000 + 2 × 200 − 1,000 = 9,400. Without
            ' saldo 54, Total keeps its previous value.
            dblFANuevo = mANUALES.Item("54B").AcumuladoAnual
            Concepto = mCONCEPTOS.Item("54B")
            CONCEPTOS = mCONCEPTOS
            If Concepto.Capturado Then
                If Concepto.Cap1 <> 0 Then
                    'DIAS PENDIENTES
                    Concepto.Total = Concepto.Cap1
                ElseIf Concepto.Cap2 <> 0 Then
                    Concepto.Total = Concepto.Cap2
                ElseIf Concepto.Cap3 <> 0 Then
                    'MONTO DE FONDO DE AHORRO NO CALCULADO
                    Concepto.Total = Concepto.Cap3
                Else
                    'NO CAPTURAR ESTE CONCEPTO
                    Concepto.Total = 0
                End If
            Else
                If Not mSALDOS.Item("54") Is Nothing Then Concepto.Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0, mSALDOS.Item("54A").Saldo) + (CONCEPTOS.Item("42").Total * 2) - dblFANuevo
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    '_______________________________________________________________________________________________________________
    '_______________________________________________________________________________________________________________
    Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim dblsalarioMinDF As Double
        Try
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            ANUALES = mANUALES
            dblsalarioMinDF = gPARAMS02.SalarioMinimoZona
            '################################################################################################################################################################################
            'CUOTA SINDICAL (58)
            CONCEPTOS.Item("58").Total = 0
            ' Concept 58 is cleared first, so any case below that assigns nothing leaves 0. A
            ' captured concept takes Cap1; otherwise nothing is charged when DVIG is 0.
            If CONCEPTOS.Item("58").Capturado Then
                CONCEPTOS.Item("58").Total = CONCEPTOS.Item("58").Cap1
            Else
                If CONCEPTOS.Item("DVIG").Total <> 0 Then
                    ' The flat CuotaSindicalMonto applies in two cases. One is category S, with a
                    ' nonzero amount and a company key outside the listed ones. The other is
                    ' company 005 with any branch key but 005, regardless of category or amount.
                    ' VB's And binds tighter than Or, and neither short-circuits, so the
                    ' parentheses define the grouping.
                    If (TRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (TRABAJADOR.ClaveCompania.Trim <> "001" _
                    And TRABAJADOR.ClaveCompania.Trim <> "002" And TRABAJADOR.ClaveCompania.Trim <> "003" And TRABAJADOR.ClaveCompania.Trim <> "004" _
                    And TRABAJADOR.ClaveCompania.Trim <> "006" And TRABAJADOR.ClaveCompania.Trim <> "012" _
                    And TRABAJADOR.ClaveCompania.Trim <> "009")) _
                    Or (TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim <> "005") Then
                        CONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf TRABAJADOR.CategoriaFactor.Trim = "S" Then
                        ' The remaining category S cases are two. Company 003 pays 3% of
                        ' SueldoDiario per DNOM day: 400 × 0.03 × 15 = 180. Company 009, with DNOM
                        ' above 0, pays twice CuotaSindicalMonto less 58A accumulated this month.
                        ' Other keys reaching this branch pay 0.
                        If TRABAJADOR.ClaveCompania.Trim = "003" Then CONCEPTOS.Item("58").Total = (TRABAJADOR.SueldoDiario * 0.03) * CONCEPTOS.Item("DNOM").Total
                        If TRABAJADOR.ClaveCompania.Trim = "009" And CONCEPTOS.Item("DNOM").Total > 0 Then
                            CONCEPTOS.Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mANUALES.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
    '_______________________________________________________________________________________________________________
    Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Try
            ' Concept 58A applies only to company keys 009 and 012, in category S, with at least
            ' one DNOM day. When captured, it is Cap1. Otherwise it tops the month's accumulated
            ' 58A up to 69: with 40 already taken, it is 29. Once 69 or more is accumulated, Total
            ' is left as it was.
            CONCEPTOS = mCONCEPTOS
            ANUALES = mANUALES
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            'SEGURO DE VIDA (58A)
            'DESCUENTO DE AFILIACION A SEGURO DE VIDA
            If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                If TRABAJADOR.CategoriaFactor.Trim = "S" And CONCEPTOS.Item("DNOM").Total >= 1 Then
                    If mCONCEPTOS.Item("58A").Capturado Then
                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                    ElseIf ANUALES.Item("58A").AcumuladoMensual < 69 Then
                        mCONCEPTOS.Item("58A").Total = 69 - ANUALES.Item("58A").AcumuladoMensual
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function
    '_______________________________________________________________________________________________________________
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Try
            ' Same rule as 58A, with a monthly total of 5: with 3 already taken, it is 2.
            CONCEPTOS = mCONCEPTOS
            ANUALES = mANUALES
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            'OTROS DESCUENTOS SINDICALES (58B)
            If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                If TRABAJADOR.CategoriaFactor.Trim = "S" And CONCEPTOS.Item("DNOM").Total >= 1 Then
                    If mCONCEPTOS.Item("58B").Capturado Then
                        mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                    ElseIf ANUALES.Item("58B").AcumuladoMensual < 5 Then
                        mCONCEPTOS.Item("58B").Total = 5 - ANUALES.Item("58B").AcumuladoMensual
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
    '_______________________________________________________________________________________________________________
    Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Try
            ' Concept 66 is charged only when concept 56 has a nonzero Total in this run;
            ' otherwise it is 0. When captured, it takes the first nonzero Cap. Otherwise it
            ' charges what is left of PolizaSeguroInfonavit after the bimonthly accumulated 66, or
            ' 0 once that is reached. Example: a policy of 300 with 200 accumulated gives 100.
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            ANUALES = mANUALES
            '################################################################################################################################################################################
            'SEGURO DE VIVIENDA (66)
            If CONCEPTOS.Item("56").Total <> 0 Then
                'Solo se considera donde hay credito de vivienda (56)
                If CONCEPTOS.Item("66").Capturado Then
                    If CONCEPTOS.Item("66").Cap1 <> 0 Then
                        CONCEPTOS.Item("66").Total = CONCEPTOS.Item("66").Cap1
                    ElseIf CONCEPTOS.Item("66").Cap2 <> 0 Then
                        CONCEPTOS.Item("66").Total = CONCEPTOS.Item("66").Cap2
                    ElseIf CONCEPTOS.Item("66").Cap3 <> 0 Then
                        CONCEPTOS.Item("66").Total = CONCEPTOS.Item("66").Cap3
                    Else
                        ' With no Cap set, this falls back on Cap1, which is 0, so the captured
                        ' Total is 0.
                        CONCEPTOS.Item("66").Total = CONCEPTOS.Item("66").Cap1
                    End If
                Else
                    If ANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        CONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - ANUALES.Item("66").AcumuladoBimestral
                    Else
                        CONCEPTOS.Item("66").Total = 0
                    End If
                End If
            Else
                CONCEPTOS.Item("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function
    '_______________________________________________________________________________________________________________
    Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim AvosCapturados As Double
        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            '*****************************************************************************************************************************************
            'SOBREGIRO (99) ###################################################################################################
            If CONCEPTOS.Item("99").Capturado Then
                ' Only a captured 99 is set, from Cap1; otherwise Total keeps its previous value.
                CONCEPTOS.Item("99").Total = CONCEPTOS.Item("99").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function
    '_______________________________________________________________________________________________________________
    '_______________________________________________________________________________________________________________
    'Dias de incapacidad
Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim dtAusentismos As DataTable
    Dim strFiltro As String
    Dim arrFiltroAusentismos() As DataRow
    Dim FECHAINICIAL As Date
    Dim FECHAFINAL As Date
    Dim LIMITEFALTAS As Integer
    Dim LIMITECAUSA As Integer
    Dim DIASFALTA As Integer
    Dim DIASINHABIL As Integer
    Dim INHABILES As String
    Dim DIAINHABIL As Integer
    Dim TRABAJADOR As CLS_TRABAJADORc
    Dim PERIODO As CLS_PERIODO
    Dim LIMITE As Integer
    Dim DIAS As Integer
    Dim AUX As String
    Dim strcondiciones1 As String
    Try
        TRABAJADOR = mTRABAJADOR
        CONCEPTOS = mCONCEPTOS
        PERIODO = mPERIODO
        LIMITEFALTAS = 0
        LIMITECAUSA = 0
        DIASFALTA = 0
        If CONCEPTOS.Item("DINCAP").Capturado Then
            CONCEPTOS.Item("DINCAP").Total = CONCEPTOS.Item("DINCAP").Cap1
        Else
            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                FECHAINICIAL = PERIODO.FechaCorteInicial
                FECHAFINAL = PERIODO.FechaCorteFinal
            Else
                FECHAINICIAL = PERIODO.FechaInicial
                FECHAFINAL = PERIODO.FechaFinal
            End If
            ''''FECHAS DE BAJA Y REINGRESO
                If TRABAJADOR.FechaUltimoMov >= FECHAINICIAL And TRABAJADOR.FechaUltimoMov <= FECHAFINAL Then
                    ' When FechaUltimoMov falls inside the window, the window starts there, so
                    ' days before that movement are not counted.
                    FECHAINICIAL = TRABAJADOR.FechaUltimoMov
                End If
            'FECHAS DE AUSENTISMOS
            dtAusentismos = TRABAJADOR.GetAusentismos
            If Not dtAusentismos Is Nothing Then
                ' Dates go into the Select filter as MM/dd/yyyy between # signs, and both ends of
                ' the window are included.
                strFiltro = "(fecha_ausentismo>=#" & Format(FECHAINICIAL, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(FECHAFINAL, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"

                arrFiltroAusentismos = dtAusentismos.Select(strFiltro)
                DIASFALTA = arrFiltroAusentismos.Length


            End If
            'DIAS REALMENTE CONSIDERADOS
            
            CONCEPTOS.Item("DINCAP").Total = DIASFALTA
        End If
    Catch ex As Exception
        MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
    End Try
End Function
''' <summary>
''' Computes DIASF. A captured Cap1 is taken as it is. Otherwise days are counted only when
''' PagoVigencia is NO; with any other value, DIASF keeps its previous Total.
''' </summary>
Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim dtAusentismos As DataTable
    Dim strFiltro As String
    Dim arrFiltroAusentismos() As DataRow
    Dim FECHAINICIAL As Date
    Dim FECHAFINAL As Date
    Dim LIMITEFALTAS As Integer
    Dim LIMITECAUSA As Integer
    Dim DIASFALTA As Integer
    Dim DIASINHABIL As Integer
    Dim INHABILES As String
    Dim DIAINHABIL As Integer
    Dim TRABAJADOR As CLS_TRABAJADORc
    Dim PERIODO As CLS_PERIODO
    Dim LIMITE As Integer
    Dim DIAS As Integer
    Dim AUX As String
    Dim strcondiciones1 As String
    Try
        TRABAJADOR = mTRABAJADOR
        CONCEPTOS = mCONCEPTOS
        PERIODO = mPERIODO
        LIMITEFALTAS = 0
        LIMITECAUSA = 0
        DIASFALTA = 0
        If CONCEPTOS.Item("DIASF").Capturado Then
            CONCEPTOS.Item("DIASF").Total = CONCEPTOS.Item("DIASF").Cap1
        Else
            'FALTAS INJUSTIFICADAS (DIASF)
            If gPARAMS02.PagoVigencia = "NO" Then

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHAINICIAL = PERIODO.FechaCorteInicial
                    FECHAFINAL = PERIODO.FechaCorteFinal
                Else
                    FECHAINICIAL = PERIODO.FechaInicial
                    FECHAFINAL = PERIODO.FechaFinal
                End If
                ''FECHAS DE BAJA Y REINGRESO
                If TRABAJADOR.FechaUltimoMov >= FECHAINICIAL And TRABAJADOR.FechaUltimoMov <= FECHAFINAL Then
                    FECHAINICIAL = TRABAJADOR.FechaUltimoMov
                End If
                'DIAS REALMENTE CONSIDERADOS
                strcondiciones1 = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "')"
                arrFiltroAusentismos = gdtFALTAS.Select(strcondiciones1)

                DIASFALTA = arrFiltroAusentismos.Length
                ' Payroll type 1 is held to 6 days, so 8 rows give 6. Both Cap1 and Total receive
                ' the count.
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And DIASFALTA > 6 Then DIASFALTA = 6
                CONCEPTOS.Item("DIASF").Cap1 = DIASFALTA
                CONCEPTOS.Item("DIASF").Total = DIASFALTA

            End If

        End If
    Catch ex As Exception
        MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
    End Try
End Function
    '_______________________________________________________________________________________________________________
Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim DIASVIGENTES As Double
    Dim LimitePago As Integer = 0
    Dim TRABAJADOR As CLS_TRABAJADORc
    Dim PERIODO As CLS_PERIODO

    Try
        ' Computes DVIG. A nonzero Cap1 or a captured concept gives Cap1. Otherwise it is
        ' DiasTrabajados less DVAC. One exception gives 15 − DVAC: PagoConfianza, a worker type
        ' other than SA, a month-end period of at least 15 days, and more than 15 days worked.
        ' With DVAC 3, that is 12. DVAC must already be set.
        TRABAJADOR = mTRABAJADOR
        PERIODO = mPERIODO
        CONCEPTOS = mCONCEPTOS
        '*****************************************************************************************************************************************
        'DIAS VIGENTES DEL (DVIG)
        If CONCEPTOS.Item("DVIG").Cap1 <> 0 Or CONCEPTOS.Item("DVIG").Capturado Then
            CONCEPTOS.Item("DVIG").Total = CONCEPTOS.Item("DVIG").Cap1
        Else
            If gPARAMS02.PagoConfianza Then
                If TRABAJADOR.TipoTrabajador.Trim <> "SA" And PERIODO.IsMesFin Then
                    If PERIODO.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15 Then
                        CONCEPTOS.Item("DVIG").Total = 15 - CONCEPTOS.Item("DVAC").Total
                    Else
                        CONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS.Item("DVAC").Total
                    End If

                Else
                    CONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS.Item("DVAC").Total
                End If
            Else
                CONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS.Item("DVAC").Total
            End If
        End If
        ' DVIG is floored at 0 when DVAC exceeds the days worked: 3 worked and 5 vacation days
        ' give 0.
        If CONCEPTOS.Item("DVIG").Total < 0 Then CONCEPTOS.Item("DVIG").Total = 0

        '*****************************************************************************************************************************************

    Catch ex As Exception
        MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
    End Try
End Function
Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim dtAusentismos As DataTable
    Dim strFiltro As String
    Dim arrFiltroAusentismos() As DataRow
    Dim FechaInicio As Date
    Dim FechaFinal As Date
    Dim DiasAusentismo As Integer
    Dim numInteger As Integer
    Dim mes As Integer
    Dim TRABAJADOR As CLS_TRABAJADORc
    Dim PERIODO As CLS_PERIODO
    Try
        ' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut-off dates
        ' into DAUS, then subtracts DAUS from DVIG, floored at 0. DVIG is reduced in place, so it
        ' must be computed before this method, and a second call would subtract again.
        TRABAJADOR = mTRABAJADOR
        CONCEPTOS = mCONCEPTOS
        PERIODO = mPERIODO
        mes = CInt(PERIODO.FechaCorteFinal.Month.ToString) - 1
        numInteger = PERIODO.FechaCorteFinal.Year.ToString

        If mes <= 0 Then
            mes = 12
            numInteger = numInteger - 1
        End If
        FechaInicio = New Date(numInteger, mes, 23)
        FechaFinal = New Date(PERIODO.FechaCorteFinal.Year, PERIODO.FechaCorteFinal.Month, 22)
        'FECHAS DE AUSENTISMOS
        dtAusentismos = TRABAJADOR.GetAusentismos
        If Not dtAusentismos Is Nothing Then
            strFiltro = "(fecha_ausentismo>=#" & Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
            arrFiltroAusentismos = dtAusentismos.Select(strFiltro)
            ' Each matching row is one day; with no table, the count stays 0.
            DiasAusentismo = arrFiltroAusentismos.Length
        End If
        '####################################################################################################################################

        CONCEPTOS.Item("DAUS").Total = 0

        CONCEPTOS.Item("DAUS").Total = DiasAusentismo

        '####################################################################################################################################
        CONCEPTOS.Item("DVIG").Total -= CONCEPTOS.Item("DAUS").Total
        If CONCEPTOS.Item("DVIG").Total < 0 Then CONCEPTOS.Item("DVIG").Total = 0
    Catch ex As Exception
        MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
    End Try
End Function
    '_______________________________________________________________________________________________________________
    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim totalefectivo As Double
    Dim totalefectivo1 As Double
    Dim totalneto1 As Double
    Try
        ' Net pay TOTA is PERC − DEDU rounded to a whole amount. The cents removed go to REDO and
        ' are added to DEDU, so PERC − DEDU equals TOTA again. Example: 8,500.37 gives TOTA 8,500
        ' and REDO 0.37; 8,500.62 gives TOTA 8,501 and REDO −0.38, which lowers DEDU. Math.Round
        ' sends .5 to the even whole number.
        CONCEPTOS = mCONCEPTOS
        'EL TOTAL EN EFECTIVO QUE RECIBE EL TRABAJADOR
        CONCEPTOS.Item("TOTA").Total = CONCEPTOS.Item("PERC").Total - CONCEPTOS.Item("DEDU").Total
        totalefectivo1 = Math.Round(CONCEPTOS.Item("TOTA").Total, 0)
        totalneto1 = CONCEPTOS.Item("TOTA").Total - totalefectivo1
        ' Rounding the remainder to cents keeps REDO at two decimals despite floating-point
        ' residue.
        totalneto1 = Math.Round(totalneto1, 2)

        CONCEPTOS.Item("REDO").Total = totalneto1
        CONCEPTOS.Item("TOTA").Total = totalefectivo1

        CONCEPTOS.Item("DEDU").Total += CONCEPTOS.Item("REDO").Total

    Catch ex As Exception
        MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
    End Try
End Function
    '_______________________________________________________________________________________________________________
    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim Vigentes As Double
    Dim TOTALINDEMNIZACION As Double
    Dim TOTAL As Double
    Dim TOTAL10 As Double
    Dim AvosCapturados As Double
    Dim dblSalarioMinDF As Double
    Dim INDEMNIZACION As Double
    Dim APRIMA As Double
    Dim AGUI As Double
    Dim EX32 As Double
    Dim EX32A As Double
    Dim EX33 As Double
    Dim aux As Double
    Dim avo As Integer

    Try
        ' Splits 32, 32A and 33 into exempt and taxable parts against one cap: SalarioMinimoDf ×
        ' 90 × years, with years being Antiguedad rounded (Math.Round sends 2.5 to 2). The cap is
        ' used up in the order 32, 32A, 33. Example: 250 × 90 × 4 = 90,000 against 60,000, 20,000
        ' and 15,000 gives exempt 60,000, 20,000 and 10,000, leaving 5,000 of 33 taxable.
        avo = Math.Round(mTRABAJADOR.Antiguedad, 0)
        dblSalarioMinDF = gPARAMS02.SalarioMinimoDf

        TOTAL = dblSalarioMinDF * 90 * avo

        TOTAL10 = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total
        INDEMNIZACION = mCONCEPTOS.Item("32").Total
        AGUI = mCONCEPTOS.Item("32A").Total
        APRIMA = mCONCEPTOS.Item("33").Total
        EX32 = 0
        EX32A = 0
        EX33 = 0

        ' When the three fit under the cap together, each is wholly exempt. A combined total of 0
        ' or less leaves all three exempt amounts at 0.
        If TOTAL10 > 0 Then
            If TOTAL10 <= TOTAL Then
                EX32 = INDEMNIZACION
                EX32A = AGUI
                EX33 = APRIMA

            Else
                ' Once 32 alone meets the cap, 32A and 33 get nothing exempt. Years that round to
                ' 0 give a cap of 0, so any positive total is fully taxable.
                If INDEMNIZACION >= TOTAL Then
                    EX32 = TOTAL
                Else
                    EX32 = INDEMNIZACION
                    If AGUI >= TOTAL - EX32 Then
                        EX32A = TOTAL - EX32
                    Else
                        EX32A = AGUI

                        If APRIMA >= TOTAL - EX32 - EX32A Then
                            EX33 = TOTAL - EX32 - EX32A
                        Else
                            EX33 = APRIMA
                        End If
                    End If
                End If
            End If
        Else
            EX32 = 0
            EX32A = 0
            EX33 = 0
        End If

        ' Results go both to the EX32, EX32A and EX33 items and to each concept's Exento, and
        ' Gravado is recomputed, replacing the figures set earlier. PGR and EXEN are not touched
        ' here.
        mCONCEPTOS.Item("EX32").Total = EX32
        mCONCEPTOS.Item("EX32A").Total = EX32A
        mCONCEPTOS.Item("EX33").Total = EX33

        mCONCEPTOS.Item("32").Exento = EX32
        mCONCEPTOS.Item("32A").Exento = EX32A
        mCONCEPTOS.Item("33").Exento = EX33

        mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
        mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
        mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento

    Catch ex As Exception
        MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
    End Try
End Function
    '_______________________________________________________________________________________________________________
Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mFINIQUITO As CLS_FINIQUITO, _
                                     ByVal LiqPrestamos As Boolean _
                                   )
    ' Runs the settlement in dependency order. Day counters run first because perceptions price
    ' days from them. Perceptions follow, with p_20A_VacacionesProporcion before
    ' p_21_PRIMA_VACACIONAL_FIN_, and 32, 32A and 33 before c_EXENTOS_INDEMNIZACION_. The PERC,
    ' EXEN and PGR1 methods run before income tax, then deductions and provisions, and PERC and
    ' DEDU are recomputed at the end. The methods of this class catch their own errors, so this
    ' Catch sees failures outside them.
    Try
        With Me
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
            ' The seventh-day counter runs only for SEMANAL periods whose TipoNomina is not 6.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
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
            ' Overtime adds to PGR1 and EXEN, so it is called once per calculation.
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
            ' p_20A_VacacionesProporcion must come before p_21_PRIMA_VACACIONAL_FIN_, because it
            ' may fill 21's Cap1 and Capturado, which choose the premium's path.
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
            ' The year-end bonus sends its taxable part to PGR2, not PGR1.
            .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            .p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' c_EXENTOS_INDEMNIZACION_ reads the final Totals of 32, 32A and 33, so it has to
            ' follow all three.
            .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            .p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            .p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            .p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs after p_40B_PREMIO_PUNTUALIDAD_A_FIN_ and can
            ' overwrite 40B's Total, which 40B has already added to PGR1.
            .p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            .p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            .p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            .p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_45_ValesDespensa_FIN must come before d_53_VALES_DESPENSA_FIN, which reads 45's
            ' Total. p_45A_ComplementoVales_FIN_ reads DVAC as updated by
            ' p_20A_VacacionesProporcion.
            .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            .p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' fnAplicaPercepciones and fnAplicaSaldoSyDeducciones receive F as their last
            ' argument, as p_42_FondoAhorro does.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ' These run after every perception above, so they see each Total set in this run.
            .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' gPARAMS02.ISPTProyectaPeriodo selects the tax method: 1 and 3 use
            ' d_51_ISPT_ProyectaSUBSMen_FIN, and 2 uses d_51_ISPT_Proyecta. Any other value
            ' computes no tax in this step.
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
            .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' d_56_CreditoInfonavit and d_66_SEGURO_VIVIENDA_FIN_ run only with DVIG above 0.
            ' Concept 66 reads 56's Total, so 56 comes first.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' d_58_CUOTA_SINDICAL_FIN_ reads 58A's monthly accumulated amount from the annual
            ' collection, not the 58A computed next, so its result does not depend on
            ' d_58A_SEGURO_VIDA_CROC_FIN_ running first.
            .d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            .d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            .d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                .d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            .d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is recomputed after deductions and provisions, and DEDU after it, so the final
            ' summaries reflect every concept set in this run before c_CHEQ_NOMINA_ELECTRONICA_.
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
