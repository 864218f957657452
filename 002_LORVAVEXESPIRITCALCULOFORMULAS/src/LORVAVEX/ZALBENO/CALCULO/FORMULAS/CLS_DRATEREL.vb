' Calculates one worker's payroll concepts by reading and writing entries of a shared concept
' collection, looked up by code. Each p_ method sets a concept's Total, Exento and Gravado, and
' adds taxable amounts into the running group entries PGR1 or PGR2. p_10_HORAS_EXTRAS_ first
' merges time records into one summary per week. It then prices each week through private helpers,
' which return small arrays, and spreads a weekly exempt allowance built from the minimum wage.
' Errors are shown in a message box and are not passed to the caller. Some methods read concepts
' that other methods must fill first.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.CALCULO.MODELO
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
    Partial Public Class CLS_DRATEREL : Implements I_FORMULARIO
        ''' <summary>
        ''' Fills pending days (DPEND) and their pay (concept 05). The day count comes either from a
        ''' captured value or from the gap between the worker's last movement and the current period
        ''' start. Results stay in the collection passed in.
        ''' </summary>
        Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim CONCEPTO As CLS_CONCEPTO
            Try
                CONCEPTOS = mCONCEPTOS
                ' DPEND is cleared, but concept 05 is not. When neither branch below sets 05, its
                ' existing Total is what gets added to PGR1 later.
                CONCEPTOS("DPEND").Total = 0
                ' A captured entry with Cap1 of zero sets nothing. The automatic calculation in
                ' the Else branch is skipped too.
                If CONCEPTOS("DPEND").Capturado Then   'sin importar el estado solo se va a capturar
                    If CONCEPTOS("DPEND").Cap1 <> 0 Then
                        CONCEPTOS("DPEND").Total = CONCEPTOS("DPEND").Cap1
                        CONCEPTOS("05").Cap1 = CONCEPTOS("DPEND").Total
                        ' Example: 3 captured days with SueldoDiario 400 give 05.Cap1 = 3 and
                        ' 05.Total = 1200.
                        CONCEPTOS("05").Total = CONCEPTOS("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' Automatic days apply only when nothing was paid in the previous period and
                    ' the last movement code is "A" or "R". VB And/Or evaluate every operand here.
                    If (mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R")) Then
                        ' The movement date must fall inside the previous period, with both ends
                        ' counted as inside.
                        If (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                            ' Counts whole calendar days from the movement to the start of the
                            ' current period. A movement six days before the start gives 6.
                            CONCEPTOS("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            ' If the current period starts before the movement date, the
                            ' difference is negative and is clamped to zero days.
                            If CONCEPTOS("DPEND").Total < 0 Then
                                CONCEPTOS("DPEND").Total = 0
                            End If
                            CONCEPTOS("05").Cap1 = CONCEPTOS("DPEND").Total
                            CONCEPTOS("05").Total = CONCEPTOS("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If
                ' PGR1 receives concept 05 on every run, whichever branch ran. The whole amount is
                ' taxable because the exempt part is forced to zero.
                CONCEPTO = CONCEPTOS("PGR1")
                CONCEPTO.Total += CONCEPTOS("05").Total
                CONCEPTOS("05").Exento = 0
                CONCEPTOS("05").Gravado = CONCEPTOS("05").Total - CONCEPTOS("05").Exento
            Catch ex As Exception
                ' The error is only displayed. Changes made before the failure stay in the
                ' collection, and the caller gets no signal.
                MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Concept 06 takes Cap1 when captured and otherwise keeps whatever Total it already holds.
        ''' The whole amount is marked exempt, its taxable part is zero, and it is not added to
        ''' PGR1.
        ''' </summary>
        Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Try
                CONCEPTOS = mCONCEPTOS
                If CONCEPTOS("06").Capturado Then
                    CONCEPTOS("06").Total = CONCEPTOS("06").Cap1
                End If
                CONCEPTOS("06").Exento = CONCEPTOS("06").Total
                CONCEPTOS("06").Gravado = 0
            Catch ex As Exception
                MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
            End Try


        End Function

        ''' <summary>
        ''' Concept 07 takes Cap1 when captured and otherwise keeps its existing Total. It is added
        ''' to PGR1 and is fully taxable.
        ''' </summary>
        Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim CONCEPTO As CLS_CONCEPTO
            Try
                CONCEPTOS = mCONCEPTOS
                If CONCEPTOS("07").Capturado Then
                    CONCEPTOS("07").Total = CONCEPTOS("07").Cap1
                End If
                CONCEPTO = CONCEPTOS("PGR1")
                CONCEPTO.Total += CONCEPTOS("07").Total
                CONCEPTOS("07").Exento = 0
                CONCEPTOS("07").Gravado = CONCEPTOS("07").Total - CONCEPTOS("07").Exento
            Catch ex As Exception
                MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Same pattern as p_07_CompensacionRET, applied to concept 08: a captured Cap1 replaces
        ''' Total, the amount goes into PGR1, and all of it is taxable.
        ''' </summary>
        Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim CONCEPTO As CLS_CONCEPTO
            Try
                CONCEPTOS = mCONCEPTOS
                If CONCEPTOS("08").Capturado Then
                    CONCEPTOS("08").Total = CONCEPTOS("08").Cap1
                End If
                CONCEPTO = CONCEPTOS("PGR1")
                CONCEPTO.Total += CONCEPTOS("08").Total
                CONCEPTOS("08").Exento = 0
                CONCEPTOS("08").Gravado = CONCEPTOS("08").Total - CONCEPTOS("08").Exento
            Catch ex As Exception
                MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Concept 08A tops concept 31 up to sixteen days of the zone minimum wage when not
        ''' captured. Concept 31 must already hold this run's Total before the call. The result goes
        ''' into PGR2.
        ''' </summary>
        Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Dim SalarioMinimoZona As Double
            Dim SalarioMinimo_Quicenal As Double
            Dim SueldoQuincenal As Double
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim CONCEPTO As CLS_CONCEPTO
            Dim TRABAJADOR As CLS_TRABAJADORc
            Try
                CONCEPTOS = mCONCEPTOS
                TRABAJADOR = mTRABAJADOR
                CONCEPTOS("08A").Total = 0
                ' Called on every run, including captured ones, before either branch computes
                ' anything.
                TRABAJADOR.LoadKardexBasico()
                If CONCEPTOS("08A").Capturado Then
                    CONCEPTOS("08A").Total = CONCEPTOS("08A").Cap1
                Else
                    SalarioMinimoZona = gPARAMS02.SalarioMinimoZona
                    ' Sixteen days of the zone minimum. A zone minimum of 100 gives 1600.
                    SalarioMinimo_Quicenal = SalarioMinimoZona * 16
                    ' When concept 31 is zero, nothing is topped up and 08A stays at the zero set
                    ' above. Example: 31 at 1200 gives 400; 31 at 1800 gives a negative figure
                    ' that is clamped to 0.
                    If CONCEPTOS("31").Total <> 0 Then
                        CONCEPTOS("08A").Total = SalarioMinimo_Quicenal - CONCEPTOS("31").Total
                        If CONCEPTOS("08A").Total < 0 Then CONCEPTOS("08A").Total = 0
                    End If
                End If
                ' Unlike concepts 05, 07, 08 and 10A, this amount goes into PGR2.
                CONCEPTO = CONCEPTOS("PGR2")
                CONCEPTO.Total += CONCEPTOS("08A").Total
                CONCEPTOS("08A").Exento = 0
                CONCEPTOS("08A").Gravado = CONCEPTOS("08A").Total - CONCEPTOS("08A").Exento
            Catch ex As Exception
                MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
            End Try

        End Function
        ''' <summary>
        ''' Prices overtime, holiday and rest-day work from time records. First it merges the
        ''' records into one summary per week. Then, for each week, it splits actual hours into
        ''' doubles and triples and calls one helper per kind of work. Doubles, holidays and rest
        ''' days draw in that order on a weekly exempt allowance. Its parameter list differs from
        ''' the other p_ methods.
        ''' </summary>
        Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim CONCEPTO As CLS_CONCEPTO
            Dim HOR_Datos As CLS_TIEMPoEXTRA
            Dim HOR_Semana As CLS_TIEMPoEXTRA
            Dim KV_DOBLES() As Double
            Dim KV_TRIPLES() As Double
            Dim KV_FIJAS() As Double
            Dim KV_FESTIVO() As Double
            Dim KV_DESCANSO() As Double

            Dim TOTAL_HORAS_EXTRAS_DOBLES As Double
            Dim TOTAL_A_CONSIDERAR_EXENTO As Double

            Dim AcumDobles As Double
            Dim AcumFijas As Double
            Dim AcumDescansos As Double

            Dim AcumFestivo As Double

            Dim MontoAnteriorFijas As Double
            Dim MontoAnteriorFestivos As Double
            Dim MontoAnteriorDescansos As Double

            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO

            Dim colDatosSemanal As CLS_TIEMPoEXTRA_COLLECTION
            Dim SemanaTemp As Integer
            Dim NumeroExentos As Integer
            Dim LimiteDobles As Integer
            Dim FactorExento As Integer
            Dim nExentos As Double

            Dim Monto_Salario_Minimo As Double

            ' With no time records, every concept is left untouched, including the three cleared
            ' below.
            If mCONCEPTOSHrs Is Nothing Then Exit Function

            Try

                Dim MontoExento As Double


                PERIODO = mPERIODO

                CONCEPTOS = mCONCEPTOS
                TRABAJADOR = mTRABAJADOR
                ' Only these three totals are cleared. Cap1, Exento and the 17, 18, 10C, EX17,
                ' EX18 and EXEN entries are updated with += and keep whatever they held on entry.
                CONCEPTOS("10").Total = 0
                CONCEPTOS("EX10").Total = 0
                CONCEPTOS("11").Total = 0

                'resumir datos...
                TOTAL_HORAS_EXTRAS_DOBLES = 0
                ' Each record's week number is compared with the previous record's, so records of
                ' the same week must be adjacent to merge. A new summary is created at each
                ' change; otherwise the summary is fetched back using the week number as text.
                colDatosSemanal = New CLS_TIEMPoEXTRA_COLLECTION
                Dim NoEmpleados As Integer = 0
                For Each HOR_Datos In mCONCEPTOSHrs
                    ' Counts every time record, not distinct weeks. The count is passed to the
                    ' helpers as nExentos.
                    NoEmpleados = NoEmpleados + 1
                    If HOR_Datos.Semana <> SemanaTemp Then
                        HOR_Semana = New CLS_TIEMPoEXTRA
                        HOR_Semana.ClaveConcepto = HOR_Datos.Semana.ToString
                    Else
                        HOR_Semana = colDatosSemanal(HOR_Datos.Semana.ToString)
                    End If
                    HOR_Semana.DescansoActuales += HOR_Datos.DescansoActuales
                    HOR_Semana.DescansoAnteriores += HOR_Datos.DescansoAnteriores
                    HOR_Semana.DescansoTotal += HOR_Datos.DescansoTotal

                    HOR_Semana.FestivoActual += HOR_Datos.FestivoActual
                    HOR_Semana.FestivoAnteriores += HOR_Datos.FestivoAnteriores
                    HOR_Semana.FestivoTotal += HOR_Datos.FestivoTotal

                    HOR_Semana.HorasExtraActuales += HOR_Datos.HorasExtraActuales
                    HOR_Semana.HorasExtraAnteriores += HOR_Datos.HorasExtraAnteriores
                    HOR_Semana.HorasExtraTotales += HOR_Datos.HorasExtraTotales
                    HOR_Semana.HorasExtra_fijas += HOR_Datos.HorasExtra_fijas

                    HOR_Semana.ClavePeriodo = HOR_Datos.ClavePeriodo
                    HOR_Semana.Semana = HOR_Datos.Semana

                    ' The summary is added only on the record that created it. Later records of
                    ' the same week update the object already stored.
                    If HOR_Datos.Semana <> SemanaTemp Then colDatosSemanal.Add(HOR_Semana)

                    SemanaTemp = HOR_Datos.Semana
                Next

                ' Reset so the first weekly summary counts as a new week in the pricing loop.
                SemanaTemp = 0


                ' Fetched once here for the weekly allowance. Each helper fetches the minimum
                ' again for its own limits.
                Monto_Salario_Minimo = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                For Each HOR_Datos In colDatosSemanal

                    ' Period categories starting with "Q" get factor 10, others 5. With a minimum
                    ' of 100, the weekly exempt allowance is 1000 or 500.
                    FactorExento = IIf(Mid(PERIODO.Categoria, 1, 1) = "Q", 10, 5)

                    ' The allowance is rebuilt for each week and then consumed in order by
                    ' doubles, holidays and rest days.
                    MontoExento = Monto_Salario_Minimo * FactorExento

                    ' TOTAL_HORAS_EXTRAS_DOBLES is the running exempt figure passed to each helper
                    ' as AcumEx. It restarts whenever a new week begins.
                    If HOR_Datos.Semana <> SemanaTemp Then TOTAL_HORAS_EXTRAS_DOBLES = 0

                    nExentos = NoEmpleados

                    ' The hour limit for doubles is 18 for "Q" categories and 9 otherwise.
                    NumeroExentos = IIf(Mid(PERIODO.Categoria, 1, 1) = "Q", 18, 9)
                    LimiteDobles = NumeroExentos

                    ' Actual hours up to the limit become doubles and the rest become triples.
                    ' With a limit of 18, 20 hours give 18 doubles and 2 triples. With a limit of
                    ' 9, 7 hours give 7 doubles and no triples.
                    HOR_Datos.HorasExtraDobles += IIf(HOR_Datos.HorasExtraActuales >= LimiteDobles, LimiteDobles, _
                                                      HOR_Datos.HorasExtraActuales)

                    HOR_Datos.HorasExtraTriples += IIf(HOR_Datos.HorasExtraActuales >= LimiteDobles, _
                                                        HOR_Datos.HorasExtraActuales - LimiteDobles, _
                                                       0)

                    ' Everything below, including advancing SemanaTemp, happens only when this
                    ' flag is false.
                    If Not HOR_Semana.IsSemanaTrunca Then
                        'HORAS EXTRAS DOBLES...
                        KV_DOBLES = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HOR_Datos.HorasExtraDobles, 0, _
                                                     nExentos, TOTAL_HORAS_EXTRAS_DOBLES)
                        ' Each helper returns an array: index 0 is the amount paid, 1 the exempt
                        ' part, 2 the taxable part, and 3 the helper's running exempt figure.
                        CONCEPTOS("10").Cap1 += HOR_Datos.HorasExtraDobles
                        CONCEPTOS("10").Total += KV_DOBLES(0)
                        TOTAL_HORAS_EXTRAS_DOBLES += KV_DOBLES(3)

                        TOTAL_A_CONSIDERAR_EXENTO = KV_DOBLES(1)
                        ' When the exempt part reaches the remaining allowance, only the allowance
                        ' is exempted and the allowance is used up. PGR1 is not increased in this
                        ' branch.
                        If TOTAL_A_CONSIDERAR_EXENTO >= MontoExento Then
                            CONCEPTOS("EX10").Total += MontoExento
                            CONCEPTOS("10").Exento += MontoExento
                            CONCEPTOS("10").Gravado = CONCEPTOS("10").Total - CONCEPTOS("10").Exento
                            MontoExento = 0
                        Else
                            ' Partial use: with an allowance of 1000 and an exempt part of 400,
                            ' 400 is exempted, the taxable part goes into PGR1, and 600 remains
                            ' for holidays and rest days.
                            CONCEPTOS("EX10").Total += KV_DOBLES(1)
                            CONCEPTOS("PGR1").Total += KV_DOBLES(2)
                            CONCEPTOS("10").Exento += KV_DOBLES(1)
                            CONCEPTOS("10").Gravado = CONCEPTOS("10").Total - CONCEPTOS("10").Exento
                            MontoExento -= KV_DOBLES(1)
                            MontoExento = IIf(MontoExento <= 0, 0, MontoExento)
                        End If


                        'HORAS EXTRAS TRIPLES...

                        KV_TRIPLES = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HOR_Datos.HorasExtraTriples)

                        ' Triple hours are fully taxable and reach PGR1 through index 2. Their
                        ' exempt part is set back to zero each week.
                        CONCEPTOS("11").Cap1 += HOR_Datos.HorasExtraTriples
                        CONCEPTOS("11").Total += KV_TRIPLES(0)

                        CONCEPTOS("PGR1").Total += KV_TRIPLES(2)

                        CONCEPTOS("11").Exento = 0
                        CONCEPTOS("11").Gravado = CONCEPTOS("11").Total - CONCEPTOS("11").Exento

                        ' festivo
                        KV_FESTIVO = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HOR_Datos.FestivoActual, 0, nExentos, _
                                                  TOTAL_HORAS_EXTRAS_DOBLES)
                        ' Holiday days go to concept 17. No branch of the holiday exempt logic
                        ' adds anything to PGR1.
                        CONCEPTOS("17").Cap1 += HOR_Datos.FestivoActual
                        CONCEPTOS("17").Total += KV_FESTIVO(0)
                        TOTAL_HORAS_EXTRAS_DOBLES += KV_FESTIVO(3)

                        TOTAL_A_CONSIDERAR_EXENTO = KV_FESTIVO(1)
                        If TOTAL_A_CONSIDERAR_EXENTO >= MontoExento Then
                            ' A positive remaining allowance is taken in full and then set to
                            ' zero.
                            If MontoExento > 0 Then
                                CONCEPTOS("EX17").Total += MontoExento
                                CONCEPTOS("17").Exento += MontoExento
                                CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento
                                MontoExento = 0
                            Else

                                ' When the allowance is already zero but the holiday pay has an
                                ' exempt part, a fixed 0.01 is marked exempt.
                                If CONCEPTOS("17").Total <> 0 And TOTAL_A_CONSIDERAR_EXENTO > 0 Then
                                    CONCEPTOS("EX17").Total += 0.01
                                    CONCEPTOS("17").Exento += 0.01
                                    CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento
                                    MontoExento = 0
                                End If
                            End If
                        Else
                            ' A nonzero exempt part below the allowance is taken in full, and the
                            ' allowance is reduced but never below zero.
                            If TOTAL_A_CONSIDERAR_EXENTO <> 0 Then
                                CONCEPTOS("EX17").Total += TOTAL_A_CONSIDERAR_EXENTO
                                CONCEPTOS("17").Exento += TOTAL_A_CONSIDERAR_EXENTO
                                CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento
                                MontoExento -= TOTAL_A_CONSIDERAR_EXENTO
                                MontoExento = IIf(MontoExento <= 0, 0, MontoExento)

                            Else

                                If CONCEPTOS("17").Total <> 0 And TOTAL_A_CONSIDERAR_EXENTO > 0 Then
                                    CONCEPTOS("EX17").Total += 0.01
                                    CONCEPTOS("17").Exento += 0.01
                                    CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento
                                    MontoExento = 0
                                End If
                            End If

                        End If

                        'DESCANSO...
                        KV_DESCANSO = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HOR_Datos.DescansoActuales, 0, nExentos, _
                                                    TOTAL_HORAS_EXTRAS_DOBLES)
                        ' Rest days go to concept 18 with the same allowance logic as doubles;
                        ' PGR1 is increased only in the partial-use branch.
                        CONCEPTOS("18").Cap1 += HOR_Datos.DescansoActuales
                        CONCEPTOS("18").Total += KV_DESCANSO(0)
                        TOTAL_HORAS_EXTRAS_DOBLES += KV_DESCANSO(3)

                        TOTAL_A_CONSIDERAR_EXENTO = KV_DESCANSO(1)
                        If TOTAL_A_CONSIDERAR_EXENTO >= MontoExento Then
                            CONCEPTOS("EX18").Total += MontoExento
                            CONCEPTOS("18").Exento += MontoExento
                            CONCEPTOS("18").Gravado = CONCEPTOS("18").Total - CONCEPTOS("18").Exento
                            MontoExento = 0
                        Else
                            CONCEPTOS("EX18").Total += KV_DESCANSO(1)
                            CONCEPTOS("PGR1").Total += KV_DESCANSO(2)
                            CONCEPTOS("18").Exento += KV_DESCANSO(1)
                            CONCEPTOS("18").Gravado = CONCEPTOS("18").Total - CONCEPTOS("18").Exento
                            MontoExento -= KV_DESCANSO(1)
                            MontoExento = IIf(MontoExento <= 0, 0, MontoExento)
                        End If

                        'HORAS EXTRAS FIJAS...
                        KV_FIJAS = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, HOR_Datos.HorasExtra_fijas, 0, _
                                                     nExentos, TOTAL_HORAS_EXTRAS_DOBLES)
                        ' Fixed hours go to concept 10C. Their exempt part is taken in full, does
                        ' not consume MontoExento, and is also counted in EX10 with the doubles.
                        CONCEPTOS("10C").Cap1 += HOR_Datos.HorasExtra_fijas
                        CONCEPTOS("10C").Total += KV_FIJAS(0)

                        CONCEPTOS("EX10").Total += KV_FIJAS(1)
                        CONCEPTOS("PGR1").Total += KV_FIJAS(2)
                        CONCEPTOS("10C").Exento += KV_FIJAS(1)
                        CONCEPTOS("10C").Gravado = CONCEPTOS("10C").Total - CONCEPTOS("10C").Exento
                        TOTAL_HORAS_EXTRAS_DOBLES += KV_FIJAS(3)

                        ' Records the last priced week, so the next different week restarts the
                        ' running exempt figure.
                        SemanaTemp = HOR_Datos.Semana
                    End If
                Next

                ' The three exempt subtotals are added to EXEN once, after all weeks. EX10 already
                ' includes the fixed-hour exempt parts.
                CONCEPTOS("EXEN").Total += CONCEPTOS("EX10").Total
                CONCEPTOS("EXEN").Total += CONCEPTOS("EX17").Total
                CONCEPTOS("EXEN").Total += CONCEPTOS("EX18").Total

            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Prices triple hours at three times the hourly rate SueldoDiario / 8. The whole amount is
        ''' reported taxable at index 2, and indices 1 and 3 stay zero. Example: SueldoDiario 400
        ''' and 2 hours give 50 × 3 × 2 = 300. Zero or negative hours return an all-zero array. On
        ''' an exception the message is shown and Nothing is returned.
        ''' </summary>
        Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
            Dim RetVal(3) As Double
            Dim Trabajador As CLS_TRABAJADORc
            Try
                Trabajador = mTRABAJADOR
                If Horas > 0 Then
                    RetVal(0) = Trabajador.SueldoDiario / 8 * 3 * Horas
                    RetVal(2) = RetVal(0)
                    RetVal(2) = RetVal(0)
                End If
                Return RetVal
            Catch ex As Exception
                MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Prices double hours at twice SueldoDiario / 8. A worker earning at most the minimum wage
        ''' has the whole amount exempt. Otherwise half is exempt, up to a limit of the minimum
        ''' times 10 for "Q" categories or 5 for others. The exempt part is then cut so that AcumEx
        ''' plus this result never passes the limit.
        ''' </summary>
        Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal Horas As Double, ByVal MontoAnterior As Double, _
                                        ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
            ' Five slots, indices 0 to 4. Indices 0 to 3 are the ones filled.
            Dim Retorno(4) As Double
            Dim FactorExento As Double
            Dim Salario_Minimo As Double
            Dim Monto_Salario_Minimo As Double
            Dim PERIODO As CLS_PERIODO

            Dim TRABAJADOR As CLS_TRABAJADORc

            Try
                TRABAJADOR = mTRABAJADOR
                PERIODO = mPERIODO
                If Horas > 0 Then

                    Monto_Salario_Minimo = GetSalarioMinimo_(TRABAJADOR, PERIODO)

                    FactorExento = IIf(Mid(PERIODO.Categoria, 1, 1) = "Q", 10, 5)

                    Salario_Minimo = Monto_Salario_Minimo * FactorExento

                    Retorno(0) = TRABAJADOR.SueldoDiario / 8 * 2 * Horas

                    ' At or below the minimum wage, the whole amount is exempt and index 2 stays
                    ' zero.
                    If TRABAJADOR.SueldoDiario <= Monto_Salario_Minimo Then
                        Retorno(1) = Retorno(0)
                        Retorno(3) = Retorno(0)
                    Else
                        ' Example: SueldoDiario 400, minimum 100, "Q" category gives a limit of
                        ' 1000. Nine hours pay 900; half is 450, which is within 1000, so 450 is
                        ' exempt and 450 taxable.
                        If (Retorno(0) / 2) <= Salario_Minimo Then
                            Retorno(1) = Retorno(0) / 2
                            Retorno(2) = Retorno(0) / 2
                            Retorno(3) = Retorno(0) / 2
                        Else
                            Retorno(1) = Salario_Minimo
                            Retorno(2) = Retorno(0) - Salario_Minimo
                            Retorno(3) = Salario_Minimo
                        End If

                    End If

                    ' Continuing the example: AcumEx 700 plus 450 exceeds 1000, so exempt drops to
                    ' 300 and index 3 becomes 1000. With AcumEx 200, index 3 becomes 650.
                    If AcumEx + Retorno(3) > Salario_Minimo Then
                        Retorno(1) = Salario_Minimo - AcumEx
                        If (Retorno(1) < 0) Then Retorno(1) = 0
                        Retorno(3) = Salario_Minimo
                    Else
                        Retorno(3) = AcumEx + Retorno(3)
                    End If


                End If
                Return Retorno
            Catch ex As Exception
                MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Same split as the doubles helper, but the hourly base is SueldoDiario / 7 and the limit
        ''' is always five minimums, whatever the category. Example: SueldoDiario 350 gives 100 per
        ''' hour; 3 hours pay 300, and with a minimum of 100, 150 is exempt.
        ''' </summary>
        Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal _
                                                  nExentos As Integer, ByVal AcumEx As Double) As Double()
            Dim Retorno(4) As Double
            Dim Monto_Salario_Minimo As Double
            Dim Salario_Minimo As Double
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO

            Try
                TRABAJADOR = mTRABAJADOR
                PERIODO = mPERIODO
                If Horas > 0 Then
                    Monto_Salario_Minimo = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                    Salario_Minimo = Monto_Salario_Minimo * 5

                    Retorno(0) = TRABAJADOR.SueldoDiario / 7 * 2 * Horas

                    If TRABAJADOR.SueldoDiario <= Monto_Salario_Minimo Then
                        Retorno(1) = Retorno(0)
                        Retorno(3) = Retorno(0)
                    Else
                        If (Retorno(0) / 2) <= Salario_Minimo Then
                            Retorno(1) = Retorno(0) / 2
                            Retorno(2) = Retorno(0) / 2
                            Retorno(3) = Retorno(0) / 2
                        Else
                            Retorno(1) = Salario_Minimo
                            Retorno(2) = Retorno(0) - Salario_Minimo
                            Retorno(3) = Salario_Minimo
                        End If

                    End If

                    If AcumEx + Retorno(3) > Salario_Minimo Then
                        Retorno(1) = Salario_Minimo - AcumEx
                        If (Retorno(1) < 0) Then Retorno(1) = 0
                        Retorno(3) = Salario_Minimo
                    Else
                        Retorno(3) = AcumEx + Retorno(3)
                    End If

                End If
                Return Retorno
            Catch ex As Exception
                MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Prices rest days at twice SueldoDiario per day. The limit is the minimum × 5 × nExentos,
        ''' which the caller passes as the count of time records. Example: minimum 100 and nExentos
        ''' 3 give a limit of 1500. One day at 400 pays 800, of which 400 is exempt.
        ''' </summary>
        Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, _
                                               ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
            Dim Retorno(4) As Double
            Dim Monto_Salario_Minimo As Double
            Dim Salario_Minimo As Double
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Try
                TRABAJADOR = mTRABAJADOR
                PERIODO = mPERIODO
                If Dias > 0 Then
                    Monto_Salario_Minimo = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                    Salario_Minimo = Monto_Salario_Minimo * 5 * nExentos

                    Retorno(0) = TRABAJADOR.SueldoDiario * 2 * Dias

                    If TRABAJADOR.SueldoDiario <= Monto_Salario_Minimo Then
                        Retorno(1) = Retorno(0)
                        Retorno(3) = Retorno(0)
                    Else
                        If (Retorno(0) / 2) <= Salario_Minimo Then
                            Retorno(1) = Retorno(0) / 2
                            Retorno(2) = Retorno(0) / 2
                            Retorno(3) = Retorno(0) / 2
                        Else
                            Retorno(1) = Salario_Minimo
                            Retorno(2) = Retorno(0) - Salario_Minimo
                            Retorno(3) = Salario_Minimo
                        End If

                    End If

                    If AcumEx + Retorno(3) > Salario_Minimo Then
                        Retorno(1) = Salario_Minimo - AcumEx
                        If (Retorno(1) < 0) Then Retorno(1) = 0
                        Retorno(3) = Salario_Minimo
                    Else
                        Retorno(3) = AcumEx + Retorno(3)
                    End If
                End If

                Return Retorno
            Catch ex As Exception
                MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Prices holidays like rest days, but replaces the nExentos passed in with the day count
        ''' rounded up, so the limit grows with the days worked.
        ''' </summary>
        Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, _
                                                      ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
            Dim Retorno(4) As Double
            Dim Monto_Salario_Minimo As Double
            Dim Salario_Minimo As Double
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Try
                TRABAJADOR = mTRABAJADOR
                PERIODO = mPERIODO
                If Dias > 0 Then
                    Monto_Salario_Minimo = GetSalarioMinimo_(TRABAJADOR, PERIODO)

                    ' Rounds partial days up: 1.5 days gives 2, and 2 days stays 2. With a minimum
                    ' of 100 and 1.5 days, the limit is 1000.
                    nExentos = IIf(Dias - Convert.ToDouble(Decimal.Truncate(Dias)) > 0, _
                                   Decimal.Truncate(Dias) + 1, _
                                   Decimal.Truncate(Dias))

                    Salario_Minimo = Monto_Salario_Minimo * 5 * nExentos

                    Retorno(0) = TRABAJADOR.SueldoDiario * 2 * Dias

                    If TRABAJADOR.SueldoDiario <= Monto_Salario_Minimo Then
                        Retorno(1) = Retorno(0)
                        Retorno(3) = Retorno(0)
                    Else
                        If (Retorno(0) / 2) <= Salario_Minimo Then
                            Retorno(1) = Retorno(0) / 2
                            Retorno(2) = Retorno(0) / 2
                            Retorno(3) = Retorno(0) / 2
                        Else
                            Retorno(1) = Salario_Minimo
                            Retorno(2) = Retorno(0) - Salario_Minimo
                            Retorno(3) = Salario_Minimo
                        End If

                    End If

                    If AcumEx + Retorno(3) > Salario_Minimo Then
                        Retorno(1) = Salario_Minimo - AcumEx
                        If (Retorno(1) < 0) Then Retorno(1) = 0
                        Retorno(3) = Salario_Minimo
                    Else
                        Retorno(3) = AcumEx + Retorno(3)
                    End If

                End If

                Return Retorno
            Catch ex As Exception
                MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Concept 10A takes Cap1 when captured and otherwise keeps its existing Total. It is added
        ''' to PGR1 and is fully taxable.
        ''' </summary>
        Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim CONCEPTO As CLS_CONCEPTO
            Try
                CONCEPTOS = mCONCEPTOS
                If CONCEPTOS("10A").Capturado Then
                    CONCEPTOS("10A").Total = CONCEPTOS("10A").Cap1
                End If
                CONCEPTO = CONCEPTOS("PGR1")
                CONCEPTO.Total += CONCEPTOS("10A").Total
                CONCEPTOS("10A").Exento = 0
                CONCEPTOS("10A").Gravado = CONCEPTOS("10A").Total - CONCEPTOS("10A").Exento
            Catch ex As Exception
                MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
            End Try
        End Function

    End Class

End Namespace
