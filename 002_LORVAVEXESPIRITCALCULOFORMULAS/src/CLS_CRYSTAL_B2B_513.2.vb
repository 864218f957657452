' Computes several payroll concepts for one worker by writing Total, Cap1, Exento and Gravado into
' the shared concept collection, keyed by codes such as "05", "08A" and "10". When a concept is
' flagged Capturado, its captured value is used; otherwise the amount is derived from the daily
' wage, period dates, and the UMA or DF minimum wage in gPARAMS02. Several routines add to running
' accumulators ("PGR1", "PGR2", "EXEN") instead of assigning them, so the order and number of
' calls in a run shape those totals. The overtime routine groups time records by week and splits
' hours into doubles and triples. It spends one weekly exemption allowance across doubles,
' holidays, rest days and fixed hours, using private helpers that return fixed-slot Double arrays.
' Each routine catches its own errors, shows them in a message box, and leaves the concepts as far
' as they were written.
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_B2B_513
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes pending days (DPEND) and their pay (05). A captured DPEND day count takes priority
    ''' over a captured 05 amount. Failing both, and only for operation "N", days are counted from
    ''' the last movement (A or R) or, with no movement, from the hire date. This applies only when
    ''' that date falls inside the previous period and nothing was paid in it. No value is returned;
    ''' results live in the concepts.
    ''' </summary>
    Public Function p_05_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, Operacion As String)
        Try
            With mCONCEPTOS
                ' Both totals start at zero so a path that sets nothing leaves no stale amount.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                If .Item("DPEND").Capturado = True Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        ' Captured DPEND is a day count: 05 gets the days in Cap1 and days times
                        ' SueldoDiario as amount, e.g. 3 days at 250 gives 750.
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf .Item("05").Capturado = True Then
                    If .Item("05").Cap1 <> 0 Then
                        ' A captured 05 is taken as the amount itself, and DPEND stays zero.
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else
                    If Operacion.Trim = "N" Then 'solo si la operacion es de Nomina Normal
                        ' PercPeriodoAnt = 0 limits this to workers paid nothing in the previous
                        ' period; the A/R comparison is made on the untrimmed value, while the
                        ' empty check below trims.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And
                                    mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' DateDiff by DayOfYear counts calendar days between the two
                                ' dates: a movement on the 10th and a period start on the 16th of
                                ' the same month give 6 days, and at a daily wage of 300, 1800 in
                                ' 05.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov,
                                                                                    mPERIODO.FechaInicial, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                                ' A date after the period start gives a negative count, clamped to
                                ' zero.
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                            ' Same count from the hire date when the worker has no recorded
                            ' movement.
                            If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And
                                mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso,
                                                                                    mPERIODO.FechaInicial, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If
                End If
                ' Pending-days pay is fully taxable.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            ' On any error the concepts keep whatever was written before the failure.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 06: a captured value replaces Total, otherwise the Total already in the collection
    ''' is kept; either way the whole amount is exempt.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Capturado = True Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 07: a captured value replaces Total; the amount is fully taxable and is added into
    ''' PGR1.
    ''' </summary>
    Public Function p_07_CompensacionRET(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado = True Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                ' += means PGR1 gathers every concept that feeds it, so each call adds again.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 07 for concept 08, also accumulated into PGR1.
    ''' </summary>
    Public Function p_08_CompensacionEXT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado = True Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 08A tops concept 31 up to 16 times the daily UMA or DF minimum wage, chosen by the
    ''' concept's AplicaUma flag ("SI" selects UMA). Concept 31 must be computed first; if its Total
    ''' is zero, 08A stays zero. A captured value replaces the calculation. The result is fully
    ''' taxable and added into PGR2.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("08A").Total = 0
                    ' Called on every run, captured or not, before the amount is set.
                    mTRABAJADOR.LoadKardexBasico()
                    If .Item("08A").Capturado = True Then
                        .Item("08A").Total = .Item("08A").Cap1
                    Else
                        Dim UMAS As Double = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim SUCC As Double = UMAS * 16
                        If .Item("31").Total <> 0 Then
                            ' Example: UMA 100 gives 1600; with 31 at 1200, 08A is 400; with 31 at
                            ' 2000 the difference is negative and is clamped to 0.
                            .Item("08A").Total = SUCC - .Item("31").Total
                            If .Item("08A").Total < 0 Then .Item("08A").Total = 0
                        End If
                    End If
                    .Item("PGR2").Total += .Item("08A").Total
                    .Item("08A").Exento = 0
                    .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes double (10), triple (11), holiday (17), rest-day (18) and fixed overtime (10C) pay
    ''' from time records. The first pass merges adjacent records of the same week. The second pass
    ''' splits each week's hours at 36 and charges exempt parts against one allowance. That
    ''' allowance, MontoDobles3, is 5 daily UMA or minimum wages (10 for "Q" periods) and is
    ''' consumed in the order doubles, holiday, rest day, fixed hours. Exempt sums collect in EX10,
    ''' EX17 and EX18 and finally go into EXEN.
    ''' </summary>
    Overridable Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' A Nothing collection leaves every concept untouched.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Dim Horas As CLS_TIEMPoEXTRA
        Dim Horas2 As CLS_TIEMPoEXTRA

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim MontoX As Double = 0
                        Dim MontoDobles As Double = 0
                        Dim MontoTriple01 As Double = 0
                        Dim MontoOtrosAnt As Double = 0
                        Dim MontoOtros As Double = 0
                        ' Only the 10, EX10 and 11 totals are reset; the Cap1 values and the 17,
                        ' 18, 10C, EX17 and EX18 totals are only added to below, so they keep what
                        ' they held on entry.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0
                        Dim ACUM As Double = 0
                        Dim mList As New CLS_TIEMPoEXTRA_COLLECTION
                        ' nExentos counts input records, not weeks, and is handed to each helper.
                        Dim nExentos As Integer = 0
                        Dim Semana As Integer
                        For Each Horas2 In mCONCEPTOSHrs
                            nExentos = nExentos + 1
                            ' Records merge only when adjacent ones share a week number, so input
                            ' is expected in week order; Semana starts at the Integer default 0,
                            ' and the list is keyed by the week as a string.
                            If Horas2.Semana <> Semana Then
                                Horas = New CLS_TIEMPoEXTRA
                                Horas.ClaveConcepto = Horas2.Semana.ToString
                            Else
                                Horas = mList(Horas2.Semana.ToString)
                            End If
                            Horas.DescansoActuales += Horas2.DescansoActuales
                            Horas.DescansoAnteriores += Horas2.DescansoAnteriores
                            Horas.DescansoTotal += Horas2.DescansoTotal
                            Horas.FestivoActual += Horas2.FestivoActual
                            Horas.FestivoAnteriores += Horas2.FestivoAnteriores
                            Horas.FestivoTotal += Horas2.FestivoTotal
                            Horas.HorasExtraActuales += Horas2.HorasExtraActuales
                            Horas.HorasExtraAnteriores += Horas2.HorasExtraAnteriores
                            Horas.HorasExtraTotales += Horas2.HorasExtraTotales
                            Horas.HorasExtra_fijas += Horas2.HorasExtra_fijas
                            Horas.ClavePeriodo = Horas2.ClavePeriodo
                            Horas.Semana = Horas2.Semana
                            mList.Add(Horas)
                            Semana = Horas2.Semana
                        Next
                        Semana = 0
                        Dim HorasDobles As Integer
                        Dim MontoDobles3 As Double
                        ' The allowance base follows concept 10's Exento_UMA flag, while the
                        ' holiday, rest-day and fixed helpers receive their own concept's flag.
                        Dim UMA_Dia As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        For Each Horas2 In mList
                            ' Recomputed on every week row, so each week gets a fresh allowance:
                            ' with UMA 100, a weekly period gives 500 and a "Q" period 1000.
                            HorasDobles = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            MontoDobles3 = UMA_Dia * HorasDobles
                            ' MontoX, the week's running exempt amount passed as AcumEx, restarts
                            ' when the week changes.
                            If Horas2.Semana <> Semana Then
                                MontoX = 0
                            End If
                            Dim mConceptoDobles As Integer = 36
                            Dim m33 As Integer = 100
                            ' The first 36 actual hours are doubles and the rest triples: 40 hours
                            ' give 36 and 4, 20 hours give 20 and 0.
                            Horas2.HorasExtraDobles += IIf(Horas2.HorasExtraActuales >= mConceptoDobles, mConceptoDobles, Horas2.HorasExtraActuales)
                            Horas2.HorasExtraTriples += IIf(Horas2.HorasExtraActuales >= mConceptoDobles, Horas2.HorasExtraActuales - mConceptoDobles, 0)
                            ' Every posting below depends on IsSemanaTrunca of Horas being False,
                            ' and Semana only advances inside this block.
                            If Horas.IsSemanaTrunca = False Then
                                Dim DD() As Double
                                DD = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas2.HorasExtraDobles, 0, nExentos, MontoX, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += Horas2.HorasExtraDobles
                                .Item("10").Total += DD(0)
                                MontoX = MontoX + DD(1)
                                Dim ConceptoRegaCalculoX = DD(1)
                                ' If the doubles' exempt part reaches the remaining allowance,
                                ' only the allowance is exempted and it is used up. Otherwise the
                                ' exempt part is taken, the taxable part DD(2) goes to PGR1, and
                                ' the allowance shrinks, floored at 0. E.g. allowance 500 and
                                ' DD(1) 300 leave 200 for the holiday.
                                If ConceptoRegaCalculoX >= MontoDobles3 Then
                                    .Item("EX10").Total += MontoDobles3
                                    .Item("10").Exento += MontoDobles3
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    MontoDobles3 = 0
                                Else
                                    .Item("EX10").Total += DD(1)
                                    .Item("PGR1").Total += DD(2)
                                    .Item("10").Exento += DD(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    MontoDobles3 = MontoDobles3 - DD(1)
                                    MontoDobles3 = IIf(MontoDobles3 <= 0, 0, MontoDobles3)
                                End If
                                'triples-----
                                Dim DT() As Double
                                ' Triples have no exemption: the whole amount is taxable and added
                                ' to PGR1.
                                DT = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas2.HorasExtraTriples)
                                .Item("11").Cap1 += Horas2.HorasExtraTriples
                                .Item("11").Total += DT(0)
                                .Item("PGR1").Total += DT(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                                'Festivo-----
                                Dim DF() As Double
                                DF = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Horas2.FestivoActual, 0, nExentos, MontoX, .Item("17").Exento_UMA)
                                .Item("17").Cap1 += Horas2.FestivoActual
                                .Item("17").Total += DF(0)
                                ' MontoX grows by slot 3 of the holiday result, while the
                                ' allowance test uses slot 1.
                                MontoX = MontoX + DF(3)
                                Dim ConceptoRegaCalculoFestivo = DF(1)
                                ' And binds tighter than Or, so this reads: DF(1) reaches the
                                ' allowance, or allowance remains with a nonzero holiday total and
                                ' holiday hours. With allowance left, the whole DF(1) is exempted,
                                ' not capped at the allowance, and the allowance closes. With none
                                ' left, nothing is exempted and Gravado is refreshed.
                                If ConceptoRegaCalculoFestivo >= MontoDobles3 Or MontoDobles3 > 0 And .Item("17").Total <> 0 And Horas2.FestivoActual > 0 Then
                                    If MontoDobles3 > 0 Then
                                        .Item("EX17").Total += DF(1)
                                        .Item("17").Exento += DF(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        MontoDobles3 = 0
                                    Else
                                        If .Item("17").Total <> 0 And ConceptoRegaCalculoFestivo > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            MontoDobles3 = 0
                                        End If
                                    End If
                                Else
                                    ' A holiday exempt part below the allowance is exempted fully
                                    ' and reduces it, e.g. 200 left minus 150 leaves 50.
                                    If ConceptoRegaCalculoFestivo <> 0 Then
                                        .Item("EX17").Total += ConceptoRegaCalculoFestivo
                                        .Item("17").Exento += ConceptoRegaCalculoFestivo
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        MontoDobles3 = MontoDobles3 - ConceptoRegaCalculoFestivo
                                        MontoDobles3 = IIf(MontoDobles3 <= 0, 0, MontoDobles3)
                                    Else
                                        If .Item("17").Total <> 0 And ConceptoRegaCalculoFestivo > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            MontoDobles3 = 0
                                        End If
                                    End If
                                End If
                                'Descanso-----
                                Dim DD1() As Double
                                DD1 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Horas2.DescansoActuales, 0, nExentos, MontoX, .Item("18").Exento_UMA)
                                .Item("18").Cap1 += Horas2.DescansoActuales
                                .Item("18").Total += DD1(0)
                                MontoX = MontoX + DD1(3)
                                ' Rest days compare slot 3 with the allowance, but exempt slot 1
                                ' when below it.
                                Dim ConceptoRegaCalculoDescanso = DD1(3)
                                ' A result at or above a positive allowance exempts only the
                                ' allowance. A smaller positive one is exempted fully and reduces
                                ' it. Otherwise nothing is exempted and, when rest-day pay exists,
                                ' the allowance is zeroed.
                                If ConceptoRegaCalculoDescanso >= MontoDobles3 And MontoDobles3 > 0 Then
                                    .Item("EX18").Total += MontoDobles3
                                    .Item("18").Exento += MontoDobles3
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    MontoDobles3 = 0
                                Else
                                    If ConceptoRegaCalculoDescanso > 0 And MontoDobles3 > 0 And ConceptoRegaCalculoDescanso < MontoDobles3 Then
                                        .Item("EX18").Total += DD1(1)
                                        .Item("18").Exento += DD1(1)
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        MontoDobles3 = MontoDobles3 - DD1(1)
                                        MontoDobles3 = IIf(MontoDobles3 <= 0, 0, MontoDobles3)
                                    Else
                                        If .Item("18").Total <> 0 And ConceptoRegaCalculoDescanso >= 0 Then
                                            .Item("EX18").Total += 0
                                            .Item("18").Exento += 0
                                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                            MontoDobles3 = 0
                                        End If
                                    End If
                                End If
                                'Horas Extra Fijas-----
                                Dim DD2() As Double
                                ' Fixed overtime follows the same three cases using slot 1, and
                                ' its exemption is reported under EX10 together with the doubles.
                                DD2 = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, Horas2.HorasExtra_fijas, 0, nExentos, MontoX, .Item("10C").Exento_UMA)
                                .Item("10C").Cap1 += Horas2.HorasExtra_fijas
                                .Item("10C").Total += DD2(0)
                                MontoX = MontoX + DD2(1)
                                Dim ConceptoRegaCalculoExtraFij = DD2(1)
                                If ConceptoRegaCalculoExtraFij >= MontoDobles3 And MontoDobles3 > 0 Then
                                    .Item("EX10").Total += MontoDobles3
                                    .Item("10C").Exento += MontoDobles3
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    MontoDobles3 = 0
                                Else
                                    If ConceptoRegaCalculoExtraFij > 0 And MontoDobles3 > 0 And ConceptoRegaCalculoExtraFij < MontoDobles3 Then
                                        .Item("EX10").Total += DD2(1)
                                        .Item("10C").Exento += DD2(1)
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                        MontoDobles3 = MontoDobles3 - DD2(1)
                                        MontoDobles3 = IIf(MontoDobles3 <= 0, 0, MontoDobles3)
                                    Else
                                        If .Item("10C").Total <> 0 And ConceptoRegaCalculoExtraFij >= 0 Then
                                            .Item("EX10").Total += 0
                                            .Item("10C").Exento += 0
                                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                            MontoDobles3 = 0
                                        End If
                                    End If
                                End If
                                Semana = Horas2.Semana
                            End If
                        Next
                        ' All three exempt accumulators go into EXEN, including anything EX17 and
                        ' EX18 held on entry.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total
                    End With
                End With
            End With
        Catch ex As Exception
            ' If a helper fails it returns Nothing, and indexing that array lands here; concepts
            ' keep their partial updates.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Triple-hour pay is the daily wage over 8 hours, times 3, times hours, e.g. 400/8*3*4 = 600.
    ''' Slot 0 is gross and slot 2 taxable, equal because triples have no exemption. Slots 1 and 3
    ''' stay 0, and zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc, Horas As Double) As Double()
        Dim Resultado(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Resultado(0) = .SueldoDiario / 8 * 3 * Horas
                    Resultado(2) = Resultado(0)
                    Resultado(2) = Resultado(0)
                End If
            End With
            Return Resultado
        Catch ex As Exception
            ' After the message the function falls through and returns Nothing.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Double-hour pay with exemption. Slot 0 is wage/8*2*hours; slot 1 is the exempt part, slot 2
    ''' the taxable part, and slot 3 the running exempt total including AcumEx, capped at the limit.
    ''' A wage at or below the DF minimum wage is fully exempt; otherwise half is exempt, up to 5
    ''' (or 10 for "Q") daily UMA or minimum wages. Zero or negative hours return zeros, and
    ''' MontoAnterior and nExentos are not read.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double, MontoAnterior As Double, nExentos As Integer, AcumEx As Double, ExentoUMA As Boolean) As Double()
        Dim Resultado(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        Dim UMA_DIA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim nHorasReducidas As Double = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)
                        Dim ExentoHoras As Double = UMA_DIA * nHorasReducidas
                        Resultado(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas  'formula de calculo
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            Resultado(1) = Resultado(0)
                            Resultado(3) = Resultado(0)
                        Else
                            ' Example: wage 400, 10 hours, UMA 100 on a weekly period gives 1000
                            ' gross; half is 500, equal to the 500 cap, so 500 is exempt and 500
                            ' taxable.
                            If Resultado(0) / 2 <= ExentoHoras Then
                                Resultado(1) = Resultado(0) / 2
                                Resultado(2) = Resultado(0) / 2
                                Resultado(3) = Resultado(0) / 2
                            Else
                                Resultado(1) = ExentoHoras
                                Resultado(2) = Resultado(0) - ExentoHoras
                                Resultado(3) = ExentoHoras
                            End If
                        End If

                        ' Earlier exempt amounts in the week leave only the rest of the cap: with
                        ' AcumEx 200 in the example, 300 is exempt, 700 taxable, and slot 3 is
                        ' 500.
                        If AcumEx + Resultado(3) > ExentoHoras Then
                            Resultado(1) = ExentoHoras - AcumEx
                            If Resultado(1) < 0 Then Resultado(1) = 0
                            Resultado(2) = Resultado(0) - Resultado(1)
                            Resultado(3) = ExentoHoras
                        Else
                            Resultado(3) = AcumEx + Resultado(3)
                        End If
                    End If
                End With
            End With
            Return Resultado
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fixed overtime divides the wage by 7 rather than 8, always caps at 5 daily UMA or minimum
    ''' wages whatever the category, and ignores AcumEx, so each call is capped on its own. Example:
    ''' wage 350 and 3 hours give 300 gross, 150 exempt and 150 taxable, with slot 3 equal to the
    ''' exempt part.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double, MontoAnterior As Double, nExentos As Integer, AcumEx As Double, ExentoUMA As Boolean) As Double()
        Dim Resultado(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        Dim UMA_DIA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim MontoExentoDobles01 = UMA_DIA * 5
                        Resultado(0) = mTRABAJADOR.SueldoDiario / 7 * 2 * Horas  'formula de calculo
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            Resultado(1) = Resultado(0)
                            Resultado(3) = Resultado(0)
                        Else
                            If Resultado(0) / 2 <= MontoExentoDobles01 Then
                                Resultado(1) = Resultado(0) / 2
                                Resultado(2) = Resultado(0) / 2
                                Resultado(3) = Resultado(0) / 2
                            Else
                                Resultado(1) = MontoExentoDobles01
                                Resultado(2) = Resultado(0) - MontoExentoDobles01
                                Resultado(3) = MontoExentoDobles01
                            End If
                        End If
                    End If
                End With
            End With
            Return Resultado
        Catch ex As Exception
            ' As in the other helpers, an error makes the function return Nothing.
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

End Class
