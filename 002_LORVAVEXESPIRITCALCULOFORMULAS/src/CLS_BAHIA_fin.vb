' Computes the amounts of a termination payroll run for one worker. Each method writes Total,
' Exento and Gravado, and sometimes Cap1, into concepts of the shared mCONCEPTOS collection.
' ProcesarCalculoFiniquito drives the run in this order: day counts, percepciones from this class
' and its base, the indemnity exemption split, deductions, the tax variant chosen by
' gPARAMS02.ISPTProyectaPeriodo, provisions, and totals. Most methods use the captured value when
' a concept's Capturado flag is set; otherwise they derive the amount from the worker, the
' finiquito record, saved balances or year-to-date accumulations. Taxable parts go into running
' totals PGR1, PGR2 or PGR3, which later steps read, so call order matters. Each method traps its
' own exceptions in a message box and lets the run continue.
Imports System.Math
''' <summary>
''' Calls on Me that are not defined in this class, such as p_01_Sueldo or d_52_Imss, resolve to
''' members inherited from CLS_BAHIA. Methods defined here and called by ProcesarCalculoFiniquito
''' replace the regular period logic for the termination run.
''' </summary>
Public Class CLS_BAHIA_fin : Inherits CLS_BAHIA
    Dim OPERACION As String
#Region "F10 - F19  Percepciones "

    ''' <summary>
    ''' Splits concept 10 (Cap1 hours at twice the hourly rate) and concepts 17 and 18 (Cap1 days at
    ''' twice the daily rate) into exempt and taxable parts. All three draw on one exempt limit, so
    ''' 17 only gets what EX10 left and 18 only what EX10 plus EX17 left. Concept 11 (triple rate)
    ''' is fully taxable. Taxable parts are added to PGR1. Exempt parts are added to EXEN at the
    ''' end. PGR1 and EXEN are not reset here; they are running sums shared with other methods.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim cTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
                Dim cPERIODO As CLS_PERIODO = mPERIODO
                Dim SalarioMinimoZona As Double
                Dim LimExentoDobles As Double
                Dim minimo As Integer

                '//---
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' The multiplier comes from concept 10's Cap1 only: fewer than 9 gives 1, 9 or
                ' more gives 2. It doubles LimExentoDobles and is reused unchanged for concepts 17
                ' and 18.
                minimo = IIf(.Item("10").Cap1 < 9, 1, 2)

                If (.Item("10").Capturado) Then
                    SalarioMinimoZona = CType(GetSalarioMinimo_(cTRABAJADOR, cPERIODO), Double)
                    ' Example: GetSalarioMinimo_ returns 200 and minimo is 1, so the exempt limit
                    ' is 200 * 5 * 1 = 1000. With minimo 2 it is 2000.
                    LimExentoDobles = SalarioMinimoZona * 5 * minimo

                    ' Daily salary divided by 8 gives an hourly rate, doubled per hour. Example:
                    ' SueldoDiario 400 and Cap1 6 give 400 / 8 * 2 * 6 = 600.
                    .Item("10").Total = cTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1

                    ' When the daily salary does not exceed the value from GetSalarioMinimo_, the
                    ' whole amount is exempt with no limit, and nothing is added to PGR1.
                    If (cTRABAJADOR.SueldoDiario <= SalarioMinimoZona) Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Only half the amount is a candidate for exemption. Example: a total of
                        ' 600 has half 300, which is at most 1000, so EX10 = 300, Exento = 300,
                        ' Gravado = 300, and PGR1 grows by 300.
                        If (.Item("10").Total / 2 <= LimExentoDobles) Then
                            '//entra todo el comcepto 10 sin caer en 11
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            '//se gravaran las horas extras que sobrepasen el limite
                            .Item("EX10").Total = LimExentoDobles
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total - LimExentoDobles)
                            .Item("10").Exento = LimExentoDobles
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If

                End If

                If (.Item("11").Capturado) Then
                    ' Example: SueldoDiario 400 and Cap1 2 give 400 / 8 * 3 * 2 = 300. All of it
                    ' is taxable.
                    .Item("11").Total = cTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                If (.Item("17").Capturado) Then
                    SalarioMinimoZona = CType(GetSalarioMinimo_(cTRABAJADOR, cPERIODO), Double)
                    LimExentoDobles = SalarioMinimoZona * 5 * minimo
                    ' Unlike concept 10, this multiplies the daily salary (not the hourly rate) by
                    ' 2 per unit of Cap1. Example: 400 * 2 * 1 = 800.
                    .Item("17").Total = cTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1

                    If (cTRABAJADOR.SueldoDiario <= SalarioMinimoZona) Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The test adds EX10 already granted, so concept 17 only gets the part of
                        ' the limit concept 10 left. Example: with limit 1000 and EX10 300, half
                        ' of 800 is 400, and 400 + 300 <= 1000, so EX17 = 400.
                        If (.Item("17").Total / 2 + .Item("EX10").Total <= LimExentoDobles) Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' Example: with limit 1000, EX10 700 and a total of 800, EX17 = 1000 -
                            ' 700 = 300 and the taxable 500 goes to PGR1.
                            .Item("EX17").Total = LimExentoDobles - .Item("EX10").Total
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = LimExentoDobles - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                If (.Item("18").Capturado) Then
                    SalarioMinimoZona = CType(GetSalarioMinimo_(cTRABAJADOR, cPERIODO), Double)
                    LimExentoDobles = SalarioMinimoZona * 5 * minimo
                    .Item("18").Total = cTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1

                    If (cTRABAJADOR.SueldoDiario <= SalarioMinimoZona) Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Same shared limit, now reduced by both EX10 and EX17. This is why 17
                        ' must be processed before 18 in this method.
                        If (.Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= LimExentoDobles) Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = LimExentoDobles - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = LimExentoDobles - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If

                ' The exempt parts of 10, 17 and 18 are added into the running EXEN total,
                ' whatever each branch set them to.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX10").Total
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX17").Total
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX18").Total

            End With

        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Values the vacation days that are due. When 20A is captured, Cap1 is a number of days times
    ''' the daily salary; otherwise Cap2 is a fixed amount. When not captured, the method adds the
    ''' days returned by GetSaldoDiasVacaciones to days accrued since the last anniversary. The
    ''' amount is fully taxable and added to PGR1. It also seeds concept 21 for
    ''' p_21_PRIMA_VACACIONAL_FIN_, which runs next.
    ''' </summary>
    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '// Presion de vacaciones proporcional al salario
        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim SaldoVac As Double
                Dim SaldoVacMes As Double
                Dim DiasTrabajados As Integer
                Dim VacxNum As Double
                Dim AguinaldoProp As Double
                Dim PrimaVacacionalProp As Double
                Dim vacacionesMonto As Double
                Dim ULTIMOANIVERSARIO As Date


                If .Item("20A").Capturado Then
                    If (.Item("20A").Cap1 <> 0) Then
                        .Item("20A").Total = .Item("20A").Cap1 * (cTRABAJADOR.SueldoDiario)
                    Else
                        If (.Item("20A").Cap2 <> 0) Then
                            .Item("20A").Total = .Item("20A").Cap2
                        Else
                            .Item("20A").Total = 0
                        End If
                    End If
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else
                    SaldoVac = CLS_TRABAJADORc.GetSaldoDiasVacaciones(cTRABAJADOR.Clave.Trim)
                    ULTIMOANIVERSARIO = fnUltimoAniversario(cTRABAJADOR.FechaIngreso)
                    ' If the termination date falls before the anniversary returned for the hire
                    ' date, accrual counts from the anniversary one year earlier, so the day count
                    ' below stays positive.
                    If (cTRABAJADOR.FechaBaja < ULTIMOANIVERSARIO) Then
                        ULTIMOANIVERSARIO = DateAdd(DateInterval.Year, -1, ULTIMOANIVERSARIO)
                    End If

                    ' The +1 makes the count include both the anniversary day and the termination
                    ' day. Example: anniversary March 1 and termination March 31 give DateDiff 30
                    ' + 1 = 31 days.
                    DiasTrabajados = DateDiff(DateInterval.Day, ULTIMOANIVERSARIO, cTRABAJADOR.FechaBaja) + 1
                    VacxNum = cTRABAJADOR.PrestacionVacaciones / 365
                    SaldoVacMes = SaldoVac
                    ' The yearly entitlement is spread per calendar day. Example:
                    ' PrestacionVacaciones 12 and 73 days give 12 / 365 * 73 = 2.4 days. With a
                    ' balance of 3 the total is 5.4 days, which at SueldoDiario 400 is 2160.
                    SaldoVacMes += VacxNum * DiasTrabajados
                    vacacionesMonto = SaldoVacMes * cTRABAJADOR.SueldoDiario
                    AguinaldoProp = (vacacionesMonto + .Item("20A").Total) * (cTRABAJADOR.PrestacionPrimaVacacional / 100)

                    ' Cap1 is overwritten with the computed day count so concept 21 can pick it up
                    ' below.
                    .Item("20A").Cap1 = SaldoVacMes
                    .Item("20A").Total = vacacionesMonto
                    .Item("PGR1").Total = .Item("PGR1").Total + vacacionesMonto
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                End If
                ' If concept 21 has neither days nor the captured flag, it takes 20A's day count
                ' and is marked captured. p_21_PRIMA_VACACIONAL_FIN_ then goes down its captured
                ' path. When 20A was captured through Cap2, its Cap1 is 0, so 21 is still flagged
                ' captured but with Cap1 0.
                If ((mCONCEPTOS.Item("21").Cap1 = 0) And (Not mCONCEPTOS.Item("21").Capturado)) Then
                    mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Chooses between the captured and proportional vacation-premium calculations from the base
    ''' class. When concept 21 is flagged captured, which p_20A_VacacionesProporcion may have done,
    ''' Cap2 is overwritten with 25 before delegating, so any Cap2 entered for 21 is not used.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim cPERIODO As CLS_PERIODO = mPERIODO
                Dim canuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                If (mCONCEPTOS.Item("21").Capturado) Then
                    mCONCEPTOS.Item("21").Cap2 = 25
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(cTRABAJADOR, cPERIODO, mCONCEPTOS, canuales)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(cTRABAJADOR, cPERIODO, mCONCEPTOS, canuales)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the proportional concept 30 from the start of the termination year, or from the
    ''' hire date if later, up to the termination date. Certain absence types are subtracted.
    ''' Captured input is taken as a fixed amount from Cap1 or Cap2. Both paths then go through the
    ''' same exemption split, whose taxable excess goes to PGR2 rather than PGR1.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim cTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
                Dim cPERIODO As CLS_PERIODO = mPERIODO
                Dim DiasTrabajados As Integer
                Dim AguinaldoxNum As Double
                Dim AguinaldoProp As Double
                Dim DTAusentismos As DataTable
                Dim ULTIMOANIVERSARIO As Date
                Dim EXAGUI As Double
                Dim NumAus As Integer
                Dim rowsAus As DataRow()
                Dim Sql_Select_Vigentes As String

                If (.Item("30").Capturado) Then
                    If (.Item("30").Cap1 <> 0) Then
                        .Item("30").Total = .Item("30").Cap1
                    Else
                        If (.Item("30").Cap2 <> 0) Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If
                    End If
                Else
                    ' The year comes from the termination date, not from the period or the system
                    ' clock. "01/01" reads the same in day-first and month-first cultures.
                    ULTIMOANIVERSARIO = "01/01/" & cTRABAJADOR.FechaBaja.Year.ToString
                    If (cTRABAJADOR.FechaIngreso >= ULTIMOANIVERSARIO) Then
                        ULTIMOANIVERSARIO = cTRABAJADOR.FechaIngreso
                    End If
                    ' NumAus stays 0 when the worker has no absence table, so no days are
                    ' subtracted.
                    DTAusentismos = cTRABAJADOR.GetAusentismos
                    If (DTAusentismos IsNot Nothing) Then
                        ' DataTable.Select expressions take #-delimited dates in month/day/year
                        ' form regardless of the current culture, hence the explicit MM/dd/yyyy
                        ' format. Only rows of types F, P, X and S inside the inclusive date range
                        ' are counted.
                        Sql_Select_Vigentes = "(fecha_ausentismo>=#" & Format(ULTIMOANIVERSARIO, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(cTRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        rowsAus = DTAusentismos.Select(Sql_Select_Vigentes)
                        NumAus = rowsAus.Length
                    End If
                    ' Example: start January 1 and termination March 31 of a non-leap year give
                    ' DateDiff 89. Two absences bring this to 87, and the inclusive +1 makes 88. A
                    ' termination before the start date forces 0 instead.
                    DiasTrabajados = DateDiff(DateInterval.Day, ULTIMOANIVERSARIO, cTRABAJADOR.FechaBaja)
                    DiasTrabajados = DiasTrabajados - NumAus
                    If (cTRABAJADOR.FechaBaja >= ULTIMOANIVERSARIO) Then
                        DiasTrabajados = DiasTrabajados + 1
                    Else
                        DiasTrabajados = 0
                    End If
                    AguinaldoxNum = cTRABAJADOR.PrestacionAguinaldo / 365
                    ' Example: PrestacionAguinaldo 15 and 88 days give 15 / 365 * 88 ≈ 3.616 days.
                    ' At SueldoDiario 400 that is about 1446.58. Cap1 keeps the day equivalent.
                    AguinaldoProp = AguinaldoxNum * DiasTrabajados * cTRABAJADOR.SueldoDiario

                    .Item("30").Cap1 = AguinaldoxNum * DiasTrabajados
                    .Item("30").Total = AguinaldoProp
                End If
                '// El AGUINALDO TIENE EXENTO UNICAMENTE POR SALARIO MINIMO DF * 30
                '  //---------------------------------------------------------------
                EXAGUI = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30 '// SMGM 
                ' The yearly exempt cap is reduced by what EX30 has already exempted this year,
                ' and floored at 0 so a fully used cap cannot turn negative. Example: 200 * 30 =
                ' 6000, less 1000 already used, leaves 5000. A total of 1446.58 is then fully
                ' exempt and adds 0 to PGR2.
                EXAGUI = EXAGUI - mANUALES.Item("EX30").AcumuladoAnual '// Saldo libre
                EXAGUI = IIf(EXAGUI < 0, 0, EXAGUI)
                If (.Item("30").Total > EXAGUI) Then
                    .Item("EX30").Total = EXAGUI
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = EXAGUI
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 32's Total and day count. It does not set the exempt split;
    ''' c_EXENTOS_INDEMNIZACION_ does that later. When the finiquito key is not F05, the daily rate
    ''' is the worker's salary. When it is F05, Cap3 of concept 32 is read as the daily rate and the
    ''' captured path is skipped. The first non-zero source wins: AntiguedadMonto,
    ''' IndemnizacionMeses, IndeminizacionDias, AntiguedadDias. If all are zero, the concept keeps
    ''' whatever values it already had.
    ''' </summary>
    Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim conIND As CLS_CONCEPTO = mCONCEPTOS.Item("32")
            If (conIND.Capturado And mFINIQUITO.ClaveFiniquito <> "F05") Then
                ' Captured input: Cap1 is a number of days times the daily salary, while Cap2 and
                ' Cap3 are taken as fixed amounts.
                If (conIND.Cap1 <> 0) Then
                    conIND.Total = conIND.Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If (conIND.Cap2 <> 0) Then
                        conIND.Total = conIND.Cap2
                    Else
                        If (conIND.Cap3 <> 0) Then
                            conIND.Total = conIND.Cap3
                        Else
                            conIND.Total = 0
                        End If
                    End If
                End If
            Else
                If (mFINIQUITO.ClaveFiniquito <> "F05") Then
                    '// Por finiquito se calculara la indemnizacion
                    If (mFINIQUITO.AntiguedadMonto <> 0) Then
                        ' With a fixed amount, Cap1 is derived back as days. Example: 36000 /
                        ' SueldoDiario 400 = 90 days.
                        conIND.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        conIND.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf (mFINIQUITO.IndemnizacionMeses <> 0) Then
                        '// el dato de indemnizacion esta en meses
                        conIND.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        ' Months are converted at 30 days each. Example: 3 months give 90 days,
                        ' and at 400 a day that is 36000.
                        conIND.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf (mFINIQUITO.IndeminizacionDias <> 0) Then
                        '// el dato de antiguedad o indemnizacion esta en dias
                        conIND.Cap1 = mFINIQUITO.IndeminizacionDias
                        conIND.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf (mFINIQUITO.AntiguedadDias <> 0) Then
                        '// el dato de antiguedad o indemnizacion esta en dias
                        conIND.Cap1 = mFINIQUITO.AntiguedadDias
                        conIND.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If

                Else
                    '// Por demanda se calculara la indemnizacion
                    If (mFINIQUITO.AntiguedadMonto <> 0) Then
                        ' Same priority as above, but every amount uses concept 32's Cap3 as the
                        ' daily rate, so Cap3 must hold that rate before this runs.
                        conIND.Cap1 = mFINIQUITO.AntiguedadMonto / conIND.Cap3
                        conIND.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf (mFINIQUITO.IndemnizacionMeses <> 0) Then
                        '// el dato de indemnizacion esta en meses
                        conIND.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        conIND.Total = mFINIQUITO.IndemnizacionMeses * 30 * conIND.Cap3
                    ElseIf (mFINIQUITO.IndeminizacionDias <> 0) Then
                        '// el dato de antiguedad o indemnizacion esta en dias
                        conIND.Cap1 = mFINIQUITO.IndeminizacionDias
                        conIND.Total = mFINIQUITO.IndeminizacionDias * conIND.Cap3
                    ElseIf (mFINIQUITO.AntiguedadDias <> 0) Then
                        '// el dato de antiguedad o indemnizacion esta en dias
                        conIND.Cap1 = mFINIQUITO.AntiguedadDias
                        conIND.Total = mFINIQUITO.AntiguedadDias * conIND.Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 32A as days per year of service times years of service times the daily
    ''' salary. Because AntiguedadDias / 365 * (Antiguedad * 365) reduces to AntiguedadDias *
    ''' Antiguedad, AntiguedadDias 20 and Antiguedad 4.5 give 90 days, or 36000 at 400 a day.
    ''' Captured input is a fixed amount from Cap1 or Cap2. The total is added to PGR3. The zero
    ''' exemption set here is replaced when c_EXENTOS_INDEMNIZACION_ runs later.
    ''' </summary>
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim SalarioMinimoZona As Double
                SalarioMinimoZona = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                If (mCONCEPTOS.Item("32A").Capturado) Then
                    If (mCONCEPTOS.Item("32A").Cap1 <> 0) Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    Else
                        If (mCONCEPTOS.Item("32A").Cap2 <> 0) Then
                            mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                        Else
                            mCONCEPTOS.Item("32A").Total = 0
                        End If
                    End If
                Else
                    mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadDias / 365 * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                End If
                .Item("PGR3").Total = .Item("PGR3").Total + .Item("32A").Total
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only captured input sets concept 32B, as a fixed amount from Cap1 or Cap2. When not
    ''' captured, Total is left as it was. Either way the whole Total is added to PGR2 and recorded
    ''' as taxable.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (mCONCEPTOS.Item("32B").Capturado) Then
                    If (mCONCEPTOS.Item("32B").Cap1 <> 0) Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    Else
                        If (mCONCEPTOS.Item("32B").Cap2 <> 0) Then
                            mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                        Else
                            mCONCEPTOS.Item("32B").Total = 0
                        End If
                    End If

                End If
                .Item("PGR2").Total = .Item("PGR2").Total + .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 33 with the daily rate capped at twice the value from GetSalarioMinimo_.
    ''' Captured Cap1 is a number of days at that capped rate; Cap2 is a fixed amount. Otherwise
    ''' Cap1 takes PrimaAntiguedad from the finiquito record, and the total is the rate times those
    ''' days times Antiguedad. Example: a minimum of 200 and salary 500 cap the rate at 400, so
    ''' PrimaAntiguedad 12 and Antiguedad 4.5 give 21600. No PGR total is touched; the exemption
    ''' comes from c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim SalarioMinimoZona As Double
            SalarioMinimoZona = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            If (mCONCEPTOS.Item("33").Capturado) Then
                If (mCONCEPTOS.Item("33").Cap1 <> 0) Then
                    If (mTRABAJADOR.SueldoDiario > SalarioMinimoZona * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (SalarioMinimoZona * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If (mCONCEPTOS.Item("33").Cap2 <> 0) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                    Else
                        mCONCEPTOS.Item("33").Total = 0
                    End If
                End If
            Else
                If (mTRABAJADOR.SueldoDiario > SalarioMinimoZona * 2) Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = (SalarioMinimoZona * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "F40 - F50 Deducciones "
    ''' <summary>
    ''' Pays out the worker's side of concept 44 from saved balance 54 plus this run's concept 42
    ''' total, all of it exempt. p_42_FondoAhorro therefore has to run first. Captured input takes
    ''' the first non-zero of Cap1, Cap2 and Cap3 as the amount.
    ''' </summary>
    Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim CON As CLS_CONCEPTO = mCONCEPTOS.Item("44")
            With mCONCEPTOS
                If (CON.Capturado) Then
                    If (CON.Cap1 <> 0) Then
                        CON.Total = CON.Cap1
                    Else
                        If (CON.Cap2 <> 0) Then
                            CON.Total = CON.Cap2
                        Else
                            If (CON.Cap3 <> 0) Then
                                CON.Total = CON.Cap3
                            Else
                                CON.Total = 0
                            End If
                        End If
                    End If
                Else
                    ' When balance 54 is missing, Total and Exento keep their current values as
                    ' the starting point before concept 42 is added.
                    If (mSALDOS.Item("54") IsNot Nothing) Then
                        CON.Total = mSALDOS.Item("54").Saldo
                        CON.Exento = mSALDOS.Item("54").Saldo
                    End If
                    CON.Total = CON.Total + mCONCEPTOS.Item("42").Total
                    CON.Exento = CON.Exento + mCONCEPTOS.Item("42").Total
                    ' EX44 is assigned, not added to. This method must therefore run before
                    ' p_44A_LiquidacionFondoAhorroEmpresa, which adds its own exempt part on top.
                    mCONCEPTOS.Item("EX44").Total = CON.Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as p_44_LiquidacionFondoAhorroTrabajador but for concept 44A and balance 54A. It also
    ''' adds concept 42's total, and accumulates into the EX44 value the worker-side method left.
    ''' </summary>
    Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim CON As CLS_CONCEPTO = mCONCEPTOS.Item("44A")
            With mCONCEPTOS
                If (CON.Capturado) Then
                    If (CON.Cap1 <> 0) Then
                        CON.Total = CON.Cap1
                    Else
                        If (CON.Cap2 <> 0) Then
                            CON.Total = CON.Cap2
                        Else
                            If (CON.Cap3 <> 0) Then
                                CON.Total = CON.Cap3
                            Else
                                CON.Total = 0
                            End If
                        End If
                    End If
                Else
                    If (mSALDOS.Item("54A") IsNot Nothing) Then
                        CON.Total = mSALDOS.Item("54A").Saldo
                        CON.Exento = mSALDOS.Item("54A").Saldo
                    End If
                    CON.Total = CON.Total + mCONCEPTOS.Item("42").Total
                    CON.Exento = CON.Exento + mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("EX44").Total + CON.Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45 from the days returned for the previous and current months. If those add
    ''' up to 0, the whole method is skipped and concept 45 keeps its earlier values. The amount is
    ''' capped at 30 times the value from GetSalarioMinimo_, rounded to whole units, and the exempt
    ''' part is added to EXEN.
    ''' </summary>
    Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim diasAcumulado As Double
        Try
            With mCONCEPTOS
                Dim cPERIODO As CLS_PERIODO = mPERIODO
                Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                '//------
                Dim DiasTrabajados As Integer
                Dim DiasTrabajadosMinimo As Integer
                Dim ValDespDiario As Double
                Dim ValDesp As Double
                Dim ValDespGlobal As Double
                Dim ValDespMax As Double
                Dim ValDespPorc As Double
                Dim ValDespRedon As Double
                Dim SalarioMinimoZona As Double
                Dim DiferenciaRedon As Double
                Dim PorcDesp As Double
                Dim ValDespGlobalParcial As Double
                Dim ValDespParcial As Double
                Dim ValDespGravColumna125 As Double
                Dim ImssGravado As Double
                Dim SalarioNormal As Double

                diasAcumulado = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(cTRABAJADOR.Clave.Trim, cPERIODO.Ejercicio, cPERIODO.MesAcumula)
                diasAcumulado += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(cTRABAJADOR.Clave.Trim, cPERIODO.Ejercicio, cPERIODO.MesAcumula)
                If (diasAcumulado <> 0) Then
                    ' Math.Round defaults to banker's rounding, so 14.5 days becomes 14 and 15.5
                    ' becomes 16.
                    DiasTrabajados = Math.Round(diasAcumulado)
                    SalarioMinimoZona = GetSalarioMinimo_(cTRABAJADOR, cPERIODO)
                    ValDespMax = SalarioMinimoZona * 30
                    ValDespMax = Math.Round(ValDespMax, 0)
                    '///
                    ValDespParcial = 0 : .Item("45").Total = 0
                    If (.Item("45").Capturado) Then
                        ValDesp = .Item("45").Cap1
                        ValDespParcial = ValDesp
                    Else
                        ' Worker types starting with S use the ValesDespensaSp rate; all others
                        ' use ValesDespensaCp. Example: 400 * 30 days * 0.1 = 1200.
                        If (Mid(cTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S") Then
                            PorcDesp = gPARAMS02.ValesDespensaSp
                            ValDesp = cTRABAJADOR.SueldoDiario * DiasTrabajados * PorcDesp
                        Else
                            PorcDesp = gPARAMS02.ValesDespensaCp
                            ValDesp = cTRABAJADOR.SueldoDiario * DiasTrabajados * PorcDesp
                        End If
                        ValDespParcial = ValDesp
                    End If
                    If (ValDespParcial > ValDespMax) Then
                        '  //------Se aplica legislacion
                        ValDespParcial = ValDespMax
                    End If
                    '//-------
                    If ((ValDespParcial - Convert.ToDouble(Decimal.Truncate(ValDespParcial))) > 0.5) Then
                        ValDespParcial = Convert.ToDouble(Decimal.Truncate(ValDespParcial) + 1)
                    Else
                        ValDespParcial = Convert.ToDouble(Decimal.Truncate(ValDespParcial))
                    End If
                    '//-------
                    .Item("45").Total = ValDespParcial
                    ' The rounded total is at most ValDespMax, because the cap was applied first
                    ' and the cap is a whole number. So this picks the total: the whole amount is
                    ' exempt, and the addition to PGR1 below is zero.
                    ValDespGravColumna125 = IIf(.Item("45").Total <= ValDespMax, .Item("45").Total, ValDespMax)
                    .Item("EX49").Total = ValDespGravColumna125
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX49").Total
                    .Item("PGR1").Total = .Item("PGR1").Total + (.Item("45").Total - .Item("EX49").Total)

                    .Item("45").Exento = ValDespGravColumna125
                    .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes concept 49Y from captured input (the first non-zero of Cap1, Cap2, Cap3) or else from
    ''' saved balance 64. No exempt or taxable split is written. If neither source applies, Total is
    ''' left as it was.
    ''' </summary>
    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                Dim con As CLS_CONCEPTO = mCONCEPTOS.Item("49Y")
                Dim cpercep As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                '///---
                If (con.Capturado) Then
                    If (con.Cap1 <> 0) Then
                        con.Total = con.Cap1
                    Else
                        If (con.Cap2 <> 0) Then
                            con.Total = con.Cap2
                        Else
                            If (con.Cap3 <> 0) Then
                                con.Total = con.Cap3
                            Else
                                con.Total = 0
                            End If
                        End If
                    End If
                Else
                    '//////Cargar el valor de CAJA AHORRO x LIQUIDACION
                    If (mSALDOS.Item("64") IsNot Nothing) Then
                        con.Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 49Z only from captured input, as the first non-zero of Cap1, Cap2 and Cap3.
    ''' Without capture the concept is left untouched.
    ''' </summary>
    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                Dim con As CLS_CONCEPTO = mCONCEPTOS.Item("49Z")
                Dim cpercep As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                '///---
                If (con.Capturado) Then
                    If (con.Cap1 <> 0) Then
                        con.Total = con.Cap1
                    Else
                        If (con.Cap2 <> 0) Then
                            con.Total = con.Cap2
                        Else
                            If (con.Cap3 <> 0) Then
                                con.Total = con.Cap3
                            Else
                                con.Total = 0
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month's tax over the remaining sequences and returns one sequence's share.
    ''' Taxable income PGR1 is multiplied by the sequences left and added to the month's accumulated
    ''' PGR1. Table 113 gives the tax and table 115's fixed quota gives the credit, each less what
    ''' was already applied this month. The net is then divided back by the sequences.
    ''' ProcesarCalculoFiniquito uses this when ISPTProyectaPeriodo is 3, and derived classes may
    ''' override it.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim IMPUESTO As Double
        Dim CREDITO As Double
        Try
            With mCONCEPTOS
                Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim cPERIODO As CLS_PERIODO = mPERIODO
                Dim BASE As Double
                Dim LIMITEINFERIOR As Double, CUOTAEXT As Double
                Dim CUOTAFIJA As Double, PORCEXT As Double
                Dim ISPTCALC As Double, ISPTMENSUAL As Double
                Dim TablaISPT113 As CLS_TABLAS_IMPUESTOS
                Dim TablaISPT114 As CLS_TABLAS_IMPUESTOS
                Dim TablaISPT115 As CLS_TABLAS_IMPUESTOS
                Dim ImpPorc As Double
                Dim CredPorc As Double
                Dim SubsPorc As Double
                Dim TotalISPT As Double
                Dim SECUENCIAS As Integer
                Dim FACTOR As Double

                ' Counts the current sequence and those after it. Example: SecuenciasMes 2 and
                ' SecuenciaActual 1 give 2. A value of 0 or less is forced to 1 to avoid dividing
                ' by zero below.
                SECUENCIAS = (cPERIODO.SecuenciasMes - cPERIODO.SecuenciaActual) + 1
                If (SECUENCIAS <= 0) Then
                    SECUENCIAS = 1
                End If
                ' A captured PGR1 replaces the running total and is used as the base as is,
                ' without projection.
                If (.Item("PGR1").Capturado) Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    BASE = .Item("PGR1").Total
                Else
                    ' Example: PGR1 5000, 2 sequences and 3000 already accumulated this month give
                    ' a base of 13000.
                    BASE = (.Item("PGR1").Total * SECUENCIAS) + mANUALES.Item("PGR1").AcumuladoMensual
                End If

                TablaISPT113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BASE)
                TablaISPT114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BASE)
                TablaISPT115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BASE)

                If (.Item("IMP1").Capturado) Then
                    .Item("IMP1").Total = .Item("IMP1").Cap1
                Else
                    LIMITEINFERIOR = TablaISPT113.LimiteInferior
                    CUOTAFIJA = TablaISPT113.CuotaFija
                    PORCEXT = TablaISPT113.Excedente / 100
                    ' Example: base 13000, lower limit 10000, excess rate 20 and fixed quota 1000
                    ' give 3000 * 0.2 + 1000 = 1600. If 400 was already withheld this month, IMP1
                    ' becomes 1200.
                    ISPTCALC = (BASE - LIMITEINFERIOR) * PORCEXT + CUOTAFIJA
                    ISPTMENSUAL = ISPTCALC - mANUALES.Item("IMP1").AcumuladoMensual
                    .Item("IMP1").Total = ISPTMENSUAL
                End If

                If (.Item("CRED").Capturado) Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                Else
                    CUOTAFIJA = TablaISPT115.CuotaFija
                    CREDITO = CUOTAFIJA - mANUALES.Item("CRED").AcumuladoMensual
                    .Item("CRED").Total = CREDITO
                End If
                ' Example: IMP1 1200 and CRED 200 over 2 sequences give TotalISPT 500, with IMP1
                ' 600 and CRED 100 per sequence.
                TotalISPT = (.Item("IMP1").Total - .Item("CRED").Total) / SECUENCIAS
                .Item("IMP1").Total = .Item("IMP1").Total / SECUENCIAS
                .Item("CRED").Total = .Item("CRED").Total / SECUENCIAS
                ' A positive net goes to concept 51 and anything else to 51A. A captured IMP1 or
                ' CRED is divided by the sequences as well.
                If (TotalISPT > 0) Then
                    .Item("51").Total = TotalISPT
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = TotalISPT
                End If

                ' A non-zero 51A clears both concepts, so a negative net ends with 0 in 51 and 51A
                ' unless one of them is captured below.
                If (.Item("51A").Total <> 0) Then
                    .Item("51").Total = 0
                    .Item("51A").Total = 0
                End If
                ' A captured 51 takes the first non-zero of Cap1, Cap2 and Cap3, keeping the
                ' computed value if all are zero, and always clears 51A.
                If (.Item("51").Capturado) Then
                    If (.Item("51").Cap1 <> 0) Then
                        .Item("51").Total = .Item("51").Cap1
                    Else
                        If (.Item("51").Cap2 <> 0) Then
                            .Item("51").Total = .Item("51").Cap2
                        Else
                            If (.Item("51").Cap3 <> 0) Then
                                .Item("51").Total = .Item("51").Cap3
                            End If
                        End If
                    End If
                    .Item("51A").Total = 0
                End If
                ' 51A is checked after 51, so if both are captured, 51A's value stands and 51 is
                ' cleared.
                If (.Item("51A").Capturado) Then
                    If (.Item("51A").Cap1 <> 0) Then
                        .Item("51A").Total = .Item("51A").Cap1
                    Else
                        If (.Item("51A").Cap2 <> 0) Then
                            .Item("51A").Total = .Item("51A").Cap2
                        Else
                            If (.Item("51A").Cap3 <> 0) Then
                                .Item("51A").Total = .Item("51A").Cap3
                            End If
                        End If
                    End If
                    .Item("51").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 53 equals Cap1 when captured. Otherwise it mirrors concept 45's total, so
    ''' p_45_ValesDespensa_FIN must run first.
    ''' </summary>
    Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("53").Capturado) Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 54B as balance 54, plus twice this run's concept 42 total, less what 54B
    ''' has already accumulated this year, plus balance 54A. Example: 5000 + 2 * 300 - 1000 = 4600,
    ''' and adding a 54A balance of 4000 gives 8600. Balance 54A is only added when balance 54
    ''' exists. Without balance 54 the concept keeps its current Total. Captured input takes the
    ''' first non-zero of Cap1, Cap2 and Cap3.
    ''' </summary>
    Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            '//---- CONCEPTOS ANUALES ----
            Dim AcumuladoAnual As Double = mANUALES.Item("54B").AcumuladoAnual
            Dim con As CLS_CONCEPTO = mCONCEPTOS.Item("54B")
            With mCONCEPTOS
                If (con.Capturado) Then
                    If (con.Cap1 <> 0) Then
                        con.Total = con.Cap1
                    Else
                        If (con.Cap2 <> 0) Then
                            con.Total = con.Cap2
                        Else
                            If (con.Cap3 <> 0) Then
                                con.Total = con.Cap3
                            Else
                                con.Total = 0
                            End If
                        End If
                    End If
                Else
                    If (mSALDOS.Item("54") IsNot Nothing) Then
                        con.Total = mSALDOS.Item("54").Saldo + .Item("42").Total * 2 - AcumuladoAnual
                        If (mSALDOS.Item("54A") IsNot Nothing) Then
                            con.Total = con.Total + mSALDOS.Item("54A").Saldo
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
#End Region
#Region "Conceptos Contables / Calculados "

    ''' <summary>
    ''' DVIG becomes Cap1 when Cap1 is non-zero or the concept is captured. Otherwise it is the
    ''' worker's worked days less DVAC's total, floored at 0.
    ''' </summary>
    Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DiasTrabajados As Integer = 0
        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                If (.Item("DVIG").Cap1 <> 0) Or (.Item("DVIG").Capturado) Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    ' When PagoConfianza is on, workers whose type is not SA get at most 15 days
                    ' in a month-end period of 15 or more days. Example: 16 days worked and DVAC 2
                    ' give 15 - 2 = 13 rather than 14.
                    If (gPARAMS02.PagoConfianza) Then
                        If ((cTRABAJADOR.TipoTrabajador.Trim <> "SA") And (cPERIODO.IsMesFin)) Then
                            If (cPERIODO.Dias >= 15 And cTRABAJADOR.DiasTrabajados > 15) Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = cTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = cTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = cTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                    End If
                End If
                If (.Item("DVIG").Total < 0) Then
                    .Item("DVIG").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the absence rows inside the period's cut-off dates and subtracts that count from
    ''' DVIG, flooring at 0. DVIG must already be computed when this runs.
    ''' </summary>
    Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DAUS As Integer
        Dim DiasTrabajados As Integer = 0
        Dim DTAusentismos As DataTable
        Dim ULTIMOANIVERSARIO As Date
        Dim FINCORTE As Date
        Dim ANIO As Integer
        Dim MES As Integer
        Dim NumAus As Integer
        Dim rowsAus As DataRow()
        Dim Sql_Select_Vigentes As String

        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                MES = CInt(cPERIODO.FechaCorteFinal.Month.ToString) - 1
                ANIO = cPERIODO.FechaCorteFinal.Year.ToString
                If (MES <= 0) Then
                    MES = 12
                    ANIO = ANIO - 1
                End If
                FINCORTE = CType("23/" & MES & "/" & ANIO, Date)
                ULTIMOANIVERSARIO = CType("22/" & cPERIODO.FechaCorteFinal.Month.ToString & "/" & cPERIODO.FechaCorteFinal.Year.ToString, Date)
                DTAusentismos = cTRABAJADOR.GetAusentismos
                If (DTAusentismos IsNot Nothing) Then
                    ' The same month/day/year literal form is used as in p_30_AguinaldoProporcion.
                    ' This filter covers types F, I, O, P, R, S and PE between FechaCorteInicial
                    ' and FechaCorteFinal, inclusive. NumAus stays 0 when there is no absence
                    ' table.
                    Sql_Select_Vigentes = "(fecha_ausentismo>=#" & Format(cPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(cPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    rowsAus = DTAusentismos.Select(Sql_Select_Vigentes)
                    NumAus = rowsAus.Length
                End If

                '  '' DAUS     Días de ausentismo
                .Item("DAUS").Total = 0

                .Item("DAUS").Total = NumAus
                ' Example: DVIG 15 with 3 matching rows leaves 12.
                .Item("DVIG").Total = .Item("DVIG").Total - .Item("DAUS").Total

                '//Validación
                If (.Item("DVIG").Total < 0) Then
                    .Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net pay PERC minus DEDU to whole units and books the difference as REDO. REDO is
    ''' added to DEDU so that PERC minus DEDU equals the rounded net.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim REDONDEO As Double
            Dim NETO As Double
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Math.Round defaults to banker's rounding. Example: 1234.56 becomes 1235, so REDO
                ' is -0.44 and DEDU drops by 0.44. A net of 1234.40 becomes 1234, so REDO is 0.40
                ' and DEDU rises by 0.40. A net of 1234.5 goes to the even 1234.
                NETO = System.Math.Round(.Item("TOTA").Total, 0)
                REDONDEO = .Item("TOTA").Total - NETO
                REDONDEO = System.Math.Round(REDONDEO, 2)

                '''//////////Se hace menos por que se mandaardn en NUMERO NEGATIVO el concepto de redondeo "REDO"
                .Item("REDO").Total = REDONDEO
                .Item("TOTA").Total = NETO
                .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total
            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Shares one exempt cap among concepts 32, 32A and 33, in that order, then writes the EX
    ''' concepts and each concept's Exento and Gravado. It must run after all three totals are
    ''' computed. It overwrites the zero exemption p_32A_INDEMNIZACION_20_DIAS_AÑO_ set.
    ''' </summary>
    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim antig As Integer
            Dim SalRecIND As Double
            Dim ExentoIndemniza As Double
            Dim totIndMult As Double
            Dim EX32 As Double
            Dim EX32A As Double
            Dim EX33 As Double
            Dim SUM_ALL As Double
            Dim ConceptoIND32 As Double
            Dim ConceptoIND32A As Double
            Dim ConceptoIND33 As Double
            '//-----------------------------
            antig = Math.Round(CType(mTRABAJADOR.Antiguedad, Double), 0)
            SalRecIND = (gPARAMS02.SalarioMinimoDf)
            ' The cap uses gPARAMS02.SalarioMinimoDf, not GetSalarioMinimo_. Example: 200 * 90 * 4
            ' = 72000.
            ExentoIndemniza = SalRecIND * 90 * antig
            SUM_ALL = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total
            ConceptoIND32 = mCONCEPTOS.Item("32").Total
            ConceptoIND32A = mCONCEPTOS.Item("32A").Total
            ConceptoIND33 = mCONCEPTOS.Item("33").Total

            EX32A = 0
            EX33 = 0
            EX32 = 0


            '//EX32, EX32A, EX33  son los montos Exentos de indemnizacion, 32.-Indemnizacion, 32A.-   20 Dias por años,  33.-Prima de Antiguedad
            If (SUM_ALL > 0) Then
                If (SUM_ALL <= ExentoIndemniza) Then
                    EX32 = ConceptoIND32
                    EX32A = ConceptoIND32A
                    EX33 = ConceptoIND33
                Else
                    ' When the sum exceeds the cap, each concept takes what is left of it in turn.
                    ' Example: cap 72000 with totals 36000, 36000 and 21600 (sum 93600) gives EX32
                    ' 36000 and EX32A 36000. EX33 stays 0, so all 21600 of concept 33 is taxable.
                    If (ConceptoIND32 >= ExentoIndemniza) Then
                        EX32 = ExentoIndemniza
                    Else
                        EX32 = ConceptoIND32
                        If (ConceptoIND32A >= (ExentoIndemniza - EX32)) Then
                            EX32A = ExentoIndemniza - EX32
                        Else
                            EX32A = ConceptoIND32A
                            If (ConceptoIND33 >= (ExentoIndemniza - EX32 - EX32A)) Then
                                EX33 = ExentoIndemniza - EX32 - EX32A
                            Else
                                EX33 = ConceptoIND33
                            End If
                        End If
                    End If

                End If
            Else
                EX32 = 0
                EX32A = 0
                EX33 = 0
            End If

            '// Mandar los importes Exentos 
            '//------------------
            mCONCEPTOS.Item("EX32").Total = EX32
            mCONCEPTOS.Item("EX32A").Total = EX32A
            mCONCEPTOS.Item("EX33").Total = EX33

            mCONCEPTOS.Item("32").Exento = EX32
            mCONCEPTOS.Item("32A").Exento = EX32A
            mCONCEPTOS.Item("33").Exento = EX33

            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Runs the whole termination calculation for one worker in a fixed order. Several steps read
    ''' concepts that earlier steps wrote, so they cannot be reordered freely. LiqPrestamos is only
    ''' passed on to fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            With Me
                '// CONCEPTOS CALCULADOS
                .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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

                '// PERCEPCIONES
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
                .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 20A must run before 21, because p_20A_VacacionesProporcion may fill concept 21's
                ' days and set its captured flag.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Concept 30's taxable excess goes to PGR2, and 32A adds to PGR3, while most other
                ' percepciones here add to PGR1.
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ' Must follow 32, 32A and 33, because it splits their finished totals between
                ' exempt and taxable parts.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_42_FondoAhorro comes first because 44 and 44A both add concept 42's total. 44
                ' must precede 44A because it assigns EX44, which 44A then adds to.
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                ' Concept 45 must be settled here, because d_53_VALES_DESPENSA_FIN later copies
                ' its total.
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                'Se voy a aplicar deducciones primero, haciendo la reserva de prestamos 
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")


                ' '' ''Procesos de ISPT 
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case 1
                        .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2
                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Runs after p_45_ValesDespensa_FIN, whose concept 45 total it copies unless 53 is
                ' captured.
                .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With
        Catch ex As Exception
            ' Steps defined in this class catch their own errors. An exception from any step that
            ' does not catch its own stops the remaining steps, leaving the concepts partly
            ' computed.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
