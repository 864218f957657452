' Computes payroll concept amounts for one worker and one period, writing Total, Exento and
' Gravado into items of the concepts collection, which are looked up by string keys such as "05",
' "10" or "EX17". Each public p_ routine handles one concept family: pending days, the
' housing-fund refund, overtime, double shifts, and worked holidays and rest days. The overtime
' routine first merges time-extra entries into one record per week. It then splits each week's
' hours into double and triple and passes double hours, holiday days, rest days and fixed hours to
' private helpers, which return pay and exempt amounts in a small Double array. A weekly exempt
' budget is consumed by concepts 10, 17 and 18 in that order, and the running amount dblResto10 is
' passed from helper to helper as their AcumEx argument. Every routine catches its exceptions,
' shows the message in a message box and returns without rethrowing.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.CALCULO.COLLECTIONS
Imports LORVAVEX.ZALBENO.CALCULO.CLASES

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

Partial Public Class CLS_DISENO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Fills pending-day concepts DPEND (days) and 05 (amount) in three ways, in order of priority.
    ''' The first is a captured DPEND day count. The second is a captured 05 amount. The third is an
    ''' automatic count of days between the worker's last hire or re-entry movement and the start of
    ''' this period. The function never assigns its own return value, so it returns Nothing; callers
    ''' read the results from mCONCEPTOS.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim lngDifFechasFaltas As Double
        Try
            With mCONCEPTOS
                ' Both totals are zeroed first, so any path that sets neither of them, such as a
                ' captured DPEND with Cap1 = 0, leaves both at zero.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado = True Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        ' Captured days are scaled by 1.1666 before pricing. For example, Cap1 = 3
                        ' gives 3.4998 days, and with a daily wage of 200 concept 05 totals
                        ' 699.96. The scaled day count is also copied into 05.Cap1.
                        .Item("DPEND").Total = .Item("DPEND").Cap1 * 1.1666
                        .Item("05").Cap1 = .Item("DPEND").Total
                        ' Both category branches compute the same product, so the period category
                        ' makes no difference on the captured-days path.
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                Else
                    ' With DPEND not captured, a captured 05 takes Cap1 directly as the money
                    ' amount. A Cap1 of zero leaves the total at the zero set above.
                    If .Item("05").Capturado = True Then
                        If .Item("05").Cap1 <> 0 Then
                            .Item("05").Total = .Item("05").Cap1
                        End If
                    Else
                        ' The automatic count runs only when the worker had no perceptions in the
                        ' previous period and the last movement is "A" or "R". Any other
                        ' combination leaves both totals at zero.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And
                            (mTRABAJADOR.UltimoMovimiento = "A" Or
                             mTRABAJADOR.UltimoMovimiento = "R") Then
                            ' The last movement date must fall inside the previous period, bounds
                            ' included; otherwise nothing is counted.
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And
                                mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' DateDiff by DayOfYear yields whole calendar days. For example, a
                                ' movement on the 10th and a period starting on the 16th give 6
                                ' days.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear,
                                                                mTRABAJADOR.FechaUltimoMov,
                                                                mPERIODO.FechaInicial)
                                ' A movement dated after the period start would give a negative
                                ' count, so it is floored to zero.
                                If .Item("DPEND").Total < 0 Then
                                    .Item("DPEND").Total = 0
                                End If
                                .Item("05").Cap1 = .Item("DPEND").Total
                                ' Here the 1.1666 factor is applied only for categories starting
                                ' with "S", and it is applied to the money amount, not to the day
                                ' count. For example, 6 days × 200 × 1.1666 = 1399.92, while other
                                ' categories get 6 × 200 = 1200.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario * 1.1666
                                Else
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If
                            End If
                        End If
                    End If
                End If
                ' Concept 05 is always fully taxable: Exento is forced to zero, so Gravado equals
                ' Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As System.Exception
            ' Errors, including a missing concept key, are only shown to the user. Values already
            ' written before the failure stay in the collection.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Refund concept 06 is fully exempt. When captured, its total is Cap1; when not captured,
    ''' whatever Total it already holds is kept and classified as exempt.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("06").Capturado = True Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                ' Exento mirrors Total and Gravado is forced to zero, so none of this concept adds
                ' to taxable income.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overtime engine. It groups mCONCEPTOSHrs by week, splits each week's current extra hours
    ''' into doubles (up to 9, or 18 for "Q" categories) and triples, and prices doubles, triples,
    ''' holidays, rest days and fixed hours through the private helpers. It accumulates Cap1, Total,
    ''' Exento and Gravado of concepts 10, 11, 17, 18 and 10C, plus the exempt mirrors EX10, EX17
    ''' and EX18. Their sum is finally added to EXEN.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim dblExentosHE As Double
        Dim intDiasHE As Integer
        Dim dblSDM As Double
        Dim intNumHrsExentoHDobles As Integer
        Dim dblNumExentosSemana As Double
        Dim dblExentoHE10 As Double
        Dim dblResto10 As Double
        Dim dblAcumExHDobles() As Double
        Dim dblResto11 As Double
        Dim dblBanco10 As Double
        Dim cont As Integer
        Dim sinMatriz As Double
        Dim dblExentoFestivo As Double
        Dim dblBanco17 As Double
        Dim intNumDiasDescansos As Double
        Dim dblExentoDescanso As Integer
        Dim dblBanco18 As Double
        Dim filtro As Integer
        Dim conceptosSemana As CLS_TIEMPoEXTRA
        Dim conceptosPeriodo As CLS_TIEMPoEXTRA_COLLECTION
        Dim UnConceptoHrs As CLS_TIEMPoEXTRA
        Dim SemanaAnt As Integer
        Dim dblExentoHE As Double
        Dim intCont As Integer

        ' With no time-extra collection the function leaves every concept untouched and returns
        ' Nothing.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' Only these three totals are cleared. Cap1, Exento and the totals of 17,
                        ' 18, 10C, EX17 and EX18 are added to with +=, so any values they hold on
                        ' entry carry into the results.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0
                        dblResto10 = 0
                        conceptosPeriodo = New CLS_TIEMPoEXTRA_COLLECTION
                        cont = 0
                        ' Entries are merged only while consecutive entries share the same Semana,
                        ' so entries of one week must be adjacent for them to be summed into a
                        ' single weekly record keyed by the week number as text.
                        For Each UnConceptoHrs In mCONCEPTOSHrs
                            cont += 1
                            ' SemanaAnt starts at 0, so the first entry always starts a new weekly
                            ' record unless its Semana is 0.
                            If UnConceptoHrs.Semana <> SemanaAnt Then
                                conceptosSemana = New CLS_TIEMPoEXTRA
                                conceptosSemana.ClaveConcepto = UnConceptoHrs.Semana.ToString
                            Else
                                conceptosSemana = conceptosPeriodo.Item(UnConceptoHrs.Semana.ToString)
                            End If

                            conceptosSemana.DescansoActuales += UnConceptoHrs.DescansoActuales
                            conceptosSemana.DescansoAnteriores += UnConceptoHrs.DescansoAnteriores
                            conceptosSemana.DescansoTotal += UnConceptoHrs.DescansoTotal
                            conceptosSemana.FestivoActual += UnConceptoHrs.FestivoActual
                            conceptosSemana.FestivoAnteriores += UnConceptoHrs.FestivoAnteriores
                            conceptosSemana.FestivoTotal += UnConceptoHrs.FestivoTotal
                            conceptosSemana.HorasExtraActuales += UnConceptoHrs.HorasExtraActuales
                            conceptosSemana.HorasExtraAnteriores += UnConceptoHrs.HorasExtraAnteriores
                            conceptosSemana.HorasExtraTotales += UnConceptoHrs.HorasExtraTotales
                            conceptosSemana.HorasExtra_fijas += UnConceptoHrs.HorasExtra_fijas
                            conceptosSemana.ClavePeriodo = UnConceptoHrs.ClavePeriodo
                            conceptosSemana.Semana = UnConceptoHrs.Semana

                            ' The weekly record is added after each accumulation, including when
                            ' the record was fetched from conceptosPeriodo, which is how a week
                            ' spanning several entries ends up keyed once per week.
                            conceptosPeriodo.Add(conceptosSemana)

                            SemanaAnt = UnConceptoHrs.Semana
                        Next
                        ' Calculo por semana
                        SemanaAnt = 0
                        ' The minimum wage is read once and reused for every week's exempt budget.
                        dblSDM = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        For Each UnConceptoHrs In conceptosPeriodo
                            ' The weekly exempt budget is minimum wage × 5, or × 10 for categories
                            ' starting with "Q". With a minimum wage of 100, a weekly period gets
                            ' 500. The budget is rebuilt on each iteration and shared by concepts
                            ' 10, 17 and 18 of that week.
                            intDiasHE = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            dblNumExentosSemana = dblSDM * intDiasHE

                            ' The running exempt amount passed to the helpers restarts whenever
                            ' the week changes.
                            If UnConceptoHrs.Semana <> SemanaAnt Then
                                dblResto10 = 0
                            End If

                            ' The week's current rest days are passed to every helper in the
                            ' nExentos slot. Only the rest-day helper uses this value as a
                            ' multiplier.
                            sinMatriz = UnConceptoHrs.DescansoActuales
                            ' Split threshold: with a weekly category and 12 current extra hours,
                            ' 9 hours go to doubles and 3 to triples. With 7 hours, all 7 are
                            ' doubles and there are no triples.
                            intNumHrsExentoHDobles = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            filtro = intNumHrsExentoHDobles
                            ' Horas extras dobles
                            UnConceptoHrs.HorasExtraDobles += IIf(UnConceptoHrs.HorasExtraActuales >= filtro, filtro, UnConceptoHrs.HorasExtraActuales)
                            UnConceptoHrs.HorasExtraTriples += IIf(UnConceptoHrs.HorasExtraActuales >= filtro, UnConceptoHrs.HorasExtraActuales - filtro, 0)

                            ' Si es Semana trunca, las horas extras no pagan exentos
                            If conceptosSemana.IsSemanaTrunca = False Then

                                ' Mandar calcular las horas dobles
                                dblAcumExHDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, UnConceptoHrs.HorasExtraDobles, 0, sinMatriz, dblResto10)
                                ' Cap1 of concept 10 accumulates double hours across all weeks,
                                ' while Total accumulates the money from element 0 of the helper
                                ' result.
                                .Item("10").Cap1 += UnConceptoHrs.HorasExtraDobles

                                .Item("10").Total += dblAcumExHDobles(0)
                                ' Element 3 of the helper result is added to dblResto10, which
                                ' then enters the holiday, rest-day and fixed-hour helpers as
                                ' AcumEx, so those helpers see the exempt amount already used this
                                ' week.
                                dblResto10 += dblAcumExHDobles(3)

                                dblExentoHE = dblAcumExHDobles(1)

                                ' The helper's exempt amount is capped by what is left of the
                                ' weekly budget. For example, with a budget of 500 and a helper
                                ' exempt of 225, 225 becomes exempt and 275 remains for holidays
                                ' and rest days. With an exempt of 600, only 500 is taken and the
                                ' budget drops to 0.
                                If dblExentoHE >= dblNumExentosSemana Then
                                    .Item("EX10").Total += dblNumExentosSemana
                                    .Item("10").Exento += dblNumExentosSemana
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    dblNumExentosSemana = 0
                                Else
                                    .Item("EX10").Total += dblAcumExHDobles(1)
                                    .Item("10").Exento += dblAcumExHDobles(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    dblNumExentosSemana -= dblAcumExHDobles(1)
                                    dblNumExentosSemana = IIf(dblNumExentosSemana <= 0, 0, dblNumExentosSemana)
                                End If

                                'DEVISION DE HORAS DOBLES Y TRIPLES
                                ' Horas extras triples
                                dblAcumExHDobles = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, UnConceptoHrs.HorasExtraTriples)
                                ' Triple hours are priced at three times the hourly wage and are
                                ' never exempt. Concept 11 is therefore fully taxable and does not
                                ' touch the weekly budget.
                                .Item("11").Cap1 += UnConceptoHrs.HorasExtraTriples
                                .Item("11").Total += dblAcumExHDobles(0)
                                ' No exentos
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                'DEVISION DE HORAS FESTIVO
                                dblAcumExHDobles = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, UnConceptoHrs.FestivoActual, 0, sinMatriz, dblResto10)
                                ' Holiday days are priced by the holiday helper. Its exempt amount
                                ' then competes for whatever weekly budget doubles left unused.
                                .Item("17").Cap1 += UnConceptoHrs.FestivoActual
                                .Item("17").Total += dblAcumExHDobles(0)
                                dblResto10 += dblAcumExHDobles(3)

                                dblExentoHE = dblAcumExHDobles(1)
                                ' When the budget is already spent, a holiday with a nonzero total
                                ' still receives 0.01 as exempt rather than zero.
                                If dblExentoHE >= dblNumExentosSemana Then
                                    If dblNumExentosSemana > 0 Then
                                        .Item("EX17").Total += dblNumExentosSemana
                                        .Item("17").Exento += dblNumExentosSemana
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        dblNumExentosSemana = 0
                                    Else
                                        If .Item("17").Total <> 0 Then
                                            .Item("EX17").Total += 0.01
                                            .Item("17").Exento += 0.01
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            dblNumExentosSemana = 0
                                        End If
                                    End If

                                Else
                                    ' Hacer que el bloque se ejecute solo Exento
                                    ' y TOTAL > 0
                                    If dblExentoHE <> 0 Then
                                        .Item("EX17").Total += dblExentoHE
                                        .Item("17").Exento += dblExentoHE
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        dblNumExentosSemana -= dblExentoHE
                                        dblNumExentosSemana = IIf(dblNumExentosSemana <= 0, 0, dblNumExentosSemana)
                                    Else
                                        If .Item("17").Total <> 0 And dblExentoHE > 0 Then
                                            .Item("EX17").Total += 0.01
                                            .Item("17").Exento += 0.01
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            dblNumExentosSemana = 0
                                        End If
                                    End If
                                End If

                                'DEVISION DE HORAS FESTIVO
                                ' ****************************************
                                'DEVISION DE HORAS DESCANSO
                                dblAcumExHDobles = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, UnConceptoHrs.DescansoActuales, 0, sinMatriz, dblResto10)
                                .Item("18").Cap1 += UnConceptoHrs.DescansoActuales
                                .Item("18").Total += dblAcumExHDobles(0)
                                dblResto10 += dblAcumExHDobles(3)

                                dblExentoHE = dblAcumExHDobles(1)

                                ' Rest-day exempt draws on the same budget after doubles and
                                ' holidays, so a week whose doubles used the whole budget gets no
                                ' rest-day exemption.
                                If dblExentoHE >= dblNumExentosSemana Then
                                    .Item("EX18").Total += dblNumExentosSemana
                                    .Item("18").Exento += dblNumExentosSemana
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    dblNumExentosSemana = 0
                                Else
                                    .Item("EX18").Total += dblAcumExHDobles(1)
                                    .Item("18").Exento += dblAcumExHDobles(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    dblNumExentosSemana -= dblAcumExHDobles(1)
                                    dblNumExentosSemana = IIf(dblNumExentosSemana <= 0, 0, dblNumExentosSemana)
                                End If
                                'DEVISION DE HORAS DESCANSO

                                'DEVISION DE HORAS FIJAS ADICIONALES
                                dblAcumExHDobles = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, UnConceptoHrs.HorasExtra_fijas, 0, sinMatriz, dblResto10)
                                ' Fixed extra hours take their exempt amount straight from the
                                ' helper, without checking the weekly budget. That exempt amount
                                ' goes into EX10 together with the double-hour exemptions.
                                .Item("10C").Cap1 += UnConceptoHrs.HorasExtra_fijas
                                .Item("10C").Total += dblAcumExHDobles(0)

                                .Item("EX10").Total += dblAcumExHDobles(1)
                                .Item("10C").Exento += dblAcumExHDobles(1)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                dblResto10 += dblAcumExHDobles(3)

                                ' SemanaAnt is updated only inside the non-truncated branch, so a
                                ' truncated week does not advance it and the next week's reset
                                ' test compares against the last processed week.
                                SemanaAnt = UnConceptoHrs.Semana
                            End If ' Not Semana Trunca 
                        Next

                        ' EXEN is increased, not overwritten, by the three exempt mirrors. Calling
                        ' this routine twice without clearing EXEN counts the exemptions twice.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total
                    End With
                End With
            End With
        Catch ex As System.Exception
            ' Any exception, including a helper that returned Nothing after its own error, stops
            ' processing of the remaining weeks. Only the message is shown.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices double overtime hours and splits the pay into exempt and taxable parts. The result
    ''' array holds pay in element 0, exempt in element 1, taxable in element 2, and in element 3
    ''' the running exempt total including AcumEx. MontoAnterior and nExentos are not read.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal Horas As Double, _
                                                       ByVal MontoAnterior As Double, _
                                                       ByVal nExentos As Integer, _
                                                       ByVal AcumEx As Double) As Double()

        Dim SDM As Double
        Dim mult_SDM As Double
        Dim num_Exentos As Double
        ' Five elements, indices 0 to 4, all start at zero. When Horas is zero or negative, this
        ' all-zero array is returned unchanged.
        Dim dblRetorno(4) As Double
        Dim pPeriodo As CLS_PERIODO
        Dim pTrabajador As CLS_TRABAJADORc

        Try
            With mTRABAJADOR
                pTrabajador = mTRABAJADOR
                pPeriodo = mPERIODO
                If Horas > 0 Then
                    SDM = GetSalarioMinimo_(pTrabajador, pPeriodo)
                    ' The cap is minimum wage × 5 for weekly categories and × 10 for "Q". With a
                    ' minimum wage of 100, a weekly category gives num_Exentos = 500.
                    mult_SDM = IIf(Mid(pPeriodo.Categoria, 1, 1) = "Q", 10, 5)
                    num_Exentos = mult_SDM * SDM
                    ' Hourly wage is the daily wage divided by 8, doubled. With a daily wage of
                    ' 200 and 9 hours: 200 / 8 × 2 × 9 = 450.
                    dblRetorno(0) = ((pTrabajador.SueldoDiario / 8) * 2) * Horas
                    ' A worker earning at most the minimum wage has the whole pay marked exempt,
                    ' and element 2 stays zero. Otherwise only half the pay is eligible, up to the
                    ' cap.
                    If pTrabajador.SueldoDiario <= SDM Then
                        dblRetorno(1) = dblRetorno(0)
                        dblRetorno(3) = dblRetorno(0)
                    Else
                        ' Half the pay is exempt while it fits under the cap. For example, 450
                        ' gives 225 exempt and 225 taxable. A daily wage of 800 and 9 hours gives
                        ' pay 1800, whose half of 900 exceeds 500, so exempt is 500 and taxable is
                        ' 1300.
                        If (dblRetorno(0) / 2) <= num_Exentos Then
                            dblRetorno(1) = (dblRetorno(0) / 2)
                            dblRetorno(2) = (dblRetorno(0) / 2)
                            dblRetorno(3) = (dblRetorno(0) / 2)
                        Else
                            dblRetorno(1) = num_Exentos
                            dblRetorno(2) = dblRetorno(0) - num_Exentos
                            dblRetorno(3) = num_Exentos
                        End If
                    End If
                    ' The cap also applies to what the caller has already accumulated. With AcumEx
                    ' = 400 and a new 225, the sum of 625 exceeds 500, so exempt shrinks to 100
                    ' and element 3 is pinned at 500. With AcumEx above 500, exempt floors at 0.
                    If (AcumEx + dblRetorno(3)) > num_Exentos Then
                        dblRetorno(1) = num_Exentos - AcumEx
                        If dblRetorno(1) < 0 Then
                            dblRetorno(1) = 0
                        End If
                        dblRetorno(3) = num_Exentos
                    Else
                        dblRetorno(3) = (AcumEx + dblRetorno(3))
                    End If
                End If
                ' The array is assigned only at the end, so an exception earlier in the body makes
                ' the function return Nothing.
                SUB_HORAS_EXTRAS_DOBLES_P_ = dblRetorno
            End With
        Catch ex As System.Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ' Horas Triple
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal Horas As Double) As Double()

        ' Four elements, indices 0 to 3. The caller reads only element 0. Zero or negative hours
        ' return all zeros.
        Dim dblRetorno(3) As Double

        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    ' Triple pay is daily wage / 8 × 3 × hours. For example, 200 / 8 × 3 × 3 =
                    ' 225. Element 2 repeats the pay as its taxable part, and no exempt amount is
                    ' produced.
                    dblRetorno(0) = (.SueldoDiario / 8) * 3 * Horas
                    dblRetorno(2) = dblRetorno(0)
                    dblRetorno(2) = dblRetorno(0)
                End If
                SUB_HORAS_EXTRAS_TRIPLES_01_ = dblRetorno
            End With
        Catch ex As System.Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices worked holiday days at twice the daily wage and splits them like the double-hour
    ''' helper, returning the same five-element layout. The incoming nExentos value is discarded and
    ''' recomputed from Dias, and MontoAnterior is not read.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal Dias As Double, _
                                          ByVal MontoAnterior As Double, _
                                          ByVal nExentos As Double, _
                                          ByVal AcumEx As Double) As Double()
        Dim SDM As Double
        Dim mult_SDM As Double
        Dim dblRetorno(4) As Double
        Dim pPeriodo As CLS_PERIODO
        Dim pTrabajador As CLS_TRABAJADORc

        Try
            With mTRABAJADOR
                pTrabajador = mTRABAJADOR
                pPeriodo = mPERIODO

                If Dias > 0 Then
                    SDM = GetSalarioMinimo_(pTrabajador, pPeriodo)
                    ' nExentos becomes Dias rounded up to a whole day. For example, 1.5 days gives
                    ' 2 and 2.0 gives 2. The cap is then minimum wage × 5 × that count, so with a
                    ' minimum wage of 100 and 1.5 days the cap is 1000.
                    nExentos = IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                    mult_SDM = SDM * 5 * nExentos
                    ' Pay is daily wage × 2 × days. With a daily wage of 300 and 1 day, pay is
                    ' 600, half of 300 fits under a cap of 500, and 300 is exempt.
                    dblRetorno(0) = pTrabajador.SueldoDiario * 2 * Dias
                    If pTrabajador.SueldoDiario <= SDM Then
                        dblRetorno(1) = dblRetorno(0)
                        dblRetorno(3) = dblRetorno(0)
                    Else
                        If (dblRetorno(0) / 2) <= mult_SDM Then
                            dblRetorno(1) = (dblRetorno(0) / 2)
                            dblRetorno(2) = (dblRetorno(0) / 2)
                            dblRetorno(3) = (dblRetorno(0) / 2)
                        Else
                            dblRetorno(1) = mult_SDM
                            dblRetorno(2) = dblRetorno(0) - mult_SDM
                            dblRetorno(3) = mult_SDM
                        End If
                    End If
                    ' As in the double-hour helper, the running AcumEx is checked against the
                    ' holiday cap. With AcumEx 400 and a new 300 against a cap of 500, only 100
                    ' stays exempt and element 3 becomes 500.
                    If (AcumEx + dblRetorno(3)) > mult_SDM Then
                        dblRetorno(1) = mult_SDM - AcumEx
                        If dblRetorno(1) < 0 Then
                            dblRetorno(1) = 0
                        End If
                        dblRetorno(3) = mult_SDM
                    Else
                        dblRetorno(3) = (AcumEx + dblRetorno(3))
                    End If
                End If
                SUB_FESTIVO_ = dblRetorno
            End With
        Catch ex As System.Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest-day pay is daily wage × 2 × days. Unlike holidays, the exempt cap multiplies by the
    ''' nExentos argument: minimum wage × 5 × nExentos. The caller passes the week's rest days, so
    ''' with 3 days and a minimum wage of 100 the cap is 1500. With nExentos = 0 and a wage above
    ''' minimum, nothing is exempt.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal Dias As Double, _
                                          ByVal MontoAnterior As Double, _
                                          ByVal nExentos As Double, _
                                          ByVal AcumEx As Double) As Double()
        Dim SDM As Double
        Dim mult_SDM As Double
        Dim dblRetorno(4) As Double
        Dim pPeriodo As CLS_PERIODO
        Dim pTrabajador As CLS_TRABAJADORc

        Try
            With mTRABAJADOR
                pTrabajador = mTRABAJADOR
                pPeriodo = mPERIODO
                If Dias > 0 Then
                    SDM = GetSalarioMinimo_(pTrabajador, pPeriodo)
                    mult_SDM = SDM * 5 * nExentos
                    dblRetorno(0) = pTrabajador.SueldoDiario * 2 * Dias
                    If pTrabajador.SueldoDiario <= SDM Then
                        dblRetorno(1) = dblRetorno(0)
                        dblRetorno(3) = dblRetorno(0)
                    Else
                        If (dblRetorno(0) / 2) <= mult_SDM Then
                            dblRetorno(1) = (dblRetorno(0) / 2)
                            dblRetorno(2) = (dblRetorno(0) / 2)
                            dblRetorno(3) = (dblRetorno(0) / 2)
                        Else
                            dblRetorno(1) = mult_SDM
                            dblRetorno(2) = dblRetorno(0) - mult_SDM
                            dblRetorno(3) = mult_SDM
                        End If
                    End If
                    ' The final clamp counts earlier exempt amounts against this cap. With a daily
                    ' wage of 150, a minimum wage of 100 and 1 day, the cap is 500 and half the
                    ' pay of 300 gives 150 exempt. If AcumEx is 400, the sum of 550 exceeds 500,
                    ' so exempt becomes 100.
                    If (AcumEx + dblRetorno(3)) > mult_SDM Then
                        dblRetorno(1) = mult_SDM - AcumEx
                        If dblRetorno(1) < 0 Then
                            dblRetorno(1) = 0
                        End If
                        dblRetorno(3) = mult_SDM
                    Else
                        dblRetorno(3) = (AcumEx + dblRetorno(3))
                    End If
                End If
                SUB_DESCANSO_ = dblRetorno
            End With
        Catch ex As System.Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ' FIJAS
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal Horas As Double, _
                                                       ByVal MontoAnterior As Double, _
                                                       ByVal nExentos As Integer, _
                                                       ByVal AcumEx As Double) As Double()
        ' Prices fixed extra hours and returns the same five-element pay, exempt, taxable and
        ' running-total layout. The cap is always minimum wage × 5, whatever the period category,
        ' and MontoAnterior and nExentos are not read.
        Dim SDM As Double
        Dim mult_SDM As Double
        Dim num_Exentos As Double
        Dim dblRetorno(4) As Double
        Dim pPeriodo As CLS_PERIODO
        Dim pTrabajador As CLS_TRABAJADORc

        Try
            With mTRABAJADOR
                pTrabajador = mTRABAJADOR
                pPeriodo = mPERIODO
                If Horas > 0 Then
                    SDM = GetSalarioMinimo_(pTrabajador, pPeriodo)
                    mult_SDM = SDM * 5
                    num_Exentos = mult_SDM
                    ' The hourly rate here is the daily wage divided by 7, not 8, then doubled.
                    ' For example, a daily wage of 350 and 3 hours gives 350 / 7 × 2 × 3 = 300.
                    dblRetorno(0) = ((pTrabajador.SueldoDiario / 7) * 2) * Horas
                    If pTrabajador.SueldoDiario <= SDM Then
                        dblRetorno(1) = dblRetorno(0)
                        dblRetorno(3) = dblRetorno(0)
                    Else
                        If (dblRetorno(0) / 2) <= num_Exentos Then
                            dblRetorno(1) = (dblRetorno(0) / 2)
                            dblRetorno(2) = (dblRetorno(0) / 2)
                            dblRetorno(3) = (dblRetorno(0) / 2)
                        Else
                            dblRetorno(1) = num_Exentos
                            dblRetorno(2) = dblRetorno(0) - num_Exentos
                            dblRetorno(3) = num_Exentos
                        End If
                    End If
                    ' Same cumulative clamp as the other helpers: once AcumEx plus this amount
                    ' passes minimum wage × 5, exempt is reduced to the remainder and element 3 is
                    ' pinned at the cap.
                    If (AcumEx + dblRetorno(3)) > num_Exentos Then
                        dblRetorno(1) = num_Exentos - AcumEx
                        If dblRetorno(1) < 0 Then
                            dblRetorno(1) = 0
                        End If
                        dblRetorno(3) = num_Exentos
                    Else
                        dblRetorno(3) = (AcumEx + dblRetorno(3))
                    End If
                End If
                SUB_HORAS_EXTRAS_FIJAS_P_ = dblRetorno
            End With
        Catch ex As System.Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double shifts are priced at twice the daily wage per shift and are fully taxable. For
    ''' example, 2 shifts with a daily wage of 200 give 800.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("15").Capturado = True Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        ' A captured item with zero shifts may instead carry a direct amount in
                        ' Cap2. When both are zero, the total is zero.
                        If .Item("15").Cap2 <> 0 Then
                            .Item("15").Total = .Item("15").Cap2
                        Else
                            .Item("15").Total = 0
                        End If
                    End If
                Else
                    ' When not captured, the total is still computed from Cap1, so a Cap1 left
                    ' over on the item is priced as shifts.
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes worked-holiday concept 17 directly from captured days rather than through the
    ''' overtime engine. Its total is days × daily wage × 2 plus the extra amount in Cap2, and half
    ''' of it is exempt up to a cap that depends on the day count.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim SDM As Double

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    SDM = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' For example, Cap1 = 1, a daily wage of 300 and Cap2 = 0 give a total of 600.
                    .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + _
                                        .Item("17").Cap2
                    ' PGR1 is increased rather than set, so each call adds this total again.
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0
                    ' Fewer than 2 days caps the exemption at minimum wage × 5; 2 or more days cap
                    ' it at × 10. With a minimum wage of 100, a total of 600 gives 300 exempt,
                    ' while 3 days at 300 give 1800, whose half of 900 fits under 1000.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > (SDM * 5) Then
                            .Item("17").Exento = SDM * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > (SDM * 10) Then
                            .Item("17").Exento = SDM * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' Unlike the overtime engine, EX17 is overwritten here with this concept's
                    ' exemption alone.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes worked-rest-day concept 18 with the same exemption rule as concept 17. The total is
    ''' recomputed only for captured items; otherwise the existing Total is kept and only its exempt
    ''' and taxable split is redone.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim SDM As Double

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    SDM = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' For a captured item, Cap1 days are priced at twice the daily wage. With zero
                    ' days, Cap2 is used as a direct amount, and with neither the total is zero.
                    If .Item("18").Capturado = True Then
                        If .Item("18").Cap1 <> 0 Then
                            .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2)
                        Else
                            If .Item("18").Cap2 <> 0 Then
                                .Item("18").Total = .Item("18").Cap2
                            Else
                                .Item("18").Total = 0
                            End If
                        End If
                    End If
                    .Item("18").Exento = 0
                    ' The cap uses Cap1 even when the total came from Cap2, so a direct amount
                    ' with Cap1 = 0 falls under the minimum wage × 5 cap.
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > (SDM * 5) Then
                            .Item("18").Exento = SDM * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > (SDM * 10) Then
                            .Item("18").Exento = SDM * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    ' EX18 is assigned, not added to, so it reflects only this concept's exemption
                    ' after the call.
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

End Class
End Namespace
