' Computes payroll concept amounts for one worker and period by writing Total, Cap1, Exento and
' Gravado onto entries of a concept collection keyed by code strings. Each public p_ method uses
' the captured Cap1 value when an entry is flagged Capturado, and otherwise derives the amount
' from worker, period and gPARAMS02 values. Several of them also add their result into shared
' accumulator entries such as PGR1, PGR2 and EXEN. The overtime method groups time records by week
' and calls private helpers that return Double arrays of amount, exempt part, remainder and
' running exempt sum, spending one exempt limit per week across several concepts. Results are
' delivered only by mutating the collection, since no p_ method assigns its Object return value,
' and errors are shown in a message box instead of propagating, which can leave entries partly
' updated.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_VTA_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Picks one of three sources for the 05 amount: captured DPEND days, then a captured 05
    ''' amount, then, for operation "N", days counted from a hire or movement date that fell inside
    ''' the previous period. The day count is kept in DPEND and copied to 05.Cap1.
    ''' </summary>
    Public Function p_05_DiasPendientes( _
             ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
             ByVal Operacion As String) As Object

        Try


            With mCONCEPTOS
                ' Both totals are cleared first so a path that sets nothing, such as an operation
                ' other than "N", leaves 05 at zero instead of a value from an earlier run.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado = True Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        ' Captured days are priced at the daily wage; for example Cap1 3 with
                        ' SueldoDiario 400 gives DPEND 3 and an 05 Total of 1200.
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf .Item("05").Capturado = True Then
                    If .Item("05").Cap1 <> 0 Then
                        ' A captured 05 is taken as an amount, not as days, so it is not
                        ' multiplied by the wage and 05.Cap1 keeps the captured value.
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else
                    ' Computed days apply only when the trimmed operation is "N"; otherwise both
                    ' totals stay at the zero set above.
                    If Operacion.Trim = "N" Then
                        ' Applies only when PercPeriodoAnt is zero and the last movement code is
                        ' "A" or "R"; VB And and Or evaluate both sides here.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            ' The movement date must fall inside the previous period, both ends
                            ' included; otherwise nothing is computed.
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' Counts calendar days from the movement date to the start of this
                                ' period, for example a movement on the 10th and a period starting
                                ' on the 16th gives 6.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                ' A period start before the movement date would give a negative
                                ' count, which is clamped to zero.
                                If .Item("DPEND").Total < 0 Then
                                    .Item("DPEND").Total = 0
                                End If
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                            ' With a blank last movement, the hire date takes the place of the
                            ' movement date under the same previous-period test.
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
                ' 05 is never exempt here, so Gravado always equals the full Total whichever
                ' branch ran.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With


        Catch ex As Exception
            ' The exception is only displayed; the function then returns Nothing with whatever
            ' totals were already written.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets Total from Cap1 when captured; otherwise the Total already in the entry is kept, since
    ''' it is not reset. The whole amount is then treated as Exento.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS

                If .Item("06").Capturado = True Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                '06 ************** REMBOLSO INFONAVIT
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses Cap1 as Total when captured and otherwise keeps the entry's existing Total, then adds
    ''' it into PGR1. Each call adds again, so calling it twice for one run counts 07 twice in PGR1.
    ''' </summary>
    Public Function p_07_CompensacionRET( _
          ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS

                If .Item("07").Capturado = True Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                '07 A Compensacion RET
                .Item("PGR1").Total += .Item("07").Total
                ' No part of 07 is exempt, so Gravado ends equal to Total.
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as 07: captured Cap1 or the existing Total, added into PGR1, with nothing
    ''' exempt.
    ''' </summary>
    Public Function p_08_CompensacionEXT( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS

                If .Item("08").Capturado = True Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                '08 B Compensacion EXT
                .Item("PGR1").Total += .Item("08").Total
                ' Gravado equals Total because Exento is forced to zero.
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes 08A as a fixed multiple of a daily base minus the Total of entry 31, unless a value
    ''' was captured, and adds it into PGR2. Entry 31 must already hold its Total when this runs.
    ''' </summary>
    Public Function p_08A_CompensacionCCT( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim SalarioMinimo As Double
        Try

            With mCONCEPTOS
                'SE AGREGA CONCEPTO 08A CCT
                Dim x0 = mCONCEPTOS
                With mTRABAJADOR
                    ' Cleared so workers that are neither captured nor qualifying end with a zero
                    ' 08A.
                    x0.Item("08A").Total = 0
                    ' LoadKardexBasico runs before the Activo and CategoriaFactor flags are read
                    ' below.
                    .LoadKardexBasico()
                    If x0.Item("08A").Capturado = True Then
                        x0.Item("08A").Total = x0.Item("08A").Cap1
                    Else
                        ' Only active workers whose CategoriaFactor is "S" get a computed amount.
                        If .Activo And .CategoriaFactor = "S" Then

                            ' AplicaUma equal to "SI" selects UMA_Diario as the base; any other
                            ' value selects SalarioMinimoDf.
                            Dim Conceptominimo As Double = IIf(x0.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' For example a base of 200 gives 3200.
                            Dim valor As Double = Conceptominimo * 16
                            ' With a zero 31 Total the computed branch leaves 08A at zero;
                            ' otherwise, with 3200 above and a 31 Total of 3000, 08A becomes 200,
                            ' and the result is not clamped here.
                            If x0.Item("31").Total <> 0 Then
                                x0.Item("08A").Total = valor - x0.Item("31").Total

                            End If
                        End If

                    End If
                    '08A B Compensacion CCT
                    x0.Item("PGR2").Total += x0.Item("08A").Total
                    ' 08A is never exempt, so Gravado equals Total.
                    x0.Item("08A").Exento = 0
                    x0.Item("08A").Gravado = x0.Item("08A").Total - x0.Item("08A").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices doubles, triples, holiday (17), rest-day (18) and fixed (10C) hours week by week,
    ''' sharing one exempt limit per week among them, then adds the exempt totals into EXEN.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_( _
              ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
              ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object

        ' With no time records the method leaves every entry untouched, including totals from an
        ' earlier run.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim Temp_TIEMPoEXTRA As CLS_TIEMPoEXTRA
                        Dim cHORAS_DOBLES As Double
                        Dim cHORAS_TRIPLES As Double
                        Dim cEX10 As Double

                        Dim Horas10() As Double
                        Dim Horas11() As Double

                        Dim nExentos As Double
                        Dim nExentosN8_17 As Integer


                        ' Only 10, EX10 and 11 totals are reset; 17, 18, 10C, EX17, EX18 and the
                        ' Exento fields are updated with += below and keep any prior values.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0

                        Dim TotalAnterior As Double = 0
                        Dim nSem As Integer
                        Dim salariominimo, FactorMaxGrav, LimiteExt, CuotaMax As Double
                        Dim Ultima_SemanaNo As Integer = 0

                        ' Sumamos por semana todas las horas
                        Dim ListaHorasExtras As New CLS_TIEMPoEXTRA_COLLECTION
                        Dim TempHoras_Extras_Suma As CLS_TIEMPoEXTRA
                        ' Records of one week are merged into a single aggregate keyed by the week
                        ' number; a new aggregate starts whenever the week differs from the
                        ' previous record's week, so this grouping relies on each week's records
                        ' being consecutive.
                        For Each TempHoras_Extras As CLS_TIEMPoEXTRA In mCONCEPTOSHrs

                            ' nSem counts records, not weeks, and is later passed to the helpers
                            ' as nExentos, which the helpers shown do not read.
                            nSem += 1

                            If TempHoras_Extras.Semana <> Ultima_SemanaNo Then
                                Temp_TIEMPoEXTRA = New CLS_TIEMPoEXTRA
                                ' The week number as text is the key used to fetch this aggregate
                                ' again for the next record of the same week.
                                Temp_TIEMPoEXTRA.ClaveConcepto = TempHoras_Extras.Semana.ToString
                            Else
                                Temp_TIEMPoEXTRA = ListaHorasExtras.Item(TempHoras_Extras.Semana.ToString)
                            End If

                            Temp_TIEMPoEXTRA.DescansoActuales += TempHoras_Extras.DescansoActuales
                            Temp_TIEMPoEXTRA.DescansoAnteriores += TempHoras_Extras.DescansoAnteriores
                            Temp_TIEMPoEXTRA.DescansoTotal += TempHoras_Extras.DescansoTotal

                            Temp_TIEMPoEXTRA.FestivoActual += TempHoras_Extras.FestivoActual
                            Temp_TIEMPoEXTRA.FestivoAnteriores += TempHoras_Extras.FestivoAnteriores
                            Temp_TIEMPoEXTRA.FestivoTotal += TempHoras_Extras.FestivoTotal

                            Temp_TIEMPoEXTRA.HorasExtraActuales += TempHoras_Extras.HorasExtraActuales
                            Temp_TIEMPoEXTRA.HorasExtraAnteriores += TempHoras_Extras.HorasExtraAnteriores
                            Temp_TIEMPoEXTRA.HorasExtraTotales += TempHoras_Extras.HorasExtraTotales

                            Temp_TIEMPoEXTRA.HorasExtra_fijas += TempHoras_Extras.HorasExtra_fijas


                            ' ClavePeriodo and Semana come from the most recent record of the
                            ' week.
                            Temp_TIEMPoEXTRA.ClavePeriodo = TempHoras_Extras.ClavePeriodo
                            Temp_TIEMPoEXTRA.Semana = TempHoras_Extras.Semana

                            ListaHorasExtras.Add(Temp_TIEMPoEXTRA)

                            Ultima_SemanaNo = TempHoras_Extras.Semana
                        Next
                        Ultima_SemanaNo = 0

                        ' The 10 entry's Exento_UMA flag chooses the daily base for the whole run,
                        ' UMA_Diario when set and SalarioMinimoDf otherwise.
                        Dim ConceptoCero As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        For Each TempHoras_Extras As CLS_TIEMPoEXTRA In ListaHorasExtras

                            Dim cal As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            ' The limit is rebuilt for each week: base times 10 when the period
                            ' category starts with "Q", times 5 otherwise; for example a base of
                            ' 100 with category "Q..." gives 1000.
                            LimiteExt = ConceptoCero * cal


                            ' The running exempt sum passed to the helpers restarts when the week
                            ' changes.
                            If TempHoras_Extras.Semana <> Ultima_SemanaNo Then
                                TotalAnterior = 0
                            End If

                            nExentos = nSem
                            ' Hours up to 18 (category starting "Q") or 9 (otherwise) count as
                            ' doubles and the rest as triples.
                            nExentosN8_17 = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                            ' For example, category "Q" and 20 hours give 18 doubles and 2
                            ' triples; a non-Q category with 6 hours gives 6 doubles and 0
                            ' triples.
                            TempHoras_Extras.HorasExtraDobles += IIf(TempHoras_Extras.HorasExtraActuales >= nExentosN8_17, nExentosN8_17, TempHoras_Extras.HorasExtraActuales)
                            TempHoras_Extras.HorasExtraTriples += IIf(TempHoras_Extras.HorasExtraActuales >= nExentosN8_17, TempHoras_Extras.HorasExtraActuales - nExentosN8_17, 0)

                            ' Weeks are processed only while IsSemanaTrunca reads False.
                            If Temp_TIEMPoEXTRA.IsSemanaTrunca = False Then

                                'aqui dobles 
                                Horas10 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, TempHoras_Extras.HorasExtraDobles, 0, nExentos, TotalAnterior, .Item("10").Exento_UMA) ' calculamos sin capping
                                ' Cap1 accumulates hours across weeks while Total accumulates
                                ' money.
                                .Item("10").Cap1 += TempHoras_Extras.HorasExtraDobles
                                .Item("10").Total += Horas10(0)
                                ' Index 3 is the helper's running exempt sum, carried into the
                                ' following concept calls of this week.
                                TotalAnterior += Horas10(3)
                                cEX10 = Horas10(1)

                                ' When the exempt part reaches the remaining limit, only the limit
                                ' is exempted and the limit is used up; for example limit 1000 and
                                ' exempt 1200 add 1000 to EX10, and PGR1 is not increased in this
                                ' branch.
                                If cEX10 >= LimiteExt Then
                                    .Item("EX10").Total += LimiteExt
                                    .Item("10").Exento += LimiteExt
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    LimiteExt = 0
                                Else
                                    ' Otherwise the whole exempt part is added, its remainder goes
                                    ' to PGR1, and the limit shrinks; for example exempt 300
                                    ' leaves 700, never below zero.
                                    .Item("EX10").Total += Horas10(1)
                                    .Item("PGR1").Total += Horas10(2)
                                    .Item("10").Exento += Horas10(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    LimiteExt = LimiteExt - Horas10(1)
                                    LimiteExt = IIf(LimiteExt <= 0, 0, LimiteExt)
                                End If

                                'aqui los triples
                                Horas11 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, TempHoras_Extras.HorasExtraTriples)
                                .Item("11").Cap1 += TempHoras_Extras.HorasExtraTriples
                                ' Triple amounts are fully added to PGR1 and 11 has no exempt
                                ' part, so its Gravado equals its Total.
                                .Item("11").Total += Horas11(0)

                                .Item("PGR1").Total += Horas11(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                '=================================================================================
                                'DOMINGOS =  17
                                '=================================================================================

                                Horas10 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, TempHoras_Extras.FestivoActual, 0, nExentos, TotalAnterior, .Item("17").Exento_UMA)
                                ' The holiday helper's index 0 is the amount, index 1 the exempt
                                ' part and index 3 the running exempt sum, as used below.
                                .Item("17").Cap1 += TempHoras_Extras.FestivoActual
                                .Item("17").Total += Horas10(0)
                                TotalAnterior += Horas10(3)

                                cEX10 = Horas10(1)

                                ' With any limit left, the holiday exempt part is exempted up
                                ' to that limit, and then the limit is used up. With no limit left,
                                ' nothing is added to exempt.
                                If cEX10 >= LimiteExt Or LimiteExt > 0 And .Item("17").Total <> 0 And TempHoras_Extras.FestivoActual > 0 Then
                                    ' In the test above And binds tighter than Or, so this branch
                                    ' runs when the exempt part reaches the limit, or when any
                                    ' limit remains with a nonzero 17 total and holiday hours.
                                    If LimiteExt > 0 Then
                                        ' Math.Min exempts at most the remaining limit, for
                                        ' example exempt 400 and limit 250 add 250; the limit is
                                        ' then set to zero even when less than it was used.
                                        .Item("EX17").Total += Math.Min(Horas10(1), LimiteExt)
                                        .Item("17").Exento += Math.Min(Horas10(1), LimiteExt)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        LimiteExt = 0
                                    Else
                                        If .Item("17").Total <> 0 And cEX10 > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            LimiteExt = 0
                                        End If
                                    End If
                                Else
                                    ' Here any limit that remains exceeds the exempt part, which
                                    ' is added whole and subtracted from the limit.
                                    If cEX10 <> 0 Then
                                        .Item("EX17").Total += cEX10
                                        .Item("17").Exento += cEX10
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        LimiteExt = LimiteExt - cEX10
                                        LimiteExt = IIf(LimiteExt <= 0, 0, LimiteExt)
                                    Else
                                        If .Item("17").Total <> 0 And cEX10 > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            LimiteExt = 0
                                        End If
                                    End If
                                End If
                                '=================================================================================
                                'DESCANSO =  18
                                '=================================================================================
                                Horas10 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, TempHoras_Extras.DescansoActuales, 0, nExentos, TotalAnterior, .Item("18").Exento_UMA)
                                ' Rest-day hours follow the same pattern, with their exempt
                                ' amounts collected in EX18.
                                .Item("18").Cap1 += TempHoras_Extras.DescansoActuales
                                .Item("18").Total += Horas10(0)
                                TotalAnterior += Horas10(3)

                                ' The comparison below uses index 3, the running exempt sum, while
                                ' the amount added in the middle branch is index 1.
                                cEX10 = Horas10(3)

                                ' For example a running sum of 900 with a limit of 600 exempts 600
                                ' and uses the limit up.
                                If cEX10 >= LimiteExt And LimiteExt > 0 Then
                                    .Item("EX18").Total += LimiteExt
                                    .Item("18").Exento += LimiteExt
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    LimiteExt = 0
                                Else

                                    If cEX10 > 0 And LimiteExt > 0 And cEX10 < LimiteExt Then
                                        .Item("EX18").Total += Horas10(1)
                                        .Item("18").Exento += Horas10(1)
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        LimiteExt = LimiteExt - Horas10(1)
                                        LimiteExt = IIf(LimiteExt <= 0, 0, LimiteExt)
                                    Else
                                        ' With no limit left, only Gravado is refreshed from Total
                                        ' and the limit stays at zero.
                                        If .Item("18").Total <> 0 And cEX10 >= 0 Then
                                            .Item("EX18").Total += 0
                                            .Item("18").Exento += 0
                                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                            LimiteExt = 0
                                        End If
                                    End If
                                End If

                                ' Fixed hours are priced by a separate helper and their exempt
                                ' part is credited to EX10, the same bucket as doubles.
                                Horas10 = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, TempHoras_Extras.HorasExtra_fijas, 0, nExentos, TotalAnterior, .Item("10C").Exento_UMA) ' calculamos sin capping
                                .Item("10C").Cap1 += TempHoras_Extras.HorasExtra_fijas
                                .Item("10C").Total += Horas10(0)
                                ' The running sum here grows by index 1, the fixed-hours exempt
                                ' part.
                                TotalAnterior += Horas10(1)

                                cEX10 = Horas10(1)

                                If cEX10 >= LimiteExt And LimiteExt > 0 Then
                                    ' Fixed hours share the week's remaining limit with the
                                    ' concepts before them, so doubles, holiday and rest-day
                                    ' exemptions can leave none for 10C.
                                    .Item("EX10").Total += LimiteExt
                                    .Item("10C").Exento += LimiteExt
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    LimiteExt = 0
                                Else
                                    If cEX10 > 0 And LimiteExt > 0 And cEX10 < LimiteExt Then
                                        .Item("EX10").Total += Horas10(1)
                                        .Item("10C").Exento += Horas10(1)
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                        LimiteExt = LimiteExt - Horas10(1)
                                        LimiteExt = IIf(LimiteExt <= 0, 0, LimiteExt)
                                    Else
                                        If .Item("10C").Total <> 0 And cEX10 >= 0 Then
                                            .Item("EX10").Total += 0
                                            .Item("10C").Exento += 0
                                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                            LimiteExt = 0
                                        End If
                                    End If
                                End If

                                ' Remembered so the next iteration can tell whether the week
                                ' changed and the running sum must restart.
                                Ultima_SemanaNo = TempHoras_Extras.Semana
                            End If

                        Next

                        'TOTAL EXENTO
                        .Item("EXEN").Total += .Item("EX10").Total
                        ' EX17 and EX18 are not reset in this method, so EXEN also receives any
                        ' values they held before the call.
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function

    'Inicia H.E Triples_______________________________________
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal Horas As Double) As Double()

        ' Four slots: 0 amount, 1 exempt (always zero here), 2 remainder, 3 unused.
        Dim retVal(3) As Double

        Try

            With mTRABAJADOR


                ' Zero or negative hours return all zeros.
                If Horas > 0 Then
                    ' For example SueldoDiario 400 and 2 hours give 400 / 8 * 3 * 2 = 300.
                    retVal(0) = .SueldoDiario / 8 * 3 * Horas   ' Triples
                    retVal(2) = retVal(0)
                    retVal(2) = retVal(0)

                End If

            End With


        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
            ' Exit Function here returns Nothing, so the caller's indexing throws and is caught by
            ' the caller's own handler.
            Exit Function

        End Try

        Return retVal

    End Function

    ''' <summary>
    ''' Prices double hours and splits the amount into exempt and remaining parts, capped per call
    ''' and against the running exempt sum AcumEx. Result slots are 0 amount, 1 exempt for this
    ''' call, 2 remainder and 3 running exempt sum; MontoAnterior and nExentos are not read.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal Horas As Double, _
                                      ByVal MontoAnterior As Double, _
                                      ByVal nExentos As Integer, _
                                      ByVal AcumEx As Double, _
                                      ByVal ExentoUMA As Boolean) As Double()

        Dim retVal(4) As Double
        Try
            Dim salariominimo, CuotaMax As Double
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        'Verifica si el valor para "Exento UMA" fue marcado
                        'Si no fue marcado, utiliza el salario minimo para hacer los calculos, 
                        salariominimo = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' The cap multiplier is 10 for a category starting with "Q" and 5
                        ' otherwise, matching the caller's weekly limit.
                        Dim Valor As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        CuotaMax = salariominimo * Valor
                        ' For example SueldoDiario 800 and 9 hours give 800 / 8 * 2 * 9 = 1800.
                        retVal(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas   ' Dobles

                        ' At or below SalarioMinimoDf the whole amount is exempt and slot 2 stays
                        ' zero.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then ' Evitamos Sueldos por debajo de M. Wage

                            retVal(1) = retVal(0)
                            retVal(3) = retVal(0)
                        Else

                            ' Otherwise half the amount is exempt up to the cap; with 1800 and a
                            ' cap of 500, half is 900, so 500 is exempt and 1300 remains.
                            If retVal(0) / 2 <= CuotaMax Then
                                retVal(1) = retVal(0) / 2
                                retVal(2) = retVal(0) / 2
                                retVal(3) = retVal(0) / 2
                            Else
                                retVal(1) = CuotaMax
                                retVal(2) = retVal(0) - CuotaMax
                                retVal(3) = CuotaMax

                            End If

                        End If


                        ' The running sum is also capped: with AcumEx 300 and 500 from above, only
                        ' 200 is exempt and slot 3 becomes the cap of 500, while slot 2 keeps its
                        ' earlier value.
                        If (AcumEx + retVal(3)) > CuotaMax Then
                            retVal(1) = CuotaMax - AcumEx
                            If retVal(1) < 0 Then retVal(1) = 0
                            retVal(3) = CuotaMax

                        Else
                            ' Below the cap the running sum simply grows by this call's exempt
                            ' part.
                            retVal(3) = (AcumEx + retVal(3))

                        End If

                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            ' Returns Nothing on error, which makes the caller's indexing fail inside the caller's
            ' Try block.
            Exit Function

        End Try

        Return retVal

    End Function

    ''' <summary>
    ''' Prices fixed overtime like the doubles helper but divides the daily wage by 7, always uses a
    ''' cap of five times the base, and has no running-sum cap step, so AcumEx, MontoAnterior and
    ''' nExentos are not read.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal Horas As Double, _
                                     ByVal MontoAnterior As Double, _
                                     ByVal nExentos As Integer, _
                                     ByVal AcumEx As Double, _
                                     ByVal ExentoUMA As Boolean) As Double()

        Dim retVal(4) As Double
        Try
            Dim salariominimo, CuotaMax As Double
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        'Verifica si el valor para "Exento UMA" fue marcado
                        'Si no fue marcado, utiliza el salario minimo para hacer los calculos, 
                        salariominimo = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The multiplier is 5 whatever the period category.
                        CuotaMax = salariominimo * 5
                        ' For example SueldoDiario 700 and 3 hours give 700 / 7 * 2 * 3 = 600;
                        ' half is 300, under a 500 cap, so slots 1, 2 and 3 each get 300.
                        retVal(0) = mTRABAJADOR.SueldoDiario / 7 * 2 * Horas   ' Dobles

                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then ' Evitamos Sueldos por debajo de M. Wage

                            retVal(1) = retVal(0)
                            retVal(3) = retVal(0)
                        Else

                            If retVal(0) / 2 <= CuotaMax Then
                                retVal(1) = retVal(0) / 2
                                retVal(2) = retVal(0) / 2
                                retVal(3) = retVal(0) / 2
                            Else
                                retVal(1) = CuotaMax
                                retVal(2) = retVal(0) - CuotaMax
                                retVal(3) = CuotaMax

                            End If

                        End If

                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
            ' As in the other helpers, the error path returns Nothing to the caller.
            Exit Function

        End Try

        Return retVal

    End Function
End Class
