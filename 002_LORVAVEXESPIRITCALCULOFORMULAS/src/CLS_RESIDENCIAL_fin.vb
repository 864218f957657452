' Works out the amounts of a worker's termination settlement as a set of concepts, each holding a
' Total and, where taxes apply, an Exento and a Gravado part. Almost every routine first checks
' whether the concept was captured by hand and then takes the first non-zero of Cap1, Cap2 and
' Cap3. Otherwise it computes the amount from the worker, the period, the settlement record or the
' stored balances, and adds taxable parts to PGR1, PGR2 or PGR3 and exempt parts to EXEN or the EX
' codes. ProcesarCalculoFiniquito runs these routines together with inherited ones in a fixed
' order, because many of them read totals written by earlier ones. Each routine catches its own
' errors and shows a message box, so a failing step can leave its concepts partly set while the
' sequence carries on.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.ControlNomina.CLS_TABLAS_IMPUESTOS

Partial Public Class CLS_RESIDENCIAL_fin
    Inherits CLS_RESIDENCIAL
#Region "VARIABLES"

    Private OPERACION As String

#End Region
#Region "CODIGO PERCEPCIONES...."


#Region "PERCEPCIONES"

    ''' <summary>
    ''' Prices concepts 10 and 11 by the hour (the daily wage divided by 8, times 2 or 3, times the
    ''' hours in Cap1) and concepts 17 and 18 by the day (the daily wage times 2 times Cap1). When
    ''' the daily wage is at or below the minimum wage, each amount is fully exempt. Otherwise half
    ''' of it is exempt, but 10, 17 and 18 share one exempt limit and take from it in that order.
    ''' The taxable parts go into PGR1, and the exempt parts go into EXEN at the end.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim SueldoMinimo As Double
                'Inicializar conceptos
                .Item("10").Total = 0
                ' Only 10, 11 and EX10 are cleared here. When 17, 18, EX17 and EX18 are not
                ' captured, they keep whatever values they already held, and those values are
                ' still added into EXEN further down.
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                '//Tipo de turno multiplica la percepcion y el gravado
                Dim tipo_turno As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                ' The turn factor computed just above is 1 when Cap1 of concept 10 is under 9 and
                ' 2 otherwise. For example, 8 hours gives 1 and 10 hours gives 2. The factor
                ' doubles the shared exempt limit.
                Select Case .Item("10").Capturado
                    Case True

                        SueldoMinimo = GetSalarioMinimo_(TRABAJADOR, PERIODO)

                        ' The exempt ceiling is five minimum wages times the turn factor. With a
                        ' minimum wage of 100, it is 500 for factor 1 and 1000 for factor 2.
                        Dim LimiteExento As Double = SueldoMinimo * 5 * tipo_turno

                        ' Example: a daily wage of 400 gives an hourly rate of 50, doubled to 100,
                        ' and 6 hours in Cap1 make a total of 600.
                        .Item("10").Total = TRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                        ' At or below the minimum wage, the whole amount is exempt and nothing is
                        ' added to PGR1.
                        If TRABAJADOR.SueldoDiario <= SueldoMinimo Then
                            .Item("EX10").Total = .Item("10").Total
                            .Item("10").Exento = .Item("10").Total
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' Half of the total is measured against the limit. With a total of 600
                            ' and a limit of 500, the half of 300 fits, so EX10 is 300 and PGR1
                            ' grows by 300. With a limit of 250, EX10 is capped at 250 and PGR1
                            ' grows by 350.
                            If .Item("10").Total / 2 <= LimiteExento Then
                                .Item("EX10").Total = .Item("10").Total / 2
                                .Item("PGR1").Total += .Item("10").Total / 2
                                .Item("10").Exento = .Item("10").Total / 2
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            Else
                                .Item("EX10").Total = LimiteExento
                                .Item("PGR1").Total += (.Item("10").Total - LimiteExento)
                                .Item("10").Exento = LimiteExento
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            End If
                        End If
                End Select


                Select Case .Item("11").Capturado
                    Case True
                        ' Concept 11 is priced at triple the hourly rate and is fully taxable. A
                        ' daily wage of 400 and 2 hours give 400/8*3*2 = 300, all of it added to
                        ' PGR1.
                        .Item("11").Total = TRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                        .Item("PGR1").Total += .Item("11").Total
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End Select

                Select Case .Item("17").Capturado
                    Case True
                        ' The limit is rebuilt here because the variable above was declared inside
                        ' another Case block.
                        SueldoMinimo = GetSalarioMinimo_(TRABAJADOR, PERIODO)

                        Dim LimiteExento As Double = SueldoMinimo * 5 * tipo_turno

                        .Item("17").Total = TRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1

                        If TRABAJADOR.SueldoDiario <= SueldoMinimo Then
                            .Item("EX17").Total = .Item("17").Total
                            .Item("17").Exento = .Item("17").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                        Else
                            ' Concept 17 may only use what EX10 left of the limit. Example: with a
                            ' limit of 500, EX10 at 300 and 17 at 800, the half of 400 plus 300 is
                            ' 700, which is over 500. So EX17 becomes 200 and PGR1 grows by 600.
                            If (.Item("17").Total / 2) + .Item("EX10").Total <= LimiteExento Then
                                .Item("EX17").Total = .Item("17").Total / 2
                                .Item("PGR1").Total += .Item("17").Total / 2
                                .Item("17").Exento = .Item("17").Total / 2
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            Else
                                .Item("EX17").Total = LimiteExento - .Item("EX10").Total
                                .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                                .Item("17").Exento = LimiteExento - .Item("EX10").Total
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            End If
                        End If
                End Select


                Select Case .Item("18").Capturado
                    Case True

                        SueldoMinimo = GetSalarioMinimo_(TRABAJADOR, PERIODO)

                        Dim LimiteExento As Double = SueldoMinimo * 5 * tipo_turno

                        .Item("18").Total = TRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1

                        If TRABAJADOR.SueldoDiario <= SueldoMinimo Then
                            .Item("EX18").Total = .Item("18").Total
                            .Item("18").Exento = .Item("18").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' Concept 18 comes last and gets whatever EX10 and EX17 have not used
                            ' of the same limit. If they already used all of it, EX18 is zero and
                            ' all of 18 is taxable.
                            If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= LimiteExento Then
                                .Item("EX18").Total = .Item("18").Total / 2
                                .Item("PGR1").Total += (.Item("18").Total / 2)
                                .Item("18").Exento = .Item("18").Total / 2
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            Else
                                .Item("EX18").Total = LimiteExento - .Item("EX10").Total - .Item("EX17").Total
                                .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                                .Item("18").Exento = LimiteExento - .Item("EX10").Total - .Item("EX17").Total
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            End If
                        End If
                End Select

                ' These lines add to EXEN instead of assigning it, so EXEN must be in a known
                ' state before this routine runs.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Works out the vacation pay owed at termination. It takes the stored vacation balance, adds
    ''' the days earned since the last anniversary, and prices the result at the daily wage as a
    ''' fully taxable amount. When concept 21 has not been set by hand, this routine also passes the
    ''' day count on to it.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim FECHA_ULTIMOANIVERSARIO As Date

        Dim DIAS_POR_PAGAR As Double
        Dim DIAS_GENERADOS As Double


        With mCONCEPTOS

            Try

                If Not (.Item("20A").Capturado) Then

                    ' The starting day count is the balance returned for the worker's trimmed key.
                    DIAS_POR_PAGAR = CLS_TRABAJADORc.GetSaldoDiasVacaciones(TRABAJADOR.Clave.Trim)

                    FECHA_ULTIMOANIVERSARIO = fnUltimoAniversario(TRABAJADOR.FechaIngreso)

                    ' If the anniversary returned lies after the termination date, the window is
                    ' moved back one year so that it starts on or before the termination.
                    If TRABAJADOR.FechaBaja < FECHA_ULTIMOANIVERSARIO Then
                        FECHA_ULTIMOANIVERSARIO = DateAdd(DateInterval.Year, -1, FECHA_ULTIMOANIVERSARIO)
                    End If
                    ' DateDiff leaves out the end day, so 1 is added to count both ends. An
                    ' anniversary on the 1st and a termination on the 10th give 9 + 1 = 10 days.
                    Dim DIAS_DESDE_ULTIMO_ANIVERSARIO As Integer = DateDiff(DateInterval.Day, FECHA_ULTIMOANIVERSARIO, TRABAJADOR.FechaBaja, , ) + 1
                    ' The yearly vacation entitlement spread over 365 days. An entitlement of 12
                    ' days earns about 0.03288 days for each calendar day.
                    Dim VACACIONES_DIARIAS As Double = (TRABAJADOR.PrestacionVacaciones / 365)

                    DIAS_GENERADOS = DIAS_POR_PAGAR

                    ' Example: a balance of 2 days plus 0.03288 × 10 days gives 2.3288 days. At a
                    ' daily wage of 400 this is 931.51.
                    DIAS_GENERADOS = DIAS_GENERADOS + (VACACIONES_DIARIAS * DIAS_DESDE_ULTIMO_ANIVERSARIO)

                    Dim TOTAL As Double = DIAS_GENERADOS * TRABAJADOR.SueldoDiario

                    Dim PRIMAVACA As Double = (TOTAL + .Item("20A").Total) * (TRABAJADOR.PrestacionPrimaVacacional / 100)

                    ' Cap1 keeps the day count so that the copy into concept 21 below can pass it
                    ' on.
                    .Item("20A").Cap1 = DIAS_GENERADOS
                    .Item("20A").Total = TOTAL
                    .Item("PGR1").Total += TOTAL

                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else

                    ' Captured vacation is read as days (Cap1 times the daily wage) before it is
                    ' read as a fixed amount (Cap2). If neither is set, the total is zero.
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * TRABAJADOR.SueldoDiario
                    ElseIf .Item("20A").Cap2 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap2
                    Else
                        .Item("20A").Total = 0
                    End If

                    ' Both branches add the whole vacation amount to PGR1, because none of it is
                    ' exempt.
                    .Item("PGR1").Total += .Item("20A").Total

                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                End If

                ' When concept 21 has no days and was not captured, it receives the 20A day count
                ' and is marked as captured, which sends p_21 down its captured path. If 20A was
                ' captured as an amount through Cap2, its Cap1 is zero, and concept 21 is still
                ' marked captured with zero days.
                If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then

                    mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True

                End If
            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " + ex.Message)
            End Try


        End With

    End Function
    ''' <summary>
    ''' Hands concept 21 to one of two inherited routines. If 21 is captured, including when p_20A
    ''' marked it, the worker's f_pvaca value is first stored in Cap2. Because of this, the routine
    ''' has to run after p_20A_VacacionesProporcion.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSANUALESN As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                If mCONCEPTOS.Item("21").Capturado = True Then
                    mCONCEPTOS.Item("21").Cap2 = TRABAJADOR.f_pvaca

                    p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, mCONCEPTOS, mCONCEPTOSANUALESN)

                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, mCONCEPTOS, mCONCEPTOSANUALESN)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works out the proportional Christmas bonus for the year in which the worker leaves. A
    ''' captured Cap1 or Cap2 is taken as the amount itself. Otherwise the paid days from the start
    ''' of the year, or from the hire date, up to termination are counted, absences are taken off,
    ''' and the days are priced at the daily wage. The exempt part is limited by the room left in
    ''' the yearly cap, and the taxable rest goes to PGR2.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim DAG_MES As String
                Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO

                Dim AguinaldoDias As Double
                Dim AguinaldoMonto As Double

                Dim Dias As Double
                Dim FechaInicio As Date

                Dim TOTAL_DIAS_AGUINALDx As Integer
                Dim TOTAL_DIAS_AGUINALD As Integer
                Dim TOTAL_DIAS_FALTAS As Integer

                If .Item("30").Capturado Then

                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If

                Else
                    ' The year comes from the termination date. If the hire date is later than January
                    ' 1, counting starts at the hire date.
                    FechaInicio = New Date(TRABAJADOR.FechaBaja.Year, 1, 1)

                    ' A worker hired during the year starts counting from the hire date, not from
                    ' January 1.
                    If TRABAJADOR.FechaIngreso >= FechaInicio Then FechaInicio = TRABAJADOR.FechaIngreso

                    ' When no absence table comes back, the absence count stays at zero.
                    Dim FALTAS As DataTable = TRABAJADOR.GetAusentismos()
                    Dim DF_FALTAS As DataRow()
                    Dim DAG_FALTAS As String

                    If Not FALTAS Is Nothing Then
                        ' Inside the # delimiters, DataTable filter dates are read month first,
                        ' which is why the MM/dd/yyyy format is used. Each matching row counts as
                        ' one day of absence.
                        DAG_FALTAS = "(fecha_ausentismo>=#" + Format(FechaInicio, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(TRABAJADOR.FechaBaja, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        DF_FALTAS = FALTAS.Select(DAG_FALTAS)
                        TOTAL_DIAS_FALTAS = DF_FALTAS.Length
                    End If

                    ' Example: January 1 to March 31 in a non-leap year gives a DateDiff of 89.
                    ' Taking off 3 absences leaves 86, and the 1 added below makes 87.
                    TOTAL_DIAS_AGUINALD = DateDiff(DateInterval.Day, FechaInicio, TRABAJADOR.FechaBaja)

                    TOTAL_DIAS_AGUINALD = TOTAL_DIAS_AGUINALD - TOTAL_DIAS_FALTAS

                    ' A termination date before the start date, which can happen when the hire
                    ' date is later than the termination, gives zero bonus days.
                    If TRABAJADOR.FechaBaja >= FechaInicio Then
                        TOTAL_DIAS_AGUINALD = TOTAL_DIAS_AGUINALD + 1


                    Else
                        TOTAL_DIAS_AGUINALD = 0


                    End If

                    'AGUINALDO
                    AguinaldoDias = TRABAJADOR.PrestacionAguinaldo / 365
                    ' Example: a bonus entitlement of 15 days gives 15/365 × 87 ≈ 3.575 days. At a
                    ' daily wage of 400 this is about 1430.14.
                    TOTAL_DIAS_AGUINALDx = TOTAL_DIAS_AGUINALD
                    AguinaldoMonto = AguinaldoDias * TOTAL_DIAS_AGUINALDx * TRABAJADOR.SueldoDiario

                    ' Cap1 keeps the proportional day count, and Total keeps the amount.
                    .Item("30").Cap1 = AguinaldoDias * TOTAL_DIAS_AGUINALDx
                    .Item("30").Total = AguinaldoMonto

                End If


                ' The yearly exempt cap for this concept is 30 minimum wages. With a minimum wage
                ' of 100, that is 3000.
                Dim SueldoMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

                ' The exempt amount already used this year is taken off, and the result is not
                ' allowed below zero. If 1000 was already used, 2000 remains, so a bonus of 1430
                ' is fully exempt. If 3500 was used, the room is 0 and the whole bonus goes to
                ' PGR2.
                SueldoMinimo = SueldoMinimo - mANUALES.Item("EX30").AcumuladoAnual
                SueldoMinimo = IIf(SueldoMinimo < 0, 0, SueldoMinimo)
                If .Item("30").Total > SueldoMinimo Then
                    .Item("EX30").Total = SueldoMinimo
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = SueldoMinimo

                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total

                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Works out the severance amount of concept 32. It does not set Exento or Gravado and adds
    ''' nothing to any PGR; c_EXENTOS_INDEMNIZACION_ splits it later. Under settlement key F05, the
    ''' captured values are skipped and the calculation always uses the settlement record. In that
    ''' case Cap3 of concept 32 takes the place of the daily wage as the rate.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")

                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then

                    ' A captured Cap1 is read as days at the daily wage, while Cap2 and Cap3 are
                    ' read as amounts.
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

                    'PODRA CAMBIARSE UN CONCEPTO POR OTRO
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        ' The first non-zero settlement field wins, in this order: amount, months,
                        ' indemnity days, seniority days. If all of them are zero, Cap1 and Total
                        ' keep their earlier values.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' An amount is turned back into days so that Cap1 always holds days.
                            ' For example, 9000 at a daily wage of 300 is 30 days.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months count as 30 days each. Three months give 90 days, which at
                            ' 300 a day is 27000.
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
                            ' Under F05 the same order of fields is used, but each day is priced
                            ' at Cap3 instead of the worker's daily wage.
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
            MessageBox.Show("p_32_Indemnizacion : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works out concept 32A. A captured Cap1 or Cap2 is taken as the amount itself. Otherwise the
    ''' day count is AntiguedadDias from the settlement times the worker's seniority in years,
    ''' because the two factors of 365 cancel out. Example: 20 days × 4.5 years = 90 days, priced at
    ''' the daily wage. The whole total is added to PGR3 here, and its exempt share is set later by
    ''' c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim SueldoMinimo As Double

                SueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)


                If mCONCEPTOS.Item("32A").Capturado Then
                    If .Item("32A").Cap1 <> 0 Then
                        .Item("32A").Total = .Item("32A").Cap1
                    ElseIf .Item("32A").Cap2 <> 0 Then
                        .Item("32A").Total = .Item("32A").Cap2
                    Else
                        .Item("32A").Total = 0
                    End If

                Else


                    .Item("32A").Cap1 = ((mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365))
                    .Item("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                End If

                .Item("PGR3").Total += .Item("32A").Total

                ' These values are temporary: c_EXENTOS_INDEMNIZACION_ later replaces Exento and
                ' Gravado for 32A.
                .Item("32A").Exento = 0
                .Item("32A").Gravado = .Item("32A").Total - .Item("32A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 32B is only ever captured, as Cap1 or else Cap2. When it is not captured, Total
    ''' keeps its earlier value, which is still added, fully taxable, to PGR2.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If mCONCEPTOS.Item("32B").Capturado Then
                    If .Item("32B").Cap1 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap1
                    ElseIf .Item("32B").Cap2 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap2
                    Else
                        .Item("32B").Total = 0
                    End If
                End If

                .Item("PGR2").Total += .Item("32B").Total
                .Item("32B").Exento = 0
                .Item("32B").Gravado = .Item("32B").Total - .Item("32B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works out concept 33 as days per year times years of seniority times a daily base. The base
    ''' is the worker's daily wage, but never more than twice the minimum wage. Example: with a
    ''' minimum wage of 100 and a wage of 350, the base is 200, and 12 days × 200 × 5 years = 12000.
    ''' Exento and Gravado are left to c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim SUELDOMINIMO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            With mCONCEPTOS.Item("33")
                If mCONCEPTOS.Item("33").Capturado Then
                    ' A captured Cap1 is read as days per year and goes through the same capped
                    ' base, while a captured Cap2 is a fixed amount.
                    If Not .Cap1 = 0 Then
                        If mTRABAJADOR.SueldoDiario > SUELDOMINIMO * 2 Then
                            .Total = .Cap1 * (SUELDOMINIMO * 2) * mTRABAJADOR.Antiguedad
                        Else
                            .Total = .Cap1 * (mTRABAJADOR.SueldoDiario) * mTRABAJADOR.Antiguedad
                        End If
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    If mTRABAJADOR.SueldoDiario > SUELDOMINIMO * 2 Then
                        ' When not captured, the days per year come from the settlement record and
                        ' are kept in Cap1.
                        .Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Total = (SUELDOMINIMO * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else
                        .Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Pays out the worker's side of the savings fund as a fully exempt amount and records it in
    ''' EX44. A captured Cap1, Cap2 or Cap3 is taken as the amount itself.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try


            With mCONCEPTOS.Item("44")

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
                    ' If no 54 balance exists, Total and Exento keep whatever they held before,
                    ' and concept 42 is then added on top of those values.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If

                    ' The balance of 54 plus the current contribution from 42 is paid out fully
                    ' exempt. EX44 is assigned here, and 44A adds to it in both branches, so 44
                    ' must run first.
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Does the same for the company's side of the fund, using the 54A balance plus the same
    ''' concept 42 total. It adds to EX44 instead of replacing it. Example: balances of 5000 and
    ''' 5000 with 42 at 200 give 44 = 5200, 44A = 5200 and EX44 = 10400.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try


            With mCONCEPTOS.Item("44A")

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
                    mCONCEPTOS.Item("EX44").Total += .Exento

                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If

                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Works out the voucher concept 45 from the days in force in the previous and the current
    ''' month, as daily wage × days × a rate from the global parameters. The rate depends on whether
    ''' the worker type starts with "S". The amount is capped at 30 minimum wages, rounded to a
    ''' whole number, and recorded as exempt in EX49 and EXEN.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' The worker is declared outside the Try so that the Catch can put the worker's key in the
        ' error message.
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            Dim DIAS_NOMINA As Double
            TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim dt As DataTable = Nothing
            Dim sDataFilter As String = ""
            Dim dvFilas As DataRow()
            Dim sDiasNomina As Integer = 0
            Dim sDiasFaltas As Integer = 0
            Dim sDiasPermisos As Integer = 0
            Dim nDiasDifBaja As Integer = 0
            Dim nFecha As Date = Nothing
            Dim nAusentismoFecha As Date = Nothing

            With mCONCEPTOS

                DIAS_NOMINA = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
                DIAS_NOMINA += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)

                ' CInt rounds halves to the nearest even number, so 15.5 days become 16 and 14.5
                ' become 14.
                Dim DNOM As Integer = CInt(DIAS_NOMINA)

                Dim SalarioMinimo As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO)

                ' The cap is 30 minimum wages rounded to whole units with Math.Round's default
                ' rounding to even. A minimum wage of 100 gives 3000.
                Dim LimiteDespensa As Double = SalarioMinimo * 30
                LimiteDespensa = System.Math.Round(LimiteDespensa, 0)

                Dim TipoMonto As Double
                Dim DESPENSA As Double = 0

                .Item("45").Total = 0

                Dim EXE As Double

                ' A captured Cap1 is the amount itself, but it still passes through the cap and
                ' the rounding below.
                If .Item("45").Capturado Then
                    DESPENSA = .Item("45").Cap1

                Else

                    ' When no days in force are found, the amount stays at zero, and the block
                    ' below leaves every concept untouched.
                    If DIAS_NOMINA <> 0 Then
                        If Mid(TRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "S" Then
                            TipoMonto = gPARAMS02.ValesDespensaSp
                            DESPENSA = TRABAJADOR.SueldoDiario * DNOM * TipoMonto
                        Else
                            TipoMonto = gPARAMS02.ValesDespensaCp
                            DESPENSA = TRABAJADOR.SueldoDiario * DNOM * TipoMonto
                        End If
                    End If

                End If

                If DESPENSA <> 0 Then

                    ' Example: a wage of 400 × 30 days × a rate of 0.1 gives 1200, which is under
                    ' the cap of 3000. A wage of 1500 would give 4500 and be cut to 3000.
                    If DESPENSA > LimiteDespensa Then DESPENSA = LimiteDespensa

                    ' A fraction above one half rounds up, and anything else is dropped, so 1234.6
                    ' becomes 1235 and 1234.5 becomes 1234.
                    If DESPENSA - System.Decimal.Truncate(DESPENSA) > 0.5 Then
                        DESPENSA = Decimal.Add(System.Decimal.Truncate(DESPENSA), 1)
                    Else
                        DESPENSA = System.Decimal.Truncate(DESPENSA)
                    End If

                    .Item("45").Total = DESPENSA
                    ' The cap is a whole number and the rounding never goes above it, so EXE
                    ' equals the total, the taxable part is zero and PGR1 grows by nothing.
                    EXE = IIf(.Item("45").Total <= LimiteDespensa, .Item("45").Total, LimiteDespensa)

                    .Item("EX49").Total = EXE
                    .Item("EXEN").Total += .Item("EX49").Total
                    .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)
                    .Item("45").Exento = EXE
                    .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" + TRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pays out the savings concept 49Y. A captured Cap1, Cap2 or Cap3 is used as the amount. When
    ''' it is not captured, the 64 balance is used. Without that balance, Total keeps its earlier
    ''' value. No exempt or taxable split and no PGR total is set here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try


            With mCONCEPTOS.Item("49Y")

                Dim ACUMULADOANU As Double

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
                Else

                    ' Runs only when a 64 balance exists; the amount comes from it.
                    If mSALDOS.Item("64") IsNot Nothing Then
                        .Total = mSALDOS.Item("64").Saldo


                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 49Z is only ever captured. Cap1, Cap2 or Cap3 becomes the amount, and when it is not
    ''' captured nothing is changed.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Z")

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

            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " + ex.Message)
        End Try

    End Function
#End Region

#End Region
#Region "CODIGO DEDUCCIONES...."

#Region "DEDUCCIONES"
    ''' <summary>
    ''' Projects the month's income tax for this payment. It builds a monthly taxable base, looks up
    ''' the tax bracket and the credit for that base, and takes off what was already withheld and
    ''' credited this month. It then spreads the remainder over the periods still left in the month.
    ''' The net result goes to 51 when it is positive; otherwise both 51 and 51A end up at zero
    ''' unless they were captured.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim Impuesto_PGR1 As Double
            Dim IMPUESTO As Double
            Dim ACREDITO As Double
            Dim mCONCEPTOSN As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TABLA As CLS_TABLAS_IMPUESTOS
            Dim TABLAS As CLS_TABLAS_IMPUESTOS
            Dim TABLAC As CLS_TABLAS_IMPUESTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim dias As Integer
            Dim PGR1_PERIODO_PROMEDIO As Double

            ' The periods left in the month, counting this one. With 2 periods in the month,
            ' period 1 gives 2 and period 2 gives 1. The value is kept at 1 or more so the
            ' divisions below stay valid.
            dias = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1

            If (dias <= 0) Then
                dias = 1
            End If

            '# otra opcion del notas subsidio proyectado mes menos la secuencia
            '# a deducir.
            If (mCONCEPTOS.Item("PGR1").Capturado = True) Then
                ' A captured PGR1 in Cap1 is taken as the monthly base as it stands, with no
                ' projection.
                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                PGR1_PERIODO_PROMEDIO = mCONCEPTOS.Item("PGR1").Total
            Else

                ' Example: a period base of 5000 times 2 remaining periods plus 5000 already
                ' accumulated this month gives a projected monthly base of 15000.
                PGR1_PERIODO_PROMEDIO = (mCONCEPTOS.Item("PGR1").Total * dias) + mANUALES.Item("PGR1").AcumuladoMensual

            End If

            '# quienes van entrando ---  y son de menos de un mes, se
            '# proyecta el subsidio que vaya a tener a partir de su
            '# entrada en base
            '# a los días faltantes de lo que resta del mes por laborar


            TABLA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1_PERIODO_PROMEDIO)

            ' Tables 113 and 115 are used below: 113 gives the bracket and 115 gives the credit.
            TABLAS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1_PERIODO_PROMEDIO)

            TABLAC = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1_PERIODO_PROMEDIO)

            If (mCONCEPTOS.Item("IMP1").Capturado = True) Then
                mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1       ' CAPTURADO
            Else
                Dim LimiteIngreso As Double = TABLA.LimiteInferior
                Dim CuotaFija As Double = TABLA.CuotaFija
                Dim PorcentajeSobreLiimiteInferior As Double = TABLA.Excedente / 100 'si esta en % se divide entre 100 para que sea fraccion

                ' LO QUE SALE QUE GRABE MENSUAL
                Impuesto_PGR1 = (PGR1_PERIODO_PROMEDIO - LimiteIngreso) * PorcentajeSobreLiimiteInferior + CuotaFija


                ' Example: a bracket starting at 10000 with a fixed fee of 1000 and a 20% rate
                ' gives (15000 − 10000) × 0.2 + 1000 = 2000. Taking off the 800 already withheld
                ' this month leaves 1200.
                mCONCEPTOS.Item("IMP1").Total = Impuesto_PGR1 - mANUALES.Item("IMP1").AcumuladoMensual

            End If

            If mCONCEPTOS.Item("CRED").Capturado = True Then
                mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1     ' CAPTURADO
            Else

                ACREDITO = TABLAC.CuotaFija


                ' The credit works the same way: the table's fixed amount minus what was already
                ' credited this month, for example 200 − 100 = 100.
                mCONCEPTOS.Item("CRED").Total = ACREDITO - mANUALES.Item("CRED").AcumuladoMensual

            End If


            Dim PPP_ISPT As Double


            ' The net is spread over the remaining periods. With the figures above, (1200 − 100) /
            ' 2 = 550.
            PPP_ISPT = (mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total) / dias

            ' IMP1 and CRED are also divided by the remaining periods so that they show this
            ' period's share, for example 600 and 50.
            mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Total / dias
            mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Total / dias

            If PPP_ISPT > 0 Then

                mCONCEPTOS.Item("51").Total = PPP_ISPT
                mCONCEPTOS.Item("51A").Total = 0
            Else
                mCONCEPTOS.Item("51").Total = 0
                mCONCEPTOS.Item("51A").Total = PPP_ISPT
            End If

            ' Any non-zero 51A clears both concepts, so a negative net result ends with 51 and 51A
            ' at zero.
            If mCONCEPTOS.Item("51A").Total <> 0 Then
                mCONCEPTOS.Item("51").Total = 0
                mCONCEPTOS.Item("51A").Total = 0
            End If


            If mCONCEPTOS.Item("51").Capturado Then
                mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1 ' CAPTURADOS
                mCONCEPTOS.Item("51A").Total = 0
            End If

            ' This check comes after the one for 51, so if both are captured, 51A wins and 51 is
            ' set to zero.
            If mCONCEPTOS.Item("51A").Capturado Then
                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1    'CAPTURADO
                mCONCEPTOS.Item("51").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deducts the same amount that concept 45 paid, unless 53 was captured. Concept 45 must
    ''' therefore be worked out first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Works out the fund refund 54B. It adds the 54 balance, the 54A balance if it exists, and the
    ''' concept 42 amount twice (once for each side), then takes off what was already refunded this
    ''' year. Example: 5000 + 5000 + 2 × 200 − 0 = 10400, which equals 44 plus 44A in the earlier
    ''' example. Without a 54 balance and without capture, Total is left unchanged.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim ACUMULADOANU As Double = mANUALES.Item("54B").AcumuladoAnual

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
                Else
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0, mSALDOS.Item("54A").Saldo) + (mCONCEPTOS.Item("42").Total * 2) - ACUMULADOANU
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " + ex.Message)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Concept 99 is only ever captured, from Cap1; otherwise it is left as it is.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO

                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " + ex.Message)
        End Try

    End Function

#End Region

#Region "CODIGO NOMINA EN EFECTIVO"


    ''' <summary>
    ''' Sets the days worked, DVIG. A captured value, or any non-zero Cap1, is used as it stands.
    ''' Otherwise the result is the worker's days worked minus the vacation days in DVAC, and it is
    ''' never allowed below zero. With PagoConfianza on, a worker whose type is not "SA" in a
    ''' month-end period of at least 15 days, and with more than 15 days worked, is limited to 15
    ''' days minus DVAC.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim resta_alterna As Integer = 0
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            With mCONCEPTOS

                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado = True Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    If gPARAMS02.PagoConfianza = True Then
                        If Not TRABAJADOR.TipoTrabajador.Trim() = "SA" And PERIODO.IsMesFin Then
                            ' Example: 16 days worked and 2 vacation days give 15 − 2 = 13. With
                            ' exactly 15 days worked, the other branch gives 15 − 2 = 13 as well.
                            If PERIODO.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = TRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = TRABAJADOR.DiasTrabajados - .Item("DVAC").Total            'TRABAJADOR CONFIANZA
                        End If
                    Else
                        .Item("DVIG").Total = TRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                    End If
                End If

                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0


            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + TRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Counts the absence rows of types F, I, O, P, R, S and PE that fall between the period's
    ''' cut-off dates, stores the count in DAUS and subtracts it from DVIG. DVIG therefore has to be
    ''' set before this runs, and it is never left below zero.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim tab As DataTable = Nothing
            Dim sDataFilter As String = ""
            Dim dvFilas As DataRow()
            Dim sDiasAusentimos As Integer = 0

            With mCONCEPTOS

                tab = TRABAJADOR.GetAusentismos()
                If Not tab Is Nothing Then
                    sDataFilter = "(fecha_ausentismo>=#" + Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    dvFilas = tab.Select(sDataFilter)
                    sDiasAusentimos = dvFilas.Length
                End If

                ' DAUS is assigned here rather than accumulated, so running the routine again does
                ' not count the absences twice.
                .Item("DAUS").Total = 0
                .Item("DAUS").Total = sDiasAusentimos

                .Item("DVIG").Total -= .Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Rounds the net pay to whole units and puts the leftover into REDO, which is added to the
    ''' deductions so that PERC − DEDU still equals TOTA. Example: 10000.40 − 2000 = 8000.40 gives
    ''' TOTA 8000, REDO 0.40 and DEDU 2000.40. A net of 8000.60 gives 8001 and a REDO of −0.40.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim redondeo As Double
                Dim entero As Double
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                entero = Math.Round(.Item("TOTA").Total, 0)
                redondeo = .Item("TOTA").Total - entero
                redondeo = Math.Round(redondeo, 2)
                .Item("REDO").Total = redondeo
                .Item("TOTA").Total = entero
                .Item("DEDU").Total += .Item("REDO").Total

            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Shares one exempt limit of 90 minimum wages per year of seniority among 32, 32A and 33, in
    ''' that order, with each concept using what the earlier ones left. Example: a minimum wage of
    ''' 100 and 5 years give a limit of 45000. With 30000, 10000 and 12000, the exempt parts are
    ''' 30000, 10000 and 5000, and only 33 has a taxable part, of 7000.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '-----------------------------------------CALCULAR EL SALARIO MINIMO REAL --------------------------------------
            Dim ANTIGUEDAD As Integer = Math.Round(mTRABAJADOR.Antiguedad, 0)

            ' Seniority is rounded with Math.Round's rounding to even, so 4.5 years count as 4 and
            ' 5.5 as 6. Zero years make the limit zero, and then the whole amount is taxable.
            Dim SALARIOMINIMO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            Dim LIMITEEXENTO As Double = SALARIOMINIMO * 90 * ANTIGUEDAD
            '----------------------------------------------------------------------------------------------------------------
            Dim SUMTOTAL As Double = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total
            Dim ACUMULADO32 As Double = mCONCEPTOS.Item("32").Total
            Dim ACUMULADO32A As Double = mCONCEPTOS.Item("32A").Total
            Dim ACUMULADO33 As Double = mCONCEPTOS.Item("33").Total
            Dim EXEN32 As Double = 0
            Dim EXEN32A As Double = 0
            Dim EXEN33 As Double = 0
            'PERMUTA ENTRE LOS 3 RUBROS
            If SUMTOTAL > 0 Then
                ' When the three amounts together fit under the limit, each one is fully exempt.
                If SUMTOTAL <= LIMITEEXENTO Then
                    EXEN32 = ACUMULADO32
                    EXEN32A = ACUMULADO32A
                    EXEN33 = ACUMULADO33
                Else
                    ' If 32 alone uses up the limit, 32A and 33 keep an exempt part of zero.
                    If ACUMULADO32 >= LIMITEEXENTO Then
                        EXEN32 = LIMITEEXENTO
                    Else
                        EXEN32 = ACUMULADO32
                        If ACUMULADO32A >= (LIMITEEXENTO - EXEN32) Then
                            EXEN32A = LIMITEEXENTO - EXEN32
                        Else
                            EXEN32A = ACUMULADO32A
                            If ACUMULADO33 >= (LIMITEEXENTO - EXEN32 - EXEN32A) Then
                                EXEN33 = LIMITEEXENTO - EXEN32 - EXEN32A
                            Else
                                EXEN33 = ACUMULADO33
                            End If
                        End If
                    End If
                End If
            Else
                EXEN32 = 0
                EXEN32A = 0
                EXEN33 = 0
            End If
            ' EX32 holds the sum of the three exempt parts, never more than the limit.
            mCONCEPTOS.Item("EX32").Total = EXEN32
            mCONCEPTOS.Item("EX32").Total += EXEN32A
            mCONCEPTOS.Item("EX32").Total += EXEN33

            mCONCEPTOS.Item("32").Exento = EXEN32
            mCONCEPTOS.Item("32A").Exento = EXEN32A
            mCONCEPTOS.Item("33").Exento = EXEN33

            ' Gravado is rewritten for all three concepts, which replaces the provisional values
            ' p_32A set earlier.
            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento


        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Runs the whole settlement in an order the routines depend on. Day counts come first, then
    ''' earnings, then totals and the taxable base, then balances and deductions, tax, other
    ''' deductions, provisions and final totals. Moving a call can leave a routine reading a concept
    ''' that has not been filled yet.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            With Me
                ' The day concepts are filled before any earnings, since the earnings routines
                ' that follow may read them.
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
                ' p_20A must run before p_21 because it may mark concept 21 as captured and copy
                ' the day count into it.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ' The shared exempt limit can only be split once 32, 32A and 33 all have their
                ' final totals.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Concept 42 is filled here, and the fund payouts 44 and 44A use its total right
                ' after.
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Total earnings, exempt amounts and the taxable base are gathered before balances
                ' and tax are applied.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
                ' The global parameter chooses the tax method. Value 3 uses the monthly projection
                ' in this class, and any value other than 1, 2 or 3 skips tax entirely.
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
                ' This must come after p_45, because the deduction copies the voucher total.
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
                .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Earnings are gathered a second time after all deductions and provisions, before
                ' the deduction total and the final figures are worked out.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With
        Catch ex As Exception
            ' Only errors that escape a called routine end up here, and every routine after the
            ' failing one is skipped.
            MessageBox.Show("ProcesarCalculoFiniquito : " + ex.Message)
        End Try

    End Sub


End Class
