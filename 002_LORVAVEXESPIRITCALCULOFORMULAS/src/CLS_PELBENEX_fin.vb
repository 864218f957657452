' Computes the amounts of a payroll settlement run by writing Total, Exento, Gravado and Cap1 to
' Cap3 into concept objects looked up by code strings such as "20A", "EX21" or "PGR1" in
' mCONCEPTOS. ProcesarCalculoFiniquito drives the run in a fixed order: day counts, then earnings,
' then the earnings and taxed totals, then tax, contribution and other deductions, provisions and
' net pay. Each routine reads what earlier routines left in the same collection. Where a concept
' is captured (Capturado, or a nonzero Cap1, Cap2 or Cap3 read in a set order), the captured value
' replaces the computed one. Several routines split a payment into an exempt part, capped by a
' multiple of gPARAMS02.UMA_Diario or SalarioMinimoDf, and a taxed part added to PGR1. Beyond
' their arguments the routines share gPARAMS02 and global tables such as gdtFALTAS,
' gdtINCAPACIDADES and dbPORCIMSS, and each one catches its own exceptions, shows them in a
' MessageBox and returns Nothing.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS


''' <summary>
''' Every Function here takes the worker, the period and the concept collection, changes concept
''' objects in place and yields Nothing, so callers read the results from the concepts and not from
''' the return value. d_51_ISPT_FIN_, d_51_ISPT_ProyectaSUBSMen_FIN and
''' c_DINCAP_DiasIncapacidadEGFIN are Overridable, so a subclass can replace them.
''' ProcesarCalculoFiniquito is the one Sub and the entry point.
''' </summary>
Public Class CLS_PELBENEX_fin
    Inherits CLS_PELBENEX

    Dim OPERACION As String
    ''' <summary>
    ''' Turns captured days in DPEND into the amount of concept 05 and counts all of that amount as
    ''' taxed. DPEND.Total is cleared first and refilled only when DPEND is captured with a nonzero
    ''' Cap1. Otherwise concept 05 keeps whatever Total it already held, and that Total is still
    ''' added to PGR1 and marked taxed below. Example: Cap1 = 10 in a period whose Categoria starts
    ''' with "S" gives DPEND 11.666, and at SueldoDiario 300 concept 05 gets 3499.8.
    ''' </summary>
    Public Function p_05_DiasPendientesFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mPERIODO

                ' Clearing DPEND here matters downstream: p_40, p_41, p_45, d_52, d_59 and the tax
                ' routines all sum DPEND.Total into their day counts, so without a capture they
                ' see zero pending days.
                mCONCEPTOS("DPEND").Total = 0


                If (mCONCEPTOS("DPEND").Capturado) Then
                    If Not mCONCEPTOS("DPEND").Cap1 = 0 Then
                        mCONCEPTOS("DPEND").Total = mCONCEPTOS("DPEND").Cap1

                        '**********************NUEVOS CAMBIOS 8-JULIO-2014 COMPENSACIÓN PREVENTIVA************************
                        If Mid(.Categoria, 1, 1) = "S" Then
                            ' For categories beginning with "S" the days are scaled by 1.1666
                            ' before pricing, and the scaled figure is also what stays in
                            ' DPEND.Total for the later day counts.
                            mCONCEPTOS("DPEND").Total = mCONCEPTOS("DPEND").Total * 1.1666
                        End If
                        '****************************************************************************************************

                        mCONCEPTOS("05").Cap1 = mCONCEPTOS("DPEND").Total
                        ' Cap1 of concept 05 records the day count, scaled where that applied, and
                        ' Total prices it at the worker's SueldoDiario.
                        mCONCEPTOS("05").Total = mCONCEPTOS("DPEND").Total * mTRABAJADOR.SueldoDiario

                    End If
                End If
                ' PGR1 is a running sum that several routines in this run add their taxed amounts
                ' to. All of concept 05 counts here because its Exento is fixed at 0 just below.
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("05").Total

                mCONCEPTOS("05").Exento = 0
                mCONCEPTOS("05").Gravado = mCONCEPTOS("05").Total - mCONCEPTOS("05").Exento

            End With '########

        Catch ex As Exception
            MessageBox.Show("p_05_DiasPendientesFIN : " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Prices concepts 10, 11, 17 and 18 from captured hours or amounts. Concept 11 is fully taxed.
    ''' Concepts 10, 17 and 18 are split into exempt and taxed parts against one cap, and their
    ''' exempt parts are recorded in EX10, EX17 and EX18. Concept 17 subtracts EX10 from the cap,
    ''' and concept 18 subtracts both EX10 and EX17, so the three must be processed in this order.
    ''' Only the taxed parts are added to PGR1.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mTRABAJADOR

                ' Only 10, 11 and EX10 are zeroed. Concepts 17 and 18, and EX17 and EX18, keep
                ' their previous Totals unless their own branches below rewrite them, and EX17 is
                ' read again in the cap check for 18.
                mCONCEPTOS("10").Total = 0 ' 10_HORAS_DOBLES
                mCONCEPTOS("11").Total = 0
                mCONCEPTOS("EX10").Total = 0

                Dim intFactor As Integer
                ' The cap multiplier comes from concept 10's Cap1 alone: fewer than 9 gives 1, 9
                ' or more gives 2. The same factor is reused for 17 and 18. Example: Cap1 = 12
                ' gives 2, so with a base of 200 the cap becomes 200 * 5 * 2 = 2000.
                intFactor = IIf(mCONCEPTOS("10").Cap1 < 9, 1, 2)

                If mCONCEPTOS("10").Capturado Then

                    ' When Cap1 is set and Cap2 is zero, Cap1 is a count of hours priced at twice
                    ' the hourly rate SueldoDiario / 8. Example: SueldoDiario 400 and Cap1 4 give
                    ' 400 / 8 * 2 * 4 = 400. When both or neither of Cap1 and Cap2 are set, Total
                    ' stays at the zero set above.
                    If Not mCONCEPTOS("10").Cap1 = 0 And mCONCEPTOS("10").Cap2 = 0 Then
                        mCONCEPTOS("10").Total = .SueldoDiario / 8 * 2 * mCONCEPTOS("10").Cap1
                    End If


                    ' When Cap2 is set and Cap1 is zero, Cap2 is taken as a ready amount with no
                    ' pricing.
                    If mCONCEPTOS("10").Cap1 = 0 And Not mCONCEPTOS("10").Cap2 = 0 Then
                        mCONCEPTOS("10").Total = mCONCEPTOS("10").Cap2
                    End If

                    Dim DblNvoSalarioMinimo As Double
                    Dim exento As Double


                    ' Concept 10's Exento_UMA flag picks the daily base for the cap: UMA_Diario
                    ' when true, SalarioMinimoDf otherwise. The cap is five times that base times
                    ' the factor.
                    DblNvoSalarioMinimo = IIf(mCONCEPTOS("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    exento = DblNvoSalarioMinimo * 5 * intFactor

                    ' A worker earning no more than SalarioMinimoDf per day gets all of concept 10
                    ' exempt, and nothing is added to PGR1. This test always compares against
                    ' SalarioMinimoDf, whichever base the cap used.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mCONCEPTOS("EX10").Total = mCONCEPTOS("10").Total
                        mCONCEPTOS("10").Exento = mCONCEPTOS("10").Total
                        mCONCEPTOS("10").Gravado = mCONCEPTOS("10").Total - mCONCEPTOS("10").Exento
                    Else
                        ' Above that salary, half the amount is the exempt candidate. If that half
                        ' fits under the cap, it is exempt and the other half goes to PGR1. If
                        ' not, the cap is exempt and the rest goes to PGR1. Example: Total 400
                        ' with a cap of 1000 gives 200 exempt and 200 taxed; Total 2400 gives 1000
                        ' exempt and 1400 taxed.
                        If mCONCEPTOS("10").Total / 2 <= exento Then
                            mCONCEPTOS("EX10").Total = mCONCEPTOS("10").Total / 2
                            mCONCEPTOS("PGR1").Total += (mCONCEPTOS("10").Total / 2)
                            mCONCEPTOS("10").Exento = mCONCEPTOS("10").Total / 2
                            mCONCEPTOS("10").Gravado = mCONCEPTOS("10").Total - mCONCEPTOS("10").Exento
                        Else
                            mCONCEPTOS("EX10").Total = exento
                            mCONCEPTOS("PGR1").Total += (mCONCEPTOS("10").Total - exento)
                            mCONCEPTOS("10").Exento = exento
                            mCONCEPTOS("10").Gravado = mCONCEPTOS("10").Total - mCONCEPTOS("10").Exento
                        End If
                    End If

                End If

                ' Concept 11 is priced at three times the hourly rate from Cap1 hours and is fully
                ' taxed. Example: SueldoDiario 400 and Cap1 2 give 400 / 8 * 3 * 2 = 300, all of
                ' it added to PGR1.
                If mCONCEPTOS("11").Capturado Then
                    mCONCEPTOS("11").Total = .SueldoDiario / 8 * 3 * mCONCEPTOS("11").Cap1
                    mCONCEPTOS("PGR1").Total += mCONCEPTOS("11").Total
                    mCONCEPTOS("11").Exento = 0
                    mCONCEPTOS("11").Gravado = mCONCEPTOS("11").Total - mCONCEPTOS("11").Exento
                End If
                'HORAS EXTRAS -------- CONCEPTO17
                If mCONCEPTOS("17").Capturado Then
                    ' Unlike concept 10, Cap1 here is multiplied by the full SueldoDiario times 2,
                    ' with no division by 8. Example: SueldoDiario 300 and Cap1 1 give 600. The
                    ' same pricing is used for concept 18.
                    If Not mCONCEPTOS("17").Cap1 = 0 And mCONCEPTOS("17").Cap2 = 0 Then
                        mCONCEPTOS("17").Total = .SueldoDiario * 2 * mCONCEPTOS("17").Cap1
                    End If
                    If mCONCEPTOS("17").Cap1 = 0 And Not mCONCEPTOS("17").Cap2 = 0 Then
                        mCONCEPTOS("17").Total = mCONCEPTOS("17").Cap2
                    End If

                    Dim DblNvoSalarioMinimo As Double
                    Dim exento As Double

                    ' The cap is rebuilt from concept 17's own Exento_UMA flag, but the factor
                    ' still comes from concept 10's Cap1.
                    DblNvoSalarioMinimo = IIf(mCONCEPTOS("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    exento = DblNvoSalarioMinimo * 5 * intFactor

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mCONCEPTOS("EX17").Total = mCONCEPTOS("17").Total
                        mCONCEPTOS("17").Exento = mCONCEPTOS("17").Total
                        mCONCEPTOS("17").Gravado = mCONCEPTOS("17").Total - mCONCEPTOS("17").Exento
                    Else
                        ' The cap is shared: half of concept 17 plus what EX10 already took must
                        ' fit under it. Example: cap 1000, EX10 200 and Total 600 give 300 + 200 =
                        ' 500, which fits, so 300 is exempt. With Total 2000 it does not fit, so
                        ' the exempt part becomes 1000 - 200 = 800 and the remaining 1200 goes to
                        ' PGR1.
                        If mCONCEPTOS("17").Total / 2 + mCONCEPTOS("EX10").Total <= exento Then
                            mCONCEPTOS("EX17").Total = mCONCEPTOS("17").Total / 2
                            mCONCEPTOS("PGR1").Total += (mCONCEPTOS("17").Total / 2)
                            mCONCEPTOS("17").Exento = mCONCEPTOS("17").Total / 2
                            mCONCEPTOS("17").Gravado = mCONCEPTOS("17").Total - mCONCEPTOS("17").Exento
                        Else
                            mCONCEPTOS("EX17").Total = exento - mCONCEPTOS("EX10").Total
                            mCONCEPTOS("PGR1").Total += (mCONCEPTOS("17").Total - mCONCEPTOS("EX17").Total)
                            mCONCEPTOS("17").Exento = exento - mCONCEPTOS("EX10").Total
                            mCONCEPTOS("17").Gravado = mCONCEPTOS("17").Total - mCONCEPTOS("17").Exento
                        End If
                    End If
                End If

                'HORAS EXTRAS -------- CONCEPTO18
                If mCONCEPTOS("18").Capturado Then
                    If Not mCONCEPTOS("18").Cap1 = 0 And mCONCEPTOS("18").Cap2 = 0 Then
                        mCONCEPTOS("18").Total = .SueldoDiario * 2 * mCONCEPTOS("18").Cap1
                    End If
                    If mCONCEPTOS("18").Cap1 = 0 And Not mCONCEPTOS("18").Cap2 = 0 Then
                        mCONCEPTOS("18").Total = mCONCEPTOS("18").Cap2
                    End If

                    Dim DblNvoSalarioMinimo As Double
                    Dim exento As Double


                    DblNvoSalarioMinimo = IIf(mCONCEPTOS("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    exento = DblNvoSalarioMinimo * 5 * intFactor

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mCONCEPTOS("EX18").Total = mCONCEPTOS("18").Total
                        mCONCEPTOS("18").Exento = mCONCEPTOS("18").Total
                        mCONCEPTOS("18").Gravado = mCONCEPTOS("18").Total - mCONCEPTOS("18").Exento
                    Else
                        ' Concept 18 shares the same cap after EX10 and EX17. EX17 is read as it
                        ' stands, so when 17 was not processed in this call it carries whatever
                        ' value it held before.
                        If mCONCEPTOS("18").Total / 2 + mCONCEPTOS("EX10").Total + mCONCEPTOS("EX17").Total <= exento Then
                            mCONCEPTOS("EX18").Total = mCONCEPTOS("18").Total / 2
                            mCONCEPTOS("PGR1").Total += (mCONCEPTOS("18").Total / 2)
                            mCONCEPTOS("18").Exento = mCONCEPTOS("18").Total / 2
                            mCONCEPTOS("18").Gravado = mCONCEPTOS("18").Total - mCONCEPTOS("18").Exento
                        Else
                            mCONCEPTOS("EX18").Total = exento - mCONCEPTOS("EX10").Total - mCONCEPTOS("EX17").Total
                            mCONCEPTOS("PGR1").Total += (mCONCEPTOS("18").Total - mCONCEPTOS("EX18").Total)
                            mCONCEPTOS("18").Exento = exento - mCONCEPTOS("EX10").Total - mCONCEPTOS("EX17").Total
                            mCONCEPTOS("18").Gravado = mCONCEPTOS("18").Total - mCONCEPTOS("18").Exento
                        End If
                        ' EX18 is floored at zero. This matters when EX10 and EX17 together
                        ' already exceed the cap, because the subtraction above then goes
                        ' negative.
                        If mCONCEPTOS("EX18").Total <= 0 Then mCONCEPTOS("EX18").Total = 0 'Añadido 11/01/2016
                    End If
                End If

            End With '#####
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Fills concept 20A with days and an amount in proportion to the days elapsed since a
    ''' reference date, adds those days to DVAC, and derives concept 21 as a percentage of them. It
    ''' then splits 21 into exempt and taxed parts. A captured 20A takes its days or amount from the
    ''' capture. An uncaptured 20A is computed only when ClaveFiniquito is not "EXTRA". mANUALES may
    ''' be Nothing, in which case the cap for 21 ignores amounts exempted earlier in the year.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mFINIQUITO As CLS_FINIQUITO, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR

                Dim lproporcional As Double
                Dim intDiasAntigevig As Integer
                Dim fechaproporcion As Date

                Dim dblCostoDias As Double
                Dim dblTotalVac As Double
                Dim dblTotalPrima As Double
                Dim intAusTotales As Integer
                Dim intAusInc As Integer

                ' January 1 of the FechaBaja year. Day and month are both 01, so the string
                ' converts the same way under either day/month order.
                Dim mFechaAntIni As Date = "01" + "/" + "01" + "/" + mFINIQUITO.FechaBaja.Year.ToString

                ' FechaIngreso replaces January 1 when it falls on or after it, so the absence
                ' counts below cover only the part of the year after that start.
                If mFINIQUITO.FechaIngreso >= mFechaAntIni Then
                    mFechaAntIni = mFINIQUITO.FechaIngreso
                End If

                'INICIO INC1359
                Dim lAusentismos As DataTable
                ' GetAusentismos may return Nothing. In that case both counts stay 0 and no days
                ' are deducted from the proportional count.
                lAusentismos = .GetAusentismos
                If Not lAusentismos Is Nothing Then
                    Dim sFiltraMov As String

                    sFiltraMov = "(fecha_ausentismo>=#" & Format(mFechaAntIni, "MM/dd/yyyy") & "#) AND " &
                                    "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " &
                                    "(tipo_ausentismo IN ('F','P','X','S'))"

                    Dim dRows() As DataRow
                    dRows = lAusentismos.Select(sFiltraMov)
                    intAusTotales = dRows.Length


                    sFiltraMov = "(fecha_ausentismo>=#" & Format(mFechaAntIni, "MM/dd/yyyy") & "#) AND " &
                                    "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " &
                                    "(tipo_ausentismo IN ('I'))"

                    dRows = lAusentismos.Select(sFiltraMov)
                    intAusInc = dRows.Length
                End If


                If mCONCEPTOS("20A").Capturado Then
                    'Reapertura de finiquito
                    If Not mCONCEPTOS("20A").Cap2 = 0 And mCONCEPTOS("20A").Cap1 = 0 Then
                        ' Cap2 alone is a ready amount. It does not add to DVAC or to concept 21's
                        ' Cap1.
                        mCONCEPTOS("20A").Total = mCONCEPTOS("20A").Cap2
                    Else
                        If Not mCONCEPTOS("20A").Cap1 = 0 And mCONCEPTOS("20A").Cap2 = 0 Then
                            ' Cap1 alone is a day count priced at SueldoDiario. The days are added
                            ' to DVAC and copied to 21.Cap1.
                            mCONCEPTOS("20A").Total = (mCONCEPTOS("20A").Cap1 * .SueldoDiario)
                            mCONCEPTOS("DVAC").Total += mCONCEPTOS("20A").Cap1
                            mCONCEPTOS("21").Cap1 = mCONCEPTOS("20A").Cap1
                        Else
                            ' With both Cap1 and Cap2 zero everything is cleared, including DVAC.
                            ' When both are nonzero none of these branches runs, and 20A keeps its
                            ' previous Total.
                            If mCONCEPTOS("20A").Cap1 = 0 And mCONCEPTOS("20A").Cap2 = 0 Then
                                mCONCEPTOS("20A").Total = 0
                                mCONCEPTOS("DVAC").Total = 0
                                mCONCEPTOS("21").Cap1 = 0
                            End If
                        End If
                    End If


                    ' A captured 20A is fully taxed and added whole to PGR1.
                    mCONCEPTOS("PGR1").Total += mCONCEPTOS("20A").Total
                    mCONCEPTOS("20A").Exento = 0
                    mCONCEPTOS("20A").Gravado = mCONCEPTOS("20A").Total - mCONCEPTOS("20A").Exento
                    ' Concept 21 becomes f_pvaca percent of 20A.Total. Example: Total 1500 with
                    ' f_pvaca 25 gives 375. A zero 20A leaves concept 21 as it was.
                    If mCONCEPTOS("20A").Total <> 0 Then
                        mCONCEPTOS("21").Cap2 = mTRABAJADOR.f_pvaca
                        mCONCEPTOS("21").Total = mCONCEPTOS("20A").Total * (mTRABAJADOR.f_pvaca / 100)
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then
                        lproporcional = 0
                        ' fnUltimoAniversario gives the reference date from FechaIngreso. If
                        ' FechaBaja falls before that date, it is moved back one year so that the
                        ' window ends at FechaBaja.
                        fechaproporcion = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        If mFINIQUITO.FechaBaja < fechaproporcion Then
                            fechaproporcion = DateAdd(DateInterval.Year, -1, fechaproporcion)
                        End If
                        ' The count is inclusive, so the same start and end date gives 1. The week
                        ' arguments have no effect on a day interval.
                        intDiasAntigevig = DateDiff(DateInterval.Day, fechaproporcion, mFINIQUITO.FechaBaja, _
                                                        FirstDayOfWeek.Sunday, _
                                                        FirstWeekOfYear.Jan1) + 1

                        ' A positive Dias_AntiguedadVig replaces the computed count outright, but
                        ' absences are still subtracted from it below.
                        If mTRABAJADOR.Dias_AntiguedadVig > 0 Then
                            intDiasAntigevig = mTRABAJADOR.Dias_AntiguedadVig
                        End If

                        ' How absences are handled depends on TipoFactor. For CE, SA, SE and CH,
                        ' only intAusTotales is subtracted, whatever the nomina type. For any
                        ' other factor, both counts are subtracted, but only when TipoNomina is
                        ' "3", "5" or "6"; otherwise nothing is subtracted.
                        If mTRABAJADOR.TipoFactor <> "CE" And mTRABAJADOR.TipoFactor <> "SA" _
                         And mTRABAJADOR.TipoFactor <> "SE" And mTRABAJADOR.TipoFactor <> "CH" Then
                            If mPERIODO.TipoNomina = "3" Or mPERIODO.TipoNomina = "5" Or mPERIODO.TipoNomina = "6" Then
                                intDiasAntigevig -= (intAusTotales + intAusInc)
                            End If

                        Else
                            intDiasAntigevig -= intAusTotales

                        End If

                        ' Converts the yearly entitlement into days earned per elapsed day.
                        ' Example: PrestacionVacaciones 12 and 146 counted days give 12 / 365 *
                        ' 146 = 4.8 days, which prices to 1440 at SueldoDiario 300.
                        dblCostoDias = (mTRABAJADOR.PrestacionVacaciones / 365)

                        lproporcional = lproporcional + (dblCostoDias * intDiasAntigevig)
                        dblTotalVac = lproporcional * mTRABAJADOR.SueldoDiario

                        dblTotalPrima = (dblTotalVac + mCONCEPTOS("20A").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                        ' DVAC is increased rather than replaced, so days added earlier in the run
                        ' still count. 20A.Cap1 keeps the fractional days, which
                        ' p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_ reads later.
                        mCONCEPTOS("DVAC").Total += lproporcional
                        mCONCEPTOS("20A").Cap1 = lproporcional
                        mCONCEPTOS("20A").Total = dblTotalVac

                        ' The computed 20A is fully taxed and added whole to PGR1, just like a
                        ' captured one.
                        mCONCEPTOS("PGR1").Total += dblTotalVac
                        mCONCEPTOS("20A").Exento = 0
                        mCONCEPTOS("20A").Gravado = mCONCEPTOS("20A").Total - mCONCEPTOS("20A").Exento

                        'OBTENER LA PRIMA VACACIONAL
                        If mCONCEPTOS("21").Capturado Then
                            ' A captured 21 is priced in this order. A nonzero Cap1 is days at
                            ' SueldoDiario times f_pvaca percent. Otherwise Cap2 is a percentage
                            ' applied to the proportional days at SueldoDiario. Otherwise Cap3 is
                            ' a ready amount. With all three zero, Total stays as it was.
                            If Not mCONCEPTOS("21").Cap1 = 0 Then
                                mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                mCONCEPTOS("21").Cap2 = mTRABAJADOR.f_pvaca
                            Else
                                If Not mCONCEPTOS("21").Cap2 = 0 Then
                                    mCONCEPTOS("21").Total = lproporcional * mTRABAJADOR.SueldoDiario * (mCONCEPTOS("21").Cap2 / 100)
                                Else
                                    If Not mCONCEPTOS("21").Cap3 = 0 Then
                                        mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap3
                                    End If
                                End If
                            End If
                        Else
                            ' When 21 is not captured, it follows the proportional days at f_pvaca
                            ' percent, and Cap1 and Cap2 record the inputs. Example: 4.8 days at
                            ' 300 and 25 percent give 360.
                            mCONCEPTOS("21").Cap1 = lproporcional
                            mCONCEPTOS("21").Cap2 = mTRABAJADOR.f_pvaca
                            'INICIO INC1311
                            mCONCEPTOS("21").Total = lproporcional * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)

                        End If

                    End If
                End If

                ' The exempt split for 21 runs whenever its Total is positive, whichever branch
                ' set it. The cap is 15 times UMA_Diario or SalarioMinimoDf, chosen by 21's
                ' Exento_UMA flag.
                If mCONCEPTOS("21").Total > 0 Then

                    Dim dblLimiteExento As Double

                    dblLimiteExento = IIf(mCONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                    If Not mANUALES Is Nothing Then
                        Dim objConcepExento As CLS_CONCEPTO
                        Dim dblExcedente As Double = 0
                        objConcepExento = mANUALES("EX21")

                        ' With annual totals, the cap still available is the full cap at year
                        ' start. Otherwise it is the cap less EX21 already accumulated this year,
                        ' floored at zero. Example: a cap of 3000 with 2800 already used leaves
                        ' 200, so a Total of 360 gives 200 exempt and 160 added to PGR1.
                        If mPERIODO.IsAnioInicio Then
                            dblExcedente = dblLimiteExento
                        Else
                            dblExcedente = dblLimiteExento - objConcepExento.AcumuladoAnual
                        End If

                        If dblExcedente < 0 Then dblExcedente = 0
                        ' The test is strictly greater. When the remaining cap equals Total, the
                        ' else branch runs and gives the same split with a zero taxed part.
                        If dblExcedente > mCONCEPTOS("21").Total Then
                            mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                            mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                        Else
                            mCONCEPTOS("EX21").Total = dblExcedente
                            mCONCEPTOS("PGR1").Total += mCONCEPTOS("21").Total - dblExcedente
                            mCONCEPTOS("21").Exento = dblExcedente
                            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                        End If
                    Else
                        ' Without annual totals the cap is applied directly. Example: cap 3000 and
                        ' Total 3600 give 3000 exempt and 600 added to PGR1.
                        If mCONCEPTOS("21").Total > dblLimiteExento Then
                            mCONCEPTOS("EX21").Total = dblLimiteExento
                            mCONCEPTOS("PGR1").Total += mCONCEPTOS("21").Total - dblLimiteExento
                            mCONCEPTOS("21").Exento = dblLimiteExento
                            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                        Else
                            mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                            mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                        End If
                    End If


                End If

            End With '#####
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Prices the leftover vacation balance as concept 20B at SueldoDiario, fully taxed. The
    ''' balance comes from a captured Cap1, or, when PagaVac is "SI", from the first
    ''' gdtVACACIONESSALDOS row for the worker; otherwise it is zero. Unlike most earnings in this
    ''' class, nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mFINIQUITO As CLS_FINIQUITO)

        Try

            With mFINIQUITO

                'LIQUIDACION VACACIONES

                Dim dblSaldoVac As Integer = 0
                ' These locals, like dblSaldoVac above, are Integers despite their prefixes. A
                ' captured fractional Cap1 or a fractional SALDO column is therefore rounded to
                ' whole days on assignment, with halves going to the even number.
                Dim dblPrestacionVac As Integer = 0
                Dim dblDuracionVac As Integer = 0

                If mCONCEPTOS("20B").Capturado Then
                    dblSaldoVac = mCONCEPTOS("20B").Cap1

                Else
                    If .PagaVac = "SI" Then
                        Dim drs() As DataRow
                        ' Only the first matching row is used. With no matching row, all three
                        ' values stay 0 and 20B prices to zero.
                        drs = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & .ClaveTrabajador & "'")

                        If drs.Length > 0 Then
                            dblSaldoVac = drs(0)("SALDO")
                            dblPrestacionVac = drs(0)("PRESTACION")
                            dblDuracionVac = drs(0)("DURACION")

                            mCONCEPTOS("20B").Cap1 = dblSaldoVac
                            mCONCEPTOS("20B").Cap2 = dblPrestacionVac
                            mCONCEPTOS("20B").Cap3 = dblDuracionVac

                        End If
                    End If
                End If

                ' Cap1 to Cap3 are always written back. A captured 20B therefore loses any Cap2
                ' and Cap3 it had, and keeps Cap1 only in its rounded form.
                mCONCEPTOS("20B").Cap1 = dblSaldoVac
                mCONCEPTOS("20B").Cap2 = dblPrestacionVac
                mCONCEPTOS("20B").Cap3 = dblDuracionVac


                ' Example: a balance of 7 days at SueldoDiario 300 gives 2100, all of it Gravado.
                mCONCEPTOS("20B").Total = dblSaldoVac * mTRABAJADOR.SueldoDiario
                mCONCEPTOS("20B").Exento = 0
                mCONCEPTOS("20B").Gravado = mCONCEPTOS("20B").Total


            End With '#####
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 21 again after p_20A_VacacionesProporcion has run. When 21 is captured, its
    ''' value comes from the capture and the whole 15-times-base cap applies, regardless of amounts
    ''' exempted earlier in the year. When 21 is not captured, and ClaveFiniquito is not "EXTRA",
    ''' the proportional routine recomputes it from 20A.Cap1. Neither path adds a taxed part to
    ''' PGR1.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                              , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            'COMPROBAR QUE VACACIONES CAPTURADAS ESTEN A LA FECHA DEL FINIQUITO

            If mCONCEPTOS("21").Capturado Then
                ' Captured values are read in the order Cap3, Cap1, Cap2, which differs from the
                ' order p_20A uses. Example: Cap2 = 25 with concept 20 at 1000 and 20A at 1440
                ' gives (1000 + 1440) * 0.25 = 610.
                If mCONCEPTOS("21").Cap1 = 0 And mCONCEPTOS("21").Cap2 = 0 And mCONCEPTOS("21").Cap3 = 0 Then
                    mCONCEPTOS("21").Total = 0
                    mCONCEPTOS("21").Cap2 = 0
                ElseIf Not mCONCEPTOS("21").Cap3 = 0 Then
                    mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap3
                ElseIf Not mCONCEPTOS("21").Cap1 = 0 Then
                    mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    mCONCEPTOS("21").Cap2 = mTRABAJADOR.f_pvaca
                ElseIf Not mCONCEPTOS("21").Cap2 = 0 Then
                    mCONCEPTOS("21").Total = (mCONCEPTOS("20").Total + mCONCEPTOS("20A").Total) * (mCONCEPTOS("21").Cap2 / 100)
                End If

                Dim dblLimiteExento As Double

                ' The cap is 15 times the base chosen by Exento_UMA. No annual accumulation is
                ' consulted on this captured path.
                dblLimiteExento = IIf(mCONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                If mCONCEPTOS("21").Total > dblLimiteExento Then
                    mCONCEPTOS("EX21").Total = dblLimiteExento
                    mCONCEPTOS("21").Exento = dblLimiteExento
                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                Else
                    mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                    mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                End If

            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then
                    If mCONCEPTOS("21").Capturado Then
                        mCONCEPTOS("21").Cap2 = mTRABAJADOR.f_pvaca
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    Else
                        ' The proportional routine overwrites 21 and EX21 completely. When
                        ' ClaveFiniquito is "EXTRA" and 21 is not captured, the values p_20A left
                        ' are kept.
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                End If
            End If

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 21 as f_pvaca percent of the proportional vacation, then splits it against
    ''' a cap of 15 times the base. When annual totals are supplied, that cap is reduced by EX21
    ''' already exempted this year. Total, Cap1 to Cap3, Exento, Gravado and EX21 are all rewritten.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                            ByVal mPERIODO As CLS_PERIODO,
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim iLimiteExentoAgui As Double
            Dim exentoDif As Double
            Dim objConcepExento As CLS_CONCEPTO

            iLimiteExentoAgui = IIf(mCONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            'SI LA VACACION PROPORCIONAL TIENE ALGUN DIA CON FRACCION LA PRIMA VACACIONAL LA TOMA SIEMPRE AL 100 %
            Dim LiqProporcionalVac As Double

            ' 20A.Cap1 holds the proportional days that p_20A_VacacionesProporcion stored, so that
            ' routine has to run first or this reads a stale value.
            LiqProporcionalVac = mCONCEPTOS("20A").Cap1

            ' When the days are nonzero, they are priced at SueldoDiario and f_pvaca percent is
            ' taken, with the days kept in Cap1. When they are zero, f_pvaca percent of 20.Total
            ' plus 20A.Total is taken, and that base is kept in Cap3. Example: 4.8 days at
            ' SueldoDiario 300 and f_pvaca 25 give 360.
            If Not LiqProporcionalVac = 0 Then
                mCONCEPTOS("21").Total = LiqProporcionalVac * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                mCONCEPTOS("21").Cap1 = LiqProporcionalVac
                mCONCEPTOS("21").Cap2 = mTRABAJADOR.f_pvaca
                mCONCEPTOS("21").Cap3 = 0
            Else
                mCONCEPTOS("21").Total = (mCONCEPTOS("20").Total + mCONCEPTOS("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                mCONCEPTOS("21").Cap1 = 0
                mCONCEPTOS("21").Cap2 = mTRABAJADOR.f_pvaca
                mCONCEPTOS("21").Cap3 = mCONCEPTOS("20").Total + mCONCEPTOS("20A").Total
            End If


            'REVISAR ACUMULADOS POR LIMITE EXENTO
            '>----------------------------------------------------------------------------
            If Not mCONCEPTOSANUALES Is Nothing Then
                objConcepExento = mCONCEPTOSANUALES("EX21")

                ' At year start the whole cap is available. Later in the year it is the cap less
                ' EX21 already accumulated, floored at zero. Example: a cap of 3000 with 2500 used
                ' leaves 500, so a Total of 800 gives 500 exempt and 300 taxed.
                If mPERIODO.IsAnioInicio Then
                    exentoDif = iLimiteExentoAgui
                Else
                    exentoDif = iLimiteExentoAgui - objConcepExento.AcumuladoAnual
                End If

                If exentoDif < 0 Then
                    exentoDif = 0
                End If

                ' There are three cases: a remaining cap larger than Total makes it all exempt; a
                ' positive but smaller cap is exempt in full and the rest is taxed; a zero cap
                ' makes everything taxed.
                If exentoDif > mCONCEPTOS("21").Total Then
                    mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                    mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                Else
                    If exentoDif > 0 Then
                        mCONCEPTOS("EX21").Total = exentoDif
                        mCONCEPTOS("21").Exento = exentoDif
                        mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                    Else
                        mCONCEPTOS("EX21").Total = 0
                        mCONCEPTOS("21").Exento = 0
                        mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                    End If
                End If

            Else

                ' Without annual totals the cap is applied directly. Example: cap 3000 and Total
                ' 360 make all 360 exempt.
                If mCONCEPTOS("21").Total > iLimiteExentoAgui And mCONCEPTOS("21").Total > 0 Then
                    mCONCEPTOS("EX21").Total = iLimiteExentoAgui
                    mCONCEPTOS("21").Exento = iLimiteExentoAgui
                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                Else
                    mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                    mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                End If
            End If

            '<----------------------------------------------------------------------------
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 30 as a share of the yearly PrestacionAguinaldo days, in proportion to the
    ''' days elapsed in the year of FechaBaja, or takes it from a capture. It then splits the result
    ''' against a cap of 30 times the base less EX30 already exempted this year. mANUALES is indexed
    ''' here without a Nothing check, so this routine needs annual totals.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            With mTRABAJADOR

                If mCONCEPTOS("30").Capturado Then
                    ' The captured order is Cap1 as days at SueldoDiario, then Cap2 as an amount,
                    ' otherwise zero. Cap3 is not read.
                    If Not mCONCEPTOS("30").Cap1 = 0 Then
                        mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * .SueldoDiario
                    Else
                        If Not mCONCEPTOS("30").Cap2 = 0 Then
                            mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                        Else
                            mCONCEPTOS("30").Total = 0
                        End If
                    End If

                Else
                    ' When ClaveFiniquito is "EXTRA" and nothing is captured, Total keeps its
                    ' previous value, but the exempt split below still runs on it.
                    If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then

                        ' January 1 of the termination year; the 01/01 form reads the same
                        ' under either day/month order.
                        Dim mFechaAntIni As Date = "01" + "/" + "01" + "/" + mFINIQUITO.FechaBaja.Year.ToString

                        ' The empty Then branch means FechaIngreso replaces January 1 only when it
                        ' falls on or after it. This is the same rule p_20A_VacacionesProporcion
                        ' uses.
                        If mFINIQUITO.FechaIngreso < mFechaAntIni Then
                        Else
                            mFechaAntIni = mFINIQUITO.FechaIngreso
                        End If


                        Dim lAusentismos As DataTable
                        Dim intAusTotales As Integer = 0
                        Dim intIncTotales As Integer = 0
                        lAusentismos = .GetAusentismos
                        ' Only absence rows of types F, P, X and S reduce the days. With no
                        ' absence table, nothing is deducted.
                        If Not lAusentismos Is Nothing Then
                            Dim sFiltraMov As String

                            sFiltraMov = "(fecha_ausentismo>=#" & Format(mFechaAntIni, "MM/dd/yyyy") & "#) AND " & _
                                         "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                         "(tipo_ausentismo IN ('F','P','X','S'))"

                            Dim dRows() As DataRow

                            dRows = lAusentismos.Select(sFiltraMov)
                            intAusTotales = dRows.Length
                        End If

                        'INICIO INC1548 - rescindidos pagan incapacidades
                        If Not gdtINCAPACIDADES Is Nothing Then
                            Dim sFiltraMov As String

                            sFiltraMov = "(CLAVE_TRABAJADOR = '" & .Clave & "') and " &
                                            "(fecha>='" & Format(mFechaAntIni, "dd/MM/yyyy") & "' and " &
                                            "fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"

                            Dim filas() As DataRow
                            filas = gdtINCAPACIDADES.Select(sFiltraMov)
                            intIncTotales = filas.Length

                        End If
                        'FIN INC1548 - rescindidos pagan incapacidades

                        Dim intDiasAgui As Integer
                        Dim dblCostoDiaAgui, dblProporcional, dblTotalAgui As Double

                        ' The day count runs inclusively from the start to FechaBaja. Example:
                        ' January 1 to March 31 of a non-leap year gives 90 days; with 15 days of
                        ' PrestacionAguinaldo that is 15 / 365 * 90 ≈ 3.70 days, or about 1109.59
                        ' at SueldoDiario 300.
                        intDiasAgui = (DateDiff(DateInterval.Day, _
                                            mFechaAntIni, _
                                            mFINIQUITO.FechaBaja, _
                                            FirstDayOfWeek.Sunday, _
                                            FirstWeekOfYear.Jan1) + 1)

                        intDiasAgui -= intAusTotales

                        dblCostoDiaAgui = (.PrestacionAguinaldo / 365)

                        dblProporcional = (dblCostoDiaAgui * intDiasAgui)
                        dblTotalAgui = dblProporcional * .SueldoDiario

                        ' Cap1 keeps the fractional days and Total their price. This routine adds
                        ' nothing to PGR1.
                        mCONCEPTOS("30").Cap1 = dblCostoDiaAgui * intDiasAgui
                        mCONCEPTOS("30").Total = dblTotalAgui

                    End If

                End If

                'GRAVADA EXENTO

                Dim dblExcentoAg, dblExentoAcum, dblExentoToAgui As Double

                ' The cap is 30 times UMA_Diario or SalarioMinimoDf, chosen by Exento_UMA, less
                ' EX30's annual accumulation, floored at zero. Unlike the concept 21 routines,
                ' IsAnioInicio is not consulted here.
                dblExcentoAg = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                dblExentoToAgui = dblExcentoAg

                dblExentoAcum = mANUALES("EX30").AcumuladoAnual

                dblExentoToAgui -= dblExentoAcum

                dblExentoToAgui = IIf(dblExentoToAgui < 0, 0, dblExentoToAgui)

                ' Example: with a remaining cap of 6000, a Total of 8000 gives 6000 exempt and
                ' 2000 taxed, and a Total of 1109.59 is wholly exempt. A remaining cap of zero
                ' makes the whole Total taxed.
                If mCONCEPTOS("30").Total > dblExentoToAgui And dblExentoToAgui > 0 Then
                    mCONCEPTOS("EX30").Total = dblExentoToAgui
                    mCONCEPTOS("30").Exento = dblExentoToAgui
                    mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
                ElseIf mCONCEPTOS("30").Total <= dblExentoToAgui And dblExentoToAgui > 0 Then
                    mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                    mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                    mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
                ElseIf dblExentoToAgui = 0 Then 'INICIO INC1233
                    mCONCEPTOS("EX30").Total = 0
                    mCONCEPTOS("30").Exento = 0
                    mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
                End If 'FINC INC1233


            End With '#####
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets the day count and amount of concept 32. A capture, when ClaveFiniquito is not "F05", is
    ''' read as days in Cap1 or as amounts in Cap2 and Cap3. Otherwise the first nonzero value among
    ''' the settlement's AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias and AntiguedadDias
    ''' decides it. Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)


        'GRAVADA
        'GRAVADA EXENTO (3)

        Try

            With mCONCEPTOS("32")

                ' With "F05", even a captured concept goes to the computed path, and that path
                ' uses .Cap3 as the daily rate in place of SueldoDiario.
                If .Capturado And Not mFINIQUITO.ClaveFiniquito = "F05" Then

                    If Not .Cap1 = 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If Not .Cap2 = 0 Then
                            .Total = .Cap2
                        Else
                            If Not .Cap3 = 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If

                Else
                    'IF AQUI PARA CREAR EL CONCEPTO PARA LIQUIDACIONES DESDE LA NOMINA SIN LA OPCION DE FINIQUITO
                    If Not mFINIQUITO.ClaveFiniquito = "F05" Then

                        ' AntiguedadMonto is an amount, so Cap1 is derived back as days by
                        ' dividing by SueldoDiario. Months count as 30 days each. Example:
                        ' IndemnizacionMeses 3 at SueldoDiario 300 gives Cap1 90 and Total 27000.
                        ' If all four values are zero, concept 32 keeps its previous values.
                        If Not mFINIQUITO.AntiguedadMonto = 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf Not mFINIQUITO.IndemnizacionMeses = 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        ElseIf Not mFINIQUITO.IndeminizacionDias = 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf Not mFINIQUITO.AntiguedadDias = 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If

                    Else
                        If Not mFINIQUITO.AntiguedadMonto = 0 Then
                            ' The same order as above applies, but priced at .Cap3. Example:
                            ' IndeminizacionDias 20 with Cap3 350 gives Cap1 20 and Total 7000.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf Not mFINIQUITO.IndemnizacionMeses = 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3
                        ElseIf Not mFINIQUITO.IndeminizacionDias = 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                        ElseIf Not mFINIQUITO.AntiguedadDias = 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * .Cap3
                        End If

                    End If

                End If

            End With '########

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 32A, adds all of it to PGR3 and marks it fully taxed, with Exento 0.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            Dim dblSalarioUMA As Double
            'DIAS DE SALARIO

            dblSalarioUMA = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


            If mCONCEPTOS("32A").Capturado Then

                ' A captured Cap1 is taken as the amount itself, not as days. Cap2 is the
                ' fallback, and Cap3 is ignored.
                If Not mCONCEPTOS("32A").Cap1 = 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap1
                Else
                    If Not mCONCEPTOS("32A").Cap2 = 0 Then
                        mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                    Else
                        mCONCEPTOS("32A").Total = 0
                    End If
                End If

            Else

                ' The two 365s cancel, so Cap1 is AntiguedadDias times Antiguedad, and Total
                ' prices that at SueldoDiario. Example: AntiguedadDias 20 and Antiguedad 5 give
                ' 100 days, or 30000 at 300.
                mCONCEPTOS("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)

            End If

            'GRAVADO
            mCONCEPTOS("PGR3").Total += mCONCEPTOS("32A").Total

            'EXENTO
            mCONCEPTOS("32A").Exento = 0
            'GRAVADO
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento


            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Concept 32B is set only from a capture, with Cap1 becoming Total. Without a capture it is
    ''' left untouched. No exempt or taxed split is written.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS("32B")

                If .Capturado Then .Total = .Cap1

            End With '########
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 33 at a daily rate capped at twice the base, where the base is UMA_Diario
    ''' when AplicaUma is "SI" and SalarioMinimoDf otherwise. Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            'GRAVADA

            Dim dblSalarioUMA As Double


            'GRAVADO EXCEDENTE 

            dblSalarioUMA = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


            With mCONCEPTOS("33")
                If .Capturado Then

                    ' A captured Cap1 is a number of days priced at the capped rate. Example: base
                    ' 200 and SueldoDiario 500 give a rate of 400, so Cap1 12 gives 4800. A
                    ' SueldoDiario of 350 is under 400 and is used as it is.
                    If Not .Cap1 = 0 Then
                        'EXENTO
                        If mTRABAJADOR.SueldoDiario > (dblSalarioUMA * 2) Then
                            .Total = .Cap1 * (dblSalarioUMA * 2)
                        Else
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        End If


                    Else
                        If Not .Cap2 = 0 Then
                            .Total = .Cap2
                        Else
                            .Total = 0
                        End If
                    End If
                Else
                    ' The amount is computed only when Antiguedad is at least 15; below that, the
                    ' concept keeps its previous values. Total is the rate times PrimaAntiguedad
                    ' times Antiguedad. Example: 400 * 12 * 16 = 76800.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        If mTRABAJADOR.SueldoDiario > (dblSalarioUMA * 2) Then
                            .Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Total = ((dblSalarioUMA * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad)
                        Else
                            .Cap1 = mFINIQUITO.PrimaAntiguedad
                            'EXENTO
                            .Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                        End If
                    End If
                End If

            End With '########
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 40 as a factor times SueldoDiario times the paid days, or takes a capture,
    ''' and marks it fully taxed without adding anything to PGR1.
    ''' </summary>
    Public Function p_40_PremioPuntualidad_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            'GRAVADO LIMITE

            Dim dblIngDiarioPTORD, dblTotalPTORD, dblPorcPremioPTORD As Double
            Dim dblSalarioUMA As Double
            Dim dblDiasPago As Double
            Dim dbldiasAplico As Integer


            dblSalarioUMA = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            'GRAVADO EXCEDENTE

            With mCONCEPTOS("40")

                ' Periods whose Categoria starts with "Q" allow up to 15 paid days; all other
                ' periods allow 6.
                dbldiasAplico = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)



                ' The factor is PremioPuntualidadCp when the trimmed CategoriaFactor is "C", and
                ' PremioPuntualidadSp otherwise. It is used as a plain multiplier and is not
                ' divided by 100.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    dblPorcPremioPTORD = gPARAMS02.PremioPuntualidadCp
                Else
                    dblPorcPremioPTORD = gPARAMS02.PremioPuntualidadSp
                End If

                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1

                    Else
                        If Not .Cap2 = 0 Then
                            .Total = .Cap2
                        Else
                            If Not .Cap3 = 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else


                    ' The paid days are these day concepts plus 20.Cap1. They are capped before
                    ' the absence concepts are subtracted, then floored at zero. Example: in
                    ' category "Q", a sum of 16 is capped to 15, and 2 DINCAP days leave 13; at
                    ' SueldoDiario 300 and a factor of 0.1 the Total is 390.
                    dblDiasPago = mCONCEPTOS("DVIG").Total + mCONCEPTOS("20").Cap1 + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DIASZ").Total + mCONCEPTOS("SEPD").Total

                    dblDiasPago = IIf(dblDiasPago > dbldiasAplico, dbldiasAplico, dblDiasPago)


                    dblDiasPago -= mCONCEPTOS("DINCAP").Total
                    dblDiasPago -= mCONCEPTOS("DIASJ").Total
                    dblDiasPago -= mCONCEPTOS("DIASR").Total
                    dblDiasPago -= mCONCEPTOS("DIASS").Total
                    dblDiasPago -= mCONCEPTOS("DIASX").Total

                    dblDiasPago = IIf(dblDiasPago < 0, 0, dblDiasPago)

                    dblIngDiarioPTORD = mTRABAJADOR.SueldoDiario * dblDiasPago

                    dblTotalPTORD = dblIngDiarioPTORD * dblPorcPremioPTORD

                    .Total = dblTotalPTORD

                    ' Any DIASF or DIASS day cancels the whole amount, even though DIASS days were
                    ' already subtracted above.
                    If mCONCEPTOS("DIASF").Total + mCONCEPTOS("DIASS").Total > 0 Then .Total = 0


                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With '########

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad_fin : " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Has the same structure as p_40_PremioPuntualidad_fin, but the amount is priced on the daily
    ''' base, UMA_Diario when AplicaUma is "SI" and SalarioMinimoDf otherwise, rather than on
    ''' SueldoDiario. There is no DIASF/DIASS cancellation, and the result is fully taxed without
    ''' adding to PGR1.
    ''' </summary>
    Public Function p_41_PremioAsistencia_Fin(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim dblSalarioUMA, dblDiasPago, dblIngDiarioASI As Double
            Dim dbldiasAplico As Integer


            'CAMBIO PARA LOS TRABAJADORES QUE NO CALIFICAN PARA DESPENSA
            dblSalarioUMA = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            'GRAVADO EXCEDENTE

            With mCONCEPTOS("41")

                dbldiasAplico = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)

                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    Else
                        If Not .Cap2 = 0 Then
                            .Total = .Cap2
                        Else
                            If Not .Cap3 = 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else


                    ' Paid days are counted and capped exactly as in p_40. Example: 13 paid days
                    ' with a base of 200 and PremioAsistenciaSp 0.1 give 260.
                    dblDiasPago = mCONCEPTOS("DVIG").Total + mCONCEPTOS("20").Cap1 + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DIASZ").Total + mCONCEPTOS("SEPD").Total
                    dblDiasPago = IIf(dblDiasPago > dbldiasAplico, dbldiasAplico, dblDiasPago)

                    dblDiasPago -= mCONCEPTOS("DINCAP").Total
                    dblDiasPago -= mCONCEPTOS("DIASJ").Total
                    dblDiasPago -= mCONCEPTOS("DIASR").Total
                    dblDiasPago -= mCONCEPTOS("DIASS").Total
                    dblDiasPago -= mCONCEPTOS("DIASX").Total

                    dblDiasPago = IIf(dblDiasPago < 0, 0, dblDiasPago)

                    dblIngDiarioASI = dblSalarioUMA * dblDiasPago
                    ' The factor is PremioAsistenciaCp when the trimmed CategoriaFactor is "C",
                    ' and PremioAsistenciaSp otherwise.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Total = dblIngDiarioASI * gPARAMS02.PremioAsistenciaCp
                    Else
                        .Total = dblIngDiarioASI * gPARAMS02.PremioAsistenciaSp
                    End If
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With '########
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia_Fin : " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 44 as fully exempt and writes its exempt amount into EX44, replacing what EX44
    ''' held. p_44A_LiquidacionFondoAhorroEmpresa then adds to EX44, so this routine has to run
    ''' first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("44")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    mCONCEPTOS("EX44").Total = .Exento
                Else
                    ' When not captured, Total and Exento start from the 54 balance and then add
                    ' concept 42's Total. Example: a balance of 5000 and concept 42 at 200 give
                    ' 5200. Without a 54 balance, concept 42 is added onto whatever Total and
                    ' Exento held before.
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total

                    mCONCEPTOS("EX44").Total = .Exento
                End If

            End With

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Mirrors p_44 for concept 44A and the 54A balance. EX44 is increased rather than replaced, so
    ''' after both routines it holds the sum of the two exempt amounts. Concept 42's Total is added
    ''' here too, so it counts once in each of 44 and 44A.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("44A")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    mCONCEPTOS("EX44").Total += .Exento
                Else
                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total

                    mCONCEPTOS("EX44").Total += .Exento
                End If

            End With

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45 against a cap prorated by paid days, and records the exempt part in EX49
    ''' and on concept 49. Nothing changes when the paid days are zero or less. On the computed path
    ''' Total never exceeds the cap, so only a captured amount can produce a taxed part.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Declared outside the Try so that the error message can show the worker's Clave.
        Dim mTRABAJADORFIN As CLS_TRABAJADORc

        Try

            With mPERIODO
                mTRABAJADORFIN = mTRABAJADOR

                Dim dblDiasPago As Double
                Dim NumDiasPeriodo As Integer
                Dim dblExcedenteDesp, dblTopreDesp As Double
                Dim dblNoFalta As Double
                Dim dblAcumDespensa As Double


                ' The paid days are these four concepts less nine absence-type concepts. There is
                ' no cap and no floor; a non-positive result skips the whole routine.
                dblDiasPago = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DFXV").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASC").Total

                dblDiasPago -= mCONCEPTOS("DINCAP").Total
                dblDiasPago -= mCONCEPTOS("DIASF").Total
                dblDiasPago -= mCONCEPTOS("DIASJ").Total
                dblDiasPago -= mCONCEPTOS("DIASM").Total
                dblDiasPago -= mCONCEPTOS("DIAST").Total
                dblDiasPago -= mCONCEPTOS("DIASP").Total
                dblDiasPago -= mCONCEPTOS("DIASR").Total
                dblDiasPago -= mCONCEPTOS("DIASS").Total
                dblDiasPago -= mCONCEPTOS("DIASX").Total

                If dblDiasPago > 0 Then

                    ' The cap is prorated by the calendar days of the month of FechaInicial, not
                    ' by the length of the period.
                    NumDiasPeriodo = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                    dblExcedenteDesp = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The monthly cap is the base times 30.4, rounded to a whole number: fractions
                    ' above one half round up and exactly one half rounds down. It is then
                    ' prorated and rounded the same way. Example: a base of 200 gives 6080; in a
                    ' 31-day month with 15 paid days, 6080 / 31 * 15 = 2941.94, rounded to 2942.
                    dblTopreDesp = dblExcedenteDesp * 30.4

                    If (dblTopreDesp - Decimal.Truncate(dblTopreDesp)) > 0.5 Then
                        dblTopreDesp = Decimal.Add(Decimal.Truncate(dblTopreDesp), 1)
                    Else
                        dblTopreDesp = Decimal.Truncate(dblTopreDesp)
                    End If

                    dblTopreDesp = (dblTopreDesp / NumDiasPeriodo) * dblDiasPago

                    If (dblTopreDesp - Decimal.Truncate(dblTopreDesp)) > 0.5 Then
                        dblTopreDesp = Decimal.Add(Decimal.Truncate(dblTopreDesp), 1)
                    Else
                        dblTopreDesp = Decimal.Truncate(dblTopreDesp)
                    End If

                    ' A capture, or any nonzero Cap1, makes Cap1 the Total. The exempt part is the
                    ' lower of Total and the cap, and the rest is taxed. Example: Cap1 3000 with a
                    ' cap of 2942 gives 2942 exempt and 58 taxed.
                    If mCONCEPTOS("45").Capturado Or Not mCONCEPTOS("45").Cap1 = 0 Then

                        mCONCEPTOS("45").Total = mCONCEPTOS("45").Cap1
                        'Monto de gravados
                        dblAcumDespensa = IIf(mCONCEPTOS("45").Total <= dblTopreDesp, mCONCEPTOS("45").Total, dblTopreDesp)

                        mCONCEPTOS("45").Exento = dblAcumDespensa
                        mCONCEPTOS("45").Gravado = mCONCEPTOS("45").Total - dblAcumDespensa

                        'EX49
                        mCONCEPTOS("EX49").Total = dblAcumDespensa
                        mCONCEPTOS("49").Exento = dblAcumDespensa
                        ' 49.Gravado is computed from concept 49's own Total, which this routine
                        ' does not set.
                        mCONCEPTOS("49").Gravado = mCONCEPTOS("49").Total - mCONCEPTOS("49").Exento

                    Else

                        dblNoFalta = 0
                        mCONCEPTOS("45").Total = 0
                        Dim dblImpMonto As Double = 0
                        'MONTO DE LA DESPENSA
                        If Mid(mTRABAJADORFIN.TipoTrabajador.Trim, 1, 1) = "S" Then
                            dblImpMonto = gPARAMS02.ValesDespensaSp
                        Else
                            dblImpMonto = gPARAMS02.ValesDespensaCp
                        End If
                        dblNoFalta = mTRABAJADORFIN.SueldoDiario * dblDiasPago * dblImpMonto

                        If (dblNoFalta - Decimal.Truncate(dblNoFalta)) > 0.5 Then
                            dblNoFalta = Decimal.Add(Decimal.Truncate(dblNoFalta), 1)
                        Else
                            dblNoFalta = Decimal.Truncate(dblNoFalta)
                        End If

                        ' Capping Total at the cap means the exempt part below always equals Total
                        ' here, leaving 45.Gravado at zero. In the example, 450 stays under 2942
                        ' and is fully exempt.
                        If dblNoFalta > dblTopreDesp Then dblNoFalta = dblTopreDesp

                        mCONCEPTOS("45").Total = dblNoFalta

                        'Monto de gravados
                        dblAcumDespensa = IIf(mCONCEPTOS("45").Total <= dblTopreDesp, mCONCEPTOS("45").Total, dblTopreDesp)

                        mCONCEPTOS("45").Exento = dblAcumDespensa
                        mCONCEPTOS("45").Gravado = mCONCEPTOS("45").Total - dblAcumDespensa


                        'EX49
                        mCONCEPTOS("EX49").Total = dblAcumDespensa
                        mCONCEPTOS("49").Exento = dblAcumDespensa
                        mCONCEPTOS("49").Gravado = mCONCEPTOS("49").Total - mCONCEPTOS("49").Exento

                    End If


                End If

                Return Nothing
            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADORFIN.Clave.Trim & "): " & ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 49Y. A capture gives the first nonzero of Cap1, Cap2 and Cap3, or zero.
    ''' Otherwise Total is the 64 balance when one exists, and is left as it was when none does. No
    ''' exempt or taxed split is written.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("49Y")

                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    If Not mSALDOS("64") Is Nothing Then
                        .Total = mSALDOS("64").Saldo
                    End If
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 49Z only from a capture, taking the first nonzero of Cap1, Cap2 and Cap3, or
    ''' zero. Without a capture, the concept is left untouched.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS("49Z")

                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                End If

            End With


        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
            Return Nothing
        End Try
    End Function

    Public Function p_818_UNIFORME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                If mCONCEPTOS("818").Capturado Then

                    mCONCEPTOS("818").Total = mCONCEPTOS("818").Cap1

                Else
                    ' When not captured, the concept is set only when concept 60 has a nonzero
                    ' annual accumulation. The amount is three days of SueldoDiario, capped at
                    ' 350. Example: SueldoDiario 100 gives 300, and SueldoDiario 150 gives 350.
                    If Not mANUALES("60").AcumuladoAnual = 0 Then
                        mCONCEPTOS("818").Total = IIf(.SueldoDiario * 3 < 350, .SueldoDiario * 3, 350)
                    End If
                End If
            End With

            Return Nothing

        Catch ex As Exception
            MessageBox.Show("p_818_UNIFORME_ : " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Computes IMP1, CRED, 51 and 51A. It projects PGR1 to gPARAMS02.DiasProyecta days, looks up
    ''' rows of the 113 and 115 tables for that projected income, and scales the results back to the
    ''' paid days. Captured IMP1, CRED, 51 and 51A values replace the computed ones through their
    ''' Cap1.
    ''' </summary>
    Public Overridable Function d_51_ISPT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mTRABAJADORFIN As CLS_TRABAJADORc
        Dim mCONCEPTOSFIN As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOFIN As CLS_PERIODO
        Dim mMANUALESFIN As CLS_COLLECTION_CONCEPTOS
        Try

            mTRABAJADORFIN = mTRABAJADOR
            mCONCEPTOSFIN = mCONCEPTOS
            mPERIODOFIN = mPERIODO
            mMANUALESFIN = mANUALES

            Dim dblIsr As Double
            Dim perCuota As Double
            Dim diasAcum As Double = gPARAMS02.DiasProyecta

            Dim acumPrePagoAcumAno, acumIngSemanaAcum, ingreso_semanaA_pagar As Double

            ' Paid days are DVIG + DVAC + DPEND of this run. The monthly sum from mANUALES is
            ' added into ingreso_semanaA_pagar, but both branches below replace that value.
            acumPrePagoAcumAno = mCONCEPTOSFIN("DVIG").Total + mCONCEPTOSFIN("DVAC").Total + mCONCEPTOSFIN("DPEND").Total
            acumIngSemanaAcum = mMANUALESFIN("DVIG").AcumuladoMensual + mMANUALESFIN("DVAC").AcumuladoMensual + mMANUALESFIN("DPEND").AcumuladoMensual
            ingreso_semanaA_pagar = acumPrePagoAcumAno + acumIngSemanaAcum


            ' At month end, the income is the month's accumulated PGR1 plus this run's PGR1, with
            ' no projection. Otherwise PGR1 is turned into a daily rate and projected. Example:
            ' PGR1 3000 over 10 paid days with DiasProyecta 30.4 gives 9120; with no paid days the
            ' income is 0.
            If mPERIODOFIN.IsMesFin Then
                'SE PROPORCIONA LA PERCEPCION DEL SALARIO POR EL NUMERO DE DIAS A LA FECHA DE FINIQUITO
                ingreso_semanaA_pagar = mMANUALESFIN("PGR1").AcumuladoMensual + mCONCEPTOSFIN("PGR1").Total
            Else
                If acumPrePagoAcumAno > 0 Then
                    ingreso_semanaA_pagar = (mCONCEPTOSFIN("PGR1").Total / acumPrePagoAcumAno) * diasAcum
                Else
                    ingreso_semanaA_pagar = 0
                End If
            End If


            'CAPTURADA
            If Not mCONCEPTOSFIN("PGR1").Cap1 = 0 Then
                ' A nonzero capture (Cap1, then Cap2, then Cap3) replaces PGR1.Total, and the
                ' income is projected again from it, even at month end.
                mCONCEPTOSFIN("PGR1").Total = mCONCEPTOSFIN("PGR1").Cap1
                ingreso_semanaA_pagar = (mCONCEPTOSFIN("PGR1").Total / acumPrePagoAcumAno) * diasAcum
            ElseIf Not mCONCEPTOSFIN("PGR1").Cap2 = 0 Then
                mCONCEPTOSFIN("PGR1").Total = mCONCEPTOSFIN("PGR1").Cap2
                ingreso_semanaA_pagar = (mCONCEPTOSFIN("PGR1").Total / acumPrePagoAcumAno) * diasAcum
            ElseIf Not mCONCEPTOSFIN("PGR1").Cap3 = 0 Then
                mCONCEPTOSFIN("PGR1").Total = mCONCEPTOSFIN("PGR1").Cap3
                ingreso_semanaA_pagar = (mCONCEPTOSFIN("PGR1").Total / acumPrePagoAcumAno) * diasAcum
            End If

            'OBTENER TABLA DE RANGOS PARA ISR
            ' se obtiene la fila de la tabla de impuestos que aplica
            Dim TablaISPTTasaBruta113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ingreso_semanaA_pagar)
            Dim TablaISPTTasaBruta114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ingreso_semanaA_pagar)
            ' The 115 row is looked up with the same projected income, and only its CuotaFija is
            ' used, as the credit further down.
            Dim TablaISPTTasaBruta115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ingreso_semanaA_pagar)
            ' el limite inferior se resta al ingreso
            Dim limiteInferior As Double = TablaISPTTasaBruta113.LimiteInferior
            ' se obtiene cuota fija
            Dim cuotaFija As Double = TablaISPTTasaBruta113.CuotaFija
            ' se obtiene el exedente y se dividide entre 100 para obtener el porcentaje
            Dim excedente As Double = TablaISPTTasaBruta113.Excedente / 100
            ' (ingreso - limiteInferior) * la diferencia a gravar
            Dim diferencia As Double = (ingreso_semanaA_pagar - limiteInferior)
            ' (diferencia * excedente) + cuota fija = ISR
            dblIsr = (diferencia * excedente) + cuotaFija


            ' The tax is computed on the projected income and scaled back by paid days over
            ' DiasProyecta. Example: an income of 9120 with a row of LimiteInferior 8000,
            ' CuotaFija 500 and Excedente 20 gives 1120 * 0.2 + 500 = 724, so IMP1 = 724 / 30.4 *
            ' 10 ≈ 238.16.
            mCONCEPTOSFIN("IMP1").Total = dblIsr / diasAcum * acumPrePagoAcumAno
            If (mCONCEPTOSFIN("IMP1").Capturado) Then mCONCEPTOSFIN("IMP1").Total = mCONCEPTOSFIN("IMP1").Cap1

            'SUBS
            mCONCEPTOSFIN("SUBS").Total = 0

            'Se obtiene la cuota fija
            perCuota = TablaISPTTasaBruta115.CuotaFija

            'CALCUO LIQUIDO
            Dim CalCred, retdos As Double
            ' CRED is scaled in the same way. A captured CRED replaces it with Cap1 before the
            ' difference is taken.
            CalCred = perCuota / diasAcum * acumPrePagoAcumAno
            mCONCEPTOSFIN("CRED").Total = CalCred
            If (mCONCEPTOSFIN("CRED").Capturado) Then mCONCEPTOSFIN("CRED").Total = mCONCEPTOSFIN("CRED").Cap1


            ' A positive difference goes to 51. A zero or negative difference goes to 51A with its
            ' sign kept, so 51A holds a negative amount. Captures on 51 and 51A then override each
            ' of them independently.
            retdos = mCONCEPTOSFIN("IMP1").Total - mCONCEPTOSFIN("CRED").Total
            'IMPUESTO DEL TRABAJADOR ¿a cargo o a favor?
            If retdos > 0 Then
                mCONCEPTOSFIN("51").Total = retdos
                mCONCEPTOSFIN("51A").Total = 0
            Else
                mCONCEPTOSFIN("51").Total = 0
                mCONCEPTOSFIN("51A").Total = retdos
            End If

            If mCONCEPTOSFIN("51").Capturado Then mCONCEPTOSFIN("51").Total = mCONCEPTOSFIN("51").Cap1
            If mCONCEPTOSFIN("51A").Capturado Then mCONCEPTOSFIN("51A").Total = mCONCEPTOSFIN("51A").Cap1

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_FIN_ (" & mTRABAJADORFIN.Clave.Trim & "): " & ex.Message)
            Return Nothing
        End Try
    End Function

    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN( _
                                          ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            ' Hands the whole tax calculation to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC. This is
            ' the tax routine ProcesarCalculoFiniquito calls, passing the settlement's
            ' AplicaPagoSubs flag.
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 52 from SueldoIntegrado, rates read from dbPORCIMSS and contribution days,
    ''' or takes a capture from Cap1. Five components are summed; each one multiplies a daily salary
    ''' figure by a percentage rate and a day count. The sum lands in 52, or in PCOSM for workers at
    ''' or below SalarioMinimoDf.
    ''' </summary>
    Public Function d_52_Imss_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                       , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim CuotaTrabaj1, CuotaTrabaj2 As Double
        Dim CuotaPatr1, CuotaPatr2, CuotaPatr3 As Double
        Dim dblSBC As Double

        Dim dr() As DataRow
        Dim rcon As DataRow

        Dim cpt As Double
        Dim pdt, crpt As Double
        Dim ivt, cvt As Double
        Dim cvst As Integer
        Dim ivst As Integer

        Dim dblAusRestaCtrab, dblAusRestaCP, dblAusRestaIV, dblAusRestaCPIV, dblAusRestaCtrabCV As Double
        Dim dblSalarioUMA As Double  'Variable para tomar el salario UMA
        Dim ValorUMA As Double
        Dim dblDiasMes, dblDiasCotizados, dblDiaAjuste As Double
        Dim dblAusFaltas As Double
        Dim dblDiasFaltas As Double


        Try

            'VALORES ORIGINALES

            dblSalarioUMA = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ValorUMA = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            dblDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            'OBTENER DIAS ACUMULADOS DE FALTAS PARA RESTAR POR RIESGO DE TRABAJO
            dblAusFaltas = mANUALES("DAUS").AcumuladoMensual - mANUALES("DIASP").AcumuladoMensual
            dblAusFaltas -= mANUALES("DIASM").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual

            'SI LAS FALTAS A PAGAR SON MAS DE 7 DÍAS
            If dblDiasFaltas >= 7 Then
                dblAusFaltas -= 7
            Else
                dblAusFaltas = 0
            End If

            '************************NUEVOS CAMBIOS PARA EL IMSS*********************************
            Dim DblDiasDau As Double = mCONCEPTOS("DAUS").Total
            Dim dblFaltas As Double = dblAusFaltas + DblDiasDau

            dblFaltas = IIf(dblFaltas < 0, 0, dblFaltas)
            '**********************************************************************************

            dblFaltas = 0

            ' Contribution days are the sum of seven day concepts. Every component below removes
            ' DINCAP, DIASM and DIAST from them.
            dblDiasCotizados = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DFXV").Total + mCONCEPTOS("DPXP").Total + mCONCEPTOS("DIASZ").Total

            dblDiaAjuste = 0
            If dblDiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then dblDiaAjuste = 1

            With mCONCEPTOS("52")

                'se cambia a umas y sbc por dias cotizados
                dblAusRestaCtrab = dblDiasCotizados - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
                dblAusRestaCP = dblDiasCotizados - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
                dblAusRestaIV = dblDiasCotizados - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
                ' These two counts also subtract this run's DAUS, so absences reduce only the ivt
                ' and cvt components. Example: 15 contribution days with 1 DINCAP and 2 DAUS give
                ' 14 days for the first three components and 12 for these two.
                dblAusRestaCPIV = dblDiasCotizados - DblDiasDau - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
                dblAusRestaCtrabCV = dblDiasCotizados - DblDiasDau - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)

                If .Capturado Then
                    .Total = .Cap1
                Else

                    'CALCULO IMSS *************************************************************

                    dblSBC = mTRABAJADOR.SueldoIntegrado

                    ' Uses the most recent rate row dated on or before the period start. With no
                    ' row, every rate stays 0 and so does every quota.
                    dr = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    If dr.Length > 0 Then
                        rcon = dr(0)
                        cpt = IIf(Not IsDBNull(rcon("cpt")), rcon("cpt"), 0)
                        pdt = IIf(Not IsDBNull(rcon("pdt")), rcon("pdt"), 0)
                        crpt = IIf(Not IsDBNull(rcon("crpt")), rcon("crpt"), 0)
                        ivt = IIf(Not IsDBNull(rcon("ivt")), rcon("ivt"), 0)
                        cvt = IIf(Not IsDBNull(rcon("cvt")), rcon("cvt"), 0)
                        ' cvst and ivst are Integers, so fractional multipliers stored in the
                        ' table are rounded on assignment.
                        cvst = IIf(Not IsDBNull(rcon("cvst")), rcon("cvst"), 0)
                        ivst = IIf(Not IsDBNull(rcon("ivst")), rcon("ivst"), 0)
                    End If

                    'CUOTA OBRERO PATRONAL FIJA (%CPT)
                    CuotaTrabaj1 = (dblSBC - (dblSalarioUMA * 3)) * (cpt / 100) * dblAusRestaCtrab

                    ' The first component charges only the part of SueldoIntegrado above three
                    ' times the base, and is floored at zero when the salary is below that.
                    ' Example: base 100, SueldoIntegrado 400, rate 0.4 and 15 days give (400 -
                    ' 300) * 0.004 * 15 = 6.
                    If CuotaTrabaj1 < 0 Then
                        CuotaTrabaj1 = 0
                    End If

                    ' These two components apply their rates to the whole SueldoIntegrado, with no
                    ' ceiling.
                    CuotaPatr1 = dblSBC * (pdt / 100) * dblAusRestaCP
                    CuotaPatr3 = dblSBC * (crpt / 100) * dblAusRestaIV

                    ' For the ivt and cvt components, the salary is capped at ivst or cvst times
                    ' the base. Example: base 100 and ivst 25 give a ceiling of 2500, so a
                    ' SueldoIntegrado of 3000 is charged as 2500.
                    If mTRABAJADOR.SueldoIntegrado >= (ivst * dblSalarioUMA) Then
                        CuotaPatr2 = (dblSalarioUMA * ivst) * (ivt / 100) * dblAusRestaCPIV
                    Else
                        CuotaPatr2 = mTRABAJADOR.SueldoIntegrado * (ivt / 100) * dblAusRestaCPIV
                    End If

                    If mTRABAJADOR.SueldoIntegrado >= (cvst * dblSalarioUMA) Then
                        CuotaTrabaj2 = (dblSalarioUMA * cvst) * (cvt / 100) * dblAusRestaCtrabCV
                    Else
                        CuotaTrabaj2 = (mTRABAJADOR.SueldoIntegrado * (cvt / 100) * dblAusRestaCtrabCV)
                    End If

                    If CuotaTrabaj1 < 0 Then
                        CuotaTrabaj1 = 0
                    End If

                    ' At or below SalarioMinimoDf, the sum goes to PCOSM and 52 is zeroed. Above
                    ' it, the sum goes to 52 and 52A is cleared. PCOSM is not cleared in the
                    ' second case, and 52A is not cleared in the first.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mCONCEPTOS("52").Total = 0
                        mCONCEPTOS("PCOSM").Total = CuotaTrabaj1 + CuotaPatr1 + CuotaPatr3 + CuotaPatr2 + CuotaTrabaj2
                    Else
                        mCONCEPTOS("52").Total = CuotaTrabaj1 + CuotaPatr1 + CuotaPatr3 + CuotaPatr2 + CuotaTrabaj2
                        mCONCEPTOS("52A").Total = 0
                    End If

                End If

            End With
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("d_52_Imss_fin : " & ex.Message)
            Return Nothing
        End Try
    End Function

    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS("53").Capturado Then
                mCONCEPTOS("53").Total = mCONCEPTOS("53").Cap1
            Else
                ' When not captured, concept 53 copies concept 45's Total, so it depends on
                ' p_45_ValesDespensa_FIN having run.
                mCONCEPTOS("53").Total = mCONCEPTOS("45").Total
            End If
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Savings fund refund (54B) is both balances plus twice this period's 42, less the year's 54B.
    ''' A missing 54A balance counts as 0.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim dblAportAcumAnual As Double
            dblAportAcumAnual = mANUALES("54B").AcumuladoAnual

            With mCONCEPTOS("54B")
                ' Captures are read in the order Cap1, Cap2, Cap3, and they override the balance
                ' formula completely.
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    ' Example: a 54 balance of 5000, a 54A balance of 5000, concept 42 at 200 and
                    ' 1000 already accumulated in 54B this year give 5000 + 5000 + 400 - 1000 =
                    ' 9400. Without a 54 balance, Total is left as it was even when a 54A balance
                    ' exists.
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo + If(mSALDOS("54A") Is Nothing, 0, mSALDOS("54A").Saldo) + (mCONCEPTOS("42").Total * 2) - dblAportAcumAnual
                    End If
                End If

            End With

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 56 from the worker's TipoCredito and a paid-day count, or takes a capture.
    ''' When Tipo_mov_infonavit is 1, Total becomes 0. A TipoCredito outside 1 to 4 leaves Total
    ''' unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'A=INTEG()*%DESCTO_INFONAVIT_TRABAJADOR*DIASPAGO()/30
        Dim dblDiasMes As Double
        Dim dblDiasPag As Double
        Dim dblPorcInf As Double = 0

        Try
            Dim drs() As DataRow
            Dim dblinfonavit As Double
            With mPERIODO

                ' The calendar days of the month of FechaInicial are used to spread a type 2
                ' credit.
                dblDiasMes = Date.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)

                With mCONCEPTOS("56")

                    If .Capturado Then
                        If Not .Cap1 = 0 Then
                            .Total = .Cap1
                        ElseIf Not .Cap2 = 0 Then
                            .Total = .Cap2
                        ElseIf Not .Cap3 = 0 Then
                            .Total = .Cap3

                        Else
                            .Total = 0
                        End If
                    Else
                        If Not mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or _
                            mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                                ' With InfonavitProporcional, the days are DiasCalculoInfonavit
                                ' plus DFXV, less one day for each gdtFALTAS row of types F, O, P,
                                ' R or S, and for each gdtINCAPACIDADES row of types I, M or T.
                                ' Only the worker's rows from FechaIniciaCredito to FechaFinal
                                ' count, and the result is floored at zero.
                                If mTRABAJADOR.InfonavitProporcional Then
                                    dblDiasPag = mTRABAJADOR.DiasCalculoInfonavit + (mCONCEPTOS("DFXV").Total)
                                    Dim dblIncapac As Integer
                                    Dim sFiltra As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and " & _
                                                                          "fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                                                          "(tipo IN ('F','O','P','R','S'))"

                                    drs = gdtFALTAS.Select(sFiltra)

                                    dblIncapac = drs.Length

                                    sFiltra = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and " & _
                                                             "FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                                             "(tipo in ('I','M','T'))"

                                    'INICIO INC1359
                                    drs = gdtINCAPACIDADES.Select(sFiltra)
                                    dblIncapac += drs.Length
                                    'FIN INC1359

                                    dblDiasPag -= dblIncapac
                                    If dblDiasPag <= 0 Then dblDiasPag = 0
                                Else
                                    ' Otherwise, the days come from this run's day concepts plus
                                    ' 20.Cap1, less DAUS and DINCAP, with no floor.
                                    dblDiasPag = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DFXV").Total + mCONCEPTOS("20").Cap1
                                    dblDiasPag -= mCONCEPTOS("DAUS").Total + mCONCEPTOS("DINCAP").Total
                                End If

                                ' Types 1 and 4 charge a percentage. For credits granted on or
                                ' before the fixed cut-off date, it comes from the
                                ' gdtDESCUENTOsINFONAVIT row whose range holds SueldoIntegrado
                                ' divided by the base, using the 20%, 25% or 30% column chosen by
                                ' ValorCredito. Other ValorCredito values, and later credits, use
                                ' ValorCredito itself. With no matching row, the percentage stays
                                ' 0.
                                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                                    If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                        Dim SalUMA As Double

                                        SalUMA = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                        Dim cvs As Double

                                        ' Example: SueldoIntegrado 400 with a base of 100 gives 4,
                                        ' which matches a row whose Rango_inferior is below 4 and
                                        ' whose Rango_superior is at least 4.
                                        cvs = mTRABAJADOR.SueldoIntegrado / SalUMA
                                        drs = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & cvs & " AND Rango_superior >= " & cvs)

                                        If drs.Length > 0 Then
                                            If mTRABAJADOR.ValorCredito = 20 Then
                                                dblPorcInf = drs(0)("20%")
                                            ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                                dblPorcInf = drs(0)("25%")
                                            ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                                dblPorcInf = drs(0)("30%")
                                            Else
                                                dblPorcInf = mTRABAJADOR.ValorCredito
                                            End If
                                        End If

                                    Else
                                        dblPorcInf = mTRABAJADOR.ValorCredito
                                    End If

                                    ' Example: 20 percent on SueldoIntegrado 400 over 15 days
                                    ' gives 20 * 400 * 15 / 100 = 1200.
                                    .Total = (dblPorcInf * (mTRABAJADOR.SueldoIntegrado * dblDiasPag) / 100)

                                    dblinfonavit = mTRABAJADOR.SueldoIntegrado * dblDiasMes * (dblPorcInf / 100)


                                ElseIf (mTRABAJADOR.TipoCredito = 2) Then
                                    ' Type 2 spreads ValorCredito over the calendar days of the
                                    ' month. Example: 3100 in a 31-day month with 15 days gives
                                    ' 1500.
                                    If dblDiasMes > 0 Then
                                        .Total = (mTRABAJADOR.ValorCredito / dblDiasMes) * dblDiasPag

                                        dblinfonavit = mTRABAJADOR.ValorCredito
                                        dblinfonavit = (((dblinfonavit / 30) * dblDiasMes))

                                    Else
                                        .Total = 0
                                        dblinfonavit = 0
                                    End If

                                ElseIf (mTRABAJADOR.TipoCredito = 3) Then
                                    Dim dblSalMin As Double
                                    ' Type 3 charges twice ValorCredito times the base, spread
                                    ' over Dias_Bim and multiplied by the days. Example: base 100,
                                    ' ValorCredito 15, Dias_Bim 61 and 15 days give 3000 / 61 * 15
                                    ' ≈ 737.70.
                                    dblSalMin = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    'INICIO INC913
                                    .Total = ((dblSalMin * (mTRABAJADOR.ValorCredito * 2)) / mPERIODO.Dias_Bim * dblDiasPag)
                                    dblinfonavit = (dblSalMin * mTRABAJADOR.ValorCredito)
                                    dblinfonavit = (dblinfonavit / 30) * dblDiasMes
                                End If

                            End If
                        Else
                            .Total = 0
                        End If

                    End If

                End With '-------------------------

            End With '############
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavit_fin : " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Charges concept 59 as the fixed gPARAMS02.Alimentos amount times paid days, when
    ''' DescuentoComedor is on and the worker's uso_comedor does not start with "N". A captured Cap1
    ''' replaces the computed charge. Total is zeroed first, so a worker who is not captured and not
    ''' charged ends with 0.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_Fin(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    )
        'MONTO FIJO X DÍAS PAGADOS

        Try

            Dim dblSalarioUMA As Double

            dblSalarioUMA = IIf(mCONCEPTOS("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            'OBTENER EL LIMITE MAXIMO DIARIO DE COMIDA PARA EL CALCULO DE LA DEDUCCION DE ALIMENTOS
            Dim dblLimiteComida As Double

            dblLimiteComida = dblSalarioUMA * 2 * 1.2

            '---------------------------------------------------------------------

            Dim FactorDia As Integer
            Dim strClasificador As String
            Dim drs() As DataRow
            Dim dblDiasPagados As Integer

            FactorDia = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)

            mCONCEPTOS("59").Total = 0


            If mCONCEPTOS("59").Capturado Then

                If Not mCONCEPTOS("59").Cap1 = 0 Then
                    mCONCEPTOS("59").Total = mCONCEPTOS("59").Cap1

                Else
                    mCONCEPTOS("59").Total = 0

                End If

            Else
                ' dblDiasPagados is an Integer, so the summed days are rounded on assignment. They
                ' are capped at 15 for categories starting with "Q" (6 otherwise), then reduced by
                ' DINCAP, DFXV, DIASM and DIAST with no floor. Cap2 records the result.
                dblDiasPagados = mCONCEPTOS("DVIG").Total + mCONCEPTOS("20").Cap1 + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DIASZ").Total
                dblDiasPagados = IIf(dblDiasPagados > FactorDia, FactorDia, dblDiasPagados)

                dblDiasPagados -= (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DFXV").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total) 'IMSS
                mCONCEPTOS("59").Cap2 = dblDiasPagados

                strClasificador = ""
                drs = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
                If drs.Length > 0 Then
                    ' Only the first gdtDATOsEXTRAS row counts. A missing row or a null
                    ' uso_comedor leaves an empty classifier, and an empty classifier is charged.
                    strClasificador = IIf(Not IsDBNull(drs(0)("uso_comedor")), drs(0)("uso_comedor"), "")
                End If

                If gPARAMS02.DescuentoComedor And Mid(strClasificador.Trim.ToUpper, 1, 1) <> "N" Then
                    ' Example: Alimentos 25 and 13 paid days give 325.
                    mCONCEPTOS("59").Total = gPARAMS02.Alimentos * dblDiasPagados
                End If
            End If

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_Fin : " & ex.Message)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Sets DINCAP by counting the worker's gdtFALTAS rows of tipo 'I' in a date window, or from
    ''' Cap1 when captured. The count runs only when gPARAMS02.PagoVigencia is "NO"; otherwise
    ''' DINCAP is left as it was.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    )

        Try
            Dim i As Integer = 0
            If mCONCEPTOS("DINCAP").Capturado Then
                mCONCEPTOS("DINCAP").Total = mCONCEPTOS("DINCAP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim sFiltra As String
                    Dim dRows() As DataRow
                    Dim FechaInicial As Date
                    Dim FechaFinal As Date

                    ' TipoCorteIncapacidades "A" selects the window from FechaCorteInicial to
                    ' FechaCorteFinal. Any other value uses the period's own dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaInicial = mPERIODO.FechaCorteInicial
                        FechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        FechaInicial = mPERIODO.FechaInicial
                        FechaFinal = mPERIODO.FechaFinal
                    End If

                    ' When the worker's last movement falls inside the window, the window starts
                    ' on that date instead.
                    If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = mTRABAJADOR.FechaUltimoMov

                    sFiltra = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and " & _
                                          "fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
                                          "(tipo ='I')"
                    dRows = gdtFALTAS.Select(sFiltra)

                    i = dRows.Length

                    ' In categories starting with "S", six or more rows count as 7. Example: 6
                    ' rows give 7, and 5 rows give 5.
                    If Mid(mPERIODO.Categoria.Trim, 1, 1) = "S" And i >= 6 Then
                        i = 7
                    End If
                    mCONCEPTOS("DINCAP").Cap1 = i
                    mCONCEPTOS("DINCAP").Total = i
                End If
            End If

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG to DiasTrabajados less DVAC, floored at zero, with a 15-day cap in one case. It
    ''' takes Cap1 instead when the concept is captured or Cap1 is nonzero. DVAC must already hold
    ''' this run's vacation days.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJADORFIN As CLS_TRABAJADORc
        Dim mPERIODOFIN As CLS_PERIODO
        Dim mCONCEPTOSFIN As CLS_COLLECTION_CONCEPTOS

        Try

            mTRABAJADORFIN = mTRABAJADOR
            mPERIODOFIN = mPERIODO
            mCONCEPTOSFIN = mCONCEPTOS

            ' A nonzero Cap1 counts as a capture even when Capturado is false.
            If Not mCONCEPTOSFIN("DVIG").Cap1 = 0 Or mCONCEPTOSFIN("DVIG").Capturado Then
                mCONCEPTOSFIN("DVIG").Total = mCONCEPTOSFIN("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then
                    If Not mTRABAJADORFIN.TipoTrabajador.Trim = "SA" Then
                        If mPERIODOFIN.IsMesFin Then
                            ' The 15-day cap applies only with PagoConfianza on, a TipoTrabajador
                            ' other than "SA" and a month-end period. When Dias is 15 or more and
                            ' more than 15 days were worked, DVIG is 15 - DVAC. Example: 16 worked
                            ' days and DVAC 3 give 12 instead of 13.
                            If mPERIODOFIN.Dias >= 15 And mTRABAJADORFIN.DiasTrabajados > 15 Then
                                mCONCEPTOSFIN("DVIG").Total = 15 - mCONCEPTOSFIN("DVAC").Total
                            Else
                                mCONCEPTOSFIN("DVIG").Total = mTRABAJADORFIN.DiasTrabajados - mCONCEPTOSFIN("DVAC").Total
                            End If
                        Else
                            mCONCEPTOSFIN("DVIG").Total = mTRABAJADORFIN.DiasTrabajados - mCONCEPTOSFIN("DVAC").Total
                        End If
                    Else
                        mCONCEPTOSFIN("DVIG").Total = mTRABAJADORFIN.DiasTrabajados - mCONCEPTOSFIN("DVAC").Total
                    End If
                Else
                    mCONCEPTOSFIN("DVIG").Total = mTRABAJADORFIN.DiasTrabajados - mCONCEPTOSFIN("DVAC").Total
                End If
            End If

            ' The floor also applies to a captured negative Cap1.
            mCONCEPTOSFIN("DVIG").Total = IIf(mCONCEPTOSFIN("DVIG").Total < 0, 0, mCONCEPTOSFIN("DVIG").Total)
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADORFIN.Clave.Trim & "): " & ex.Message)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Counts absence rows in the cut-off window into DAUS and subtracts them from DVIG, flooring
    ''' DVIG at zero. Because it subtracts from the current DVIG, it must run after DVIG is set, and
    ''' only once per run.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Cuando se tiene ausentismo
        Dim dblAusentismo As Integer
        Dim lAusentismos As DataTable
        Dim mTRABAJADORFIN As CLS_TRABAJADORc
        Dim mCONCEPTOSFIN As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOFIN As CLS_PERIODO

        Try

            mTRABAJADORFIN = mTRABAJADOR
            mCONCEPTOSFIN = mCONCEPTOS
            mPERIODOFIN = mPERIODO

            'Ausentismos en el mes actual
            Dim fechaInicial As Date
            Dim fechaFinal As Date

            Dim mes As Integer = CInt(mPERIODOFIN.FechaCorteFinal.Month.ToString) - 1
            Dim año As Integer = mPERIODOFIN.FechaCorteFinal.Year.ToString

            If (mes <= 0) Then
                mes = 12
                año -= 1
            End If

            fechaInicial = CDate("23/" & mes & "/" & año)
            fechaFinal = CDate("22/" & mPERIODOFIN.FechaCorteFinal.Month.ToString & "/" & mPERIODOFIN.FechaCorteFinal.Year.ToString)

            lAusentismos = mTRABAJADORFIN.GetAusentismos
            If Not lAusentismos Is Nothing Then
                Dim sFiltraMov As String

                ' The window runs from FechaCorteInicial to FechaCorteFinal, inclusive, and counts
                ' types F, I, O, P, R, S and PE. With no absence table, DAUS becomes 0.
                sFiltraMov = "(fecha_ausentismo>=#" & Format(mPERIODOFIN.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                                "(fecha_ausentismo<=#" & Format(mPERIODOFIN.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                                "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                Dim dRows() As DataRow
                dRows = lAusentismos.Select(sFiltraMov)
                dblAusentismo = dRows.Length
            End If

            mCONCEPTOSFIN("DAUS").Total = 0
            mCONCEPTOSFIN("DAUS").Total = dblAusentismo

            'RESTAR AUSENTISMOS A DIAS TRABAJADOS

            mCONCEPTOSFIN("DVIG").Total -= mCONCEPTOSFIN("DAUS").Total

            mCONCEPTOSFIN("DVIG").Total = IIf(mCONCEPTOSFIN("DVIG").Total < 0, 0, mCONCEPTOSFIN("DVIG").Total)

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
            Return Nothing
        End Try

    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' 77_NOMINA_EN_EFECTIVO
            mCONCEPTOS("TOTA").Total = mCONCEPTOS("PERC").Total - mCONCEPTOS("DEDU").Total
            ' The net is rounded to whole units with Math.Round's default, which sends halves to
            ' the even number. The difference, rounded to two decimals, goes to REDO and is added
            ' to DEDU, so PERC - DEDU still equals TOTA. Example: 800.60 becomes 801 with REDO
            ' -0.40, which lowers DEDU by 0.40; 800.40 becomes 800 with REDO 0.40.
            Dim dbltotaAux1 As Double = Math.Round(mCONCEPTOS("TOTA").Total, 0)
            Dim dbltotaAux2 As Double = mCONCEPTOS("TOTA").Total - dbltotaAux1
            Dim dblRedondeosP As Double = Math.Round(dbltotaAux2, 2)
            mCONCEPTOS("REDO").Total = dblRedondeosP
            mCONCEPTOS("TOTA").Total = dbltotaAux1
            mCONCEPTOS("DEDU").Total += mCONCEPTOS("REDO").Total

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
            Return Nothing
        End Try
    End Function
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                       )

        Try
            ' Delegates to MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_. ProcesarCalculoFiniquito calls
            ' it after concepts 32 to 35 have been set.
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs one settlement calculation for a worker by calling the concept routines in a fixed
    ''' order on the shared mCONCEPTOS collection. The order matters: day concepts come before the
    ''' earnings that read them, PGR1 collects taxed parts before the tax step, and the totals and
    ''' net pay come last. An exception that escapes any call ends the remaining steps and is shown
    ''' in a message box.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mFINIQUITO As CLS_FINIQUITO, _
                                     ByVal LiqPrestamos As Boolean)
        Try
            ' The c_ day-count routines run first because the earnings and deductions that follow
            ' read DVIG, DVAC, DINCAP, DAUS and the DIAS concepts.
            c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'DIAS FALTA INJUSTIFICADA
            c_DIASJ_DiasFaltaJustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DIAS FALTA JUSTIFICADA
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DIAS INCAPACIDAD
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'PERMISO SOLIDARIO
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DIAS PERMISO SIN SUELDO
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'DIAS RETARDOS
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DIAS SUSPENDIDO
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DIAS AUSENTISMOS
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DIAS PERMISO CON SUELDO
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DIAS DESCANSO
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DIAS DESCANSO POR VACACIONES
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DIAS VACACIONES
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DIAS TRABAJADOS
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DIAS NOMINA
            c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'DIAS INCAPACIDAD
            c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'SETIMO DIA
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
            p_02J_DESCANSO_X_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_02K_PERMISOS_AL_50(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02L_FaltaJust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02M_DiasPagadosMas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04A_DESPENSA_CONTRATO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_05_DiasPendientesFIN resets DPEND, which p_40, p_41, p_45, d_52 and d_59 later sum
            ' into their day counts.
            p_05_DiasPendientesFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_05A_DESC_FESTIVO_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_05B_DEVOLUCION_DIAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_IncentivoProductividad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_PremioEficiencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_09_HorasNoTrabajadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Concepts 10, 11, 17 and 18 are handled in one call so that the exempt cap is shared
            ' across them.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS) ' 10 - 11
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
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_20A must come before the concept 21 routine. It stores in 20A.Cap1 the
            ' proportional days that p_21 reads, and p_21 then rewrites concept 21.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO, mANUALES)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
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
            ' p_30 indexes mANUALES for EX30's annual accumulation, so annual totals must be
            ' supplied here.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_35_PROPINAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The exempt split for concepts 32 to 35 runs after all of them have been set.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia_Fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_44 sets EX44 and p_44A adds to it, so this pair has to stay in this order.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' p_45 writes EX49 and concept 49's split from the paid days fixed by the day-count
            ' steps above.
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

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")


            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The earnings, exempt and taxed totals are built before the deductions and tax, which
            ' depend on them.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'PERCEPCIONES
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'EXCENTOS
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'PERCEPCIONES GRAVADAS

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Tax runs after the taxed totals and before the contribution and other deductions,
            ' using the settlement's AplicaPagoSubs flag.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs) 'ISR
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' d_52_Imss_fin reads DAUS, DINCAP, DIASM, DIAST and the contribution day concepts set
            ' at the start of the run.
            d_52_Imss_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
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
            d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_67B_DEUDORES_DIVERSOS2(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_73_CuotaEMME_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'PROVISIÓN DEL SAR
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'PROVISION PRIMA DE VACACIONES
            ' PERC is summed again after all earnings adjustments, and before DEDU and the net-pay
            ' step.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'PERCEPCIONES
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DEDUCCIONES
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'NOMINA/CHEQUE/ELECTRONICA
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'IMPUESTO SOBRE NOMINAS

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub


End Class
