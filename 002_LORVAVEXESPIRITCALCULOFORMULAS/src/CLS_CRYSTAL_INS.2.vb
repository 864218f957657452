' Works out a worker's perception concepts for one payroll period. Each function reads the worker,
' the period and a concept collection keyed by code, and writes Total, Exento and Gravado on those
' items. Several functions also add into shared accumulator items (PGR1, PGR2, EXEN) with +=, so
' those items must start at zero and each function should run once per calculation. Order matters:
' p_08A_CompensacionCCT reads concept 31's Total, so concept 31 has to be computed first. The
' overtime function groups time records by week and spends one weekly exemption budget across
' double overtime, holidays, rest days and fixed overtime, in that order.
Imports LORVAVEX.ESPIRIT.Formulas
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL_INS
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Precedence is: captured days in DPEND first, then a captured amount in 05, then an automatic
    ''' day count only when Operacion is "N". The function returns no value; its results are left on
    ''' the concept items.
    ''' </summary>
    Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            With mCONCEPTOS
                ' Both totals are zeroed first, so a concept that no branch assigns ends at zero
                ' instead of keeping the value from an earlier run.
                .item("DPEND").Total = 0
                .item("05").Total = 0

                ' A captured DPEND with Cap1 = 0 stops here and leaves both totals at zero; the
                ' later branches are not tried.
                If .item("DPEND").Capturado Then
                    If .item("DPEND").Cap1 <> 0 Then
                        .item("DPEND").Total = .item("DPEND").Cap1
                        ' 05.Cap1 carries the day count, so the amount in 05 keeps its day basis
                        ' next to it.
                        .item("05").Cap1 = .item("DPEND").Total
                        .item("05").Total = .item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf .item("05").Capturado Then
                    ' A captured 05 is taken as a money amount as it stands; it is not multiplied
                    ' by the daily wage.
                    If .item("05").Cap1 <> 0 Then .item("05").Total = .item("05").Cap1

                ElseIf Operacion.Trim = "N" Then

                    ' The automatic count applies only when the worker had no perceptions in the
                    ' previous period and the last movement is "A" or "R". That movement's date
                    ' must also fall inside the previous period.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff by DayOfYear counts calendar days. Example: a movement on
                            ' the 10th and a period starting on the 16th give 6 days; at
                            ' SueldoDiario 300, concept 05 totals 1800.
                            .item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            ' If the movement date is after the period start, DateDiff is
                            ' negative, and the count is clamped to zero.
                            If .item("DPEND").Total < 0 Then .item("DPEND").Total = 0
                            .item("05").Cap1 = .item("DPEND").Total
                            .item("05").Total = .item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                        If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            .item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                            If .item("DPEND").Total < 0 Then .item("DPEND").Total = 0
                            .item("05").Cap1 = .item("DPEND").Total
                            .item("05").Total = .item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If

                End If
                ' Pending days are fully taxed whichever branch set the total.
                .item("05").Exento = 0
                .item("05").Gravado = .item("05").Total - .item("05").Exento
            End With
        Catch ex As Exception
            ' An error is only shown to the user. Items keep whatever was written before the
            ' failure, and the calculation goes on.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured value replaces Total. Otherwise Total is not reset here and keeps whatever value
    ''' it already had. The whole amount is exempt.
    ''' </summary>
    Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .item("06").Capturado Then
                    .item("06").Total = .item("06").Cap1
                End If
                .item("06").Exento = .item("06").Total
                .item("06").Gravado = 0 'No grava
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 becomes the total. The result is fully taxed and also added into PGR1.
    ''' </summary>
    Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .item("07").Capturado Then
                    .item("07").Total = .item("07").Cap1
                End If
                ' The += means PGR1 gathers the amounts of several concepts (07, 08, 10, 11)
                ' within one calculation.
                .item("PGR1").Total += .item("07").Total
                .item("07").Exento = 0
                .item("07").Gravado = .item("07").Total - .item("07").Exento 'Grava todo
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rules as concept 07, applied to concept 08, and also adds into PGR1.
    ''' </summary>
    Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .item("08").Capturado Then
                    .item("08").Total = .item("08").Cap1
                End If
                .item("PGR1").Total += .item("08").Total
                .item("08").Exento = 0
                .item("08").Gravado = .item("08").Total - .item("08").Exento 'Grava todo
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The amount is either captured, or derived as 16 times a daily base minus concept 31's total.
    ''' The result is added into PGR2 and fully taxed.
    ''' </summary>
    Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' The collection is named explicitly because the inner With block refers to
                    ' the worker.
                    mCONCEPTOS.item("08A").Total = 0
                    ' LoadKardexBasico runs on every call, even when the amount is captured.
                    .LoadKardexBasico()
                End With

                If .item("08A").Capturado Then
                    .item("08A").Total = .item("08A").Cap1
                Else

                    ' The UMA is used only when AplicaUma is exactly "SI"; any other value selects
                    ' SalarioMinimoDf.
                    Dim vMultiplo As Double = IIf(.item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim vImporte As Double = vMultiplo * 16
                    ' If concept 31 is zero, 08A stays at zero. Example: a base of 100 gives 1600,
                    ' and a concept 31 total of 1200 leaves 400. The result is negative when 31
                    ' exceeds 16 times the base.
                    If .item("31").Total <> 0 Then
                        .item("08A").Total = vImporte - .item("31").Total
                    End If
                End If
                ' This concept accumulates into PGR2, unlike 07 and 08, which use PGR1.
                .item("PGR2").Total += .item("08A").Total
                .item("08A").Exento = 0
                .item("08A").Gravado = .item("08A").Total - .item("08A").Exento 'Grava todo
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds weekly sums from the time records, then pays each week's double, triple, holiday,
    ''' rest-day and fixed hours through helper functions. It splits exempt from taxed amounts
    ''' against a weekly budget that each concept draws down in turn.
    ''' </summary>
    Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no time records, the function leaves even 10, EX10 and 11 untouched.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim Hrs As CLS_TIEMPoEXTRA
                        Dim HrsSemana As CLS_TIEMPoEXTRA
                        ' Only 10, EX10 and 11 are zeroed here. Items 17, 18, 10C, EX17, EX18 and
                        ' EXEN only receive += below, so they need to start at zero.
                        .item("10").Total = 0
                        .item("EX10").Total = 0
                        .item("11").Total = 0
                        Dim DobleExentoAnterior As Double
                        Dim SumaHrsExtras As CLS_TIEMPoEXTRA_COLLECTION
                        DobleExentoAnterior = 0

                        SumaHrsExtras = New CLS_TIEMPoEXTRA_COLLECTION
                        Dim nSemana As Integer = 0
                        Dim Cuenta As Integer = 0
                        ' Records are merged only with the record just before them when both have
                        ' the same Semana, so the input is expected in week order. Cuenta counts
                        ' raw records, not weeks.
                        For Each Hrs In mCONCEPTOSHrs

                            Cuenta += 1

                            If Hrs.Semana = nSemana Then
                                HrsSemana = SumaHrsExtras(Hrs.Semana.ToString)
                            Else
                                HrsSemana = New CLS_TIEMPoEXTRA
                                HrsSemana.ClaveConcepto = Hrs.Semana.ToString

                            End If
                            HrsSemana.DescansoActuales += Hrs.DescansoActuales
                            HrsSemana.DescansoAnteriores += Hrs.DescansoAnteriores
                            HrsSemana.DescansoTotal += Hrs.DescansoTotal
                            HrsSemana.FestivoActual += Hrs.FestivoActual
                            HrsSemana.FestivoAnteriores += Hrs.FestivoAnteriores
                            HrsSemana.FestivoTotal += Hrs.FestivoTotal
                            HrsSemana.HorasExtraActuales += Hrs.HorasExtraActuales
                            HrsSemana.HorasExtraAnteriores += Hrs.HorasExtraAnteriores
                            HrsSemana.HorasExtraTotales += Hrs.HorasExtraTotales
                            HrsSemana.HorasExtra_fijas += Hrs.HorasExtra_fijas
                            HrsSemana.ClavePeriodo = Hrs.ClavePeriodo
                            HrsSemana.Semana = Hrs.Semana
                            SumaHrsExtras.Add(HrsSemana)
                            nSemana = Hrs.Semana
                        Next

                        nSemana = 0
                        Dim vMultiplo As Double = IIf(.item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim multiplicadorExtras As Integer
                        For Each Hrs In SumaHrsExtras
                            ' Categories starting with "Q" get 10 times the daily base as a
                            ' budget; others get 5. Example: a UMA of 100 gives a weekly budget of
                            ' 500.
                            multiplicadorExtras = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            Dim Hr As Double

                            ' Hr is recomputed on every pass, so budget left unused in one week
                            ' does not carry into the next.
                            Hr = vMultiplo * multiplicadorExtras
                            If Hrs.Semana = nSemana Then
                            Else
                                ' The running exempt total passed to the helpers restarts whenever
                                ' the week number changes.
                                DobleExentoAnterior = 0
                            End If
                            ' The record count is passed as nExentos, which the shown helpers do
                            ' not read.
                            Dim AcumExentos As Double = Cuenta
                            Dim TopeHrsExtras As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            Dim Limite As Integer = TopeHrsExtras
                            ' Up to the limit the hours are double, and the rest are triple.
                            ' Example: outside "Q" (limit 9), 12 hours give 9 double and 3 triple.
                            ' Both are added with +=, onto any value the record already holds.
                            Hrs.HorasExtraDobles += IIf(Hrs.HorasExtraActuales >= Limite, Limite, Hrs.HorasExtraActuales)
                            Hrs.HorasExtraTriples += IIf(Hrs.HorasExtraActuales >= Limite, Hrs.HorasExtraActuales - Limite, 0)
                            Dim ExceHrExtra As Double
                            If Not HrsSemana.IsSemanaTrunca Then
                                Dim Horas10 As Double()
                                ' The helper returns pay in (0), the exempt part in (1), the taxed
                                ' part in (2) and the running exempt total in (3).
                                ' DobleExentoAnterior is passed in as that running total.
                                Horas10 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Hrs.HorasExtraDobles, 0, AcumExentos, DobleExentoAnterior, .item("10").Exento_UMA)
                                .item("10").Cap1 += Hrs.HorasExtraDobles
                                .item("10").Total += Horas10(0)
                                DobleExentoAnterior += Horas10(3)
                                ExceHrExtra = Horas10(1)
                                ' When the exempt part covers the remaining budget, only the
                                ' budget becomes exempt and the budget is spent. PGR1 is not
                                ' updated on this path.
                                If ExceHrExtra >= Hr Then
                                    .item("EX10").Total += Hr
                                    .item("10").Exento += Hr
                                    .item("10").Gravado = .item("10").Total - .item("10").Exento
                                    Hr = 0
                                Else
                                    ' Otherwise the whole exempt part counts, the taxed part goes
                                    ' into PGR1, and the budget shrinks, never below zero.
                                    .item("EX10").Total += Horas10(1)
                                    .item("PGR1").Total += Horas10(2)
                                    .item("10").Exento += Horas10(1)
                                    .item("10").Gravado = .item("10").Total - .item("10").Exento
                                    Hr -= Horas10(1)
                                    Hr = IIf(Hr <= 0, 0, Hr)
                                End If
                                Dim Horas11 As Double()
                                ' Triple hours are fully taxed. Their pay goes into PGR1, and
                                ' 11.Exento is set back to zero on each week.
                                Horas11 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Hrs.HorasExtraTriples)
                                .item("11").Cap1 += Hrs.HorasExtraTriples
                                .item("11").Total += Horas11(0)
                                .item("PGR1").Total += Horas11(2)
                                .item("11").Exento = 0
                                .item("11").Gravado = .item("11").Total - .item("11").Exento
                                Dim Horas17 As Double()
                                ' Elements (0), (1) and (3) of SUB_FESTIVO_'s result are read as
                                ' pay, exempt part and running exempt total.
                                Horas17 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Hrs.FestivoActual, 0, AcumExentos, DobleExentoAnterior, .item("17").Exento_UMA)
                                .item("17").Cap1 += Hrs.FestivoActual
                                .item("17").Total += Horas17(0)
                                DobleExentoAnterior += Horas17(3)
                                ExceHrExtra = Horas17(1)
                                ' With budget left and holiday pay present, the helper's exempt
                                ' part is taken up to the remaining budget and whatever budget
                                ' remains is dropped for this week.
                                If ExceHrExtra >= Hr Or (Hr > 0 And .item("17").Total <> 0 And Hrs.FestivoActual > 0) Then
                                    If Hr > 0 Then
                                        .item("EX17").Total += Math.Min(Horas17(1), Hr)
                                        .item("17").Exento += Math.Min(Horas17(1), Hr)
                                        .item("17").Gravado = .item("17").Total - .item("17").Exento
                                        Hr = 0
                                    Else
                                        If .item("17").Total <> 0 And ExceHrExtra > 0 Then
                                            .item("EX17").Total += 0
                                            .item("17").Exento += 0
                                            .item("17").Gravado = .item("17").Total - .item("17").Exento
                                            Hr = 0
                                        End If
                                    End If
                                Else
                                    ' With budget left and no holiday pay in play, a non-zero
                                    ' exempt part is taken whole and the budget shrinks, never
                                    ' below zero.
                                    If ExceHrExtra <> 0 Then
                                        .item("EX17").Total += ExceHrExtra
                                        .item("17").Exento += ExceHrExtra
                                        .item("17").Gravado = .item("17").Total - .item("17").Exento
                                        Hr -= ExceHrExtra
                                        Hr = IIf(Hr <= 0, 0, Hr)
                                    Else
                                        If .item("17").Total <> 0 And ExceHrExtra > 0 Then
                                            .item("EX17").Total += 0
                                            .item("17").Exento += 0
                                            .item("17").Gravado = .item("17").Total - .item("17").Exento
                                            Hr = 0
                                        End If
                                    End If
                                End If
                                Dim Horas18 As Double()
                                ' Rest-day pay is checked against the budget using the helper's
                                ' element (3). The amount added on the partial path is element
                                ' (1).
                                Horas18 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Hrs.DescansoActuales, 0, AcumExentos, DobleExentoAnterior, .item("18").Exento_UMA)
                                .item("18").Cap1 += Hrs.DescansoActuales
                                .item("18").Total += Horas18(0)
                                DobleExentoAnterior += Horas18(3)
                                ExceHrExtra = Horas18(3)
                                If ExceHrExtra >= Hr And Hr > 0 Then
                                    .item("EX18").Total += Hr
                                    .item("18").Exento += Hr
                                    .item("18").Gravado = .item("18").Total - .item("18").Exento
                                    Hr = 0
                                Else
                                    If ExceHrExtra > 0 And Hr > 0 And ExceHrExtra < Hr Then
                                        .item("EX18").Total += Horas18(1)
                                        .item("18").Exento += Horas18(1)
                                        .item("18").Gravado = .item("18").Total - .item("18").Exento
                                        Hr -= Horas18(1)
                                        Hr = IIf(Hr <= 0, 0, Hr)
                                    Else
                                        ' When the budget is already zero, or element (3) is zero,
                                        ' nothing more is exempted. Gravado is refreshed and the
                                        ' budget is cleared.
                                        If .item("18").Total <> 0 And ExceHrExtra >= 0 Then
                                            .item("EX18").Total += 0
                                            .item("18").Exento += 0
                                            .item("18").Gravado = .item("18").Total - .item("18").Exento
                                            Hr = 0
                                        End If
                                    End If
                                End If
                                Dim Horas10C As Double()
                                ' For fixed overtime, element (1) of the result is added to the
                                ' running total, where the other concepts add element (3).
                                Horas10C = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, Hrs.HorasExtra_fijas, 0, AcumExentos, DobleExentoAnterior, .item("10C").Exento_UMA)
                                .item("10C").Cap1 += Hrs.HorasExtra_fijas
                                .item("10C").Total += Horas10C(0)
                                DobleExentoAnterior += Horas10C(1)
                                ExceHrExtra = Horas10C(1)
                                If ExceHrExtra >= Hr And Hr > 0 Then
                                    ' Fixed overtime's exempt amount is booked in EX10, which it
                                    ' shares with concept 10.
                                    .item("EX10").Total += Hr
                                    .item("10C").Exento += Hr
                                    .item("10C").Gravado = .item("10C").Total - .item("10C").Exento
                                    Hr = 0
                                Else
                                    If ExceHrExtra > 0 And Hr > 0 And ExceHrExtra < Hr Then
                                        .item("EX10").Total += Horas10C(1)
                                        .item("10C").Exento += Horas10C(1)
                                        .item("10C").Gravado = .item("10C").Total - .item("10C").Exento
                                        Hr -= Horas18(1)
                                        Hr = IIf(Hr <= 0, 0, Hr)
                                    Else
                                        If .item("10C").Total <> 0 And ExceHrExtra >= 0 Then
                                            .item("EX10").Total += 0
                                            .item("10C").Exento += 0
                                            .item("10C").Gravado = .item("10C").Total - .item("10C").Exento
                                            Hr = 0
                                        End If
                                    End If
                                End If
                                nSemana = Hrs.Semana

                            End If
                        Next
                        ' EX10, EX17 and EX18 are all added onto EXEN. EX10 already includes the
                        ' exempt part of fixed overtime.
                        .item("EXEN").Total += .item("EX10").Total
                        .item("EXEN").Total += .item("EX17").Total
                        .item("EXEN").Total += .item("EX18").Total

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

