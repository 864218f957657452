' Computes a departing worker's settlement pay by writing Total, Exento, Gravado and Cap values
' into a shared collection of concepts looked up by code. ProcesarCalculoFiniquito runs the steps
' in a fixed order: day counts, perceptions, indemnity exemptions, deductions, provisions and
' final totals. Later steps read totals that earlier ones wrote, for example EX10 before EX17,
' concepts 32/32A/33 before their exemption split, 45 before 53, and PERC/DEDU before TOTA.
' Several steps add into running concepts such as PGR1, PGR2 and EXEN with +=, so each step should
' run once per calculation on a freshly prepared collection. Results live only in mCONCEPTOS, and
' the functions assign no return value.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS


''' <summary>
''' These are settlement formulas on top of CLS_WELNOMEX. Each one reads and writes concepts in
''' mCONCEPTOS by code, and catches its own errors into a message box, so a failing step leaves
''' partial totals.
''' </summary>
Public Class CLS_WELNOMEX_fin
    Inherits CLS_WELNOMEX



    'Up horas Extras 20%
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Prices overtime concepts 10, 11, 17 and 18 from the daily salary and each concept's
        ' Cap1, and splits each into exempt and taxable parts. The taxable part goes to PGR1 and
        ' the exempt amounts go to EXEN. Concepts 10, 17 and 18 share one exemption cap, Uma: 17
        ' can only use what EX10 left, and 18 only what EX10 and EX17 left. That is why 10 must be
        ' handled before 17, and 17 before 18.
        Try
            With mCONCEPTOS
                Dim SDIMinimo As Double
                Dim Fm As Integer
                Dim mTRABAJADORx As CLS_TRABAJADOR
                Dim Uma As Double

                mTRABAJADORx = mTRABAJADOR
                Dim mPeriodox As CLS_PERIODO
                mPeriodox = mPERIODO

                ' Zeroing 10, 11 and EX10 first means that when concept 10 is not captured, the
                ' later cap checks for 17 and 18 read EX10 as zero.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0


                ' The cap multiplier depends on concept 10's Cap1: fewer than 9 units gives Fm =
                ' 1, and 9 or more gives 2. The same Fm is reused for 17 and 18.
                Fm = IIf(.Item("10").Cap1 < 9, 1, 2)
                If .Item("10").Capturado Then
                    SDIMinimo = GetSalarioMinimo_(mTRABAJADORx, mPeriodox)
                    ' For example, a minimum salary of 100 with Fm = 2 gives Uma = 100 × 5 × 2 =
                    ' 1000.
                    Uma = SDIMinimo * 5 * Fm


                    ' The hourly rate is the daily salary / 8, paid double. For example, salary
                    ' 400 and Cap1 6 give 400 / 8 × 2 × 6 = 600.
                    .Item("10").Total = mTRABAJADORx.SueldoDiario / 8 * 2 * .Item("10").Cap1


                    ' There are three cases. At or below the minimum salary the whole amount is
                    ' exempt and nothing goes to PGR1. If half fits under Uma, half is exempt and
                    ' half goes to PGR1. Otherwise the exempt part is Uma and the rest goes to
                    ' PGR1. Example with Uma 500: a total of 600 gives 300 ≤ 500, so 300 is exempt
                    ' and 300 is taxed; a total of 1200 gives 600 > 500, so 500 is exempt and 700
                    ' is taxed.
                    If mTRABAJADORx.SueldoDiario <= SDIMinimo Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ElseIf .Item("10").Total / 2 <= Uma Then
                        .Item("EX10").Total = .Item("10").Total / 2
                        'Nueva Instruccion
                        '3/Diciembre/2014

                        .Item("PGR1").Total += .Item("10").Total / 2


                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        .Item("EX10").Total = Uma
                        'Nueva Instruccion
                        '3/Diciembre/2014

                        .Item("PGR1").Total += (.Item("10").Total - Uma)

                        .Item("10").Exento = Uma
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If
                End If


                'Horas Extras 35%
                If .Item("11").Capturado Then

                    ' Concept 11 is paid at three times the hourly rate and is fully taxable. For
                    ' example, 400 / 8 × 3 × 4 = 600, all added to PGR1 with Exento 0.
                    .Item("11").Total = mTRABAJADORx.SueldoDiario / 8 * 3 * .Item("11").Cap1

                    'Nueva Instruccion
                    '3/Diciembre/2014
                    .Item("PGR1").Total += .Item("11").Total

                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If


                'H. Extras Dobles
                If .Item("17").Capturado Then
                    ' The minimum salary and Uma are recomputed here because concept 10 may not
                    ' have been captured. Fm still comes from concept 10's Cap1.
                    SDIMinimo = GetSalarioMinimo_(mTRABAJADORx, mPeriodox)
                    Uma = SDIMinimo * 5 * Fm


                    ' Unlike concept 10, Cap1 here multiplies the whole daily salary, with no
                    ' division by 8. For example, salary 400 and Cap1 1 give 800.
                    .Item("17").Total = mTRABAJADORx.SueldoDiario * 2 * .Item("17").Cap1
                    If mTRABAJADORx.SueldoDiario <= SDIMinimo Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                    ' Half of 17 plus what EX10 already used must fit under Uma. Otherwise 17 gets
                    ' only the remaining room. Example: Uma 500, EX10 300 and a total of 800 give
                    ' 400 + 300 = 700 > 500, so EX17 = 200 and PGR1 grows by 600.
                    ElseIf .Item("17").Total / 2 + .Item("EX10").Total <= Uma Then
                        .Item("EX17").Total = .Item("17").Total / 2
                        'Nueva Instruccion
                        '3/Diciembre/2014
                        .Item("PGR1").Total += .Item("17").Total / 2

                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        .Item("EX17").Total = Uma - .Item("EX10").Total
                        'Nueva Instruccion
                        '3/Diciembre/2014
                        .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                        .Item("17").Exento = Uma - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If

                'H. Extras Triples
                If .Item("18").Capturado Then
                    SDIMinimo = GetSalarioMinimo_(mTRABAJADORx, mPeriodox)
                    Uma = SDIMinimo * 5 * Fm


                    ' Concept 18 uses the same amount formula as 17. Its cap room also subtracts
                    ' EX17, so it gets whatever 10 and 17 left.
                    .Item("18").Total = mTRABAJADORx.SueldoDiario * 2 * .Item("18").Cap1
                    If mTRABAJADORx.SueldoDiario <= SDIMinimo Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    ' Example: Uma 500, EX10 300 and EX17 200 leave no room, so EX18 = 0 and all
                    ' of 18 goes to PGR1.
                    ElseIf .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= Uma Then
                        .Item("EX18").Total = .Item("18").Total / 2
                        'Nueva Instruccion
                        '3/Diciembre/2014
                        .Item("PGR1").Total += .Item("18").Total / 2
                        .Item("18").Exento = .Item("18").Total / 2
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        .Item("EX18").Total = Uma - .Item("EX10").Total - .Item("EX17").Total
                        'Nueva Instruccion
                        '3/Diciembre/2014
                        .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                        .Item("18").Exento = Uma - .Item("EX10").Total - .Item("EX17").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If
                End If

                ' Concept 11 adds nothing to EXEN here because its Exento is always zero.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function


#Region "Provision Proporcional"
    ''' <summary>
    ''' Vacation pay for the settlement, concept 20A. A captured Cap1 is a number of days priced at
    ''' the daily salary, and a captured Cap2 is a fixed amount. Without a capture, the days are
    ''' prorated from the current vacation year up to FechaBaja. In every branch the whole total is
    ''' taxable and is added to PGR1.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim Antiguedad As Double
                Dim DiasVaca As Integer
                Dim FactorX As Double
                Dim PrestPrimaVacacinal As Double
                Dim Dias As Double
                Dim FechaIniVac As Date


                If .Item("20A").Capturado Then 'PAGO DE VACACIONES
                    If .Item("20A").Cap1 <> 0 Then
                        ' Cap1 takes precedence over Cap2. For example, Cap1 3 at salary 400 gives
                        ' 1200, whatever Cap2 holds.
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADORx.SueldoDiario
                    ElseIf .Item("20A").Cap2 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap2
                    Else
                        .Item("20A").Total = 0
                    End If
                    .Item("PGR1").Total += .Item("20A").Total


                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else

                    ' The vacation year starts at the date fnUltimoAniversario returns for
                    ' FechaIngreso. If FechaBaja comes before that date, moving back one year
                    ' keeps the day count positive.
                    FechaIniVac = fnUltimoAniversario(mTRABAJADORx.FechaIngreso)
                    'NUEVA REGLA DE DIAS DE VACACIONES EN PROPORCION A LA FECHA DE BAJA  - FEBRERO 2011
                    '*********************************************************************************
                    If mTRABAJADORx.FechaBaja < FechaIniVac Then
                        FechaIniVac = DateAdd(DateInterval.Year, -1, FechaIniVac)
                    End If
                    ' The + 1 makes the count inclusive, so a start and end on the same day counts
                    ' as 1.
                    DiasVaca = DateDiff(DateInterval.Day, FechaIniVac, mTRABAJADORx.FechaBaja) + 1
                    'FACTOR DE DIAS
                    FactorX = mTRABAJADORx.PrestacionVacaciones / 365
                    'DIAS PROPORCIONAL POR ANTIGUEDAD VACACIONAL
                    Dias = FactorX * DiasVaca

                    ' Example: PrestacionVacaciones 12 over 73 counted days gives 12 / 365 × 73 =
                    ' 2.4 days, which at salary 400 is 960.
                    Antiguedad = Dias * mTRABAJADORx.SueldoDiario
                    'PROVISION PRIMA VACACIONAL
                    PrestPrimaVacacinal = (Antiguedad + .Item("20A").Total) * (mTRABAJADORx.PrestacionPrimaVacacional / 100)


                    ' Cap1 is overwritten with the fractional days, so the computed days appear on
                    ' the concept alongside the amount.
                    .Item("20A").Cap1 = Dias
                    .Item("20A").Total = Antiguedad
                    'Nueva Instruccion
                    '3/Diciembre/2014
                    .Item("PGR1").Total += Antiguedad


                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento


                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Prima Vacacional"

    ''' <summary>
    ''' Chooses between the captured and proportional vacation-premium calculations according to
    ''' concept 21's capture flag. In the captured path, Cap2 is set to 25 before the call,
    ''' replacing any value entered there.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21").Capturado Then

                    .Item("21").Cap2 = 25

                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function


