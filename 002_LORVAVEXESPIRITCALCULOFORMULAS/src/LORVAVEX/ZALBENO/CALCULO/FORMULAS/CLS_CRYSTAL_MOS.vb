' Computes payroll concepts, each stored under a string code in a shared concept collection, for
' one worker and one period. Each public method fills a concept's Total, Exento and Gravado, and
' most add to the running sums PGR1, PGR2 or EXEN. None of the methods resets those sums, so
' repeated calls keep adding to them. p_10_HORAS_EXTRAS_ merges overtime rows by week, splits
' hours into double and triple, and calls private helpers that return arrays of amount, exempt
' part, taxable part and running exemption. Errors are shown in a message box instead of being
' raised.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms


Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_MOS : Implements I_FORMULARIO

    ''' <summary>
    ''' Sets pending days (DPEND) and pays them through concept 05 at the daily wage. A captured
    ''' value wins; otherwise the days are derived from the worker's last movement. Example: last
    ''' movement on the 10th, period starting on the 16th, gives 6 days, and at SueldoDiario 300
    ''' that is 1800.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' DPEND is cleared first, so a captured Cap1 of zero, or no qualifying movement,
                ' leaves it at 0.
                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado = True Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' The automatic path needs no perceptions in the previous period and a last
                    ' movement of "A" or "R". The movement must also fall inside the previous
                    ' period's dates (next line), so only those movements are paid here.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff counts whole days from the movement date to the current
                            ' period start. A negative result, a movement dated after the period
                            ' start, is clamped to 0 below.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If
                ' 05's Total is not cleared in this method. When no branch above sets it, whatever
                ' value 05 already holds is still added to PGR1 and taxed.
                .Item("PGR1").Total += .Item("05").Total
                ' Concept 05 is fully taxable: Exento is forced to 0 and Gravado equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured value replaces 06's Total. The whole amount is exempt, and nothing is added to
    ''' PGR1.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Capturado = True Then .Item("06").Total = .Item("06").Cap1
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces 07's Total, which is then added to PGR1 and taxed in full. An
    ''' uncaptured 07 keeps whatever Total it already had.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado = True Then .Item("07").Total = .Item("07").Cap1
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as concept 07, applied to concept 08: a captured Cap1 becomes Total, the amount
    ''' goes into PGR1 and all of it is taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado = True Then .Item("08").Total = .Item("08").Cap1
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes compensation 08A as the gap between 16 minimum wages and concept 31's Total,
    ''' floored at 0. It adds the result to PGR2 rather than PGR1. Concept 31 must already be
    ''' computed before this runs. Example: SalarioMinimoZona 200 gives 3200; with 31 at 2500 the
    ''' result is 700, and with 31 at 4000 it is 0.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' Reset so that an uncaptured concept with 31 at zero ends with Total 0 instead of
                ' a value left from before.
                .Item("08A").Total = 0
                mTRABAJADOR.LoadKardexBasico()
                If .Item("08A").Capturado = True Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    Dim sm As Double = gPARAMS02.SalarioMinimoZona
                    Dim salariominimootorgable As Double = sm * 16
                    ' When 31 is zero no compensation is computed, so a worker without concept 31
                    ' gets 0 here, not the full 3200 of the example.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = salariominimootorgable - .Item("31").Total
                        If .Item("08A").Total < 0 Then .Item("08A").Total = 0
                    End If
                End If
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays overtime and rest or holiday work from the per-week overtime rows. Concept 10 holds
    ''' double hours, 11 triple hours, 17 holidays, 18 rest days and 10C fixed hours. A weekly
    ''' exemption cap is shared among 10, 17 and 18. The method returns at once when no overtime
    ''' collection is given.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' iii holds the previous row's week number. It starts at 0 and drives the grouping of
        ' consecutive rows into one weekly accumulator.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Dim iii As Integer
        Dim TIEMPOEXTR_SEM As CLS_TIEMPoEXTRA
        Try

            Dim a, fdes, S, AcumEx As Double
            Dim n, x As Integer
            Dim HE(), D(), F(), Desc() As Double

            Dim TIEMPOEXTR As CLS_TIEMPoEXTRA
            Dim TIEMPOEXTR_COL As CLS_TIEMPoEXTRA_COLLECTION

            With mCONCEPTOS
                ' Only 10, EX10 and 11 are reset here. The Cap1, Exento and Gravado values of 10,
                ' 17, 18 and 10C, and the totals of EX17, EX18 and 10C, are accumulated with +=
                ' from their current values.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                fdes = 0.0#
                TIEMPOEXTR_COL = New CLS_TIEMPoEXTRA_COLLECTION
                n = 0
                ' n ends as the number of input rows. It is later passed as the multiplier of the
                ' rest-day exemption (a).
                For Each TIEMPOEXTR In mCONCEPTOSHrs
                    n += 1
                    ' A new week number starts a fresh accumulator keyed by the week's text. A row
                    ' whose week equals the previous row's week is added into the accumulator
                    ' fetched by that key. Rows of one week merge only when they arrive next to
                    ' each other.
                    If TIEMPOEXTR.Semana <> iii Then
                        TIEMPOEXTR_SEM = New CLS_TIEMPoEXTRA
                        TIEMPOEXTR_SEM.ClaveConcepto = CStr(TIEMPOEXTR.Semana)
                    Else
                        TIEMPOEXTR_SEM = TIEMPOEXTR_COL.Item(CStr(TIEMPOEXTR.Semana))
                    End If

                    With TIEMPOEXTR_SEM
                        .DescansoActuales += TIEMPOEXTR.DescansoActuales
                        .DescansoAnteriores += TIEMPOEXTR.DescansoAnteriores
                        .DescansoTotal += TIEMPOEXTR.DescansoTotal
                        .FestivoActual += TIEMPOEXTR.FestivoActual
                        .FestivoAnteriores += TIEMPOEXTR.FestivoAnteriores
                        .FestivoTotal += TIEMPOEXTR.FestivoTotal
                        .HorasExtraActuales += TIEMPOEXTR.HorasExtraActuales
                        .HorasExtraAnteriores += TIEMPOEXTR.HorasExtraAnteriores
                        .HorasExtraTotales += TIEMPOEXTR.HorasExtraTotales
                        .HorasExtra_fijas += TIEMPOEXTR.HorasExtra_fijas
                        .ClavePeriodo = TIEMPOEXTR.ClavePeriodo
                        .Semana = TIEMPOEXTR.Semana
                    End With
                    TIEMPOEXTR_COL.Add(TIEMPOEXTR_SEM)
                    iii = TIEMPOEXTR.Semana
                Next
                iii = 0
                ' Minimum wage for this worker and period. The double, holiday and rest-day
                ' helpers read the same value again.
                Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                Dim K As Integer
                For Each TIEMPOEXTR In TIEMPOEXTR_COL
                    ' The weekly exemption cap EXC is 5 minimum wages, or 10 when the period
                    ' category starts with "Q". It is rebuilt on each weekly pass and then used up
                    ' by the doubles, holidays and rest days in that order.
                    K = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                    Dim EXC As Double = (SalarioMinimo * K)
                    ' fdes carries the exemption already used between helper calls. It restarts at
                    ' 0 whenever the week number changes.
                    If TIEMPOEXTR.Semana <> iii Then fdes = 0
                    a = n
                    Dim FactorDoble As Integer
                    ' The first 9 current overtime hours in a week are double, or 18 for "Q"
                    ' periods, and the rest are triple. Example: 12 hours with a limit of 9 gives
                    ' 9 double and 3 triple.
                    FactorDoble = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                    Dim Ldoble As Integer = FactorDoble
                    With TIEMPOEXTR
                        .HorasExtraDobles += IIf(TIEMPOEXTR.HorasExtraActuales >= Ldoble, Ldoble, TIEMPOEXTR.HorasExtraActuales)
                        .HorasExtraTriples += IIf(TIEMPOEXTR.HorasExtraActuales >= Ldoble, TIEMPOEXTR.HorasExtraActuales - Ldoble, 0)
                    End With
                    If Not TIEMPOEXTR_SEM.IsSemanaTrunca Then
                        ' HE holds [amount, exempt part, taxable part, running exemption] for the
                        ' double hours.
                        HE = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, TIEMPOEXTR.HorasExtraDobles, 0, CInt(a), fdes)

                        .Item("10").Cap1 += TIEMPOEXTR.HorasExtraDobles
                        .Item("10").Total += HE(0)
                        fdes += HE(3)
                        S = HE(1) ' MontoEXPgpo

                        ' Once the doubles' exempt part reaches the remaining cap, only the cap
                        ' counts as exempt and EXC drops to 0. PGR1 receives the taxable part
                        ' HE(2) only in the Else branch. Example: EXC 500 and HE(1) 300 leave EXC
                        ' at 200 for holidays.
                        If S >= EXC Then
                            .Item("EX10").Total += EXC
                            .Item("10").Exento += EXC
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            EXC = 0
                        Else
                            .Item("EX10").Total += HE(1)
                            .Item("PGR1").Total += HE(2)
                            .Item("10").Exento += HE(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            EXC -= HE(1)
                            EXC = IIf(EXC <= 0, 0, EXC)
                        End If

                        '-------------------------------------------------------------
                        'TRIPLES
                        '-------------------------------------------------------------
                        D = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, TIEMPOEXTR.HorasExtraTriples)
                        .Item("11").Cap1 += TIEMPOEXTR.HorasExtraTriples
                        .Item("11").Total += D(0)
                        .Item("PGR1").Total += D(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        '-------------------------------------------------------------
                        Desc = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, TIEMPOEXTR.FestivoActual, 0, a, fdes)
                        .Item("17").Cap1 += TIEMPOEXTR.FestivoActual
                        .Item("17").Total += Desc(0)
                        fdes += Desc(3)
                        S = Desc(1) ' MontoEXPgpo

                        If S >= EXC Then
                            If EXC > 0 Then
                                .Item("EX17").Total += EXC
                                .Item("17").Exento += EXC
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                EXC = 0
                            Else
                                If .Item("17").Total <> 0 And S > 0 Then
                                    .Item("EX17").Total += 0.01
                                    .Item("17").Exento += 0.01
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    EXC = 0
                                End If
                            End If
                        Else
                            If S <> 0 Then
                                .Item("EX17").Total += S
                                .Item("17").Exento += S
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                EXC -= S
                                EXC = IIf(EXC <= 0, 0, EXC)
                            Else
                                If .Item("17").Total <> 0 And S > 0 Then
                                    .Item("EX17").Total += 0.01
                                    .Item("17").Exento += 0.01
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    EXC = 0
                                End If
                            End If
                        End If
                        '-------------------------------------------------------------
                        Desc = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, TIEMPOEXTR.DescansoActuales, 0, a, fdes)
                        .Item("18").Cap1 += TIEMPOEXTR.DescansoActuales
                        .Item("18").Total += Desc(0)
                        fdes += Desc(3)
                        S = Desc(1) ' MontoEXPgpo

                        If S >= EXC Then
                            .Item("EX18").Total += EXC
                            .Item("18").Exento += EXC
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            EXC = 0
                        Else
                            .Item("EX18").Total += Desc(1)
                            .Item("PGR1").Total += Desc(2)
                            .Item("18").Exento += Desc(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            EXC -= Desc(1)
                            EXC = IIf(EXC <= 0, 0, EXC)
                        End If
                        '-------------------------------------------------------------
                        'FIJAS
                        '-------------------------------------------------------------
                        F = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, TIEMPOEXTR.HorasExtra_fijas, 0, CInt(a), fdes)
                        .Item("10C").Cap1 += TIEMPOEXTR.HorasExtra_fijas
                        .Item("10C").Total += F(0)
                        .Item("EX10").Total += F(1)
                        .Item("PGR1").Total += F(2)
                        .Item("10C").Exento += F(1)
                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                        fdes += F(3)
                        iii = TIEMPOEXTR.Semana
                    End If
                Next
                ' The exempt totals of 10, 17 and 18 are folded into EXEN once, after every week
                ' has been processed.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Triple-hour pay is the hourly rate (SueldoDiario / 8) times 3 times the hours. All of it
    ''' goes to index 2 as taxable, and index 1 (exempt) stays 0. Example: SueldoDiario 400 and 3
    ''' hours give 450. Zero or negative hours return zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim DIBIR(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    DIBIR(0) = (.SueldoDiario / 8.0#) * 3.0# * Horas
                    DIBIR(2) = DIBIR(0)
                    DIBIR(2) = DIBIR(0)
                End If
            End With
            ' If an exception is caught, the message is shown and the function returns Nothing, so
            ' the caller's indexing fails into its own Catch.
            SUB_HORAS_EXTRAS_TRIPLES_01_ = DIBIR
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double-hour pay at (SueldoDiario / 8) × 2 × Horas. It returns [amount, exempt, taxable,
    ''' exemption accumulated including AcumEx]. The period limit is 5 minimum wages, or 10 for "Q"
    ''' categories.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim DIBIR(4) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim FactorDoble As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                    Dim ExencionDePeriodo As Double = (SalarioMinimo * FactorDoble)

                    DIBIR(0) = (.SueldoDiario / 8.0#) * 2.0# * Horas
                    ' A daily wage at or below the minimum wage makes the whole amount exempt, so
                    ' index 2 stays 0.
                    If .SueldoDiario <= SalarioMinimo Then
                        DIBIR(1) = DIBIR(0)
                        DIBIR(3) = DIBIR(0)
                    Else
                        ' Above the minimum wage, half the amount is exempt up to the period
                        ' limit. Example: wage 400 and 9 hours give 900; with minimum wage 100 the
                        ' limit is 500, so 450 is exempt and 450 taxable.
                        If DIBIR(0) / 2.0# <= ExencionDePeriodo Then
                            DIBIR(1) = DIBIR(0) / 2.0#
                            DIBIR(2) = DIBIR(0) / 2.0#
                            DIBIR(3) = DIBIR(0) / 2.0#
                        Else
                            DIBIR(1) = ExencionDePeriodo
                            DIBIR(2) = DIBIR(0) - ExencionDePeriodo
                            DIBIR(3) = ExencionDePeriodo
                        End If
                    End If

                    ' The exemption is also capped together with AcumEx. Continuing the example
                    ' with AcumEx 100: 100 + 450 > 500, so 400 is exempt, 500 taxable, and index 3
                    ' becomes 500.
                    If AcumEx + DIBIR(3) > ExencionDePeriodo Then
                        DIBIR(1) = ExencionDePeriodo - AcumEx
                        If DIBIR(1) < 0 Then DIBIR(1) = 0
                        DIBIR(2) = DIBIR(0) - DIBIR(1)
                        DIBIR(3) = ExencionDePeriodo
                    Else
                        DIBIR(3) = AcumEx + DIBIR(3)
                    End If
                End If
            End With
            ' If an exception is caught, the message is shown and Nothing is returned.
            SUB_HORAS_EXTRAS_DOBLES_P_ = DIBIR
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same split as the double-hour helper, with two differences: the rate divides the daily wage
    ''' by 7 instead of 8, and the limit is always 5 minimum wages whatever the category. Example:
    ''' wage 350 and 2 hours give 200, of which 100 is exempt when the wage is above the minimum.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim DIBIR(4) As Double
        Try
            With mTRABAJADOR

                If Horas > 0 Then

                    Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim ExencionDePeriodo As Double = (SalarioMinimo * 5)

                    DIBIR(0) = (.SueldoDiario / 7.0#) * 2.0# * Horas
                    If .SueldoDiario <= SalarioMinimo Then
                        DIBIR(1) = DIBIR(0)
                        DIBIR(3) = DIBIR(0)
                    Else
                        If DIBIR(0) / 2.0# <= ExencionDePeriodo Then
                            DIBIR(1) = DIBIR(0) / 2.0#
                            DIBIR(2) = DIBIR(0) / 2.0#
                            DIBIR(3) = DIBIR(0) / 2.0#
                        Else
                            DIBIR(1) = ExencionDePeriodo
                            DIBIR(2) = DIBIR(0) - ExencionDePeriodo
                            DIBIR(3) = ExencionDePeriodo
                        End If
                    End If

                    ' AcumEx plus this amount's exemption may not pass the limit. Any excess moves
                    ' to the taxable part, and index 3 reports the limit.
                    If AcumEx + DIBIR(3) > ExencionDePeriodo Then
                        DIBIR(1) = ExencionDePeriodo - AcumEx
                        If DIBIR(1) < 0 Then DIBIR(1) = 0
                        DIBIR(2) = DIBIR(0) - DIBIR(1)
                        DIBIR(3) = ExencionDePeriodo
                    Else
                        DIBIR(3) = AcumEx + DIBIR(3)
                    End If
                End If
            End With
            SUB_HORAS_EXTRAS_FIJAS_P_ = DIBIR
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest-day pay is double the daily wage per day. The limit is 5 minimum wages times nExentos,
    ''' which the caller passes as its row count. Example: wage 300, 1 day, minimum wage 100 and
    ''' nExentos 2 give 600, with a limit of 1000, so 300 is exempt.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim DIBIR(4) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim ExencionDePeriodo As Double = (SalarioMinimo * 5) * nExentos
                    DIBIR(0) = (.SueldoDiario * 2.0#) * Dias
                    If .SueldoDiario <= SalarioMinimo Then
                        DIBIR(1) = DIBIR(0)
                        DIBIR(3) = DIBIR(0)
                    Else
                        ' Above the minimum wage, half the pay is exempt up to the limit. At or
                        ' below it, the whole pay is exempt.
                        If DIBIR(0) / 2.0# <= ExencionDePeriodo Then
                            DIBIR(1) = DIBIR(0) / 2.0#
                            DIBIR(2) = DIBIR(0) / 2.0#
                            DIBIR(3) = DIBIR(0) / 2.0#
                        Else
                            DIBIR(1) = ExencionDePeriodo
                            DIBIR(2) = DIBIR(0) - ExencionDePeriodo
                            DIBIR(3) = ExencionDePeriodo
                        End If
                    End If

                    ' The running exemption AcumEx is capped at the same limit, so a later call
                    ' within a week can get a smaller exempt part or none.
                    If AcumEx + DIBIR(3) > ExencionDePeriodo Then
                        DIBIR(1) = ExencionDePeriodo - AcumEx
                        If DIBIR(1) < 0 Then DIBIR(1) = 0
                        DIBIR(2) = DIBIR(0) - DIBIR(1)
                        DIBIR(3) = ExencionDePeriodo
                    Else
                        DIBIR(3) = AcumEx + DIBIR(3)
                    End If
                End If
            End With
            SUB_DESCANSO_ = DIBIR
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holiday pay is double the daily wage per day. Unlike the rest-day helper, it ignores the
    ''' nExentos it receives and recomputes it from Dias.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim DIBIR(4) As Double
        Try
            With mTRABAJADOR

                If Dias > 0 Then

                    Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' nExentos becomes Dias rounded up to a whole number. 1.5 days give 2 and 2
                    ' days give 2, so with minimum wage 100 the limit for 1.5 days is 1000.
                    nExentos = IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                    Dim ExencionDePeriodo As Double = (SalarioMinimo * 5) * nExentos
                    DIBIR(0) = (.SueldoDiario * 2.0#) * Dias
                    If .SueldoDiario <= SalarioMinimo Then
                        DIBIR(1) = DIBIR(0)
                        DIBIR(3) = DIBIR(0)
                    Else
                        If DIBIR(0) / 2.0# <= ExencionDePeriodo Then
                            DIBIR(1) = DIBIR(0) / 2.0#
                            DIBIR(2) = DIBIR(0) / 2.0#
                            DIBIR(3) = DIBIR(0) / 2.0#
                        Else
                            DIBIR(1) = ExencionDePeriodo
                            DIBIR(2) = DIBIR(0) - ExencionDePeriodo
                            DIBIR(3) = ExencionDePeriodo
                        End If
                    End If

                    ' As in the other helpers, AcumEx plus this exemption is held to the limit,
                    ' and anything above it becomes taxable.
                    If AcumEx + DIBIR(3) > ExencionDePeriodo Then
                        DIBIR(1) = ExencionDePeriodo - AcumEx
                        If DIBIR(1) < 0 Then DIBIR(1) = 0
                        DIBIR(2) = DIBIR(0) - DIBIR(1)
                        DIBIR(3) = ExencionDePeriodo
                    Else
                        DIBIR(3) = AcumEx + DIBIR(3)
                    End If
                End If
            End With
            ' If an exception is caught, the message is shown and Nothing is returned, which the
            ' caller then fails to index.
            SUB_FESTIVO_ = DIBIR
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Manually entered double hours (10A): a captured Cap1 becomes Total, which is added to PGR1
    ''' and is fully taxable. It does not use the weekly exemption cap of p_10_HORAS_EXTRAS_.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado = True Then .Item("10A").Total = .Item("10A").Cap1
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

End Class
End Namespace
