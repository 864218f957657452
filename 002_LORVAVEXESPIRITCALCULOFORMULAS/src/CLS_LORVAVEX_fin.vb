' Computes a severance settlement by running payroll formulas in a fixed order against one shared
' set of concept items, which every step changes in place. ProcesarCalculoFiniquito is the entry
' point. It fills day counters first, then earnings, then exempt splits and totals, then tax and
' deductions, and finally provisions and net figures, mixing the settlement versions defined here
' with inherited steps. Later steps read totals that earlier ones wrote, such as DVIG, 45, 42,
' EX10 and the vacation days p_20A hands to concept 21, so reordering calls changes results. Where
' a concept is marked Capturado, its Cap1, Cap2 or Cap3 values usually replace the computed
' amount.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Settlement-specific payroll formulas built on CLS_LORVAVEX. Each function reads and writes
''' concept items by code in mCONCEPTOS. Taxable parts are added to PGR1, PGR2 or PGR3 and
''' exempt parts to EX items and EXEN. Errors are caught per function and shown in a message
''' box, so a failure leaves partial totals and the sequence goes on.
''' </summary>
Public Class CLS_LORVAVEX_fin
    Inherits CLS_LORVAVEX

    Dim OPERACION As String

    ''' <summary>
    ''' Prices the hours and days entered on concepts 10, 11, 17 and 18 and splits them into exempt
    ''' and taxable parts. Concepts 10, 17 and 18 share one exemption ceiling, and each later item
    ''' may only use what the earlier ones left, so the three blocks must stay in this order.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        With mCONCEPTOS
            Dim IsSalMin As Double, VecesSM As Integer
            Dim nTopeExento As Double, ntopeConSM As Double
            Try

                '-- Borrar al principio
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' The ceiling multiplier depends only on the hours in concept 10: fewer than 9
                ' hours gives 1, and 9 or more gives 2. The same multiplier is reused for concepts
                ' 17 and 18.
                VecesSM = IIf(.Item("10").Cap1 < 9, 1, 2)


                If .Item("10").Capturado Then
                    IsSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Worked number: a GetSalarioMinimo_ value of 250 with 10 hours entered gives
                    ' 250 * 5 * 2 = 2500 as the exempt ceiling; with 6 hours it would be 1250.
                    ntopeConSM = IsSalMin * 5 * VecesSM
                    If .Item("10").Cap1 <> 0 Then
                        ' Hours are priced from an eight-hour day at double rate, so a daily wage
                        ' of 400 and 6 hours gives 400 / 8 * 2 * 6 = 600. When no hours are
                        ' entered, Cap2 is taken as a ready amount.
                        .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    Else
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' There are three cases. A daily wage not above the GetSalarioMinimo_ value
                    ' makes the whole amount exempt. Otherwise half is exempt while that half fits
                    ' the ceiling, and beyond that only the ceiling is exempt and the rest goes to
                    ' PGR1. Example with a ceiling of 1250: a total of 600 gives EX10 = 300 and
                    ' PGR1 += 300, while a total of 3000 gives EX10 = 1250 and PGR1 += 1750.
                    If mTRABAJADOR.SueldoDiario <= IsSalMin Then
                        '-- Exento
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ElseIf .Item("10").Total / 2 <= ntopeConSM Then
                        '-- Exento 50 % HORA Salario doble
                        .Item("EX10").Total = .Item("10").Total / 2
                        .Item("PGR1").Total += .Item("10").Total / 2
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        '-- Exento 5 VECES SALARIO MINIMO
                        .Item("EX10").Total = ntopeConSM
                        .Item("PGR1").Total += (.Item("10").Total - ntopeConSM)
                        .Item("10").Exento = ntopeConSM
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If

                End If

                '-- CALCULA CIEN POR CIENTO EXTRA_
                If .Item("11").Capturado Then
                    ' Concept 11 is priced at triple the hourly rate (400 / 8 * 3 * 4 hours =
                    ' 600). It is fully taxable, so it never draws on the shared ceiling.
                    .Item("11").Total = mTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                ' Concept 17 is priced per day at double the daily wage and draws on whatever
                ' ceiling concept 10 left. Example: with a ceiling of 1250 and EX10 = 300, a total
                ' of 2000 has a half of 1000, and 1000 + 300 exceeds 1250, so EX17 = 950 and PGR1
                ' += 1050.
                If .Item("17").Capturado Then
                    '-- CALCULA pendientes autorizado pago doble
                    IsSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ntopeConSM = IsSalMin * 5 * VecesSM
                    If .Item("17").Cap1 <> 0 Then
                        .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    Else
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    If mTRABAJADOR.SueldoDiario <= IsSalMin Then
                        '-- Exento
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ElseIf (.Item("17").Total / 2) + .Item("EX10").Total <= ntopeConSM Then
                        '-- Exento 50 % HORA Salario doble
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("PGR1").Total += .Item("17").Total / 2
                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        '-- Exento 5 VECES SALARIO MINIMO
                        .Item("EX17").Total = ntopeConSM - .Item("EX10").Total
                        .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                        .Item("17").Exento = ntopeConSM - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If
                ' Concept 18 follows the same steps as 17, but its exempt room is the ceiling
                ' minus both the EX10 and EX17 totals as they stand at this point.
                If .Item("18").Capturado Then
                    '-- CALCULA pendientes autorizado pago triple
                    IsSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ntopeConSM = IsSalMin * 5 * VecesSM
                    If .Item("18").Cap1 <> 0 Then
                        .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    Else
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    If mTRABAJADOR.SueldoDiario <= IsSalMin Then
                        '-- Exento
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    ElseIf (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= ntopeConSM Then
                        '-- Exento 50 % HORA Salario doble
                        .Item("EX18").Total = .Item("18").Total / 2
                        .Item("PGR1").Total += .Item("18").Total / 2
                        .Item("18").Exento = .Item("18").Total / 2
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        '-- Exento 5 VECES SALARIO MINIMO
                        .Item("EX18").Total = ntopeConSM - .Item("EX10").Total - .Item("EX17").Total
                        .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                        .Item("18").Exento = ntopeConSM - .Item("EX10").Total - .Item("EX17").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If
                End If
                '-- Acumula al Exento general del Periodo
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            Catch ex As Exception
                MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
            End Try

        End With
    End Function

    ''' <summary>
    ''' Prices concept 19 from whichever capture field is set, in the order Cap3, Cap2, Cap1. The
    ''' exempt part is capped at the GetSalarioMinimo_ value times a count of days, and EX19 is then
    ''' added to EXEN. The early exits on the Cap1 path leave the function before that accumulation.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '-- Prima Dominical
        Try
            Dim nDVIG As Double
            Dim IsSalMin As Double, nTopeExento As Double

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS


                        nDVIG = .Item("DVIG").Total - .Item("DAUS").Total


                        ' The block runs when any capture field is non-zero, even if Capturado is
                        ' false. When none is set, concept 19 is left as it was and only the
                        ' existing EX19 is added to EXEN.
                        If (.Item("19").Cap1 <> 0) Or _
                           (.Item("19").Cap2 <> 0) Or _
                           (.Item("19").Cap3 <> 0) Or _
                           (.Item("19").Capturado) Then
                            '-- Capturadas en diario

                            If .Item("19").Cap3 <> 0 Then
                                ' Cap3 is taken as the final amount, but the exempt cap still
                                ' multiplies by Cap2. With Cap3 = 500 and Cap2 = 0 the cap is 0,
                                ' so all 500 goes to PGR1.
                                .Item("19").Total = .Item("19").Cap3

                                IsSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                If .Item("19").Total > IsSalMin * .Item("19").Cap2 Then
                                    .Item("EX19").Total = (IsSalMin * .Item("19").Cap2)
                                    .Item("PGR1").Total += .Item("19").Total - (IsSalMin * .Item("19").Cap2)
                                    .Item("19").Exento = IsSalMin * .Item("19").Cap2
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    '-- Exento
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            ElseIf .Item("19").Cap2 <> 0 Then
                                ' Cap2 is a count of days priced at the daily wage times
                                ' gPARAMS02.PrimaDominical. For example, 2 days at a wage of 400
                                ' with a factor of 0.25 give 200; with a GetSalarioMinimo_ value
                                ' of 250 the cap is 500, so all 200 is exempt.
                                .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                                IsSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                If .Item("19").Total > IsSalMin * .Item("19").Cap2 Then
                                    .Item("EX19").Total = (IsSalMin * .Item("19").Cap2)
                                    .Item("PGR1").Total += .Item("19").Total - (IsSalMin * .Item("19").Cap2)
                                    .Item("19").Exento = IsSalMin * .Item("19").Cap2
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    '-- Exento
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If

                            ElseIf .Item("19").Cap1 <> 0 Then

                                ' InStr looks for the trimmed worker value inside the parameter
                                ' string, and any non-zero position counts as true. A match
                                ' anywhere in that string, including as part of a longer code,
                                ' skips payment. These three exclusion checks and the rest-day
                                ' check apply only on the Cap1 path.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) Then
                                    Exit Function
                                End If
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) Then
                                    Exit Function
                                End If
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) Then
                                    Exit Function
                                End If


                                ' The comparison is against the exact uppercase text DOMINGO after
                                ' trimming. Either rest day matching ends the function with
                                ' concept 19 unpriced.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                    '-- Si descansa domingo no se le paga Prima Dominical
                                    Exit Function
                                End If

                                ' Pricing and cap are the same as on the Cap2 path, with Cap1 as
                                ' the day count: 3 days at a wage of 400 and a factor of 0.25 give
                                ' 300 against a cap of 750.
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                                IsSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                If .Item("19").Total > IsSalMin * .Item("19").Cap1 Then
                                    .Item("EX19").Total = (IsSalMin * .Item("19").Cap1)
                                    .Item("PGR1").Total += .Item("19").Total - (IsSalMin * .Item("19").Cap1)
                                    .Item("19").Exento = IsSalMin * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    '-- Exento
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If

                            End If

                        End If

                        '-- ACUMULA PARA EXENTO GENERAL DEL PERIODO
                        .Item("EXEN").Total += .Item("EX19").Total


                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Sets the proportional vacation concept 20A, either from captured values or from service
    ''' time. It then records the resulting day count in DVAC. When concept 21 has nothing of its
    ''' own, it copies that day count into 21 and marks it captured, so that p_21 takes its captured
    ''' path. It must therefore run before p_21_PRIMA_VACACIONAL_FIN_.
    ''' </summary>
    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mFINIQUITO As CLS_FINIQUITO)

        With mCONCEPTOS
            Dim dNoVacAnteriores As DateTime
            Dim dVacaciones As Double, dVacacionesCant As Double, nDias As Integer
            Dim dSTmasAprovision As Double
            Dim dPrimaVacacional As Double, ndiasVac As Integer
            Dim ldr As DataRow
            Dim dtTable As DataTable
            Dim dDiasGanaxAnual As Double

            Try
                If .Item("20A").Capturado Then
                    ' A captured Cap1 is a number of days priced at the daily wage; otherwise Cap2
                    ' is the amount. Either way the whole amount is taxable and added to PGR1.
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        Dim ninivigVac As Double
                        ninivigVac = 0

                        ' The accrual window starts at the last anniversary of the hire date as
                        ' returned by fnUltimoAniversario. If termination falls before that date,
                        ' the window start is moved back one year.
                        dNoVacAnteriores = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        If mFINIQUITO.FechaBaja < dNoVacAnteriores Then
                            dNoVacAnteriores = DateAdd(DateInterval.Year, -1, dNoVacAnteriores)
                        End If

                        ' Both ends count, so a window that starts and ends on the same date is 1
                        ' day.
                        nDias = DateDiff(DateInterval.Day, dNoVacAnteriores, mFINIQUITO.FechaBaja) + 1

                        dDiasGanaxAnual = mTRABAJADOR.PrestacionVacaciones / 365
                        dVacaciones = ninivigVac

                        ' Days earned accrue per calendar day of the window. A
                        ' PrestacionVacaciones of 12 over 146 days gives 12 / 365 * 146 = 4.8
                        ' days, which at a wage of 400 is 1920.
                        dVacaciones = dVacaciones + (dDiasGanaxAnual * nDias)

                        dVacacionesCant = dVacaciones * mTRABAJADOR.SueldoDiario

                        dSTmasAprovision = dVacacionesCant + .Item("20A").Total

                        dPrimaVacacional = dSTmasAprovision * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                        ' Cap1 now holds the accrued days, which is what DVAC and concept 21 read
                        ' below.
                        .Item("20A").Cap1 = dVacaciones
                        .Item("20A").Total = dVacacionesCant
                        .Item("PGR1").Total += dVacacionesCant

                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        ' Clearing these lets the hand-off below copy this day count into 21
                        ' unless 21 has a non-zero Cap3. Any earlier Cap1 or Capturado on 21 is
                        ' discarded.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        ' For settlement key F09 the days come from a factor table keyed by whole
                        ' years of service instead of from daily accrual.
                        ndiasVac = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' Integer division keeps only whole years, so 547 and 548 days both
                        ' count as 1 year. The Truncate below then receives a
                        ' whole number. A result of zero is raised to 1 so the factor lookup
                        ' always asks for at least one year.
                        ndiasVac = ndiasVac \ 365
                        ndiasVac = System.Convert.ToInt32(System.Decimal.Truncate(ndiasVac))

                        ndiasVac = IIf(ndiasVac <= 0, 1, ndiasVac)
                        dVacaciones = 0
                        ' Only the first row of the lookup is read. A table with no rows throws at
                        ' Rows(0), which the catch reports, leaving 20A and DVAC as they were.
                        dtTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", ndiasVac)
                        If Not dtTable Is Nothing Then
                            ldr = dtTable.Rows(0)
                            ' A null VACACIONES_DIF gives 0 days and so a zero amount.
                            dVacaciones = IIf(Not IsDBNull(ldr.Item("VACACIONES_DIF")), ldr.Item("VACACIONES_DIF"), 0)
                        End If

                        .Item("20A").Cap1 = dVacaciones
                        .Item("20A").Total = dVacaciones * mTRABAJADOR.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                End If




                ' DVAC takes the day count of 20A in every path, including a captured Cap1. When
                ' Cap2 was captured instead, Cap1 is 0 and so is DVAC.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1
                '-- Prima vacacional
                If mCONCEPTOS.Item("21").Cap3 = 0 And Not (mCONCEPTOS.Item("21").Capturado) Then
                    If mCONCEPTOS.Item("21").Cap1 = 0 And Not (mCONCEPTOS.Item("21").Capturado) Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
            End Try

        End With
    End Function



    ''' <summary>
    ''' Chooses the captured or proportional routine for concept 21 from its Capturado flag or a
    ''' non-zero Cap3. Before the captured routine runs, Cap2 is overwritten with the worker's
    ''' f_pvaca, so any captured Cap2 is replaced.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets the bonus concept 30 and splits it into exempt EX30 and taxable PGR2. Captured Cap1 or
    ''' Cap2 are amounts. Otherwise, non-F09 settlements accrue days from the start of the
    ''' termination year minus counted absences, and F09 settlements use a factor table by years.
    ''' The exempt cap runs afterwards in every path, also for captured amounts.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim nVeces As Integer, ndiasAguinaldo As Integer
        Dim nDias As Integer
        Dim dtTable As DataTable
        Dim dSdoMxM30 As Double ' Monto por mes
        Dim dAguinaldo As Double
        Dim dPrestacionesAguinaldo As Double
        Dim dFechaPidioCalculo As DateTime
        Dim iaus As Integer
        Dim dataroetsp() As DataRow
        Dim cwherets As String
        Dim ldr As DataRow
        With mCONCEPTOS
            Try

                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If

                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' The window starts on January 1 of the termination year.
                        dFechaPidioCalculo = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                        ' A hire date inside the termination year moves the window start to the
                        ' hire date, so a worker hired mid-year accrues only from hiring.
                        dFechaPidioCalculo = IIf(mFINIQUITO.FechaIngreso >= dFechaPidioCalculo, mFINIQUITO.FechaIngreso, dFechaPidioCalculo)

                        'Recupera los ausentismos de faltas y los resta de los dias a pagar
                        dtTable = mTRABAJADOR.GetAusentismos()
                        If Not dtTable Is Nothing Then
                            ' DataTable.Select reads dates between # signs month first, hence the
                            ' MM/dd/yyyy format. Each matching row of type F, P, X or S removes
                            ' one day from the accrual.
                            cwherets = "(fecha_ausentismo>=#" & Format(dFechaPidioCalculo, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            dataroetsp = dtTable.Select(cwherets)
                            iaus = dataroetsp.Length()
                        End If

                        nVeces = DateDiff(DateInterval.Day, dFechaPidioCalculo, mFINIQUITO.FechaBaja)

                        ' When GetAusentismos returns Nothing, iaus keeps its default of 0 and no
                        ' days are removed.
                        nVeces = nVeces - iaus

                        ' The +1 makes both ends count. A termination before the window start
                        ' gives 0 days, discarding the subtraction above.
                        If mFINIQUITO.FechaBaja >= dFechaPidioCalculo Then
                            nVeces = nVeces + 1
                        Else
                            nVeces = 0
                        End If
                        dPrestacionesAguinaldo = mTRABAJADOR.PrestacionAguinaldo / 365

                        nDias = nVeces
                        ' Example: PrestacionAguinaldo 15, a window of 90 counted days and a wage
                        ' of 400 give 15 / 365 * 90 = 3.699 days in Cap1 and about 1479.45 in
                        ' Total.
                        dAguinaldo = (dPrestacionesAguinaldo * nDias) * mTRABAJADOR.SueldoDiario

                        .Item("30").Cap1 = dPrestacionesAguinaldo * nDias
                        .Item("30").Total = dAguinaldo


                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        ' Years of service use the same whole-year division and minimum of 1 as
                        ' the F09 path of p_20A_VacacionesProporcion.
                        ndiasAguinaldo = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ndiasAguinaldo = ndiasAguinaldo \ 365
                        ndiasAguinaldo = System.Convert.ToInt32(System.Decimal.Truncate(ndiasAguinaldo))
                        ndiasAguinaldo = IIf(ndiasAguinaldo <= 0, 1, ndiasAguinaldo)
                        nVeces = 0
                        dtTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", ndiasAguinaldo)
                        If Not dtTable Is Nothing Then
                            ldr = dtTable.Rows(0)
                            ' The table value is converted to an Integer day count, so a
                            ' fractional factor is rounded to a whole number before pricing.
                            nVeces = IIf(Not IsDBNull(ldr.Item("AGUINALDO_DIF")), ldr.Item("AGUINALDO_DIF"), 0)
                        End If
                        .Item("30").Cap1 = nVeces
                        .Item("30").Total = nVeces * mTRABAJADOR.SueldoDiario
                    End If
                End If

                ' The exempt cap is 30 times the GetSalarioMinimo_ value, less the exempt bonus
                ' already accumulated this year, floored at 0. Example: 250 * 30 = 7500 less 2000
                ' already exempt leaves 5500. A bonus of 1479.45 is then fully exempt, while one
                ' of 6000 splits into 5500 exempt and 500 to PGR2.
                dSdoMxM30 = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                dSdoMxM30 -= mANUALES("EX30").AcumuladoAnual
                dSdoMxM30 = IIf(dSdoMxM30 < 0, 0, dSdoMxM30)

                If .Item("30").Total > dSdoMxM30 Then
                    .Item("EX30").Total = dSdoMxM30
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = dSdoMxM30
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            Catch ex As Exception
                MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
            End Try

        End With
    End Function

    ''' <summary>
    ''' Sets concept 32 from captured values or from the amounts and day counts stored on the
    ''' settlement object. Key F05 is handled separately: captured or not, it uses the settlement
    ''' fields with Cap3 as the daily rate instead of the worker's wage. No exempt or taxable split
    ''' is made here; c_EXENTOS_INDEMNIZACION_ does that later.
    ''' </summary>
    Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mFINIQUITO As CLS_FINIQUITO)

        With mCONCEPTOS
            Try

                With .Item("32")
                    If (.Capturado) And mFINIQUITO.ClaveFiniquito <> "F05" Then

                        ' Captured priority is Cap1 as days at the daily wage, then Cap2, then
                        ' Cap3 as ready amounts, else 0.
                        If .Cap1 <> 0 Then
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            Else

                                If .Cap3 <> 0 Then
                                    .Total = .Cap3
                                Else
                                    .Total = 0
                                End If
                            End If
                        End If

                    ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                        ' Settlement fields are tried in order: a fixed amount, months converted
                        ' at 30 days each, explicit days, then seniority days. When all are 0, the
                        ' concept keeps its previous values.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Cap1 records the amount expressed in days of wage; 12000 at a wage
                            ' of 400 is 30 days.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto

                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Example: 3 months become 90 days in Cap1 and 90 * 400 = 36000 at a
                            ' wage of 400.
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
                            ' In this branch Cap3 must already hold the daily rate, since it is
                            ' both the divisor for Cap1 and the multiplier for Total.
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
                End With

            Catch ex As Exception
                MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
            End Try

        End With

    End Function

    ''' <summary>
    ''' Sets concept 32A from captured amounts, or from seniority days for key F03 or for workers
    ''' with an Antiguedad of 15 or more years. The whole amount is added to PGR3 and marked
    ''' taxable. c_EXENTOS_INDEMNIZACION_ later replaces its Exento and Gravado.
    ''' </summary>
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mFINIQUITO As CLS_FINIQUITO)
        With mCONCEPTOS
            Dim nSalarioMin As Double, dDias20 As Double

            Try

                nSalarioMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                If .Item("32A").Capturado Then
                    If .Item("32A").Cap1 <> 0 Then
                        .Item("32A").Total = .Item("32A").Cap1
                    ElseIf .Item("32A").Cap2 <> 0 Then
                        .Item("32A").Total = .Item("32A").Cap2
                    Else
                        .Item("32A").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        dDias20 = mFINIQUITO.AntiguedadDias
                        dDias20 /= 365
                        ' Years are rounded up only when the fraction is at least 0.49; otherwise
                        ' the exact fraction is kept. For example, 2010 days is 5.507 years and
                        ' becomes 6, while 2000 days is 5.479 years and stays 5.479.
                        If dDias20 - Convert.ToDouble(System.Decimal.Truncate(dDias20)) >= 0.49 Then
                            dDias20 = System.Decimal.Add(System.Decimal.Truncate(dDias20), Decimal.One)

                        Else
                            dDias20 = mFINIQUITO.AntiguedadDias / 365
                        End If
                        ' Cap1 multiplies that year figure by Antiguedad * 365, and Total prices
                        ' Cap1 at the daily wage.
                        .Item("32A").Cap1 = dDias20 * (mTRABAJADOR.Antiguedad * 365)
                        .Item("32A").Total = mTRABAJADOR.SueldoDiario * .Item("32A").Cap1
                    End If
                    ' This test is independent of the F03 test, so a worker matching both runs the
                    ' same computation twice with the same inputs and result. When neither
                    ' matches, 32A keeps its previous Total, which is still added to PGR3 below.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        dDias20 = mFINIQUITO.AntiguedadDias
                        dDias20 /= 365
                        If dDias20 - Convert.ToDouble(System.Decimal.Truncate(dDias20)) >= 0.49 Then
                            dDias20 = System.Decimal.Add(System.Decimal.Truncate(dDias20), Decimal.One)
                        Else
                            dDias20 = mFINIQUITO.AntiguedadDias / 365
                        End If
                        .Item("32A").Cap1 = dDias20 * (mTRABAJADOR.Antiguedad * 365)
                        .Item("32A").Total = mTRABAJADOR.SueldoDiario * .Item("32A").Cap1
                    End If

                End If

                mCONCEPTOS.Item("PGR3").Total += mCONCEPTOS.Item("32A").Total

                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento


            Catch ex As Exception
                MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
            End Try

        End With
    End Function


    ''' <summary>
    ''' Concept 32B changes only when captured, using Cap1 before Cap2; otherwise its existing Total
    ''' is used. In both cases the full amount is added to PGR2 and marked taxable.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try

                If .Item("32B").Capturado Then
                    If .Item("32B").Cap1 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap1
                    ElseIf .Item("32B").Cap2 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap2
                    Else
                        .Item("32B").Total = 0
                    End If
                End If

                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("32B").Total

                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            Catch ex As Exception
                MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
            End Try

        End With
    End Function


    ''' <summary>
    ''' Sets concept 33 with the daily wage capped at twice gPARAMS02.SalarioMinimoZona. A captured
    ''' Cap1 is days at the capped wage and Cap2 is an amount. Otherwise, key F03 or an Antiguedad
    ''' of 15 or more years triggers a computation from the settlement's years and PrimaAntiguedad
    ''' days per year. No exempt split or PGR total is touched here.
    ''' </summary>
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim dAntiguedad As Double
        Dim dSalMin As Double
        With mCONCEPTOS
            Try

                Dim dTopdado As Double
                dTopdado = gPARAMS02.SalarioMinimoZona
                With .Item("33")
                    If mCONCEPTOS.Item("33").Capturado Then
                        If .Cap1 <> 0 Then
                            If mTRABAJADOR.SueldoDiario > dTopdado * 2 Then
                                .Total = .Cap1 * (dTopdado * 2)
                            Else
                                .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                            End If
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            .Total = 0
                        End If

                    Else
                        If mFINIQUITO.ClaveFiniquito = "F03" Then
                            dAntiguedad = mFINIQUITO.Antiguedad
                            ' Years round up when the fraction is at least 0.49 and are truncated
                            ' otherwise, whereas p_32A keeps the fraction: 7.49 becomes 8 and 7.48
                            ' becomes 7.
                            If dAntiguedad - Convert.ToDouble(System.Decimal.Truncate(dAntiguedad)) >= 0.49 Then
                                dAntiguedad = System.Decimal.Add(System.Decimal.Truncate(dAntiguedad), Decimal.One)
                            Else
                                dAntiguedad = Convert.ToDouble(System.Decimal.Truncate(dAntiguedad))
                            End If
                            If mTRABAJADOR.SueldoDiario > dTopdado * 2 Then
                                .Cap1 = mFINIQUITO.PrimaAntiguedad
                                ' Example: a SalarioMinimoZona of 250 caps the wage at 500. A
                                ' worker earning 600 with PrimaAntiguedad 12 and 8 rounded years
                                ' gets 500 * 12 * 8 = 48000, and Cap1 holds the 12 days per year,
                                ' not the total days.
                                .Total = dTopdado * 2 * mFINIQUITO.PrimaAntiguedad * dAntiguedad
                            Else
                                .Cap1 = mFINIQUITO.PrimaAntiguedad
                                .Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * dAntiguedad
                            End If
                        End If

                        ' As in p_32A, this block runs independently of the F03 block and gives
                        ' the same result again when both apply.
                        If mTRABAJADOR.Antiguedad >= 15 Then
                            dAntiguedad = mFINIQUITO.Antiguedad
                            If dAntiguedad - Convert.ToDouble(System.Decimal.Truncate(dAntiguedad)) >= 0.49 Then
                                dAntiguedad = System.Decimal.Add(System.Decimal.Truncate(dAntiguedad), Decimal.One)
                            Else
                                dAntiguedad = Convert.ToDouble(System.Decimal.Truncate(dAntiguedad))
                            End If
                            If mTRABAJADOR.SueldoDiario > dTopdado * 2 Then
                                .Cap1 = mFINIQUITO.PrimaAntiguedad
                                .Total = dTopdado * 2 * mFINIQUITO.PrimaAntiguedad * dAntiguedad
                            Else
                                .Cap1 = mFINIQUITO.PrimaAntiguedad
                                .Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * dAntiguedad
                            End If

                        End If
                    End If
                End With

            Catch ex As Exception
                MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
            End Try

        End With
    End Function


    ''' <summary>
    ''' A captured Cap1 becomes the amount of 40B; otherwise its existing Total stands. Whatever the
    ''' amount, it is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40B").Total
                mCONCEPTOS.Item("40B").Exento = 0
                mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' When captured, Cap2 is taken over Cap1 and the same amount is copied into the Total of 53E.
    ''' Whatever 41A holds, captured or not, is added to PGR1 as taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41A").Total

                mCONCEPTOS.Item("41A").Exento = 0
                mCONCEPTOS.Item("41A").Gravado = mCONCEPTOS.Item("41A").Total - mCONCEPTOS.Item("41A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' A captured Cap1 is a day count priced at the daily wage, and the amount is also written into
    ''' 40B as fully taxable. Only 41C's own amount is added to PGR1 here, so 40B's copy reaches
    ''' PGR1 only if p_40B_PREMIO_PUNTUALIDAD_A_FIN_ runs afterwards.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41C").Total
                mCONCEPTOS.Item("41C").Exento = 0
                mCONCEPTOS.Item("41C").Gravado = mCONCEPTOS.Item("41C").Total - mCONCEPTOS.Item("41C").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets concept 44 as a fully exempt amount and mirrors it into EX44. Captured values take
    ''' priority in the order Cap1, Cap2, Cap3. Otherwise the balance under saldo key 54 plus this
    ''' period's concept 42 is used, so concept 42 must already be computed.
    ''' </summary>
    Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        With mCONCEPTOS
            Try
                With .Item("44")
                    If .Capturado Then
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
                        ' When no 54 balance exists, Total and Exento are not reset, so concept 42
                        ' is added on top of whatever 44 already held.
                        If (mSALDOS("54") IsNot Nothing) Then
                            .Total = mSALDOS("54").Saldo
                            .Exento = mSALDOS("54").Saldo
                        End If
                        .Total += mCONCEPTOS.Item("42").Total
                        .Exento += mCONCEPTOS.Item("42").Total
                        mCONCEPTOS.Item("EX44").Total = .Exento
                    End If

                End With
            Catch ex As Exception
                MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
            End Try

        End With
    End Function
    ''' <summary>
    ''' Follows the same rules as p_44_LiquidacionFondoAhorroTrabajador but uses saldo key 54A. On
    ''' the uncaptured path EX44 is increased, so it builds on the EX44 that p_44 set. On the
    ''' captured path EX44 is replaced by this amount alone.
    ''' </summary>
    Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        With mCONCEPTOS
            Try
                With .Item("44A")
                    If .Capturado Then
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
                        If (mSALDOS("54A") IsNot Nothing) Then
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

        End With
    End Function

    ''' <summary>
    ''' Projects the amount of concept 45 for the settlement days and splits it into an exempt part
    ''' EX49, added to EXEN, and a taxable remainder in PGR1. The day count comes from DVIG or DNOM
    ''' plus SEPD and DPEND. The exempt ceiling is SalarioMinimoZona per projected day, reduced by
    ''' what the monthly accumulation of 45 already used.
    ''' </summary>
    Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim dSaldoFinal As Double
        Dim nDiasProy As Integer, nperctopado As Double
        Dim salminfraneteria As Double
        Dim dSdoDiasTT As Double
        Dim dFTE_diasproy As Double
        Try

            With mPERIODO

                With mCONCEPTOS
                    dSdoDiasTT = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                    dSdoDiasTT += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                    ' DNOM wins whenever it is non-zero. DVIG is used only when DNOM is 0, and
                    ' with both at 0 the count stays 0.
                    If (.Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0) Then
                        nDiasProy = .Item("DVIG").Total
                    ElseIf (.Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0) Then
                        nDiasProy = .Item("DNOM").Total
                    ElseIf (.Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0) Then
                        nDiasProy = .Item("DNOM").Total
                    End If

                    ' The sum is stored in an Integer, so fractional days are rounded.
                    nDiasProy = nDiasProy + .Item("SEPD").Total + .Item("DPEND").Total
                    salminfraneteria = gPARAMS02.SalarioMinimoZona

                    ' Multiplying by 30 and then dividing by 30 leaves SalarioMinimoZona times the
                    ' days, so 250 over 15 days gives 3750.
                    nperctopado = salminfraneteria * 30
                    nperctopado = (nperctopado / 30) * nDiasProy

                    dSaldoFinal = 0
                    .Item("45").Total = dSaldoFinal

                    If .Item("45").Capturado Then
                        dSaldoFinal = .Item("45").Cap1

                    Else
                        Dim factor As Double

                        ' Worker types whose trimmed code starts with S use ValesDespensaSp; all
                        ' others use ValesDespensaCp.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            factor = gPARAMS02.ValesDespensaSp
                        Else
                            factor = gPARAMS02.ValesDespensaCp
                        End If

                        ' Example: a wage of 400 over 15 days with a factor of 0.1 gives 600.
                        dSaldoFinal = mTRABAJADOR.SueldoDiario * nDiasProy * factor


                    End If

                    .Item("45").Total = dSaldoFinal

                    ' The exempt split runs only for a non-zero amount and only when Cap2 is 0;
                    ' otherwise EX49, EXEN and PGR1 are left untouched.
                    If dSaldoFinal <> 0 And .Item("45").Cap2 = 0 Then

                        If nperctopado > 0 Then
                            '-- Si monto proyectado mas el monto acumulado es mayor que el tope mensual
                            If dSaldoFinal + mANUALES("45").AcumuladoMensual > nperctopado Then

                                dSaldoFinal = nperctopado

                            End If

                        End If
                        If dSaldoFinal - Convert.ToDouble(System.Decimal.Truncate(dSaldoFinal)) > 0.5 Then

                            dSaldoFinal = System.Decimal.Add(System.Decimal.Truncate(dSaldoFinal), Decimal.One)
                        Else

                            dSaldoFinal = System.Decimal.Truncate(dSaldoFinal)

                        End If

                        'Determina el vale exento para la proyección del ISPT
                        dFTE_diasproy = IIf(.Item("45").Total + mANUALES("45").AcumuladoMensual <= nperctopado, .Item("45").Total, Math.Max(0.0, nperctopado - mANUALES("45").AcumuladoMensual))
                        ' EX49 is the whole amount of 45 while that amount plus the monthly
                        ' accumulation stays within the ceiling; otherwise it is only the room
                        ' left, never below 0. Example: 600 with 3300 accumulated against 3750
                        ' leaves room of 450, so EX49 = 450 and PGR1 gets 150.
                        .Item("EX49").Total = dFTE_diasproy

                        mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX49").Total
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("EX49").Total

                        ' The exempt figure is recorded on concept 49, whose Total is set
                        ' elsewhere and is only read here.
                        .Item("49").Exento = dFTE_diasproy
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                    End If



                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 45A only when captured. Cap2 is an amount; otherwise Cap1 is a monthly amount
    ''' prorated over the period's effective days and capped at 30 times the GetSalarioMinimo_
    ''' value, rounded to whole units. Without capture it stays 0 from the reset. The result is
    ''' fully taxable and added to PGR1.
    ''' </summary>
    Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim dDiasVigentes As Double
        Dim dSalMin As Double
        Dim nTopecanje As Double
        Dim nobase As Double, nDiasMes As Double
        Dim nDiasAnt As Double

        Try
            'Provisión de complemnto de vales finiquitos
            With mCONCEPTOS
                .Item("45A").Total = 0
                mTRABAJADOR.LoadKardexBasico()

                nDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Effective days are DVIG, DVAC, SEPD and DPEND, less DAUS, plus DIASO, so those
                ' counters must be filled first.
                dDiasVigentes = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                dDiasVigentes -= .Item("DAUS").Total
                dDiasVigentes += .Item("DIASO").Total

                nDiasAnt = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
                nDiasAnt -= mANUALES("DAUS").AcumuladoMensual
                nDiasAnt += mANUALES("DIASO").AcumuladoMensual

                nobase = dDiasVigentes + nDiasAnt

                dSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                nTopecanje = dSalMin * 30
                nTopecanje = Math.Round(nTopecanje, 0)

                With .Item("45A")

                    If .Capturado Then
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            ' Example: a Cap1 of 900 over 20 effective days gives 900 / 30 * 20 =
                            ' 600, well under the cap of 7500 that a value of 250 produces.
                            .Total = (.Cap1 / 30) * dDiasVigentes
                            If .Total > nTopecanje Then
                                .Total = nTopecanje
                            End If
                        End If
                    End If

                End With

                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("45A").Total
                mCONCEPTOS.Item("45A").Exento = 0
                mCONCEPTOS.Item("45A").Gravado = mCONCEPTOS.Item("45A").Total - mCONCEPTOS.Item("45A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        With mCONCEPTOS.Item("49Y")
            Try

                ' A captured value is taken in the order Cap1, Cap2, Cap3. Otherwise the balance
                ' under saldo key 64 is used if it exists, and if not, 49Y keeps its existing
                ' Total. No exempt or taxable split is made.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                ElseIf (mSALDOS("64") IsNot Nothing) Then
                    .Total = mSALDOS("64").Saldo
                End If
            Catch ex As Exception
                MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
            End Try

        End With

    End Function

    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        With mCONCEPTOS.Item("49Z")
            Try

                ' Concept 49Z changes only when captured, taking the first non-zero of Cap1, Cap2
                ' and Cap3; otherwise it keeps its value.
                If .Capturado Then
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
            Catch ex As Exception
                MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
            End Try

        End With

    End Function

    ''' <summary>
    ''' Computes the withholding concept 51, or the negative balance 51A, from the monthly taxable
    ''' base, the tax table and the credit table. Each figure is net of what this month's earlier
    ''' payrolls already recorded. Captured values on PGR1, IMP1, CRED, 51 and 51A replace the
    ''' matching step. Being Overridable, it can be replaced in a subclass, and
    ''' ProcesarCalculoFiniquito calls it through Me.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim dBaseGravable As Double
        Dim dCuotaFijaCredito As Double, dCuotaFija As Double
        Dim dDiasPeriodo As Double, dImpuesto As Double, dDiferencia As Double, dLimiteInferior As Double
        Dim oTablaImpuesto As CLS_TABLAS_IMPUESTOS, oTablaSubsidio As CLS_TABLAS_IMPUESTOS, oTablaCredito As CLS_TABLAS_IMPUESTOS
        Dim nPeriodosRestantes As Integer
        Dim dPorcentaje As Double

        Try
            With mCONCEPTOS
                nPeriodosRestantes = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                ' These days only prorate a negative result into 51A; they do not affect a
                ' positive tax.
                dDiasPeriodo = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                If nPeriodosRestantes <= 0 Then
                    nPeriodosRestantes = 1
                End If

                ' A captured PGR1 replaces both this period's taxable total and the month's
                ' accumulation, so its Cap1 must hold the full monthly base.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    dBaseGravable = .Item("PGR1").Total
                Else
                    dBaseGravable = .Item("PGR1").Total + mANUALES("PGR1").AcumuladoMensual
                End If

                ' All three tables are looked up by the same base. The lower limit, fixed fee and
                ' rate used below come from the 113 result, and the credit comes from the 115
                ' result.
                oTablaImpuesto = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dBaseGravable)
                oTablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dBaseGravable)
                oTablaCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dBaseGravable)

                If .Item("IMP1").Capturado Then
                    .Item("IMP1").Total = .Item("IMP1").Cap1
                Else
                    dLimiteInferior = oTablaImpuesto.LimiteInferior
                    dCuotaFija = oTablaImpuesto.CuotaFija
                    dPorcentaje = oTablaImpuesto.Excedente / 100
                    ' Example: a base of 12000 in a bracket with lower limit 10000, rate 20 and
                    ' fixed fee 1000 gives 2000 * 0.2 + 1000 = 1400. With 800 already withheld
                    ' this month, IMP1 is 600.
                    dImpuesto = (dBaseGravable - dLimiteInferior) * dPorcentaje + dCuotaFija
                    .Item("IMP1").Total = dImpuesto - mANUALES("IMP1").AcumuladoMensual
                End If

                If .Item("CRED").Capturado Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                Else
                    dCuotaFijaCredito = oTablaCredito.CuotaFija
                    ' The credit is the table's fixed fee less the credit already recorded this
                    ' month, so a fee of 200 with 150 recorded gives 50.
                    .Item("CRED").Total = dCuotaFijaCredito - mANUALES("CRED").AcumuladoMensual
                End If

                dDiferencia = .Item("IMP1").Total - .Item("CRED").Total
                ' A positive difference is withheld in 51. Otherwise the negative difference is
                ' scaled from a 30-day month to the period's days; for example, -300 over 15 days
                ' gives 51A = -150.
                If dDiferencia > 0 Then
                    .Item("51").Total = dDiferencia
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    dDiferencia = (dDiferencia / 30) * dDiasPeriodo
                    .Item("51A").Total = dDiferencia
                End If

                ' A captured 51 or 51A each zeroes the other. 51A is checked last, so if both are
                ' captured, 51A wins and 51 ends at 0.
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado Then
                    .Item("51A").Total = .Item("51A").Cap1
                    .Item("51").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 53 copies the amount of 45 set earlier by p_45_ValesDespensa_FIN, and a negative 45
    ''' gives 0. A capture uses Cap1 instead.
    ''' </summary>
    Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                ElseIf .Item("45").Total < 0 Then
                    .Item("53").Total = 0
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When not captured and a 54 balance exists, concept 54B adds the 54 and 54A balances and
    ''' twice this period's concept 42, then subtracts what 54B already accumulated this year.
    ''' Example: 5000 + 5000 + 2 * 200 - 3000 = 7400.
    ''' </summary>
    Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim dAcumulado As Double
        Try
            dAcumulado = mANUALES("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                ElseIf (mSALDOS("54") IsNot Nothing) Then
                    ' The If operator evaluates only the chosen branch, so a missing 54A balance
                    ' contributes 0 without being read.
                    .Total = mSALDOS("54").Saldo + If(mSALDOS("54A") Is Nothing, 0, mSALDOS("54A").Saldo) + mCONCEPTOS.Item("42").Total * 2 - dAcumulado
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 58 from a capture, from the fixed gPARAMS02.CuotaSindicalMonto, or as 3 percent
    ''' of the wage for the days worked. With DVIG at 0 and no capture nothing is charged, because
    ''' the total is reset to 0 first.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim dDias As Double, dSalMin As Double
        Try
            With mCONCEPTOS
                dSalMin = gPARAMS02.SalarioMinimoZona
                .Item("58").Total = 0
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                ElseIf .Item("DVIG").Total <> 0 Then
                    ' And binds tighter than Or, so the test reads as (category S, a non-zero
                    ' fixed amount and a company outside the listed keys) or (company 005 with a
                    ' branch other than 005). The second part alone grants the fixed amount,
                    ' whatever the category or the amount.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And _
                       (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And _
                        mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And _
                        mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012" And _
                        mTRABAJADOR.ClaveCompania.Trim <> "009") Or _
                       mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005" Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        dDias = .Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total
                        ' Example: a wage of 400 with DVIG 15, DPEND 0 and DAUS 0 gives 400 * 0.03
                        ' * 15 = 180.
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * dDias
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For companies 009 and 012, category S and at least one payroll day, concept 58A tops the
    ''' month's charge up to 69; with 40 already charged it adds 29. Once 69 or more is reached, the
    ''' existing Total is left unchanged. A capture uses Cap1.
    ''' </summary>
    Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        ElseIf mANUALES("58A").AcumuladoMensual < 69 Then
                            .Item("58A").Total = 69 - mANUALES("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies the same top-up rule as d_58A_SEGURO_VIDA_CROC_FIN_ with a monthly ceiling of 5, so
    ''' with 3 already charged it adds 2.
    ''' </summary>
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        ElseIf mANUALES("58B").AcumuladoMensual < 5 Then
                            .Item("58B").Total = 5 - mANUALES("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 66 is charged only when concept 56 is non-zero. Without a capture, it tops the
    ''' bimonthly accumulation up to gPARAMS02.PolizaSeguroInfonavit and gives 0 once that is
    ''' reached. ProcesarCalculoFiniquito calls it after d_56_CreditoInfonavit, whose total it
    ''' reads.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    ElseIf mANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES("66").AcumuladoBimestral
                    Else
                        .Item("66").Total = 0
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 99 is set only from a captured Cap1; otherwise it keeps its value.
    ''' </summary>
    Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try

    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dtAusentismos As DataTable
        Dim dFechaFin As DateTime, dFechaIni As DateTime
        Dim nIncapacidades As Integer, nAux1 As Integer, nAux2 As Integer
        Dim drIncapacidades() As DataRow
        Dim cWhere As String
        Try
            With mCONCEPTOS
                nAux1 = 0
                nAux2 = 0
                nIncapacidades = 0
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    ' Parameter value A selects the payroll cut-off dates; any other value uses
                    ' the period's own dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        dFechaIni = mPERIODO.FechaCorteInicial
                        dFechaFin = mPERIODO.FechaCorteFinal
                    Else
                        dFechaIni = mPERIODO.FechaInicial
                        dFechaFin = mPERIODO.FechaFinal
                    End If
                    ' A last-movement date inside the window moves the window start up to that
                    ' date, so days before that movement are not counted.
                    If mTRABAJADOR.FechaUltimoMov >= dFechaIni And mTRABAJADOR.FechaUltimoMov <= dFechaFin Then
                        dFechaIni = mTRABAJADOR.FechaUltimoMov
                    End If
                    dtAusentismos = mTRABAJADOR.GetAusentismos()
                    If Not dtAusentismos Is Nothing Then
                        ' Each matching row counts as one day, and when GetAusentismos returns
                        ' Nothing the count stays 0.
                        cWhere = "(fecha_ausentismo>=#" & Format(dFechaIni, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(dFechaFin, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                        drIncapacidades = dtAusentismos.Select(cWhere)
                        nIncapacidades = drIncapacidades.Length
                    End If
                    .Item("DINCAP").Total = nIncapacidades
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts unexcused absences for the worker from the shared gdtFALTAS table, but only when
    ''' gPARAMS02.PagoVigencia is NO. With any other setting and no capture, DIASF is not touched.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dFechaFin As DateTime, dFechaIni As DateTime
        Dim nFaltas As Integer
        Dim drFaltas() As DataRow
        Dim cWhere As String
        Try
            With mCONCEPTOS
                nFaltas = 0
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFechaIni = mPERIODO.FechaCorteInicial
                        dFechaFin = mPERIODO.FechaCorteFinal
                    Else
                        dFechaIni = mPERIODO.FechaInicial
                        dFechaFin = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= dFechaIni And mTRABAJADOR.FechaUltimoMov <= dFechaFin Then
                        dFechaIni = mTRABAJADOR.FechaUltimoMov
                    End If
                    ' Single quotes in the worker key are doubled so the filter expression stays
                    ' valid; rows are matched on the worker key.
                    cWhere = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "')"
                    drFaltas = gdtFALTAS.Select(cWhere)
                    nFaltas = drFaltas.Length
                    ' Payroll type 1 caps the count at 6, so 8 rows give 6.
                    If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And nFaltas > 6 Then
                        nFaltas = 6
                    End If
                    .Item("DIASF").Cap1 = nFaltas
                    .Item("DIASF").Total = nFaltas
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DVIG from a capture, or from the worker's DiasTrabajados less DVAC, clamped at 0; DVAC
    ''' must therefore already be filled. A non-zero Cap1 counts as a capture even without the flag.
    ''' </summary>
    Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim nDias As Integer = 0
        Try
            With mCONCEPTOS
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                ElseIf gPARAMS02.PagoConfianza Then
                    If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
                        ' With PagoConfianza on, a month-end period for a worker not of type SA
                        ' caps the days at 15 before vacation. For example, a 16-day period with
                        ' 16 days worked and 2 of vacation gives 13.
                        If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                            .Item("DVIG").Total = 15 - .Item("DVAC").Total
                        Else
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                    End If
                Else
                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                End If

                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE between the cut-off dates and subtracts
    ''' them from DVIG, clamped at 0. Because it subtracts from the current DVIG, it must run after
    ''' DVIG is set and only once per calculation.
    ''' </summary>
    Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim nAnio As Integer
        Dim dtAusentismos As DataTable
        Dim dFechaFinCorte As DateTime, dFechaIniCorte As DateTime
        Dim nAusentismos As Integer, nMes As Integer
        Dim drAusentismos() As DataRow
        Dim cWhere As String
        Try
            With mCONCEPTOS
                nMes = CInt(mPERIODO.FechaCorteFinal.Month.ToString) - 1
                nAnio = CInt(mPERIODO.FechaCorteFinal.Year.ToString)
                If nMes <= 0 Then
                    nMes = 12
                    nAnio = nAnio - 1
                End If
                dFechaIniCorte = CDate("23/" & nMes & "/" & nAnio)
                dFechaFinCorte = CDate("22/" & mPERIODO.FechaCorteFinal.Month.ToString & "/" & mPERIODO.FechaCorteFinal.Year.ToString)

                dtAusentismos = mTRABAJADOR.GetAusentismos()
                If Not dtAusentismos Is Nothing Then
                    cWhere = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    drAusentismos = dtAusentismos.Select(cWhere)
                    nAusentismos = drAusentismos.Length
                End If

                .Item("DAUS").Total = 0
                .Item("DAUS").Total = nAusentismos
                .Item("DVIG").Total -= .Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rounds the net of PERC minus DEDU to whole units and stores the rounding difference in REDO.
    ''' Adding REDO to DEDU keeps PERC minus DEDU equal to TOTA. Example: a net of 1234.56 gives
    ''' TOTA 1235 and REDO -0.44. Math.Round rounds halves to even, so a net of 1234.50 gives TOTA
    ''' 1234 and REDO 0.50.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dRedondeo As Double, dTotal As Double
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                dTotal = Math.Round(.Item("TOTA").Total, 0)
                dRedondeo = .Item("TOTA").Total - dTotal
                dRedondeo = Math.Round(dRedondeo, 2)
                .Item("REDO").Total = dRedondeo
                .Item("TOTA").Total = dTotal
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Distributes one exempt allowance across concepts 32, 32A and 33 in that order, then writes
    ''' each EX item and each Exento and Gravado pair. The allowance is gPARAMS02.SalarioMinimoDf
    ''' times 90 times the worker's Antiguedad rounded to whole years. It must run after all three
    ''' amounts are final.
    ''' </summary>
    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim d33 As Double, d32A As Double, d32 As Double
        Dim dEx33 As Double, dEx32A As Double, dEx32 As Double
        Dim nAnios As Integer
        Dim dSalMin As Double, dTope As Double, dTotal As Double
        Try
            ' Math.Round rounds halves to even, so 2.5 years counts as 2 and 3.5 as 4.
            nAnios = CInt(Math.Round(mTRABAJADOR.Antiguedad, 0))
            dSalMin = gPARAMS02.SalarioMinimoDf
            dTope = dSalMin * 90 * nAnios
            dTotal = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total
            d32 = mCONCEPTOS.Item("32").Total
            d32A = mCONCEPTOS.Item("32A").Total
            d33 = mCONCEPTOS.Item("33").Total
            dEx32 = 0
            dEx32A = 0
            dEx33 = 0

            ' Example: a value of 250 and 5 years give an allowance of 112500. With 32 = 80000,
            ' 32A = 20000 and 33 = 30000, the total of 130000 exceeds it, so EX32 = 80000, EX32A =
            ' 20000 and EX33 = 12500, leaving 17500 of 33 taxable. When 32 alone reaches the
            ' allowance, 32A and 33 get no exemption.
            If dTotal > 0 Then
                If dTotal <= dTope Then
                    dEx32 = d32
                    dEx32A = d32A
                    dEx33 = d33
                ElseIf d32 >= dTope Then
                    dEx32 = dTope
                Else
                    dEx32 = d32
                    If d32A >= dTope - dEx32 Then
                        dEx32A = dTope - dEx32
                    Else
                        dEx32A = d32A
                        If d33 >= dTope - dEx32 - dEx32A Then
                            dEx33 = dTope - dEx32 - dEx32A
                        Else
                            dEx33 = d33
                        End If
                    End If
                End If
            Else
                dEx32 = 0
                dEx32A = 0
                dEx33 = 0
            End If

            mCONCEPTOS.Item("EX32").Total = dEx32
            mCONCEPTOS.Item("EX32A").Total = dEx32A
            mCONCEPTOS.Item("EX33").Total = dEx33
            mCONCEPTOS.Item("32").Exento = dEx32
            mCONCEPTOS.Item("32A").Exento = dEx32A
            mCONCEPTOS.Item("33").Exento = dEx33
            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs the whole settlement calculation in one fixed sequence on the shared concept
    ''' collections. Each step reads totals written by the steps before it, so moving a call changes
    ''' results. One Try wraps the whole sequence, so an exception reaching this level stops every
    ''' later step.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mFINIQUITO As CLS_FINIQUITO, _
                            ByVal LiqPrestamos As Boolean)
        Try
            With Me
                ' The absence and day counters come first because the earnings and deductions
                ' below read those day counts.
                .c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' SEPD is filled only for SEMANAL periods; for other periods it keeps whatever it
                ' held.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_20A must come before p_21 because it may hand its vacation days to concept 21
                ' and mark that concept captured.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ' The exempt split for 32, 32A and 33 runs only after all three are set and before
                ' PERC and PGR1 are totalled.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PERC, EXEN and PGR1 are totalled before the tax step, which reads PGR1.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
                ' Values 1 and 3 use this class's d_51_ISPT_ProyectaSUBSMen_FIN, value 2 uses
                ' d_51_ISPT_Proyecta, and any other value skips the tax step.
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case 1
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2
                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' d_56 and d_66 run only when DVIG is positive, and d_66 reads the 56 total, so
                ' their order matters.
                If mCONCEPTOS.Item("DVIG").Total > 0 Then
                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If
                .d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                If mCONCEPTOS.Item("DVIG").Total > 0 Then
                    .d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End If
                .d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PERC is totalled a second time so it reflects every earning up to this point,
                ' and DEDU is totalled after all deductions.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