#Region "Horas Extras"

    ''' <summary>
    ''' Pays hours at three times the hourly rate, taken as SueldoDiario / 8. Example: a wage of 400
    ''' and 3 hours give 450 in (0) and in (2). Element (1) stays zero, and zero or negative hours
    ''' return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Try
            With mTRABAJADOR
                Dim mHRS(3) As Double
                If Horas > 0 Then
                    mHRS(0) = .SueldoDiario / 8 * 3 * Horas
                    mHRS(2) = mHRS(0)
                    mHRS(2) = mHRS(0)
                End If
                Return mHRS
            End With
        Catch ex As Exception
            ' After an error the function returns Nothing, so the caller's indexing fails and the
            ' caller's own message is shown.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays hours at double the hourly rate, SueldoDiario / 8. It splits the pay into exempt and
    ''' taxed parts under a limit of 5 or 10 times the daily base, then caps the exempt part against
    ''' AcumEx. The array has five slots, and (4) is never set.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            With mPERIODO
                With mTRABAJADOR
                    Dim vMultiplo As Double
                    Dim limiteMonto As Double
                    Dim mHRS(4) As Double
                    If Horas > 0 Then
                        vMultiplo = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim exentoPeriodo As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        limiteMonto = vMultiplo * exentoPeriodo
                        mHRS(0) = .SueldoDiario / 8 * 2 * Horas
                        ' At or below the minimum wage, the whole pay is exempt and (2) stays
                        ' zero.
                        If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            mHRS(1) = mHRS(0)
                            mHRS(3) = mHRS(0)
                        Else
                            ' Above it, half the pay is exempt, up to the limit. Example: a wage
                            ' of 400 and 9 hours pay 900; half is 450, which is under a limit of
                            ' 500, so 450 is exempt and 450 taxed.
                            If mHRS(0) / 2 <= limiteMonto Then
                                mHRS(1) = mHRS(0) / 2
                                mHRS(2) = mHRS(0) / 2
                                mHRS(3) = mHRS(0) / 2
                            Else
                                mHRS(1) = limiteMonto
                                mHRS(2) = mHRS(0) - limiteMonto
                                mHRS(3) = limiteMonto
                            End If
                        End If

                        ' The exempt part is capped so the running total never passes the limit.
                        ' Example: AcumEx 300 plus 450 exceeds 500, so (1) becomes 200 and (3)
                        ' becomes 500. Otherwise (3) returns AcumEx plus this exempt part.
                        If AcumEx + mHRS(3) > limiteMonto Then
                            mHRS(1) = limiteMonto - AcumEx
                            If mHRS(1) < 0 Then mHRS(1) = 0
                            mHRS(3) = limiteMonto
                        Else
                            mHRS(3) = AcumEx + mHRS(3)
                        End If
                    End If
                    Return mHRS
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like the double-hours helper but uses SueldoDiario / 7. The limit is always 5 times
    ''' the base, whatever the category, and there is no AcumEx cap. Example: a wage of 350 and 2
    ''' hours pay 200, of which 100 is exempt when the limit allows.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            With mPERIODO
                With mTRABAJADOR
                    Dim vMultiplo As Double
                    Dim limiteMonto As Double
                    Dim mHRS(4) As Double
                    If Horas > 0 Then
                        vMultiplo = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        limiteMonto = vMultiplo * 5
                        mHRS(0) = .SueldoDiario / 7 * 2 * Horas
                        If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            mHRS(1) = mHRS(0)
                            mHRS(3) = mHRS(0)
                        Else
                            If mHRS(0) / 2 <= limiteMonto Then
                                mHRS(1) = mHRS(0) / 2
                                mHRS(2) = mHRS(0) / 2
                                mHRS(3) = mHRS(0) / 2
                            Else
                                mHRS(1) = limiteMonto
                                mHRS(2) = mHRS(0) - limiteMonto
                                mHRS(3) = limiteMonto
                            End If
                        End If

                    End If

                    Return mHRS
                End With
            End With
        Catch ex As Exception
            ' On error the result is Nothing, and the caller's indexing then raises its own
            ' message.
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function


#End Region

#End Region

End Class
