' Computes payroll earning concepts for one worker and one period. Each function reads captured
' inputs (Capturado, Cap1, Cap2, Cap3) from the concept collection, which is keyed by string
' codes, and writes that concept's Total, Exento and Gravado. Most functions also add their
' taxable result into the shared "PGR1" total and exempt parts into "EXEN", so the order in which
' the caller runs them decides what those running totals hold at each step. The overtime function
' groups time entries by week and splits hours into double and triple. It prices them through
' private helpers that return arrays of total, exempt, taxable and accumulated exempt amounts,
' carrying the accumulated exempt figure from one call to the next. Every function catches its own
' exceptions and shows them in a message box instead of passing them on, and the public functions
' return no value.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.CALCULO.NOMINA.SUELDOS
Imports LORVAVEX.ESPIRIT.CALCULO.NOMINA.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.NOMINA.MOD_FUNCIONES_GDL
Partial Public Class CLS_IXBEFEN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept "04A". A captured value is used as is; otherwise only workers whose
    ''' CategoriaFactor starts with "S", whose TipoContratacion trims to "EVENTUAL" and whose
    ''' ClavePuesto is listed get a computed amount. When no branch sets it, Total keeps whatever it
    ''' held on entry and is still added to PGR1.
    ''' </summary>
    Public Function p_04A_DESPENSA_CONTRATO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        'DESPENSA QUINCENAL PARA EVENTUALES MONTO DE 450 CANTIDAD MODIFICABLE ( 9.863013698630137 * ( DVIG + SEPD) )
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A capture takes priority, so the formula below runs only when Capturado is
                    ' false.
                    If .Item("04A").Capturado = True Then
                        .Item("04A").Total = .Item("04A").Cap1
                    Else
                        If Mid(mTRABAJADOR.CategoriaFactor, 1, 1) = "S" Then ' si es empleado
                            ' GetTrabajadorDatosInfonavit is called only for "S" workers, and
                            ' before TipoContratacion and ClavePuesto are read here.
                            Call mTRABAJADOR.GetTrabajadorDatosInfonavit()
                            If mTRABAJADOR.TipoContratacion.Trim = "EVENTUAL" Then
                                ' InStr checks whether the trimmed ClavePuesto, wrapped in commas,
                                ' occurs in this comma-wrapped list, so only a whole listed key
                                ' matches. An empty key does not match.
                                If InStr(",0627,0627A,0627B,0627C,0627D,0627E,0627F,0636,0636A,0636B,0636C,0636D,0636E,0636F,0636G,0617,0617A,0617B,0617C,0617D,0617E,0617F,0617G,0617H,", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                    ' The amount scales with the sum of the DVIG and SEPD totals,
                                    ' so those concepts must already be computed; e.g. DVIG 13
                                    ' plus SEPD 2 gives 9.863013698630137 × 15 ≈ 147.95.
                                    .Item("04A").Total = 9.863013698630137 * (.Item("DVIG").Total + .Item("SEPD").Total)
                                End If

                            End If
                        End If
                    End If

                    .Item("PGR1").Total += .Item("04A").Total

                    ' Exento is forced to 0, so the whole amount is taxable and Gravado equals
                    ' Total.
                    .Item("04A").Exento = 0
                    .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento
                End With
            End With
        Catch ex As Exception
            ' The error is shown rather than rethrown; anything already added to PGR1 before the
            ' failure stays added.
            MessageBox.Show("p_04A_DESPENSA_CONTRATO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes pending days in "DPEND" and their pay in concept "05". Both totals are reset first,
    ''' so when neither branch applies, 0 is added to PGR1.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim Dias As Double
            With mPERIODO
                With mCONCEPTOS
                    .Item("DPEND").Total = 0
                    .Item("05").Total = 0
                    If .Item("DPEND").Capturado = True Then
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                            ' For a period whose Categoria starts with "S", captured days are
                            ' scaled by 1.1666; e.g. 6 captured days become 6.9996, which at
                            ' SueldoDiario 300 pays 2099.88.
                            Dias = .Item("DPEND").Cap1 * 1.1666
                        Else
                            Dias = .Item("DPEND").Cap1
                        End If
                        .Item("DPEND").Total = Dias
                        ' Cap1 of "05" is overwritten with the day count, so the days are stored
                        ' next to the amount.
                        .Item("05").Cap1 = Dias
                        .Item("05").Total = Dias * mTRABAJADOR.SueldoDiario
                    Else
                        ' Without a capture, days are derived only when the worker had no earnings
                        ' in the previous period (PercPeriodoAnt = 0) and the last movement code
                        ' is "A" or "R". And and Or here evaluate every operand.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            ' The movement date must fall inside the previous period, inclusive at
                            ' both ends.
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' DayOfYear in DateDiff counts calendar days, so a movement on the
                                ' 10th with a period starting on the 16th gives 6 days; the "S"
                                ' scaling then applies as in the captured case.
                                Dias = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                                    Dias = Dias * 1.1666
                                End If
                                .Item("DPEND").Total = Dias
                                .Item("05").Cap1 = Dias
                                .Item("05").Total = Dias * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If
                    .Item("PGR1").Total += .Item("05").Total
                    .Item("05").Exento = 0
                    .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    Public Function P_05A_DESC_FESTIVO_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        'ok

        Try
            ' "05A" takes the captured Cap1. When nothing is captured, its existing Total is kept
            ' and still added to PGR1, all taxable.
            With mCONCEPTOS
                If .Item("05A").Capturado = True Then
                    .Item("05A").Total = .Item("05A").Cap1
                End If

                .Item("PGR1").Total += .Item("05A").Total

                .Item("05A").Exento = 0
                .Item("05A").Gravado = .Item("05A").Total - .Item("05A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_05A_DESC_FESTIVO_VAC : " & ex.Message)
        End Try
    End Function

    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        'ok
        Try
            With mCONCEPTOS
                ' Takes the first nonzero of Cap1, Cap2 and Cap3 without looking at Capturado;
                ' e.g. Cap1 0, Cap2 500 and Cap3 200 give 500. If all three are 0, Total is left
                ' as it was.
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If

                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try
    End Function

    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("07").Capturado = True Then
                    ' Cap1 is a day count paid at SueldoDiario, and Cap2 is a flat amount added on
                    ' top; e.g. 2 days at 300 plus 50 gives 650.
                    .Item("07").Total = .Item("07").Cap1 * mTRABAJADOR.SueldoDiario + .Item("07").Cap2
                End If

                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
        End Try
    End Function

    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("08").Capturado = True Then
                    ' Each Cap1 unit is priced at twice SueldoDiario; e.g. Cap1 1 with
                    ' SueldoDiario 300 and Cap2 0 gives 600.
                    .Item("08").Total = .Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2) + .Item("08").Cap2
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices the period's overtime, holiday and rest-day work from time entries, writing concepts
    ''' "10"/"EX10", "11", "17"/"EX17" and "18"/"EX18" and adding the exempt parts into "EXEN". With
    ''' no entries collection, it exits before touching any concept.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try
            With mPERIODO
                With mCONCEPTOS
                    ' Only the totals of "10", "EX10" and "11" are reset. Cap1 values and the
                    ' "17", "18", "EX17" and "EX18" totals are added onto what they already hold.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0

                    Dim MontoExento As Double
                    Dim Resultado_Doble() As Double, Resultado_Triple() As Double, Resultado_domingo() As Double, Resultado_festivo() As Double, Restante As Double
                    ' TotalAnterior carries the exempt amount accumulated so far across weeks and
                    ' across concepts 10, 17 and 18, so each helper caps its exempt part against
                    ' what earlier calls already exempted.
                    Dim TotalAnterior As Double = 0
                    Dim Conceptos As New CLS_TIEMPoEXTRA_COLLECTION
                    Dim ItemSemana As CLS_TIEMPoEXTRA
                    Dim SemanaAnterior As Integer

                    ' Each entry's Semana is compared only with the previous entry's, so entries
                    ' of one week merge only when they arrive next to each other. SemanaAnterior
                    ' starts at 0, so the first entry opens a new aggregate unless its Semana is
                    ' 0.
                    For Each ItemNew As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                        If ItemNew.Semana <> SemanaAnterior Then
                            ItemSemana = New CLS_TIEMPoEXTRA
                            ItemSemana.ClaveConcepto = ItemNew.Semana.ToString
                        Else
                            ' A repeated week reuses the aggregate stored under the week number as
                            ' text, which is the key set when that aggregate was created.
                            ItemSemana = Conceptos.Item(ItemNew.Semana.ToString)
                        End If
                        With ItemSemana
                            .DescansoActuales += ItemNew.DescansoActuales
                            .DescansoAnteriores += ItemNew.DescansoAnteriores
                            .DescansoTotal += ItemNew.DescansoTotal
                            .FestivoActual += ItemNew.FestivoActual
                            .FestivoAnteriores += ItemNew.FestivoAnteriores
                            .FestivoTotal += ItemNew.FestivoTotal
                            .HorasExtraActuales += ItemNew.HorasExtraActuales
                            .HorasExtraAnteriores += ItemNew.HorasExtraAnteriores
                            .HorasExtraTotales += ItemNew.HorasExtraTotales
                            .ClavePeriodo = ItemNew.ClavePeriodo
                            .Semana = ItemNew.Semana
                        End With
                        Conceptos.Add(ItemSemana)
                        SemanaAnterior = ItemNew.Semana
                    Next

                    For Each Item As CLS_TIEMPoEXTRA In Conceptos                      ' Finaliza el calculo por excenciones para pasar a Gravado.

                        ' MontoExento is 1 here. It is passed to the helpers as the number of
                        ' exempt units and also sets the 9-hour weekly threshold below.
                        MontoExento = 1

                        Dim Semana As Integer = 9 * MontoExento
                        ' Up to 9 hours a week are double and the rest are triple; e.g. 12 hours
                        ' give 9 double and 3 triple, while 7 hours give 7 double and 0 triple.
                        Item.HorasExtraDobles += IIf(Item.HorasExtraActuales >= Semana, Semana, Item.HorasExtraActuales)
                        Item.HorasExtraTriples += IIf(Item.HorasExtraActuales >= Semana, Item.HorasExtraActuales - Semana, 0)

                        If Not ItemSemana.IsSemanaTrunca Then
                            ' The helper returns amount, exempt, taxable and accumulated exempt at
                            ' indexes 0 to 3. The exempt part goes to both "EX10" and the Exento
                            ' of "10", and the taxable part goes to PGR1.
                            Resultado_Doble = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Item.HorasExtraDobles, 0, MontoExento, TotalAnterior)
                            '--- ---- concepto 10 horas dobles
                            .Item("10").Cap1 += Item.HorasExtraDobles
                            .Item("10").Total += Resultado_Doble(0)
                            .Item("EX10").Total += Resultado_Doble(1)
                            .Item("PGR1").Total += Resultado_Doble(2)

                            .Item("10").Exento += Resultado_Doble(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            ' Math.Max keeps the accumulator from dropping when a helper returns 0
                            ' because it received no hours.
                            TotalAnterior = Math.Max(TotalAnterior, Resultado_Doble(3))
                            '--- ---- concepto 11 horas triples
                            Resultado_Triple = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Item.HorasExtraTriples)
                            ' Triple hours get no exempt part: only indexes 0 and 2 are filled,
                            ' Exento is 0, and the whole amount goes to PGR1.
                            .Item("11").Cap1 += Item.HorasExtraTriples
                            .Item("11").Total += Resultado_Triple(0)  'Horas triples TOTAL
                            .Item("PGR1").Total += Resultado_Triple(2)   'horas triples gravado
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            '--- ---- concepto 17 horas festivos
                            Resultado_festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Item.FestivoActual, 0, MontoExento, TotalAnterior)
                            ' SUB_FESTIVO_ ignores the MontoExento passed in and sizes its exempt
                            ' cap from the holiday count itself.
                            .Item("17").Cap1 += Item.FestivoActual
                            .Item("17").Total += Resultado_festivo(0)
                            .Item("EX17").Total += Resultado_festivo(1)
                            .Item("PGR1").Total += Resultado_festivo(2)

                            .Item("17").Exento += Resultado_festivo(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                            TotalAnterior = Math.Max(TotalAnterior, Resultado_festivo(3))

                            '--- ---- concepto 18 horas descansos

                            Resultado_Doble = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Item.DescansoActuales, 0, MontoExento, TotalAnterior)

                            ' The rest-day result reuses the Resultado_Doble variable, since the
                            ' double-hours values were already posted above.
                            .Item("18").Cap1 += Item.DescansoActuales
                            .Item("18").Total += Resultado_Doble(0)
                            .Item("EX18").Total += Resultado_Doble(1)
                            .Item("PGR1").Total += Resultado_Doble(2)

                            .Item("18").Exento += Resultado_Doble(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                            TotalAnterior = Math.Max(TotalAnterior, Resultado_Doble(3))
                        End If ' horas extras tipo DOBLE


                    Next


                    ' The exempt totals are added to "EXEN" once, after all weeks. Because "EX17"
                    ' and "EX18" are not reset here, whatever they held on entry is included.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices triple hours at three times the hourly rate of SueldoDiario / 8; e.g. SueldoDiario
    ''' 400 and 3 hours give 150. Zero or negative hours give an all-zero array. On an exception,
    ''' the message is shown and Nothing is returned, so the caller's indexing throws and lands in
    ''' the caller's own Catch.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim Total(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Total(0) = (.SueldoDiario / 8) * 3 * Horas
                    Total(2) = Total(0)
                    Total(2) = Total(0)
                End If

                Return Total
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices double hours at twice SueldoDiario / 8 and splits the amount into exempt and taxable
    ''' parts against a cap of GetSalarioMinimo_ × 5 × nExentos. Index 3 returns the exempt amount
    ''' accumulated including this call, which the caller feeds back as AcumEx on the next call;
    ''' index 4 is never set.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim Total(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        Dim Salario_Minimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Dim MontoExento As Double = Salario_Minimo * 5 * nExentos   'SE MULTIPLICA POR 5 PORQUE ES EL NUMERO DE DIAS A LA SEMANA
                        Total(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas
                        'Se valida contra salario minimo
                        If mTRABAJADOR.SueldoDiario <= Salario_Minimo Then
                            ' A worker earning at most the minimum gets the whole amount exempt
                            ' and nothing taxable.
                            Total(1) = Total(0)
                            Total(3) = Total(0)
                        ElseIf (Total(0) / 2) <= MontoExento Then
                            ' Otherwise, half the amount is exempt when that half fits under the
                            ' cap, and the other half is taxable; e.g. a minimum of 250 gives a
                            ' cap of 1250, and SueldoDiario 400 for 9 hours gives 900, so 450 is
                            ' exempt and 450 taxable.
                            Total(1) = Total(0) / 2
                            Total(2) = Total(0) / 2
                            Total(3) = Total(0) / 2
                        Else
                            ' Above the cap, exactly the cap is exempt and the remainder is
                            ' taxable.
                            Total(1) = MontoExento
                            Total(2) = (Total(0) - MontoExento)
                            Total(3) = MontoExento
                        End If
                        ' The cap also holds across calls. When AcumEx plus this call's exempt
                        ' amount exceeds the cap, the exempt amount is cut to what is left of the
                        ' cap, never below 0, and the accumulator is pinned at the cap; e.g.
                        ' AcumEx 1000 with 450 more gives exempt 250 and an accumulator of 1250.
                        If AcumEx + Total(3) > MontoExento Then
                            Total(1) = MontoExento - AcumEx
                            If Total(1) < 0 Then Total(1) = 0
                            Total(3) = MontoExento
                        Else
                            Total(3) = AcumEx + Total(3)
                        End If


                    End If
                End With
                Return Total
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same exempt and taxable split as the double-hours helper, but the amount is twice
    ''' SueldoDiario per rest day; e.g. 1 day at 400 gives 800, of which 400 is exempt when the cap
    ''' allows it.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim Total(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        Dim Salario_Minimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Dim MontoExento As Double = Salario_Minimo * 5 * nExentos  'SE MULTIPLICA POR 5 PORQUE ES EL NUMERO DE DIAS A LA SEMANA
                        Total(0) = (mTRABAJADOR.SueldoDiario * 2) * Dias
                        'Se valida contra salario minimo
                        If mTRABAJADOR.SueldoDiario <= Salario_Minimo Then

                            Total(1) = Total(0)
                            Total(3) = Total(0)
                        ElseIf (Total(0) / 2) <= MontoExento Then
                            Total(1) = Total(0) / 2
                            Total(2) = Total(0) / 2
                            Total(3) = Total(0) / 2
                        Else
                            Total(1) = MontoExento
                            Total(2) = (Total(0) - MontoExento)
                            Total(3) = MontoExento
                        End If
                        If AcumEx + Total(3) > MontoExento Then
                            Total(1) = MontoExento - AcumEx
                            If Total(1) < 0 Then Total(1) = 0
                            Total(3) = MontoExento
                        Else
                            Total(3) = AcumEx + Total(3)
                        End If
                    End If
                End With
                Return Total
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same split for holiday days at twice SueldoDiario per day, except that the nExentos
    ''' argument is replaced by the day count rounded up, so the cap grows with the number of days.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim Total(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        Dim Salario_Minimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Rounds Dias up to a whole number through Decimal, so 1.5 gives 2 and 2
                        ' stays 2; with a minimum of 250 and 2 days, the cap is 2500.
                        nExentos = IIf(Dias - Fix(CDec(Dias)) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))
                        Dim MontoExento As Double = Salario_Minimo * 5 * nExentos   'SE MULTIPLICA POR 5 PORQUE ES EL NUMERO DE DIAS A LA SEMANA
                        Total(0) = (mTRABAJADOR.SueldoDiario * 2) * Dias
                        'Se valida contra salario minimo
                        If mTRABAJADOR.SueldoDiario <= Salario_Minimo Then

                            Total(1) = Total(0)
                            Total(3) = Total(0)
                        ElseIf (Total(0) / 2) <= MontoExento Then
                            Total(1) = Total(0) / 2
                            Total(2) = Total(0) / 2
                            Total(3) = Total(0) / 2
                        Else
                            Total(1) = MontoExento
                            Total(2) = (Total(0) - MontoExento)
                            Total(3) = MontoExento
                        End If
                        If AcumEx + Total(3) > MontoExento Then 'AcumEx Debe ser el total del concepto exento 
                            Total(1) = MontoExento - AcumEx
                            If Total(1) < 0 Then Total(1) = 0
                            Total(3) = MontoExento
                        Else
                            Total(3) = AcumEx + Total(3)
                        End If
                    End If
                End With
                Return Total
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' "10A" takes the captured Cap1 and is fully taxable, but unlike the other concepts here it
    ''' adds nothing to PGR1.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("10A").Capturado = True Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If

                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' Total is not reset first, so Cap1 days at SueldoDiario replace it only when
                    ' Cap1 is nonzero.
                    If .Item("12").Cap1 <> 0 Then
                        .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                    ' Cap2 is always added on top, even onto a Total left from before; e.g. Cap1 3
                    ' at 300 plus Cap2 100 gives 1000.
                    .Item("12").Total += .Item("12").Cap2
                    .Item("PGR1").Total += .Item("12").Total

                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Public Function P_12A_BONOS_EJECT_2006(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                ' "12A" takes the captured Cap1 or keeps its Total; either way the amount is all
                ' taxable and is added to PGR1.
                If .Item("12A").Capturado = True Then
                    .Item("12A").Total = .Item("12A").Cap1
                End If

                .Item("PGR1").Total += .Item("12A").Total
                .Item("12A").Exento = 0
                .Item("12A").Gravado = .Item("12A").Total - .Item("12A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_12A_BONOS_EJECT_2006 : " & ex.Message)
        End Try
    End Function

    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Unlike "12", this total is reset, so with Cap1 and Cap2 both 0 the concept
                    ' contributes 0; otherwise it is Cap1 days at SueldoDiario plus Cap2.
                    .Item("13").Total = 0
                    'antes de naci otro ahora es otro caso distinto
                    If .Item("13").Cap1 <> 0 Then
                        .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("13").Total += .Item("13").Cap2
                    .Item("PGR1").Total += .Item("13").Total
                    .Item("13").Exento = 0
                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        'ok
        Try
            With mCONCEPTOS
                Dim Exento As Double
                Dim NExento As Double

                ' Cap1 is the taxable part and Cap2 the exempt part of this concept. They go to
                ' PGR1 and EXEN respectively, and their sum becomes Total; e.g. Cap1 800 and Cap2
                ' 200 give Total 1000, with 800 added to PGR1 and 200 to EXEN.
                If .Item("14").Cap1 <> 0 Then
                    NExento = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then
                    Exento = .Item("14").Cap2
                End If

                .Item("14").Total = NExento + Exento

                .Item("PGR1").Total += NExento
                .Item("EXEN").Total += Exento

                .Item("14").Exento = Exento
                .Item("14").Gravado = NExento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function
End Class