#End Region

#Region "AGUINALDO PROPORCIONAL"
    ''' <summary>
    ''' Christmas-bonus concept 30. A captured Cap1 or Cap2 is taken directly as an amount, with no
    ''' salary multiplication. Without a capture, the days are prorated from January 1 of
    ''' FechaBaja's year, or from a later hire date, minus counted absences. After that, an
    ''' exemption cap based on the minimum salary splits the total, and the taxable part is added to
    ''' PGR2.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim DiasTrabajados As Integer
                Dim FactorX As Double
                Dim DiasAguinaldo As Double
                Dim Monto As Double

                Dim dAusentismosAguinaldo As DataTable
                Dim FechaIniAgui As Date
                Dim ArrDiasAusent() As DataRow
                Dim FiltroAusentirmos As String
                Dim DiasAusent As Integer
                Dim Cantidad As Integer
                Dim OtrasPerc As Double
                Dim mTRABAJADORx As CLS_TRABAJADOR

                mTRABAJADORx = mTRABAJADOR

                If .Item("30").Capturado Then 'cap1

                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If

                Else
                    ' The start is January 1 of the year of FechaBaja.
                    FechaIniAgui = New Date(mTRABAJADORx.FechaBaja.Year, 1, 1)
                    ''conoce del desglose si pagamos  el 15 en 30 a la persona   
                    'PROPORICONAL DESDE INICIO DE AÑO
                    'SI EL EMPLEADO SE ENCUENTRA EN EL RANGO DE UN AÑO

                    If mTRABAJADORx.FechaIngreso >= FechaIniAgui Then
                        ' A worker hired during the year is prorated from the hire date instead of
                        ' January 1.
                        FechaIniAgui = mTRABAJADORx.FechaIngreso
                    End If
                    dAusentismosAguinaldo = mTRABAJADORx.GetAusentismos()


                    If Not dAusentismosAguinaldo Is Nothing Then
                        ' The DataTable.Select expression takes dates as #MM/dd/yyyy#. Each
                        ' matching absence row of type F, P, X or S counts as one day. If
                        ' GetAusentismos returns Nothing, DiasAusent stays 0.
                        FiltroAusentirmos = "(fecha_ausentismo>=#" & Format(FechaIniAgui, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mTRABAJADORx.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        ArrDiasAusent = dAusentismosAguinaldo.Select(FiltroAusentirmos)
                        DiasAusent = ArrDiasAusent.Length
                    End If

                    ' DateDiff leaves out the start day, so + 1 is added when FechaBaja is on or
                    ' after the start. Example: dates 99 days apart with 4 absences give 99 − 4 +
                    ' 1 = 96. A FechaBaja before the start forces 0.
                    DiasTrabajados = DateDiff(DateInterval.Day, FechaIniAgui, mTRABAJADORx.FechaBaja)
                    DiasTrabajados -= DiasAusent
                    If mTRABAJADORx.FechaBaja >= FechaIniAgui Then
                        DiasTrabajados += 1
                    Else
                        DiasTrabajados = 0
                    End If


                    'FACTOR DE DIAS
                    FactorX = mTRABAJADORx.PrestacionAguinaldo / 365
                    'DIAS PROPORCIONAL POR ANTIGUEDAD VACACIONAL
                    Cantidad = DiasTrabajados

                    ' Example: PrestacionAguinaldo 15 and 96 days give 15 / 365 × 96 ≈ 3.945 days,
                    ' which at salary 400 is about 1578.
                    DiasAguinaldo = FactorX * Cantidad
                    Monto = DiasAguinaldo * mTRABAJADORx.SueldoDiario


                    ' As with 20A, Cap1 stores the prorated days.
                    .Item("30").Cap1 = FactorX * Cantidad
                    .Item("30").Total = Monto


                End If

                ' The exempt room is 30 minimum salaries minus what EX30 has already accumulated
                ' this year, floored at 0. Example: minimum 100 gives 3000; with 1000 already
                ' accumulated the room is 2000. A total of 2500 then gives 2000 exempt and 500
                ' added to PGR2.
                OtrasPerc = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                OtrasPerc -= mANUALES.Item("EX30").AcumuladoAnual

                OtrasPerc = IIf(OtrasPerc < 0, 0, OtrasPerc)

                If .Item("30").Total > OtrasPerc Then
                    .Item("EX30").Total = OtrasPerc
                    'Nueva Instruccion
                    '3/Diciembre/2014
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = OtrasPerc
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' In this branch the whole amount is exempt, so the PGR2 addition below is
                    ' zero.
                    .Item("EX30").Total = .Item("30").Total
                    'Nueva Instruccion
                    '3/Diciembre/2014
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
#End Region


#Region "Indemnizacion"


    ''' <summary>
    ''' Indemnity concept 32. A capture takes Cap1 as days at the daily salary, otherwise Cap2,
    ''' otherwise Cap3 as an amount. Without a capture, the first non-zero value in mFINIQUITO is
    ''' used: AntiguedadMonto, then IndemnizacionMeses, then IndeminizacionDias, then
    ''' AntiguedadDias. If all four are zero, Cap1 and Total are left as they were. The exempt split
    ''' is made later by c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim oConcepto As CLS_CONCEPTO
            oConcepto = mCONCEPTOS.Item("32")
            With oConcepto
                If .Capturado Then 'Cap1
                    'SOLO CON CANTIDAD UNIDADES
                    If .Cap1 <> 0 Then 'Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Cap1 is worked back into days. For example, 12000 / 400 = 30.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Each month counts as 30 days. For example, 3 months give 90 days, which
                        ' at salary 400 is 36000.
                        .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = (mFINIQUITO.IndeminizacionDias)
                        .Total = (mFINIQUITO.IndeminizacionDias) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = (mFINIQUITO.AntiguedadDias)
                        .Total = (mFINIQUITO.AntiguedadDias) * mTRABAJADOR.SueldoDiario
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try

    End Function

#End Region
#Region "PRIMA ANTIGUEDAD"

    ''' <summary>
    ''' Seniority premium concept 33. The daily base is capped at twice the minimum salary. A
    ''' captured Cap1 counts days at that capped base, and Cap2 is a fixed amount. Without a
    ''' capture, the total is base × mFINIQUITO.PrimaAntiguedad × mTRABAJADOR.Antiguedad. Example:
    ''' minimum 100 and salary 300 give a base of 200; with PrimaAntiguedad 12 and Antiguedad 5 the
    ''' total is 200 × 12 × 5 = 12000. A salary of 150 would give 150 × 12 × 5 = 9000.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim SDIMinimo As Double
            SDIMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            With mCONCEPTOS

                If .Item("33").Capturado Then 'Cap1
                    If .Item("33").Cap1 <> 0 Then 'Cap1

                        'TOPE EN GRALES DE SDI-MINIMO
                        If mTRABAJADOR.SueldoDiario > (SDIMinimo * 2) Then
                            .Item("33").Total = .Item("33").Cap1 * (SDIMinimo * 2)
                        Else
                            .Item("33").Total = .Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If

                    ElseIf .Item("33").Cap2 <> 0 Then
                        .Item("33").Total = .Item("33").Cap2
                    Else
                        .Item("33").Total = 0
                    End If
                Else
                    'solo para alguien que le falte para los primeros 15 años
                    '*******************************************************
                    If mTRABAJADOR.SueldoDiario > (SDIMinimo * 2) Then
                        .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Item("33").Total = ((SDIMinimo * 2) * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                    Else
                        .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_fin.p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)

        End Try
    End Function
#End Region

    ''' <summary>
    ''' Grocery-voucher concept 45, handled only when the worker has DVIG days or 45 is captured. An
    ''' amount is produced only in a month-end period or on capture; otherwise it stays 0. The
    ''' amount is capped by ValeLey and rounded to a whole number. Up to ValeLey it is exempt (EX49,
    ''' added to EXEN), and any excess goes to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJADORx As CLS_TRABAJADORc
        Try
            Dim ValePrd As Double
            Dim ValeLey As Double
            Dim Meses As Integer
            Dim MesesAcum As Integer
            Dim MontoPrd As Double
            Dim SDIMinimo As Double

            Dim Monto As Double
            Dim mPeriodox As CLS_PERIODO
            Dim POCENTAJE_SP As Double
            Dim POCENTAJE_CP As Double

            mPeriodox = mPERIODO
            mTRABAJADORx = mTRABAJADOR

            With mCONCEPTOS

                If .Item("DVIG").Total > 0 Or .Item("45").Capturado Then

                    ' Meses and MesesAcum are day counts from DVIG + DVAC for this period and
                    ' their monthly accumulations, rounded. MontoPrd sums the monthly
                    ' accumulations of concepts 01, 05 and 20.
                    Meses = Math.Round(.Item("DVIG").Total + .Item("DVAC").Total)
                    MesesAcum = Math.Round(mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual)
                    MontoPrd = mANUALES.Item("01").AcumuladoMensual + mANUALES.Item("05").AcumuladoMensual + mANUALES.Item("20").AcumuladoMensual

                    ' When the hire date falls inside this period, the accumulations are ignored,
                    ' so only this period's figures count.
                    If mTRABAJADOR.FechaIngreso >= mPeriodox.FechaInicial And mTRABAJADOR.FechaIngreso <= mPeriodox.FechaFinal Then
                        MesesAcum = 0
                        MontoPrd = 0
                    End If


                    SDIMinimo = GetSalarioMinimo_(mTRABAJADORx, mPeriodox)
                    ValeLey = SDIMinimo * 15.2
                    ValeLey = Math.Round(ValeLey, 0)

                    ' Every comparison below uses the fixed amount assigned here, which replaces
                    ' the value derived from the minimum salary just above.
                    ValeLey = 1558

                    Monto = 0


                    If mPeriodox.IsMesFin Or .Item("45").Capturado Then
                        'MMado de Validacion

                        If .Item("45").Capturado Then
                            If .Item("45").Cap1 <> 0 Then
                                Monto = .Item("45").Cap1
                            Else
                                Monto = 0
                            End If
                        Else

                            'Propuesta nueva autorizada segun correo el 30-01-2015

                            If Mid(mTRABAJADORx.TipoTrabajador.Trim, 1, 1) = "S" Then

                                POCENTAJE_SP = gPARAMS02.ValesDespensaSp
                                Monto = (SDIMinimo * 8 / 30) * (Meses + MesesAcum)
                            Else

                                POCENTAJE_CP = gPARAMS02.ValesDespensaCp
                                Monto = (((.Item("01").Total + .Item("05").Total + .Item("20").Total) + MontoPrd) * (POCENTAJE_CP))
                            End If
                        End If
                    End If

                    If Monto > ValeLey Then
                        Monto = ValeLey
                    End If

                    ' Rounding goes up only when the fraction is above .5. For example, 533.6
                    ' becomes 534, while 533.5 and 533.33 both become 533.
                    If Monto - Convert.ToDouble(Decimal.Truncate(Monto)) > 0.5 Then
                        Monto = Convert.ToDouble(Decimal.Add(Decimal.Truncate(Monto), 1))
                    Else
                        Monto = Convert.ToDouble(Decimal.Truncate(Monto))
                    End If

                    .Item("45").Total = Monto


                    'TOPE PAR VALES DEPENZA
                    'VALE LEY IGUAL PARA TODO MEXICO
                    ValePrd = IIf(.Item("45").Total <= ValeLey, .Item("45").Total, ValeLey)
                    .Item("EX49").Total = ValePrd

                    .Item("EXEN").Total += .Item("EX49").Total

                    'Nueva Instruccion
                    '3/Diciembre/2014
                    .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)

                    .Item("45").Exento = ValePrd
                    .Item("45").Gravado = .Item("45").Total - .Item("45").Exento


                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADORx.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    'Congelamiento de valores solicitados para acumulados anuales(10-07-2014)
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    If .Item("53").Cap1 <> 0 Then
                        .Item("53").Total = .Item("53").Cap1
                        .Item("45").Total = .Item("53").Cap1
                    End If
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Refund of the savings fund, concept 54B. A capture takes the first non-zero of Cap1, Cap2 or
    ''' Cap3. Otherwise the total is saldo 54 plus saldo 54A, plus twice this period's concept 42
    ''' less the 54B already accumulated this year; the same figure is written to EX44. Example:
    ''' saldo 54 of 5000, no 54A, 42 of 300 and 1000 accumulated give 5000 + (600 − 1000) = 4600. If
    ''' saldo 54 is missing, nothing is written.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim TotAcum As Double
            Dim oConcepto As CLS_CONCEPTO
            With mCONCEPTOS

                TotAcum = mANUALES.Item("54B").AcumuladoAnual

                oConcepto = mCONCEPTOS.Item("54B")
                If oConcepto.Capturado Then 'Cap1
                    If oConcepto.Cap1 <> 0 Then 'Cap1
                        oConcepto.Total = oConcepto.Cap1
                    ElseIf oConcepto.Cap2 <> 0 Then
                        oConcepto.Total = oConcepto.Cap2
                    ElseIf oConcepto.Cap3 <> 0 Then
                        oConcepto.Total = oConcepto.Cap3
                    Else
                        oConcepto.Total = 0
                    End If
                Else
                    ' Saldo 54 must exist; a missing saldo 54A counts as zero.
                    If Not mSALDOS.Item("54") Is Nothing Then


                        Dim Saldo54A As Double = 0
                        If Not mSALDOS.Item("54A") Is Nothing Then Saldo54A = mSALDOS.Item("54A").Saldo
                        oConcepto.Total = (mSALDOS.Item("54").Saldo + Saldo54A) + ((.Item("42").Total * 2) - TotAcum)
                        mCONCEPTOS.Item("EX44").Total = oConcepto.Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    '===================================================================================================================================================================
    '============================================================= CALCULOS  ===========================================================================================
    '===================================================================================================================================================================

    'DIAS TRABAJADOS
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mPeriodox As CLS_PERIODO
            Dim mTrabajadorx As CLS_TRABAJADORc
            mTrabajadorx = mTRABAJADOR
            mPeriodox = mPERIODO
            '*********************************************************************************
            With mCONCEPTOS
                'DVIG
                '---+++++++++++++++++++
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                ElseIf gPARAMS02.PagoConfianza Then
                    'Si es planta
                    If mTrabajadorx.TipoTrabajador.Trim <> "SA" And mPeriodox.IsMesFin Then
                        If mPeriodox.Dias >= 15 And mTrabajadorx.DiasTrabajados > 15 Then
                            .Item("DVIG").Total = 15 - .Item("DVAC").Total
                        Else
                            .Item("DVIG").Total = mTrabajadorx.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = mTrabajadorx.DiasTrabajados - .Item("DVAC").Total
                    End If
                Else
                    'Si es planta
                    .Item("DVIG").Total = mTrabajadorx.DiasTrabajados - .Item("DVAC").Total
                End If
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between the period's FechaCorteInicial
    ''' and FechaCorteFinal. The count goes into DAUS and is subtracted from DVIG, floored at 0, so
    ''' DVIG must already be set. Example: DVIG 12 with 3 absences leaves 9.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            Dim mMesInicial As Integer
            Dim mAnio As Integer
            Dim dAusentismos As DataTable
            Dim FechaInicial As Date
            Dim FechaFinal As Date
            Dim ArrDiasAusent() As DataRow
            Dim FiltroAusentirmos As String
            Dim DiasAusent As Integer
            Dim mTRABAJADORx As CLS_TRABAJADORc
            mTRABAJADORx = mTRABAJADOR

            With mCONCEPTOS

                Dim mPERIODOx As CLS_PERIODO
                mPERIODOx = mPERIODO

                ' For January, month − 1 gives 0, which wraps to December of the previous year.
                mMesInicial = CInt(mPERIODOx.FechaCorteFinal.Month.ToString) - 1
                mAnio = CInt(mPERIODOx.FechaCorteFinal.Year.ToString)


                If mMesInicial <= 0 Then
                    mMesInicial = 12
                    mAnio = mAnio - 1
                End If

                FechaInicial = New Date(mAnio, mMesInicial, 23)
                FechaFinal = New Date(mPERIODOx.FechaCorteFinal.Year, mPERIODOx.FechaCorteFinal.Month, 22)


                dAusentismos = mTRABAJADORx.GetAusentismos()

                If Not dAusentismos Is Nothing Then
                    FiltroAusentirmos = "(fecha_ausentismo>=#" & Format(mPERIODOx.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODOx.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    ArrDiasAusent = dAusentismos.Select(FiltroAusentirmos)
                    DiasAusent = ArrDiasAusent.Length
                End If

                ' When there is no absence table, DiasAusent stays 0, so DAUS ends at 0 and DVIG
                ' is unchanged.
                .Item("DAUS").Total = 0
                .Item("DAUS").Total = DiasAusent
                .Item("DVIG").Total -= .Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Net cash pay, TOTA, is PERC − DEDU rounded to a whole amount. The rounding difference is
    ''' stored in REDO and added to DEDU, so PERC − DEDU matches the rounded net. Example: 1234.56
    ''' rounds to 1235, giving REDO −0.44, and DEDU drops by 0.44. Math.Round rounds a .5 to the
    ''' even number, so 1234.5 becomes 1234.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Total As Double
                Dim Centavos As Double
                Dim EnTotal As Double

                'TOTAL EN EFECTIVO
                '=====================================================================================================================================================
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                Total = .Item("TOTA").Total
                EnTotal = Math.Round(Total, 0)
                Centavos = Total - EnTotal
                Centavos = Math.Round(Centavos, 2)


                .Item("REDO").Total = Centavos
                .Item("TOTA").Total = EnTotal
                .Item("DEDU").Total += .Item("REDO").Total

            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits concepts 32, 32A and 33 into exempt and taxable parts under one cap: minimum salary ×
    ''' 90 × seniority rounded to whole years. Concept 32B counts toward the check but gets no
    ''' exempt share here. The Aguinaldo, PrimaVacacional and PrimaAntiguedad variables hold the
    ''' totals of 32, 32A and 33. This must run after the steps that set those totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Aguinaldo As Double
            Dim PrimaVacacional As Double
            Dim PrimaAntiguedad As Double
            Dim Antiguedad As Integer
            Dim SDIMinimo As Double
            Dim ExentoTopado As Double
            Dim TopeExento As Double

            ' Math.Round uses round-half-to-even, so a seniority of 4.5 becomes 4 and 5.5 becomes
            ' 6.
            Antiguedad = Math.Round(mTRABAJADOR.Antiguedad, 0)
            SDIMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)


            TopeExento = SDIMinimo * 90 * Antiguedad


            ExentoTopado = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total

            ExentoTopado += mCONCEPTOS.Item("32B").Total
            Aguinaldo = mCONCEPTOS.Item("32").Total
            PrimaVacacional = mCONCEPTOS.Item("32A").Total
            PrimaAntiguedad = mCONCEPTOS.Item("33").Total


            Dim ExenAgui, ExenPrimV, ExenPrimA As Double

            ExenAgui = 0
            ExenPrimV = 0
            ExenPrimA = 0

            ' If everything fits, each concept is fully exempt. Otherwise the cap is used up in
            ' order 32, then 32A, then 33. Example: cap 45000 with 32 = 40000, 32A = 3000 and 33 =
            ' 6000 gives 40000 exempt, then 3000, then only 2000 of 33, leaving 4000 of 33
            ' taxable.
            If ExentoTopado <= TopeExento Then
                ExenAgui = Aguinaldo
                ExenPrimV = PrimaVacacional
                ExenPrimA = PrimaAntiguedad
            Else
                If Aguinaldo >= TopeExento Then
                    ExenAgui = TopeExento
                    TopeExento = 0
                Else
                    ExenAgui = Aguinaldo
                    TopeExento -= Aguinaldo
                End If

                If PrimaVacacional >= TopeExento Then
                    ExenPrimV = TopeExento
                    TopeExento = 0
                Else
                    ExenPrimV = PrimaVacacional
                    TopeExento -= PrimaVacacional
                End If

                If PrimaAntiguedad >= TopeExento Then
                    ExenPrimA = TopeExento
                Else
                    ExenPrimA = PrimaAntiguedad
                End If
            End If

            mCONCEPTOS.Item("EX32").Total = ExenAgui
            mCONCEPTOS.Item("EX32").Total += ExenPrimV
            mCONCEPTOS.Item("EX32").Total += ExenPrimA

            mCONCEPTOS.Item("32").Exento = ExenAgui
            mCONCEPTOS.Item("32A").Exento = ExenPrimV
            mCONCEPTOS.Item("33").Exento = ExenPrimA

            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the whole settlement calculation in order. The order matters because later steps read
    ''' totals written by earlier ones. Each called step handles its own errors. An exception that
    ''' escapes a step lands in the Catch here and skips every step after it.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            'V.3.1.23.2 18-SEP-16 Formularios de mCONCEPTOS y LiqPrestamos
            With Me

                'DIAS CALCULO   *----------------------------------------------------------------------------------------------------
                .c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Absences are subtracted from the days worked, and the day counts feed the salary
                ' and voucher steps that follow.
                .c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' Overtime runs before the other perceptions so that EX10, EX17 and EX18 are set
                ' before the exemption totals are computed further down.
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
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ' Must follow p_32_Indemnizacion, p_32B_GRATIF_RETIRO_ and p_33_PRIMA_ANTIGUEDAD_,
                ' because it splits their totals under a shared cap.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Perceptions are totalled here for the exemption, taxable-income and tax steps
                ' that follow, and again after the provisions below.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                'DEDUCCIONES
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
                'Aplica pres para fondo de ahorro
                '*****************************************************************************
                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ' The income tax and related adjustments run after PGR1 has collected the taxable
                ' parts from the perception steps.
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Must follow p_45_ValesDespensa_FIN, since concept 53 copies the voucher total
                ' when not captured.
                .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                ' Reads concept 42, which p_42_FondoAhorro set earlier in this sequence.
                .d_54B_DevFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_60_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                .d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'TOTAES DE RESULTADOS
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Deductions are totalled before the net pay because c_TOTA_NOMINA_EN_EFECTIVO_FIN
                ' reads PERC and DEDU and then adds the rounding difference into DEDU.
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

End Class
