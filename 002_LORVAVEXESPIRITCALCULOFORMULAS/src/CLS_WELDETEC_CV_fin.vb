' Computes a worker's final-settlement payroll concepts: overtime, a per-day premium, proportional
' vacation and year-end bonus, indemnity and seniority amounts, savings-fund payouts, income tax
' and a set of deductions. The routines read the worker, the period, the settlement record and
' global parameters (gPARAMS02 and global DataTables). They write Total, Exento, Gravado and Cap
' fields on items of one shared concept collection, keyed by code strings such as "10" or "EX10".
' Several routines add taxable parts to PGR1 and exempt parts to EX-prefixed items and EXEN, which
' later steps read. ProcesarCalculoFiniquito's fixed call order carries the data from day counts
' through perceptions and tax to net totals. Most routines catch their own exceptions and show a
' message box, so a failing step leaves its items partly updated and the sequence goes on.
Imports System.Windows.Forms

''' <summary>
''' Members marked Overrides replace the base-class routines of the same name, so calls made through
''' the base type also reach these versions. d_51_ISPT_ProyectaSUBSMen_FIN is Overridable, so a
''' further subclass can replace the settlement tax step.
''' </summary>
Public Class CLS_WELDETEC_CV_fin
    Inherits CLS_WELDETEC_CV
    ''' <summary>
    ''' Does no setup of its own; Visual Basic runs the base class's parameterless constructor
    ''' before this empty body.
    ''' </summary>
    Public Sub New()

    End Sub


    ''' <summary>
    ''' Computes concepts 10, 11, 17 and 18 and splits each into exempt and taxable parts. Exempt
    ''' parts go to EX10, EX17 and EX18 and are summed into EXEN at the end; taxable parts are added
    ''' to PGR1. Concepts 10, 17 and 18 share one cap, so they must be handled in this order: 17 is
    ''' checked against what EX10 has already used, and 18 against EX10 plus EX17. The mCONCEPTOSHrs
    ''' collection is not read here.
    ''' </summary>
    Public Overrides Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' Totals of 10, 11 and EX10 start at zero, so the EX10-based cap checks for 17
                    ' and 18 see only this run's values. It also means concept 10 ends at zero
                    ' when neither capture pattern applies.
                    .Item("10").Total = 0#
                    .Item("11").Total = 0#
                    .Item("EX10").Total = 0#

                    ' The cap multiplier for all three shared concepts comes from concept 10's
                    ' Cap1 alone: below 9 gives 1, and 9 or more gives 2. Example: Cap1 8 gives 1,
                    ' Cap1 12 gives 2.
                    Dim xCapHrs As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                    Dim xSDF As Double
                    Dim xTOPESueldo As Double

                    If .Item("10").Capturado Then
                        ' Cap1 is a count priced at SueldoDiario/8 times 2 per unit, and Cap2 is a
                        ' direct amount. Example: SueldoDiario 400 and Cap1 6 give 400/8*2*6 =
                        ' 600. When both or neither are set, neither branch runs and Total stays
                        ' at the zero set above.
                        If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                            .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * (.Item("10").Cap1)
                        End If

                        If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                            .Item("10").Total = .Item("10").Cap2
                        End If

                        ' The reference daily amount is UMA_Diario when the concept is flagged
                        ' Exento_UMA, otherwise SalarioMinimoDf. The cap is that amount times 5
                        ' times the multiplier; a reference of 200 with multiplier 1 gives 1000.
                        xSDF = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        xTOPESueldo = xSDF * 5 * xCapHrs
                        ' A worker whose daily wage is at or below SalarioMinimoDf gets the whole
                        ' amount as exempt, even when the cap above was built from UMA_Diario.
                        ' Nothing is added to PGR1 in that case.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            .Item("EX10").Total = .Item("10").Total
                            .Item("10").Exento = .Item("10").Total
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' Above that wage, half the amount is the exempt candidate. Example:
                            ' Total 600 and cap 1000: 300 fits, so EX10 and Exento are 300, and
                            ' the other 300 goes to PGR1 and Gravado.
                            If (.Item("10").Total / 2) <= xTOPESueldo Then
                                .Item("EX10").Total = (.Item("10").Total / 2)
                                .Item("PGR1").Total += (.Item("10").Total / 2)

                                .Item("10").Exento = (.Item("10").Total / 2)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            Else
                                ' Half the amount exceeds the cap, so the exempt part is the cap
                                ' itself and everything above it is taxable. Example: Total 3000
                                ' and cap 1000 give EX10 1000, and PGR1 gains 2000.
                                .Item("EX10").Total = xTOPESueldo
                                .Item("PGR1").Total += (.Item("10").Total - xTOPESueldo)

                                .Item("10").Exento = xTOPESueldo
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            End If
                        End If
                    End If

                    ' Concept 11 is priced at SueldoDiario/8 times 3 per unit of Cap1 and has no
                    ' exempt part. Example: SueldoDiario 400 and Cap1 3 give 450, all added to
                    ' PGR1. Cap2 is not read for this concept.
                    If .Item("11").Capturado Then
                        .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * (.Item("11").Cap1)

                        .Item("PGR1").Total += .Item("11").Total

                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    End If

                    ' Concept 17 prices Cap1 at the full SueldoDiario times 2, not per eighth. Its
                    ' Total is not cleared at the start of this routine, so if neither the
                    ' Cap1-only nor the Cap2-only pattern applies, it keeps whatever value it
                    ' already had.
                    If .Item("17").Capturado Then
                        If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                            .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * (.Item("17").Cap1)
                        End If

                        If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                            .Item("17").Total = .Item("17").Cap2
                        End If

                        xSDF = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        xTOPESueldo = xSDF * 5 * xCapHrs
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            .Item("EX17").Total = .Item("17").Total
                            .Item("17").Exento = .Item("17").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' The cap is shared with concept 10: half of this amount plus EX10
                            ' must fit. Example: cap 1000, EX10 300 and a Total 17 of 1200: 600 +
                            ' 300 = 900 fits, so EX17 is 600.
                            If (.Item("17").Total / 2 + (.Item("EX10").Total)) <= xTOPESueldo Then
                                .Item("EX17").Total = (.Item("17").Total / 2)
                                .Item("PGR1").Total += (.Item("17").Total / 2)

                                .Item("17").Exento = (.Item("17").Total / 2)
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            Else
                                ' Only the part of the cap left after EX10 is exempt. Example: cap
                                ' 1000, EX10 300 and a Total 17 of 2000: 1000 + 300 exceeds the
                                ' cap, so EX17 is 700 and PGR1 gains 1300.
                                .Item("EX17").Total = xTOPESueldo - (.Item("EX10").Total)
                                .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)

                                .Item("17").Exento = xTOPESueldo - (.Item("EX10").Total)
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            End If
                        End If
                    End If

                    ' Concept 18 is priced like 17 and is capped after both EX10 and EX17 have
                    ' taken their share.
                    If .Item("18").Capturado Then
                        If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                            .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * (.Item("18").Cap1)
                        End If

                        If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                            .Item("18").Total = .Item("18").Cap2
                        End If

                        xSDF = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        xTOPESueldo = xSDF * 5 * xCapHrs
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            .Item("EX18").Total = .Item("18").Total
                            .Item("18").Exento = .Item("18").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            If (.Item("18").Total / 2 + (.Item("EX10").Total) + (.Item("EX17").Total)) <= xTOPESueldo Then
                                .Item("EX18").Total = (.Item("18").Total / 2)
                                .Item("PGR1").Total += (.Item("18").Total / 2)

                                .Item("18").Exento = (.Item("18").Total / 2)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            Else
                                ' The remainder is clamped at zero, so when 10 and 17 have already
                                ' used the whole cap, all of 18 becomes taxable. Example: cap
                                ' 1000, EX10 300 and EX17 700 give EX18 0, and the whole Total 18
                                ' goes to PGR1.
                                .Item("EX18").Total = Math.Max(0, xTOPESueldo - (.Item("EX10").Total) - (.Item("EX17").Total))
                                .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)

                                .Item("18").Exento = .Item("EX18").Total
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            End If
                            ' When 10 and 17 have used up the cap, EX18 is held at zero so that
                            ' EXEN below does not shrink.
                            If .Item("EX18").Total <= 0 Then
                                .Item("EX18").Total = 0
                            End If
                        End If

                    End If

                    ' The three exempt parts are added to EXEN rather than assigned, so EXEN keeps
                    ' what earlier routines put there. EX17 and EX18 are read even when their
                    ' concepts were not captured in this run.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total
                End With
            End With
        Catch ex As Exception
            ' The exception is shown to the user and swallowed. Items updated before it keep their
            ' new values, and the function returns Nothing.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A per-day premium. The day count comes from Cap2, or from Cap1 when Cap2 is zero, and is
    ''' priced at SueldoDiario times gPARAMS02.PrimaDominical. Up to one reference daily amount per
    ''' counted day is exempt, and the rest goes to PGR1. The Cap1 path first checks exclusions; if
    ''' one matches, it clears Capturado and leaves without computing. Example: Cap2 2, SueldoDiario
    ''' 400 and PrimaDominical 0.25 give 200; with a reference of 250 the exempt limit is 500, so
    ''' all 200 is exempt.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    Try
                        ' The routine runs if either count is nonzero or the concept is flagged as
                        ' captured. With only the flag and both counts zero, neither inner branch
                        ' runs and nothing changes.
                        If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then

                            If .Item("19").Cap2 <> 0 Then
                                .Item("19").Total = (.Item("19").Cap2) * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                Dim xSDF As Double
                                xSDF = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .Item("19").Total > (xSDF * .Item("19").Cap2) Then
                                    .Item("EX19").Total = (xSDF * .Item("19").Cap2)
                                    .Item("PGR1").Total += (.Item("19").Total - (xSDF * .Item("19").Cap2))

                                    .Item("19").Exento = (xSDF * .Item("19").Cap2)
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total

                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            ElseIf .Item("19").Cap1 <> 0 Then

                                ' Exclusions are substring tests with InStr. The worker's trimmed
                                ' type, department or position code excludes the worker when it
                                ' appears anywhere in the matching parameter string, so a short
                                ' code can match inside a longer one. Captures in Cap2 skip these
                                ' checks.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                                    .Item("19").Capturado = False
                                    ' GoTo leaves the Try block for the FIN label, so the
                                    ' remaining checks and the computation are skipped, and Total
                                    ' and EX19 keep their previous values.
                                    GoTo FIN
                                ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                                    .Item("19").Capturado = False
                                    GoTo FIN
                                ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then
                                    .Item("19").Capturado = False
                                    GoTo FIN
                                ElseIf mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                    .Item("19").Capturado = False
                                    GoTo FIN
                                Else
                                    .Item("19").Total = (.Item("19").Cap1) * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                    Dim xSDF As Double
                                    xSDF = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    ' The exempt limit is one reference daily amount per counted
                                    ' day. Example: Cap1 3, reference 200 and Total 900 give a
                                    ' limit of 600, so EX19 is 600 and 300 is taxable.
                                    If .Item("19").Total > (xSDF * .Item("19").Cap1) Then
                                        .Item("EX19").Total = (xSDF * .Item("19").Cap1)
                                        .Item("PGR1").Total += (.Item("19").Total - (xSDF * .Item("19").Cap1))

                                        .Item("19").Exento = (xSDF * .Item("19").Cap1)
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    Else
                                        .Item("EX19").Total = .Item("19").Total

                                        .Item("19").Exento = .Item("19").Total
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    End If
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
                    End Try
FIN:
                End With
            End With
        End With
    End Function


    ''' <summary>
    ''' Proportional vacation pay. A captured run takes Cap1 as an amount, or Cap2 as days priced at
    ''' SueldoDiario. Otherwise each day from the last work anniversary through the settlement's
    ''' FechaBaja, inclusive, earns PrestacionVacaciones/365 days, priced at SueldoDiario, and Cap1
    ''' is overwritten with the earned days. In both cases the whole amount is taxable and added to
    ''' PGR1. Example: PrestacionVacaciones 12 over 73 days gives 2.4 days, which is 960 at 400.
    ''' </summary>
    Public Function p_20A_VACACIONES_prop_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINiQUITOS.CLS_FINIQUITO) As Integer
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    Dim xDias As Integer
                    Dim xAniversario As Date
                    If .Item("20A").Capturado Then
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap1
                        ElseIf .Item("20A").Cap2 <> 0 Then
                            .Item("20A").Total = (.Item("20A").Cap2) * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("20A").Total = 0.0R
                        End If

                        .Item("PGR1").Total += .Item("20A").Total

                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    Else
                        ' fnUltimoAniversario measures from today's date, not from the termination
                        ' date. When the worker's FechaBaja comes before that anniversary, the
                        ' start moves back one year. This comparison uses the worker's FechaBaja,
                        ' while the day count below uses the settlement's.
                        xAniversario = Me.fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        If mTRABAJADOR.FechaBaja < xAniversario Then
                            xAniversario = DateAdd(DateInterval.Year, -1, xAniversario)
                        End If

                        ' DateDiff counts whole days, and the +1 includes both ends: a start and
                        ' end on the same day give 1.
                        xDias = DateDiff(DateInterval.Day, xAniversario, mFINIQUITO.FechaBaja) + 1
                        Dim xFactorVacaciones, xCalculoVac, xProvisionVac, xProvisionPV As Double
                        xFactorVacaciones = mTRABAJADOR.PrestacionVacaciones / 365
                        xCalculoVac = (xFactorVacaciones * xDias)
                        xProvisionVac = (xCalculoVac * mTRABAJADOR.SueldoDiario)
                        xProvisionPV = (xProvisionVac + .Item("20A").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                        .Item("20A").Cap1 = xCalculoVac
                        .Item("20A").Total = xProvisionVac
                        .Item("PGR1").Total += xProvisionVac
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                Catch ex As Exception
                    MessageBox.Show("CLS_WELDETEC_CV_fin.p_20A_VACACIONES_prop_ : " & ex.Message)
                End Try
            End With
        End With

    End Function

    ''' <summary>
    ''' Pays the remaining vacation balance as days times SueldoDiario, fully taxable; PGR1 is not
    ''' updated here. A captured run uses Cap1 as the days. Otherwise, when the settlement's PagaVac
    ''' is exactly SI, the first row for the worker in gdtVACACIONESSALDOS supplies SALDO,
    ''' PRESTACION and DURACION. With no row, or any other PagaVac value, all three stay 0 and Total
    ''' becomes 0. Example: SALDO 6 at 400 gives 2400.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINiQUITOS.CLS_FINIQUITO)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mFINIQUITO
                        With mCONCEPTOS
                            Dim xDias As Integer = 0
                            Dim xPrestacion As Integer = 0
                            Dim xDuracion As Integer = 0
                            Dim dRow() As DataRow

                            If .Item("20B").Capturado Then
                                xDias = .Item("20B").Cap1

                            Else
                                If mFINIQUITO.PagaVac = "SI" Then
                                    ' Single quotes in the key are doubled, so the value stays a
                                    ' single string literal inside the DataTable filter
                                    ' expression.
                                    dRow = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                                    If dRow.Length > 0 Then

                                        ' The columns are converted implicitly to Integer. A
                                        ' DBNull or non-numeric value throws, lands in the catch
                                        ' below and leaves the concept as it was.
                                        xDias = dRow(0).Item("SALDO")
                                        xPrestacion = dRow(0).Item("PRESTACION")
                                        xDuracion = dRow(0).Item("DURACION")

                                        .Item("20B").Cap1 = xDias
                                        .Item("20B").Cap2 = xPrestacion
                                        .Item("20B").Cap3 = xDuracion
                                    End If
                                End If
                            End If
                            ' These writes run on every path. A captured run therefore keeps its
                            ' Cap1 days but has Cap2 and Cap3 reset to 0, and the looked-up values
                            ' above are written again unchanged.
                            .Item("20B").Cap1 = xDias
                            .Item("20B").Cap2 = xPrestacion
                            .Item("20B").Cap3 = xDuracion
                            .Item("20B").Total = xDias * mTRABAJADOR.SueldoDiario
                            .Item("20B").Exento = 0
                            .Item("20B").Gravado = .Item("20B").Total
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Year-end bonus. Cap1, then Cap2, are taken as amounts. Without a capture, the days from 1
    ''' January of the termination year (or the hire date, if later) up to the termination date are
    ''' counted, absence and incapacity rows are taken off, and the result is prorated against the
    ''' yearly entitlement. Example: PrestacionAguinaldo 15 and 100 days at SueldoDiario 400 give 15
    ''' / 365 * 100 * 400 ≈ 1643.84.
    ''' </summary>
    Public Overloads Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINiQUITOS.CLS_FINIQUITO)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    If .Item("30").Capturado Then
                        If .Item("30").Cap1 <> 0 Then
                            .Item("30").Total = .Item("30").Cap1
                        ElseIf .Item("30").Cap2 <> 0 Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0.0R
                        End If
                    Else
                        ' Counting starts on 1 January of the year of the termination date.
                        Dim xAniversario As Date = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                        ' A hire date inside that year moves the start to the hire date, so only
                        ' days employed within the year are counted.
                        If mFINIQUITO.FechaIngreso >= xAniversario Then
                            xAniversario = mFINIQUITO.FechaIngreso
                        End If


                        Dim mTabla As DataTable
                        Dim mRows() As DataRow
                        Dim mFiltro As String
                        Dim mRetardos As Integer = 0
                        Dim mInasistencias As Integer = 0

                        ' Absence rows of types F, P, X and S from the start through the
                        ' termination date, inclusive, are counted; with no absence table the
                        ' count stays 0. DataTable filter expressions read #...# date literals in
                        ' month/day/year order, hence the MM/dd/yyyy format.
                        mTabla = mTRABAJADOR.GetAusentismos()
                        If Not mTabla Is Nothing Then
                            mFiltro = "(fecha_ausentismo>=#" & Format(xAniversario, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            mRows = mTabla.Select(mFiltro)
                            mRetardos = mRows.Length
                        End If

                        ' Rows for this worker in the global gdtINCAPACIDADES over the same range
                        ' are counted too; here the bounds are written as quoted dd/MM/yyyy text.
                        If gdtINCAPACIDADES IsNot Nothing Then
                            mFiltro = "(" &
                                "CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "') and " &
                                "(" &
                                    "fecha>='" & Format(xAniversario, "dd/MM/yyyy") & "' and " &
                                    "fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "'" &
                                ")"
                            mRows = gdtINCAPACIDADES.Select(mFiltro)
                            mInasistencias = mRows.Length
                        End If

                        Dim xDias As Integer
                        ' Example: 100 days from the start through the termination date,
                        ' inclusive, minus 3 absence rows and 2 incapacity rows, leaves 95 days.
                        xDias = DateDiff(DateInterval.Day, xAniversario, mFINIQUITO.FechaBaja) + 1
                        xDias -= (mRetardos + mInasistencias)

                        Dim xFactorAguinaldo, xCalculoAgu, xProvisionAgu As Double
                        xFactorAguinaldo = (mTRABAJADOR.PrestacionAguinaldo / 365)
                        xCalculoAgu = (xFactorAguinaldo * xDias)
                        xProvisionAgu = (xCalculoAgu * mTRABAJADOR.SueldoDiario)

                        ' Cap1 records the earned bonus days (PrestacionAguinaldo/365 times the
                        ' day count), not the money; Total holds the money.
                        .Item("30").Cap1 = xFactorAguinaldo * xDias
                        .Item("30").Total = xProvisionAgu

                    End If

                    ' The exempt ceiling is 30 reference daily amounts minus what EX30 has already
                    ' accumulated this year, floored at 0. Example: a reference of 200 gives 6000,
                    ' and with 1000 already accumulated, 5000 remains.
                    Dim xTopeExento, xTopeExentoSDF As Double
                    xTopeExentoSDF = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                    xTopeExento = xTopeExentoSDF - mANUALES.Item("EX30").AcumuladoAnual
                    xTopeExento = IIf(xTopeExento <= 0, 0, xTopeExento)

                    ' There are three cases. An amount above a positive ceiling is exempt up to
                    ' the ceiling: Total 7000 against 5000 gives 5000 exempt and 2000 taxable. An
                    ' amount within the ceiling is wholly exempt. An exhausted ceiling makes the
                    ' amount wholly taxable. Nothing is added to PGR1 or EXEN here.
                    If .Item("30").Total > xTopeExento And xTopeExento > 0 Then
                        .Item("EX30").Total = xTopeExento
                        .Item("30").Exento = xTopeExento
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf .Item("30").Total <= xTopeExento And xTopeExento > 0 Then
                        .Item("EX30").Total = .Item("30").Total
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf xTopeExento = 0 Then
                        .Item("EX30").Total = 0
                        .Item("30").Exento = 0
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    End If
                Catch ex As Exception
                    MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
                End Try

            End With
        End With

    End Function

    ''' <summary>
    ''' A captured run takes Cap1 as days priced at SueldoDiario, or Cap2 as an amount. Otherwise
    ''' the settlement record supplies, in order of priority, a fixed amount, a number of months at
    ''' 30 days each, or a number of days, and Cap1 records the equivalent days. Example:
    ''' IndemnizacionMeses 3 at 400 gives Cap1 90 and Total 36000, and IndemnizacionMonto 12000 at
    ''' 400 gives Cap1 30. When all three are zero, Total is left as it was. Exempt and taxable
    ''' parts are not set here.
    ''' </summary>
    Public Function p_32_GRATIFICACION_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINiQUITOS.CLS_FINIQUITO)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    If .Item("32").Capturado Then
                        If .Item("32").Cap1 <> 0 Then
                            .Item("32").Total = (.Item("32").Cap1 * mTRABAJADOR.SueldoDiario)
                        ElseIf .Item("32").Cap2 <> 0 Then
                            .Item("32").Total = .Item("32").Cap2
                        Else
                            .Item("32").Total = 0.0R
                        End If
                    Else
                        If mFINIQUITO.IndemnizacionMonto <> 0 Then
                            .Item("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario

                            .Item("32").Total = mFINIQUITO.IndemnizacionMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Item("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30

                            .Item("32").Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Item("32").Cap1 = mFINIQUITO.IndeminizacionDias

                            .Item("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                Catch ex As Exception
                    MessageBox.Show("p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
                End Try
            End With
        End With

    End Function

    ''' <summary>
    ''' Follows the same pattern as p_32_GRATIFICACION_RETIRO_ for concept 32A, reading the
    ''' settlement's Antiguedad amount, months or days instead. Example: AntiguedadDias 20 at 400
    ''' gives Cap1 20 and Total 8000. With all three zero and no capture, Total is left as it was.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINiQUITOS.CLS_FINIQUITO)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    If .Item("32A").Capturado Then
                        If .Item("32A").Cap1 <> 0 Then
                            .Item("32A").Total = (.Item("32A").Cap1 * mTRABAJADOR.SueldoDiario)
                        ElseIf .Item("32A").Cap2 <> 0 Then
                            .Item("32A").Total = .Item("32A").Cap2
                        Else
                            .Item("32A").Total = 0.0R
                        End If
                    Else
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Item("32A").Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario

                            .Item("32A").Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                            .Item("32A").Cap1 = mFINIQUITO.AntiguedadMeses * 30

                            .Item("32A").Total = mFINIQUITO.AntiguedadMeses * 30 * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Item("32A").Cap1 = mFINIQUITO.AntiguedadDias

                            .Item("32A").Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                Catch ex As Exception
                    MessageBox.Show("p_32A_INDEMNIZACION_ : " & ex.Message)
                End Try

            End With
        End With

    End Function

    ''' <summary>
    ''' Applies a wage ceiling of twice a reference daily amount. Here the reference is chosen by
    ''' the text field AplicaUma being SI, not by the Exento_UMA flag used elsewhere. A captured
    ''' Cap1 is a day count priced at the lower of SueldoDiario and the ceiling, and Cap2 is an
    ''' amount. Otherwise Total is the capped wage times the settlement's PrimaAntiguedad times the
    ''' worker's Antiguedad, and Cap1 keeps PrimaAntiguedad. Example: reference 200 and SueldoDiario
    ''' 500, which exceeds 400; PrimaAntiguedad 12 and Antiguedad 3 give 400*12*3 = 14400.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINiQUITOS.CLS_FINIQUITO) As Integer
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    Dim xTopeSDF As Double
                    xTopeSDF = IIf(.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If .Item("33").Capturado Then
                        If .Item("33").Cap1 <> 0 Then
                            If mTRABAJADOR.SueldoDiario > (xTopeSDF * 2) Then
                                .Item("33").Total = (.Item("33").Cap1 * (xTopeSDF * 2))
                            Else
                                .Item("33").Total = (.Item("33").Cap1 * mTRABAJADOR.SueldoDiario)
                            End If
                        ElseIf .Item("33").Cap2 <> 0 Then
                            .Item("33").Total = .Item("33").Cap2
                        Else
                            .Item("33").Total = 0.0R
                        End If
                    Else
                        If mTRABAJADOR.SueldoDiario > (xTopeSDF * 2) Then
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = (xTopeSDF * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                        Else
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                        End If


                    End If
                Catch ex As Exception
                    MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
                End Try
            End With
        End With

    End Function

    ''' <summary>
    ''' Fully exempt fund payout for concept 44. A captured run takes the first nonzero of Cap1,
    ''' Cap2 and Cap3. Otherwise it starts from the balance of saldo 54 and adds this period's
    ''' concept 42 Total, so p_42_FONDO_AHORRO_ must run first. EX44 is assigned here and later
    ''' added to by p_44A_LiquidacionFondoAhorroEmpresa, so this routine must run before that one.
    ''' Example: a balance of 5000 and a concept 42 of 250 give 5250, all exempt.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION) As Integer
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    With .Item("44")
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0.0R
                            End If

                            .Exento = .Total
                            mCONCEPTOS.Item("EX44").Total = .Exento
                        Else
                            ' Without a 54 balance, Total and Exento are not reset, so concept 42
                            ' is added to whatever they already held.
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
            End With
        End With

    End Function


    ''' <summary>
    ''' Builds concept 44A like p_44_LiquidacionFondoAhorroTrabajador, from the 54A balance plus
    ''' concept 42's Total, and it is also fully exempt. Its exempt amount is added to EX44, which
    ''' then holds both payouts. Example: 5250 from concept 44 and 5250 here leave EX44 at 10500.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION) As Integer
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    With .Item("44A")
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0.0R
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


            End With
        End With

    End Function

    ''' <summary>
    ''' Computes concept 45 and its exempt share against a monthly ceiling of 30 reference daily
    ''' amounts, rounded to a whole number. A captured run takes Cap1 as the amount. Otherwise a
    ''' parameter chosen by CategoriaFactor is used: S takes ValesDespensaSc, and any other value
    ''' takes ValesDespensaCc. That parameter is divided by the days in the period's starting month
    ''' and multiplied by the DVIG, DVAC and DPEND days. Example: 1000 in a 31-day month over 15
    ''' days gives 483.87, then 484.87 after the increment below.
    ''' </summary>
    Public Overrides Function p_45_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mAnuales As CLS_COLLECTION_CONCEPTOS)
        With mPERIODO
            With mTRABAJADOR
                With mAnuales
                    With mCONCEPTOS
                        Try
                            Dim xDiasLaboradosMasProporcionDia As Double
                            Dim xTopeExento, xTopeExentoSFD, xTopeExentoDIA As Double

                            xDiasLaboradosMasProporcionDia = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total)

                            xTopeExentoSFD = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            xTopeExentoDIA = xTopeExentoSFD * 30
                            xTopeExentoDIA = Math.Round(xTopeExentoDIA, 0)
                            Dim CapturaAnual As Double
                            If .Item("45").Capturado Then
                                CapturaAnual = .Item("45").Cap1
                            Else
                                Dim mdia As Double
                                If mTRABAJADOR.CategoriaFactor = "S" Then
                                    mdia = gPARAMS02.ValesDespensaSc
                                Else
                                    mdia = gPARAMS02.ValesDespensaCc
                                End If

                                If mdia <> 0 Then
                                    Dim xDiasMes As Double
                                    xDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                                    CapturaAnual = ((mdia / xDiasMes) * xDiasLaboradosMasProporcionDia)
                                End If

                            End If
                            ' Any positive amount is raised by exactly one unit; zero or negative
                            ' amounts are left as they are.
                            If CapturaAnual > 0 Then CapturaAnual = CapturaAnual + 1

                            .Item("45").Total = CapturaAnual

                            Dim xSumaMensual As Double
                            ' Example: ceiling 6000 and a month-to-date of 5800. A current 484.87
                            ' brings the sum to 6284.87, above the ceiling, so only 200 is exempt
                            ' and 284.87 is taxable.
                            xSumaMensual = .Item("45").Total + mAnuales.Item("45").AcumuladoMensual

                            ' If this amount plus the month-to-date total fits under the cap, all
                            ' of it is exempt. Otherwise the exempt part is what remains of the cap
                            ' after the month-to-date total.
                            xTopeExento = IIf(xSumaMensual <= xTopeExentoDIA, .Item("45").Total, Math.Max(0, xTopeExentoDIA - mAnuales.Item("45").AcumuladoMensual))
                            .Item("EX49").Total = xTopeExento
                            ' EXEN and PGR1 are assigned here, not added to, so they now hold only
                            ' this concept's exempt and taxable parts, and whatever earlier
                            ' routines added to them is gone.
                            .Item("EXEN").Total = .Item("EX49").Total
                            .Item("PGR1").Total = .Item("45").Total - .Item("EX49").Total
                            .Item("45").Exento = xTopeExento
                            .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                        Catch ex As Exception
                            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
                        End Try

                    End With
                End With
            End With
        End With

    End Function


    ''' <summary>
    ''' A captured Cap1 replaces Total; otherwise the existing Total is used as it stands. In both
    ''' cases it is added to PGR1 and marked wholly taxable, so a second call adds it to PGR1 again.
    ''' </summary>
    Public Function p_70_Diferencia_TipoCambio_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        With mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    Try
                        If .Item("70").Capturado Then .Item("70").Total = .Item("70").Cap1
                        .Item("PGR1").Total += .Item("70").Total
                        .Item("70").Exento = 0
                        .Item("70").Gravado = .Item("70").Total - .Item("70").Exento
                    Catch ex As Exception
                        MessageBox.Show("p_70_Diferencia_TipoCambio_ : " & ex.Message)
                    End Try

                End With
            End With
        End With

    End Function


    ''' <summary>
    ''' This is the tax step that ProcesarCalculoFiniquito uses. It passes its arguments and the
    ''' settlement's AplicaPagoSubs flag to CalculaISRFiniquitoIncisoC and reports any exception
    ''' from it in a message box.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 on 51 or 51A is used directly. Otherwise PGR1 is converted to a 30.4166-day
    ''' amount, looked up in the table from GetTablaImpuestos113, and the resulting tax is scaled
    ''' back to the DVIG, DVAC and DPEND days. When IsMesInicio is false, the month-to-date PGR1,
    ''' days and IMP1 are folded in, so only the difference is charged. A positive IMP1 becomes 51;
    ''' with IsMesFin set, a negative one may become a refund. A captured IMP1 overrides the
    ''' computed value last, after 51 is already set.
    ''' </summary>
    Public Overrides Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        With mTRABAJADOR
            With mPERIODO
                With mANUALES
                    With mCONCEPTOS
                        Try
                            Dim xLI As Double
                            Dim xCF As Double
                            Dim xEP As Double
                            Dim xEX As Double
                            Dim mRI As Double
                            Dim xDiasLaboradosMasProporcionDia As Double
                            Dim xDiasLaboradosMasProporcionDiaACM As Double
                            Dim xTablasIRP As CLS_TABLAS_IMPUESTOS

                            If .Item("51").Capturado Then
                                If .Item("51").Cap1 <> 0 Then
                                    .Item("51").Total = .Item("51").Cap1
                                End If
                            ElseIf .Item("51A").Capturado Then
                                If .Item("51A").Cap1 <> 0 Then
                                    .Item("51A").Total = .Item("51A").Cap1
                                End If
                            Else
                                xDiasLaboradosMasProporcionDia = (
                                    .Item("DVIG").Total +
                                    .Item("DVAC").Total +
                                    .Item("DPEND").Total)

                                xDiasLaboradosMasProporcionDiaACM = (
                                    mANUALES.Item("DVIG").AcumuladoMensual +
                                    mANUALES.Item("DPEND").AcumuladoMensual +
                                    mANUALES.Item("DVAC").AcumuladoMensual)

                                ' Example for a first period: PGR1 6000 over 15 days gives
                                ' 6000/15*30.4166 = 12166.64. With no days, PGR1 is used unscaled.
                                If mPERIODO.IsMesInicio Then
                                    If xDiasLaboradosMasProporcionDia > 0 Then
                                        mRI = (.Item("PGR1").Total / xDiasLaboradosMasProporcionDia) * 30.4166
                                    Else
                                        mRI = (.Item("PGR1").Total)
                                    End If
                                Else
                                    If (xDiasLaboradosMasProporcionDia + xDiasLaboradosMasProporcionDiaACM) > 0 Then
                                        ' Later periods pool this period with the month-to-date
                                        ' figures. Example: 3000 now plus 6000 before, over 15 +
                                        ' 15 days, gives 9000/30*30.4166 = 9124.98.
                                        mRI = ((.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual) / (xDiasLaboradosMasProporcionDia + xDiasLaboradosMasProporcionDiaACM)) * 30.4166
                                    Else
                                        mRI = (.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual)
                                    End If
                                End If

                                ' A captured PGR1 replaces the taxable base, and the projection is
                                ' recomputed from this period's days alone, even when IsMesInicio
                                ' is false.
                                If .Item("PGR1").Cap1 <> 0 Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap1
                                    mRI = (.Item("PGR1").Total / xDiasLaboradosMasProporcionDia) * 30.4166
                                ElseIf .Item("PGR1").Cap2 <> 0 Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap2
                                    mRI = (.Item("PGR1").Total / xDiasLaboradosMasProporcionDia) * 30.4166
                                ElseIf .Item("PGR1").Cap3 <> 0 Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap3
                                    mRI = (.Item("PGR1").Total / xDiasLaboradosMasProporcionDia) * 30.4166
                                End If

                                ' The table row is chosen by the projected amount, and the tax is
                                ' (amount - LimiteInferior) * Excedente/100 + CuotaFija. Example:
                                ' 12166.64 against a row of 10000, 1000 and 20 gives 2166.64*0.2 +
                                ' 1000 = 1433.33.
                                xTablasIRP = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mRI)

                                xLI = xTablasIRP.LimiteInferior
                                xCF = xTablasIRP.CuotaFija
                                xEX = xTablasIRP.Excedente / 100
                                xEP = mRI - xLI
                                xEP = xEP * xEX
                                xEP = xEP + xCF

                                ' The projected tax is scaled back to the days paid:
                                ' 1433.33/30.4166*15 ≈ 706.85. Later periods scale to the pooled
                                ' days and subtract the IMP1 already charged this month, which can
                                ' make IMP1 negative.
                                If mPERIODO.IsMesInicio Then
                                    If xDiasLaboradosMasProporcionDia > 0 Then
                                        xEP = (xEP / 30.4166) * xDiasLaboradosMasProporcionDia
                                    End If

                                    .Item("IMP1").Total = xEP
                                Else
                                    If (xDiasLaboradosMasProporcionDia + xDiasLaboradosMasProporcionDiaACM) > 0 Then
                                        xEP = (xEP / 30.4166) * (xDiasLaboradosMasProporcionDia + xDiasLaboradosMasProporcionDiaACM)
                                    End If

                                    .Item("IMP1").Total = xEP - mANUALES.Item("IMP1").AcumuladoMensual
                                End If

                                ' Only a positive IMP1 becomes deduction 51; zero or negative
                                ' clears both 51 and 51A.
                                Select Case .Item("IMP1").Total
                                    Case Is > 0
                                        .Item("51").Total = .Item("IMP1").Total
                                        .Item("51A").Total = 0.0R
                                    Case Else
                                        .Item("51").Total = 0.0R
                                        .Item("51A").Total = 0.0R
                                End Select

                                ' xCalculoSUBSEMP sums the DVIG, SEPD, DPEND and DVAC days and
                                ' subtracts DAUS and the absolute value of DINCAP, for this period
                                ' and for the month-to-date together.
                                If mPERIODO.IsMesFin Then
                                    Dim xDias As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                                    Dim xCalculoSUBSEMP As Double = 0
                                    xCalculoSUBSEMP = xCalculoSUBSEMP +
                                        (.Item("DVIG").Total +
                                         .Item("SEPD").Total +
                                         (.Item("DPEND").Total) +
                                         (.Item("DVAC").Total)) -
                                         (.Item("DAUS").Total +
                                         IIf(.Item("DINCAP").Total < 0,
                                               .Item("DINCAP").Total * -1,
                                               .Item("DINCAP").Total))

                                    xCalculoSUBSEMP = xCalculoSUBSEMP +
                                        (mANUALES.Item("DVIG").AcumuladoMensual +
                                         mANUALES.Item("SEPD").AcumuladoMensual +
                                         (mANUALES.Item("DPEND").AcumuladoMensual) +
                                         (mANUALES.Item("DVAC").AcumuladoMensual)) -
                                         (mANUALES.Item("DAUS").AcumuladoMensual +
                                         IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0,
                                               mANUALES.Item("DINCAP").AcumuladoMensual * -1,
                                               mANUALES.Item("DINCAP").AcumuladoMensual))


                                    ' A negative IMP1 is refunded in 800 only when the worker has
                                    ' Aplica_Dev_ISR set, and 51A then becomes CRED per day of the
                                    ' month times the counted days, negated. Example: CRED 310, a
                                    ' 31-day month and 30 counted days give 51A of -300. Without
                                    ' the flag, IMP1, CRED, 51 and 51A are cleared.
                                    Select Case .Item("IMP1").Total
                                        Case Is < 0
                                            If mTRABAJADOR.Aplica_Dev_ISR = True Then
                                                .Item("800").Total = .Item("IMP1").Total * -1
                                                .Item("51").Total = 0.0R
                                                .Item("51A").Total = (.Item("CRED").Total / xDias) * xCalculoSUBSEMP * -1

                                                ' A worker with no positive PERC has IMP1, CRED and
                                                ' 800 cleared again, while 51A keeps its computed
                                                ' value.
                                                If .Item("PERC").Total <= 0 Then
                                                    .Item("IMP1").Total = 0.0R
                                                    .Item("CRED").Total = 0.0R
                                                    .Item("800").Total = 0.0R
                                                End If
                                            Else
                                                .Item("IMP1").Total = 0.0R
                                                .Item("CRED").Total = 0.0R
                                                .Item("51").Total = 0.0R
                                                .Item("51A").Total = 0.0R
                                            End If
                                    End Select
                                End If

                            End If

                            ' This runs on every path, including the captured 51 and 51A ones, so
                            ' the first nonzero IMP1 capture replaces IMP1 without touching 51.
                            If .Item("IMP1").Capturado Then
                                If .Item("IMP1").Cap1 <> 0 Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap1
                                ElseIf .Item("IMP1").Cap2 <> 0 Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap2
                                ElseIf .Item("IMP1").Cap3 <> 0 Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap3
                                End If
                            End If
                        Catch ex As Exception
                            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
                        End Try
                    End With
                End With
            End With
        End With

    End Function

    ''' <summary>
    ''' Adds extra tax for concepts 30, 21 and 04A when their Reglamento field is 86. The month's
    ''' wage is SueldoDiario times the days in the period's starting month. Each base is spread as
    ''' base/365*30.4. The tax on wage plus spread, minus the tax on wage alone, is divided by the
    ''' spread to give a rate, and that rate is applied to the whole base. Concepts 30 and 21 use
    ''' Total minus their EX item; 04A uses its full Total. All results are added to 51B.
    ''' </summary>
    Public Overrides Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xSDI As Double

        Dim xBase30 As Double
        Dim xAguinaldoDiario30 As Double
        Dim xSDO30 As Double
        Dim xISR_R86_30 As Double

        Dim xBase21 As Double
        Dim xAguinaldoDiario21 As Double
        Dim xSDO21 As Double
        Dim xISR_R86_21 As Double

        Dim xISR_R86_04A As Double

        Dim xBaseCongelada04A As Double
        Dim xISRBaseCongelada04A As Double
        Dim xISR1xBaseCongelada04A As Double

        Dim xISR13, xISR14, xISR15 As CLS_IMPUESTOS
        Dim xISRM13_14 As Double
        Dim xDias As Integer

        xISR13 = New CLS_IMPUESTOS
        xISR14 = New CLS_IMPUESTOS
        xISR15 = New CLS_IMPUESTOS
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    xDias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    xSDI = mTRABAJADOR.SueldoDiario * xDias
                    xISR13.CalculoReglamento113_(xSDI)

                    ' Example: a wage of 400 over a 30-day month gives 12000. A taxable 30 of 5000
                    ' spreads to 416.44; if the two taxes differ by 83.29, the rate is 0.2 and
                    ' 1000 is added. A zero spread gives 0 rather than a division by zero.
                    If .Item("30").Reglamento = 86 Then
                        xBase30 = .Item("30").Total - .Item("EX30").Total
                        xAguinaldoDiario30 = (xBase30 / 365) * 30.4
                        xSDO30 = xSDI + xAguinaldoDiario30

                        xISR14.CalculoReglamento113_(xSDO30)
                        xISRM13_14 = xISR14.ISPT - xISR13.ISPT
                        If xAguinaldoDiario30 <> 0 Then
                            xISRM13_14 = xISRM13_14 / xAguinaldoDiario30
                            xISR_R86_30 = xBase30 * xISRM13_14
                        Else
                            xISR_R86_30 = 0
                        End If
                    Else
                        xISR_R86_30 = 0
                    End If

                    If .Item("21").Reglamento = 86 Then
                        xBase21 = .Item("21").Total - .Item("EX21").Total
                        xAguinaldoDiario21 = (xBase21 / 365) * 30.4
                        xSDO21 = xSDI + xAguinaldoDiario21

                        ' xISR15 is reused for 04A below. Each CalculoReglamento113_ call
                        ' recomputes its ISPT, and the result for 21 is already used before that
                        ' happens.
                        xISR15.CalculoReglamento113_(xSDO21)
                        xISRM13_14 = xISR15.ISPT - xISR13.ISPT
                        If xAguinaldoDiario21 <> 0 Then
                            xISRM13_14 = xISRM13_14 / xAguinaldoDiario21
                            xISR_R86_21 = xBase21 * xISRM13_14
                        Else
                            xISR_R86_21 = 0
                        End If
                    Else
                        xISR_R86_21 = 0
                    End If

                    If .Item("04A").Reglamento = 86 Then
                        xBaseCongelada04A = .Item("04A").Total
                        xISR1xBaseCongelada04A = xBaseCongelada04A / 365 * 30.4
                        xISRBaseCongelada04A = xSDI + xISR1xBaseCongelada04A
                        xISR15.CalculoReglamento113_(xISRBaseCongelada04A)
                        xISRM13_14 = xISR15.ISPT - xISR13.ISPT
                        If xISR1xBaseCongelada04A <> 0 Then
                            xISRM13_14 = xISRM13_14 / xISR1xBaseCongelada04A
                            xISR_R86_04A = xBaseCongelada04A * xISRM13_14
                        Else
                            xISR_R86_04A = 0
                        End If
                    Else
                        xISR_R86_04A = 0
                    End If



                    ' 51B is added to, not replaced, so it must hold a known starting value before
                    ' this step.
                    .Item("51B").Total = .Item("51B").Total + (xISR_R86_30 + xISR_R86_21 + xISR_R86_04A)

                Catch ex As Exception
                    MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Sets concept 51C by charging the PGR3 Total at an average rate. The rate is the tax without
    ''' the employment subsidy on SueldoDiario times the days in the month, divided by that same
    ''' wage. Example: a wage of 12000 with a tax of 1500 gives 0.125, so a PGR3 of 4000 gives 500.
    ''' When PGR3 or that tax is not positive, 51C is left as it was.
    ''' </summary>
    Public Overrides Function d_51xx_REGLAMENTO_79_(mTRABAJADOR As CLS_TRABAJADOR, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xDiasMes As Integer

        Dim xPR04A As Double
        Dim xSDI As Double

        Dim xIMPR04A79 As Double

        Dim xIsr13SinSubsidio As CLS_IMPUESTOS

        xIsr13SinSubsidio = New CLS_IMPUESTOS

        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    xDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    xSDI = mTRABAJADOR.SueldoDiario * xDiasMes

                    Dim FactorProporcionalTentativo As Double = 0.0R
                    xPR04A = .Item("PGR3").Total
                    If xPR04A > 0 Then
                        xIsr13SinSubsidio.CalculoReglamento113SinSubsEmp_(xSDI)
                        If xIsr13SinSubsidio.ISPT > 0 Then
                            FactorProporcionalTentativo = xIsr13SinSubsidio.ISPT / xSDI
                            xIMPR04A79 = xPR04A
                            xIMPR04A79 = xIMPR04A79 * FactorProporcionalTentativo
                            .Item("51C").Total = xIMPR04A79
                        End If
                    End If

                Catch ex As Exception
                    MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
                End Try

            End With
        End With
    End Function


    ''' <summary>
    ''' A captured flag or a nonzero Cap1 makes Cap1 the Total, even when it is 0; otherwise Cap2,
    ''' then Cap3, is used. Failing those, the Total is twice the yearly accumulated 54, less the
    ''' 54B already accumulated, plus twice this period's 54, plus the first nonzero 54C capture
    ''' when 54C is captured. Example: an accumulated 54 of 3000, a 54B of 1000 and a current 54 of
    ''' 200 give 6000 - 1000 + 400 = 5400.
    ''' </summary>
    Public Overrides Function d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mANUALES
                    With mCONCEPTOS
                        If .Item("54B").Cap1 <> 0 Or .Item("54B").Capturado Then
                            .Item("54B").Total = .Item("54B").Cap1
                        ElseIf .Item("54B").Cap2 <> 0 Then
                            .Item("54B").Total = .Item("54B").Cap2
                        ElseIf .Item("54B").Cap3 <> 0 Then
                            .Item("54B").Total = .Item("54B").Cap3
                        Else
                            .Item("54B").Total = (mANUALES.Item("54").AcumuladoAnual * 2) - mANUALES.Item("54B").AcumuladoAnual
                            .Item("54B").Total += (.Item("54").Total * 2)

                            If .Item("54C").Capturado Then
                                If .Item("54C").Cap1 <> 0 Then
                                    .Item("54B").Total += .Item("54C").Cap1
                                ElseIf .Item("54C").Cap2 <> 0 Then
                                    .Item("54B").Total += .Item("54C").Cap2
                                ElseIf .Item("54C").Cap3 <> 0 Then
                                    .Item("54B").Total += .Item("54C").Cap3
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 58 is set only when captured: Cap1 if nonzero, otherwise 0. An uncaptured 58 keeps
    ''' its Total, and ProcesarCalculoFiniquito calls this routine only when PERC is positive.
    ''' </summary>
    Public Overrides Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0.0R
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For a captured 60, the first nonzero of Cap1, Cap2 and Cap3 becomes Total. With all three
    ''' zero, or when not captured, Total is left unchanged.
    ''' </summary>
    Public Overrides Function d_60_SEG_VIDA_CROC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("60").Capturado Then
                        If .Item("60").Cap1 <> 0 Then
                            .Item("60").Total = .Item("60").Cap1
                        ElseIf .Item("60").Cap2 <> 0 Then
                            .Item("60").Total = .Item("60").Cap2
                        ElseIf .Item("60").Cap3 <> 0 Then
                            .Item("60").Total = .Item("60").Cap3
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 71 uses the same capture order as d_54B_DEVOLUCION_FONDO_AHORRO_. Otherwise it is
    ''' twice the accumulated 54, plus the accumulated 71, plus twice this period's 54, plus the
    ''' accumulated 44 and 44A. Example: 3000*2 + 500 + 200*2 + 1000 + 1000 = 8900.
    ''' </summary>
    Public Function d_71_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADOR, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mACUMULADOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Try
            With mTRABAJADOR
                With mACUMULADOS
                    With mCONCEPTOS
                        If .Item("71").Cap1 <> 0 Or .Item("71").Capturado Then
                            .Item("71").Total = .Item("71").Cap1
                        ElseIf .Item("71").Cap2 <> 0 Then
                            .Item("71").Total = .Item("71").Cap2
                        ElseIf .Item("71").Cap3 <> 0 Then
                            .Item("71").Total = .Item("71").Cap3
                        Else
                            .Item("71").Total = ((mACUMULADOS.Item("54").AcumuladoAnual * 2) + mACUMULADOS.Item("71").AcumuladoAnual)
                            .Item("71").Total += (.Item("54").Total * 2)

                            .Item("71").Total += (mACUMULADOS.Item("44").AcumuladoAnual + mACUMULADOS.Item("44A").AcumuladoAnual)
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' xRETARDOS and xFALTAS come from two helper counts over the period dates, and rows of tipo O
    ''' in gdtFALTAS for the worker add further days. When xRETARDOS is at least 1, xRETARDOS*0.1666
    ''' is taken off DVIG and also added to DAUS, so c_DVIG_DIAS_TRABAJADOR_ must have set DVIG
    ''' first. Example: xRETARDOS 3, xFALTAS 1 and 2 rows give a reduction of 0.4998 and a DAUS of 3
    ''' + 1 + 0.4998 + 2 = 6.4998.
    ''' </summary>
    Public Overrides Function c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mTRABAJADOR
            With mCONCEPTOS
                With mPERIODO
                    Try
                        Dim xFALTAS As Double
                        Dim xRETARDOS As Double
                        Dim xCALFALTAS As Double
                        Dim mInasistencias As Integer = 0
                        xRETARDOS = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2(mTRABAJADOR.Clave, .FechaInicial, .FechaFinal)
                        xFALTAS = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC21(mTRABAJADOR.Clave, .FechaInicial, .FechaFinal)
                        Dim mFiltro As String

                        ' The filter bounds are quoted dd/MM/yyyy text, and the worker key has its
                        ' quotes doubled, as in the other filters.
                        mFiltro = "(" &
                            "cve146='" & Replace(mTRABAJADOR.Clave, "'", "''") & "') and " &
                            "(" &
                                "fha194>='" & Format(.FechaInicial, "dd/MM/yyyy") & "' and " &
                                "fha194<='" & Format(.FechaFinal, "dd/MM/yyyy") & "'" &
                            ")" &
                            " and (tipo='O')"
                        Dim mRows As DataRow() = gdtFALTAS.Select(mFiltro)
                        mInasistencias = mRows.Length

                        If xRETARDOS >= 1 Then
                            xCALFALTAS = xRETARDOS * 0.1666
                            mCONCEPTOS.Item("DVIG").Total -= xCALFALTAS
                            mCONCEPTOS.Item("DAUS").Total = (xFALTAS + xRETARDOS) + xCALFALTAS + (mInasistencias)
                        Else
                            mCONCEPTOS.Item("DAUS").Total = xFALTAS + xRETARDOS + (mInasistencias)
                        End If

                    Catch ex As Exception
                        MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
                    End Try
                End With
            End With
        End With
    End Function

    ''' <summary>
    ''' Forwards to EXENTOS_INDEMNIZACION_G_ inside its own error handler. ProcesarCalculoFiniquito
    ''' calls it after the Totals of 32, 32A, 32B and 33 have been set.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets FINI to PERC minus DEDU only when the trimmed payment type is EFECTIVO in any letter
    ''' case; otherwise FINI is left alone. Example: 10000 and 2500 give 7500.
    ''' </summary>
    Public Function c_TOTA_FINI_NOMINA_EN_EFECTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_FINI_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the same net figure as c_TOTA_FINI_NOMINA_EN_EFECTIVO_ for the payment types
    ''' TARJETA or CHEQUE, so the two routines cover separate payment types.
    ''' </summary>
    Public Function c_CHEQ_FINI_NOMINA_ELECTRONICA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_FINI_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fallback for perception concepts (TipoConcepto P) whose Total is still exactly 0 after their
    ''' own routines. A capture supplies the first nonzero Cap. The concept is then marked
    ''' non-exempt: taxable in full when ClaseCon is NORMAL, with Gravado 0 otherwise. Concepts
    ''' already holding a nonzero Total, including negative ones, are skipped, so this must run
    ''' after the specific perception routines.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            With mCONCEPTOS
                For Each mCONCEPTO In mCONCEPTOS
                    With mCONCEPTO
                        If .TipoConcepto.Trim.ToUpper = "P" And
                            .Total = 0.0R Then
                            If .Capturado Then
                                If .Cap1 <> 0 Then
                                    .Total = .Cap1
                                ElseIf .Cap2 <> 0 Then
                                    .Total = .Cap2
                                ElseIf .Cap3 <> 0 Then
                                    .Total = .Cap3
                                Else
                                    .Total = 0.0R
                                End If
                            End If

                            ' Exento and Gravado are set even when the concept is not captured and
                            ' stays at 0, which replaces any split an earlier routine left on a
                            ' zero-Total concept.
                            .Exento = 0
                            .Gravado = IIf(.ClaseCon = "NORMAL", .Total, 0)
                        End If
                    End With
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of the hire day and month, measured from today's date.
    ''' The date is built as day/month/year text and parsed by Convert.ToDateTime under the current
    ''' culture, so it relies on a culture that reads the day before the month. A hire day of 29
    ''' February becomes the 28th in non-leap years. Example: a June hire day checked in March gives
    ''' the previous year's June date; checked in August, it gives this year's.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim xMes As Integer
        Dim xDia As Integer
        Dim xFecha As String
        Dim xFechaFin As Date
        Dim xDiffDias As Integer

        xMes = FechaIngreso.Month
        xDia = FechaIngreso.Day

        If xMes = 2 And xDia = 29 Then
            If Not DateTime.IsLeapYear(Date.Now.Year) Then
                xFecha = (xDia - 1) & "/" & xMes & "/" & Date.Now.Year.ToString
            Else
                xFecha = xDia & "/" & xMes & "/" & Date.Now.Year.ToString
            End If
        Else
            xFecha = xDia & "/" & xMes & "/" & Date.Now.Year.ToString
        End If
        xFechaFin = Convert.ToDateTime(xFecha)
        ' A positive day count means this year's anniversary has already passed. On the
        ' anniversary itself or before it, the previous year's date is returned.
        xDiffDias = DateDiff(DateInterval.Day, xFechaFin, Now)
        If xDiffDias > 0 Then
            Return xFechaFin
        Else
            If xMes = 2 And xDia = 29 Then
                ' The leap-year test is repeated for the previous year, which may differ from the
                ' current one.
                If Not DateTime.IsLeapYear(Date.Now.Year - 1) Then
                    xFecha = (xDia - 1) & "/" & xMes & "/" & Date.Now.Year - 1
                Else
                    xFecha = xDia & "/" & xMes & "/" & Date.Now.Year - 1
                End If
            Else
                xFecha = xDia & "/" & xMes & "/" & Date.Now.Year - 1
            End If
            Return Convert.ToDateTime(xFecha)
        End If
    End Function
    ''' <summary>
    ''' Runs the full settlement for one worker in a fixed order. Day counts come first, because
    ''' later steps read DVIG, DVAC, DPEND and DAUS. Next come the perceptions, the capture
    ''' fallback, the PERC, EXEN and PGR1 totals, balances and deductions, tax, and the remaining
    ''' deductions. PERC is recomputed at the end, before DEDU and the net routines. Each step
    ''' changes mCONCEPTOS in place. Most steps trap their own errors, so one failing concept does
    ''' not stop the rest; an error that escapes a step ends the sequence here.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINiQUITOS.CLS_FINIQUITO, LiqPrestamos As Boolean)
        Try
            c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The same literal F is passed to fnAplicaPercepciones and fnAplicaSaldoSyDeducciones
            ' below.
            p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "F")
            p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20A_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Needs mANUALES for the year's accumulated EX30, and mFINIQUITO for the hire and
            ' termination dates.
            p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_32_GRATIFICACION_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Runs after 32, 32A, 32B and 33, so their Totals are in place before the exempt
            ' split.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Concept 42 must be computed before 44 and 44A, which add its Total. Concept 44 must
            ' also come before 44A, because 44 assigns EX44 and 44A adds to it.
            p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' p_45_VALES_DESPENSA_ assigns EXEN and PGR1 outright. Its place after the perception
            ' routines that add to them decides what those items hold when the totals below run.
            p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_70_Diferencia_TipoCambio_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The capture fallback runs only after the specific perception routines, so it fills
            ' just the perception concepts still at zero.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' Tax runs after the perception totals and before the deduction routines that follow,
            ' and it takes the settlement's AplicaPagoSubs flag.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_53A_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_54C_FONDO_AHORRO_DICIEMBRE_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Concepts 58, 58A and 60 are calculated only when PERC is positive; otherwise they
            ' keep whatever Total they already had.
            If mCONCEPTOS.Item("PERC").Total > 0 Then
                d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_60_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
            d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60A_SEG_VIDA_CONFI_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65D_LIBROS_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_66_FUNCIONARIOS_Y_EMPLEADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is computed a second time after all deduction routines, followed by DEDU and
            ' the net-pay routines that read both.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("CLS_WELDETEC_CV_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
End Class
