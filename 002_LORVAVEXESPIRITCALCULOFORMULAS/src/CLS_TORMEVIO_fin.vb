' Computes a worker's final settlement by filling concept items in a shared collection, one method
' per concept, and ProcesarCalculoFiniquito runs them in a fixed order. Day counts come first.
' Perceptions are then priced from the daily wage, captured Cap values, the settlement record and
' the parameters in gPARAMS02, and split into exempt and taxed parts. Totals, deductions,
' provisions and final totals follow. The collection is the shared state: later steps read day
' items such as DVIG, DAUS and DNOM, several perceptions add their taxed part into PGR1, and some
' items seed others, as 20A seeds 21 and DVAC. Balances and day counts also come from
' gdtVACACIONESSALDOS, gdtFALTAS and the worker's absence table.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO
''' <summary>
''' Settlement formulas layered on CLS_TORMEVIO. Every method reads and writes items of the
''' concept collection by code: Total, Exento, Gravado, Cap1 to Cap3 and Capturado. Every method
''' catches its own exception and only shows a message box, so the run goes on and the item
''' keeps whatever values it had reached.
''' </summary>
Public Class CLS_TORMEVIO_fin
    Inherits CLS_TORMEVIO

    Private OPERACION As String

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Prices concept 10 as double-rate hours, concept 11 as triple-rate hours, and the captured
    ''' days of 17 and 18, then splits each into exempt and taxed parts. The exempt parts of 10, 17
    ''' and 18 draw on one shared cap, used in that order. Each taxed part of 10, 17 and 18 goes
    ''' into PGR1, except when the worker's daily wage is at or under SalarioMinimoDf, where
    ''' everything is exempt. All of concept 11 is taxed and added to PGR1.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                ' 10, 11 and EX10 start at 0 on each call, so an uncaptured 10 or 11 ends at zero.
                ' 17, 18, EX17 and EX18 are not reset and keep earlier values when not captured.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' tipo_dia comes from item 10's Cap1 alone and sets the cap multiplier for all
                ' three items. Cap1 of 8 gives 1 and Cap1 of 9 or more gives 2. With a daily unit
                ' of 100, DIAS_PERCEPCION is then 500 or 1000.
                Dim tipo_dia As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                If .Item("10").Capturado Then
                    ' Cap1 holds hours and Cap2 an amount, and only one of them may be non-zero.
                    ' Example: wage 400 and Cap1 3 give 400 / 8 * 2 * 3 = 300. With both non-zero,
                    ' neither branch runs and Total stays at the 0 set above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = TRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' Exento_UMA chooses whether the cap is measured in UMA_Diario or in
                    ' SalarioMinimoDf.
                    Dim UNIDAD_MEDIDA_ACTUAL = CDbl(IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    Dim DIAS_PERCEPCION = UNIDAD_MEDIDA_ACTUAL * 5 * tipo_dia
                    ' At or below SalarioMinimoDf the whole amount is exempt, EX10 mirrors it and
                    ' PGR1 is left alone.
                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Half the amount is exempt, up to the cap. Example: Total 300 with cap
                        ' 500 gives 150 exempt and 150 taxed. Total 1200 with cap 500 gives 500
                        ' exempt, and 700 goes to PGR1.
                        If .Item("10").Total / 2 <= DIAS_PERCEPCION Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = DIAS_PERCEPCION
                            .Item("PGR1").Total += .Item("10").Total - DIAS_PERCEPCION
                            .Item("10").Exento = DIAS_PERCEPCION
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If
                If .Item("11").Capturado Then
                    ' Triple rate: wage 400 and 2 hours give 400 / 8 * 3 * 2 = 300, all of it
                    ' taxed and added to PGR1.
                    .Item("11").Total = TRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Here Cap1 counts days at twice the daily wage, not hours. Wage 400 and
                        ' Cap1 1 give 800.
                        .Item("17").Total = TRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    Dim UNIDAD_MEDIDA_ACTUAL = CDbl(IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    Dim DIAS_PERCEPCION = UNIDAD_MEDIDA_ACTUAL * 5 * tipo_dia
                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The cap is shared with 10, so whatever EX10 already used is taken off
                        ' first. Example: cap 500, EX10 150 and Total 800 give 400 + 150 > 500.
                        ' EX17 then becomes 350 and 800 - 350 = 450 goes to PGR1.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= DIAS_PERCEPCION Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = DIAS_PERCEPCION - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = DIAS_PERCEPCION - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = TRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    Dim UNIDAD_MEDIDA_ACTUAL = CDbl(IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    Dim DIAS_PERCEPCION = UNIDAD_MEDIDA_ACTUAL * 5 * tipo_dia
                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' 18 comes third for the cap, and both EX10 and EX17 reduce what it may
                        ' exempt. EX17 is read as it stands, so when 17 was not captured this run
                        ' its earlier value counts. Example: cap 500, EX10 150 and EX17 350 leave
                        ' 0, so all of 18 is taxed.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= DIAS_PERCEPCION Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = DIAS_PERCEPCION - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = DIAS_PERCEPCION - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices concept 19 as Sundays times daily wage times PrimaDominical, exempts up to one daily
    ''' unit per Sunday, and sends the rest to PGR1. Cap2 takes precedence over Cap1. The Cap2 path
    ''' skips every exclusion check, while the Cap1 path may clear Capturado instead of pricing.
    ''' Total is not reset, so an excluded or empty entry keeps its earlier value.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                ' The block runs when any of Cap1, Cap2 or Capturado is set. With Capturado True
                ' and both counts zero, neither inner branch runs.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim UNIDAD_MEDIDA_ACTUAL = CDbl(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        ' Example: wage 600, PrimaDominical 0.25 and Cap2 2 give 300. With a unit
                        ' of 100 the cap is 200, so 200 is exempt and 100 goes to PGR1. With wage
                        ' 400 the Total is 200, which is not above the cap, so all of it is
                        ' exempt.
                        If .Item("19").Total > (UNIDAD_MEDIDA_ACTUAL * .Item("19").Cap2) Then
                            .Item("EX19").Total = UNIDAD_MEDIDA_ACTUAL * .Item("19").Cap2
                            .Item("PGR1").Total += (.Item("19").Total - ((UNIDAD_MEDIDA_ACTUAL * .Item("19").Cap2)))
                            .Item("19").Exento = (UNIDAD_MEDIDA_ACTUAL) * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then

                        ' InStr returns the 1-based position of the worker's code inside the
                        ' parameter list, and any non-zero position counts as True. A code found
                        ' anywhere in the list excludes the worker, even as part of a longer code.
                        ' The tests run in this order: worker type, department, post, then a rest
                        ' day of DOMINGO.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, TRABAJADOR.TipoTrabajador.Trim) Then
                            .Item("19").Capturado = False
                        ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, TRABAJADOR.ClaveDepartamento.Trim) Then
                            .Item("19").Capturado = False
                        ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, TRABAJADOR.ClavePuesto.Trim) Then
                            .Item("19").Capturado = False
                        ElseIf TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                        Else
                            .Item("19").Total = .Item("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim UNIDAD_MEDIDA_ACTUAL = CDbl(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                            If .Item("19").Total > (UNIDAD_MEDIDA_ACTUAL * .Item("19").Cap1) Then
                                .Item("EX19").Total = UNIDAD_MEDIDA_ACTUAL * .Item("19").Cap1
                                .Item("PGR1").Total += (.Item("19").Total - ((UNIDAD_MEDIDA_ACTUAL * .Item("19").Cap1)))
                                .Item("19").Exento = (UNIDAD_MEDIDA_ACTUAL) * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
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
    ''' Fills concept 20A with vacation days in Cap1 and their amount in Total. It then copies the
    ''' days into DVAC, and into concept 21 when 21 has no entry of its own, so that
    ''' p_21_PRIMA_VACACIONAL_FIN_ takes its captured path. Captured input is used as entered.
    ''' Otherwise ClaveFiniquito chooses between a proportion counted from the last anniversary and,
    ''' for F09, a table lookup by years served.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("20A").Capturado Then
                    ' Cap1 is a number of days priced at the daily wage. When Cap1 is zero, Cap2
                    ' is taken as the amount. The captured amount is all taxed and added to PGR1.
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * TRABAJADOR.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else
                    ' Item 21 is cleared here so the block at the end of the method can refill it
                    ' with this run's days.
                    If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False
                        Dim dbl_VacacionesProporcion As Double = 0.0
                        ' fnUltimoAniversario gives the anniversary of FechaIngreso to count from.
                        ' When the leave date falls before it, the count starts one year earlier.
                        Dim ANIVERSARIO As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        Dim objFecha = ANIVERSARIO
                        If mFINIQUITO.FechaBaja < ANIVERSARIO Then
                            objFecha = DateAdd(DateInterval.Year, -1, ANIVERSARIO)
                        End If
                        ' Both end dates are counted. Example: anniversary 1 Mar and leave 31 Mar
                        ' give 30 + 1 = 31 days. With PrestacionVacaciones 12 that is 12 / 365 *
                        ' 31 ≈ 1.019 days, worth about 408 at a wage of 400.
                        Dim iDiasProporcion As Integer = DateDiff(DateInterval.Day, objFecha, mFINIQUITO.FechaBaja) + 1
                        Dim FactorVacDiario As Double = TRABAJADOR.PrestacionVacaciones / 365
                        Dim iDiasCorrectos As Double = dbl_VacacionesProporcion
                        iDiasCorrectos += FactorVacDiario * iDiasProporcion
                        Dim dbl_ImporteVacaciones As Double = iDiasCorrectos * TRABAJADOR.SueldoDiario
                        Dim dbl_ImportePrimaVacaciones As Double = (dbl_ImporteVacaciones + .Item("20A").Total) * (TRABAJADOR.PrestacionPrimaVacacional / 100)
                        ' Cap1 keeps the fractional days. The whole amount is taxed and added to
                        ' PGR1.
                        .Item("20A").Cap1 = iDiasCorrectos
                        .Item("20A").Total = dbl_ImporteVacaciones
                        .Item("PGR1").Total += dbl_ImporteVacaciones
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False
                        Dim iDiasCorrectos As Double = 0.0
                        Dim AniosTrabajados As Integer = 0
                        ' Years served are worked out from the inclusive day count and are at
                        ' least 1. They select the row FactoresDiferentes returns for the company,
                        ' 'SAE' and 'SA'.
                        AniosTrabajados = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' Integer division drops the fraction. Example: 548 \ 365 gives 1,
                        ' and 400 \ 365 gives 1.
                        AniosTrabajados = AniosTrabajados \ 365
                        AniosTrabajados = Convert.ToInt32(Decimal.Truncate(AniosTrabajados))
                        AniosTrabajados = IIf(AniosTrabajados <= 0, 1, AniosTrabajados)
                        Dim dtDiferencia As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", AniosTrabajados)
                        ' Only a Nothing table is guarded against. A table with no rows makes
                        ' Rows(0) throw, and the Catch shows the message. A DBNull VACACIONES_DIF
                        ' gives 0 days.
                        If dtDiferencia Is Nothing = False Then
                            Dim xRow As DataRow = dtDiferencia.Rows(0)
                            iDiasCorrectos = IIf(IsDBNull(xRow.Item("VACACIONES_DIF")) = False, xRow.Item("VACACIONES_DIF"), 0)
                        End If
                        ' The F09 amount is fully taxed but, unlike the other branch, it is not
                        ' added to PGR1.
                        .Item("20A").Cap1 = iDiasCorrectos
                        .Item("20A").Total = iDiasCorrectos * TRABAJADOR.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                End If
                '20A al 20C
                .Item("DVAC").Total = .Item("20A").Cap1
                ' DVAC, set just above, takes the vacation days whichever path ran. Item 21 is
                ' filled only when it has no Cap3, no Cap1 and is not captured. In the two
                ' computed branches the earlier reset makes this true unless Cap3 was entered, so
                ' 21 ends Capturado with the same days as 20A.
                If .Item("21").Cap3 = 0 And .Item("21").Capturado = False Then
                    If .Item("21").Cap1 = 0 And .Item("21").Capturado = False Then
                        .Item("21").Cap1 = .Item("20A").Cap1
                        .Item("21").Capturado = True
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the pending vacation balance as SALDO days times the daily wage, fully taxed and not
    ''' added to PGR1. When 20B is captured, only Cap1 is used and Cap2 and Cap3 end at zero.
    ''' Otherwise the balance comes from the first gdtVACACIONESSALDOS row for the worker, and only
    ''' when PagaVac is SI.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim FINIQUITO As CLS_FINIQUITO = mFINIQUITO
                Dim row As DataRow()
                Dim SALDOVACA As Integer = 0
                Dim TASAVACA As Integer = 0
                Dim DURACIONVACA As Integer = 0
                If .Item("20B").Capturado Then
                    ' CInt rounds to the nearest whole number and sends halves to the even one, so
                    ' a captured 2.5 pays 2 days.
                    SALDOVACA = CInt(.Item("20B").Cap1)
                Else
                    If FINIQUITO.PagaVac = "SI" Then
                        ' The filter matches CLAVE_TRABAJADOR as text. With no matching row, all
                        ' three values stay 0.
                        row = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & FINIQUITO.ClaveTrabajador & "'")
                        If row.Length > 0 Then
                            ' SALDO, PRESTACION and DURACION go through CInt, so a DBNull in any
                            ' of them throws and the Catch reports it.
                            SALDOVACA = CInt(row(0)("SALDO"))
                            TASAVACA = CInt(row(0)("PRESTACION"))
                            DURACIONVACA = CInt(row(0)("DURACION"))
                            .Item("20B").Cap1 = SALDOVACA
                            .Item("20B").Cap2 = TASAVACA
                            .Item("20B").Cap3 = DURACIONVACA
                        End If
                    End If
                End If
                ' These writes run on every path, so the stored Cap1 to Cap3 match what was
                ' priced. They hold zeros when nothing was found, and Cap2 and Cap3 are zero for
                ' captured input.
                .Item("20B").Cap1 = SALDOVACA
                .Item("20B").Cap2 = TASAVACA
                .Item("20B").Cap3 = DURACIONVACA
                .Item("20B").Total = SALDOVACA * TRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only chooses between the captured and proportional prima vacacional routines.
    ''' p_20A_VacacionesProporcion marks 21 as captured whenever 21 had no Cap3 and no entry of its
    ''' own. The proportional routine therefore runs only when 21 still has Capturado False and Cap3
    ''' 0 at this point.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                If .Item("21").Capturado = True Or .Item("21").Cap3 <> 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, mCONCEPTOS, CONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, mCONCEPTOS, CONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    'Detalle camión 1391
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        ' Computes concept 30 as an amount, then splits it against a yearly exempt cap: 30 daily
        ' units less the exempt part already accumulated in EX30 this year. Captured input is
        ' taken as an amount, Cap1 first and then Cap2. Otherwise, non-F09 settlements prorate
        ' from January 1 or from the hire date, and F09 takes days from FactoresDiferentes. The
        ' amount is not added to PGR1 here.
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                If .Item("30").Capturado Then
                    ' Unlike 20A, Cap1 here is an amount, not a number of days.
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then
                        ' January 1 of the leave year.
                        Dim dbl_dato As Date = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                        ' A worker hired during the leave year counts from the hire date.
                        If mFINIQUITO.FechaIngreso >= dbl_dato Then dbl_dato = mFINIQUITO.FechaIngreso
                        ' When GetAusentismos returns Nothing, no days are removed.
                        Dim tblAusentismosVigentes As DataTable = TRABAJADOR.GetAusentismos()
                        Dim DiasSueldo As Integer = 0
                        If tblAusentismosVigentes Is Nothing = False Then
                            ' Dates are written in MM/dd/yyyy form between # marks, the date
                            ' literal form that DataTable expressions read. Each matching absence
                            ' row of type F, P, X or S removes one day.
                            Dim strFiltroAusentismos As String = "(fecha_ausentismo>=#" & Format(dbl_dato, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            Dim rVacacionesVigentes As DataRow() = tblAusentismosVigentes.Select(strFiltroAusentismos)
                            DiasSueldo = rVacacionesVigentes.Length
                        End If
                        ' Example: start 1 Jan and leave 30 Jun of a non-leap year give 181 days,
                        ' and 3 absences leave 178. With PrestacionAguinaldo 15 that is 15 / 365 *
                        ' 178 ≈ 7.32 days, about 2926 at a wage of 400.
                        Dim iDiasProporcion As Integer = DateDiff(DateInterval.Day, dbl_dato, mFINIQUITO.FechaBaja) + 1
                        iDiasProporcion -= DiasSueldo
                        'Let's calculate days
                        Dim FactorAguiDiario As Double = TRABAJADOR.PrestacionAguinaldo / 365

                        Dim iDiasCorrectos As Integer = iDiasProporcion
                        Dim dbl_ImporteAguinaldo As Double = (FactorAguiDiario * iDiasCorrectos) * TRABAJADOR.SueldoDiario
                        ' Cap1 stores the fractional days while Total carries the amount.
                        .Item("30").Cap1 = FactorAguiDiario * iDiasCorrectos
                        .Item("30").Total = dbl_ImporteAguinaldo
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then
                        Dim AniosTrabajados As Integer = 0
                        AniosTrabajados = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        AniosTrabajados = AniosTrabajados \ 365
                        AniosTrabajados = Convert.ToInt32(Decimal.Truncate(AniosTrabajados))
                        AniosTrabajados = IIf(AniosTrabajados <= 0, 1, AniosTrabajados)
                        Dim iDiasCorrectos As Integer = 0
                        Dim dtDiferencia As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", AniosTrabajados)
                        If dtDiferencia Is Nothing = False Then
                            Dim xRow As DataRow = dtDiferencia.Rows(0)
                            ' IIf returns an Object, which is converted to Integer, so a
                            ' fractional AGUINALDO_DIF is rounded.
                            iDiasCorrectos = IIf(IsDBNull(xRow.Item("AGUINALDO_DIF")) = False, xRow.Item("AGUINALDO_DIF"), 0)
                        End If
                        .Item("30").Cap1 = iDiasCorrectos
                        .Item("30").Total = iDiasCorrectos * TRABAJADOR.SueldoDiario
                    End If
                End If
                Dim EGRESO_EXENTO As Double
                ' Example: a unit of 100 gives 3000. With 1000 already exempt this year the cap is
                ' 2000, so a Total of 2926 yields 2000 exempt and 926 taxed.
                EGRESO_EXENTO = CDbl(IIf(mCONCEPTOS.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30))
                EGRESO_EXENTO = EGRESO_EXENTO - mANUALES.Item("EX30").AcumuladoAnual
                ' A negative remainder becomes 0, which sends the whole amount to the taxed side
                ' below.
                EGRESO_EXENTO = CDbl(IIf(EGRESO_EXENTO < 0, 0, EGRESO_EXENTO))
                ' A Total above the cap is exempt only up to the cap, and a Total below it is
                ' fully exempt. A zero cap leaves all of it taxed.
                If .Item("30").Total > EGRESO_EXENTO And EGRESO_EXENTO > 0 Then
                    .Item("EX30").Total = EGRESO_EXENTO
                    .Item("30").Exento = EGRESO_EXENTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total < EGRESO_EXENTO And EGRESO_EXENTO > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf EGRESO_EXENTO = 0 Then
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
    ''' Prices concept 32 from one source, picked in order. For any key but F05, captured Cap1 is
    ''' days at the daily wage, otherwise Cap2 or Cap3 is an amount. Uncaptured, the first non-zero
    ''' of AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias and AntiguedadDias sets the days
    ''' in Cap1 and the amount. For F05, the same list is priced with Cap3 as the daily rate. No
    ''' exempt split is made here.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                ' The F05 test is part of this condition, so a captured F05 entry falls into the
                ' Else branch and is recomputed from the settlement data.
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' AntiguedadMonto is paid as given, and Cap1 shows it in days. Months
                            ' count as 30 days: 3 months at a wage of 400 give Cap1 90 and Total
                            ' 36000. When all four sources are 0, Cap1 and Total keep their
                            ' earlier values.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' For F05, Cap3 acts as the daily rate. These are Double divisions, so
                            ' a zero Cap3 gives Infinity here rather than an exception, and every
                            ' product below becomes 0.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * .Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 32A from a proportion of years. Captured input gives the proportion in Cap1
    ''' and the amount in Cap2. Otherwise AntiguedadDias / 365 is used, rounded up to the next whole
    ''' year when its fraction is 0.49 or more. For key F03, or a worker Antiguedad of 15 or more,
    ''' Cap1 and Total are recomputed from that proportion, replacing a captured amount. The result
    ''' is fully taxed.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim LIMITE_EXENTO = CDbl(IIf(CStr(mCONCEPTOS.Item("32A").AplicaUma) = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                Dim Proporcion As Double
                If mCONCEPTOS.Item("32A").Capturado = True Then
                    Proporcion = mCONCEPTOS.Item("32A").Cap1
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else
                    Proporcion = mFINIQUITO.AntiguedadDias
                    Proporcion = Proporcion / 365
                    ' Example: 1000 days is 2.74 years with fraction 0.74, so it becomes 3. 900
                    ' days is 2.47 years and stays 2.47 because the fraction is under 0.49.
                    If Proporcion - Decimal.Truncate(Proporcion) >= 0.49 Then
                        Proporcion = Decimal.Truncate(Proporcion) + 1
                    Else
                        Proporcion = mFINIQUITO.AntiguedadDias / 365
                    End If
                End If
                If Proporcion > 0 Then
                    If mFINIQUITO.ClaveFiniquito = "F03" Then 'Mismo concepto
                        ' Both conditions write the same values, so meeting both gives the same
                        ' result as meeting one. Example: proportion 3 and Antiguedad 2 give Cap1
                        ' = 3 * 730 = 2190, and Total is 2190 times the daily wage.
                        mCONCEPTOS.Item("32A").Cap1 = Proporcion * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        mCONCEPTOS.Item("32A").Cap1 = Proporcion * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If
                End If
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies captured Cap1 into Total and leaves an uncaptured 32B untouched.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Prices concept 33 with the daily wage capped at twice the exempt unit that AplicaUma
    ''' selects. Captured Cap1 is days at the capped wage, otherwise Cap2 is an amount, otherwise 0.
    ''' Uncaptured, it prices only for key F03 or a worker Antiguedad of 15 or more, as capped wage
    ''' times PrimaAntiguedad times rounded years; in other cases Total keeps its earlier value.
    ''' Exento and Gravado are not set here, and c_EXENTOS_INDEMNIZACION_ runs after it in the
    ''' settlement sequence.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim LIMITE_EXENTO = CDbl(IIf(CStr(mCONCEPTOS.Item("33").AplicaUma) = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            Dim Antiguedad As Double
            If mCONCEPTOS.Item("33").Capturado = True Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' Example: a unit of 100 caps the wage at 200. A wage of 400 with Cap1 12
                    ' gives 12 * 200 = 2400, and a wage of 150 gives 1800.
                    If mTRABAJADOR.SueldoDiario > (LIMITE_EXENTO * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (LIMITE_EXENTO * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Antiguedad = mFINIQUITO.Antiguedad
                    ' Years come from the settlement's Antiguedad and round up when the fraction
                    ' is 0.49 or more: 4.6 becomes 5 and 4.3 becomes 4. Example: capped wage 200,
                    ' PrimaAntiguedad 12 and 5 years give 12000.
                    If Antiguedad - Decimal.Truncate(Antiguedad) >= 0.49 Then
                        Antiguedad = Decimal.Truncate(Antiguedad) + 1
                    Else
                        Antiguedad = Decimal.Truncate(Antiguedad)
                    End If
                    If mTRABAJADOR.SueldoDiario > (LIMITE_EXENTO * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (LIMITE_EXENTO * 2) * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    End If
                End If
                ' The 15-year test reads the worker's Antiguedad, while the years priced come from
                ' the settlement's Antiguedad. Both blocks write identical values.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    Antiguedad = mFINIQUITO.Antiguedad
                    If Antiguedad - Decimal.Truncate(Antiguedad) >= 0.49 Then
                        Antiguedad = Decimal.Truncate(Antiguedad) + 1
                    Else
                        Antiguedad = Decimal.Truncate(Antiguedad)
                    End If
                    If mTRABAJADOR.SueldoDiario > (LIMITE_EXENTO * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (LIMITE_EXENTO * 2) * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured Cap1 is taken as the amount. Otherwise only TipoFactor SAO is paid: wage times
    ''' PremioPuntualidadSp times days present, which is DVIG plus DPEND less DAUS, so those day
    ''' items must already be set. Example: wage 400, rate 0.1 and 15 + 0 - 2 days give 520. Other
    ''' factor types keep their earlier Total. The amount is fully taxed and not added to PGR1.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    If TRABAJADOR.TipoFactor.Trim = "SAO" Then
                        .Item("40B").Total = TRABAJADOR.SueldoDiario * gPARAMS02.PremioPuntualidadSp * (.Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total)
                    End If
                End If
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 40B but with PremioAsistenciaSp, and a captured Cap2 amount takes precedence
    ''' over Cap1.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If

                Else
                    If TRABAJADOR.TipoFactor.Trim = "SAO" Then
                        .Item("41A").Total = TRABAJADOR.SueldoDiario * gPARAMS02.PremioAsistenciaSp * (.Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total)
                    End If
                End If
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When 41C is captured, Cap1 days at the daily wage become its Total and also replace 40B's
    ''' Total. That overwrites what p_40B_PREMIO_PUNTUALIDAD_A_FIN_ set earlier in the sequence. The
    ''' add to PGR1 runs whether or not 41C was captured, so an uncaptured 41C adds whatever Total
    ''' it holds.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41C").Capturado Then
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
    ''' Builds the worker fund payout 44 and records it as fully exempt in EX44. Captured input
    ''' takes the first non-zero of Cap1, Cap2 and Cap3 as the amount. Otherwise it uses saldo 54
    ''' plus 42's Total as it stands; when saldo 54 is missing, Total and Exento keep their prior
    ''' values and 42 is added on top. EX44 is assigned here, not added to, so this must run before
    ''' p_44A_LiquidacionFondoAhorroEmpresa, which adds its own share.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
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
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    If mSALDOS.Item("54") Is Nothing = False Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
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
    ''' Company-side counterpart of 44, using saldo 54A and also adding 42's Total. It adds its
    ''' exempt amount to EX44, so EX44 holds the combined exempt fund only when 44 ran first.
    ''' Example: EX44 of 1000 from 44 plus an exempt 44A of 1000 leaves EX44 at 2000.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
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
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If mSALDOS.Item("54A") Is Nothing = False Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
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
    ''' Prices food vouchers 45 and mirrors the amount into 49, with its exempt share in EX49 and
    ''' 49.Exento. Days come from DNOM when it is non-zero, otherwise from DVIG, plus SEPD and
    ''' DPEND. Uncaptured, the amount is daily unit times the voucher factor for the worker type
    ''' times days, and the exemption is capped at one daily unit per day.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim DiasT As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(TRABAJADOR.Clave.Trim(), PERIODO.Ejercicio, PERIODO.MesAcumula)
                DiasT += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(TRABAJADOR.Clave.Trim(), PERIODO.Ejercicio, PERIODO.MesAcumula)
                Dim DIAS As Integer
                ' DNOM takes precedence whenever it is non-zero. When both are zero DIAS stays 0,
                ' so only SEPD and DPEND count.
                If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                    DIAS = .Item("DVIG").Total
                ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                    DIAS = .Item("DNOM").Total
                ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                    DIAS = .Item("DNOM").Total
                End If
                DIAS = DIAS + .Item("SEPD").Total + .Item("DPEND").Total
                Dim SUELDO_DIA_ACTUAL As Double = CDbl(IIf(.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                Dim INGRESO_EXENTO As Double = SUELDO_DIA_ACTUAL * 30
                ' Multiplying by 30 and then dividing by 30 leaves one daily unit per day: a unit
                ' of 100 and 15 days give 1500.
                INGRESO_EXENTO = INGRESO_EXENTO / 30 * DIAS
                'Calculo de vales de despensa tomando en cuenta si es fraccionado o no y el tipo de trabajador
                Dim INGRESO_REAL As Double = 0
                Dim VALE As Double = 0
                Dim INGRESO_EXENTO2 As Double
                .Item("45").Total = 0
                ' Captured Cap1 is the amount and is treated as fully exempt, with no cap applied.
                If .Item("45").Capturado Then
                    VALE = .Item("45").Cap1
                    .Item("45").Total = VALE
                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = VALE
                    .Item("49").Exento = VALE
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                Else
                    ' Types CER, CJL and CAQ use ValesDespensaCp and SAO uses ValesDespensaSp; any
                    ' other type gets 0. Example: unit 100, factor 0.4 and 15 days give 600, which
                    ' is under the 1500 cap, so all 600 is exempt.
                    Select Case mTRABAJADOR.TipoTrabajador.Trim
                        Case "CER"
                            VALE = gPARAMS02.ValesDespensaCp
                            INGRESO_REAL = SUELDO_DIA_ACTUAL * VALE * DIAS
                        Case "CJL"
                            VALE = gPARAMS02.ValesDespensaCp
                            INGRESO_REAL = SUELDO_DIA_ACTUAL * VALE * DIAS
                        Case "CAQ"
                            VALE = gPARAMS02.ValesDespensaCp
                            INGRESO_REAL = SUELDO_DIA_ACTUAL * VALE * DIAS
                        Case "SAO"
                            VALE = gPARAMS02.ValesDespensaSp
                            INGRESO_REAL = SUELDO_DIA_ACTUAL * VALE * DIAS
                    End Select
                    .Item("45").Total = INGRESO_REAL
                    INGRESO_EXENTO2 = IIf(.Item("45").Total <= INGRESO_EXENTO, .Item("45").Total, INGRESO_EXENTO)
                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = INGRESO_EXENTO2
                    .Item("49").Exento = INGRESO_EXENTO2
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices complement 45A from captured input only. Cap2 is taken as an amount; otherwise Cap1
    ''' is a monthly amount, prorated over the days present and capped at 30 daily units rounded to
    ''' a whole number. Uncaptured, Total stays at the 0 set at the start. The result is fully taxed
    ''' and added to PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim PERIODO As CLS_PERIODO = mPERIODO
                .Item("45A").Total = 0 'Inicializamos el total a cero...
                TRABAJADOR.LoadKardexBasico()
                Dim DaysMes As Double = System.DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
                Dim actual As Double = 0
                Dim PreviosMes As Double = 0
                Dim Diastmp As Double = 0
                ' Days present this run are DVIG, DVAC, SEPD and DPEND, less DAUS, plus DIASO.
                actual = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                actual = actual - .Item("DAUS").Total
                actual += .Item("DIASO").Total ' PERMISOS LABORALES
                PreviosMes = ANUALES.Item("DVIG").AcumuladoMensual + ANUALES.Item("DVAC").AcumuladoMensual + ANUALES.Item("SEPD").AcumuladoMensual + ANUALES.Item("DPEND").AcumuladoMensual
                PreviosMes = PreviosMes - ANUALES.Item("DAUS").AcumuladoMensual
                PreviosMes += ANUALES.Item("DIASO").AcumuladoMensual ' PERMISOS LABORALES
                Diastmp = actual + PreviosMes
                Dim limite_exento = CDbl(IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                Dim max_31 = limite_exento * 30
                ' The cap is rounded to whole units: a unit of 103.74 gives 3112.2, which is
                ' stored as 3112.
                max_31 = Math.Round(max_31, 0)
                If .Item("45A").Capturado = True Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Example: Cap1 900 and 20 days give 900 / 30 * 20 = 600. With a unit of
                        ' 100 the cap is 3000, so 600 stands.
                        .Item("45A").Total = .Item("45A").Cap1 / 30 * actual
                        If .Item("45A").Total > max_31 Then .Item("45A").Total = max_31
                    End If
                Else
                End If
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured input takes the first non-zero of Cap1, Cap2 and Cap3 as the amount, or 0.
    ''' Otherwise saldo 64 is used when present; when it is missing, Total keeps its earlier value.
    ''' No exempt or taxed split is set.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("49Y")
            With mCONCEPTOS
                If mCONCEPTO.Capturado = True Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    If mSALDOS.Item("64") Is Nothing = False Then
                        mCONCEPTO.Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes captured input only, using the first non-zero Cap. An uncaptured 49Z is left as it
    ''' was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("49Z")
            With mCONCEPTOS
                If mCONCEPTO.Capturado = True Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

#End Region

#Region "DEDUCCIONES"
    ''' <summary>
    ''' Hands the whole tax computation to CalculaISRFiniquitoIncisoC, passing the AplicaPagoSubs
    ''' flag it is given. The method is Overridable so a subclass can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            Call CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deducts the voucher amount: captured Cap1, otherwise 45's Total with negatives turned into
    ''' 0. It reads 45 as p_45_ValesDespensa_FIN left it, and the sequence runs that method first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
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
    ''' Returns the fund balance as deduction 54B: saldo 54 plus saldo 54A (0 when missing) plus
    ''' twice 42, less what 54B has accumulated this year. Example: 5000 + 5000 + 2 * 200 - 0 =
    ''' 10400. When saldo 54 is missing, 54B keeps its earlier Total even if 54A exists. Captured
    ''' input takes the first non-zero Cap.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim ES_EXENTA As Double = mANUALES.Item("54B").AcumuladoAnual
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("54B")
            With mCONCEPTOS
                If mCONCEPTO.Capturado = True Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    If mSALDOS.Item("54") Is Nothing = False Then
                        mCONCEPTO.Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0, mSALDOS.Item("54A").Saldo) + (.Item("42").Total * 2) - ES_EXENTA

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes deduction 58, starting from 0 on each call. Captured input uses Cap1; otherwise
    ''' nothing is charged unless DVIG is non-zero. A flat CuotaSindicalMonto applies in the cases
    ''' the condition below lists. Otherwise, category S in company 003 pays wage * 0.03 * DNOM, and
    ''' category S in company 009 pays twice the flat amount less what 58A accumulated this month.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim limite_exento = CDbl(IIf(CStr(CONCEPTOS.Item("58").AplicaUma) = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            CONCEPTOS.Item("58").Total = 0
            If CONCEPTOS.Item("58").Capturado = True Then
                CONCEPTOS.Item("58").Total = CONCEPTOS.Item("58").Cap1
            Else
                If CONCEPTOS.Item("DVIG").Total <> 0 Then
                    ' The Or joins two whole groups. The first needs category S, a non-zero amount
                    ' and a company outside the listed codes. The second needs only company 005
                    ' with a branch other than 005.
                    If (TRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (TRABAJADOR.ClaveCompania.Trim <> "001" And TRABAJADOR.ClaveCompania.Trim <> "002" And TRABAJADOR.ClaveCompania.Trim <> "003" And TRABAJADOR.ClaveCompania.Trim <> "004" And TRABAJADOR.ClaveCompania.Trim <> "006" And TRABAJADOR.ClaveCompania.Trim <> "012" And TRABAJADOR.ClaveCompania.Trim <> "009")) Or (TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim <> "005") Then
                        CONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        If TRABAJADOR.CategoriaFactor.Trim = "S" Then
                            If TRABAJADOR.ClaveCompania.Trim = "003" Then
                                ' Example: wage 400 and 15 payroll days give 400 * 0.03 * 15 =
                                ' 180.
                                CONCEPTOS.Item("58").Total = TRABAJADOR.SueldoDiario * 0.03 * CONCEPTOS.Item("DNOM").Total
                            End If
                            If TRABAJADOR.ClaveCompania.Trim = "009" And CONCEPTOS.Item("DNOM").Total > 0 Then
                                CONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - ANUALES.Item("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges 58A only for companies 009 and 012, category S and at least one payroll day.
    ''' Captured Cap1 is the amount. Otherwise the charge tops the month up to 69: 40 already taken
    ''' this month leaves 29, and 69 or more leaves Total as it was.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                If TRABAJADOR.CategoriaFactor.Trim = "S" And CONCEPTOS.Item("DNOM").Total >= 1 Then
                    If CONCEPTOS.Item("58A").Capturado = True Then
                        CONCEPTOS.Item("58A").Total = CONCEPTOS.Item("58A").Cap1
                    Else
                        If ANUALES.Item("58A").AcumuladoMensual < 69 Then
                            CONCEPTOS.Item("58A").Total = 69 - ANUALES.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same top-up rule as 58A, applied to 58B with a monthly ceiling of 5: 2 already taken leaves
    ''' 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                If TRABAJADOR.CategoriaFactor.Trim = "S" And CONCEPTOS.Item("DNOM").Total >= 1 Then
                    If CONCEPTOS.Item("58B").Capturado = True Then
                        CONCEPTOS.Item("58B").Total = CONCEPTOS.Item("58B").Cap1
                    Else
                        If ANUALES.Item("58B").AcumuladoMensual < 5 Then
                            CONCEPTOS.Item("58B").Total = 5 - ANUALES.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges 66 only when 56 has a non-zero Total this run; otherwise it sets 66 to 0. Captured
    ''' input takes the first non-zero Cap, giving 0 when all are zero. Otherwise it tops the
    ''' bimonthly accumulation up to PolizaSeguroInfonavit and charges 0 once that is reached. The
    ''' settlement sequence calls this method only when DVIG is above 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            If CONCEPTOS.Item("56").Total <> 0 Then
                If CONCEPTOS.Item("66").Capturado Then
                    If CONCEPTOS.Item("66").Cap1 <> 0 Then
                        CONCEPTOS.Item("66").Total = CONCEPTOS.Item("66").Cap1
                    ElseIf CONCEPTOS.Item("66").Cap2 <> 0 Then
                        CONCEPTOS.Item("66").Total = CONCEPTOS.Item("66").Cap2
                    ElseIf CONCEPTOS.Item("66").Cap3 <> 0 Then
                        CONCEPTOS.Item("66").Total = CONCEPTOS.Item("66").Cap3
                    Else
                        CONCEPTOS.Item("66").Total = CONCEPTOS.Item("66").Cap1
                    End If

                Else
                    ' Example: a policy of 15 with 10 already charged this bimester leaves 5.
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
    ''' Copies captured Cap1 into Total; otherwise 99 is left as it was.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                If .Item("99").Capturado = True Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Calculos Otros"

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DVIG = 0
            Dim DNOM = 0
            If CONCEPTOS.Item("DINCAP").Capturado Then
                CONCEPTOS.Item("DINCAP").Total = CONCEPTOS.Item("DINCAP").Cap1
                Return Nothing
            End If
            Dim dbl_dato As Date
            Dim dblfechaFinCorte As Date
            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                dbl_dato = PERIODO.FechaCorteInicial
                dblfechaFinCorte = PERIODO.FechaCorteFinal
            Else
                dbl_dato = PERIODO.FechaInicial
                dblfechaFinCorte = PERIODO.FechaFinal
            End If
            ' A last movement inside the window moves its start to that date. Example: a window of
            ' 1 to 15 Jun with a last movement on 10 Jun counts only rows from 10 to 15 Jun.
            If TRABAJADOR.FechaUltimoMov >= dbl_dato And TRABAJADOR.FechaUltimoMov <= dblfechaFinCorte Then
                dbl_dato = TRABAJADOR.FechaUltimoMov
            End If
            Dim tblAusentismosVigentes As DataTable = TRABAJADOR.GetAusentismos()
            Dim DIAS_FALTA_INJUS As Integer = 0
            If tblAusentismosVigentes Is Nothing = False Then
                Dim strFiltroAusentismos As String = "(fecha_ausentismo>=#" & Format(dbl_dato, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(dblfechaFinCorte, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                Dim rVacacionesVigentes As DataRow() = tblAusentismosVigentes.Select(strFiltroAusentismos)
                DIAS_FALTA_INJUS = rVacacionesVigentes.Length
            End If
            CONCEPTOS.Item("DINCAP").Total = DIAS_FALTA_INJUS

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DIASF, both Cap1 and Total, to the number of gdtFALTAS rows whose cve146 equals the
    ''' worker key. This happens only when PagoVigencia is NO; otherwise DIASF is left untouched.
    ''' Captured Cap1 returns early.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DIAS_FALTA_INJUS As Integer = 0
            If CONCEPTOS.Item("DIASF").Capturado Then
                CONCEPTOS.Item("DIASF").Total = CONCEPTOS.Item("DIASF").Cap1
                Return Nothing
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim dbl_dato As Date
                Dim dblfechaFinCorte As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dbl_dato = PERIODO.FechaCorteInicial
                    dblfechaFinCorte = PERIODO.FechaCorteFinal
                Else
                    dbl_dato = PERIODO.FechaInicial
                    dblfechaFinCorte = PERIODO.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= dbl_dato And TRABAJADOR.FechaUltimoMov <= dblfechaFinCorte Then
                    dbl_dato = TRABAJADOR.FechaUltimoMov
                End If
                Dim filtroFaltas As String = "(cve146='" & TRABAJADOR.Clave.Trim() & "')"
                Dim lstFaltas As DataRow() = gdtFALTAS.Select(filtroFaltas)
                DIAS_FALTA_INJUS = lstFaltas.Length
                ' Example: 8 matching rows give 6 when ClaveTipoNomina is 1, and 8 for any other
                ' type.
                If TRABAJADOR.ClaveTipoNomina.Trim() = "1" And DIAS_FALTA_INJUS > 6 Then
                    DIAS_FALTA_INJUS = 6
                End If
                CONCEPTOS.Item("DIASF").Cap1 = DIAS_FALTA_INJUS
                CONCEPTOS.Item("DIASF").Total = DIAS_FALTA_INJUS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG to worked days less vacation days, and the result is floored at 0. A non-zero or
    ''' captured Cap1 is taken as is. With PagoConfianza on, a worker type other than SA in a
    ''' month-end period of 15 or more days, with more than 15 days worked, is held to 15.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Declared outside Try so the Catch can read the worker key for its message.
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Dias As Integer = 0
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS.Item("DVIG").Cap1 <> 0 Or CONCEPTOS.Item("DVIG").Capturado = True Then
                CONCEPTOS.Item("DVIG").Total = CONCEPTOS.Item("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then
                    If TRABAJADOR.TipoTrabajador.Trim <> "SA" And PERIODO.IsMesFin Then
                        ' Example: 16 days worked, DVAC 3 and a month-end period of 16 days give
                        ' 15 - 3 = 12. With 14 days worked the result is 14 - 3 = 11.
                        If PERIODO.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15 Then
                            CONCEPTOS.Item("DVIG").Total = 15 - CONCEPTOS.Item("DVAC").Total
                        Else
                            CONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS.Item("DVAC").Total
                        End If
                    Else
                        CONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS.Item("DVAC").Total
                    End If
                Else
                    CONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS.Item("DVAC").Total
                End If
            End If
            If CONCEPTOS.Item("DVIG").Total < 0 Then
                CONCEPTOS.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between FechaCorteInicial and
    ''' FechaCorteFinal into DAUS, then subtracts that count from DVIG, floored at 0. It subtracts
    ''' from whatever DVIG holds, so it must run after DVIG is set and only once per calculation. A
    ''' second call would subtract again.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim i_primerdia, i_ultimodia As Date
            Dim iMes As Integer = CInt(PERIODO.FechaCorteFinal.Month.ToString) - 1
            Dim iEjercicio As Integer = PERIODO.FechaCorteFinal.Year.ToString
            If iMes <= 0 Then
                iMes = 12
                iEjercicio = iEjercicio - 1
            End If
            i_primerdia = "23" & "/" & iMes & "/" & iEjercicio
            i_ultimodia = "22" & "/" & PERIODO.FechaCorteFinal.Month.ToString & "/" & PERIODO.FechaCorteFinal.Year.ToString
            Dim tblAusentismosVigentes As DataTable = TRABAJADOR.GetAusentismos()
            Dim DiasAusentismosSAE As Integer = 0
            If tblAusentismosVigentes Is Nothing = False Then
                Dim strFiltroAusentismos As String = "(fecha_ausentismo>=#" & Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                Dim rVacacionesVigentes As DataRow() = tblAusentismosVigentes.Select(strFiltroAusentismos)
                DiasAusentismosSAE = rVacacionesVigentes.Length
            End If
            ' DAUS is replaced by the new count, not added to.
            CONCEPTOS.Item("DAUS").Total = 0
            CONCEPTOS.Item("DAUS").Total = DiasAusentismosSAE
            CONCEPTOS.Item("DVIG").Total -= CONCEPTOS.Item("DAUS").Total
            If CONCEPTOS.Item("DVIG").Total < 0 Then
                CONCEPTOS.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

#End Region

#Region "Subrutinas y modulos generales"

    ''' <summary>
    ''' Rounds the net pay to whole units, books the cents in REDO and adds REDO to DEDU, so PERC
    ''' less DEDU still equals the rounded TOTA. Example: 1234.56 rounds to 1235, REDO is -0.44 and
    ''' DEDU drops by 0.44. Math.Round rounds halves to even by default, so 1234.50 gives 1234 and
    ''' REDO 0.50.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Dim TOTENTERO As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim DEDREDO As Double = .Item("TOTA").Total - TOTENTERO
                DEDREDO = Math.Round(DEDREDO, 2)
                .Item("REDO").Total = DEDREDO
                .Item("TOTA").Total = TOTENTERO
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hands the exempt split of the indemnity items to EXENTOS_INDEMNIZACION_G_ and catches its
    ''' errors here.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Call EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs a whole settlement in a fixed order. Day counts come first, then every perception, the
    ''' indemnity exemptions and the PERC, EXEN and PGR1 totals. Deductions follow, starting with
    ''' tax, then provisions and the final totals. Later steps read items earlier ones wrote, so the
    ''' order carries the rules: p_20A before p_21, p_40B before p_41C, p_32 to p_33 before
    ''' c_EXENTOS_INDEMNIZACION_, and p_45 before d_53.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(
    mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    ByVal mFINIQUITO As CLS_FINIQUITO,
    ByVal LiqPrestamos As Boolean)
        Try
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
            ' The seventh-day count runs only for SEMANAL periods whose TipoNomina is not 6.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
            'PERCEPCIONES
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
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC, EXEN and PGR1 are totalled before the deductions so the tax step can work from
            ' them.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'DEDUCCIONES
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' The subsidy flag comes from the settlement record, not from a parameter of this Sub.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The housing credit deduction here, and 66 below, are skipped when DVIG is 0 or less.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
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
            ' PERC is totalled again, and DEDU with it, after every deduction, adjustment and
            ' provision, before the last two calculations.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
