' Computes an employee's settlement by running a fixed sequence of calculation methods over one
' shared CLS_COLLECTION_CONCEPTOS keyed by concept code. Some of these methods are inherited, some
' are overridden here and some are added here. Day counts such as DVIG, DVAC and DAUS are written
' first and read by the perception methods. Perceptions then add their taxable parts to
' accumulators such as PGR1 and PGR2, and their exempt parts to EX-coded concepts and EXEN; the
' ISR, IMSS and closing-total methods read those afterwards. Results travel only through the
' collection, so the call order in ProcesarCalculoFiniquito carries every dependency between
' steps.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Settlement calculator built on CLS_LORVEZA. Each method fills Total, Exento and Gravado for
''' concept codes in mCONCEPTOS. A captured Cap value takes precedence over the calculation.
''' Errors are shown in a message box and then ignored.
''' </summary>
Public Class CLS_LORVEZA_fin
    Inherits CLS_LORVEZA


    '--- 01 SUELDO ---------------------------------------------------------------
    '-----------------------------------------------------------------------------
    Public Function p_01_SUELDO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Fills concept 01 from the worked days in DVIG. Like the other calculation functions in
        ' this class, it declares no return type and never assigns a return value, so callers get
        ' nothing back; its whole output is the set of collection entries it writes.
        Dim SalarioDiario_Ant, SalarioDiario_Act As Double

        ' The three nested With blocks supply no context that the body uses, because every member
        ' below is qualified with its object name.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' Si el Trabajador ingreso despues de la fecha del periodo final
                        If mTRABAJADOR.FechaAlta > mPERIODO.FechaFinal Or mTRABAJADOR.FechaIngreso > mPERIODO.FechaFinal Then
                            ' A worker whose FechaAlta or FechaIngreso falls after the period end
                            ' earns no salary. On this path Exento, Gravado and the PGR1 addition
                            ' are skipped, so those entries keep whatever they already held.
                            mCONCEPTOS("01").Total = 0
                        Else
                            ' Calcula el Sueldo ---------------------------------------------------
                            If mCONCEPTOS("01").Capturado Then
                                ' Captured input takes precedence. A nonzero Cap1 is a day count,
                                ' and a nonzero Cap2 is a fixed amount used as is; with both zero
                                ' the salary is 0.
                                If mCONCEPTOS("01").Cap1 <> 0 Then
                                    ' Copying the captured days into DVIG has effects beyond this
                                    ' concept: vales (45), ISR (51) and IMSS (52) all read
                                    ' DVIG.Total as the worked days, so a captured day count
                                    ' changes their results too.
                                    mCONCEPTOS("DVIG").Total = mCONCEPTOS("01").Cap1
                                    mCONCEPTOS("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("01").Cap1
                                Else
                                    ' Cap2 is only consulted when Cap1 is zero; for example Cap1 0
                                    ' and Cap2 4500 yields a total of exactly 4500, whatever
                                    ' SueldoDiario is.
                                    If mCONCEPTOS("01").Cap2 <> 0 Then
                                        mCONCEPTOS("01").Total = mCONCEPTOS("01").Cap2
                                    Else
                                        mCONCEPTOS("01").Total = 0
                                    End If
                                End If
                            Else
                                '----------------------------------------------------------------------------------------------------------
                                'NUEVOS CALCULOS CON EL NUEVO FORMATO  22/07/2018
                                '----------------------------------------------------------------------------------------------------------
                                mCONCEPTOS("01").Cap1 = mCONCEPTOS("DVIG").Total 'dias trabajados

                                ' MovimientoEnPeriodoActual decides whether the salary changed in
                                ' the period. When it did, DiasMovimiento counts the days at the
                                ' current SueldoDiario and the remaining DVIG days are paid at
                                ' SalarioAnterior. Example: DVIG 15, DiasMovimiento 5,
                                ' SueldoDiario 300, SalarioAnterior 250 gives 5 × 300 + 10 × 250 =
                                ' 4000.
                                If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaFinal, mTRABAJADOR.FechaBaja) Then

                                    SalarioDiario_Act = mTRABAJADOR.SueldoDiario * mTRABAJADOR.DiasMovimiento
                                    SalarioDiario_Ant = mTRABAJADOR.SalarioAnterior * (mCONCEPTOS("DVIG").Total - mTRABAJADOR.DiasMovimiento)

                                    ' The Cap fields record the split for display: Cap1 holds the
                                    ' days at the current wage, Cap2 the current wage and Cap3 the
                                    ' days at the previous wage. These values replace the plain
                                    ' DVIG copy stored in Cap1 just above.
                                    mCONCEPTOS("01").Cap1 = mTRABAJADOR.DiasMovimiento 'Dias Trabajados con el Salario Actual
                                    mCONCEPTOS("01").Cap2 = mTRABAJADOR.SueldoDiario 'Salario Actual
                                    mCONCEPTOS("01").Cap3 = mCONCEPTOS("DVIG").Total - mTRABAJADOR.DiasMovimiento

                                    mCONCEPTOS("01").Total = SalarioDiario_Act + SalarioDiario_Ant
                                Else
                                    ' Without a salary movement the whole DVIG count is paid at
                                    ' SueldoDiario; for example 15 days at 300 gives 4500, and
                                    ' Cap1 keeps the DVIG copy.
                                    mCONCEPTOS("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("DVIG").Total 'dias trabajados
                                End If
                            End If

                            '----------------------------------------------------------------------------------------------------------
                            mCONCEPTOS("01").Exento = 0
                            ' Salary has no exempt part, so Gravado equals Total.
                            mCONCEPTOS("01").Gravado = mCONCEPTOS("01").Total - mCONCEPTOS("01").Exento
                            ' PGR1 is the taxable base that d_51_ISPT_ later reads. It is built
                            ' with +=, so this method must run once per calculation or the salary
                            ' is counted twice.
                            mCONCEPTOS("PGR1").Total += mCONCEPTOS("01").Total
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' Any exception is only shown. Entries already written in the collection stay as they
            ' are, and the caller's sequence continues with the next step.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    '--- 10 HORAS EXTRAS ---------------------------------------------------------
    '-----------------------------------------------------------------------------
    Public Overrides Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        'SALARIO MAXIMO PARA EXENTAR 
        Dim _diaSalMin, _MaxExentoHE As Double
        ' Prices the captured overtime concepts. Concept 10 is paid as double hours and 11 as
        ' triple hours; 17 and 18 are paid as double full days. The double-paid concepts are split
        ' into exempt and taxable parts under one shared ceiling, five minimum daily wages times a
        ' factor of 1 or 2. Exempt parts go to EX10, EX17 and EX18 and then into EXEN, and taxable
        ' parts go to PGR1. The mCONCEPTOSHrs collection is not read here.
        Dim _horasDobles As Integer

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Clearing 10, 11 and EX10 keeps earlier values out of this run. EX17 and
                        ' EX18 are not cleared, so when 17 or 18 is not captured, EXEN receives
                        ' whatever those two entries already hold.
                        .Item("10").Total = 0
                        .Item("11").Total = 0
                        .Item("EX10").Total = 0

                        ' The factor depends only on the hours captured in concept 10: Cap1 of 6
                        ' gives 1, and Cap1 of 10 gives 2, which doubles the exempt ceiling for
                        ' 10, 17 and 18 alike.
                        _horasDobles = IIf(.Item("10").Cap1 < 9, 1, 2)

                        If .Item("10").Capturado Then
                            ' The minimum wage is looked up only when a concept that needs it is
                            ' captured. Each block recomputes the same ceiling, so the blocks do
                            ' not depend on one another for it.
                            _diaSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                            _MaxExentoHE = _diaSalMin * 5 * _horasDobles '2016

                            ' The hourly rate is SueldoDiario / 8, paid twice per hour. For
                            ' example, SueldoDiario 400 and Cap1 of 6 hours give 50 × 2 × 6 = 600.
                            .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1

                            ' At or below the minimum daily wage the whole amount is exempt.
                            ' Nothing is added to PGR1 in that case.
                            If mTRABAJADOR.SueldoDiario <= _diaSalMin Then
                                .Item("EX10").Total = .Item("10").Total
                                .Item("10").Exento = .Item("10").Total
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            Else
                                ' Above the minimum wage, half of the amount is exempt, up to the
                                ' ceiling. With a minimum wage of 200 and a factor of 1 the
                                ' ceiling is 1000, so a total of 600 gives EX10 300, Gravado 300
                                ' and adds 300 to PGR1.
                                If .Item("10").Total / 2 <= _MaxExentoHE Then
                                    .Item("EX10").Total = .Item("10").Total / 2
                                    .Item("PGR1").Total += .Item("10").Total / 2
                                    .Item("10").Exento = .Item("10").Total / 2
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                Else
                                    ' When half of the total exceeds the ceiling, the exemption
                                    ' stops at the ceiling and the rest is taxable. For example, a
                                    ' total of 2400 has a half of 1200, which is more than 1000,
                                    ' so EX10 is 1000 and PGR1 receives 1400.
                                    .Item("EX10").Total = _MaxExentoHE
                                    .Item("PGR1").Total += .Item("10").Total - _MaxExentoHE
                                    .Item("10").Exento = _MaxExentoHE
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                End If
                            End If
                        End If

                        ' Triple hours use a factor of 3 on the hourly rate and are fully taxable:
                        ' SueldoDiario 400 and 2 hours give 50 × 3 × 2 = 300, all added to PGR1.
                        If .Item("11").Capturado Then
                            .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                            .Item("PGR1").Total += .Item("11").Total
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        End If

                        ' Concept 17 draws on the same ceiling as 10. The tests below subtract
                        ' what EX10 has already used, so 10 must be priced before 17.
                        If .Item("17").Capturado Then
                            _diaSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                            _MaxExentoHE = _diaSalMin * 5 * _horasDobles  '2016

                            ' There is no /8 divisor here, so Cap1 is multiplied by a full daily
                            ' wage: SueldoDiario 400 and Cap1 of 1 give 800.
                            .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1

                            If mTRABAJADOR.SueldoDiario <= _diaSalMin Then
                                .Item("EX17").Total = .Item("17").Total
                                .Item("17").Exento = .Item("17").Total
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            Else
                                ' The ceiling is cumulative: half of 17 plus the exemption already
                                ' granted to 10 must fit within it.
                                If .Item("17").Total / 2 + .Item("EX10").Total <= _MaxExentoHE Then
                                    .Item("EX17").Total = .Item("17").Total / 2
                                    .Item("PGR1").Total += .Item("17").Total / 2
                                    .Item("17").Exento = .Item("17").Total / 2
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                Else
                                    ' Only the remaining room is exempt. With a ceiling of 1000,
                                    ' EX10 at 300 and a 17 total of 2000, the test 1000 + 300 >
                                    ' 1000 fails, so EX17 = 700, and PGR1 and Gravado each receive
                                    ' 2000 − 700 = 1300.
                                    .Item("EX17").Total = _MaxExentoHE - .Item("EX10").Total
                                    .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                                    .Item("17").Exento = _MaxExentoHE - .Item("EX10").Total
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                End If
                            End If
                        End If

                        ' Concept 18 repeats the same rules, now sharing the ceiling with both
                        ' EX10 and EX17, so it must be priced after both.
                        If .Item("18").Capturado Then
                            _diaSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                            _MaxExentoHE = _diaSalMin * 5 * _horasDobles  '2016

                            .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1

                            If mTRABAJADOR.SueldoDiario <= _diaSalMin Then
                                .Item("EX18").Total = .Item("18").Total
                                .Item("18").Exento = .Item("18").Total
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            Else
                                ' The test combines half of 18 with the exemptions already granted
                                ' to 10 and 17. Whatever room the earlier concepts left is all
                                ' that 18 can use.
                                If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= _MaxExentoHE Then
                                    .Item("EX18").Total = .Item("18").Total / 2
                                    .Item("PGR1").Total += .Item("18").Total / 2
                                    .Item("18").Exento = .Item("18").Total / 2
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                Else
                                    ' The exemption for 18 is the ceiling minus EX10 and EX17, and
                                    ' everything above that is taxable.
                                    .Item("EX18").Total = _MaxExentoHE - .Item("EX10").Total - .Item("EX17").Total
                                    .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                                    .Item("18").Exento = _MaxExentoHE - .Item("EX10").Total - .Item("EX17").Total
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                End If
                            End If
                        End If

                        ' EXEN is also fed by other steps, such as vales (EX49), so the exemptions
                        ' are added to it rather than assigned.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    '--- 20 VACACIONES ---------------------------------------------------
    '----------------------------------------------------------------------
    Public Function p_20A_VACACIONES_prop_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        ' Pays proportional vacation (20A) from the days elapsed since the last anniversary of
        ' FechaIngreso up to FechaBaja, inclusive. A captured Cap1 is read as days and a captured
        ' Cap2 as an amount. The result has no exempt part, and all of it is added to PGR1.
        ' Because the innermost With is mCONCEPTOS, each .Item call below refers to a concept.
        Dim ValorDia, DiasVacPro, Total, PrimaVac As Double
        Dim Fecha As Date
        Dim dias As Integer


        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    'DIAS VACACIONES PROPORCIONALES
                    If .Item("20A").Capturado Then
                        ' Captured days are paid at SueldoDiario: Cap1 of 4 with a wage of 300
                        ' gives 1200.
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            If .Item("20A").Cap2 <> 0 Then
                                .Item("20A").Total = .Item("20A").Cap2
                            Else
                                .Item("20A").Total = 0
                            End If
                        End If

                        ' A captured result is treated like a computed one: it is fully taxable
                        ' and added to PGR1.
                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    Else
                        'numero de dias trabajador del periodo
                        'obtengo ultimo aniversario
                        Fecha = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)
                        ' fnUltimoAniversario is measured from the current date, not from
                        ' FechaBaja. When FechaBaja comes before that anniversary, the window
                        ' start moves back exactly one year, and it moves only once.
                        If mTRABAJADOR.FechaBaja < Fecha Then
                            Fecha = DateAdd(DateInterval.Year, -1, Fecha)
                        End If

                        ' DateDiff alone excludes the end day; adding 1 includes FechaBaja, so a
                        ' FechaBaja on the anniversary itself counts as 1 day.
                        dias = DateDiff(DateInterval.Day, Fecha, mTRABAJADOR.FechaBaja) + 1

                        ' The annual entitlement is spread over 365 days. For example,
                        ' PrestacionVacaciones 12 and 73 days give 12 / 365 × 73 = 2.4 days, and
                        ' at a wage of 300 the total is 720.
                        ValorDia = mTRABAJADOR.PrestacionVacaciones / 365
                        DiasVacPro = ValorDia * dias

                        Total = DiasVacPro * mTRABAJADOR.SueldoDiario
                        PrimaVac = (Total + .Item("20A").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                        ' Cap1 receives the fractional day count so that the days shown match the
                        ' amount.
                        .Item("20A").Cap1 = DiasVacPro
                        .Item("20A").Total = Total

                        ' The whole proportional vacation amount is taxable and is added to PGR1.
                        .Item("PGR1").Total += Total

                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                Catch ex As Exception
                    MessageBox.Show("CLS_LORVEZA_fin.p_20A_VACACIONES_prop_ : " & ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Computes the year-end bonus (30) and splits it against an annual exempt ceiling: 30 minimum
    ''' daily wages minus the EX30 already exempted this year according to mANUALES. Unlike most
    ''' perceptions here, the taxable part goes to PGR2, not PGR1. When 30 is not captured, the
    ''' bonus is prorated over the days from the later of January 1 of the FechaBaja year and
    ''' FechaIngreso, up to FechaBaja. Counted absences are subtracted from those days.
    ''' </summary>
    Public Overrides Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim _DAguinaldo, DiasAguinaldoIn As Double
        Dim Fecha_Ini As Date
        Dim Days As Integer
        Dim TotalAguinaldo, Aguinaldo_Ex_Max As Double

        Dim DT As DataTable

        Dim dr() As DataRow
        Dim cadena As String
        Dim diasAus As Integer

        Try
            With mCONCEPTOS
                ' Here both Cap1 and Cap2 are amounts. This differs from most concepts in this
                ' class, where Cap1 counts days.
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    Else
                        If .Item("30").Cap2 <> 0 Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If
                    End If
                Else
                    ' Inside this block, members that start with a dot, such as .FechaBaja, refer
                    ' to the worker. After End With they refer to mCONCEPTOS again, which is how
                    ' .Item works in the exemption section below.
                    With mTRABAJADOR

                        ' The window starts on January 1 of the FechaBaja year.
                        Fecha_Ini = New Date(.FechaBaja.Year, 1, 1)
                        ' A worker hired during the FechaBaja year accrues only from the hire
                        ' date.
                        If .FechaIngreso >= Fecha_Ini Then
                            Fecha_Ini = .FechaIngreso  'Fecha de Ingreso
                        End If

                        'caclulo para substraer las faltas
                        DT = mTRABAJADOR.GetAusentismos

                        ' Without an absence table, diasAus stays 0. Date literals between # signs
                        ' in a DataTable filter are read in month/day/year order, hence the
                        ' format. Each row of type F, P, X or S within the window removes one day.
                        If Not DT Is Nothing Then
                            cadena = "(fecha_ausentismo>=#" & Format(Fecha_Ini, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            dr = DT.Select(cadena)
                            diasAus = dr.Length
                        End If

                        ' DateDiff counts whole days and excludes the start day; for example, a
                        ' FechaBaja 89 days after the window start gives 89.
                        Days = DateDiff(DateInterval.Day, Fecha_Ini, .FechaBaja)

                        Days = Days - diasAus 'Resto las faltas que tuvo

                        ' Adding 1 includes both ends, so 89 − 2 absences + 1 = 88 days. A
                        ' FechaBaja before the window start gives 0 days, whatever the absences
                        ' are.
                        If .FechaBaja >= Fecha_Ini Then
                            Days += 1
                        Else
                            Days = 0
                        End If

                        ' The annual entitlement is spread over 365 days. PrestacionAguinaldo 15
                        ' and 88 days give 15 / 365 × 88 ≈ 3.616 days, which at a wage of 300 is ≈
                        ' 1084.93.
                        _DAguinaldo = .PrestacionAguinaldo / 365

                        DiasAguinaldoIn = _DAguinaldo * Days

                        TotalAguinaldo = DiasAguinaldoIn * .SueldoDiario

                        ' Cap1 receives the fractional days, so a later rerun of this step sees a
                        ' value in Cap1. Only Capturado decides whether that value is used.
                        mCONCEPTOS.Item("30").Cap1 = _DAguinaldo * Days
                        mCONCEPTOS.Item("30").Total = TotalAguinaldo

                    End With
                End If

                '---------------------------------------------------------------------------------------------------
                'CALCULA EXENTO MAXIMO DE AGUINALDO -- 2016
                '---------------------------------------------------------------------------------------------------
                Aguinaldo_Ex_Max = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30  '2016
                ' The exemption already used in the year reduces what is left. The result is
                ' clamped at zero, so a used-up ceiling exempts nothing instead of going negative.
                Aguinaldo_Ex_Max -= mANUALES("EX30").AcumuladoAnual

                Aguinaldo_Ex_Max = IIf(Aguinaldo_Ex_Max < 0, 0, Aguinaldo_Ex_Max)

                ' The split applies to captured and computed totals alike. Example: minimum wage
                ' 200 gives 6000; with 5500 already used, 500 remains, so a total of 1084.93 gives
                ' EX30 500 and adds 584.93 to PGR2.
                If .Item("30").Total > Aguinaldo_Ex_Max Then
                    .Item("EX30").Total = Aguinaldo_Ex_Max
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = Aguinaldo_Ex_Max
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' Within the ceiling the whole bonus is exempt, and PGR2 receives 0.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

                '---------------------------------------------------------------------------------------------------
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_LORVEZA_fin.p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    '--- 32 GRATIFICACIONES POR RETIRO -----------------------------------------------------
    '---------------------------------------------------------------------------------------
    Public Function p_32_GRATIFICACION_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mFINIQUITO As CLS_FINIQUITO)


        ' Sets concept 32 from captured input or from the CLS_FINIQUITO amounts. The order is a
        ' fixed amount, then months at 30 days each, then days. When none of these is nonzero and
        ' nothing is captured, concept 32 keeps its earlier Total. Exento and Gravado are not set
        ' here; c_EXENTOS_INDEMNIZACION_ sets them after 32, 32A, 32B and 33 all exist.
        Try
            With mCONCEPTOS
                If .Item("32").Capturado Then
                    If .Item("32").Cap1 <> 0 Then
                        .Item("32").Total = .Item("32").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Item("32").Cap2 <> 0 Then
                            .Item("32").Total = .Item("32").Cap2
                        Else
                            .Item("32").Total = 0
                        End If
                    End If
                Else
                    ' A given amount is used as the Total, and Cap1 shows the days it represents:
                    ' 27000 at a wage of 300 is 90 days.
                    If mFINIQUITO.IndemnizacionMonto <> 0 Then
                        .Item("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                        .Item("32").Total = mFINIQUITO.IndemnizacionMonto
                    Else
                        If mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months are converted at 30 days each: 3 months gives Cap1 90 and, at
                            ' 300 per day, a Total of 27000.
                            .Item("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Item("32").Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                        Else
                            ' Days are used only when both the amount and the months are zero.
                            If mFINIQUITO.IndeminizacionDias <> 0 Then
                                .Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                                .Item("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                            End If

                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_LORVEZA_fin.p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
        End Try
    End Function
    '-------------------------------------------------------------------------------------------------------------------
    '--- 32A ----- INDEMNIZACION-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------------------------------------
    Public Function p_32A_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mFINIQUITO As CLS_FINIQUITO)

        ' Mirrors the concept-32 rules for concept 32A, taking its inputs from the Antiguedad
        ' amount, months and days of mFINIQUITO instead. As with 32, the exempt split is done
        ' later by c_EXENTOS_INDEMNIZACION_.
        Try
            With mCONCEPTOS
                If .Item("32A").Capturado Then
                    If .Item("32A").Cap1 <> 0 Then
                        .Item("32A").Total = .Item("32A").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Item("32A").Cap2 <> 0 Then
                            .Item("32A").Total = .Item("32A").Cap2
                        Else
                            .Item("32A").Total = 0
                        End If
                    End If
                Else
                    ' The precedence is amount, then months, then days; all three zero and not
                    ' captured leaves 32A unchanged.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Item("32A").Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Item("32A").Total = mFINIQUITO.AntiguedadMonto
                    Else
                        If mFINIQUITO.AntiguedadMeses <> 0 Then
                            ' Example: AntiguedadMeses 2 gives Cap1 60 and, at 300 per day, a
                            ' Total of 18000.
                            .Item("32A").Cap1 = mFINIQUITO.AntiguedadMeses * 30
                            .Item("32A").Total = (mFINIQUITO.AntiguedadMeses * 30) * mTRABAJADOR.SueldoDiario
                        Else
                            If mFINIQUITO.AntiguedadDias <> 0 Then
                                .Item("32A").Cap1 = mFINIQUITO.AntiguedadDias
                                .Item("32A").Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                            End If

                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_LORVEZA_fin.p_32A_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
    '-------------------------------------------------------------------------------------------------------------------
    '--- 33 PRIMA DE ANTIGUEDAD ------------------------------------------------------------
    '---------------------------------------------------------------------------------------
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mFINIQUITO As CLS_FINIQUITO)

        ' Pays concept 33 on a daily base that is capped at twice the minimum wage. Computed
        ' values use PrimaAntiguedad days per unit of Antiguedad; a captured Cap1 is days and a
        ' captured Cap2 is an uncapped amount. The exempt split is left to
        ' c_EXENTOS_INDEMNIZACION_.
        Dim dobleSalMin As Double

        Try
            dobleSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 2

            With mCONCEPTOS
                If .Item("33").Capturado Then
                    If .Item("33").Cap1 <> 0 Then
                        ' The cap applies to captured days as well: with a minimum wage of 200 the
                        ' cap is 400, so a wage of 500 is paid at 400 × Cap1, while a wage of 350
                        ' is paid at 350 × Cap1.
                        If mTRABAJADOR.SueldoDiario > dobleSalMin Then
                            .Item("33").Total = .Item("33").Cap1 * dobleSalMin   ' Tope Ap. Salarial Exenta 2*Salario Minimo
                        Else
                            .Item("33").Total = .Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        ' A captured Cap2 amount is taken as is, without the cap.
                        If .Item("33").Cap2 <> 0 Then
                            .Item("33").Total = .Item("33").Cap2
                        Else
                            .Item("33").Total = 0
                        End If
                    End If

                Else
                    ' Computed form: daily base × PrimaAntiguedad × Antiguedad. With a wage of
                    ' 500, a cap of 400, PrimaAntiguedad 12 and Antiguedad 5, the total is 400 ×
                    ' 12 × 5 = 24000; with a wage of 350 it is 350 × 12 × 5 = 21000.
                    If mTRABAJADOR.SueldoDiario > dobleSalMin Then
                        .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Item("33").Total = dobleSalMin * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad  'Veces Salario Minimo
                    Else
                        .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad  'Veces Sueldo
                    End If


                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_LORVEZA_fin.p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    '--- 45 VALES DE DESPENSA ----------------------------------------------
    '-----------------------------------------------------------------------
    Public Overrides Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Computes the vales amount (45) as a monthly parameter prorated by worked days. The
        ' amount is rounded to a whole number and split into an exempt part, capped at minimum
        ' wage × days, and a taxable part. The exempt part is written to EX49 and added to EXEN,
        ' and the taxable part is added to PGR1. A captured Cap1 replaces the computed amount but
        ' still goes through the rounding and the split.
        Dim diasDelMes, SalMinimo, SalMinimoEx, TopeDespensas As Double
        Dim Total, Exento As Double

        Dim diasTrabajados As Double
        Dim SalromeDespenaTopehastamontrare As Double

        Dim _periodo As CLS_PERIODO
        Try
            _periodo = mPERIODO
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The day count also includes the previous-period DVIG and DVAC kept on the
                    ' worker, and the pending days (DPEND).
                    diasTrabajados = .Item("DVIG").Total + .Item("DVAC").Total _
                                        + mTRABAJADOR.DVIG_anterior _
                                        + mTRABAJADOR.DVAC_anterior + .Item("DPEND").Total

                    ' The same minimum wage later sets the exempt ceiling.
                    SalMinimo = GetSalarioMinimo_(mTRABAJADOR, _periodo)
                    TopeDespensas = SalMinimo * 15.2
                    TopeDespensas = System.Math.Round(TopeDespensas)

                    ' A captured 45 looks only at Cap1; Cap2 and Cap3 are not consulted.
                    If .Item("45").Capturado Then
                        If .Item("45").Cap1 <> 0 Then
                            Total = .Item("45").Cap1
                        Else
                            Total = 0
                        End If
                    Else
                        ' After an alta (A) or reingreso (R) inside the period, the day count is
                        ' replaced by the days from that movement to the period end, inclusive.
                        ' DateDiff with DayOfYear counts days exactly as Day does.
                        If (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") And _
                                mTRABAJADOR.FechaUltimoMov >= _periodo.FechaInicial And _
                                mTRABAJADOR.FechaUltimoMov <= _periodo.FechaFinal Then
                            diasTrabajados = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, _periodo.FechaFinal) + 1
                        End If

                        ' Worker types SA and SB use ValesDespensaSc, and all others use
                        ' ValesDespensaCc. In both cases the amount is prorated by the days in the
                        ' calendar month of the period start and capped at the full amount: 1000
                        ' over a 30-day month for 15 days gives 500, and 35 days would give
                        ' 1166.67, capped to 1000.
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                            SalromeDespenaTopehastamontrare = gPARAMS02.ValesDespensaSc
                            diasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            Total = (SalromeDespenaTopehastamontrare / diasDelMes) * diasTrabajados

                            If Total > SalromeDespenaTopehastamontrare Then
                                Total = SalromeDespenaTopehastamontrare
                            End If
                        Else
                            SalromeDespenaTopehastamontrare = gPARAMS02.ValesDespensaCc
                            diasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            Total = (SalromeDespenaTopehastamontrare / diasDelMes) * diasTrabajados

                            If Total > SalromeDespenaTopehastamontrare Then
                                Total = SalromeDespenaTopehastamontrare
                            End If
                        End If
                    End If

                    ' The rounding sends only fractions strictly above .5 up: 500.6 becomes 501,
                    ' while 500.5 and 500.4 both become 500.
                    If Total - System.Convert.ToDouble(System.Decimal.Truncate(Total)) > 0.5 Then
                        Total = System.Convert.ToDouble(System.Decimal.Add(System.Decimal.Truncate(Total), System.Decimal.One))
                    Else
                        Total = System.Convert.ToDouble(System.Decimal.Truncate(Total))
                    End If

                    .Item("45").Total = Total
                    ' The exempt ceiling is minimum wage × worked days. A minimum wage of 200 for
                    ' 15 days gives 3000, so a 500 vales amount is fully exempt; an amount of 3500
                    ' would exempt 3000 and tax 500.
                    SalMinimoEx = SalMinimo * diasTrabajados
                    Exento = IIf(.Item("45").Total <= SalMinimoEx, .Item("45").Total, SalMinimoEx)


                    ' The exempt part is both stored in EX49 and added to EXEN, so EXEN depends on
                    ' this step running exactly once.
                    .Item("EX49").Total = Exento
                    .Item("EXEN").Total += .Item("EX49").Total
                    .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total

                    .Item("45").Exento = Exento
                    .Item("45").Gravado = .Item("45").Total - .Item("45").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '--- 51 ISR -------------------------------------------------------------
    '------------------------------------------------------------------------
    Public Overrides Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Computes the ISR withholding (51) and the subsidy (SUPE) from PGR1. It converts the
        ' taxable income to a monthly base by dividing by days and multiplying by 30.4166, looks
        ' up the tax tables, and scales the tax back to the actual days. Except in the first
        ' period of a month, the calculation is cumulative: the month's earlier income and days
        ' from mANUALES are included, and the tax and subsidy already recorded are subtracted. A
        ' captured 51 or 51S replaces the computed value.
        Dim _SeisimestresPeriodos As Double
        Dim CuotaFija, ISRPagarProv_anual, Excedente, Subs, ISRPagar As Double
        Dim LimiteInferior As Double
        Dim diasTrabajados, diasAcumulados As Double
        Dim TblImpuestos, TblImpuestos_CS, TblImpuestos_SC As CLS_TABLAS_IMPUESTOS
        Dim _periodo As CLS_PERIODO

        Try
            With mTRABAJADOR
                _periodo = mPERIODO

                With mCONCEPTOS
                    If .Item("51").Capturado Then
                        ' The three comparisons together hold for every Double except NaN, so a
                        ' captured 51 takes Cap1 even when Cap1 is zero.
                        If .Item("51").Cap1 < 0 Or .Item("51").Cap1 > 0 Or .Item("51").Cap1 = 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        End If
                    Else
                        '--------------------------------------------------------------------------------------------
                        diasTrabajados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                        ' Days already processed earlier in the same month come from the monthly
                        ' accumulations in mANUALES and are used only when the period is not the
                        ' first of the month.
                        diasAcumulados = mANUALES("DVIG").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual

                        ' The first nonzero of Cap1, Cap2 and Cap3 replaces the PGR1 total
                        ' before the base is built, so it follows the same day rules.
                        If .Item("PGR1").Cap1 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                        ElseIf .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                        ElseIf .Item("PGR1").Cap3 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap3
                        End If

                        ' In the first period of a month only the current income and days count.
                        ' In later periods, income and days are combined with the month's
                        ' accumulated values, so the tax is recomputed for the whole month to
                        ' date.
                        If _periodo.IsMesInicio Then
                            If diasTrabajados > 0 Then
                                ' Example: PGR1 6000 over 15 days gives 6000 / 15 × 30.4166 =
                                ' 12166.64. With zero days the raw PGR1 total is used unscaled.
                                _SeisimestresPeriodos = .Item("PGR1").Total / diasTrabajados * 30.4166
                            Else
                                _SeisimestresPeriodos = .Item("PGR1").Total
                            End If
                        Else
                            If diasTrabajados + diasAcumulados > 0 Then
                                _SeisimestresPeriodos = (.Item("PGR1").Total + mANUALES("PGR1").AcumuladoMensual) / (diasTrabajados + diasAcumulados) * 30.4166
                            Else
                                _SeisimestresPeriodos = .Item("PGR1").Total + mANUALES("PGR1").AcumuladoMensual
                            End If
                        End If

                        ' Each table is looked up by the same monthly base. Table 113 supplies the
                        ' tax bracket and table 115 the subsidy amount.
                        TblImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(_SeisimestresPeriodos)
                        TblImpuestos_CS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(_SeisimestresPeriodos)
                        TblImpuestos_SC = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(_SeisimestresPeriodos)

                        '--------------------------------------------------------------------------------------------
                        LimiteInferior = TblImpuestos.LimiteInferior
                        CuotaFija = TblImpuestos.CuotaFija
                        Excedente = TblImpuestos.Excedente / 100

                        ' Tax = (base − LimiteInferior) × Excedente% + CuotaFija. Example:
                        ' LimiteInferior 10000, Excedente 20 and CuotaFija 1000 give (12166.64 −
                        ' 10000) × 0.20 + 1000 = 1433.33.
                        ISRPagarProv_anual = (_SeisimestresPeriodos - LimiteInferior) * Excedente + CuotaFija

                        '--------------------------------------------------------------------------------------------
                        If _periodo.IsMesInicio Then
                            If diasTrabajados > 0 Then
                                ' The monthly tax is scaled back to the days actually worked:
                                ' 1433.33 / 30.4166 × 15 ≈ 706.85. With zero days it stays at the
                                ' monthly figure.
                                ISRPagarProv_anual = ISRPagarProv_anual / 30.4166 * diasTrabajados
                            End If
                            .Item("IMP1").Total = ISRPagarProv_anual
                        Else
                            If diasTrabajados + diasAcumulados > 0 Then
                                ISRPagarProv_anual = ISRPagarProv_anual / 30.4166 * (diasTrabajados + diasAcumulados)
                            End If

                            ' In later periods the tax already accumulated in IMP1 this month is
                            ' subtracted, so IMP1 holds only this period's share.
                            .Item("IMP1").Total = ISRPagarProv_anual - mANUALES("IMP1").AcumuladoMensual
                        End If

                        '--------------------------------------------------------------------------------------------
                        Subs = TblImpuestos_SC.CuotaFija

                        ' The subsidy is CuotaFija from table 115, scaled by the same day rules.
                        ' In later periods the SUPE already accumulated this month is subtracted.
                        If _periodo.IsMesInicio Then
                            .Item("SUPE").Total = Subs / 30.4166 * diasTrabajados
                        Else
                            .Item("SUPE").Total = Subs / 30.4166 * (diasTrabajados + diasAcumulados) - mANUALES("SUPE").AcumuladoMensual
                        End If

                        ' The first nonzero of Cap1, Cap2 and Cap3 replaces the computed subsidy.
                        ' This happens even though concept 51 itself is not captured.
                        If .Item("SUPE").Cap1 <> 0 Then
                            .Item("SUPE").Total = .Item("SUPE").Cap1
                        Else
                            If .Item("SUPE").Cap2 <> 0 Then
                                .Item("SUPE").Total = .Item("SUPE").Cap2
                            Else
                                If .Item("SUPE").Cap3 <> 0 Then
                                    .Item("SUPE").Total = .Item("SUPE").Cap3
                                End If
                            End If
                        End If

                        '--------------------------------------------------------------------------------------------
                        ISRPagar = .Item("IMP1").Total - .Item("SUPE").Total
                        '--------------------------------------------------------------------------------------------

                        If ISRPagar > 0 Then
                            ' Only a positive difference becomes the withholding. A subsidy larger
                            ' than the tax leaves 51 at 0, and 51S is set to 0 on both paths.
                            .Item("51").Total = ISRPagar
                            .Item("51S").Total = 0
                        Else
                            .Item("51").Total = 0
                            .Item("51S").Total = 0
                        End If
                    End If

                    ' This check runs after either branch, so a captured 51S always ends as Cap1
                    ' whether or not concept 51 was captured.
                    If .Item("51S").Capturado Then
                        .Item("51S").Total = .Item("51S").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '--- 52 IMSS -------------------------------------------------------------------
    '-------------------------------------------------------------------------------
    Public Overrides Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Computes the employer contribution in concept 52 from five parts, using rates read
            ' from dbPORCIMSS. The parts are a fixed quota on income above three SalMinimoDF, two
            ' quotas on the full integrated salary, and two quotas whose base is capped at a
            ' multiple of SalMinimoDF. A salary movement in the period splits the days between the
            ' previous and current integrated salary. Otherwise one formula is applied, reached by
            ' branches that depend on the latest reingreso and alta movements. A daily wage at or
            ' below the minimum wage sets 52 to zero at the end.
            Dim diasf, DiasAus, DiasIncap As Integer
            Dim _periodo As CLS_PERIODO
            Dim DiasTrabajados, DiasMovimiento As Double
            Dim drr As DataRow
            Dim diasaguinaldo As Double
            Dim premios As Double
            Dim CuotaPatronal, CuotaPatronal_Esp, CuotaPatronal_Riesgo, CuotaPatronal_Vida, CuotaPatronal_Vejez As Double
            Dim CPT, PDT, CRPT, IVT, CVT As Double
            Dim CVST, IVST As Integer
            Dim total_prov, total_prov_sal, SalMinimoDF, SalarioMinimo As Double
            Dim Ingre As Double

            '----- Trabajador ------------
            With mTRABAJADOR
                _periodo = mPERIODO
                With mCONCEPTOS
                    ' SalMinimoDF sets all thresholds and caps. SalarioMinimo is used only for the
                    ' final zeroing test.
                    SalMinimoDF = gPARAMS02.SalarioMinimoDf
                    SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    ' drr and dra are the latest reingreso (R) and alta (A) movements up to the
                    ' period end, or Nothing. They choose the branch when there is no salary
                    ' movement.
                    drr = mTRABAJADOR.GetUltimoMovimiento(_periodo.FechaFinal, "R")
                    Dim dra As DataRow = mTRABAJADOR.GetUltimoMovimiento(_periodo.FechaFinal, "A")

                    If .Item("52").Capturado Then
                        ' As with 51, this test holds for every number except NaN. A captured 52
                        ' therefore takes Cap1, and Cap2 and Cap3 are reached only when Cap1 is
                        ' NaN.
                        If .Item("52").Cap1 < 0 Or .Item("52").Cap1 > 0 Or .Item("52").Cap1 = 0 Then
                            .Item("52").Total = .Item("52").Cap1
                        Else
                            If .Item("52").Cap2 <> 0 Then
                                .Item("52").Total = .Item("52").Cap2
                            Else
                                If .Item("52").Cap3 <> 0 Then
                                    .Item("52").Total = .Item("52").Cap3
                                Else
                                    .Item("52").Total = 0
                                End If
                            End If
                        End If
                    Else

                        ' With no worked days the contribution is zero, whatever movements exist.
                        If .Item("DVIG").Total = 0 Then
                            .Item("52").Total = 0
                        Else

                            ' On a salary movement inside the period, the two segments are priced
                            ' separately and added: the days before the movement at
                            ' SalarioIntegradoAnterior, and the days after it at SueldoIntegrado.
                            If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, _periodo.FechaInicial, _periodo.FechaFinal) Then

                                ' Example: DVIG 15 and DiasMovimiento 5 give 10 days on the
                                ' previous salary and 5 days on the current one.
                                DiasTrabajados = .Item("DVIG").Total - mTRABAJADOR.DiasMovimiento  'dias vigentes antes del movimiento
                                DiasMovimiento = mTRABAJADOR.DiasMovimiento 'dias del movimiento con el salario actual

                                '----------------------------------------------------------------------------------------------------
                                'calcula 52 TOTAL GLOBAL
                                '----------------------------------------------------------------------------------------------------
                                diasaguinaldo = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365  '21 PV_2 Prima Vacacional   '30 Agui_2 Aguinaldos 
                                premios = (.Item("10").Total + .Item("19").Total + .Item("18").Total _
                                            + .Item("17").Total + .Item("45").Total) / mTRABAJADOR.DiasTrabajados


                                '----------------------------------------------------------------------------------------------------
                                'Calculo IMSS
                                '----------------------------------------------------------------------------------------------------
                                Ingre = mTRABAJADOR.SalarioIntegradoAnterior

                                ' The rate row is the newest one with FECHA not after the
                                ' period start. With no matching row the rates
                                ' keep their earlier values, which are zero on first use, and
                                ' every contribution becomes zero.
                                Dim dt_porc_imss1 = dbPORCIMSS.Select("FECHA<=#" & _periodo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                                ' If no row matches, the rates keep their current values. Inside
                                ' the With, .Item refers to the DataRow, not to the concepts.
                                If dt_porc_imss1.Length > 0 Then
                                    With dt_porc_imss1(0)
                                        ' A DBNull rate becomes 0. IIf returns Object, and the
                                        ' assignment converts it to the variable's type; CVST and
                                        ' IVST are Integer, so a fractional value stored for them
                                        ' is rounded.
                                        CPT = IIf(Not IsDBNull(.Item("cpt")), .Item("cpt"), 0)
                                        PDT = IIf(Not IsDBNull(.Item("pdt")), .Item("pdt"), 0)
                                        CRPT = IIf(Not IsDBNull(.Item("crpt")), .Item("crpt"), 0)
                                        IVT = IIf(Not IsDBNull(.Item("ivt")), .Item("ivt"), 0)
                                        CVT = IIf(Not IsDBNull(.Item("cvt")), .Item("cvt"), 0)
                                        CVST = IIf(Not IsDBNull(.Item("cvst")), .Item("cvst"), 0)
                                        IVST = IIf(Not IsDBNull(.Item("ivst")), .Item("ivst"), 0)
                                    End With
                                End If

                                ' In the first segment the previous-salary days are used, and
                                ' absences (DAUS) are added to them for the first three quotas.
                                diasf = DiasTrabajados ' dias vigentes menos los dias trabajados con el salario actual.

                                DiasAus = .Item("DAUS").Total
                                DiasIncap = .Item("DINC").Total

                                ' Only income above three SalMinimoDF is charged, and a negative
                                ' result becomes zero. With SalMinimoDF 200, an Ingre of 800
                                ' charges 200 per day at CPT%, while an Ingre of 500 charges
                                ' nothing.
                                CuotaPatronal = (Ingre - (SalMinimoDF * 3)) * (CPT / 100) * (diasf + DiasAus)
                                If CuotaPatronal < 0 Then
                                    CuotaPatronal = 0
                                End If

                                '-----------------------------------------------

                                CuotaPatronal_Esp = Ingre * (PDT / 100) * (diasf + DiasAus)   ' Enfermedad y Maternidad
                                CuotaPatronal_Riesgo = Ingre * (CRPT / 100) * (diasf + DiasAus) ' Riesgo Trabajo

                                ' The base for this quota is capped at IVST × SalMinimoDF and uses
                                ' the days without absences: with IVST 25 and SalMinimoDF 200, any
                                ' salary of 5000 or more is charged on 5000.
                                If mTRABAJADOR.SalarioIntegradoAnterior >= (IVST * SalMinimoDF) Then
                                    CuotaPatronal_Vida = (SalMinimoDF * IVST) * (IVT / 100) * diasf
                                Else
                                    CuotaPatronal_Vida = mTRABAJADOR.SalarioIntegradoAnterior * (IVT / 100) * diasf
                                End If

                                If mTRABAJADOR.SalarioIntegradoAnterior >= (CVST * SalMinimoDF) Then
                                    CuotaPatronal_Vejez = (SalMinimoDF * CVST) * (CVT / 100) * diasf
                                Else
                                    CuotaPatronal_Vejez = mTRABAJADOR.SalarioIntegradoAnterior * (CVT / 100) * diasf
                                End If

                                If CuotaPatronal < 0 Then
                                    CuotaPatronal = 0
                                End If

                                ' total_prov holds the previous-salary segment, so that the same
                                ' variables can be reused for the current-salary segment below.
                                total_prov = (CuotaPatronal + CuotaPatronal_Esp + CuotaPatronal_Riesgo + CuotaPatronal_Vida + CuotaPatronal_Vejez)
                                '----------------------------------------------------------------------------------------------------
                                diasaguinaldo = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365  '21 PV_2 Prima Vacacional   '30 Agui_2 Aguinaldos 
                                premios = (.Item("10").Total + .Item("19").Total + .Item("18").Total _
                                            + .Item("17").Total + .Item("45").Total) / mTRABAJADOR.DiasTrabajados

                                '----------------------------------------------------------------------------------------------------
                                'Calculo IMSS
                                '----------------------------------------------------------------------------------------------------
                                Ingre = mTRABAJADOR.SueldoIntegrado

                                Dim dt_porc_imss = dbPORCIMSS.Select("FECHA<=#" & _periodo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                                If dt_porc_imss.Length > 0 Then
                                    With dt_porc_imss(0)
                                        CPT = IIf(Not IsDBNull(.Item("cpt")), .Item("cpt"), 0)
                                        PDT = IIf(Not IsDBNull(.Item("pdt")), .Item("pdt"), 0)
                                        CRPT = IIf(Not IsDBNull(.Item("crpt")), .Item("crpt"), 0)
                                        IVT = IIf(Not IsDBNull(.Item("ivt")), .Item("ivt"), 0)
                                        CVT = IIf(Not IsDBNull(.Item("cvt")), .Item("cvt"), 0)
                                        CVST = IIf(Not IsDBNull(.Item("cvst")), .Item("cvst"), 0)
                                        IVST = IIf(Not IsDBNull(.Item("ivst")), .Item("ivst"), 0)
                                    End With
                                End If

                                ' The second segment uses only the days at the current salary, and
                                ' no absence days are added.
                                diasf = DiasMovimiento ' dias trabajados con el salario actual.

                                DiasIncap = .Item("DINC").Total

                                ' Same five quotas as above, now on SueldoIntegrado, with the caps
                                ' tested against SueldoIntegrado.
                                CuotaPatronal = (Ingre - (SalMinimoDF * 3)) * (CPT / 100) * diasf
                                If CuotaPatronal < 0 Then
                                    CuotaPatronal = 0
                                End If

                                '-----------------------------------------------

                                CuotaPatronal_Esp = Ingre * (PDT / 100) * diasf   ' Enfermedad y Maternidad
                                CuotaPatronal_Riesgo = Ingre * (CRPT / 100) * diasf ' Riesgo Trabajo

                                If mTRABAJADOR.SueldoIntegrado >= (IVST * SalMinimoDF) Then
                                    CuotaPatronal_Vida = (SalMinimoDF * IVST) * (IVT / 100) * diasf
                                Else
                                    CuotaPatronal_Vida = mTRABAJADOR.SueldoIntegrado * (IVT / 100) * diasf
                                End If

                                If mTRABAJADOR.SueldoIntegrado >= (CVST * SalMinimoDF) Then
                                    CuotaPatronal_Vejez = (SalMinimoDF * CVST) * (CVT / 100) * diasf
                                Else
                                    CuotaPatronal_Vejez = mTRABAJADOR.SueldoIntegrado * (CVT / 100) * diasf
                                End If

                                If CuotaPatronal < 0 Then
                                    CuotaPatronal = 0
                                End If

                                total_prov_sal = (CuotaPatronal + CuotaPatronal_Esp + CuotaPatronal_Riesgo + CuotaPatronal_Vida + CuotaPatronal_Vejez)

                                ' 52A is cleared, and 52 is the sum of the two segments.
                                .Item("52A").Total = 0

                                .Item("52").Total = total_prov + total_prov_sal

                            Else
                                '
                                '   SI TUVO MOVIMIENTO REINGRESO EN EL MES
                                '
                                If Not drr Is Nothing Then
                                    ' A reingreso inside the period selects this branch. It uses
                                    ' one formula over DVIG plus the pending days (DPEND).
                                    If drr("fecha_movimiento") <= _periodo.FechaFinal And drr("fecha_movimiento") >= _periodo.FechaInicial Then

                                        '----------------------------------------------------------------------------------------------------
                                        diasaguinaldo = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365  '21 PV_2 Prima Vacacional   '30 Agui_2 Aguinaldos 
                                        premios = (.Item("10").Total + .Item("19").Total + .Item("18").Total _
                                                    + .Item("17").Total + .Item("45").Total) / mTRABAJADOR.DiasTrabajados

                                        '----------------------------------------------------------------------------------------------------
                                        'Calculo IMSS
                                        '----------------------------------------------------------------------------------------------------

                                        Ingre = mTRABAJADOR.SueldoIntegrado 'Ingreso_IMSS

                                        Dim dt_porc_imss = dbPORCIMSS.Select("FECHA<=#" & _periodo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                                        If dt_porc_imss.Length > 0 Then
                                            With dt_porc_imss(0)
                                                CPT = IIf(Not IsDBNull(.Item("cpt")), .Item("cpt"), 0)
                                                PDT = IIf(Not IsDBNull(.Item("pdt")), .Item("pdt"), 0)
                                                CRPT = IIf(Not IsDBNull(.Item("crpt")), .Item("crpt"), 0)
                                                IVT = IIf(Not IsDBNull(.Item("ivt")), .Item("ivt"), 0)
                                                CVT = IIf(Not IsDBNull(.Item("cvt")), .Item("cvt"), 0)
                                                CVST = IIf(Not IsDBNull(.Item("cvst")), .Item("cvst"), 0)
                                                IVST = IIf(Not IsDBNull(.Item("ivst")), .Item("ivst"), 0)
                                            End With
                                        End If

                                        'Dias trabajados + dias pendientes
                                        diasf = .Item("DVIG").Total + .Item("DPEND").Total

                                        DiasAus = .Item("DAUS").Total
                                        DiasIncap = .Item("DINC").Total

                                        ' When absences exceed the counted days, both the absences
                                        ' and the incapacity days are ignored, so none of the day
                                        ' factors below go negative because of them.
                                        If diasf < DiasAus Then
                                            DiasAus = 0
                                            DiasIncap = 0
                                        End If

                                        ' Incapacity days are excluded from the first three
                                        ' quotas, and both incapacity and absence days from the
                                        ' two capped ones. Example: diasf 15, DAUS 2 and DINC 1
                                        ' give 14 days for the first three quotas and 12 days for
                                        ' the capped ones.
                                        CuotaPatronal = (Ingre - (SalMinimoDF * 3)) * (CPT / 100) * (diasf - DiasIncap)
                                        If CuotaPatronal < 0 Then
                                            CuotaPatronal = 0
                                        End If

                                        'Enfermedad y Maternidad
                                        CuotaPatronal_Esp = Ingre * (PDT / 100) * (diasf - DiasIncap)
                                        CuotaPatronal_Riesgo = Ingre * (CRPT / 100) * (diasf - DiasIncap) ' Riesgo Trabajo
                                        If mTRABAJADOR.SueldoIntegrado >= (IVST * SalMinimoDF) Then
                                            CuotaPatronal_Vida = (SalMinimoDF * IVST) * (IVT / 100) * (diasf - DiasAus - DiasIncap)
                                        Else
                                            CuotaPatronal_Vida = mTRABAJADOR.SueldoIntegrado * (IVT / 100) * (diasf - DiasAus - DiasIncap)
                                        End If

                                        If mTRABAJADOR.SueldoIntegrado >= (CVST * SalMinimoDF) Then
                                            CuotaPatronal_Vejez = (SalMinimoDF * CVST) * (CVT / 100) * (diasf - DiasAus - DiasIncap)
                                        Else
                                            CuotaPatronal_Vejez = mTRABAJADOR.SueldoIntegrado * (CVT / 100) * (diasf - DiasAus - DiasIncap)
                                        End If

                                        If CuotaPatronal < 0 Then
                                            CuotaPatronal = 0
                                        End If

                                        ' The five quotas are summed into 52, and 52A is cleared.
                                        .Item("52").Total = CuotaPatronal + CuotaPatronal_Esp + CuotaPatronal_Riesgo + CuotaPatronal_Vida + CuotaPatronal_Vejez
                                        .Item("52A").Total = 0

                                    Else
                                        '----------------------------------------------------------------------------------------------------
                                        diasaguinaldo = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365  '21 PV_2 Prima Vacacional   '30 Agui_2 Aguinaldos 
                                        premios = (.Item("10").Total + .Item("19").Total + .Item("18").Total _
                                                    + .Item("17").Total + .Item("45").Total) / mTRABAJADOR.DiasTrabajados

                                        '----------------------------------------------------------------------------------------------------
                                        'Calculo IMSS
                                        '----------------------------------------------------------------------------------------------------

                                        Ingre = mTRABAJADOR.SueldoIntegrado 'Ingreso_IMSS

                                        ' A reingreso outside the period is priced exactly like
                                        ' one inside it, with the same formula and the same
                                        ' absence guard.
                                        Dim dt_porc_imss = dbPORCIMSS.Select("FECHA<=#" & _periodo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                                        If dt_porc_imss.Length > 0 Then
                                            With dt_porc_imss(0)
                                                CPT = IIf(Not IsDBNull(.Item("cpt")), .Item("cpt"), 0)
                                                PDT = IIf(Not IsDBNull(.Item("pdt")), .Item("pdt"), 0)
                                                CRPT = IIf(Not IsDBNull(.Item("crpt")), .Item("crpt"), 0)
                                                IVT = IIf(Not IsDBNull(.Item("ivt")), .Item("ivt"), 0)
                                                CVT = IIf(Not IsDBNull(.Item("cvt")), .Item("cvt"), 0)
                                                CVST = IIf(Not IsDBNull(.Item("cvst")), .Item("cvst"), 0)
                                                IVST = IIf(Not IsDBNull(.Item("ivst")), .Item("ivst"), 0)
                                            End With
                                        End If

                                        diasf = .Item("DVIG").Total + .Item("DPEND").Total 'Dias trabajados + dias pendientes

                                        DiasAus = .Item("DAUS").Total
                                        DiasIncap = .Item("DINC").Total

                                        If diasf < DiasAus Then
                                            DiasAus = 0
                                            DiasIncap = 0
                                        End If

                                        CuotaPatronal = (Ingre - (SalMinimoDF * 3)) * (CPT / 100) * (diasf - DiasIncap)
                                        If CuotaPatronal < 0 Then
                                            CuotaPatronal = 0
                                        End If

                                        'Enfermedad y Maternidad
                                        CuotaPatronal_Esp = Ingre * (PDT / 100) * (diasf - DiasIncap)
                                        CuotaPatronal_Riesgo = Ingre * (CRPT / 100) * (diasf - DiasIncap) ' Riesgo Trabajo
                                        If mTRABAJADOR.SueldoIntegrado >= (IVST * SalMinimoDF) Then
                                            CuotaPatronal_Vida = (SalMinimoDF * IVST) * (IVT / 100) * (diasf - DiasAus - DiasIncap)
                                        Else
                                            CuotaPatronal_Vida = mTRABAJADOR.SueldoIntegrado * (IVT / 100) * (diasf - DiasAus - DiasIncap)
                                        End If

                                        If mTRABAJADOR.SueldoIntegrado >= (CVST * SalMinimoDF) Then
                                            CuotaPatronal_Vejez = (SalMinimoDF * CVST) * (CVT / 100) * (diasf - DiasAus - DiasIncap)
                                        Else
                                            CuotaPatronal_Vejez = mTRABAJADOR.SueldoIntegrado * (CVT / 100) * (diasf - DiasAus - DiasIncap)
                                        End If

                                        If CuotaPatronal < 0 Then
                                            CuotaPatronal = 0
                                        End If

                                        .Item("52").Total = CuotaPatronal + CuotaPatronal_Esp + CuotaPatronal_Riesgo + CuotaPatronal_Vida + CuotaPatronal_Vejez
                                        .Item("52A").Total = 0
                                    End If
                                Else

                                    '
                                    '   SI TUVO UN MOVIMIENTO DE ALTA EN EL MES
                                    '
                                    If Not dra Is Nothing Then
                                        ' An alta inside the period uses the same formula. This
                                        ' branch has no guard for absences exceeding days, so a
                                        ' large DAUS can make the capped quotas negative.
                                        If dra("fecha_movimiento") <= _periodo.FechaFinal And dra("fecha_movimiento") >= _periodo.FechaInicial Then

                                            '----------------------------------------------------------------------------------------------------
                                            diasaguinaldo = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365  '21 PV_2 Prima Vacacional   '30 Agui_2 Aguinaldos 
                                            premios = (.Item("10").Total + .Item("19").Total + .Item("18").Total _
                                                        + .Item("17").Total + .Item("45").Total) / mTRABAJADOR.DiasTrabajados

                                            '----------------------------------------------------------------------------------------------------
                                            'Calculo IMSS
                                            '----------------------------------------------------------------------------------------------------

                                            Ingre = mTRABAJADOR.SueldoIntegrado 'Ingreso_IMSS

                                            Dim dt_porc_imss = dbPORCIMSS.Select("FECHA<=#" & _periodo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                                            If dt_porc_imss.Length > 0 Then
                                                With dt_porc_imss(0)
                                                    CPT = IIf(Not IsDBNull(.Item("cpt")), .Item("cpt"), 0)
                                                    PDT = IIf(Not IsDBNull(.Item("pdt")), .Item("pdt"), 0)
                                                    CRPT = IIf(Not IsDBNull(.Item("crpt")), .Item("crpt"), 0)
                                                    IVT = IIf(Not IsDBNull(.Item("ivt")), .Item("ivt"), 0)
                                                    CVT = IIf(Not IsDBNull(.Item("cvt")), .Item("cvt"), 0)
                                                    CVST = IIf(Not IsDBNull(.Item("cvst")), .Item("cvst"), 0)
                                                    IVST = IIf(Not IsDBNull(.Item("ivst")), .Item("ivst"), 0)
                                                End With
                                            End If

                                            'Dias trabajados + dias pendientes
                                            diasf = .Item("DVIG").Total + .Item("DPEND").Total

                                            DiasAus = .Item("DAUS").Total
                                            DiasIncap = .Item("DINC").Total

                                            CuotaPatronal = (Ingre - (SalMinimoDF * 3)) * (CPT / 100) * (diasf - DiasIncap)
                                            If CuotaPatronal < 0 Then
                                                CuotaPatronal = 0
                                            End If

                                            'Enfermedad y Maternidad
                                            CuotaPatronal_Esp = Ingre * (PDT / 100) * (diasf - DiasIncap)
                                            CuotaPatronal_Riesgo = Ingre * (CRPT / 100) * (diasf - DiasIncap) ' Riesgo Trabajo
                                            If mTRABAJADOR.SueldoIntegrado >= (IVST * SalMinimoDF) Then
                                                CuotaPatronal_Vida = (SalMinimoDF * IVST) * (IVT / 100) * (diasf - DiasAus - DiasIncap)
                                            Else
                                                CuotaPatronal_Vida = mTRABAJADOR.SueldoIntegrado * (IVT / 100) * (diasf - DiasAus - DiasIncap)
                                            End If

                                            If mTRABAJADOR.SueldoIntegrado >= (CVST * SalMinimoDF) Then
                                                CuotaPatronal_Vejez = (SalMinimoDF * CVST) * (CVT / 100) * (diasf - DiasAus - DiasIncap)
                                            Else
                                                CuotaPatronal_Vejez = mTRABAJADOR.SueldoIntegrado * (CVT / 100) * (diasf - DiasAus - DiasIncap)
                                            End If

                                            If CuotaPatronal < 0 Then
                                                CuotaPatronal = 0
                                            End If

                                            .Item("52").Total = CuotaPatronal + CuotaPatronal_Esp + CuotaPatronal_Riesgo + CuotaPatronal_Vida + CuotaPatronal_Vejez
                                            .Item("52A").Total = 0
                                        Else
                                            '----------------------------------------------------------------------------------------------------
                                            diasaguinaldo = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365  '21 PV_2 Prima Vacacional   '30 Agui_2 Aguinaldos 
                                            ' An alta outside the period is priced the same as one
                                            ' inside it.
                                            premios = (.Item("10").Total + .Item("19").Total + .Item("18").Total _
                                                        + .Item("17").Total + .Item("45").Total) / mTRABAJADOR.DiasTrabajados

                                            '----------------------------------------------------------------------------------------------------
                                            'Calculo IMSS
                                            '----------------------------------------------------------------------------------------------------

                                            Ingre = mTRABAJADOR.SueldoIntegrado 'Ingreso_IMSS

                                            Dim dt_porc_imss = dbPORCIMSS.Select("FECHA<=#" & _periodo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                                            If dt_porc_imss.Length > 0 Then
                                                With dt_porc_imss(0)
                                                    CPT = IIf(Not IsDBNull(.Item("cpt")), .Item("cpt"), 0)
                                                    PDT = IIf(Not IsDBNull(.Item("pdt")), .Item("pdt"), 0)
                                                    CRPT = IIf(Not IsDBNull(.Item("crpt")), .Item("crpt"), 0)
                                                    IVT = IIf(Not IsDBNull(.Item("ivt")), .Item("ivt"), 0)
                                                    CVT = IIf(Not IsDBNull(.Item("cvt")), .Item("cvt"), 0)
                                                    CVST = IIf(Not IsDBNull(.Item("cvst")), .Item("cvst"), 0)
                                                    IVST = IIf(Not IsDBNull(.Item("ivst")), .Item("ivst"), 0)
                                                End With
                                            End If

                                            'Dias trabajados + dias pendientes
                                            diasf = .Item("DVIG").Total + .Item("DPEND").Total

                                            DiasAus = .Item("DAUS").Total
                                            DiasIncap = .Item("DINC").Total

                                            CuotaPatronal = (Ingre - (SalMinimoDF * 3)) * (CPT / 100) * (diasf - DiasIncap)
                                            If CuotaPatronal < 0 Then
                                                CuotaPatronal = 0
                                            End If

                                            'Enfermedad y Maternidad
                                            CuotaPatronal_Esp = Ingre * (PDT / 100) * (diasf - DiasIncap)
                                            CuotaPatronal_Riesgo = Ingre * (CRPT / 100) * (diasf - DiasIncap) ' Riesgo Trabajo
                                            If mTRABAJADOR.SueldoIntegrado >= (IVST * SalMinimoDF) Then
                                                CuotaPatronal_Vida = (SalMinimoDF * IVST) * (IVT / 100) * (diasf - DiasAus - DiasIncap)
                                            Else
                                                CuotaPatronal_Vida = mTRABAJADOR.SueldoIntegrado * (IVT / 100) * (diasf - DiasAus - DiasIncap)
                                            End If

                                            If mTRABAJADOR.SueldoIntegrado >= (CVST * SalMinimoDF) Then
                                                CuotaPatronal_Vejez = (SalMinimoDF * CVST) * (CVT / 100) * (diasf - DiasAus - DiasIncap)
                                            Else
                                                CuotaPatronal_Vejez = mTRABAJADOR.SueldoIntegrado * (CVT / 100) * (diasf - DiasAus - DiasIncap)
                                            End If

                                            If CuotaPatronal < 0 Then
                                                CuotaPatronal = 0
                                            End If

                                            .Item("52").Total = CuotaPatronal + CuotaPatronal_Esp + CuotaPatronal_Riesgo + CuotaPatronal_Vida + CuotaPatronal_Vejez
                                            .Item("52A").Total = 0
                                        End If

                                    Else

                                        '----------------------------------------------------------------------------------------------------
                                        diasaguinaldo = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365  '21 PV_2 Prima Vacacional   '30 Agui_2 Aguinaldos 
                                        ' With neither kind of movement, the same formula is
                                        ' applied over DVIG plus DPEND.
                                        premios = (.Item("10").Total + .Item("19").Total + .Item("18").Total _
                                                    + .Item("17").Total + .Item("45").Total) / mTRABAJADOR.DiasTrabajados

                                        '----------------------------------------------------------------------------------------------------
                                        'Calculo IMSS
                                        '----------------------------------------------------------------------------------------------------

                                        Ingre = mTRABAJADOR.SueldoIntegrado 'Ingreso_IMSS

                                        Dim dt_porc_imss = dbPORCIMSS.Select("FECHA<=#" & _periodo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                                        If dt_porc_imss.Length > 0 Then
                                            With dt_porc_imss(0)
                                                CPT = IIf(Not IsDBNull(.Item("cpt")), .Item("cpt"), 0)
                                                PDT = IIf(Not IsDBNull(.Item("pdt")), .Item("pdt"), 0)
                                                CRPT = IIf(Not IsDBNull(.Item("crpt")), .Item("crpt"), 0)
                                                IVT = IIf(Not IsDBNull(.Item("ivt")), .Item("ivt"), 0)
                                                CVT = IIf(Not IsDBNull(.Item("cvt")), .Item("cvt"), 0)
                                                CVST = IIf(Not IsDBNull(.Item("cvst")), .Item("cvst"), 0)
                                                IVST = IIf(Not IsDBNull(.Item("ivst")), .Item("ivst"), 0)
                                            End With
                                        End If

                                        'Dias trabajados + dias pendientes
                                        diasf = .Item("DVIG").Total + .Item("DPEND").Total

                                        DiasAus = .Item("DAUS").Total
                                        DiasIncap = .Item("DINC").Total

                                        CuotaPatronal = (Ingre - (SalMinimoDF * 3)) * (CPT / 100) * (diasf - DiasIncap)
                                        If CuotaPatronal < 0 Then
                                            CuotaPatronal = 0
                                        End If

                                        'Enfermedad y Maternidad
                                        CuotaPatronal_Esp = Ingre * (PDT / 100) * (diasf - DiasIncap)
                                        CuotaPatronal_Riesgo = Ingre * (CRPT / 100) * (diasf - DiasIncap) ' Riesgo Trabajo
                                        If mTRABAJADOR.SueldoIntegrado >= (IVST * SalMinimoDF) Then
                                            CuotaPatronal_Vida = (SalMinimoDF * IVST) * (IVT / 100) * (diasf - DiasAus - DiasIncap)
                                        Else
                                            CuotaPatronal_Vida = mTRABAJADOR.SueldoIntegrado * (IVT / 100) * (diasf - DiasAus - DiasIncap)
                                        End If

                                        If mTRABAJADOR.SueldoIntegrado >= (CVST * SalMinimoDF) Then
                                            CuotaPatronal_Vejez = (SalMinimoDF * CVST) * (CVT / 100) * (diasf - DiasAus - DiasIncap)
                                        Else
                                            CuotaPatronal_Vejez = mTRABAJADOR.SueldoIntegrado * (CVT / 100) * (diasf - DiasAus - DiasIncap)
                                        End If

                                        If CuotaPatronal < 0 Then
                                            CuotaPatronal = 0
                                        End If

                                        .Item("52").Total = CuotaPatronal + CuotaPatronal_Esp + CuotaPatronal_Riesgo + CuotaPatronal_Vida + CuotaPatronal_Vejez
                                        .Item("52A").Total = 0

                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' This final check runs after every branch, including a captured 52. A daily
                    ' wage at or below the minimum wage clears both 52 and 52A.
                    If mTRABAJADOR.SueldoDiario <= SalarioMinimo Then

                        .Item("52").Total = 0
                        .Item("52A").Total = 0

                    End If

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function

    '--- 51X REGLAMENTO 86 ------------------------------------------------------------
    '----------------------------------------------------------------------------------
    Public Overrides Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        ' Computes the extra ISR for concepts 30 and 21 when their Reglamento is 86, and stores
        ' the sum in 51B. For each concept, the taxable amount's share of 30.4 days is added to a
        ' monthly salary. The increase in tax from that addition gives a rate, which is then
        ' applied to the full taxable amount.
        Dim ingreso_Mensual, Total_Art30 As Double
        Dim Total_Art21 As Double
        Dim diasDelMes As Integer
        Dim Art30_ISR30dias, Art21_ISR30dias As Double


        Dim impuesto As New CLS_IMPUESTOS
        Dim impuesto_temp30 As New CLS_IMPUESTOS
        Dim impuesto_temp21 As New CLS_IMPUESTOS


        Dim Resu30, Resu30dias, Resu21dias, Resu21, ISR80, ISR21 As Double


        Try
            With mCONCEPTOS

                'Determino el Salario Mensual "Trabajador"**************************************
                diasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The monthly salary is the daily wage times the days in the calendar month of the
                ' period start; for example, 300 × 30 = 9000. Its tax, held in impuesto, is the
                ' reference for both concepts.
                ingreso_Mensual = mTRABAJADOR.SueldoDiario * diasDelMes

                'Calculo ISR precopiado de normal***************************************************
                impuesto.CalculoReglamento113_(ingreso_Mensual)

                '////////////////////////////Art30  AGUINALDO///////////////////////////////////////
                If .Item("30").Reglamento = 86 Then

                    ' Only the taxable part of the bonus counts: its Total minus EX30.
                    Total_Art30 = .Item("30").Total - .Item("EX30").Total

                    ' Calculo capturando 30.4 día del articulo Reglamento 86 LISR******************

                    Art30_ISR30dias = (Total_Art30 / 365) * 30.4
                    ' Example: a taxable amount of 3650 gives 3650 / 365 × 30.4 = 304, which is
                    ' added to the 9000 monthly salary.
                    Resu30dias = ingreso_Mensual + Art30_ISR30dias

                    'Calculo ISR del art30 con 30.4 dias adicionales ******************************
                    impuesto_temp30.CalculoReglamento113_(Resu30dias)
                    ' Resu30 is the extra tax caused by the 304 added to the monthly salary.
                    Resu30 = (impuesto_temp30.ISPT - impuesto.ISPT)

                    '******************************************************************************
                    'importe del Subsidio para el Perdo Analizado
                    If Art30_ISR30dias <> 0 Then
                        ' The extra tax per unit added is applied to the whole taxable amount: if
                        ' Resu30 is 60.8, the rate is 60.8 / 304 = 0.2, and 3650 × 0.2 = 730. A
                        ' zero share avoids the division and yields 0.
                        Resu30dias = Resu30 / Art30_ISR30dias
                        ISR80 = Total_Art30 * Resu30dias
                    Else
                        ISR80 = 0
                    End If

                Else

                    ISR80 = 0

                End If


                '//////////////////////////////////////////////////////////////////////////
                ' //////////////////////////Art21   VACACIONES PROPORCIONALES///////////////////////////////////////
                If .Item("21").Reglamento = 86 Then

                    ' Concept 21 follows the same steps, with EX21 subtracted and its own
                    ' temporary tax object, so the two calculations do not share intermediate
                    ' results.
                    Total_Art21 = .Item("21").Total - .Item("EX21").Total

                    Art21_ISR30dias = (Total_Art21 / 365) * 30.4
                    Resu21dias = ingreso_Mensual + Art21_ISR30dias
                    'Calculo ISR del art21 con 30.4 dias adicionales ******************************
                    impuesto_temp21.CalculoReglamento113_(Resu21dias)
                    Resu21 = (impuesto_temp21.ISPT - impuesto.ISPT)

                    'importe del Subsidio para el Perdo Analizado
                    If Art21_ISR30dias <> 0 Then
                        Resu21dias = Resu21 / Art21_ISR30dias
                        ISR21 = Total_Art21 * Resu21dias
                    Else
                        ISR21 = 0
                    End If

                Else

                    ISR21 = 0

                End If
                ' 51B receives the sum of the results for 30 and 21; a concept whose Reglamento is
                ' not 86 contributes 0.
                .Item("51B").Total = ISR80 + ISR21


            End With

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    '--- 51xx ISR VACACIONES P/Tablas de (1979 Y LA ANTERIOR) LISR
    '-------------------------------------------------------------------------------------
    Public Overrides Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Computes 51C by applying the effective tax rate of the monthly salary (its tax divided
        ' by the salary) to the PGR3 total. For example, a tax of 900 on 9000 gives 0.1, so a PGR3
        ' total of 2000 gives 200. A monthly salary of 0 makes the Double division give NaN or
        ' infinity rather than throw an exception.
        Dim ingreso_Mensual, Total_79 As Double
        Dim diasDelMes As Integer
        Dim Resultado As Double = 0
        Dim Resu1979, Resu80 As Double
        Dim impuesto As New CLS_IMPUESTOS

        Try

            With mCONCEPTOS

                'Determino el Salario Mensual "Trabajador"**************************************
                diasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ingreso_Mensual = mTRABAJADOR.SueldoDiario * diasDelMes

                'Calculo ISR precopiado de normal***************************************************
                impuesto.CalculoReglamento113_(ingreso_Mensual)


                '////////////////////////////Art21  PRIMA VACACIONAL///////////////////////////////////////
                Resultado = impuesto.ISPT / ingreso_Mensual
                ' PGR3 is read as already built by earlier steps. This method does not add to it.
                Total_79 = .Item("PGR3").Total

                'importe del Subsidio para el Perdo Analizado*******
                Resu1979 = Total_79 * Resultado
                Resu80 = Resu1979
                .Item("51C").Total = Resu80

            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    '--- 58 CUOTA SINDICAL ----------------------------------------------
    '--------------------------------------------------------------------
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sets concept 58 only when it is captured; otherwise the Total is left as it was.
        Try

            With mCONCEPTOS
                ' A captured Cap1 is the amount, and a zero Cap1 gives 0; Cap2 and Cap3 are not
                ' consulted.
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function


    '--- 60 SEGURO DE VIDA CROC -----------------------------------------
    '--------------------------------------------------------------------
    Public Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Sets concept 60 only from captured values, taking the first nonzero of Cap1, Cap2 and
        ' Cap3. When it is not captured, or when all three are zero, the earlier Total remains.
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' Unlike concept 58, all three zero leaves the Total unchanged instead of
                    ' setting it to 0.
                    If .Item("60").Capturado Then
                        If .Item("60").Cap1 <> 0 Then
                            .Item("60").Total = .Item("60").Cap1
                        Else
                            If .Item("60").Cap2 <> 0 Then
                                .Item("60").Total = .Item("60").Cap2
                            Else
                                If .Item("60").Cap3 <> 0 Then
                                    .Item("60").Total = .Item("60").Cap3

                                End If
                            End If
                        End If
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try
    End Function

    '--- 71 DEVOLUCION FONDO DE AHORRO -----------------------------------
    '---------------------------------------------------------------------
    Public Function d_71_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADOR, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mACUMULADOS As CLS_COLLECTION_CONCEPTOS)
        ' Returns the savings balance as concept 71: the first nonzero captured value, or else the
        ' current and accumulated 54 and 54A contributions minus the 71 already returned this
        ' year. The caller passes mANUALES as mACUMULADOS.
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("71").Capturado Then
                        If .Item("71").Cap1 <> 0 Then
                            .Item("71").Total = .Item("71").Cap1
                        Else
                            If .Item("71").Cap2 <> 0 Then
                                .Item("71").Total = .Item("71").Cap2
                            Else
                                If .Item("71").Cap3 <> 0 Then
                                    .Item("71").Total = .Item("71").Cap3
                                End If
                            End If
                        End If
                    Else
                        ' Example: 54 and 54A of 200 each, annual accumulations of 4000 each and
                        ' nothing returned yet give 8400. The same figure is copied to EX44, but
                        ' only on this computed path.
                        .Item("71").Total = .Item("54").Total + .Item("54A").Total + mACUMULADOS.Item("54").AcumuladoAnual + mACUMULADOS.Item("54A").AcumuladoAnual - mACUMULADOS.Item("71").AcumuladoAnual

                        mCONCEPTOS.Item("EX44").Total = .Item("71").Total
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    'CLS_LORVEZA_fin.c_DAUS_DIAS_AUSENTISMO_
    '---------------------------------------------------------------------------------------------
    Public Overrides Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Computes DAUS, the count of absence days. It combines two helper counts for the period,
        ' one for absences and one for justified absences, with the rows of type O for the worker
        ' in gdtFALTAS. An extra 0.1666 per absence is added whenever at least one absence exists.
        Dim tDaysAus, tDaysAusP As Double
        Dim HasIncapacidad As Integer = 0
        Dim dr() As DataRow
        Dim f As Double
        Dim cadena As String
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' The first count holds the absences and the second the justified
                        ' absences, both for the worker's Clave within the period dates.
                        tDaysAus = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2(mTRABAJADOR.Clave, .FechaInicial, .FechaFinal)  'ausentismos
                        tDaysAusP = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC21(mTRABAJADOR.Clave, .FechaInicial, .FechaFinal) 'justificantes

                        '--------------------------------------------------------------------------------------------------
                        'Se Toman como Ausentismos
                        cadena = "(cve146='" & Replace(mTRABAJADOR.Clave, "'", "''") & "') and (fha194>='" & Format(.FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(.FechaFinal, "dd/MM/yyyy") & "') and (tipo='O')"
                        ' Single quotes in Clave are doubled so that they stay inside the filter's
                        ' string literal. Each matching row of type O adds one day.
                        dr = gdtFALTAS.Select(cadena)
                        HasIncapacidad = dr.Length

                        ' Example: 3 absences, 1 justified absence and no type-O rows give 1 + 3 +
                        ' 3 × 0.1666 = 4.4998. With no absences only the other counts are added.
                        If tDaysAus >= 1 Then
                            f = tDaysAus * 0.1666

                            mCONCEPTOS.Item("DAUS").Total = tDaysAusP + tDaysAus + f + HasIncapacidad
                        Else
                            mCONCEPTOS.Item("DAUS").Total = tDaysAusP + tDaysAus + HasIncapacidad
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    '-----------------------------------------------------------
    '   EXENTOS DE INDEMNIZACION
    '-----------------------------------------------------------
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Splits one shared exemption across 32, 32A and 33: 90 minimum daily wages per year of
        ' rounded Antiguedad. It must run after all four severance concepts exist, because 32B
        ' counts toward the total. The exemption is used up in the order 32, then 32A, then 33,
        ' and the exempt parts are summed into EX32.
        Dim gratificacion, indemnizacion, sueldo As Double
        Dim AntiguedadAnios As Integer
        Dim exento32, exento32a, exento33 As Double
        Dim VecesSalario, total As Double
        Dim SalarioDiario As Double

        Try

            ' Math.Round uses banker's rounding, so 4.6 years becomes 5 and 4.5 becomes 4.
            AntiguedadAnios = System.Math.Round(mTRABAJADOR.Antiguedad)
            SalarioDiario = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            ' Example: a minimum wage of 200 and 5 years give 200 × 90 × 5 = 90000.
            VecesSalario = SalarioDiario * 90 * AntiguedadAnios

            ' 32B is included in the total that decides whether everything fits, but no exemption
            ' is assigned to it.
            total = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total
            total += mCONCEPTOS.Item("32B").Total

            gratificacion = mCONCEPTOS.Item("32").Total
            indemnizacion = mCONCEPTOS.Item("32A").Total
            sueldo = mCONCEPTOS.Item("33").Total

            exento32 = 0
            exento32a = 0
            exento33 = 0

            ' When the total fits, everything is exempt. Otherwise the ceiling is consumed in
            ' order: with 32 = 50000, 32A = 30000, 33 = 20000 and a ceiling of 90000, the exempt
            ' parts are 50000, then 30000, then the remaining 10000.
            If total <= VecesSalario Then
                exento32 = gratificacion
                exento32a = indemnizacion
                exento33 = sueldo
            Else
                If gratificacion >= VecesSalario Then
                    exento32 = VecesSalario
                Else
                    exento32 = gratificacion
                    VecesSalario = VecesSalario - gratificacion
                    If indemnizacion >= VecesSalario Then
                        exento32a = VecesSalario
                    Else
                        exento32a = (indemnizacion)
                        VecesSalario = VecesSalario - indemnizacion

                        If sueldo >= VecesSalario Then
                            exento33 = VecesSalario
                        Else
                            exento33 = (sueldo)
                        End If
                    End If
                End If
            End If

            ' EX32 is assigned here, not accumulated, and then the three parts are added to it, so
            ' it ends as their sum: 90000 in the example above.
            mCONCEPTOS.Item("EX32").Total = exento32
            mCONCEPTOS.Item("EX32").Total += exento32a
            mCONCEPTOS.Item("EX32").Total += exento33

            mCONCEPTOS.Item("32").Exento = exento32
            mCONCEPTOS.Item("32A").Exento = exento32a
            mCONCEPTOS.Item("33").Exento = exento33

            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function


    '--- 102 T.
    Public Function c_TOTA_FINI_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' For cash or prepaid payment types, FINI is set to total perceptions minus total
        ' deductions. The comparison is case-insensitive after trimming. Other payment types leave
        ' FINI unchanged.
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Or UCase(mTRABAJADOR.TipoPago.Trim) = "PREPAGO" Then
                With mCONCEPTOS
                    .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_FINI_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    '--- 103
    Public Function c_CHEQ_FINI_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Does the same for card and cheque payment types. Because the two sets of types do not
        ' overlap, at most one of the two FINI methods writes the value.
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_FINI_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that falls strictly before the current
    ''' date. It builds the date as day/month/year text and parses it with Convert.ToDateTime, so
    ''' the result depends on the current culture's date format. A February 29 anniversary becomes
    ''' February 28 in a non-leap year.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime

        Dim str_fecha As String
        Dim mes, dia, d As Integer
        Dim Fecha As DateTime


        mes = FechaIngreso.Month
        dia = FechaIngreso.Day

        ' The leap-year test looks at the current year because the anniversary is built in the
        ' current year.
        If mes = 2 And dia = 29 _
               And System.DateTime.IsLeapYear(System.DateTime.Now.Year) = False Then

            str_fecha = CStr(dia - 1) & "/" & mes & "/" & System.DateTime.Now.Year.ToString
        Else
            str_fecha = CStr(dia) & "/" & mes & "/" & System.DateTime.Now.Year.ToString
        End If

        ' Fecha is a date at midnight, while Now carries the current time of day.
        Fecha = Convert.ToDateTime(str_fecha)

        ' DateDiff with Day compares calendar dates, so an anniversary falling today gives 0 and
        ' the previous year is returned.
        d = DateDiff(DateInterval.Day, Fecha, System.DateTime.Now)

        If d > 0 Then

            Return Fecha

        Else

            If mes = 2 And dia = 29 _
                And System.DateTime.IsLeapYear(System.DateTime.Now.Year - 1) = False Then

                str_fecha = CStr(dia - 1) & "/" & mes & "/" & (System.DateTime.Now.Year - 1).ToString
            Else
                str_fecha = CStr(dia) & "/" & mes & "/" & (System.DateTime.Now.Year - 1).ToString
            End If

            Fecha = Convert.ToDateTime(str_fecha)

            Return Fecha
        End If

    End Function


    ''' <summary>
    ''' Runs the whole settlement calculation in a fixed order. First the day counts, then the
    ''' perceptions, then the exemptions and taxable totals, then the savings balances and
    ''' deductions, and finally the closing totals. Each step catches and shows its own errors, so a
    ''' failing step leaves its concepts partly set while the following steps still run.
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
                '--------------------------------------------------------------------------------------
                'DIAS
                '--------------------------------------------------------------------------------------
                .c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                   ' DVAC Dias Vacaciones 
                ' The day counts must come first: the salary, vales, ISR and IMSS steps all read
                ' DVIG, DVAC, DAUS or DINC.
                .c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                   ' DVIG Dias Trabajador
                .c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                   ' DAUS Dias Ausentismo
                .c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                    ' DDESC Dias Descanso
                .c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                  ' DINC Dias Incapacidad

                '--------------------------------------------------------------------------------------
                'PERCEPCIONES - LIQUIDACION FINIQUITOS
                '--------------------------------------------------------------------------------------
                .p_01_SUELDO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                              '01 Sueldo
                ' These perceptions add their taxable parts to PGR1 or PGR2, and their exempt
                ' parts to EX concepts and EXEN, before the totals are computed.
                .p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                          '03 Comision'
                .p_04_HONORARIOS_ASIMILABLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                     '05 Dias Pendientes'
                .p_05A_DIAS_PENDIENTES_B4_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)                ' Horas Extras Dobles Triples
                .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                     ' 12 Anticipo Sueldo
                .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                     ' 13 Gratificaciones
                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                         ' 14 Retroactivo
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                       ' 15 Turnos Dobles Nocturnos
                .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                      '16 Compensaciones
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                'Prima Dominical
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                          ' Vacaciones 
                .p_20A_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)   ' NUEVA
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                ' 22 Premio Productividad Puntualidad Y Otros 
                .p_23_TRASNVALE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                           ' 23 Fondo Ahorro Y Otros P/D'
                .p_24_COMPENSACION_FIJA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                    ' 24 Compensacion Fija Empleados
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                         ' Gastos Contables Ayuda Renta
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                  ' 29 Otras Percepciones
                .p_29A_NOMINA_NO_COBRADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                  ' 29A NomNoCobr Nomina No Cobrada'
                .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                   ' 30 Aguinaldo 
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_32_GRATIFICACION_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)           ' 32 Gratificaciones 
                .p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)                ' 32A Indemnizacion     
                .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                      ' 32B Gratificacion Retiro Total
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)              ' 33 Prima de antiguedad 
                ' This step must follow 32, 32A, 32B and 33, because it reads all four Totals to
                ' split the shared exemption.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                  ' 40 PuntualidadPagada Pago de Prima de Puntualidad'
                .p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                   ' 41 Premio Asistencia 
                .p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                        ' 42 Fondo de Ahoro
                .p_44B_LiquidacionEjercicioAntFondoTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '44 FABB
                .p_44C_LiquidacionEjercicioAntFondoEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '44 FABB
                ' Vales runs before the totals because it adds to both EXEN and PGR1.
                .p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                      ' 45 Vales de Despensa 
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                  ' 46 Subsidio por Incapacidad
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                ' 50 Sueldos Netos Ajuste sueldos netos
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                      ' PERC Total Percepciones
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                    ' EXEN SubTotal de Exentos 
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                ' PGR1 Percepcion Gravada
                '--------------------------------------------------------------------------------------
                'DEDUCCIONES
                '--------------------------------------------------------------------------------------
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
                ' The ISR step runs after PGR1 is complete; the regulation steps after it read the
                ' 30, EX30, 21, EX21 and PGR3 values built above.
                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                      ' 51 ISR 
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                      ' 51B ISR REGLAMENTO 86
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                     ' 51C ISR REGLAMENTO 79
                .d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                        ' 51B ISR AJUSTE
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)            ' 51C AJUSTE CREDITO INFONAVIT
                ' The IMSS step runs after the perceptions, because it reads the Totals of
                ' concepts 10, 17, 18, 19, 21, 30 and 45.
                .d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                ' Cuota IMSS
                .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)                      ' 54 Fondo de Ahorro
                .d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                   ' 56 Credito INFONAVIT
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                   ' 56A Ajuste INFONAVIT
                .d_56B_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)       ' 56 Seguro Vivienda INFONAVIT
                .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                      ' 58 Cuota Sindical
                .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                      ' 58A Cuota Inscripcion 'Ahora es Cuota Agremiacion
                .d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                           ' 59 Pension Alimenticia
                .d_60_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                       ' 60 Seguro de Vida CROC
                .d_61_ANTICIPO_DE_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                  ' 61 Anticipo de Sueldo
                .d_61A_DIAS_PAGADOS_DE_MAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                ' 61A Dias pagados de mas 
                .d_61B_AGUINALDOS_PAGADOS_DE_MAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)          '61B Aguinaldos Pagados de más
                .d_63_PRESTAMO_EMPRESA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)           ' 63 Prestamo Empresa
                .d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)           ' 64 Caja de Ahorro
                .d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                   ' 65 Otras Deducciones
                .d_65A_GAFFETES_BOTONES_TARJETAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS) ' 65A Gaffetes Botones
                .d_65B_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                            ' 65B Calzado Trabajador
                .d_65C_CXC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)                            ' CXC 
                .d_66_FUNCIONARIOS_Y_EMPLEADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)           ' 66 Fondo Function
                .d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)         ' 67 AJUSTE SUELDO NETO AJUN
                .d_68_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The savings return reads 54 and 54A, so it comes after the deduction that sets
                ' 54.
                .d_71_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)   ' 71 Devolucion Fondo de Ahorro
                '--------------------------------------------------------------------------------------
                '--------------------------------------------------------------------------------------
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PERC is computed a second time here so that the FINI steps below use totals that
                ' include everything computed since the first pass.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                      ' PERC Total Percepciones
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                       ' DEDU Total Deducciones 
                ' Both FINI methods are called, and each acts only for its own payment types.
                .c_CHEQ_FINI_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_TOTA_FINI_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_AJUS_AJUSTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                           ' AJUS Ajustes a Sueldos Netos
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                      ' CUADRO_DOS_POR_CIENTO
            End With

        Catch ex As Exception
            MessageBox.Show("CLS_LORVEZA_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
