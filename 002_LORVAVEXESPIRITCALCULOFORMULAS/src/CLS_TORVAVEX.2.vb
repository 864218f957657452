' Calculates payroll concepts for one worker and period: each public method reads the captured
' fields (Capturado, Cap1 to Cap3) of one concept in mCONCEPTOS, writes its Total, Exento and
' Gravado, and adds the total into the "PGR1" concept. Results travel only through the concept
' collection, because the public functions return no value. The overtime method groups time
' entries by week and splits hours into doubles and triples. It then threads a weekly exempt
' accumulator through private helpers, each of which returns a Double array of amount, exempt
' part, taxed part and updated accumulator. PGR1, EXEN and several other concepts are only ever
' added to here, so they accumulate into whatever they already hold when these methods run.
Imports System.Math
Imports MINETRA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_TORVAVEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' When captured, a nonzero Cap1 is multiplied by gPARAMS02.CuartosExtras and Cap2 is then
    ''' added as a flat amount. For example, Cap1 = 2, CuartosExtras = 150 and Cap2 = 30 give 330.
    ''' If Cap1 is zero, Cap2 is added to whatever Total already held.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If

                    .Item("04").Total += .Item("04").Cap2 ' Suma una cantidas capturada. 

                End If
                ' This runs whether or not the concept was captured, so a Total set earlier still
                ' counts toward PGR1.
                .Item("PGR1").Total += .Item("04").Total

                ' Exento is forced to zero, so the whole Total becomes Gravado. The same pattern
                ' repeats in the simple concept methods below.
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is Cap1 copied as an amount only when the concept is captured; otherwise the existing
    ''' Total is kept and still added to PGR1.
    ''' </summary>
    Public Function p_04A_DESPENSA_CONTRATO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                End With

                If .Item("04A").Capturado Then
                    .Item("04A").Total = .Item("04A").Cap1
                End If
                .Item("PGR1").Total += .Item("04A").Total

                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04A_DESPENSA_CONTRATO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' DPEND and 05 are zeroed first, so a worker matching neither branch ends with zero pending
    ''' days and zero amount. A captured DPEND overrides the automatic calculation.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DiasPendientes As Double
        Try
            With mCONCEPTOS
                With mPERIODO
                End With
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado Then
                    DiasPendientes = .Item("DPEND").Cap1
                    .Item("DPEND").Total = DiasPendientes 'Guardamos los dias pendientes en el concepto para que pueda ser visto mas adelante
                    ' Cap1 of 05 receives the day count so that later steps can see the days
                    ' behind the amount.
                    .Item("05").Cap1 = DiasPendientes
                    .Item("05").Total = DiasPendientes * mTRABAJADOR.SueldoDiario
                Else
                    ' The automatic case applies only when the worker had no perceptions in the
                    ' previous period and the last movement code is "A" or "R". VB's And/Or
                    ' evaluate every operand here.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        ' The last movement date must fall inside the previous period, inclusive
                        ' on both ends.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff with DayOfYear counts whole days between the two dates. For
                            ' example, a movement on the 10th with the period starting on the 16th
                            ' gives 6 days, and with SueldoDiario 200 that pays 1200.
                            DiasPendientes = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("DPEND").Total = DiasPendientes 'Guardamos los dias pendientes en el concepto para que pueda ser visto mas adelante
                            .Item("05").Cap1 = DiasPendientes
                            .Item("05").Total = DiasPendientes * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If

                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is Cap1 taken as an amount when captured; otherwise the previous Total stays and is
    ''' still added to PGR1.
    ''' </summary>
    Public Function P_05A_DESC_FESTIVO_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("05A").Capturado Then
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
    ''' <summary>
    ''' Returned days are paid at SueldoDiario and also added to DPEND. This must run after
    ''' p_05_DiasPendientes, which zeroes DPEND and would otherwise erase the addition.
    ''' </summary>
    Public Function P_05B_DEVOLUCION_DIAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("05B").Capturado Then
                    If .Item("05B").Cap1 <> 0 Then
                        .Item("05B").Total = mTRABAJADOR.SueldoDiario * .Item("05B").Cap1
                        .Item("DPEND").Total += .Item("05B").Cap1  'Guardamos los dias pendientes en el concepto para que pueda ser visto mas adelante
                    Else
                        ' A captured concept with zero days explicitly clears any earlier Total.
                        .Item("05B").Total = 0
                    End If
                End If
                .Item("PGR1").Total += .Item("05B").Total

                .Item("05B").Exento = 0
                .Item("05B").Gravado = .Item("05B").Total - .Item("05B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_05B_DEVOLUCION_DIAS : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' No Capturado check is made here: the first nonzero of Cap1, Cap2 and Cap3 becomes Total in
    ''' that order. For example, Cap1 = 0 and Cap2 = 500 give 500 even if Cap3 is set. If all three
    ''' are zero, Total is left unchanged.
    ''' </summary>
    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'Esto sirve para uno de los renglones de atras para adelante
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
    ''' <summary>
    ''' Cap1 is days at SueldoDiario plus Cap2 as an extra amount. For example, 3 days at 250 plus
    ''' 50 gives 800.
    ''' </summary>
    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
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
    ''' <summary>
    ''' Each Cap1 unit is paid at twice SueldoDiario, plus Cap2. For example, Cap1 = 1 with
    ''' SueldoDiario 200 and Cap2 = 0 gives 400.
    ''' </summary>
    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then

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
    ''' The hourly rate is SueldoDiario divided by 8, and the result is negated so it reduces PGR1.
    ''' For example, 4 hours with SueldoDiario 240 give -120.
    ''' </summary>
    Public Function p_09_HorasNoTrabajadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("09").Capturado Then
                    If .Item("09").Cap1 <> 0 Then
                        .Item("09").Total = (mTRABAJADOR.SueldoDiario / 8) * .Item("09").Cap1 * -1
                    Else
                        .Item("09").Total = 0
                    End If
                End If
                .Item("PGR1").Total += .Item("09").Total

                .Item("09").Exento = 0
                .Item("09").Gravado = .Item("09").Total - .Item("09").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_09_HorasNoTrabajadas : " & ex.Message)
        End Try
    End Function
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' The early return happens before any concept is reset, so with no time entries 10, EX10
        ' and 11 keep their previous totals.
        If mCONCEPTOSHrs Is Nothing Then Return Nothing

        ''PGR1
        ''PERCEPCIONES GRAVADAS TOTALES
        ''Es la suma de todas las percepciones gravadas que sean mayores a cero.'


        Dim AcumExcento As Double
        Dim resultado As Double
        Dim Resultado_Ant As Double
        Dim HorasExtras As CLS_TIEMPoEXTRA
        Dim HorasExtrasSemana As CLS_TIEMPoEXTRA
        Dim HorasExtrasAgrupadas As CLS_TIEMPoEXTRA_COLLECTION
        Dim SemanaActual As Integer
        Dim SumaDobles As Double
        Try
            With mPERIODO
                With mCONCEPTOS
                    With mTRABAJADOR
                    End With
                    ' Only 10, EX10 and 11 are reset here. 17, 18, 10C, EX17 and EX18 are added to
                    ' with +=, so they must already start from zero.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    AcumExcento = 0

                    HorasExtrasAgrupadas = New CLS_TIEMPoEXTRA_COLLECTION

                    Dim Orden As Integer
                    Orden = 0
                    ' Consecutive entries with the same Semana are merged into one CLS_TIEMPoEXTRA
                    ' keyed by the week number as text. Only a change from the previous entry
                    ' starts a new group, so entries of one week must arrive together.
                    For Each HorasExtras In mCONCEPTOSHrs
                        ' After the loop, Orden equals the number of raw time entries. It is later
                        ' passed to the helpers as their nExentos argument.
                        Orden += 1
                        If HorasExtras.Semana <> SemanaActual Then
                            HorasExtrasSemana = New CLS_TIEMPoEXTRA
                            HorasExtrasSemana.ClaveConcepto = HorasExtras.Semana.ToString
                        Else
                            HorasExtrasSemana = HorasExtrasAgrupadas.Item(HorasExtras.Semana.ToString)
                        End If
                        With HorasExtrasSemana
                            .DescansoActuales += HorasExtras.DescansoActuales
                            .DescansoAnteriores += HorasExtras.DescansoAnteriores
                            .DescansoTotal += HorasExtras.DescansoTotal
                            .FestivoActual += HorasExtras.FestivoActual
                            .FestivoAnteriores += HorasExtras.FestivoAnteriores
                            .FestivoTotal += HorasExtras.FestivoTotal
                            .HorasExtraActuales += HorasExtras.HorasExtraActuales
                            .HorasExtraAnteriores += HorasExtras.HorasExtraAnteriores
                            .HorasExtraTotales += HorasExtras.HorasExtraTotales
                            .HorasExtra_fijas += HorasExtras.HorasExtra_fijas
                        End With
                        HorasExtrasSemana.ClavePeriodo = HorasExtras.ClavePeriodo
                        HorasExtrasSemana.Semana = HorasExtras.Semana
                        HorasExtrasAgrupadas.Add(HorasExtrasSemana)
                        SemanaActual = HorasExtras.Semana
                    Next

                    SemanaActual = 0
                    ' SMGD holds gPARAMS02.UMA_Diario, and five times it is the weekly exempt cap
                    ' used below.
                    Dim SMGD As Double = gPARAMS02.UMA_Diario
                    Dim ExentoDom As Double
                    Dim DomingoAnterior As Double

                    For Each HorasExtras In HorasExtrasAgrupadas
                        ' The cap is reset for every grouped entry. For example, UMA_Diario 100
                        ' gives 500, shared by doubles, festivo and descanso within that entry.
                        ExentoDom = SMGD * 5
                        ' The exempt accumulator passed to the helpers restarts only when the week
                        ' number changes.
                        If HorasExtras.Semana <> SemanaActual Then
                            AcumExcento = 0
                        End If
                        DomingoAnterior = Orden
                        With HorasExtras
                            ' The first 9 extra hours are doubles and the rest are triples. For
                            ' example, 12 hours give 9 doubles and 3 triples, and 7 hours give 7
                            ' doubles and 0 triples.
                            .HorasExtraDobles += IIf(HorasExtras.HorasExtraActuales >= 9, 9, HorasExtras.HorasExtraActuales)
                            .HorasExtraTriples += IIf(HorasExtras.HorasExtraActuales >= 9, HorasExtras.HorasExtraActuales - 9, 0)
                        End With

                        '#Region " HORAS DOBLES "
                        '10. Horas Dobles ***************************************************************
                        If Not HorasExtrasSemana.IsSemanaTrunca Then

                            ' The result indexes are: 0 the paid amount, 1 the exempt part, 2 the
                            ' taxed part, and 3 the updated exempt accumulator, which is carried
                            ' into the next helper call.
                            Dim nResultados As Double() = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasExtras.HorasExtraDobles, 0, DomingoAnterior, AcumExcento)
                            .Item("10").Cap1 += HorasExtras.HorasExtraDobles
                            .Item("10").Total += nResultados(0)
                            AcumExcento = nResultados(3)
                            'Exento '***********************
                            Resultado = nResultados(1)
                            ' Once the exempt part reaches the remaining weekly cap, only the cap
                            ' is recorded as exempt and the cap is used up for the later concepts
                            ' of this entry.
                            If Resultado >= ExentoDom Then
                                .Item("EX10").Total += ExentoDom
                                .Item("10").Exento += ExentoDom
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                ExentoDom = 0
                            Else
                                ' Below the cap, the full exempt part is recorded, the taxed part
                                ' goes to PGR1, and the remaining cap shrinks, floored at zero.
                                ' For example, a cap of 500 with an exempt part of 300 leaves 200.
                                .Item("EX10").Total += nResultados(1)
                                .Item("PGR1").Total += nResultados(2)

                                .Item("10").Exento += nResultados(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                ExentoDom = ExentoDom - nResultados(1)
                                ExentoDom = IIf(ExentoDom <= 0, 0, ExentoDom)
                            End If
                            '********************************************************************************
                            '#End Region

                            '#Region " HORAS TRIPLES   "
                            '11. Horas Triples ***************************************************************
                            Dim nResultadosT As Double() = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HorasExtras.HorasExtraTriples)


                            ' Triple hours are fully taxed: the helper returns the same value at 0
                            ' and 2, and Exento is fixed at zero.
                            .Item("11").Cap1 += HorasExtras.HorasExtraTriples
                            .Item("11").Total += nResultadosT(0)
                            .Item("PGR1").Total += nResultadosT(2)

                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            '#End Region


                            '#Region " DIAS FESTIVOS (17) "
                            Dim nResultadosFestivo As Double() = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HorasExtras.FestivoActual, 0, DomingoAnterior, AcumExcento)
                            .Item("17").Cap1 += HorasExtras.FestivoActual
                            .Item("17").Total += nResultadosFestivo(0)
                            ' The accumulator is taken from the festivo result only when there
                            ' were festivo days, so an empty result cannot reset it.
                            If HorasExtras.FestivoActual > 0 Then AcumExcento = nResultadosFestivo(3)
                            Resultado = nResultadosFestivo(1)
                            ' The three branches are: the exempt part meets the remaining cap, so
                            ' the cap is taken; the exempt part fits under the cap, so it is taken
                            ' and the cap is reduced; or the cap is already zero with a positive
                            ' exempt part, so 0.01 is recorded as exempt. For example, a cap
                            ' consumed by doubles and a festivo exempt part of 150 yield 0.01.
                            If Resultado >= ExentoDom And ExentoDom > 0 Then
                                .Item("EX17").Total += ExentoDom
                                .Item("17").Exento += ExentoDom
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                ExentoDom = 0
                            ElseIf Resultado > 0 And ExentoDom > 0 And Resultado < ExentoDom Then
                                .Item("EX17").Total += nResultadosFestivo(1)
                                .Item("17").Exento += nResultadosFestivo(1)
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                ExentoDom = ExentoDom - nResultadosFestivo(1)
                                ExentoDom = IIf(ExentoDom <= 0, 0, ExentoDom)
                            ElseIf .Item("17").Total <> 0 And Resultado > 0 Then
                                .Item("EX17").Total += 0.01
                                .Item("17").Exento += 0.01
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                ExentoDom = 0
                            End If
                            '#End Region
                            '#Region " DIAS DESCANSO   (18) "
                            Dim nResultadosDescanso As Double() = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HorasExtras.DescansoActuales, 0, DomingoAnterior, AcumExcento)

                            ' Rest days follow the same cap logic as festivo, consuming whatever
                            ' weekly cap the doubles and festivo have left.
                            .Item("18").Cap1 += HorasExtras.DescansoActuales
                            .Item("18").Total += nResultadosDescanso(0)
                            If HorasExtras.DescansoActuales > 0 Then AcumExcento = nResultadosDescanso(3)
                            Resultado = nResultadosDescanso(1)
                            ' Because festivo may have lowered ExentoDom, the same exempt amount
                            ' can land in a different branch here than it would alone.
                            If Resultado >= ExentoDom And ExentoDom > 0 Then
                                .Item("EX18").Total += ExentoDom
                                .Item("18").Exento += ExentoDom
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                ExentoDom = 0
                            ElseIf Resultado > 0 And ExentoDom > 0 And Resultado < ExentoDom Then
                                .Item("EX18").Total += nResultadosDescanso(1)
                                .Item("18").Exento += nResultadosDescanso(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                ExentoDom = ExentoDom - nResultadosDescanso(1)
                                ExentoDom = IIf(ExentoDom <= 0, 0, ExentoDom)
                            ElseIf .Item("18").Total <> 0 And Resultado > 0 Then
                                .Item("EX18").Total += 0.01
                                .Item("18").Exento += 0.01
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                ExentoDom = 0
                            End If


                            '#End Region
                            '#Region " HORAS  FIJAS (10C) "
                            Dim nResultadosFijas As Double() = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, HorasExtras.HorasExtra_fijas, 0, DomingoAnterior, AcumExcento)
                            ' Fixed hours add their exempt part straight to EX10 and 10C without
                            ' checking the weekly ExentoDom. Only the accumulator inside the
                            ' helper limits it.
                            .Item("10C").Cap1 += HorasExtras.HorasExtra_fijas
                            .Item("10C").Total += nResultadosFijas(0)
                            .Item("EX10").Total += nResultadosFijas(1)
                            .Item("10C").Exento += nResultadosFijas(1)
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            If HorasExtras.HorasExtra_fijas > 0 Then AcumExcento = nResultadosFijas(3)
                            '#End Region
                            SemanaActual = HorasExtras.Semana
                        End If
                    Next

                    ' EXEN receives the three exempt subtotals once, after every week has been
                    ' processed.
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
    ''' Triple hours are paid at SueldoDiario / 8 × 3 per hour. For example, 3 hours at 240 give
    ''' 270. Zero or negative hours return an all-zero array.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim nResultado(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    nResultado(0) = .SueldoDiario / 8 * 3 * Horas
                    nResultado(2) = nResultado(0)
                    'PGR1          
                    nResultado(2) = nResultado(0)
                End If
            End With
            Return nResultado

        Catch ex As Exception
            ' After the message the function returns Nothing, so the caller's index access raises
            ' and is handled by p_10's own Catch.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Double hours are paid at SueldoDiario / 8 × 2 per hour, and then the exempt part is chosen
    ''' and limited by the weekly accumulator AcumEx. Zero or negative hours return an all-zero
    ''' array.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim SMGD As Double
        Dim nResultado(4) As Double
        Dim ExentoDom As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                End With
                If Horas > 0 Then
                    SMGD = gPARAMS02.UMA_Diario
                    ExentoDom = SMGD * 5
                    nResultado(0) = .SueldoDiario / 8 * 2 * Horas

                    ' When SueldoDiario does not exceed UMA_Diario, the whole amount is exempt and
                    ' index 2 stays zero.
                    If .SueldoDiario <= SMGD Then
                        nResultado(1) = nResultado(0)
                        nResultado(3) = nResultado(0)
                    ElseIf nResultado(0) / 2 <= ExentoDom Then
                        nResultado(1) = nResultado(0) / 2
                        nResultado(2) = nResultado(0) / 2
                        nResultado(3) = nResultado(0) / 2
                    Else
                        nResultado(1) = ExentoDom
                        nResultado(2) = nResultado(0) - ExentoDom
                        nResultado(3) = ExentoDom
                    End If

                    ' The week's earlier exempt amounts limit this one. For example, AcumEx 250
                    ' plus 300 exceeds 500, so the exempt part becomes 250, the taxed part 350,
                    ' and the accumulator 500.
                    If AcumEx + nResultado(3) > ExentoDom Then
                        nResultado(1) = ExentoDom - AcumEx
                        If nResultado(1) < 0 Then nResultado(1) = 0
                        nResultado(2) = nResultado(0) - nResultado(1)
                        nResultado(3) = ExentoDom
                    Else
                        nResultado(3) = AcumEx + nResultado(3)
                    End If
                End If
            End With
            Return nResultado
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This uses the same exempt rules as the double-hours helper, but the hourly base divides
    ''' SueldoDiario by 7 instead of 8. For example, SueldoDiario 350 and 2 hours give 200.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim SMGD As Double
        Dim nResultado(4) As Double
        Dim ExentoDom As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                End With
                If Horas > 0 Then
                    SMGD = gPARAMS02.UMA_Diario
                    ExentoDom = SMGD * 5


                    nResultado(0) = .SueldoDiario / 7 * 2 * Horas

                    If .SueldoDiario <= SMGD Then
                        nResultado(1) = nResultado(0)
                        nResultado(3) = nResultado(0)
                    ElseIf nResultado(0) / 2 <= ExentoDom Then
                        nResultado(1) = nResultado(0) / 2
                        nResultado(2) = nResultado(0) / 2
                        nResultado(3) = nResultado(0) / 2
                    Else
                        nResultado(1) = ExentoDom
                        nResultado(2) = nResultado(0) - ExentoDom
                        nResultado(3) = ExentoDom
                    End If

                    If AcumEx + nResultado(3) > ExentoDom Then
                        nResultado(1) = ExentoDom - AcumEx
                        If nResultado(1) < 0 Then nResultado(1) = 0
                        nResultado(2) = nResultado(0) - nResultado(1)
                        nResultado(3) = ExentoDom
                    Else
                        nResultado(3) = AcumEx + nResultado(3)
                    End If
                End If

            End With
            Return nResultado
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rest days are paid at twice SueldoDiario per day, and the cap is scaled by nExentos. For
    ''' example, UMA_Diario 100 and nExentos 3 give a cap of 1500, and one day at 400 pays 800 with
    ''' 400 exempt.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim SMGD As Double
        Dim nResultado(4) As Double
        Dim ExentoDom As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                End With
                If Dias > 0 Then
                    SMGD = gPARAMS02.UMA_Diario
                    ' With nExentos at zero, the cap is zero, so a worker above UMA_Diario gets no
                    ' exempt part and the full amount is taxed.
                    ExentoDom = SMGD * 5 * nExentos
                    nResultado(0) = .SueldoDiario * 2 * Dias

                    If .SueldoDiario <= SMGD Then
                        nResultado(1) = nResultado(0)
                        nResultado(3) = nResultado(0)
                    ElseIf nResultado(0) / 2 <= ExentoDom Then
                        nResultado(1) = nResultado(0) / 2
                        nResultado(2) = nResultado(0) / 2
                        nResultado(3) = nResultado(0) / 2
                    Else
                        nResultado(1) = ExentoDom
                        nResultado(2) = nResultado(0) - ExentoDom
                        nResultado(3) = ExentoDom
                    End If

                    ' The accumulator check matches the hour helpers, but it is compared against
                    ' this nExentos-scaled cap rather than the fixed 5 × UMA_Diario.
                    If AcumEx + nResultado(3) > ExentoDom Then
                        nResultado(1) = ExentoDom - AcumEx
                        If nResultado(1) < 0 Then nResultado(1) = 0
                        nResultado(2) = nResultado(0) - nResultado(1)
                        nResultado(3) = ExentoDom
                    Else
                        nResultado(3) = AcumEx + nResultado(3)
                    End If


                End If
            End With
            Return nResultado
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)

        End Try
    End Function
End Class
