' Computes a worker's final settlement by running a fixed sequence of concept formulas, driven by
' ProcesarCalculoFiniquito, over one concept collection passed to every step. Each step reads the
' worker, period and settlement records and the global parameters in gPARAMS02. It then writes
' Total, Exento and Gravado on its concept, often adding the taxed part to the running sum PGR1
' and the exempt part to a matching EX concept. Day counters such as DVAC, DVIG and DAUS are
' filled first and read by the payment steps, and many steps read totals an earlier step set, so
' the call order in the driver is part of the logic. Every step defined here catches its own
' exceptions and only shows a message box, keeping whatever values it had already written.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.PERIODO
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

''' <summary>
''' Formulas for the final settlement, layered on CLS_CRYSTAL_B2B_513. Every step reads and writes
''' concepts in one shared collection keyed by code, so later steps depend on values earlier steps
''' left there. Capturado marks a manually entered concept whose Cap1, Cap2 or Cap3 overrides the
''' computed value.
''' </summary>
Public Class CLS_CRYSTAL_B2B_513_fin
    Inherits CLS_CRYSTAL_B2B_513

    Private OPERACION As String

#Region "========================================================== d "
    ''' <summary>
    ''' Prices four overtime concepts in turn: 10, 11, 17 and 18, from captured hours or amounts.
    ''' Concepts 10, 17 and 18 are each split into an exempt part, written both to Exento and to the
    ''' matching EX concept, and a taxed part added to PGR1. Concept 11 is taxed in full. The exempt
    ''' parts of 17 and 18 are limited by what the earlier blocks in this call already used, so the
    ''' blocks must stay in this order.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADOR, PERIODO As CLS_PERIODO
                TRABAJADOR = mTRABAJADOR
                PERIODO = mPERIODO

                ' Reset on every run so a recalculation never adds onto a previous result. EX10
                ' must be zero before 17 and 18 read it below.
                .Item("10").Total = 0.0
                .Item("11").Total = 0.0
                .Item("EX10").Total = 0.0

                ' j doubles the ceiling when Cap1 is 9 or more. Example: rate 100 gives 100 * 5 *
                ' 1 = 500, or 1000 when j = 2.
                Dim j As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

                ' When 10 is not captured, its Total stays 0 from the reset above and neither EX10
                ' nor PGR1 changes. The 17 and 18 blocks then see no exempt room used by 10.
                If .Item("10").Capturado = True Then
                    ' Cap1 is hours and Cap2 is an amount. When both or neither are set, Total
                    ' stays 0.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        ' The hourly rate is one eighth of the daily salary, paid double. Example:
                        ' 400 / 8 * 2 * 3 hours = 300.
                        .Item("10").Total = TRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1 'NUMERO DE HORAS
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2 'IMPORTE TOTAL DE HORAS EXTRAS
                    End If
                    'Validación de Horas Extras
                    Dim uMAGravadas As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim uMAExentas As Double = (uMAGravadas * 5) * j
                    ' At or below the minimum wage everything is exempt and nothing goes to PGR1.
                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Half is exempt while it fits the ceiling. The other half is taxed.
                        ' Example: 600 gives 300 exempt and 300 to PGR1.
                        If (.Item("10").Total / 2) <= uMAExentas Then
                            .Item("EX10").Total = (.Item("10").Total / 2)
                            .Item("PGR1").Total += (.Item("10").Total / 2)
                            .Item("10").Exento = (.Item("10").Total / 2)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' Example: 1200 with a ceiling of 500 gives 500 exempt and 700 taxed.
                            .Item("EX10").Total = uMAExentas
                            .Item("PGR1").Total += (.Item("10").Total - uMAExentas)
                            .Item("10").Exento = uMAExentas
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                        '+VALIDACION LFT (UMA Exenta) 
                    End If
                End If
                ' ----------- HE DOBLES -----------
                If .Item("11").Capturado = True Then
                    ' Paid at triple the hourly rate and fully taxed. Example: 400 / 8 * 3 * 2
                    ' hours = 300.
                    .Item("11").Total = TRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1 'NUMERO DE HORAS
                    ' The whole amount goes to PGR1, and 11 has no EX concept, so double overtime
                    ' never uses the shared exempt ceiling that 10, 17 and 18 draw on.
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                ' ----------- HE TRIPLES -----------
                If .Item("17").Capturado = True Then
                    ' As in the block for 10, Cap2 is taken as an amount only when Cap1 is zero.
                    ' Setting both or neither computes nothing here, and 17's Total is not reset
                    ' at the top of this method, so it keeps whatever value it already had.
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Each unit of Cap1 pays two full daily salaries. Example: 400 * 2 * 1 =
                        ' 800.
                        .Item("17").Total = TRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1 'NUMERO DE HORAS
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2 'IMPORTE TOTAL DE HORAS EXTRAS
                    End If
                    'Validación de Horas Extras
                    Dim uMAGravadas As Double = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim uMAExentas As Double = (uMAGravadas * 5) * j
                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Concepts 10, 17 and 18 share one exempt ceiling. The part 10 already
                        ' used (EX10) is subtracted first. Example: ceiling 500, EX10 300, Total
                        ' 600 gives 300 + 300 > 500, so EX17 = 200 and 400 is taxed.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= uMAExentas Then
                            .Item("EX17").Total = (.Item("17").Total / 2)
                            .Item("PGR1").Total += (.Item("17").Total / 2)
                            .Item("17").Exento = (.Item("17").Total / 2)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' The room left is the ceiling minus EX10, and the taxed part is Total
                            ' minus that room, so Exento plus Gravado still equals Total.
                            .Item("EX17").Total = uMAExentas - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = uMAExentas - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                        '+VALIDACION LFT (UMA Exenta) 
                    End If
                End If

                ' ----------- HE TRIPLES -----------
                If .Item("18").Capturado = True Then
                    ' Same pricing rule as 17: two daily salaries per unit of Cap1, or the Cap2
                    ' amount when Cap1 is zero.
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = TRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1 'NUMERO DE HORAS
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2 'IMPORTE TOTAL DE HORAS EXTRAS
                    End If
                    'Validación de Horas Extras
                    Dim uMAGravadas As Double = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim uMAExentas As Double = (uMAGravadas * 5) * j
                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Whatever 10 and 17 already exempted is taken off the shared ceiling, so
                        ' this step must run after both in this same call.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= uMAExentas Then
                            .Item("EX18").Total = (.Item("18").Total / 2)
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' Example: ceiling 500, EX10 200, EX17 200 and Total 400 give 200 +
                            ' 200 + 200 = 600, which exceeds 500, so EX18 = 100 and 300 goes to
                            ' PGR1.
                            .Item("EX18").Total = uMAExentas - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = uMAExentas - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        '+VALIDACION LFT (UMA Exenta) 
                    End If
                End If
            End With

        Catch ex As Exception
            ' The message is all the caller sees. Totals written before the failure stay in the
            ' collection, and the driver continues with its next step.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the Sunday premium, concept 19, as days times daily salary times the PrimaDominical
    ''' factor. The days come from Cap2 or, when Cap2 is zero, from Cap1. Each path splits the
    ''' amount into EX19 plus Exento and a taxed rest added to PGR1. Nothing here resets 19, so when
    ''' no Cap value is set and Capturado is false, its earlier Total is left as it was.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc, PERIODO As CLS_PERIODO
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            With mCONCEPTOS
                Dim umaExenta As Double
                ' Entered values run this step even when Capturado is false.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                    ' Cap2 days take precedence and skip the worker-type, department, post and
                    ' rest-day exclusions.
                    If .Item("19").Cap2 <> 0 Then
                        ' Example: 2 Sundays * 400 * factor 0.25 = 200.
                        .Item("19").Total = .Item("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        '+VALIDACION LFT (UMA Exenta) 
                        umaExenta = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Exempt up to one rate per Sunday. Example: rate 100 for 2 Sundays
                        ' exempts 200, and the rest goes to PGR1.
                        If .Item("19").Total > umaExenta * .Item("19").Cap2 Then
                            .Item("EX19").Total = umaExenta * .Item("19").Cap2
                            .Item("PGR1").Total += (.Item("19").Total - (umaExenta * .Item("19").Cap2))
                            .Item("19").Exento = umaExenta * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ' Reached only when Cap2 is zero. If Capturado is true but both Cap1 and Cap2
                    ' are zero, neither branch runs and nothing is computed.
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' Only a whole listed code excludes the worker; a blank code never does.
                        ' Leaving early clears Capturado and leaves Total untouched.
                        If TRABAJADOR.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & TRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                            .Item("19").Capturado = 0 : Exit Function
                        Else
                            ' Checked only when the worker type did not match, with the same
                            ' comma-bounded search over the department list.
                            If TRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & TRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                .Item("19").Capturado = 0 : Exit Function
                            Else
                                ' Third list, for the post key. It is tested the same way, and
                                ' only after the first two lists did not exclude the worker.
                                If TRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & TRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                    .Item("19").Capturado = 0 : Exit Function
                                Else
                                    ' Workers who rest on Sunday get no premium.
                                    If TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                        .Item("19").Capturado = 0 : Exit Function
                                    Else
                                        ' Same formula and exempt split as the Cap2 branch, with
                                        ' Cap1 as the number of Sundays.
                                        .Item("19").Total = .Item("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                        '+VALIDACION LFT (UMA Exenta) 
                                        umaExenta = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                        If .Item("19").Total > umaExenta * .Item("19").Cap1 Then
                                            .Item("EX19").Total = umaExenta * .Item("19").Cap1
                                            .Item("PGR1").Total += (.Item("19").Total - (umaExenta * .Item("19").Cap1))
                                            .Item("19").Exento = umaExenta * .Item("19").Cap1
                                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                        Else
                                            .Item("EX19").Total = .Item("19").Total
                                            .Item("19").Exento = .Item("19").Total
                                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 20A, the vacation pay owed at termination. A captured 20A is Cap1 days times
    ''' daily salary, or the Cap2 amount, and goes fully to PGR1. Otherwise settlement key F09 takes
    ''' its days from the FactoresDiferentes table by years worked, and any other key prorates
    ''' PrestacionVacaciones over the days since the last anniversary. The resulting days are handed
    ''' on through DVAC and, when 21 was not entered, through 21's Cap1.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try

            ' ===================================================
            ' PAGO MENOR A UN AÑO
            ' ===================================================

            With CONCEPTOS
                If .Item("20A").Capturado = True Then
                    ' Cap1 wins when nonzero. A captured 20A with both Cap values zero pays 0 but
                    ' still runs the hand-off steps at the end.
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * TRABAJADOR.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else

                    ' ===================================================
                    ' CALCULAR VACACIONES PROPORCIONALES
                    ' ===================================================
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                        ' Clears 21's days and flag so the hand-off at the end of this method can
                        ' fill them with the days computed here, unless 21's Cap3 is set.
                        .Item("21").Cap1 = 0
                        .Item("21").Capturado = 0

                        Dim TotalDias As Double = 0
                        Dim Fecha As Date
                        Dim DiasTrabajados As Integer, VacacionesProporcionales As Double
                        Dim SumaVacaciones As Double
                        Dim MontoVacaciones As Double
                        Dim MontoPrimaVacacional As Double
                        ' Counts from the last work anniversary. If the termination date falls
                        ' before it, the count steps back one year.
                        Fecha = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        If mFINIQUITO.FechaBaja < Fecha Then Fecha = DateAdd(DateInterval.Year, -1, Fecha)
                        ' The day count is inclusive of both ends.
                        DiasTrabajados = DateDiff(DateInterval.Day, Fecha, mFINIQUITO.FechaBaja) + 1
                        VacacionesProporcionales = TRABAJADOR.PrestacionVacaciones / 365
                        SumaVacaciones = TotalDias
                        ' Example: PrestacionVacaciones 12 and 73 days worked gives 12 / 365 * 73
                        ' = 2.4 days, which at 400 a day is 960.
                        SumaVacaciones += VacacionesProporcionales * DiasTrabajados
                        MontoVacaciones = SumaVacaciones * TRABAJADOR.SueldoDiario
                        MontoPrimaVacacional = (MontoVacaciones + .Item("20A").Total) * (TRABAJADOR.PrestacionPrimaVacacional / 100)

                        ' Cap1 keeps the fractional days, such as 2.4, which DVAC and concept 21
                        ' receive further down.
                        .Item("20A").Cap1 = SumaVacaciones
                        .Item("20A").Total = MontoVacaciones

                        ' Adds the proportional amount to PGR1. 20A is then recorded as fully
                        ' taxed.
                        .Item("PGR1").Total += MontoVacaciones

                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        .Item("21").Cap1 = 0
                        .Item("21").Capturado = 0


                        Dim AniosTrabajados As Integer
                        AniosTrabajados = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' Integer division drops the fraction, so 548 days gives 1 year.
                        AniosTrabajados = AniosTrabajados \ 365
                        ' The years never drop below 1, so the factor lookup always gets a
                        ' positive seniority.
                        AniosTrabajados = IIf(AniosTrabajados <= 0, 1, AniosTrabajados)

                        Dim Vacaciones_Dif As Double = 0
                        ' The lookup takes the company key, the literal codes SAE and SA, and the
                        ' rounded-down years, which are at least 1.
                        Dim dtVacaciones_dif As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", AniosTrabajados)
                        If Not dtVacaciones_dif Is Nothing Then
                            ' Only the first row is used. If the table has no rows, Rows.Item(0)
                            ' throws and the catch shows the message. A null column counts as 0.
                            Dim row As DataRow = dtVacaciones_dif.Rows.Item(0)
                            Vacaciones_Dif = IIf(Not IsDBNull(row("VACACIONES_DIF")), row("VACACIONES_DIF"), 0)
                        End If

                        ' In the F09 path Cap1 holds the looked-up days, and Total is those days
                        ' times the daily salary. This path does not add 20A to PGR1. Example: 6
                        ' days at 400 give 2400.
                        .Item("20A").Cap1 = Vacaciones_Dif
                        .Item("20A").Total = Vacaciones_Dif * TRABAJADOR.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    End If
                End If


                ' DVAC carries the vacation days into later steps, such as 45A and the DVIG
                ' calculation.
                CONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1
                ' Concept 21 gets the proportional vacation days only when nothing was entered for
                ' it. Marking it captured sends p_21 down its captured path.
                If (CONCEPTOS.Item("21").Cap3 = 0) And (CONCEPTOS.Item("21").Capturado = False) Then
                    If (CONCEPTOS.Item("21").Cap1 = 0) And (CONCEPTOS.Item("21").Capturado = False) Then
                        ' Hands the vacation days to 21, so the prima vacacional is computed on
                        ' the same days as 20A.
                        CONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        CONCEPTOS.Item("21").Capturado = True
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the vacation balance left from earlier years as concept 20B. The days come from
    ''' captured Cap1 or, when PagaVac is exactly SI, from the first row in gdtVACACIONESSALDOS for
    ''' the worker's key. Total is days times daily salary and is fully taxed. This step does not
    ''' add it to PGR1.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim FINIQUITO As CLS_FINIQUITO = mFINIQUITO

                Dim r() As DataRow
                Dim Saldo_Vacaciones As Double = 0
                Dim Prestcion_Vacaciones As Integer = 0
                Dim Duracion_Vacaciones As Integer = 0

                If CONCEPTOS.Item("20B").Capturado = True Then
                    ' On the captured path only Cap1 is read. The counters for Cap2 and Cap3 keep
                    ' their defaults, so the writes after both branches set Cap2 and Cap3 to 0.
                    Saldo_Vacaciones = CONCEPTOS.Item("20B").Cap1
                Else
                    'Buscar en saldos si tiene Saldo de vacaciones de Años Anteriores 
                    If FINIQUITO.PagaVac = "SI" Then
                        ' Apostrophes are doubled so the key still forms a valid DataTable filter.
                        ' Only the first matching row is read.
                        r = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(FINIQUITO.ClaveTrabajador, "'", "''") & "'")
                        ' With no matching row every counter stays 0, so 20B ends with a Total of
                        ' 0.
                        If r.Length > 0 Then
                            ' CInt rounds the stored balance to the nearest whole day.
                            Saldo_Vacaciones = CInt(r(0)("SALDO"))
                            ' PRESTACION and DURACION are converted to Integer on assignment. A
                            ' null in either column throws, and the catch shows the message.
                            Prestcion_Vacaciones = r(0)("PRESTACION")
                            Duracion_Vacaciones = r(0)("DURACION")
                            CONCEPTOS.Item("20B").Cap1 = Saldo_Vacaciones
                            CONCEPTOS.Item("20B").Cap2 = Prestcion_Vacaciones
                            CONCEPTOS.Item("20B").Cap3 = Duracion_Vacaciones
                        End If
                    End If
                End If
                ' Written again after both branches, so Cap1 to Cap3 always mirror the values
                ' used, including when no row matched.
                CONCEPTOS.Item("20B").Cap1 = Saldo_Vacaciones
                CONCEPTOS.Item("20B").Cap2 = Prestcion_Vacaciones
                CONCEPTOS.Item("20B").Cap3 = Duracion_Vacaciones

                ' ======================================================================================
                CONCEPTOS.Item("20B").Total = Saldo_Vacaciones * TRABAJADOR.SueldoDiario
                CONCEPTOS.Item("20B").Exento = 0
                ' Example: 3 days at 400 give 1200, all taxed, with Exento 0.
                CONCEPTOS.Item("20B").Gravado = CONCEPTOS.Item("20B").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between the two inherited prima vacacional routines. The captured one runs when 21
    ''' is flagged or has a Cap3 value, and the proportional one runs otherwise. Both receive the
    ''' same collections, including the annual one.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS : Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR : Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            With CONCEPTOS
                ' Must run after p_20A, which usually sets 21 as captured with the proportional
                ' days.
                If .Item("21").Capturado = True Or .Item("21").Cap3 <> 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the year-end bonus, concept 30, then splits it into exempt and taxed parts. The amount
    ''' comes from a captured Cap1 or Cap2, from the F09 factor table, or from PrestacionAguinaldo
    ''' prorated over the days worked this calendar year less unpaid absences. The exempt part goes
    ''' to EX30 and Exento. This step does not add the taxed part to PGR1.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADOR, PERIODO As CLS_PERIODO
                TRABAJADOR = mTRABAJADOR
                PERIODO = mPERIODO

                ' On the captured path Cap1 is taken as an amount, not a number of days. Cap2 is
                ' used only when Cap1 is zero.
                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else

                    ' ===================================================
                    ' CALCULAR AGUINALDO PROPORCIONAL
                    ' ===================================================
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' The count starts on 1 January of the termination year.
                        Dim Fecha As Date = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                        Dim TotalDias As Integer
                        Dim DiasAguinaldo As Double, DiascA As Integer = 0, DiascSinSueldo As Integer = 0
                        Dim MontoAguinaldo As Double

                        ' Hired this year: the count starts at the hire date.
                        If mFINIQUITO.FechaIngreso >= Fecha Then
                            Fecha = mFINIQUITO.FechaIngreso
                        End If

                        'DETERMINAR LOS DIAS SIN SUELDO
                        Dim dtAusentismos As DataTable = TRABAJADOR.GetAusentismos
                        If Not dtAusentismos Is Nothing Then
                            ' Dates are written month first inside # because DataTable filter
                            ' expressions read them that way. Each matching row counts as one
                            ' unpaid day.
                            Dim Qry As String = "(fecha_ausentismo>=#" + Format(Fecha, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            Dim rows() As DataRow = dtAusentismos.Select(Qry)
                            DiascSinSueldo = rows.Length
                        End If

                        ' Inclusive count from the start date to the termination date. The unpaid
                        ' days are then taken off.
                        TotalDias = DateDiff(DateInterval.Day, Fecha, mFINIQUITO.FechaBaja) + 1
                        TotalDias = TotalDias - DiascSinSueldo

                        DiasAguinaldo = TRABAJADOR.PrestacionAguinaldo / 365
                        DiascA = TotalDias
                        ' Example: Jan 1 to Mar 31 is 90 days, minus 5 absences is 85. With 15
                        ' days of bonus that is 15 / 365 * 85 = 3.49 days, and at 400 a day about
                        ' 1397.26.
                        MontoAguinaldo = DiasAguinaldo * DiascA * TRABAJADOR.SueldoDiario
                        ' Cap1 keeps the fractional bonus days, while the day count DiascA itself
                        ' is a whole number.
                        .Item("30").Cap1 = DiasAguinaldo * DiascA
                        .Item("30").Total = MontoAguinaldo

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        Dim AniosTrabajados As Integer
                        ' Same whole-years rule as in the F09 path of 20A: inclusive days divided
                        ' by 365, at least 1.
                        AniosTrabajados = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        AniosTrabajados = AniosTrabajados \ 365
                        AniosTrabajados = IIf(AniosTrabajados <= 0, 1, AniosTrabajados)

                        Dim DiascA As Integer = 0
                        Dim dtAguinaldo_dif As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", AniosTrabajados)
                        If Not dtAguinaldo_dif Is Nothing Then
                            ' Only the first row is used. If the table has no rows, the catch
                            ' shows the message. A null column counts as 0.
                            Dim row As DataRow = dtAguinaldo_dif.Rows.Item(0)
                            ' DiascA is an Integer, so a fractional AGUINALDO_DIF is rounded to
                            ' whole days on assignment.
                            DiascA = IIf(Not IsDBNull(row("AGUINALDO_DIF")), row("AGUINALDO_DIF"), 0)
                        End If

                        .Item("30").Cap1 = DiascA
                        ' Example: 15 days at 400 give 6000.
                        .Item("30").Total = DiascA * TRABAJADOR.SueldoDiario
                    End If
                End If

                ' ======================================================
                ' CALCULO EXENTO DE AGUINALDO
                ' ======================================================
                Dim UMAexenta As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                UMAexenta -= mANUALES.Item("EX30").AcumuladoAnual
                UMAexenta = IIf(UMAexenta < 0, 0, UMAexenta)
                If (.Item("30").Total > UMAexenta) And (UMAexenta > 0) Then
                    .Item("EX30").Total = UMAexenta
                    .Item("30").Exento = UMAexenta
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf (.Item("30").Total < UMAexenta) And (UMAexenta > 0) Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf UMAexenta = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the indemnity, concept 32, as days times a daily rate or as a fixed amount. Captured
    ''' values are used unless the key is F05. Otherwise the settlement record supplies an amount,
    ''' months, indemnity days or seniority days, in that order. For F05 the rate is 32's own Cap3
    ''' instead of the worker's salary. Exempt and taxed parts are not set in this step.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim concepto As CLS_CONCEPTO = mCONCEPTOS.Item("32")
            ' A captured F05 settlement does not use the captured values. It goes to the computed
            ' path below.
            If concepto.Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                ' Captured precedence: Cap1 as days at the daily salary, then Cap2 as an amount,
                ' then Cap3 as an amount, else 0.
                If concepto.Cap1 <> 0 Then
                    concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf concepto.Cap2 <> 0 Then
                    concepto.Total = concepto.Cap2
                ElseIf concepto.Cap3 <> 0 Then
                    concepto.Total = concepto.Cap3
                Else
                    concepto.Total = 0
                End If
            Else
                ' Source precedence: amount first, then months, then indemnity days, then
                ' seniority days.
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' When all four sources are zero nothing is written, so Cap1 and Total keep
                    ' their earlier values.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Cap1 stores the amount expressed in daily salaries. Example: 36,000 /
                        ' 400 = 90 days.
                        concepto.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        concepto.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        concepto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        ' Months count as 30 days. Example: 3 months is 90 days, which at 400 is
                        ' 36,000.
                        concepto.Total = ((mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario)
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        concepto.Cap1 = mFINIQUITO.IndeminizacionDias
                        concepto.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        concepto.Cap1 = mFINIQUITO.AntiguedadDias
                        concepto.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' For F05, Cap3 takes the place of the daily salary.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        concepto.Cap1 = mFINIQUITO.AntiguedadMonto / concepto.Cap3
                        concepto.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        concepto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        ' Example with Cap3 500: 3 months give 90 days and 45,000.
                        concepto.Total = ((mFINIQUITO.IndemnizacionMeses * 30) * concepto.Cap3)
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        concepto.Cap1 = mFINIQUITO.IndeminizacionDias
                        concepto.Total = mFINIQUITO.IndeminizacionDias * concepto.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        concepto.Cap1 = mFINIQUITO.AntiguedadDias
                        concepto.Total = mFINIQUITO.AntiguedadDias * concepto.Cap3
                    End If

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 32A, a payment built from years of service. A captured 32A takes years from
    ''' Cap1 and the amount from Cap2. Otherwise the years come from the settlement's AntiguedadDias
    ''' over 365, with the rounding below. Key F03, or a worker Antiguedad of 15 or more, then
    ''' recomputes Cap1 and Total even on the captured path, and the result is marked fully taxed.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim NumeroAños As Double
                Dim MontoTope As Double = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                If mCONCEPTOS("32A").Capturado = True Then
                    NumeroAños = mCONCEPTOS("32A").Cap1
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                Else
                    NumeroAños = mFINIQUITO.AntiguedadDias
                    NumeroAños = NumeroAños / 365
                    ' A fraction of .49 or more rounds the years up. Below that the fraction is
                    ' kept, not truncated. Example: 2000 / 365 = 5.479 gives 6, and 1900 / 365
                    ' stays 5.205.
                    If (NumeroAños - Convert.ToDouble(Decimal.Truncate(NumeroAños))) >= 0.49 Then
                        NumeroAños = Convert.ToDouble(Decimal.Add(Decimal.Truncate(NumeroAños), 1))
                    Else
                        NumeroAños = mFINIQUITO.AntiguedadDias / 365
                    End If
                End If
                ' Zero or negative years skip the recomputation, leaving Total as captured or as
                ' it already was.
                If NumeroAños > 0 Then
                    If (mFINIQUITO.ClaveFiniquito = "F03") Then
                        ' Cap1 becomes years times Antiguedad times 365, and Total is that many
                        ' daily salaries. Example: 6 years and Antiguedad 2 give 6 * 730 = 4380,
                        ' which at 400 is 1,752,000.
                        mCONCEPTOS("32A").Cap1 = (NumeroAños * (mTRABAJADOR.Antiguedad * 365))
                        mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                    End If
                    ' With 15 or more years this gives the same result as the F03 block. When
                    ' neither applies, the computed total is left as it was.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        mCONCEPTOS("32A").Cap1 = (NumeroAños * (mTRABAJADOR.Antiguedad * 365))
                        mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                    End If
                End If
                ' Fully taxed at this step.
                mCONCEPTOS("32A").Exento = 0
                mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 32B only when captured, as the Cap1 amount. Otherwise its Total is left as it
    ''' was. This step does no exempt or taxed split and adds nothing to PGR1.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado = True Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the seniority premium, concept 33. The daily salary used is capped at twice a ceiling
    ''' rate chosen by AplicaUma, which is the minimum wage unless AplicaUma is SI. A captured 33
    ''' uses Cap1 days or the Cap2 amount. Otherwise key F03, or a worker Antiguedad of 15 or more,
    ''' gives PrimaAntiguedad days per year times the rounded years from the settlement record.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Dim SalarioTope, ContAño As Double, anioCaptura As Integer, AniosPrimaAnt As Double
        Try

            SalarioTope = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS("33").Capturado = True Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    ' The salary used is capped at twice the ceiling rate. Example: rate 100 gives
                    ' a cap of 200, so a salary of 400 counts as 200, and Cap1 12 gives 2400.
                    If mTRABAJADOR.SueldoDiario > (SalarioTope * 2) Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (SalarioTope * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else
                ' Outside F03 and below 15 years of Antiguedad neither block runs, so Cap1 and
                ' Total keep their earlier values.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    AniosPrimaAnt = mFINIQUITO.Antiguedad
                    ' Same rounding rule as 32A: a fraction of .49 or more adds a year. Otherwise
                    ' the years are truncated here.
                    If (AniosPrimaAnt - Convert.ToDouble(Decimal.Truncate(AniosPrimaAnt))) >= 0.49 Then
                        ' Example: 5.6 years gives 6, and 5.3 gives 5.
                        AniosPrimaAnt = Convert.ToDouble(Decimal.Add(Decimal.Truncate(AniosPrimaAnt), 1))
                    Else
                        AniosPrimaAnt = Convert.ToDouble(Decimal.Truncate(AniosPrimaAnt))
                    End If
                    If mTRABAJADOR.SueldoDiario > (SalarioTope * 2) Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Example: capped salary 200 * 12 days per year * 6 years = 14,400.
                        mCONCEPTOS("33").Total = ((SalarioTope * 2) * mFINIQUITO.PrimaAntiguedad) * AniosPrimaAnt
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * AniosPrimaAnt
                    End If
                End If

                'CALCULO POR TEMPORALIDAD
                If mTRABAJADOR.Antiguedad >= 15 Then
                    ' Repeats the F03 computation with the same inputs. For F03 with 15 or more
                    ' years the result does not change, and other keys get the same formula.
                    AniosPrimaAnt = mFINIQUITO.Antiguedad
                    If (AniosPrimaAnt - Convert.ToDouble(Decimal.Truncate(AniosPrimaAnt))) >= 0.49 Then
                        AniosPrimaAnt = Convert.ToDouble(Decimal.Add(Decimal.Truncate(AniosPrimaAnt), 1))
                    Else
                        AniosPrimaAnt = Convert.ToDouble(Decimal.Truncate(AniosPrimaAnt))
                    End If
                    If mTRABAJADOR.SueldoDiario > (SalarioTope * 2) Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = ((SalarioTope * 2) * mFINIQUITO.PrimaAntiguedad) * AniosPrimaAnt
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * AniosPrimaAnt
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the punctuality premium 40B from captured Cap1, then adds 40B's Total to PGR1 as fully
    ''' taxed. p_41C runs later and can overwrite 40B, so the amount added to PGR1 here is the one
    ''' 40B held at this point.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc
                TRABAJADOR = mTRABAJADOR

                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                ' Outside the captured path Total keeps what earlier steps left, and it is still
                ' added to PGR1. Running this twice would count it twice.
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the attendance premium 41A. When captured, Cap2 takes precedence over Cap1. 41A's
    ''' Total, whether captured or already present, is then added to PGR1 and marked fully taxed.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc
                TRABAJADOR = mTRABAJADOR

                If .Item("41A").Capturado = True Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If

                    ' 53E mirrors this amount.
                    .Item("53E").Total = .Item("41A").Total

                End If

                ' Runs whether or not 41A was captured, so a Total already present from earlier
                ' steps is also taxed through PGR1.
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays 41C as Cap1 days at the daily salary when captured, and copies that amount into 40B as
    ''' fully taxed. 41C itself is added to PGR1, but 40B is not added again here.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc
                TRABAJADOR = mTRABAJADOR
                If .Item("41C").Capturado = True Then
                    .Item("41C").Total = .Item("41C").Cap1 * TRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out the worker's savings fund, concept 44, fully exempt. A captured value comes from
    ''' Cap1, Cap2 or Cap3, in that order. Otherwise the payout is the saldo 54 balance plus this
    ''' period's contribution 42. EX44 is set here and then increased by p_44A, so this step runs
    ''' first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else : .Total = 0
                    End If
                    ' A captured savings fund payout is entirely exempt.
                    .Exento = (.Total)
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' Without a saldo 54 entry, Total and Exento are not reset, so the 42
                    ' contribution is added to whatever they already held.
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    ' The period contribution (42) is added to the balance. 44A adds the same 42
                    ' amount again for the employer share. Example: balance 5000 + 300 gives 5300,
                    ' all exempt.
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same payout for the employer share, concept 44A, from saldo 54A, again adding this period's
    ''' 42 amount. Its exempt amount is added onto EX44 rather than replacing it. Example: 44 left
    ''' EX44 at 5300, and 44A pays 5000 + 300, so EX44 reaches 10,600.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else : .Total = 0
                    End If
                    .Exento = (.Total)
                    ' Adds to the EX44 that step 44 already set.
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    ' Without a saldo 54A entry, Total and Exento carry over and only the 42
                    ' amount is added.
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes meal vouchers, concept 45, and records the exempt and taxed split on 49 and EX49. A
    ''' captured Cap1 is paid fully exempt. Otherwise the amount is daily salary times days times a
    ''' voucher factor chosen by worker type, and the exempt part is capped at the daily rate times
    ''' the same days.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc, PERIODO As CLS_PERIODO, CONCEPTOS As CLS_COLLECTION_CONCEPTOS, ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim ValeX_DIA, Dias_a_Pagar As Integer, Total_Vale As Double, UMA_Exenta As Double, Vale_Exento As Double, Vale_Gravado As Double
        Dim ValeXDIA As Double
        Try
            PERIODO = mPERIODO : TRABAJADOR = mTRABAJADOR : CONCEPTOS = mCONCEPTOS : ANUALES = mANUALES

            Dim DiasAcumulados As Double
            DiasAcumulados = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
            DiasAcumulados += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)

            ' Days come from DVIG alone, DNOM alone, or DNOM when both are set. When both are zero
            ' it stays 0.
            If CONCEPTOS("DVIG").Total <> 0 And CONCEPTOS("DNOM").Total = 0 Then
                ValeX_DIA = CONCEPTOS("DVIG").Total
            ElseIf CONCEPTOS("DVIG").Total = 0 And CONCEPTOS("DNOM").Total <> 0 Then
                ValeX_DIA = CONCEPTOS("DNOM").Total
            ElseIf CONCEPTOS("DVIG").Total <> 0 And CONCEPTOS("DNOM").Total <> 0 Then
                ValeX_DIA = CONCEPTOS("DNOM").Total
            End If

            ' ValeX_DIA is an Integer, so fractional day totals round to whole days.
            ValeX_DIA += CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total

            ' Exento_UMA on 45 picks UMA_Diario or SalarioMinimoDf as the base of the exempt cap.
            UMA_Exenta = IIf(CONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            UMA_Exenta = UMA_Exenta * 30
            ' Multiplying by 30 and dividing by 30 cancel out, so the cap is rate * days. Example:
            ' 100 * 15 = 1500.
            UMA_Exenta = (UMA_Exenta / 30) * ValeX_DIA

            ' 45 is zeroed before either branch, so a rerun never keeps an older amount.
            Total_Vale = 0
            CONCEPTOS.Item("45").Total = Total_Vale

            If CONCEPTOS.Item("45").Capturado Then
                Total_Vale = CONCEPTOS.Item("45").Cap1
                CONCEPTOS.Item("45").Total = Total_Vale
                ' 49 mirrors 45 on both paths. d_53 later copies 45 as the matching deduction.
                CONCEPTOS.Item("49").Total = CONCEPTOS.Item("45").Total
                ' Captured vouchers are entirely exempt.
                CONCEPTOS.Item("EX49").Total = Total_Vale
                CONCEPTOS.Item("49").Exento = Total_Vale
                CONCEPTOS.Item("49").Gravado = CONCEPTOS.Item("49").Total - CONCEPTOS.Item("49").Exento
            Else
                If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    ValeXDIA = gPARAMS02.ValesDespensaSp
                Else
                    ValeXDIA = gPARAMS02.ValesDespensaCp
                End If
                ' Example: salary 400 * 15 days * factor 0.1 = 600. Worker types starting with "S"
                ' use the Sp factor.
                Total_Vale = TRABAJADOR.SueldoDiario * ValeX_DIA * ValeXDIA

                CONCEPTOS.Item("45").Total = Total_Vale
                ' The exempt part never exceeds the cap. The split is recorded on 49 and EX49, not
                ' on 45.
                Vale_Exento = IIf(CONCEPTOS.Item("45").Total <= UMA_Exenta, CONCEPTOS.Item("45").Total, UMA_Exenta)

                ' Example: a total of 600 with a cap of 1500 is fully exempt. A total of 2000
                ' gives 1500 exempt and 500 taxed on 49.
                CONCEPTOS.Item("49").Total = CONCEPTOS.Item("45").Total
                CONCEPTOS.Item("EX49").Total = Vale_Exento

                CONCEPTOS.Item("49").Exento = Vale_Exento
                CONCEPTOS.Item("49").Gravado = CONCEPTOS.Item("49").Total - CONCEPTOS.Item("49").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " + TRABAJADOR.Clave.Trim + "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the voucher complement 45A from a captured amount only. 45A is reset to 0 first, so a
    ''' non-captured 45A pays nothing. Cap2 is paid as entered, and Cap1 is a monthly amount
    ''' prorated over this period's days and capped at 30 daily rates. Whatever results is added to
    ''' PGR1 and fully taxed.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                Dim PERIODO As CLS_PERIODO : Dim TRABAJADOR As CLS_TRABAJADORc : Dim ANUALES As CLS_COLLECTION_CONCEPTOS : Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                CONCEPTOS = mCONCEPTOS : TRABAJADOR = mTRABAJADOR : ANUALES = mANUALES : PERIODO = mPERIODO

                .Item("45A").Total = 0


                TRABAJADOR.LoadKardexBasico

                Dim DIAS As Double
                Dim DaysInMonth As Double
                DaysInMonth = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

                ' Period days: DVIG, DVAC, SEPD and DPEND are added, absence days DAUS are removed
                ' and DIASO is added back. Example: 12 + 3 + 2 + 0 - 1 + 0 = 16.
                DIAS = CONCEPTOS.Item("DVIG").Total _
                     + CONCEPTOS.Item("DVAC").Total _
                     + CONCEPTOS.Item("SEPD").Total _
                     + CONCEPTOS.Item("DPEND").Total
                DIAS -= CONCEPTOS.Item("DAUS").Total
                DIAS += CONCEPTOS.Item("DIASO").Total


                Dim DIASM As Double
                DIASM = ANUALES.Item("DVIG").AcumuladoMensual _
                     + ANUALES.Item("DVAC").AcumuladoMensual _
                     + ANUALES.Item("SEPD").AcumuladoMensual _
                     + ANUALES.Item("DPEND").AcumuladoMensual
                DIASM -= ANUALES.Item("DAUS").AcumuladoMensual
                DIASM += ANUALES.Item("DIASO").AcumuladoMensual


                Dim diasTotales As Double = DIAS + DIASM

                ' COMPARAR DIAS VACACIONES + VIGENTES + PENDIENTES + SOBREGIRO
                Dim UMA_Acumulada As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The monthly cap is rounded to whole units. Example: 103.74 * 30 = 3112.2 becomes
                ' 3112.
                Dim UMAmensual As Double = (UMA_Acumulada * 30)
                UMAmensual = Math.Round(UMAmensual, 0)
                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' The monthly amount in Cap1 is prorated by DIAS out of 30 and capped.
                        ' Example: 1500 / 30 * 20 = 1000. A Cap2 amount is taken as entered,
                        ' without the cap.
                        .Item("45A").Total = .Item("45A").Cap1 / 30 * DIAS
                        If .Item("45A").Total > UMAmensual Then .Item("45A").Total = UMAmensual
                    End If
                End If
                ' Fully taxed.
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the savings box balance, concept 49Y. A captured value comes from Cap1, Cap2 or Cap3,
    ''' in that order; otherwise the payout is the saldo 64 balance. With no capture and no saldo
    ''' 64, Total keeps its earlier value. No exempt split is done here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Y")
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mSALDOS("64") IsNot Nothing Then
                        ' Captured values take precedence in Cap1, Cap2, Cap3 order.
                        .Total = mSALDOS("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the savings box interest, concept 49Z, only from captured values, in Cap1, Cap2, Cap3
    ''' order. Otherwise Total is left as it was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Z")
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to the inherited income tax routine so that subclasses can replace this step.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean)
        Try
            ' AplicaPagoSubs comes from the settlement record in the driver. The inherited routine
            ' also receives the annual collection.
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

#Region "DEDUCCIONES FINIQUITOS"

    ''' <summary>
    ''' Sets deduction 53 from captured Cap1 or from 45's Total. It reads the final value of 45, so
    ''' it must follow p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("53").Capturado = True Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    ' The voucher amount paid as 45 is deducted in full. A negative 45 deducts
                    ' nothing.
                    If .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the savings fund as deduction 54B. A captured value comes from Cap1, Cap2 or Cap3,
    ''' in that order. Otherwise it is both fund balances plus twice the period contribution, less
    ''' what 54B already returned this year.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mMonto_Anual_Dev As Double = mANUALES("54B").AcumuladoAnual

            With mCONCEPTOS.Item("54B")
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The formula runs only when saldo 54 exists. A missing 54A counts as 0, but a
                    ' missing 54 leaves Total unchanged.
                    If mSALDOS("54") IsNot Nothing Then
                        ' Both balances, plus twice the period contribution, minus what was
                        ' already returned this year. Example: 5000 + 5000 + 2 * 300 - 0 = 10,600.
                        .Total = (mSALDOS("54").Saldo + If(mSALDOS("54A") IsNot Nothing, mSALDOS("54A").Saldo, 0) + CONCEPTOS.Item("42").Total * 2) - mMonto_Anual_Dev
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the union fee, concept 58, which is reset to 0 first. A captured 58 uses Cap1.
    ''' Otherwise a fee is charged only when DVIG is nonzero: either the fixed CuotaSindicalMonto
    ''' or, for category S workers outside that case, 3% of the daily salary per counted day.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc, PERIODO As CLS_PERIODO, CONCEPTOS As CLS_COLLECTION_CONCEPTOS, ANUALES As CLS_COLLECTION_CONCEPTOS
            Dim UMAmensuales As Double
            CONCEPTOS = mCONCEPTOS : PERIODO = mPERIODO : TRABAJADOR = mTRABAJADOR : ANUALES = mANUALES

            UMAmensuales = IIf(mCONCEPTOS("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            CONCEPTOS.Item("58").Total = 0
            If CONCEPTOS.Item("58").Capturado Then
                CONCEPTOS.Item("58").Total = CONCEPTOS.Item("58").Cap1
            Else
                ' No union fee is charged when there are no worked days.
                If CONCEPTOS.Item("DVIG").Total <> 0 Then
                    ' And binds tighter than Or, so this reads (category "S" and a nonzero fixed
                    ' amount and a company outside the list) Or (company "005" with a branch other
                    ' than "005"). The second alternative charges the fixed amount whatever the
                    ' category or parameter value.
                    If TRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (TRABAJADOR.ClaveCompania.Trim <> "001" And TRABAJADOR.ClaveCompania.Trim <> "002" And TRABAJADOR.ClaveCompania.Trim <> "003" And TRABAJADOR.ClaveCompania.Trim <> "004" And TRABAJADOR.ClaveCompania.Trim <> "006" And TRABAJADOR.ClaveCompania.Trim <> "012" And TRABAJADOR.ClaveCompania.Trim <> "009") Or (TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim <> "005") Then
                        CONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        ' Workers outside the fixed-fee case and not in category S pay nothing and
                        ' keep the 0 set above.
                        If TRABAJADOR.CategoriaFactor.Trim = "S" Then

                            'Calculo solicitado 06-08-2013
                            Dim Dias As Double

                            Dias = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DPEND").Total - CONCEPTOS.Item("DAUS").Total
                            ' 3% of the daily salary per day. Example: 400 * 0.03 * (15 + 0 - 2) =
                            ' 156.
                            CONCEPTOS.Item("58").Total = TRABAJADOR.SueldoDiario * 0.03 * Dias
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges 58A only to category S workers of two company keys with at least one payroll day. A
    ''' captured 58A uses Cap1. Otherwise it charges what is missing to reach 69 for the month.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS : Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES : Dim PERIODO As CLS_PERIODO = mPERIODO : Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                    If TRABAJADOR.CategoriaFactor.Trim = "S" And CONCEPTOS.Item("DNOM").Total >= 1 Then
                        If .Item("58A").Capturado = True Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            ' Tops the month up to 69. Example: 40 already charged gives 29.
                            If ANUALES.Item("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - ANUALES.Item("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 58A for concept 58B, topping the month up to 5. Example: 2 already charged
    ''' gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS : Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES : Dim PERIODO As CLS_PERIODO = mPERIODO : Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                    If TRABAJADOR.CategoriaFactor.Trim = "S" And CONCEPTOS.Item("DNOM").Total >= 1 Then
                        If .Item("58B").Capturado = True Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            ' Tops the month up to 5.
                            If ANUALES.Item("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5 - ANUALES.Item("58B").AcumuladoMensual
                            End If
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Sets the housing insurance, concept 66, only when deduction 56 is nonzero; otherwise 66 is
    ''' 0. A captured 66 takes Cap1, Cap2 or Cap3, in that order. Otherwise it tops the two-month
    ''' period up to PolizaSeguroInfonavit.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc, PERIODO As CLS_PERIODO, CONCEPTOS As CLS_COLLECTION_CONCEPTOS, ANUALES As CLS_COLLECTION_CONCEPTOS
            TRABAJADOR = mTRABAJADOR : PERIODO = mPERIODO : CONCEPTOS = mCONCEPTOS : ANUALES = mANUALES

            ' Charged only when the housing credit deduction 56 was taken.
            If CONCEPTOS.Item("56").Total <> 0 Then
                If CONCEPTOS.Item("66").Capturado Then
                    If CONCEPTOS.Item("66").Cap1 <> 0 Then
                        CONCEPTOS.Item("66").Total = CONCEPTOS.Item("66").Cap1
                    ElseIf CONCEPTOS.Item("66").Cap2 <> 0 Then
                        CONCEPTOS.Item("66").Total = CONCEPTOS.Item("66").Cap2
                    ElseIf CONCEPTOS.Item("66").Cap3 <> 0 Then
                        CONCEPTOS.Item("66").Total = CONCEPTOS.Item("66").Cap3
                    Else
                        ' Reached only when all three Cap values are zero, so the Total is 0.
                        CONCEPTOS.Item("66").Total = CONCEPTOS.Item("66").Cap1
                    End If
                Else
                    ' Tops the two-month period up to the policy amount. Example: policy 15 with
                    ' 10 charged gives 5.
                    If ANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        CONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - ANUALES.Item("66").AcumuladoBimestral
                    Else
                        CONCEPTOS.Item("66").Total = 0
                    End If
                End If
            Else
                CONCEPTOS.Item("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the overdraft deduction 99 from Cap1 when captured. Otherwise its Total is left as it
    ''' was.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc, PERIODO As CLS_PERIODO, CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim UMA_Exenta As Double
        Try
            CONCEPTOS = mCONCEPTOS : TRABAJADOR = mTRABAJADOR : PERIODO = mPERIODO
            If CONCEPTOS.Item("99").Capturado Then
                CONCEPTOS.Item("99").Total = CONCEPTOS.Item("99").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "CONCEPTOS CALCULADOS PERCEPCIONES TOTAL"

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc, CONCEPTOS As CLS_COLLECTION_CONCEPTOS, PERIODO As CLS_PERIODO, i As Integer = 0, DiasComplemento As Integer = 0
        Dim FechaInicial As Date, FechaFinal As Date
        Dim Qry As String, regs() As DataRow
        Dim sqry As String, DiasIncap As Integer = 0

        Try
            TRABAJADOR = mTRABAJADOR : CONCEPTOS = mCONCEPTOS : PERIODO = mPERIODO : i = 0 : DiasComplemento = 0
            If CONCEPTOS("DINCAP").Capturado = True Then
                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1

            Else
                ' Type "A" counts between the cut-off dates, not the period dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaInicial = PERIODO.FechaCorteInicial
                    FechaFinal = PERIODO.FechaCorteFinal
                Else
                    FechaInicial = PERIODO.FechaInicial
                    FechaFinal = PERIODO.FechaFinal
                End If

                ' A last movement inside the range moves the start to that date.
                If TRABAJADOR.FechaUltimoMov >= FechaInicial And TRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = TRABAJADOR.FechaUltimoMov

                ' Example: a range of 1 to 15 with a last movement on the 8th counts only the rows
                ' from the 8th to the 15th.
                Dim dtAusentismos As DataTable = TRABAJADOR.GetAusentismos
                If Not dtAusentismos Is Nothing Then
                    sqry = "(fecha_ausentismo>=#" + Format(FechaInicial, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(FechaFinal, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('I'))"
                    regs = dtAusentismos.Select(sqry)
                    DiasIncap = regs.Length
                End If

                CONCEPTOS("DINCAP").Total = DiasIncap

            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absences, concept DIASF, from captured Cap1. When PagoVigencia is exactly
    ''' NO, it counts the rows in gdtFALTAS for the worker's key instead. With any other
    ''' PagoVigencia value and no capture, DIASF is left as it was.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR, CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, PERIODO As CLS_PERIODO = mPERIODO, i As Integer = 0

            If CONCEPTOS("DIASF").Capturado Then
                CONCEPTOS("DIASF").Total = CONCEPTOS("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Qry As String, regs() As DataRow
                    Dim FechaInicial As Date, FechaFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = PERIODO.FechaCorteInicial
                        FechaFinal = PERIODO.FechaCorteFinal
                    Else
                        FechaInicial = PERIODO.FechaInicial
                        FechaFinal = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR.FechaUltimoMov >= FechaInicial And TRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = TRABAJADOR.FechaUltimoMov

                    ' Apostrophes in the key are doubled so the filter string stays valid.
                    Qry = "(cve146='" + Replace(TRABAJADOR.Clave.Trim, "'", "''") + "')"
                    regs = gdtFALTAS.Select(Qry)

                    i = regs.Length
                    ' Payroll type "1" counts at most 6 absences.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And i > 6 Then i = 6
                    ' Cap1 and Total both hold the count. Example: 8 rows on payroll type 1 give
                    ' 6.
                    CONCEPTOS("DIASF").Cap1 = i
                    CONCEPTOS("DIASF").Total = i
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets worked days, concept DVIG, from captured Cap1 or from the worker's DiasTrabajados less
    ''' vacation days DVAC, never below 0. A nonzero Cap1 counts as captured even when Capturado is
    ''' false.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TotDiasVac As Integer = 0
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO, CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            TRABAJADOR = mTRABAJADOR : PERIODO = mPERIODO : CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DVIG").Cap1 <> 0 Or CONCEPTOS("DVIG").Capturado = True Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
            Else
                ' The 15-day limit applies only when PagoConfianza is on, the worker type is not
                ' SA and the period ends a month.
                If gPARAMS02.PagoConfianza = True Then
                    If TRABAJADOR.TipoTrabajador.Trim <> "SA" And PERIODO.IsMesFin = True Then
                        ' For non-SA workers in a month-end period, the days are capped at 15
                        ' minus vacation days. Example: 16 worked and 3 on vacation gives 12.
                        If PERIODO.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15 Then
                            CONCEPTOS("DVIG").Total = 15 - CONCEPTOS("DVAC").Total
                        Else
                            CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                        End If
                    Else
                        ' Worker type SA, or a period that does not end a month, uses
                        ' DiasTrabajados minus DVAC with no limit.
                        CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                    End If
                Else
                    CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                End If
            End If
            ' Never below 0.
            If CONCEPTOS("DVIG").Total < 0 Then
                CONCEPTOS("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence days, concept DAUS, as absence rows between the period cut-off dates whose
    ''' type is in the listed set, then takes them off DVIG. With no absence table the count is 0.
    ''' Running this step twice takes the days off DVIG twice.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc,
                CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            TRABAJADOR = mTRABAJADOR : CONCEPTOS = mCONCEPTOS : Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim dtAusentismos As DataTable : Dim rows As DataRow() : Dim qry As String : Dim contador As Integer
            Dim FechaInicio As Date : Dim FechaFinal As Date
            Dim mes As Integer = CInt(PERIODO.FechaCorteFinal.Month.ToString) - 1
            Dim año As Integer = CInt(PERIODO.FechaCorteFinal.Year.ToString)
            If mes <= 0 Then mes = 12 : año = año - 1
            FechaInicio = CDate("23/" & mes & "/" & año)
            FechaFinal = CDate("22/" & PERIODO.FechaCorteFinal.Month.ToString & "/" & PERIODO.FechaCorteFinal.Year.ToString)

            dtAusentismos = TRABAJADOR.GetAusentismos
            If Not dtAusentismos Is Nothing Then
                ' The range uses the period cut-off dates, and each matching row counts as one
                ' day.
                qry = "(fecha_ausentismo>=#" + Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                rows = dtAusentismos.Select(qry)
                contador = rows.Length
            End If
            CONCEPTOS("DAUS").Total = 0
            CONCEPTOS("DAUS").Total = contador
            ' Absence days come off the worked days, never going below 0.
            CONCEPTOS("DVIG").Total -= CONCEPTOS("DAUS").Total
            If CONCEPTOS("DVIG").Total < 0 Then CONCEPTOS("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Derives net pay TOTA from PERC minus DEDU as they stand, rounds it to whole units and
    ''' records the difference as REDO. Both sums must therefore be complete before this runs.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim redondear As Double, redondeartotal As Double
        Try
            CONCEPTOS = mCONCEPTOS
            With CONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Math.Round uses round-half-to-even, so 1234.5 becomes 1234 and REDO is 0.5.
                redondear = Math.Round(.Item("TOTA").Total, 0)
                redondeartotal = .Item("TOTA").Total - redondear
                redondeartotal = Math.Round(redondeartotal, 2)
                ' REDO is the cent difference, added to DEDU so PERC - DEDU still equals the
                ' rounded TOTA. Example: 1234.56 gives TOTA 1235 and REDO -0.44.
                .Item("REDO").Total = redondeartotal
                .Item("TOTA").Total = redondear
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the indemnity exemptions to the inherited routine.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

#Region " ============================================================ "

    ''' <summary>
    ''' Runs the whole settlement in a fixed order. Day counters come first because the payments use
    ''' them. Gross, exempt and taxable sums (PERC, EXEN, PGR1) come before income tax, and PERC and
    ''' DEDU are summed again at the end after all deductions. Each step catches its own exceptions,
    ''' so one failed step shows a message and the rest go on with whatever values are present.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            ' Day counters come first. DVAC is computed before DVIG and DNOM, which the payment
            ' and deduction steps read.
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The seventh day applies only to weekly payroll other than type "6".
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            ' Base salary and the day-based adjustments run only after every day counter has been
            ' set.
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
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Must precede 20B and 21. It sets DVAC and can mark concept 21 as captured with the
            ' proportional days.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Runs after the Sunday premium and vacation steps. Its exempt cap subtracts the
            ' yearly exempt year-end bonus amount accumulated so far.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Indemnity steps 32, 32A, 32B and 33 all run before the indemnity exemption step,
            ' which needs their totals.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 40B adds its Total to PGR1 before 41C runs, and 41C can later replace 40B's amount.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 42 must run before 44, 44A and the later 54B deduction, all of which read 42's
            ' Total.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 44 assigns EX44 and 44A adds to it, so 44 must run first.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' 45 must precede 45A and the 53 deduction, which copies 45's total.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Percepciones, exempt and taxable sums are built here so the income tax step sees the
            ' final PGR1.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Balances and deductions are applied only after PGR1 has been summed.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Income tax reads the sums built above, so it runs after them and before the other
            ' deductions.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Housing credit and its insurance are only charged when there are worked days.
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 66 also checks that deduction 56 is nonzero, so both conditions must hold for it to
            ' charge.
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Summed again because deductions were added after the first pass.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' Only an exception that escapes a step lands here, and it ends the sequence, so the
            ' remaining steps do not run.
            Windows.Forms.MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
