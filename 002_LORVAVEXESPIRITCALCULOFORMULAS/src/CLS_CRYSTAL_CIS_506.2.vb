' Computes payroll perception concepts for one worker by reading and writing entries of a shared
' concept collection keyed by codes such as "05", "10", "17" and "PGR1". Each public p_ method
' fills a concept's Total, Exento and Gravado, either from a captured value (Cap1) or from the
' worker's salary, the period dates and the global wage parameters in gPARAMS02. Several methods
' add into running accumulators (PGR1, PGR2, EXEN) that they never reset, so the caller controls
' their start values and how often each method runs. The overtime method groups time records by
' week and splits hours into double and triple time; private helpers return amount arrays, and one
' weekly exemption cap is shared across double, holiday, rest-day and fixed hours in that order.
' Exceptions are shown in a message box and swallowed, so a failing concept keeps partial values
' and the run goes on.
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CRYSTAL_CIS_506 : Implements I_FORMULARIO


#Region "Percepciones"

    ''' <summary>
    ''' Fills pending days "DPEND" and their pay "05" from the first source that applies: captured
    ''' days, then a captured amount, then, for normal runs only, days counted from a hire or a
    ''' movement inside the previous period. The amount is days times SueldoDiario, and on every
    ''' path that completes it is fully taxable. The function declares no return type and returns
    ''' Nothing.
    ''' </summary>
    Public Function p_05_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION,
                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                        Operacion As String)
        Try

            With mCONCEPTOS

                'Reinicia los valores
                .Item("DPEND").Total = 0
                ' Both totals are cleared first, so any path that assigns nothing leaves pay at 0
                ' rather than a stale value. For example, a captured DPEND or "05" whose Cap1 is 0
                ' ends at 0.
                .Item("05").Total = 0

                'SI EL DIAS DE PERCEPCIONES esta capturado da prioridad a ese
                If .Item("DPEND").Capturado = True Then

                    'SI tiene algo capturado TOMA EL CAPTURADO
                    If .Item("DPEND").Cap1 <> 0 Then
                        ' Captured days drive the amount, and "05".Cap1 mirrors the day count.
                        ' Example: Cap1 of 3 with SueldoDiario 400 gives a "05" total of 1200.
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ' Reached only when DPEND is not captured. Here Cap1 is taken as the money amount
                ' itself, not as days, and "05".Cap1 is left as captured.
                ElseIf .Item("05").Capturado = True Then

                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else

                    ' The automatic calculation runs only when Operacion, trimmed, is "N"; any
                    ' other operation leaves both totals at 0.
                    If Operacion.Trim = "N" Then

                        ' Applies when nothing was paid in the previous period and the last
                        ' movement is "A" or "R". The movement date must also fall inside the
                        ' previous period's bounds, both ends inclusive.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' DateDiff with DayOfYear counts whole calendar days between the
                                ' dates. Example: a movement on the 10th and a period start on the
                                ' 16th give 6 days, paid as 6 × SueldoDiario.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                ' A movement dated after the period start gives negative days,
                                ' which are floored at 0.
                                If .Item("DPEND").Total < 0 Then
                                    .Item("DPEND").Total = 0
                                End If
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If

                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then

                            ' Same rule for a worker with no recorded movement, measured from
                            ' FechaIngreso instead. This is an ElseIf on the outer test, so a
                            ' worker whose movement is "A" or "R" but dated outside the previous
                            ' period never falls back to the hire date.
                            If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0 Then
                                    .Item("DPEND").Total = 0
                                End If
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If
                End If

                ' No part of pending-day pay is exempt, so Gravado equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With

        Catch ex As Exception
            ' The error is only displayed, and totals keep whatever was assigned before the
            ' failure.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try

    End Function 'PERCEPCIONES

    ''' <summary>
    ''' Makes "06" wholly exempt, with nothing taxable. Its Total comes from Cap1 when captured.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc,
                                   mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   mSALDOS As CLS_SALDOS_COLLECTION,
                                   mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' Without a capture, Total keeps the value it entered with; this method does not
                ' clear or compute it.
                If .Item("06").Capturado = True Then
                    .Item("06").Total = .Item("06").Cap1
                End If

                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function 'INFONAVIT

    ''' <summary>
    ''' Sets "07" from its captured value when captured, otherwise keeps the incoming Total, and
    ''' adds that Total into the "PGR1" accumulator. PGR1 is only added to here, so running the
    ''' method twice in one run adds "07" twice.
    ''' </summary>
    Public Function p_07_CompensacionRET(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       mSALDOS As CLS_SALDOS_COLLECTION,
                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("07").Capturado = True Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                ' PGR1 is a running sum that "08" and the overtime method also add to; its start
                ' value comes from whatever ran before.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("07").Total

                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rule as "07" for concept "08": a captured value wins, the Total goes into PGR1, and the
    ''' amount is fully taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       mSALDOS As CLS_SALDOS_COLLECTION,
                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("08").Capturado = True Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("08").Total

                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes "08A" as the gap between sixteen daily wage bases and concept "31", so "31" must
    ''' already hold its total for this run; a captured value overrides the calculation. The result
    ''' is added to "PGR2" and is fully taxable.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       mSALDOS As CLS_SALDOS_COLLECTION,
                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Wtrabajador refers to the worker passed in, and LoadKardexBasico runs on every
                ' call, whether or not the concept is captured.
                Dim Wtrabajador = mTRABAJADOR
                .Item("08A").Total = 0
                Wtrabajador.LoadKardexBasico()
                If .Item("08A").Capturado = True Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' The base is the daily UMA when the concept's AplicaUma is "SI"; any other
                    ' text selects the minimum wage.
                    Dim Wsm As Double = IIf(mCONCEPTOS.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim Wsm16 As Double = Wsm * 16
                    ' With "31" at 0 the total stays 0. Example: a base of 100 and a "31" of 1200
                    ' give 1600 − 1200 = 400. A "31" above 1600 gives a negative amount, which is
                    ' not floored.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = Wsm16 - .Item("31").Total
                    End If
                End If
                ' PGR2 accumulates across calls in the same way as PGR1, and a negative "08A"
                ' lowers it.
                .Item("PGR2").Total = .Item("PGR2").Total + .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Turns a worker's overtime time records into double-time "10", triple-time "11", holiday
    ''' "17", rest-day "18" and fixed-hour "10C" pay, with exempt parts in "EX10", "EX17" and "EX18"
    ''' and their sum added to "EXEN". Records are first summed per consecutive week; then each week
    ''' is priced and its exemption drawn from one weekly cap in a fixed order. Only the totals of
    ''' "10", "EX10" and "11" are cleared on entry. Cap1 fields, the Exento fields of "10", "17",
    ''' "18" and "10C", and the other totals are added onto whatever they held. Returns Nothing.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' Without time records no concept is touched, not even the resets below.
        If mCONCEPTOSHrs Is Nothing Then
            Return Nothing
        End If


        Try
            With mPERIODO
                With mCONCEPTOS
                    With mTRABAJADOR
                        Dim Concepto19 As CLS_TIEMPoEXTRA
                        Dim Personal As CLS_TIEMPoEXTRA
                        Dim CONCEPTOX_SUM As CLS_TIEMPoEXTRA_COLLECTION
                        Dim Personal_Pvd As Double
                        Dim Personal_Fijas_Pvd As Double
                        Dim Personal_Triples01 As Double
                        Dim Personal_dobles01 As Double
                        Dim Personal_fijas01 As Double
                        Dim Personal_Festivo01 As Double
                        Dim Personal_Descanso01 As Double
                        Dim Personal_Festivo02 As Double
                        Dim Personal_Descanso02 As Double
                        Dim Suma_Exentos As Double
                        Dim SumExTrunco As Double
                        Dim Exento01 As Double
                        Dim WSM As Double
                        Dim ex10 As Integer
                        Dim ImportePvd As Double

                        mCONCEPTOS.Item("10").Total = 0
                        mCONCEPTOS.Item("EX10").Total = 0
                        mCONCEPTOS.Item("11").Total = 0

                        Dim ClvPerOld As Integer
                        Suma_Exentos = 0

                        ' Holds one accumulated record per week; it is local, so each call starts
                        ' empty.
                        CONCEPTOX_SUM = New CLS_TIEMPoEXTRA_COLLECTION


                        Dim ConFijas As Integer
                        Dim ii As Integer

                        ' A new accumulator starts only when Semana differs from the previous
                        ' record's, so records of one week must arrive next to each other. The
                        ' same week appearing again after another week starts a second accumulator
                        ' with the same key.
                        For Each CONCEPTOS10 As CLS_TIEMPoEXTRA In mCONCEPTOSHrs

                            ' ii ends as the count of input records and is passed to the helpers
                            ' as SumExTrunco.
                            ii = ii + 1

                            ' ConFijas holds the previous record's week and starts at 0.
                            If CONCEPTOS10.Semana <> ConFijas Then
                                Concepto19 = New CLS_TIEMPoEXTRA
                                ' The accumulator is keyed by the week number as text, which is
                                ' how the Else branch finds it again.
                                Concepto19.ClaveConcepto = CONCEPTOS10.Semana.ToString
                            Else
                                Concepto19 = CONCEPTOX_SUM.Item(CONCEPTOS10.Semana.ToString)
                            End If

                            Concepto19.DescansoActuales = Concepto19.DescansoActuales + CONCEPTOS10.DescansoActuales
                            Concepto19.DescansoAnteriores = Concepto19.DescansoAnteriores + CONCEPTOS10.DescansoAnteriores
                            Concepto19.DescansoTotal = Concepto19.DescansoTotal + CONCEPTOS10.DescansoTotal
                            Concepto19.FestivoActual = Concepto19.FestivoActual + CONCEPTOS10.FestivoActual
                            Concepto19.FestivoAnteriores = Concepto19.FestivoAnteriores + CONCEPTOS10.FestivoAnteriores
                            Concepto19.FestivoTotal = Concepto19.FestivoTotal + CONCEPTOS10.FestivoTotal
                            Concepto19.HorasExtraActuales = Concepto19.HorasExtraActuales + CONCEPTOS10.HorasExtraActuales
                            Concepto19.HorasExtraAnteriores = Concepto19.HorasExtraAnteriores + CONCEPTOS10.HorasExtraAnteriores
                            Concepto19.HorasExtraTotales = Concepto19.HorasExtraTotales + CONCEPTOS10.HorasExtraTotales

                            Concepto19.HorasExtra_fijas = Concepto19.HorasExtra_fijas + CONCEPTOS10.HorasExtra_fijas

                            ' The accumulator keeps the period key of the last record merged into
                            ' it.
                            Concepto19.ClavePeriodo = CONCEPTOS10.ClavePeriodo
                            Concepto19.Semana = CONCEPTOS10.Semana

                            CONCEPTOX_SUM.Add(Concepto19)

                            ConFijas = CONCEPTOS10.Semana
                        Next

                        ' Reset so that the first week in the pricing loop counts as a new week
                        ' and clears Suma_Exentos.
                        ConFijas = 0

                        ' The cap base follows the "10" concept's Exento_UMA flag: daily UMA when
                        ' set, minimum wage otherwise.
                        Dim TopeUMA As Double = IIf(mCONCEPTOS.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim HUMA As Integer

                        For Each CONCEPTOS10 As CLS_TIEMPoEXTRA In CONCEPTOX_SUM

                            ' Periods whose Categoria begins with "Q" allow 10 base days of
                            ' exemption; all others allow 5. Example: a base of 100 gives a cap of
                            ' 1000 for "Q" and 500 otherwise.
                            HUMA = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                            ' The cap is rebuilt for every week, so each week gets a fresh
                            ' allowance. The double, holiday, rest-day and fixed sections below
                            ' consume it in that order.
                            Dim TOPEDOMINI As Double = TopeUMA * HUMA

                            ' Suma_Exentos, the running exempt total passed to the helpers,
                            ' restarts when the week changes.
                            If CONCEPTOS10.Semana <> ConFijas Then
                                Suma_Exentos = 0
                            End If

                            SumExTrunco = ii
                            ' 36 is the number of actual overtime hours per week paid at double
                            ' time before the rest becomes triple.
                            Dim NUM10 As Integer = 36

                            ex10 = NUM10


                            ' Example: 40 actual hours give 36 double and 4 triple, and 20 give 20
                            ' double and 0 triple. Only HorasExtraActuales is split, and the
                            ' results are added onto whatever the week record already carried.
                            CONCEPTOS10.HorasExtraDobles += IIf(CONCEPTOS10.HorasExtraActuales >= ex10, ex10, CONCEPTOS10.HorasExtraActuales)
                            ' The truncated-week test just below reads Concepto19, the accumulator
                            ' left by the grouping loop, not the current week. When it is set, the
                            ' whole week is skipped and ConFijas is not advanced.
                            CONCEPTOS10.HorasExtraTriples += IIf(CONCEPTOS10.HorasExtraActuales >= ex10, CONCEPTOS10.HorasExtraActuales - ex10, 0)

                            '-------------------------------------------------------------------------------
                            '                       Dobles
                            '-------------------------------------------------------------------------------
                            If Not Concepto19.IsSemanaTrunca Then

                                'Dobles
                                Dim ValoresDobles() As Double = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR,
                                                                             mPERIODO,
                                                                             CONCEPTOS10.HorasExtraDobles,
                                                                             0,
                                                                             SumExTrunco,
                                                                             Suma_Exentos,
                                                                             mCONCEPTOS.Item("10").Exento_UMA)

                                ' Cap1 of "10" gathers double hours across all weeks. It is not
                                ' cleared on entry, so a repeated call adds the same hours again.
                                mCONCEPTOS.Item("10").Cap1 = mCONCEPTOS.Item("10").Cap1 + CONCEPTOS10.HorasExtraDobles

                                ' ValoresDobles holds the amount, the exempt part, the taxable
                                ' part and the running exempt total at indexes 0 to 3.
                                mCONCEPTOS.Item("10").Total = mCONCEPTOS.Item("10").Total + ValoresDobles(0)
                                Suma_Exentos = Suma_Exentos + ValoresDobles(3)
                                Exento01 = ValoresDobles(1)

                                ' If the exempt part reaches the remaining weekly cap, only the
                                ' cap is exempted and the cap is used up, leaving nothing for
                                ' holiday, rest-day or fixed hours this week. This path adds
                                ' nothing to PGR1.
                                If Exento01 >= TOPEDOMINI Then
                                    mCONCEPTOS.Item("EX10").Total = mCONCEPTOS.Item("EX10").Total + TOPEDOMINI
                                    mCONCEPTOS.Item("10").Exento = mCONCEPTOS.Item("10").Exento + TOPEDOMINI
                                    mCONCEPTOS.Item("10").Gravado = mCONCEPTOS.Item("10").Total - mCONCEPTOS.Item("10").Exento
                                    TOPEDOMINI = 0
                                Else
                                    ' Otherwise the full exempt part counts and the cap shrinks by
                                    ' it. Example: a cap of 500 and an exempt part of 300 leave
                                    ' 200 for the later sections. The taxable part (index 2) goes
                                    ' to PGR1 only on this path.
                                    mCONCEPTOS.Item("EX10").Total = mCONCEPTOS.Item("EX10").Total + ValoresDobles(1)
                                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + ValoresDobles(2)

                                    mCONCEPTOS.Item("10").Exento = mCONCEPTOS.Item("10").Exento + ValoresDobles(1)
                                    mCONCEPTOS.Item("10").Gravado = mCONCEPTOS.Item("10").Total - mCONCEPTOS.Item("10").Exento

                                    TOPEDOMINI = TOPEDOMINI - ValoresDobles(1)
                                    ' The remaining cap never goes below 0.
                                    TOPEDOMINI = IIf(TOPEDOMINI <= 0, 0, TOPEDOMINI)
                                End If

                                '-------------------------------------------------------------------------------
                                '                       Triples
                                '-------------------------------------------------------------------------------
                                'Triples
                                Dim ValoresTriples() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR,
                                                                                    CONCEPTOS10.HorasExtraTriples)

                                ' Triple hours are never exempt: "11".Exento is forced to 0 each
                                ' week, and the whole triple amount is taxable and added to PGR1.
                                mCONCEPTOS.Item("11").Cap1 = mCONCEPTOS.Item("11").Cap1 + CONCEPTOS10.HorasExtraTriples

                                mCONCEPTOS.Item("11").Total = mCONCEPTOS.Item("11").Total + ValoresTriples(0)
                                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + ValoresTriples(2)
                                mCONCEPTOS.Item("11").Exento = 0
                                mCONCEPTOS.Item("11").Gravado = mCONCEPTOS.Item("11").Total - mCONCEPTOS.Item("11").Exento

                                '-------------------------------------------------------------------------------
                                '                       FESTIVO
                                '-------------------------------------------------------------------------------
                                Dim ValoresFestivo() As Double = SUB_FESTIVO_(mTRABAJADOR,
                                                                              mPERIODO,
                                                                              CONCEPTOS10.FestivoActual,
                                                                              0,
                                                                              SumExTrunco,
                                                                              Suma_Exentos,
                                                                              mCONCEPTOS.Item("17").Exento_UMA)


                                ' Holiday hours accumulate in "17".Cap1. This section adds index 0
                                ' of SUB_FESTIVO_'s result to the total and treats index 1 as the
                                ' exempt part.
                                mCONCEPTOS.Item("17").Cap1 = mCONCEPTOS.Item("17").Cap1 + CONCEPTOS10.FestivoActual


                                mCONCEPTOS.Item("17").Total = mCONCEPTOS.Item("17").Total + ValoresFestivo(0)
                                Suma_Exentos = Suma_Exentos + ValoresFestivo(3)
                                Exento01 = ValoresFestivo(1)

                                ' The first branch is taken when the exempt part reaches the
                                ' remaining cap. It is also taken whenever cap is left, "17" has a
                                ' total and holiday hours are present. With cap left, it adds the
                                ' whole index-1 amount even when that exceeds the cap, then zeroes
                                ' the cap, so rest-day and fixed hours this week get no exemption.
                                If Exento01 >= TOPEDOMINI Or (TOPEDOMINI > 0 And mCONCEPTOS.Item("17").Total <> 0 And CONCEPTOS10.FestivoActual > 0) Then

                                    If TOPEDOMINI > 0 Then

                                        mCONCEPTOS.Item("EX17").Total = mCONCEPTOS.Item("EX17").Total + ValoresFestivo(1)
                                        mCONCEPTOS.Item("17").Exento = mCONCEPTOS.Item("17").Exento + ValoresFestivo(1)
                                        mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                                        TOPEDOMINI = 0

                                    Else

                                        ' With the cap already at 0, only Gravado is refreshed and
                                        ' nothing more is exempted.
                                        If mCONCEPTOS.Item("17").Total <> 0 And Exento01 > 0 Then

                                            mCONCEPTOS.Item("EX17").Total = mCONCEPTOS.Item("EX17").Total + 0
                                            mCONCEPTOS.Item("17").Exento = mCONCEPTOS.Item("17").Exento + 0
                                            mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                                            TOPEDOMINI = 0

                                        End If

                                    End If

                                ElseIf Exento01 <> 0 Then

                                    ' Reached when the exempt part is below the cap and the first
                                    ' test failed, for example a week with no holiday hours. The
                                    ' exempt amount is added and the cap is reduced, floored at 0.
                                    mCONCEPTOS.Item("EX17").Total = mCONCEPTOS.Item("EX17").Total + Exento01
                                    mCONCEPTOS.Item("17").Exento = mCONCEPTOS.Item("17").Exento + Exento01
                                    mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                                    TOPEDOMINI = TOPEDOMINI - Exento01
                                    TOPEDOMINI = IIf(TOPEDOMINI <= 0, 0, TOPEDOMINI)

                                Else

                                    If mCONCEPTOS.Item("17").Total <> 0 And Exento01 > 0 Then

                                        mCONCEPTOS.Item("EX17").Total = mCONCEPTOS.Item("EX17").Total + 0
                                        mCONCEPTOS.Item("17").Exento = mCONCEPTOS.Item("17").Exento + 0
                                        mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                                        TOPEDOMINI = 0

                                    End If

                                End If

                                '-------------------------------------------------------------------------------
                                '                       DESCANSO
                                '-------------------------------------------------------------------------------

                                Dim ValoresDescanso() As Double = SUB_DESCANSO_(mTRABAJADOR,
                                                                                mPERIODO,
                                                                                CONCEPTOS10.DescansoActuales,
                                                                                0,
                                                                                SumExTrunco,
                                                                                Suma_Exentos,
                                                                                mCONCEPTOS.Item("18").Exento_UMA)

                                ' Rest-day hours accumulate in "18".Cap1. The cap tests below read
                                ' index 3 of the result, while the amount added in the middle
                                ' branch is index 1.
                                mCONCEPTOS.Item("18").Cap1 = mCONCEPTOS.Item("18").Cap1 + CONCEPTOS10.DescansoActuales

                                mCONCEPTOS.Item("18").Total = mCONCEPTOS.Item("18").Total + ValoresDescanso(0)
                                Suma_Exentos = Suma_Exentos + ValoresDescanso(3)
                                Exento01 = ValoresDescanso(3)

                                ' When the exempt part reaches the remaining cap, exactly what is
                                ' left is exempted and the cap closes. Example: a cap of 200 and
                                ' an index 3 of 350 exempt 200.
                                If Exento01 >= TOPEDOMINI And TOPEDOMINI > 0 Then
                                    mCONCEPTOS.Item("EX18").Total = mCONCEPTOS.Item("EX18").Total + TOPEDOMINI
                                    mCONCEPTOS.Item("18").Exento = mCONCEPTOS.Item("18").Exento + TOPEDOMINI
                                    mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento
                                    TOPEDOMINI = 0
                                ElseIf Exento01 > 0 And TOPEDOMINI > 0 And Exento01 < TOPEDOMINI Then
                                    ' Below the cap, the index-1 amount is exempted and the cap is
                                    ' lowered by it, floored at 0.
                                    mCONCEPTOS.Item("EX18").Total = mCONCEPTOS.Item("EX18").Total + ValoresDescanso(1)
                                    mCONCEPTOS.Item("18").Exento = mCONCEPTOS.Item("18").Exento + ValoresDescanso(1)
                                    mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento
                                    TOPEDOMINI = TOPEDOMINI - ValoresDescanso(1)
                                    TOPEDOMINI = IIf(TOPEDOMINI <= 0, 0, TOPEDOMINI)
                                ElseIf mCONCEPTOS.Item("18").Total <> 0 And Exento01 >= 0 Then
                                    ' Any other case with a "18" total, including a cap already at
                                    ' 0, exempts nothing further and sets the cap to 0.
                                    mCONCEPTOS.Item("EX18").Total = mCONCEPTOS.Item("EX18").Total + 0
                                    mCONCEPTOS.Item("18").Exento = mCONCEPTOS.Item("18").Exento + 0
                                    mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento
                                    TOPEDOMINI = 0
                                End If

                                ' Fixed hours "10C" come last and can only use whatever cap the
                                ' earlier sections left.
                                Dim ValoresFijas() As Double = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR,
                                                                        mPERIODO,
                                                                        CONCEPTOS10.HorasExtra_fijas,
                                                                        0,
                                                                        SumExTrunco,
                                                                        Suma_Exentos,
                                                                        mCONCEPTOS.Item("10C").Exento_UMA)


                                mCONCEPTOS.Item("10C").Cap1 += CONCEPTOS10.HorasExtra_fijas
                                mCONCEPTOS.Item("10C").Total += ValoresFijas(0)

                                ' In this section the running total grows by the exempt part
                                ' (index 1), not by index 3.
                                Suma_Exentos = Suma_Exentos + ValoresFijas(1)
                                Exento01 = ValoresFijas(1)

                                If Exento01 >= TOPEDOMINI And TOPEDOMINI > 0 Then
                                    ' Exempt fixed-hour pay is recorded in "EX10", the same bucket
                                    ' as double-time exemption, so it reaches EXEN through EX10.
                                    mCONCEPTOS.Item("EX10").Total = mCONCEPTOS.Item("EX10").Total + TOPEDOMINI
                                    mCONCEPTOS.Item("10C").Exento = mCONCEPTOS.Item("10C").Exento + TOPEDOMINI
                                    mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total - mCONCEPTOS.Item("10C").Exento
                                    TOPEDOMINI = 0
                                ElseIf Exento01 > 0 And TOPEDOMINI > 0 And Exento01 < TOPEDOMINI Then
                                    mCONCEPTOS.Item("EX10").Total = mCONCEPTOS.Item("EX10").Total + ValoresFijas(1)
                                    mCONCEPTOS.Item("10C").Exento = mCONCEPTOS.Item("10C").Exento + ValoresFijas(1)
                                    mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total - mCONCEPTOS.Item("10C").Exento
                                    TOPEDOMINI = TOPEDOMINI - ValoresDescanso(1)
                                    TOPEDOMINI = IIf(TOPEDOMINI <= 0, 0, TOPEDOMINI)
                                ElseIf mCONCEPTOS.Item("10C").Total <> 0 And Exento01 >= 0 Then
                                    mCONCEPTOS.Item("EX10").Total = mCONCEPTOS.Item("EX10").Total + 0
                                    mCONCEPTOS.Item("10C").Exento = mCONCEPTOS.Item("10C").Exento + 0
                                    mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total - mCONCEPTOS.Item("10C").Exento
                                    TOPEDOMINI = 0
                                End If

                                ' ConFijas advances only for weeks that were processed, so
                                ' Suma_Exentos resets on the next different week.
                                ConFijas = CONCEPTOS10.Semana

                            End If

                        Next '------------------------------------------------------------------------------------------------------------------------------


                        ' EXEN is only added to here, never cleared, so its start value and any
                        ' earlier contributions carry through. EX17 and EX18 are not cleared on
                        ' entry either.
                        mCONCEPTOS.Item("EXEN").Total = mCONCEPTOS.Item("EXEN").Total + mCONCEPTOS.Item("EX10").Total
                        mCONCEPTOS.Item("EXEN").Total = mCONCEPTOS.Item("EXEN").Total + mCONCEPTOS.Item("EX17").Total
                        mCONCEPTOS.Item("EXEN").Total = mCONCEPTOS.Item("EXEN").Total + mCONCEPTOS.Item("EX18").Total
                        '------------------------------------------------------------------------------------------------------------------------------
                    End With
                End With
            End With
        Catch ex As Exception
            ' The error is shown and swallowed, and the concepts keep whatever the loop had
            ' written when it occurred.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices triple-time hours at three times the hourly rate, which is SueldoDiario divided by an
    ''' 8-hour day, and makes all of it taxable. Example: SueldoDiario 400 and 4 hours give 50 × 3 ×
    ''' 4 = 600. The array has four slots (0 to 3); the exempt slot and index 3 stay 0, and zero or
    ''' negative hours return all zeros. On an exception the function returns Nothing, so the
    ''' caller's indexing fails into its own handler.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc,
                                             Horas As Double) As Double()
        Try
            With mTRABAJADOR
                Dim ValoresHE_triples(3) As Double 'Monto_Calculado,Monto_Exento,Monto_Gravado, AcumEx

                If Horas > 0 Then
                    ValoresHE_triples(0) = (((.SueldoDiario) / 8) * 3) * Horas
                    ValoresHE_triples(2) = ValoresHE_triples(0)
                    ValoresHE_triples(2) = ValoresHE_triples(0)
                End If

                Return ValoresHE_triples

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices double-time hours and splits them into exempt and taxable parts under a weekly cap of
    ''' 10 base days for "Q" periods or 5 otherwise; the base is UMA or minimum wage according to
    ''' ExentoUMA. The five slots hold the amount, the exempt part, the taxable part and, at index
    ''' 3, the running exempt total for the week; index 4 is never set. With zero or negative hours
    ''' everything stays 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    Horas As Double,
                                    MontoAnterior As Double,
                                    nExentos As Integer,
                                    AcumEx As Double,
                                    ExentoUMA As Boolean) As Double()
        Try

            With mTRABAJADOR
                With mPERIODO
                    Dim ValoresHE_DOBLES(4) As Double 'Monto_Calculado,Monto_Exento,Monto_Gravado ,0,AcumEx

                    If Horas > 0 Then
                        Dim WSM As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim HUMA As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                        Dim TOPEDOMINI As Double = WSM * HUMA

                        ' Example: SueldoDiario 400 and 10 hours give 400 / 8 × 2 × 10 = 1000.
                        ValoresHE_DOBLES(0) = ((mTRABAJADOR.SueldoDiario) / 8) * 2 * Horas

                        ' At or below the minimum wage, everything is exempt, even when the cap
                        ' base is UMA. Index 2 stays 0 here until the weekly cap below is reached.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            ValoresHE_DOBLES(1) = ValoresHE_DOBLES(0) ' Todo exento
                            ValoresHE_DOBLES(3) = ValoresHE_DOBLES(0) ' Todo exento
                        Else
                            ' Above minimum wage, half the amount is exempt as long as that half
                            ' fits in the cap. Example: with a base of 200 and a non-"Q" cap of
                            ' 1000, an amount of 1000 gives 500 exempt and 500 taxable, while an
                            ' amount of 3000 gives 1000 exempt and 2000 taxable.
                            If ValoresHE_DOBLES(0) / 2 <= TOPEDOMINI Then
                                ValoresHE_DOBLES(1) = ValoresHE_DOBLES(0) / 2  ' 100 exento
                                ValoresHE_DOBLES(2) = ValoresHE_DOBLES(0) / 2  '0 gravado
                                ValoresHE_DOBLES(3) = ValoresHE_DOBLES(0) / 2  '0 gravado
                            Else
                                ValoresHE_DOBLES(1) = TOPEDOMINI
                                ValoresHE_DOBLES(2) = ValoresHE_DOBLES(0) - TOPEDOMINI
                                ValoresHE_DOBLES(3) = TOPEDOMINI
                            End If
                        End If

                        ' Applies the week's earlier exemptions, AcumEx. When they plus this one
                        ' pass the cap, only the remainder is exempt, never below 0, and index 3
                        ' reports the full cap. Example: a cap of 1000, AcumEx of 700 and an
                        ' exempt part of 500 on an amount of 1000 give 300 exempt and 700 taxable.
                        ' Otherwise index 3 becomes AcumEx plus this exemption.
                        If (AcumEx + ValoresHE_DOBLES(3)) > TOPEDOMINI Then
                            ValoresHE_DOBLES(1) = TOPEDOMINI - AcumEx
                            ValoresHE_DOBLES(1) = IIf(ValoresHE_DOBLES(1) < 0, 0, ValoresHE_DOBLES(1))
                            ValoresHE_DOBLES(2) = ValoresHE_DOBLES(0) - ValoresHE_DOBLES(1)
                            ValoresHE_DOBLES(3) = TOPEDOMINI
                        Else
                            ValoresHE_DOBLES(3) = AcumEx + ValoresHE_DOBLES(3)
                        End If

                    End If

                    Return ValoresHE_DOBLES

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices fixed overtime hours at double the rate of SueldoDiario / 7, with half the amount
    ''' exempt up to 5 base days whatever the period category. Example: SueldoDiario 350 and 3 hours
    ''' give 50 × 2 × 3 = 300, so 150 is exempt and 150 taxable when 5 base days exceed 150. Unlike
    ''' the double-time helper there is no step against AcumEx, so index 3 is this call's exemption
    ''' alone.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    Horas As Double,
                                    MontoAnterior As Double,
                                    nExentos As Integer,
                                    AcumEx As Double,
                                    ExentoUMA As Boolean) As Double()

        Try

            With mTRABAJADOR
                With mPERIODO
                    Dim ValoresHE_DOBLES(4) As Double 'Monto_Calculado,Monto_Exento,Monto_Gravado ,0,AcumEx

                    If Horas > 0 Then
                        Dim WS As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim WSM5 As Double = WS * 5


                        ValoresHE_DOBLES(0) = ((mTRABAJADOR.SueldoDiario) / 7) * 2 * Horas

                        ' Same minimum-wage rule as the double-time helper: the whole amount is
                        ' exempt and index 2 stays 0.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            ValoresHE_DOBLES(1) = ValoresHE_DOBLES(0) ' Todo exento
                            ValoresHE_DOBLES(3) = ValoresHE_DOBLES(0) ' Todo exento
                        Else
                            ' The 5-day cap is fixed here even for "Q" periods, where the
                            ' double-time helper allows 10.
                            If ValoresHE_DOBLES(0) / 2 <= WSM5 Then
                                ValoresHE_DOBLES(1) = ValoresHE_DOBLES(0) / 2  ' 100 exento
                                ValoresHE_DOBLES(2) = ValoresHE_DOBLES(0) / 2  '0 gravado
                                ValoresHE_DOBLES(3) = ValoresHE_DOBLES(0) / 2  '0 gravado
                            Else
                                ValoresHE_DOBLES(1) = WSM5
                                ValoresHE_DOBLES(2) = ValoresHE_DOBLES(0) - WSM5
                                ValoresHE_DOBLES(3) = WSM5
                            End If
                        End If

                    End If

                    ' Zero or negative hours return the array with every slot at 0.
                    Return ValoresHE_DOBLES

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function
#End Region


End Class
