' Computes a worker's termination settlement: overtime, Sunday premium, vacation, year-end bonus,
' indemnities, savings funds, vouchers, union and housing deductions, day counters and the final
' rounded net. Every method reads and writes one shared CLS_COLLECTION_CONCEPTOS keyed by concept
' code. Each concept carries Cap1/Cap2/Cap3 inputs, a Capturado flag, Total, Exento and Gravado,
' and a captured value always takes precedence over the computed one. Several methods add into
' running totals (PGR1, EXEN, EX44) or subtract from DVIG, so each must run once per calculation
' and in the order ProcesarCalculoFiniquito uses. Limits come from the global gPARAMS02 (UMA or
' minimum daily wage), and each shown routine reports its own exceptions with a MessageBox instead
' of rethrowing.
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Math

Partial Public Class CLS_PM_NF_fin
    Inherits CLS_PM_NF
    Dim OPERACION As String
    ''' <summary>
    ''' Prices overtime concepts 10 and 11 and the special items 17 and 18, and splits 10, 17 and 18
    ''' into exempt and taxable parts. The three items share one exempt limit: 17 may use only what
    ''' 10 left, and 18 only what 10 and 17 left. The taxable share goes into PGR1. The function
    ''' returns nothing; all results live in mCONCEPTOS.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim oTRABAJADOR As CLS_TRABAJADOR
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim Cincuenta As Double
        Dim SalarioBase As Double


        Dim SeManeja As Integer

        Try
            With mCONCEPTOS
                oCONCEPTOS = mCONCEPTOS
                oTRABAJADOR = mTRABAJADOR
                oPERIODO = mPERIODO

                ' Clears the totals this method rebuilds, so a second run does not start from
                ' stale amounts. EX17 and EX18 are not cleared here; they are overwritten only
                ' when their items are captured.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' SeManeja is 1 when item 10's Cap1 is below 9 and 2 otherwise, which doubles the
                ' exempt limit. It is computed once from item 10 and reused for the limits of 17
                ' and 18, even when item 10 is not captured.
                SeManeja = CInt(IIf(.Item("10").Cap1 < 9, 1, 2))
                'Calculos Normales de Horas Extras ordinarias 
                If .Item("10").Capturado Then

                    'Calcula los totales de cada concepto de Horas Extras
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        ' Cap1 is hours paid at double the hourly rate, SueldoDiario / 8. Example:
                        ' SueldoDiario 400 and Cap1 4 give 400 / 8 * 2 * 4 = 400. If Cap1 and Cap2
                        ' are both nonzero, neither branch runs and Total stays 0 from the reset.
                        .Item("10").Total = (oTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        ' Cap2 alone is taken as a ready-made amount with no hours conversion.
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    SalarioBase = CDbl(IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    ' Exempt ceiling, written to Cincuenta: five daily base wages, doubled when
                    ' SeManeja is 2. Example: base 250 and SeManeja 1 give 1250. The base is the
                    ' UMA when Exento_UMA is set, otherwise the minimum wage.
                    Cincuenta = SalarioBase * 5 * SeManeja

                    'Si el Sueldo Diario es más barato o iqual al salario minimo se provoca este calculo.
                    If oTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        ' A worker earning at or below the minimum wage has the whole amount
                        ' exempt, so nothing is added to PGR1 in this branch.
                        .Item("EX10").Total = (.Item("10").Total)
                        .Item("10").Exento = (.Item("10").Total)
                        .Item("10").Gravado = (.Item("10").Total - .Item("10").Exento)
                    Else
                        'CASO CONTRARIO
                        If (.Item("10").Total / 2) <= Cincuenta Then
                            ' Half of the amount is exempt when that half fits under the ceiling.
                            ' Example: Total 400, half 200 ≤ 1250, so Exento 200, Gravado 200 and
                            ' PGR1 grows by 200.
                            .Item("EX10").Total = (.Item("10").Total / 2)
                            .Item("PGR1").Total += CDbl(.Item("10").Total) / 2
                            .Item("10").Exento = (.Item("10").Total / 2)
                            .Item("10").Gravado = (.Item("10").Total - .Item("10").Exento)
                        Else
                            ' The ceiling caps the exempt part, and everything above it becomes
                            ' taxable. Example: Total 3000 with ceiling 1250 gives Exento 1250 and
                            ' PGR1 += 1750.
                            .Item("EX10").Total = (Cincuenta)
                            .Item("PGR1").Total += (.Item("10").Total - Cincuenta)
                            .Item("10").Exento = (Cincuenta)
                            .Item("10").Gravado = (.Item("10").Total - .Item("10").Exento)
                        End If
                    End If
                End If

                If .Item("11").Capturado Then
                    ' Triple-rate hours: SueldoDiario / 8 * 3 * Cap1. Example: 400 / 8 * 3 * 2 =
                    ' 300. This item is fully taxable, and all of it goes to PGR1.
                    .Item("11").Total = (oTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += CDbl(.Item("11").Total)
                    .Item("11").Exento = 0
                    .Item("11").Gravado = (.Item("11").Total - .Item("11").Exento)
                End If

                'Folios Especiales Que no pagan IMSS
                If .Item("17").Capturado Then
                    'Calcula los totales de cada concepto de Horas Extras
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Unlike item 10, the rate here is SueldoDiario * 2 per unit of Cap1, with
                        ' no division by 8. When neither Cap branch applies, Total keeps whatever
                        ' value it already held, because item 17 is not reset above.
                        .Item("17").Total = (oTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1)
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    SalarioBase = CDbl(IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    Cincuenta = SalarioBase * 5 * SeManeja

                    'Si el Sueldo Diario es más barato o iqual al salario minimo se provoca este calculo.
                    If oTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = (.Item("17").Total)
                        .Item("17").Exento = (.Item("17").Total)
                        .Item("17").Gravado = (.Item("17").Total - .Item("17").Exento)
                    Else
                        'CASO CONTRARIO
                        If ((.Item("17").Total / 2) + .Item("EX10").Total) <= Cincuenta Then
                            ' The half of item 17 is exempt only if it fits together with the
                            ' exemption item 10 already used. Example: ceiling 1250, EX10 200,
                            ' Total17 800: 400 + 200 = 600 ≤ 1250, so 400 is exempt.
                            .Item("EX17").Total = (.Item("17").Total / 2)
                            .Item("PGR1").Total += CDbl(.Item("17").Total) / 2
                            .Item("17").Exento = (.Item("17").Total / 2)
                            .Item("17").Gravado = (.Item("17").Total - .Item("17").Exento)
                        Else
                            ' Only the ceiling left after EX10 is exempt. Example: ceiling 1250,
                            ' EX10 1000 and Total17 800 give 250 exempt, and the other 550 is
                            ' added to PGR1.
                            .Item("EX17").Total = (Cincuenta - .Item("EX10").Total)
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = Cincuenta - .Item("EX10").Total
                            .Item("17").Gravado = (.Item("17").Total - .Item("17").Exento)
                        End If
                    End If
                End If

                If .Item("18").Capturado Then
                    'Calcula los totales de cada concepto de Horas Extras
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = (oTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1)
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    SalarioBase = CDbl(IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    Cincuenta = SalarioBase * 5 * SeManeja

                    'Si el Sueldo Diario es más barato o iqual al salario minimo se provoca este calculo.
                    If oTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = (.Item("18").Total)
                        .Item("18").Exento = (.Item("18").Total)
                        .Item("18").Gravado = (.Item("18").Total - .Item("18").Exento)
                    Else
                        'CASO CONTRARIO
                        If ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= Cincuenta Then
                            ' The half of item 18 is exempt only if it fits beside the exemptions
                            ' of both 10 and 17.
                            .Item("EX18").Total = (.Item("18").Total / 2)
                            .Item("PGR1").Total += CDbl(.Item("18").Total) / 2
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = (.Item("18").Total - .Item("18").Exento)
                        Else
                            ' Item 18 receives the ceiling remaining after EX10 and EX17. When
                            ' those already exceed the ceiling, this subtraction goes negative.
                            .Item("EX18").Total = (Cincuenta - .Item("EX10").Total - .Item("EX17").Total)
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = (Cincuenta - .Item("EX10").Total - .Item("EX17").Total)
                            .Item("18").Gravado = (.Item("18").Total - .Item("18").Exento)
                        End If

                        ' Floors EX18 at zero after the subtraction above. .Item("18").Exento and
                        ' Gravado keep the values computed before this check.
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0
                        End If
                    End If
                End If

            End With
        Catch excepcion As Exception
            ' Any failure inside the block shows a message and leaves the concepts partly updated.
            ' The function still returns normally.
            MessageBox.Show("HORAS_EXTRAS_() : " & excepcion.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices the Sunday premium, concept 19, as days × SueldoDiario × gPARAMS02.PrimaDominical. It
    ''' exempts up to one UMA or minimum wage per day and sends the excess to PGR1. Cap2 takes
    ''' precedence over Cap1. Only the Cap1 path applies the exclusion rules by worker type,
    ''' department, position and rest day.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oPERIODO As CLS_PERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS

            Dim Media_Dominical, Dominical_Exento As Double

            With oCONCEPTOS
                ' Runs when any input exists. If both Cap1 and Cap2 are zero, the Capturado flag
                ' alone lets the block run, but neither inner branch computes anything.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                    If .Item("19").Cap2 <> 0 Then

                        ' Example: Cap2 2 days, SueldoDiario 400 and PrimaDominical 0.25 give
                        ' Total 200.
                        .Item("19").Total = (.Item("19").Cap2 * oTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
                        Media_Dominical = CDbl(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                        ' The exempt cap is one base wage per Sunday counted. Example: base 250 ×
                        ' 2 = 500, and Total 200 is not above it, so all 200 is exempt.
                        If .Item("19").Total > (Media_Dominical * .Item("19").Cap2) Then
                            .Item("EX19").Total = Media_Dominical * .Item("19").Cap2
                            .Item("PGR1").Total += (.Item("19").Total - (Media_Dominical * .Item("19").Cap2))

                            .Item("19").Exento = (Media_Dominical * .Item("19").Cap2)
                            .Item("19").Gravado = (.Item("19").Total - .Item("19").Exento)
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = (.Item("19").Total - .Item("19").Exento)
                        End If

                    ' The Cap1 path first checks the exclusion lists with InStr, which tests for
                    ' substring containment within the configured text and not for an exact match.
                    ' For a matching worker it clears Capturado and exits without touching Total.
                    ElseIf .Item("19").Cap1 <> 0 Then

                        'MODIFICACION PARA QUE NO PAGUE 
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, oTRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, oTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, oTRABAJADOR.ClavePuesto.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        ElseIf oTRABAJADOR.Descanso1.Trim = "DOMINGO" Or oTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' Same computation as the Cap2 branch, with Cap1 as the day count.
                        ' Example: Cap1 3, SueldoDiario 400 and premium 0.25 give 300, compared
                        ' against 3 × base.
                        .Item("19").Total = (.Item("19").Cap1 * oTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
                        Media_Dominical = CDbl(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        If .Item("19").Total > Media_Dominical * .Item("19").Cap1 Then
                            .Item("EX19").Total = Media_Dominical * .Item("19").Cap1
                            .Item("PGR1").Total += (.Item("19").Total - Media_Dominical * .Item("19").Cap1)

                            .Item("19").Exento = (Media_Dominical * .Item("19").Cap1)
                            .Item("19").Gravado = (.Item("19").Total - .Item("19").Exento)
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = (.Item("19").Total - .Item("19").Exento)
                        End If
                    End If
                End If
            End With

        Catch excepcion As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & excepcion.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes proportional vacation pay, concept 20A, in days and money. It then publishes the
    ''' day count in DVAC and, when concept 21 has no input of its own, in 21.Cap1. That makes a
    ''' later vacation-premium step treat 21 as captured and base it on these days. The settlement
    ''' key on mFINIQUITO selects one of two day formulas.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO) As Object

        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Dim Dias As Integer

        Try
            With oCONCEPTOS

                Dim Anos As Date, Diferencia As Integer

                If .Item("20A").Capturado Then
                    ' A captured Cap1 is days at SueldoDiario, otherwise Cap2 is a direct amount.
                    ' Vacation pay is fully taxable in every path.
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * oTRABAJADOR.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else

                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        Dim Anterior As Double = 0

                        ' Accrual starts at the date fnUltimoAniversario returns for the hire
                        ' date. If that date falls after the termination date, it moves back one
                        ' year so the counted span never goes negative.
                        Anos = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                        If mFINIQUITO.FechaBaja < Anos Then
                            Anos = DateAdd(DateInterval.Year, -1, Anos)
                        End If

                        ' The day count is inclusive of both ends. Example: anniversary 1 Mar and
                        ' termination 12 May give 72 + 1 = 73 days.
                        Diferencia = DateDiff(DateInterval.Day, Anos, mFINIQUITO.FechaBaja) + 1

                        Dim CantVacas, CantVa As Double
                        Dim VacacionD As Double
                        ' Daily accrual rate is the annual vacation entitlement divided by 365.
                        ' Example: 12 days / 365 × 73 = 2.4 days.
                        CantVacas = oTRABAJADOR.PrestacionVacaciones / 365
                        CantVa = Diferencia

                        ' Anterior is always 0 here, so the amount is accrued days × SueldoDiario.
                        ' Example: 2.4 × 400 = 960.
                        VacacionD = (Anterior + (CantVacas * CantVa)) * oTRABAJADOR.SueldoDiario
                        Dim Prima_Vacacional As Double = (VacacionD + .Item("20A").Total) * (oTRABAJADOR.PrestacionPrimaVacacional / 100)

                        ' Cap1 stores the accrued days, not money. The code after this branch
                        ' copies it into DVAC and possibly into 21.Cap1.
                        .Item("20A").Cap1 = (Anterior + (CantVacas * CantVa))
                        .Item("20A").Total = (VacacionD)

                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        'El cálculo de los días para las vacaciones es diferente
                        Diferencia = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' For settlement key F09, integer division turns the total service days
                        ' into whole years. Example: 800 days \ 365 = 2. The Truncate call leaves
                        ' an Integer unchanged.
                        Dias = Diferencia \ 365
                        Dias = Convert.ToInt32(System.Decimal.Truncate(Dias))
                        ' At least one year is used, so service shorter than 365 days still looks
                        ' up the first tier.
                        Dias = IIf(Dias <= 0, 1, Dias)

                        Dim CantVacas As Double
                        CantVacas = 0
                        Dim tbFactores As System.Data.DataTable
                        'Forzamos que sea la compañía de mod
                        tbFactores = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Dias)
                        ' Vacation days come from the first row the factor query returns, in
                        ' column VACACIONES_DIF, with DBNull read as 0. If the query returns
                        ' Nothing, CantVacas stays 0, and both the days and the amount become 0.
                        If Not tbFactores Is Nothing Then
                            ' If a table comes back with no rows, Rows(0) throws. The Catch below
                            ' then reports it, and 20A keeps its earlier values.
                            Dim Row As System.Data.DataRow = tbFactores.Rows(0)
                            CantVacas = IIf(Not IsDBNull(Row("VACACIONES_DIF")), Row("VACACIONES_DIF"), 0)
                        End If


                        .Item("20A").Cap1 = CantVacas
                        .Item("20A").Total = CantVacas * oTRABAJADOR.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If

                End If

                'Me va a servir para la Prima sobre vacaciones
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1

                ' With DVAC now set from 20A.Cap1, concept 21 is marked captured with these days
                ' only when it has no Cap3, no Cap1 and no capture flag. Input entered for 21 is
                ' therefore never overwritten.
                If .Item("21").Cap3 = 0 And Not .Item("21").Capturado Then
                    'En lugar de que dependa de Prima vacacional
                    'que tome los días y se calcule.
                    If .Item("21").Cap1 = 0 And Not .Item("21").Capturado Then
                        'Para el calculo de días de vacaciones tomamos todos los días calculados
                        'de calculo de días de vacaciones (Saldos, proporcionales, tomados)
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Settles the pending vacation balance, concept 20B, as balance days × SueldoDiario, fully
    ''' taxable. The balance comes from Cap1 when captured. Otherwise it comes from the first row
    ''' for the worker in gdtVACACIONESSALDOS, but only when PagaVac is exactly "SI".
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO) As Object
        Try
            With mCONCEPTOS
                Dim rgKardex As System.Data.DataRow()
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oFINIQUITO As FINIQUITOS.CLS_FINIQUITO = mFINIQUITO

                Dim Saldos As Integer = 0
                Dim Prestacion As Integer = 0
                Dim Duracion As Integer = 0

                If .Item("20B").Capturado Then
                    ' On a captured value, Prestacion and Duracion remain 0. The assignments below
                    ' therefore reset Cap2 and Cap3 to 0.
                    Saldos = .Item("20B").Cap1
                Else
                    If oFINIQUITO.PagaVac = "SI" Then
                        ' Only the first matching row is used. SALDO, PRESTACION and DURACION are
                        ' converted implicitly to Integer, so fractional balances are rounded to
                        ' whole days.
                        rgKardex = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & oFINIQUITO.ClaveTrabajador & "'")
                        If rgKardex.Length > 0 Then
                            Saldos = rgKardex(0).Item("SALDO")
                            Prestacion = rgKardex(0).Item("PRESTACION")
                            Duracion = rgKardex(0).Item("DURACION")
                            .Item("20B").Cap1 = Saldos
                            .Item("20B").Cap2 = Prestacion
                            .Item("20B").Cap3 = Duracion
                        End If
                    End If
                End If

                ' Writes back the values used, so Cap1 always matches the days the Total was
                ' priced on. With no kardex row and no capture, all three become 0.
                .Item("20B").Cap1 = Saldos
                .Item("20B").Cap2 = Prestacion
                .Item("20B").Cap3 = Duracion

                ' Example: balance 6 days × SueldoDiario 400 = 2400, all of it in Gravado.
                .Item("20B").Total = Saldos * (oTRABAJADOR.SueldoDiario)
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Dispatches the vacation premium, concept 21. A capture flag or a nonzero Cap3 selects the
    ''' captured routine, with Cap2 first set from the worker's f_pvaca. Otherwise the proportional
    ''' routine runs. p_20A_VacacionesProporcion can switch this choice by setting 21.Capturado.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            With oCONCEPTOS

                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    ' Cap2 is loaded before the captured routine is called, so that routine reads
                    ' the worker's f_pvaca value from Cap2.
                    .Item("21").Cap2 = oTRABAJADOR.f_pvaca
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(oTRABAJADOR, oPERIODO, oCONCEPTOS, oCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(oTRABAJADOR, oPERIODO, oCONCEPTOS, oCONCEPTOSANUALES)
                End If
            End With
        Catch excepcion As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & excepcion.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes the proportional year-end bonus, concept 30, from days worked in the termination
    ''' year less absences and incapacities. It then splits the bonus against an annual exemption of
    ''' 30 base wages, reduced by the exemption already used this year, which it reads from mANUALES
    ''' EX30.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO) As Object

        Try
            Dim Fecha As Date, Dias, CantAg As Integer
            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
                Dim oPERIODO As CLS_PERIODO = mPERIODO

                If .Item("30").Capturado Then
                    ' Here both Cap1 and Cap2 are treated as amounts, unlike other concepts where
                    ' Cap1 counts days.
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If

                Else

                    ' The start is January 1 of the year of FechaBaja.
                    Fecha = DateSerial(mFINIQUITO.FechaBaja.Year, 1, 1)
                    ' The counting window runs from 1 January of the termination year, or from the
                    ' hire date if that is later, to the termination date.
                    If mFINIQUITO.FechaIngreso >= Fecha Then
                        Fecha = mFINIQUITO.FechaIngreso
                    End If

                    Dim Ausentismos As System.Data.DataTable, ReglasWHERE As String
                    Dim rgKardex As System.Data.DataRow()
                    Dim Ausencias As Integer = 0, Incapacidades As Integer = 0

                    Ausentismos = oTRABAJADOR.GetAusentismos

                    If Not Ausentismos Is Nothing Then
                        ' Counts absences of types F, P, X and S inside the window, one per row.
                        ' The dates go inside #…# in MM/dd/yyyy form, as DataTable filter
                        ' expressions require for date literals.
                        ReglasWHERE = "(fecha_ausentismo>=#" & Format(Fecha, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        rgKardex = Ausentismos.Select(ReglasWHERE)
                        Ausencias = rgKardex.Length
                    End If
                    If Not gdtINCAPACIDADES Is Nothing Then
                        ' Incapacities come from the global gdtINCAPACIDADES table for this
                        ' worker, filtered with dates written as dd/MM/yyyy text. Each matching
                        ' row subtracts one day.
                        ReglasWHERE = "(CLAVE_TRABAJADOR = '" & oTRABAJADOR.Clave & "') and (fecha>='" & Format(Fecha, "dd/MM/yyyy") & "' and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"
                        rgKardex = gdtINCAPACIDADES.Select(ReglasWHERE)
                        Incapacidades = rgKardex.Length
                    End If

                    ' Inclusive day count minus absence and incapacity rows. Example: 1 Jan to 31
                    ' Mar in a non-leap year is 90 days; with 2 absences it becomes 88.
                    Dias = DateDiff(DateInterval.Day, Fecha, mFINIQUITO.FechaBaja) + 1
                    Dias -= (Ausencias + Incapacidades)

                    Dim CantAguis As Double
                    Dim AguinaldoD As Double

                    ' Bonus days accrue at PrestacionAguinaldo / 365 per day worked. Example: 15 /
                    ' 365 × 88 ≈ 3.616 days, × SueldoDiario 400 ≈ 1446.58.
                    CantAguis = oTRABAJADOR.PrestacionAguinaldo / 365
                    CantAg = Dias

                    AguinaldoD = CantAguis * CantAg * (oTRABAJADOR.SueldoDiario)
                    .Item("30").Cap1 = (CantAguis * CantAg)
                    .Item("30").Total = (AguinaldoD)

                End If

                Dim Exento30 As Double

                ' Annual exemption: 30 times the UMA or the minimum wage, minus the EX30 already
                ' accumulated this year, floored at 0. Example: base 100 gives 3000, and with 1000
                ' already used the exemption is 2000.
                Exento30 = CDbl(IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30))
                Exento30 -= mANUALES.Item("EX30").AcumuladoAnual
                Exento30 = IIf(Exento30 < 0, 0, Exento30)

                ' The bonus is above the remaining exemption, so exactly that exemption is exempt
                ' and the rest is taxable. A Total exactly equal to a positive Exento30 matches
                ' none of the three branches, so EX30, Exento and Gravado keep their previous
                ' values.
                If .Item("30").Total > Exento30 And Exento30 > 0 Then
                    .Item("EX30").Total = (Exento30)
                    .Item("30").Exento = (Exento30)
                    .Item("30").Gravado = (.Item("30").Total - .Item("30").Exento)
                ' The bonus is below the remaining exemption, so the whole bonus is exempt.
                ElseIf .Item("30").Total < Exento30 And Exento30 > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = (.Item("30").Total)
                    .Item("30").Gravado = (.Item("30").Total - .Item("30").Exento)
                ElseIf Exento30 = 0 Then
                    ' The annual exemption is exhausted, so the whole bonus becomes taxable.
                    .Item("EX30").Total = (0)
                    .Item("30").Exento = (0)
                    .Item("30").Gravado = (.Item("30").Total - .Item("30").Exento)
                End If

            End With


        Catch excepcion As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & excepcion.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the indemnity, concept 32, in days (Cap1) and money (Total). A capture takes precedence
    ''' over the termination record. On the record the order is: a fixed amount, then months counted
    ''' as 30 days each, then days. With none of them set, 32 keeps its earlier values. Exempt and
    ''' taxable parts are not set here.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO) As Object

        Try
            With mCONCEPTOS
                If .Item("32").Capturado Then
                    ' Captured Cap1 is days at SueldoDiario, otherwise Cap2 is an amount,
                    ' otherwise the result is zero.
                    If .Item("32").Cap1 <> 0 Then
                        .Item("32").Total = .Item("32").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("32").Cap2 <> 0 Then
                        .Item("32").Total = .Item("32").Cap2
                    Else
                        .Item("32").Total = 0
                    End If
                Else
                    If mFINIQUITO.IndemnizacionMonto <> 0 Then
                        ' A fixed amount is converted back to equivalent days for Cap1. Example:
                        ' 12000 / 400 = 30 days.
                        .Item("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                        .Item("32").Total = mFINIQUITO.IndemnizacionMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months are counted as 30 days. Example: 3 months give Cap1 90 and Total
                        ' 90 × 400 = 36000.
                        .Item("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Item("32").Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                        .Item("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    End If
                End If
            End With
        Catch excepcion As Exception
            MessageBox.Show("p_32_GRATIFICACION_RETIRO_ : " & excepcion.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes concept 32A in days and money, fully taxable at this stage. Uncaptured amounts are
    ''' produced only for settlement key F03 or when the worker's Antiguedad is at least 15. When
    ''' both hold, the second block recomputes the same value. In any other case, Total keeps its
    ''' earlier value.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
          ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO) As Object
        Try

            Dim UmaOSM As Double

            With mCONCEPTOS

                UmaOSM = IIf(.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                If .Item("32A").Capturado Then
                    If .Item("32A").Cap1 <> 0 Then
                        ' Captured Cap1 is days at SueldoDiario, otherwise Cap2 is an amount,
                        ' otherwise zero.
                        .Item("32A").Total = (mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1)
                    ElseIf .Item("32A").Cap2 <> 0 Then
                        .Item("32A").Total = .Item("32A").Cap2
                    Else
                        .Item("32A").Total = 0
                    End If
                Else

                    If mFINIQUITO.ClaveFiniquito = "F03" Then

                        Dim tmp As Double = mFINIQUITO.AntiguedadDias
                        tmp /= 365
                        ' Service years are rounded up when the fractional part reaches 0.49, and
                        ' otherwise kept with their fraction. Example: 1650 days / 365 ≈ 4.52
                        ' becomes 5, while 2000 / 365 ≈ 5.479 stays 5.479.
                        If (tmp - Decimal.Truncate(tmp)) >= 0.49 Then
                            tmp = Decimal.Truncate(tmp) + 1
                        Else
                            tmp = mFINIQUITO.AntiguedadDias / 365
                        End If

                        ' Cap1 holds the rounded years times Antiguedad × 365, and Total prices
                        ' those units at SueldoDiario.
                        .Item("32A").Cap1 = tmp * (mTRABAJADOR.Antiguedad * 365)
                        .Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                    End If

                    ' A second condition that is independent of the settlement key. It applies the
                    ' same rounding and formula, and for an F03 worker it overwrites the values
                    ' just computed.
                    If mTRABAJADOR.Antiguedad >= 15 Then

                        Dim tmp As Double = mFINIQUITO.AntiguedadDias
                        tmp /= 365
                        If (tmp - Decimal.Truncate(tmp)) >= 0.49 Then
                            tmp = Decimal.Truncate(tmp) + 1
                        Else
                            tmp = mFINIQUITO.AntiguedadDias / 365
                        End If

                        .Item("32A").Cap1 = (tmp * (mTRABAJADOR.Antiguedad * 365))
                        .Item("32A").Total = (mTRABAJADOR.SueldoDiario * .Item("32A").Cap1)

                    End If
                End If
                ' Exento is always zeroed here, so the full 32A amount is taxable. Any exemption
                ' for indemnities is applied later by c_EXENTOS_INDEMNIZACION_ in the process.
                .Item("32A").Exento = (0)
                .Item("32A").Gravado = .Item("32A").Total - .Item("32A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 32B is only ever captured: Total becomes Cap1. Without a capture, Total is left as
    ''' it was.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch excepcion As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & excepcion.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices the seniority premium, concept 33. The daily rate is capped at twice the base wage
    ''' (UMA when AplicaUma is "SI", otherwise the minimum wage). A capture gives days or an amount.
    ''' Otherwise the termination record's PrimaAntiguedad is used, multiplied by the worker's
    ''' Antiguedad. Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO) As Object
        Try
            Dim UmaOSM As Double
            UmaOSM = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS
                If .Item("33").Capturado Then
                    If .Item("33").Cap1 <> 0 Then

                        ' The cap applies only when SueldoDiario is strictly above 2 × UmaOSM. At
                        ' exactly the cap, SueldoDiario is used, and it equals the cap anyway.
                        If mTRABAJADOR.SueldoDiario > (UmaOSM * 2) Then
                            .Item("33").Total = .Item("33").Cap1 * (UmaOSM * 2)
                        Else
                            .Item("33").Total = .Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Item("33").Cap2 <> 0 Then
                        .Item("33").Total = .Item("33").Cap2
                    Else
                        .Item("33").Total = 0
                    End If
                Else
                    If mTRABAJADOR.SueldoDiario > (UmaOSM * 2) Then
                        .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Example: UmaOSM 100 and SueldoDiario 400 > 200 give a rate of 200. With
                        ' PrimaAntiguedad 12 and Antiguedad 5, Total = 200 × 12 × 5 = 12000, while
                        ' Cap1 records only the 12.
                        .Item("33").Total = (UmaOSM * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad)
                    Else
                        .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad)
                    End If
                End If
            End With
        Catch excepcion As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & excepcion.Message)
        End Try

    End Function
    ''' <summary>
    ''' Punctuality bonus 40B: a capture sets Total to Cap1. The Total, captured or left from
    ''' earlier, is then added to PGR1 and made fully taxable. A second call would add the same
    ''' amount to PGR1 again.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If

                ' Adds to PGR1 even when 40B was not captured, so a Total set by an earlier step,
                ' such as p_41C_PREMIO_ASISTENCIA_CC_FIN_, is counted here as well.
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = (0)
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With
        Catch excepcion As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & excepcion.Message)
        End Try
    End Function
    ''' <summary>
    ''' Attendance bonus 41A: a captured Cap2 amount takes precedence over Cap1. The result is
    ''' mirrored into 53E, and the Total is added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    ' 53E receives the captured bonus only when 41A is captured. Otherwise 53E
                    ' keeps its previous value.
                    .Item("53E").Total = .Item("41A").Total
                End If

                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = (0)
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Bonus 41C: a capture prices Cap1 days at SueldoDiario and copies that amount, fully taxable,
    ''' into 40B. Only 41C itself is added to PGR1 here. 40B is counted only if
    ''' p_40B_PREMIO_PUNTUALIDAD_A_FIN_ runs afterwards.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("41C").Capturado Then
                    ' Example: Cap1 2 days × SueldoDiario 400 = 800 for both 41C and 40B.
                    .Item("41C").Total = (.Item("41C").Cap1 * oTRABAJADOR.SueldoDiario)
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = (0)
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If

                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = (0)
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With
        Catch excepcion As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & excepcion.Message)
        End Try
    End Function
    ''' <summary>
    ''' Settles the worker's savings-fund share, concept 44, as fully exempt. It then assigns EX44
    ''' (replacing its previous value) to that exemption. It must run before
    ''' p_44A_LiquidacionFondoAhorroEmpresa, which adds onto EX44.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("44")
            If oCONCEPTO.Capturado Then
                ' A capture takes the first nonzero of Cap1, Cap2 and Cap3 as the amount, and zero
                ' if all are zero.
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If

                oCONCEPTO.Exento = oCONCEPTO.Total

                mCONCEPTOS.Item("EX44").Total = oCONCEPTO.Exento
            Else

                ' The fund balance comes from saldo 54 when it exists. Without it, Total and
                ' Exento keep their prior values, and this period's contribution is still added on
                ' top.
                If Not mSALDOS.Item("54") Is Nothing Then
                    oCONCEPTO.Total = mSALDOS.Item("54").Saldo
                    oCONCEPTO.Exento = mSALDOS.Item("54").Saldo
                End If
                ' Adds this period's fund contribution, concept 42 computed earlier in the
                ' process, to both the amount and its exemption. Example: saldo 5000 and 42 = 250
                ' give 5250 exempt.
                oCONCEPTO.Total += mCONCEPTOS.Item("42").Total
                oCONCEPTO.Exento += mCONCEPTOS.Item("42").Total

                'Para proyectarse:
                mCONCEPTOS.Item("EX44").Total = oCONCEPTO.Exento
            End If

        Catch excepcion As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & excepcion.Message)
        End Try
    End Function
    ''' <summary>
    ''' Settles the company's savings-fund share, concept 44A, the same way as p_44 but from saldo
    ''' 54A. Its exemption is added to EX44, so EX44 ends as the exemption from 44 plus the
    ''' exemption from 44A only when p_44 ran first.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("44A")
            If oCONCEPTO.Capturado Then
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
                oCONCEPTO.Exento = oCONCEPTO.Total
                ' Uses += so the worker share already in EX44 is kept. Example: 5250 from 44 plus
                ' 5250 from 44A gives EX44 10500.
                mCONCEPTOS.Item("EX44").Total += oCONCEPTO.Exento
            Else
                If Not mSALDOS.Item("54A") Is Nothing Then
                    oCONCEPTO.Total = mSALDOS.Item("54A").Saldo
                    oCONCEPTO.Exento = mSALDOS.Item("54A").Saldo
                End If
                oCONCEPTO.Total += mCONCEPTOS.Item("42").Total
                ' Like the worker share, the company share also adds concept 42's Total, so the
                ' same period contribution appears in both.
                oCONCEPTO.Exento += mCONCEPTOS.Item("42").Total

                'Para proyectarse:
                mCONCEPTOS.Item("EX44").Total += oCONCEPTO.Exento
            End If

        Catch excepcion As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & excepcion.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices grocery vouchers, concept 45, as a percentage of SueldoDiario × days. Days are taken
    ''' from DNOM or DVIG, plus SEPD and DPEND. The exempt part is limited by one base wage per day,
    ''' counting what was already paid this month. The exempt part goes to EX49, EXEN and the Exento
    ''' of concept 49, and the taxable excess goes to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oANUALES As CLS_COLLECTION_CONCEPTOS


        Dim Cuarenta, Sb, SemanasMes As Double
        Dim Dias As Integer
        Dim Vales As Double
        Dim DiasDelMes As Integer
        Dim Ex49 As Double

        Dim StrCadena As String

        Try

            oPERIODO = mPERIODO
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oANUALES = mANUALES

            Dim Acumulado As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(oTRABAJADOR.Clave.Trim, oPERIODO.Ejercicio, oPERIODO.MesAcumula)
            Acumulado += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(oTRABAJADOR.Clave.Trim, oPERIODO.Ejercicio, oPERIODO.MesAcumula)


            With oCONCEPTOS
                ' DNOM wins when both counters are nonzero. When both are zero, Dias stays at its
                ' Integer default of 0.
                If (.Item("DVIG").Total <> 0) And .Item("DNOM").Total = 0 Then
                    Dias = .Item("DVIG").Total
                ElseIf (.Item("DVIG").Total) = 0 And (.Item("DNOM").Total <> 0) Then
                    Dias = .Item("DNOM").Total
                ElseIf (.Item("DVIG").Total <> 0) And (.Item("DNOM").Total <> 0) Then
                    Dias = .Item("DNOM").Total
                End If

                ' SEPD and DPEND are added and the result is stored in an Integer, so fractional
                ' day counts are rounded.
                Dias += .Item("SEPD").Total + .Item("DPEND").Total

                'El Exento confirmado mes con mes
                Sb = CDbl(IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                Cuarenta = (Sb * 30)

                ' The monthly ceiling of 30 base wages, prorated by days, reduces to base × Dias.
                ' Example: base 100 and 15 days give 1500.
                Cuarenta = (Cuarenta / 30) * Dias


                'Vales despensa caja
                Vales = 0
                .Item("45").Total = Vales
                If .Item("45").Capturado Then
                    Vales = .Item("45").Cap1
                Else

                    Dim Porcentaje As Double
                    ' Worker types starting with "S" use gPARAMS02.ValesDespensaSp. All others use
                    ' ValesDespensaCp.
                    If Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        Porcentaje = gPARAMS02.ValesDespensaSp
                    Else
                        Porcentaje = gPARAMS02.ValesDespensaCp
                    End If
                    ' Example: SueldoDiario 400 × 15 days × 0.10 = 600.
                    Vales = (oTRABAJADOR.SueldoDiario * Dias) * Porcentaje

                End If


                'Calculo del Excento
                .Item("45").Total = Vales
                ' The exemption split runs only for a nonzero voucher amount with Cap2 zero.
                ' Otherwise EX49, EXEN and PGR1 are left untouched.
                If (Vales <> 0) And (.Item("45").Cap2 = 0) Then
                    If Cuarenta > 0 Then
                        If Vales + oANUALES.Item("45").AcumuladoMensual > Cuarenta Then
                            'Cambio para Valles de Despensa
                            Vales = Cuarenta
                        End If
                    End If


                    If Vales - Decimal.Truncate(Vales) > 0.5 Then
                        Vales = Decimal.Truncate(Vales) + 1
                    Else
                        Vales = Decimal.Truncate(Vales)
                    End If

                    ' Exempt is the whole Total while Total plus the amount accumulated this month
                    ' stays within the ceiling, and the ceiling itself otherwise. Example: 600 +
                    ' 500 = 1100 ≤ 1500, so Ex49 = 600.
                    Ex49 = CDbl(IIf(.Item("45").Total + oANUALES.Item("45").AcumuladoMensual <= Cuarenta, .Item("45").Total, Cuarenta))
                    .Item("EX49").Total = Ex49
                    .Item("EXEN").Total += .Item("EX49").Total
                    ' The taxable excess is Total minus Ex49. In the example above, 600 − 600 = 0
                    ' is added to PGR1.
                    .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)
                    .Item("49").Exento = Ex49
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                End If
            End With
        Catch excepcion As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " & oTRABAJADOR.Clave.Trim & "): " & excepcion.Message)
        End Try

    End Function
    ''' <summary>
    ''' Voucher complement 45A exists only when captured: Cap2 as an amount, or Cap1 as a monthly
    ''' amount prorated by days processed and capped at 30 base wages rounded to a whole number. The
    ''' result is added to PGR1 and is fully taxable. Without a capture it stays 0.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim oPERIODO As CLS_PERIODO = mPERIODO

                ' Resets the total, so an uncaptured 45A contributes 0 to PGR1 below.
                .Item("45A").Total = 0

                oTRABAJADOR.LoadKardexBasico()

                Dim Sdi As Double = DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
                Dim DiasProcesados As Double
                Dim DiasProcesadosMes As Double
                Dim TotalDias As Double

                ' Days processed in this calculation: worked, vacation, seventh-day and pending
                ' days, minus absences, plus the DIASO days.
                DiasProcesados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DiasProcesados -= .Item("DAUS").Total
                DiasProcesados += .Item("DIASO").Total

                DiasProcesadosMes = oANUALES.Item("DVIG").AcumuladoMensual + oANUALES.Item("DVAC").AcumuladoMensual + oANUALES.Item("SEPD").AcumuladoMensual + oANUALES.Item("DPEND").AcumuladoMensual
                DiasProcesadosMes -= oANUALES.Item("DAUS").AcumuladoMensual
                DiasProcesadosMes += oANUALES.Item("DIASO").AcumuladoMensual


                TotalDias = DiasProcesados + DiasProcesadosMes


                Dim UMa As Double = CDbl(IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                Dim TopeUMA As Double = UMa * 30
                ' Ceiling is UMA or minimum wage × 30, rounded with Math.Round's default to-even
                ' mode. Example: 103.74 × 30 = 3112.2 becomes 3112.
                TopeUMA = Math.Round(TopeUMA, 0)
                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Example: Cap1 3000 / 30 × 10 days = 1000, below a 3112 ceiling, so Total
                        ' is 1000.
                        .Item("45A").Total = ((.Item("45A").Cap1) / 30) * DiasProcesados
                        If .Item("45A").Total > TopeUMA Then
                            .Item("45A").Total = TopeUMA
                        End If
                    End If
                Else
                    'AQUÍ NO PASA NINGÚN CÁLCULO
                End If

                ' Added to PGR1 in every case. For an uncaptured 45A the value added is the 0 from
                ' the reset.
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = (0)
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With
        Catch excepcion As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & excepcion.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings-bank settlement 49Y: captured Cap1, otherwise saldo 64 when present. Without either,
    ''' Total keeps its prior value. No exempt or taxable split is made here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS
                Dim orecCONCEPTO As CLS_CONCEPTO = .Item("49Y")
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If orecCONCEPTO.Capturado Then
                    orecCONCEPTO.Total = (orecCONCEPTO.Cap1)
                Else
                    If Not mSALDOS.Item("64") Is Nothing Then
                        orecCONCEPTO.Total = (mSALDOS.Item("64").Saldo)
                    End If

                End If
            End With
        Catch excepcion As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & excepcion.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings-bank interest 49Z is only ever captured. Without a capture, Total is left unchanged.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS
                Dim orecCONCEPTO As CLS_CONCEPTO = .Item("49Z")
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If orecCONCEPTO.Capturado Then
                    orecCONCEPTO.Total = orecCONCEPTO.Cap1
                End If

            End With
        Catch excepcion As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & excepcion.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overridable entry point for the settlement income-tax step. It delegates entirely to
    ''' CalculaISRFiniquitoIncisoC, passing AplicaPagoSubs from the termination record.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal AplicaPagoSubs As Boolean) As Object
        Try

            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch excepcion As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & excepcion.Message)
        End Try
    End Function
    ''' <summary>
    ''' Voucher deduction 53: the captured Cap1, otherwise concept 45's Total floored at zero, so a
    ''' negative 45 never produces a negative deduction.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    'El concepto de 45 nunca puede ser negativo
                    If .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If
                End If
            End With
        Catch excepcion As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & excepcion.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the savings fund to the worker, concept 54B. A capture takes the first nonzero Cap.
    ''' Otherwise it is both fund balances plus twice this period's contribution 42, less what 54B
    ''' already returned this year.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            Dim orecCONCEPTO As CLS_CONCEPTO
            ' The annual accumulation is read before the branches and is subtracted only in the
            ' computed path.
            Dim AcumuladoAnual As Double = mANUALES.Item("54B").AcumuladoAnual

            With mCONCEPTOS
                orecCONCEPTO = .Item("54B")
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If orecCONCEPTO.Capturado Then
                    If orecCONCEPTO.Cap1 <> 0 Then
                        orecCONCEPTO.Total = orecCONCEPTO.Cap1
                    ElseIf orecCONCEPTO.Cap2 <> 0 Then
                        orecCONCEPTO.Total = orecCONCEPTO.Cap2
                    ElseIf orecCONCEPTO.Cap3 <> 0 Then
                        orecCONCEPTO.Total = orecCONCEPTO.Cap3
                    Else
                        orecCONCEPTO.Total = 0
                    End If
                Else
                    If Not mSALDOS.Item("54") Is Nothing Then
                        ' Example: saldo 54 of 5000, saldo 54A of 5000 and 42 of 250 give 10500.
                        ' With 2000 already returned this year, Total is 8500. The calculation
                        ' runs only when saldo 54 exists.
                        orecCONCEPTO.Total = _
                            mSALDOS.Item("54").Saldo + _
                            mSALDOS.Item("54A").Saldo + _
                            oCONCEPTOS.Item("42").Total * 2 - AcumuladoAnual
                    End If


                End If
            End With
        Catch excepcion As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & excepcion.Message)
        End Try
    End Function
    ''' <summary>
    ''' Union dues 58: the captured Cap1, otherwise computed only for workers with DVIG nonzero and
    ''' CategoriaFactor "S". Such workers pay the fixed CuotaSindicalMonto when it is configured, or
    ''' 3% of SueldoDiario per effective day otherwise. All other workers end at 0.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oANUALES As CLS_COLLECTION_CONCEPTOS
        Dim BaseCuotaSindic As Double

        Try

            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            oTRABAJADOR = mTRABAJADOR
            oANUALES = mANUALES

            BaseCuotaSindic = CDbl(IIf(oCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

            With oCONCEPTOS
                ' Resets first, so a worker who does not qualify ends with 0 and not a stale
                ' amount.
                .Item("58").Total = (0)
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else

                    If Not .Item("DVIG").Total = 0 Then

                        If oTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        Else
                            If oTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                ' Effective days are DVIG + DPEND − DAUS. Example: 400 × 0.03 = 12
                                ' per day × 10 days = 120.
                                Dim diastotales As Double = .Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total
                                .Item("58").Total = (oTRABAJADOR.SueldoDiario * 0.03) * diastotales
                            End If
                        End If

                    End If
                End If
            End With
        Catch excepcion As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & excepcion.Message)
        End Try
    End Function
    ''' <summary>
    ''' Life-insurance deduction 58A, only for company keys "009" or "012", CategoriaFactor "S" and
    ''' at least one payroll day. It tops the monthly total up to 69 unless captured.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oANUALES As CLS_COLLECTION_CONCEPTOS

        Try
            oCONCEPTOS = mCONCEPTOS
            oANUALES = mANUALES
            oPERIODO = mPERIODO
            oTRABAJADOR = mTRABAJADOR
            'SINDICATO CROC 8 Y 12
            'SEGUROS CROC
            'SE CALCULA A MES VENCIDO, YA QUE EL SEGURO CORRESPONDE AL MES INMEDIATO ANTERIOR
            'Vida $69.00 - SEGURO DE VIDA CROC
            With oCONCEPTOS

                If oTRABAJADOR.ClaveCompania.Trim = "009" Or oTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If oTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else

                            ' Charges only the amount missing to reach 69 this month. Example: 40
                            ' already taken gives 29. At 69 or more, Total is left unchanged and
                            ' is not zeroed.
                            If oANUALES.Item("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - oANUALES.Item("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End With
        Catch excepcion As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & excepcion.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction 58B, with the same eligibility as 58A. It tops the monthly total up to 5 unless
    ''' captured.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oANUALES As CLS_COLLECTION_CONCEPTOS

        Try

            oCONCEPTOS = mCONCEPTOS
            oANUALES = mANUALES
            oPERIODO = mPERIODO
            oTRABAJADOR = mTRABAJADOR
            'SINDICATO CROC 8 Y 12
            'SEGUROS CROC
            'SE CALCULA A MES VENCIDO, YA QUE EL SEGURO CORRESPONDE AL MES INMEDIATO ANTERIOR
            'Otros Descuentos $5.00 - CUOTA SINDICAL
            With oCONCEPTOS

                If oTRABAJADOR.ClaveCompania.Trim = "009" Or oTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If oTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            ' Example: 2 already deducted this month gives 3. At 5 or more, Total
                            ' is left as it was.
                            If oANUALES.Item("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5 - oANUALES.Item("58B").AcumuladoMensual
                            End If
                        End If

                    End If
                End If
            End With
        Catch excepcion As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & excepcion.Message)
        End Try
    End Function
    ''' <summary>
    ''' Housing-insurance deduction 66 applies only when credit deduction 56 is nonzero in this
    ''' calculation. It is the captured Cap1, or the policy amount minus what was already deducted
    ''' in the current bimester.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        'Descuentos / Seguro de Vivienda - Coming In

        Try
            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        .Item("66").Total = .Item("66").Cap1
                    Else
                        ' Example: a policy of 15 with 10 already deducted in the bimester gives
                        ' 5. Once the accumulated amount reaches the policy, Total is 0.
                        If oANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - oANUALES.Item("66").AcumuladoBimestral
                        Else
                            .Item("66").Total = 0
                        End If
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With
        Catch excepcion As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & excepcion.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts incapacity days, absence type 'I', into DINCAP unless captured. The window is either
    ''' the period's cut dates or its calendar dates, depending on gPARAMS02.TipoCorteIncapacidades.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim Nodo As Integer, Item As Integer
        Dim StrCadena As String

        Dim Faltas() As System.Data.DataRow

        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO

            Nodo = 0
            Item = 0
            With oCONCEPTOS
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else

                    Dim FechaInicial As Date
                    Dim FechaFinal As Date
                    Dim tbAusentismos As System.Data.DataTable
                    Dim rowsAusentismos() As System.Data.DataRow
                    Dim query As String
                    Dim Contador As Integer = 0

                    ' "A" selects the cut window, FechaCorteInicial to FechaCorteFinal. Any other
                    ' value selects FechaInicial to FechaFinal.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaInicial = oPERIODO.FechaCorteInicial
                        FechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        FechaInicial = oPERIODO.FechaInicial
                        FechaFinal = oPERIODO.FechaFinal
                    End If

                    ' When the worker's last movement falls inside the window, counting starts
                    ' there, so days before it are not counted.
                    If oTRABAJADOR.FechaUltimoMov >= FechaInicial And oTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = oTRABAJADOR.FechaUltimoMov
                    End If

                    tbAusentismos = oTRABAJADOR.GetAusentismos()
                    If Not tbAusentismos Is Nothing Then
                        ' One row counts as one day, and dates are written as MM/dd/yyyy inside
                        ' #…# for the DataTable filter. Without an absence table the count is 0.
                        query = "(fecha_ausentismo>=#" & _
                        Format(FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & _
                        Format(FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"

                        rowsAusentismos = tbAusentismos.Select(query)
                        Contador = rowsAusentismos.Length
                    End If
                    .Item("DINCAP").Total = Contador
                End If
            End With
        Catch excepcion As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & excepcion.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts unjustified-absence days into DIASF unless captured, and only when
    ''' gPARAMS02.PagoVigencia is "NO". Otherwise DIASF keeps its prior values.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim Contador As Integer = 0
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then

                        Dim FechaInicial As Date
                        Dim FechaFinal As Date
                        Dim rowsAusentismos() As System.Data.DataRow
                        Dim query As String

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FechaInicial = oPERIODO.FechaCorteInicial
                            FechaFinal = oPERIODO.FechaCorteFinal
                        Else
                            FechaInicial = oPERIODO.FechaInicial
                            FechaFinal = oPERIODO.FechaFinal
                        End If

                        If oTRABAJADOR.FechaUltimoMov >= FechaInicial And oTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                            FechaInicial = oTRABAJADOR.FechaUltimoMov
                        End If

                        ' The count is every gdtFALTAS row whose cve146 equals the trimmed worker
                        ' key.
                        query = "(cve146='" & oTRABAJADOR.Clave.Trim & "')"
                        rowsAusentismos = gdtFALTAS.Select(query)
                        Contador = rowsAusentismos.Length

                        ' Payroll type "1" is limited to 6 days. Example: 8 rows give 6.
                        If oTRABAJADOR.ClaveTipoNomina.Trim = "1" And Contador > 6 Then
                            Contador = 6
                        End If
                        .Item("DIASF").Cap1 = Contador
                        .Item("DIASF").Total = Contador

                    End If
                End If
            End With
        Catch excepcion As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & excepcion.Message)
        End Try
    End Function

    'Fecha de creación: 04-08-2011
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Sets worked days DVIG for the settlement from Cap1 when given, otherwise from the
        ' worker's DiasTrabajados less vacation days DVAC. DVAC must therefore already be
        ' computed. Under PagoConfianza, at month end and for types other than "SA", DVIG is
        ' limited to 15 − DVAC.
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim EliminarDeAusentismo As Integer = 0

        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS

            'INICIA NOMINAS DE FINIQUITO
            'Campo DVIG - DIAS TRABAJADOS VIGENTES
            With oCONCEPTOS
                ' A nonzero Cap1 counts as a capture even without the flag.
                If (.Item("DVIG").Cap1 <> 0) Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = (.Item("DVIG").Cap1)
                Else
                    If gPARAMS02.PagoConfianza Then
                        If oTRABAJADOR.TipoTrabajador.Trim <> "SA" And oPERIODO.IsMesFin Then
                            ' Example: period of 16 days, DiasTrabajados 16 and DVAC 3 give 15 − 3
                            ' = 12. With DiasTrabajados 15 the else branch gives 15 − 3 = 12 as
                            ' well.
                            If oPERIODO.Dias >= 15 And oTRABAJADOR.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = (15 - .Item("DVAC").Total)
                            Else
                                .Item("DVIG").Total = (oTRABAJADOR.DiasTrabajados - .Item("DVAC").Total)
                            End If
                        Else
                            .Item("DVIG").Total = (oTRABAJADOR.DiasTrabajados - .Item("DVAC").Total)
                        End If
                    Else
                        .Item("DVIG").Total = (oTRABAJADOR.DiasTrabajados - .Item("DVAC").Total)
                    End If
                End If

                ' Floors DVIG at zero, for cases where vacation days exceed days worked.
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = (0)
                End If
            End With
        Catch excepcion As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & oTRABAJADOR.Clave.Trim & "): " & excepcion.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE within the period's cut window into DAUS,
    ''' and subtracts them from DVIG, floored at zero. It must run after DVIG is set, and only once,
    ''' since each call subtracts again.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim tbAusentismos As System.Data.DataTable
        Dim rowsAusentismos() As System.Data.DataRow
        Dim query As String
        Dim ContAusencias As Integer

        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO

            Dim Mes As Integer
            Dim Año As Integer
            Dim FechaRegreso As System.DateTime
            Dim FechaCorte As System.DateTime

            Mes = CInt(oPERIODO.FechaCorteFinal.Month.ToString()) - 1
            Año = oPERIODO.FechaCorteFinal.Year.ToString()

            If Mes <= 0 Then
                Mes = 12
                Año -= 1
            End If

            FechaRegreso = CDate("23/" & Mes & "/" & Año)
            FechaCorte = CDate("22/" & oPERIODO.FechaCorteFinal.Month.ToString() & "/" & oPERIODO.FechaCorteFinal.Year.ToString())


            tbAusentismos = oTRABAJADOR.GetAusentismos()
            If Not tbAusentismos Is Nothing Then
                ' One row counts as one day. When the worker has no absence table, ContAusencias
                ' stays 0 and DVIG is unchanged.
                query = "(fecha_ausentismo>=#" & _
                Format(oPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & _
                Format(oPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                rowsAusentismos = tbAusentismos.Select(query)
                ContAusencias = rowsAusentismos.Length
            End If
            With oCONCEPTOS
                'Dias de ausentismos
                .Item("DAUS").Total = 0
                .Item("DAUS").Total = ContAusencias
                ' Example: DVIG 12 and 3 absences give 9. With 15 absences the result is floored
                ' to 0.
                .Item("DVIG").Total -= .Item("DAUS").Total

                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If
            End With
        Catch excepcion As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & excepcion.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes net pay TOTA as PERC − DEDU, rounded to a whole amount. The rounding difference
    ''' goes to REDO and is added to DEDU, so PERC − DEDU equals the rounded TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                .Item("TOTA").Total = (.Item("PERC").Total - .Item("DEDU").Total)
                Dim Entero As Double, Redondeo As Double
                ' Math.Round uses to-even rounding at exact halves. Example: 765.50 rounds to 766,
                ' and 764.50 rounds to 764.
                Entero = Math.Round(.Item("TOTA").Total, 0)
                Redondeo = .Item("TOTA").Total - Entero
                Redondeo = Math.Round(Redondeo, 2)

                .Item("REDO").Total = (Redondeo)
                .Item("TOTA").Total = (Entero)
                ' Example: PERC 1000.00 and DEDU 234.60 give 765.40, then TOTA 765 and REDO 0.40,
                ' and DEDU becomes 235.00. With 765.60, REDO is −0.40 and DEDU drops by 0.40.
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch excepcion As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & excepcion.Message)
        End Try
    End Function
    ''' <summary>
    ''' Wrapper that runs EXENTOS_INDEMNIZACION_G_ and reports any exception under this method's
    ''' name.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch excepcion As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & excepcion.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs the whole settlement for one worker in a fixed order. Day counters come first, then
    ''' earnings including the settlement items, then exempt and taxable totals, then deductions and
    ''' taxes, then provisions, and finally the recomputed totals and payment. Later steps read
    ''' values written by earlier ones, so the order must be kept.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, _
                        ByVal LiqPrestamos As Boolean)
        ' The day counters (absences, incapacities, permits, vacations, worked and payroll days)
        ' run first because sueldo, vouchers, dues and the deductions below read DVIG, DNOM, DVAC,
        ' DAUS and the others.
        Try
            'Kardex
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
            ' The seventh-day counter is computed only for periods whose category is exactly
            ' "SEMANAL" after trimming.
            If mPERIODO.Categoria.Trim = "SEMANAL" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
            ' The "F" argument passed to this and other shared routines marks the run as a
            ' settlement calculation.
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
            p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Overtime runs before the Sunday premium and vouchers. All of them add to PGR1, which
            ' must not be reset between them.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Proportional vacation runs after the general vacation step and before the vacation
            ' premium, since it fills DVAC and can mark concept 21 as captured.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Year-end bonus reads the termination dates and the year's EX30 accumulation from
            ' mANUALES.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Indemnity exemptions are applied only after concepts 32, 32A, 32B and 33 have been
            ' priced.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ' The fund contribution 42 must be computed first. Worker share 44 must come before
            ' company share 44A because 44 assigns EX44 and 44A adds to it.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            'Reglamento 86
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Configured additional earnings are applied after the fixed concepts and before the
            ' first PERC total.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' First earnings total, needed by the exempt and taxable totals that follow. It is
            ' recomputed after deductions, below.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'AQUI VA EL CALCULO DEL PAGO DE LOS EXENTOS Y DE LA GRAVADA
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Exempt and taxable totals run before income tax, which depends on them.
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Deducciones
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F") 'Aplica los prestamos
            ' Income tax for the settlement, with the subsidy decision taken from the termination
            ' record.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Si los días trabajados son 0 entonces no se le toca el crédito
            'infonavit
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                ' The housing-credit deduction is skipped when no days were worked in this
                ' calculation.
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)


            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Housing insurance uses the same DVIG condition, and it also needs deduction 56 from
            ' just above.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' Provisions run after all earnings and deductions are set.
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Earnings and deductions are totalled again here, so amounts changed by the
            ' deductions and provisions above are included.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' Payment output and the final two-percent step run last, on the final totals.
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch excepcion As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & excepcion.Message)
        End Try
    End Sub
End Class
