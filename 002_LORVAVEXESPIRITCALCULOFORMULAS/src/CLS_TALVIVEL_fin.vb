' Computes an employee's settlement by running payroll concept formulas over one shared concepts
' collection, keyed by clave strings such as "10", "30", "PGR1" or "EX44".
' ProcesarCalculoFiniquito is the entry point. It calls the inherited day counters and
' perceptions, then the routines here for overtime, vacations, the key 30 amount, indemnities,
' savings funds and tax, and finally summaries, deductions and provisions, in a fixed order. Later
' steps read what earlier ones wrote: 20A feeds 21; 32, 32A and 33 feed the exemption split; 42
' feeds 44 and 44A; PGR1 feeds the tax projection. Several exempt parts are capped against
' multiples of the minimum wage from GetSalarioMinimo_, and the taxable remainders accumulate into
' PGR1, PGR2 or PGR3.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.FINIQUITOS
''' <summary>
''' Settlement formulas on top of CLS_TALVIVEL. Each method reads and writes Total, Cap1 to Cap3,
''' Exento and Gravado on claves of the collections passed in, and none returns a value. Each method
''' catches its own errors and shows them in a MessageBox, so a failing step leaves its claves as
''' they were and the caller continues. For a captured clave the first nonzero of Cap1, Cap2, Cap3
''' is used, otherwise 0.
''' </summary>
Public Class CLS_TALVIVEL_fin
    Inherits CLS_TALVIVEL

    Dim OPERACION As String

#Region "AUSENTISMOS"
    ''' <summary>
    ''' Prices overtime from the hour counts in Cap1. Key 10 is paid at twice the hourly rate
    ''' (SueldoDiario / 8) and key 11 at three times it. Keys 17 and 18 are paid at twice the full
    ''' daily wage per unit. Keys 10, 17 and 18 share one exempt cap, TopeHr10, used up in that
    ''' order through EX10, EX17 and EX18, so a later key only gets what earlier ones left. Taxable
    ''' parts go to PGR1, and the three exempt amounts are added to EXEN at the end.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            ' Descripción : Generar el renglón de hora extra
            ' Fecha creac : 07/Enero/2006
            ' Actualizó   : 15/Junio/2006


            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim SalarioMinimo As Double
                Dim JornadaSemanal As Integer
                Dim TopeHr10 As Double

                'Pasos
                '1.- Verificar si se capturó el monto de
                '2.- Multiplicar el monto de la capturada,
                '3.- Las restantes al pasar el tope.
                .Item("10").Total = 0
                ' Key 11 and EX10 are zeroed so that, when those keys are not captured, nothing
                ' from an earlier run reaches PGR1, EXEN or the cap comparisons made for keys 17
                ' and 18 below.
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' The week factor comes from key 10's Cap1 whether or not key 10 is captured.
                ' Fewer than 9 gives 1, and 9 or more gives 2, which doubles the cap. For example,
                ' Cap1 = 6 gives 1 and Cap1 = 12 gives 2. The same factor is reused for keys 17
                ' and 18.
                JornadaSemanal = IIf(.Item("10").Cap1 < 9, 1, 2)

                'VERIFICAR LA CAPTURA MANUAL DE LA CLAVE 10
                If .Item("10").Capturado Then
                    ' The minimum wage is fetched only inside a captured branch. Each captured key
                    ' fetches it again, so the cap is rebuilt from the same inputs for 10, 17 and
                    ' 18.
                    SalarioMinimo = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                    'TOPE DE 5 VECES EL SALARIO MINIMO
                    TopeHr10 = SalarioMinimo * 5 * JornadaSemanal
                    ' The hourly rate is the daily wage over 8, doubled, times the hours in Cap1.
                    ' With SueldoDiario 400 and Cap1 6: 400 / 8 = 50, times 2 = 100, times 6 =
                    ' 600.
                    .Item("10").Total = ((TRABAJADOR.SueldoDiario / 8) * 2) * .Item("10").Cap1

                    ' A worker at or below the minimum wage gets the whole amount exempt with no
                    ' cap applied, and nothing is added to PGR1.
                    If TRABAJADOR.SueldoDiario <= SalarioMinimo Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ' Otherwise half the amount is exempt when that half fits under the cap. With
                    ' minimum wage 100 and week factor 1 the cap is 500. A total of 600 has half
                    ' 300, so EX10 = 300 and the other 300 goes to PGR1.
                    ElseIf .Item("10").Total / 2 <= TopeHr10 Then
                        .Item("EX10").Total = .Item("10").Total / 2
                        .Item("PGR1").Total += .Item("10").Total / 2
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' When half exceeds the cap, the exemption is the cap itself and the rest
                        ' is taxable. A total of 1200 has half 600, above the cap of 500, so EX10
                        ' = 500 and 700 goes to PGR1.
                        .Item("EX10").Total = TopeHr10
                        .Item("PGR1").Total += .Item("10").Total - TopeHr10
                        .Item("10").Exento = TopeHr10
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If
                End If

                ' Key 11 is priced at three times the hourly rate and is wholly taxable. With
                ' SueldoDiario 400 and Cap1 2, 50 × 3 × 2 = 300 goes to PGR1 and Exento is 0.
                If .Item("11").Capturado Then
                    'calcular el monto en base a la forma
                    .Item("11").Total = ((TRABAJADOR.SueldoDiario / 8) * 3) * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                '*********************************************

                'VERIFICAR LA CAPTURA MANUAL DE LA CLAVE 17
                If .Item("17").Capturado Then
                    SalarioMinimo = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                    'TOPE DE 5 VECES EL SALARIO MINIMO
                    TopeHr10 = SalarioMinimo * 5 * JornadaSemanal
                    ' Unlike key 10, key 17 multiplies the full daily wage, not the hourly rate,
                    ' by 2 and by Cap1. SueldoDiario 400 and Cap1 1 give 800.
                    .Item("17").Total = (TRABAJADOR.SueldoDiario * 2) * .Item("17").Cap1

                    If TRABAJADOR.SueldoDiario <= SalarioMinimo Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ' Half of key 17 is exempt only if it fits in what EX10 left of the cap. With
                    ' cap 500, EX10 300 and a key 17 total of 800, half is 400, and 400 + 300 =
                    ' 700 exceeds 500, so the Else branch applies.
                    ElseIf .Item("17").Total / 2 + .Item("EX10").Total <= TopeHr10 Then
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("PGR1").Total += .Item("17").Total / 2
                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The exemption is the part of the cap left after EX10. Continuing the
                        ' example, EX17 = 500 − 300 = 200 and PGR1 grows by 800 − 200 = 600.
                        .Item("EX17").Total = TopeHr10 - .Item("EX10").Total
                        .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                        .Item("17").Exento = TopeHr10 - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If
                'VERIFICAR LA CAPTURA MANUAL DE LA CLAVE 18
                If .Item("18").Capturado Then
                    SalarioMinimo = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                    'TOPE DE 5 VECES EL SALARIO MINIMO
                    TopeHr10 = SalarioMinimo * 5 * JornadaSemanal
                    .Item("18").Total = (TRABAJADOR.SueldoDiario * 2) * .Item("18").Cap1

                    If TRABAJADOR.SueldoDiario <= SalarioMinimo Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    ' Key 18 sees the cap left after both EX10 and EX17. The order 10, 17, 18
                    ' therefore decides which key keeps the exemption when the cap runs short.
                    ElseIf .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= TopeHr10 Then
                        .Item("EX18").Total = .Item("18").Total / 2
                        .Item("PGR1").Total += .Item("18").Total / 2
                        .Item("18").Exento = .Item("18").Total / 2
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' With cap 500, EX10 300 and EX17 200, nothing is left, so EX18 = 0 and
                        ' all of key 18 goes to PGR1.
                        .Item("EX18").Total = TopeHr10 - .Item("EX10").Total - .Item("EX17").Total
                        .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                        .Item("18").Exento = TopeHr10 - .Item("EX10").Total - .Item("EX17").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If
                End If

                '*************************************************

                .Item("EXEN").Total += .Item("EX10").Total
                ' EXEN is accumulated with +=, so exemptions written into it by earlier steps are
                ' kept. EX17 and EX18 are added with whatever they hold, including when 17 or 18
                ' were not captured in this call.
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With

        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes proportional vacation pay for key 20A. A captured 20A is priced from Cap1 as days
    ''' times SueldoDiario, or taken from Cap2 as an amount. Otherwise the pending day balance is
    ''' added to the days accrued since the last anniversary, at PrestacionVacaciones / 365 per day,
    ''' and that figure is priced at SueldoDiario. Either way the amount is wholly taxable into
    ''' PGR1, and the days in 20A Cap1 can be handed on to key 21.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Funcion p_20A_VacacionesProporcion 
            ' Descripción : Generar el renglon vacaciones
            ' Fecha creac : 07/Enero/2006
            ' Actualizó   : 
            ' Condiciones : Si la clave esta capturada se toma lo capturado
            ' Observacion : Empleado BF para vacaciones

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim VacacionesTomadas As Double
            Dim AntiguedadDias As Integer
            Dim MontoXDia As Double
            Dim Proporcional As Double
            Dim Monto As Double
            Dim MontoPrima As Double

            With CONCEPTOS

                If .Item("20A").Capturado Then
                    ' Cap1 is read as days and Cap2 as an amount. Cap1 wins when both are nonzero,
                    ' and both zero leave a Total of 0.
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * TRABAJADOR.SueldoDiario
                    ElseIf .Item("20A").Cap2 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap2
                    Else
                        .Item("20A").Total = 0
                    End If
                    ' No exemption applies to 20A, so the full amount joins PGR1 and Gravado
                    ' equals Total.
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else

                    ' The balance comes from GetSaldoDiasVacaciones, looked up by the trimmed
                    ' employee key. It is counted in days, since it is added to accrued days
                    ' below.
                    VacacionesTomadas = CLS_TRABAJADORc.GetSaldoDiasVacaciones(TRABAJADOR.Clave.Trim)
                    Dim FechaAniversario As Date = fnUltimoAniversario(TRABAJADOR.FechaIngreso)

                    ' If the termination comes before the anniversary returned for the hire date,
                    ' the start moves back one year, so the accrual counts from the anniversary
                    ' before the termination.
                    If TRABAJADOR.FechaBaja < FechaAniversario Then 'Significa que se va antes de su ultimo aniversario y se le calculan sus dias de vacaciones proporcionados por su fecha de baja
                        FechaAniversario = DateAdd(DateInterval.Year, -1, FechaAniversario)
                    End If

                    ' The +1 makes the count include both dates: a termination nine days after the
                    ' anniversary gives 10 days.
                    AntiguedadDias = DateDiff(DateInterval.Day, FechaAniversario, TRABAJADOR.FechaBaja) + 1
                    ' Daily accrual is the yearly entitlement spread over 365 days. With
                    ' PrestacionVacaciones 12, 10 days accrue 12 / 365 × 10 ≈ 0.33 days. Adding a
                    ' pending balance of 3 gives about 3.33 days, which at SueldoDiario 400 is
                    ' about 1331.5.
                    MontoXDia = TRABAJADOR.PrestacionVacaciones / 365
                    Proporcional = VacacionesTomadas
                    Proporcional += (MontoXDia * AntiguedadDias)

                    Monto = Proporcional * TRABAJADOR.SueldoDiario
                    MontoPrima = (Monto + .Item("20A").Total) * (TRABAJADOR.PrestacionPrimaVacacional / 100)

                    ' Cap1 is overwritten with the computed days, so the hand-off to key 21 below
                    ' and any later reader see the figure used for the amount.
                    .Item("20A").Cap1 = Proporcional
                    .Item("20A").Total = Monto
                    .Item("PGR1").Total += Monto
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                End If

                ' Key 21 receives 20A's day count, and is flagged captured, only when it has
                ' neither a Cap1 nor a capture of its own. This makes p_21_PRIMA_VACACIONAL_FIN_
                ' take its captured path. When 20A was captured through Cap2, its Cap1 is 0, so 21
                ' ends up flagged captured with 0 days.
                If mCONCEPTOS("21").Cap1 = 0 And Not mCONCEPTOS("21").Capturado Then
                    mCONCEPTOS("21").Cap1 = mCONCEPTOS("20A").Cap1
                    mCONCEPTOS("21").Capturado = True
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between the two inherited prima routines by key 21's Capturado flag and passes the
    ''' annual collection through. p_20A_VacacionesProporcion, which runs just before this in
    ''' ProcesarCalculoFiniquito, may have set that flag itself.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Descripción : Generar el renglon de la prima vacacional 
            ' Fecha creac : 07/Enero/2006
            ' Actualizó   : 
            ' Condiciones : Si la clave esta capturada 
            ' Observacion : 

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            With CONCEPTOS
                If .Item("21").Capturado Then
                    ' Before the captured routine runs, Cap2 is overwritten with the worker's
                    ' f_pvaca value, so any amount typed into Cap2 is replaced.
                    .Item("21").Cap2 = TRABAJADOR.f_pvaca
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
    ''' Computes the key 30 amount. A captured 30 takes Cap1 or Cap2 as an amount, not as days.
    ''' Otherwise days are counted from the first day of the termination year, or the hire date if
    ''' later, up to the termination date, less absences, and priced at PrestacionAguinaldo / 365
    ''' per day times SueldoDiario. The result is split against an exempt cap of 30 minimum wages
    ''' less what EX30 already exempted this year, and the taxable rest goes to PGR2.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Descripción : Generar el renglon de aguinaldo
            ' Fecha creac : 07/Enero/2006
            ' Actualizó   : 
            ' Condiciones : Si el aguinaldo esta capturado se toma lo capturado


            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim FechaIngreso As Date
            Dim DiasLaborados As Integer
            Dim MontoXDia As Double
            Dim Proporcional As Double
            Dim Monto As Double
            Dim SalarioMinimo As Double
            Dim dtAUSENTISMOS As DataTable
            Dim dtDIAS_IMSS() As DataRow
            Dim StOpera As String
            Dim TotalDiasIMSS As Integer

            With CONCEPTOS

                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else

                    'fecha desde donde se tomara el aguinaldo
                    FechaIngreso = New Date(TRABAJADOR.FechaBaja.Year, 1, 1)
                    ' A hire within the termination year moves the start forward, so only days
                    ' since hiring count.
                    If TRABAJADOR.FechaIngreso >= FechaIngreso Then
                        FechaIngreso = TRABAJADOR.FechaIngreso
                    End If


                    ' CALCULO DE DIAS DE AUSENTISMO
                    dtAUSENTISMOS = TRABAJADOR.GetAusentismos
                    ' Without an absences table, TotalDiasIMSS stays 0 and no days are subtracted.
                    If Not dtAUSENTISMOS Is Nothing Then

                        ' DataTable.Select needs dates between # signs in month/day/year form,
                        ' hence the explicit format. The range includes both the start date and
                        ' the termination date, and only absence types F, P, X and S are counted.
                        StOpera = "(fecha_ausentismo>=#" & Format(FechaIngreso, "MM/dd/yyyy") & _
                                   "#) AND (fecha_ausentismo<=#" & Format(TRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"

                        dtDIAS_IMSS = dtAUSENTISMOS.Select(StOpera)
                        ' Each matching row counts as one day off.
                        TotalDiasIMSS = dtDIAS_IMSS.Length

                    End If

                    ' DateDiff gives the whole days between the dates, absences are subtracted,
                    ' and the +1 below makes the count include both ends. From the first day of
                    ' the year to a termination 30 days later: 30 − 2 absences = 28, plus 1 = 29.
                    DiasLaborados = DateDiff(DateInterval.Day, FechaIngreso, TRABAJADOR.FechaBaja)
                    DiasLaborados -= TotalDiasIMSS

                    ' A termination before the start date yields 0 days instead of a negative
                    ' count.
                    If TRABAJADOR.FechaBaja >= FechaIngreso Then
                        DiasLaborados += 1
                    Else
                        DiasLaborados = 0
                    End If

                    ' With PrestacionAguinaldo 15 and 29 days: 15 / 365 × 29 ≈ 1.19 days, which is
                    ' stored in Cap1. At SueldoDiario 400 the Total is about 476.7.
                    MontoXDia = TRABAJADOR.PrestacionAguinaldo / 365
                    Proporcional = DiasLaborados
                    Monto = MontoXDia * Proporcional * TRABAJADOR.SueldoDiario

                    .Item("30").Cap1 = (MontoXDia * Proporcional)
                    .Item("30").Total = Monto

                End If
                ' The cap is 30 minimum wages less what EX30 has already accumulated this year,
                ' floored at 0. With minimum wage 100 and 1000 already exempt: 3000 − 1000 = 2000.
                SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                SalarioMinimo -= mANUALES("EX30").AcumuladoAnual
                SalarioMinimo = IIf(SalarioMinimo < 0, 0, SalarioMinimo)

                ' Above the cap, the cap is exempt and the excess goes to PGR2. At or below it,
                ' everything is exempt and PGR2 grows by 0. This split applies to captured amounts
                ' as well.
                If .Item("30").Total > SalarioMinimo Then
                    .Item("EX30").Total = SalarioMinimo
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = SalarioMinimo
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' EX30 is set here but is not added to EXEN in this method.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the key 32 amount. No exempt split is made here; c_EXENTOS_INDEMNIZACION_ does that
    ''' afterwards. For settlements other than F05, a captured 32 uses Cap1 as days at SueldoDiario,
    ''' or Cap2 or Cap3 as amounts, while an uncaptured one is derived from the settlement record.
    ''' For F05 the capture is ignored and the same derivation runs with Cap3 as the daily rate.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            ' Descripción : Generar el renglón de indemnizaciones
            ' Fecha creac : 07/Enero/2006
            ' Actualizó   : 

            Dim CONCEPTO As CLS_CONCEPTO
            With mCONCEPTOS
                CONCEPTO = .Item("32")
                If CONCEPTO.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' Cap1 is days priced at SueldoDiario, while Cap2 and Cap3 are taken as
                    ' amounts. The first nonzero one wins.
                    If CONCEPTO.Cap1 <> 0 Then
                        CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf CONCEPTO.Cap2 <> 0 Then
                        CONCEPTO.Total = CONCEPTO.Cap2
                    ElseIf CONCEPTO.Cap3 <> 0 Then
                        CONCEPTO.Total = CONCEPTO.Cap3
                    Else
                        CONCEPTO.Total = 0
                    End If
                ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                    '--> Verificamos que tipo de indemnizacion tiene
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' The settlement fields are tried in this order: a fixed amount, months,
                        ' days of indemnity, then days of seniority. The first nonzero field wins,
                        ' and if none is nonzero, Total is left unchanged. For a fixed amount,
                        ' Cap1 is back-derived as days: 9000 / SueldoDiario 300 = 30.
                        CONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        CONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months count as 30 days each. 3 months give Cap1 = 90 and, at
                        ' SueldoDiario 400, Total = 36000.
                        CONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        CONCEPTO.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        CONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                        CONCEPTO.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        CONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                        CONCEPTO.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else

                    ' For F05 the daily rate comes from the concept's own Cap3 instead of
                    ' SueldoDiario, with the same field priority. For example, 3 months at Cap3 =
                    ' 250 give 90 days and 22500.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        CONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / CONCEPTO.Cap3
                        CONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        CONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        CONCEPTO.Total = (mFINIQUITO.IndemnizacionMeses * 30) * CONCEPTO.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        CONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                        CONCEPTO.Total = mFINIQUITO.IndeminizacionDias * CONCEPTO.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        CONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                        CONCEPTO.Total = mFINIQUITO.AntiguedadDias * CONCEPTO.Cap3
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes key 32A. A captured 32A takes Cap1 or Cap2 as an amount. Otherwise the days are
    ''' AntiguedadDias per year of seniority, written as (AntiguedadDias / 365) × (Antiguedad ×
    ''' 365). With AntiguedadDias 20 and Antiguedad 5 that is 100 days, or a Total of 40000 at
    ''' SueldoDiario 400. The amount is marked wholly taxable here, and c_EXENTOS_INDEMNIZACION_
    ''' later rewrites Exento and Gravado.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try

            ' Descripción : Generar el renglone de indemnizacion 20 dias por año (Finiquito)
            ' Fecha creac : 08/Agosto/2006
            ' Actualizó   : 

            With mCONCEPTOS
                Dim SalarioMinimo As Double
                SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)


                If mCONCEPTOS("32A").Capturado Then
                    If mCONCEPTOS("32A").Cap1 <> 0 Then
                        mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap1
                    ElseIf mCONCEPTOS("32A").Cap2 <> 0 Then
                        mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                    Else
                        mCONCEPTOS("32A").Total = 0
                    End If

                Else
                    mCONCEPTOS("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = (mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365)) * (mTRABAJADOR.Antiguedad * 365)

                End If

                ' PGR3 receives the full amount, even though part of it may be exempted later by
                ' c_EXENTOS_INDEMNIZACION_.
                .Item("PGR3").Total += .Item("32A").Total
                mCONCEPTOS("32A").Exento = 0
                mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Key 32B only gets a value here when captured, taken from Cap1 or Cap2 as an amount. When it
    ''' is not captured, its Total is left as it was on entry. Whatever it holds is then added to
    ''' PGR2 and marked wholly taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Descripción :  Generar el renglone de gratificacion retiro (Finiquito)
            ' Fecha creac : 07/Enero/2006
            ' Actualizó   : 

            ' Pasos
            '1.- Si la clave de gratificacion de retiro esta capturada se toma lo capturado
            '2.- El total se suma a la PGR2 y es gravado en su totalidad

            With mCONCEPTOS

                If mCONCEPTOS("32B").Capturado Then
                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If
                End If

                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS("32B").Exento = 0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes key 33. The daily rate is SueldoDiario capped at twice the minimum wage. A captured
    ''' Cap1 is days at that rate, and a captured Cap2 is an amount. Otherwise Cap1 takes
    ''' PrimaAntiguedad from the settlement record as days per year, and Total = rate ×
    ''' PrimaAntiguedad × Antiguedad. Exento and Gravado are left to c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            ' Descripción : Generar el renglón de Prima Antigüedad
            ' Fecha creac : 07/Enero/2006
            ' Actualizó   : 

            Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            With mCONCEPTOS
                'VERIFICAR LA CAPTURA MANUAL DE LA CLAVE 33
                If mCONCEPTOS("33").Capturado Then
                    If mCONCEPTOS("33").Cap1 <> 0 Then
                        ' With minimum wage 100 the rate is capped at 200: SueldoDiario 400 uses
                        ' 200, and SueldoDiario 150 uses 150.
                        If mTRABAJADOR.SueldoDiario > (SalarioMinimo * 2) Then
                            mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (SalarioMinimo * 2)
                        Else
                            mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If

                    ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                    Else
                        mCONCEPTOS("33").Total = 0
                    End If
                Else
                    ' Worked example: rate 200, PrimaAntiguedad 12 and Antiguedad 5 give 200 × 12
                    ' × 5 = 12000. Cap1 keeps 12, the days per year, not the 60 total days.
                    If mTRABAJADOR.SueldoDiario > SalarioMinimo * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (SalarioMinimo * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Key 44 is wholly exempt. If captured, it takes the first nonzero of Cap1 to Cap3. Otherwise
    ''' it is the balance of saldo 54, when present, plus this period's key 42. EX44 is assigned
    ''' here, not added to, so this method has to run before p_44A_LiquidacionFondoAhorroEmpresa.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                Dim CONCEPTO As CLS_CONCEPTO
                CONCEPTO = .Item("44")
                If CONCEPTO.Capturado Then
                    If CONCEPTO.Cap1 <> 0 Then
                        CONCEPTO.Total = CONCEPTO.Cap1
                    ElseIf CONCEPTO.Cap2 <> 0 Then
                        CONCEPTO.Total = CONCEPTO.Cap2
                    ElseIf CONCEPTO.Cap3 <> 0 Then
                        CONCEPTO.Total = CONCEPTO.Cap3
                    Else
                        CONCEPTO.Total = 0
                    End If

                    CONCEPTO.Exento = CONCEPTO.Total
                    .Item("EX44").Total = CONCEPTO.Exento

                Else

                    ' When saldo 54 is missing, Total and Exento are not reset, so key 42 is added
                    ' onto what they held on entry. With a saldo of 5000 and 42 = 200, Total and
                    ' Exento become 5200.
                    If Not mSALDOS("54") Is Nothing Then
                        CONCEPTO.Total = mSALDOS("54").Saldo
                        CONCEPTO.Exento = mSALDOS("54").Saldo
                    End If
                    CONCEPTO.Total += .Item("42").Total
                    CONCEPTO.Exento += .Item("42").Total
                    .Item("EX44").Total = CONCEPTO.Exento

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Key 44A mirrors key 44, using saldo 54A and adding its own copy of key 42. Its exemption is
    ''' added on top of EX44. With saldo 54A 5000 and 42 = 200, after a key 44 of 5200, EX44 reaches
    ''' 10400.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                Dim CONCEPTO As CLS_CONCEPTO
                CONCEPTO = .Item("44A")
                If CONCEPTO.Capturado Then
                    If CONCEPTO.Cap1 <> 0 Then
                        CONCEPTO.Total = CONCEPTO.Cap1
                    ElseIf CONCEPTO.Cap2 <> 0 Then
                        CONCEPTO.Total = CONCEPTO.Cap2
                    ElseIf CONCEPTO.Cap3 <> 0 Then
                        CONCEPTO.Total = CONCEPTO.Cap3
                    Else
                        CONCEPTO.Total = 0
                    End If
                    CONCEPTO.Exento = CONCEPTO.Total
                    ' This runs after p_44_LiquidacionFondoAhorroTrabajador. Both branches add to
                    ' EX44.
                    .Item("EX44").Total += CONCEPTO.Exento
                Else

                    If Not mSALDOS("54A") Is Nothing Then
                        CONCEPTO.Total = mSALDOS("54A").Saldo
                        CONCEPTO.Exento = mSALDOS("54A").Saldo
                    End If
                    CONCEPTO.Total += .Item("42").Total
                    CONCEPTO.Exento += .Item("42").Total
                    .Item("EX44").Total += CONCEPTO.Exento

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills key 45 and its exemption. A captured amount is taken from Cap1. Otherwise the factor
    ''' is ValesDespensaSp for a worker type whose first character is S, and ValesDespensaCp for any
    ''' other type. The exempt part goes to EX49 and is added to EXEN, and any taxable rest is added
    ''' to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            'Cálculo :
            '-------
            'Si la clave 45 esta capturada se toma lo capturado.
            'De lo contrario se obtienen los días que el trabajador estuvo vigente
            'en el mes anterior y en el actual, y se multiplican por su sueldo diario
            'y por el factor de vales de despensa.
            'El monto no puede pasar de 30 días de salario mínimo y se redondea.
            Dim Despensa As Double
            Dim desp As Double
            Dim tope_desp As Double
            Dim SalarioMinimo As Double
            Dim Multiplicador As Double
            Dim Total As Double
            Dim TotalDias As Integer

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS


            With CONCEPTOS


                'Determinar los Dias Trabajados
                Total = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
                Total += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
                ' CInt rounds the summed days to the nearest whole number, with halves going to
                ' the even number.
                TotalDias = CInt(Total)

                SalarioMinimo = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                tope_desp = SalarioMinimo * 30
                ' The cap is rounded to whole units before use. A minimum wage of 100.45 gives
                ' 3013.5, which rounds half-to-even to 3014.
                tope_desp = Math.Round(tope_desp, 0)

                desp = 0
                ' Total is reset, so a non-captured worker with 0 days ends with 45 = 0 and adds
                ' nothing to EXEN or PGR1.
                .Item("45").Total = 0
                If .Item("45").Capturado Then
                    desp = .Item("45").Cap1
                ElseIf Total <> 0 Then
                    If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        Multiplicador = gPARAMS02.ValesDespensaSp
                        ' With SueldoDiario 400, 20 days and a factor of 0.1: 400 × 20 × 0.1 =
                        ' 800, which is under a cap of 3000.
                        desp = (TRABAJADOR.SueldoDiario * TotalDias) * Multiplicador
                    Else
                        Multiplicador = gPARAMS02.ValesDespensaCp
                        desp = (TRABAJADOR.SueldoDiario * TotalDias) * Multiplicador
                    End If
                End If
                If desp <> 0 Then
                    ' A value above the cap is cut to it, so 4000 becomes 3000. The rounding that
                    ' follows sends a fraction above .5 up and a fraction of .5 or less down:
                    ' 800.6 becomes 801 and 800.5 becomes 800.
                    If desp > tope_desp Then desp = tope_desp
                    'redondear esta cantidad de la clave 45
                    If (desp - Decimal.Truncate(desp)) > 0.5 Then desp = Decimal.Truncate(desp) + 1 Else desp = Decimal.Truncate(desp)
                    .Item("45").Total = desp
                    ' Because desp is already capped, Total never exceeds tope_desp here. Despensa
                    ' therefore equals Total, EX49 takes all of it, and Gravado ends at 0.
                    Despensa = IIf(.Item("45").Total <= tope_desp, .Item("45").Total, tope_desp)
                    .Item("EX49").Total = Despensa
                    .Item("EXEN").Total += .Item("EX49").Total
                    .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total
                    .Item("45").Exento = Despensa
                    .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Key 49Y: if captured, it takes the first nonzero of Cap1 to Cap3. Otherwise it takes the
    ''' balance of saldo 64 when present, or keeps its Total as on entry. Exento and Gravado are not
    ''' set here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                Dim CONCEPTO As CLS_CONCEPTO
                CONCEPTO = .Item("49Y")
                Dim CONCEPTOS_NORMALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If CONCEPTO.Capturado Then
                    If CONCEPTO.Cap1 <> 0 Then
                        CONCEPTO.Total = CONCEPTO.Cap1
                    ElseIf CONCEPTO.Cap2 <> 0 Then
                        CONCEPTO.Total = CONCEPTO.Cap2
                    ElseIf CONCEPTO.Cap3 <> 0 Then
                        CONCEPTO.Total = CONCEPTO.Cap3
                    Else
                        CONCEPTO.Total = 0
                    End If
                Else
                    'liquidación de Caja de Ahorro
                    If Not mSALDOS("64") Is Nothing Then
                        CONCEPTO.Total = mSALDOS("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Key 49Z is set only when captured, from the first nonzero of Cap1 to Cap3. Otherwise its
    ''' Total stays as it was on entry.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                Dim CONCEPTO As CLS_CONCEPTO
                CONCEPTO = .Item("49Z")
                Dim CONCEPTOS_NORMALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If CONCEPTO.Capturado Then
                    If CONCEPTO.Cap1 <> 0 Then
                        CONCEPTO.Total = CONCEPTO.Cap1
                    ElseIf CONCEPTO.Cap2 <> 0 Then
                        CONCEPTO.Total = CONCEPTO.Cap2
                    ElseIf CONCEPTO.Cap3 <> 0 Then
                        CONCEPTO.Total = CONCEPTO.Cap3
                    Else
                        CONCEPTO.Total = 0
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
    ''' Projects the month's taxable income and spreads the month's net tax over the payroll runs
    ''' left in the month. The tax and credit from the tables are reduced by what IMP1 and CRED
    ''' already accumulated this month, then divided by the remaining runs. The net goes to 51 when
    ''' positive. The method is Overridable and is the variant chosen when ISPTProyectaPeriodo is 3.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            ' Última Modificación : 24/03/2006
            '--------------------------------------------------------------------------------
            Dim GRAVADONOMINA As Double
            Dim Tablas1 As CLS_TABLAS_IMPUESTOS

            Dim TablasSubsidio As CLS_TABLAS_IMPUESTOS
            Dim TablasCredito As CLS_TABLAS_IMPUESTOS
            Dim PERIODO As CLS_PERIODO

            Dim Secuencia As Integer

            '--> 1.- Verificar la secuencia del mes 
            '--> 2.- Proyectar el gravado del mes (PGR1 por la Secuencia mas el acumulado mensual),
            '-->     si está capturado se toma lo capturado.
            '--> 3.- Obtener de las tablas el impuesto y el credito, restarles lo acumulado
            '-->     y dividirlos entre la Secuencia.

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            With mCONCEPTOS

                '--> Obtenemos la cantidad de secuencias que le quedan al mes
                Secuencia = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
                ' The remaining runs include the current one: with 4 runs in the month and run 3
                ' current, 4 − 3 + 1 = 2. The floor of 1 keeps the divisions below from using zero
                ' or a negative count.
                If Secuencia <= 0 Then Secuencia = 1

                '--> 1er Sumar los gravados
                If mCONCEPTOS("PGR1").Capturado Then
                    ' A captured PGR1 is taken as the whole month's taxable amount, with no
                    ' projection and no accumulated amount added.
                    mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1
                    GRAVADONOMINA = mCONCEPTOS("PGR1").Total
                Else
                    ' The projection is this run's PGR1 repeated for each remaining run, plus what
                    ' the month already accumulated. PGR1 1000, 2 runs left and 1500 accumulated
                    ' give 3500.
                    GRAVADONOMINA = mCONCEPTOS("PGR1").Total * Secuencia + mANUALES("PGR1").AcumuladoMensual
                End If

                ' 2.- Obtener las tablas de impuesto, subsidio y credito al empleo
                Tablas1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(GRAVADONOMINA)
                TablasSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(GRAVADONOMINA)
                TablasCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(GRAVADONOMINA)

                'claves ISPT (51) y Credito al Salario (51A)
                If mCONCEPTOS("IMP1").Capturado Then
                    mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1
                Else

                    Dim LimiteInferior As Double        ' LIMITE INFERIOR
                    Dim CuotaFija As Double             ' CUOTA FIJA
                    Dim PorcExcedente As Double         ' %PORCENTAJE SOBRE EXCEDENTE
                    Dim ImpuestoTabla As Double         ' DIFERENCIA INFERIOR * %PORCENT..... + CUOTA
                    LimiteInferior = Tablas1.LimiteInferior
                    CuotaFija = Tablas1.CuotaFija
                    PorcExcedente = Tablas1.Excedente / 100

                    ' Tax is the excess over the bracket's lower limit times its rate, plus the
                    ' fixed fee. With 3500, lower limit 3000, rate 10 and fee 200: 500 × 0.10 +
                    ' 200 = 250. Less the 100 of IMP1 already accumulated, 150 remains.
                    ImpuestoTabla = (GRAVADONOMINA - LimiteInferior) * PorcExcedente + CuotaFija
                    mCONCEPTOS("IMP1").Total = (ImpuestoTabla) - (mANUALES("IMP1").AcumuladoMensual)
                End If
                If mCONCEPTOS("CRED").Capturado Then
                    mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1
                Else
                    Dim CuotaCredito As Double        ' CUOTA DEL CREDITO
                    CuotaCredito = TablasCredito.CuotaFija
                    ' Credit is the bracket's fixed amount less the month's accumulated CRED: 60 −
                    ' 20 = 40.
                    mCONCEPTOS("CRED").Total = CuotaCredito - mANUALES("CRED").AcumuladoMensual
                End If

                'se divide entre la secuencia del mes
                Dim RestaISPT_CRED As Double
                RestaISPT_CRED = mCONCEPTOS("IMP1").Total - mCONCEPTOS("CRED").Total
                ' The net of tax and credit is divided by the remaining runs: (150 − 40) / 2 = 55,
                ' which becomes key 51. IMP1 and CRED are also divided, giving 75 and 20.
                RestaISPT_CRED = (RestaISPT_CRED) / Secuencia

                mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Total / Secuencia
                mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Total / Secuencia
                If RestaISPT_CRED > 0 Then
                    mCONCEPTOS("51").Total = RestaISPT_CRED
                    mCONCEPTOS("51A").Total = 0
                Else
                    mCONCEPTOS("51").Total = 0
                    ' A zero or negative net is stored in 51A, and the check that follows clears
                    ' both keys whenever 51A is nonzero.
                    mCONCEPTOS("51A").Total = RestaISPT_CRED
                End If


                'si resulta credito no se aplica ninguno de los dos
                If mCONCEPTOS("51A").Total <> 0 Then
                    mCONCEPTOS("51").Total = 0
                    mCONCEPTOS("51A").Total = 0
                End If

                ' Captures of 51 or 51A override the computed values and zero the other key. When
                ' both are captured, 51A is checked last and wins.
                If mCONCEPTOS("51").Capturado Then
                    mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1
                    mCONCEPTOS("51A").Total = 0
                End If
                If mCONCEPTOS("51A").Capturado Then
                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1
                    mCONCEPTOS("51").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 53 takes Cap1 instead. Otherwise the value mirrors whatever Total key 45 holds
    ''' when this runs, so this step has to come after the key 45 step.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("53").Capturado Then
                    mCONCEPTOS("53").Total = mCONCEPTOS("53").Cap1
                Else
                    mCONCEPTOS("53").Total = mCONCEPTOS("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
        'Modif.
        '-------
        'Se iguala a las percepciones registradas en la clave
        ' 45
        '-------------
    End Function

    ''' <summary>
    ''' Computes the key 54B refund. If captured, it takes the first nonzero of Cap1 to Cap3.
    ''' Otherwise it is computed only when saldo 54 exists; without it, Total stays as it was on
    ''' entry.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' Pasos
            ' obtener la clave 54B acumulada en mANUALES
            '
            Dim ACUMULADOS_CLAVE_42 As Double
            Dim CONCEPTO_54B As CLS_CONCEPTO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            ' Despite the variable's name, the value read here is the annual accumulated amount of
            ' key 54B.
            ACUMULADOS_CLAVE_42 = mANUALES("54B").AcumuladoAnual
            CONCEPTO_54B = mCONCEPTOS("54B")
            CONCEPTOS = mCONCEPTOS


            If CONCEPTO_54B.Capturado Then
                If CONCEPTO_54B.Cap1 <> 0 Then
                    CONCEPTO_54B.Total = CONCEPTO_54B.Cap1
                ElseIf CONCEPTO_54B.Cap2 <> 0 Then
                    CONCEPTO_54B.Total = CONCEPTO_54B.Cap2
                ElseIf CONCEPTO_54B.Cap3 <> 0 Then
                    CONCEPTO_54B.Total = CONCEPTO_54B.Cap3
                Else
                    CONCEPTO_54B.Total = 0
                End If
            Else
                If Not mSALDOS("54") Is Nothing Then
                    ' Saldo 54, plus 54A when present, plus this period's 42 counted twice, matching
                    ' the 42 added to both 44 and 44A, minus the 54B accumulated for the year.
                    CONCEPTO_54B.Total = mSALDOS("54").Saldo + (CONCEPTOS("42").Total * 2) - ACUMULADOS_CLAVE_42
                    ' Worked example: saldo 54 = 5000, key 42 = 200 and annual 54B = 1000 give
                    ' 5000 + 400 − 1000 = 4400. A 54A saldo of 5000 brings it to 9400.
                    If Not mSALDOS("54A") Is Nothing Then
                        CONCEPTO_54B.Total += mSALDOS("54A").Saldo
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes days worked for DVIG. A nonzero Cap1 or a capture takes Cap1 as it stands.
    ''' Otherwise the result is DiasTrabajados less the vacation days in DVAC. With PagoConfianza,
    ''' in a month-end period of 15 or more days, a worker whose type is not SA and who worked more
    ''' than 15 days is limited to 15 − DVAC. The result is floored at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DiasTrabajar As Integer = 0
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With CONCEPTOS

                ' Because of the Or, a Cap1 left nonzero counts as captured even when Capturado is
                ' False.
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    If gPARAMS02.PagoConfianza Then
                        If Not TRABAJADOR.TipoTrabajador.Trim = "SA" And PERIODO.IsMesFin Then
                            ' With DiasTrabajados 16 and DVAC 2 this gives 15 − 2 = 13 rather than
                            ' 14.
                            If PERIODO.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = TRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = TRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = TRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                    End If
                End If


                ' This is the floor at 0: DiasTrabajados 3 with DVAC 5 would otherwise give −2.
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '
    'OBTENER LOS DIAS POR AUSENTISMOS
    '
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        ' Counts absence days in the period's cut range, stores the count in DAUS and subtracts it
        ' from DVIG. DVIG must already be computed, for example by c_DVIG_DiasTrabajados_FIN.
        Dim iAño As Integer
        Dim PrimerDiaMes As Date
        Dim UltimoDiaMes As Date
        Dim Mes As Integer

        Dim dtAUSENTISMOS As DataTable
        Dim dtDIAS_AUSENT() As DataRow

        Dim StOpera As String
        ' DiasAusent stays 0 when the worker has no absences table, so DVIG is left unchanged
        ' apart from the floor.
        Dim DiasAusent As Integer
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            'Generar el renglón de dias de ausentismo
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            'obtener el mes anterior
            Mes = PERIODO.FechaCorteFinal.Month.ToString - 1
            'obtener el año a que se refiera
            iAño = PERIODO.FechaCorteFinal.Year.ToString

            ' January rolls back to December of the previous year.
            If Mes <= 0 Then
                Mes = 12
                iAño -= 1
            End If
            PrimerDiaMes = "23/" & Mes & "/" & iAño
            UltimoDiaMes = "22/" & PERIODO.FechaCorteFinal.Month.ToString & "/" & PERIODO.FechaCorteFinal.Year.ToString

            'si el trabajador tiene ausentismos entonces se obtienen los dias
            dtAUSENTISMOS = TRABAJADOR.GetAusentismos

            If Not dtAUSENTISMOS Is Nothing Then


                ' obtenemos todos los AUSENTISMOS que no son de vacaciones

                StOpera = "(fecha_ausentismo>=#" & Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") & _
                               "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                ' The range runs from FechaCorteInicial to FechaCorteFinal inclusive, in the
                ' month/day/year form DataTable.Select expects. Only types F, I, O, P, R, S and PE
                ' count, and each row is one day.
                dtDIAS_AUSENT = dtAUSENTISMOS.Select(StOpera)
                'TOTAL DE DIAS DE AUSENTISMOS NO DE VACACIONES
                DiasAusent = dtDIAS_AUSENT.Length

            End If


            With mCONCEPTOS
                .Item("DAUS").Total = 0
                ' DAUS is overwritten, not accumulated. A DVIG of 15 with 3 absence rows becomes
                ' 12; with 20 rows it would go to −5 and is floored at 0.
                .Item("DAUS").Total = DiasAusent

                .Item("DVIG").Total -= .Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

            End With


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Computes net cash pay for TOTA as PERC − DEDU rounded to whole units. The rounding
    ''' difference is stored in REDO and added to DEDU, so PERC − DEDU still equals the rounded
    ''' TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Generar conceptos totales : TOTA
            'efectivo
            'A manera de control visual la mantenemos en la
            'collection de percepciones
            'Salvo las precisiones relacionados con del redondeo
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Dim TRUNCADO As Double
                Dim DECIMALES As Double
                ' Math.Round with 0 digits rounds to the nearest unit, halves to even, so despite
                ' the variable's name the value can go up. PERC 10000 and DEDU 2345.67 give
                ' 7654.33, rounded to 7654, so REDO is 0.33 and DEDU becomes 2346. DEDU 2345.30
                ' gives 7654.70, rounded to 7655, so REDO is −0.30 and DEDU becomes 2345.
                TRUNCADO = Math.Round(.Item("TOTA").Total, 0)
                DECIMALES = .Item("TOTA").Total - TRUNCADO
                ' Rounding the difference to 2 places removes floating-point residue such as
                ' 0.32999.
                DECIMALES = Math.Round(DECIMALES, 2)
                .Item("REDO").Total = DECIMALES
                .Item("TOTA").Total = TRUNCADO
                .Item("DEDU").Total += .Item("REDO").Total
            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Writes Exento and Gravado for keys 32, 32A and 33, plus their combined exemption in EX32. It
    ''' reads the three Totals, so it has to run after p_32_Indemnizacion,
    ''' p_32A_INDEMNIZACION_20_DIAS_AÑO_ and p_33_PRIMA_ANTIGUEDAD_.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_( _
                                            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'de paso este proceso interviene en indemnizacion de 20dias por ano

            ' *Se exentan hasta 90 días de salario minimo por año de antiguedad
            ' entre tres conceptos ( indemnizacion normal, la 32A y la clave de prima de antiguedad )
            ' en ese orden; lo que exceda queda gravado.
            ' ultima actualizacion de este metodo en la fecha 8/Dic/2006
            '

            Dim IND_P As Double
            Dim PTU_P As Double
            Dim ANTE_P As Double
            Dim ANTIG As Integer
            Dim SALARIO_MIN As Double
            Dim SEP_2INDEM_X_SER As Double
            Dim SUMA_CLAVES_EXCENTAR As Double
            Dim INDEM_EXENTA As Double
            Dim PTU_EXENTA As Double
            Dim ANTE_EXENTA As Double

            ' Seniority is rounded to whole years before use. With 4.6 years and minimum wage 100,
            ' the cap is 100 × 90 × 5 = 45000.
            ANTIG = Math.Round(mTRABAJADOR.Antiguedad, 0)
            SALARIO_MIN = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            SEP_2INDEM_X_SER = SALARIO_MIN * 90 * ANTIG
            ' SUMA_CLAVES_EXCENTAR decides between the all-exempt branch and the ordered fill
            ' below.
            SUMA_CLAVES_EXCENTAR = mCONCEPTOS("32").Total + mCONCEPTOS("32A").Total + mCONCEPTOS("33").Total

            '--> Ponemos los totales en variables auxiliares para tener una mejor idea en la comparacion
            IND_P = mCONCEPTOS("32").Total
            ' PTU_P and PTU_EXENTA hold the values of key 32A.
            PTU_P = mCONCEPTOS("32A").Total
            ANTE_P = mCONCEPTOS("33").Total

            INDEM_EXENTA = 0
            PTU_EXENTA = 0
            ANTE_EXENTA = 0
            With mCONCEPTOS

                ' --> Si el total excede al total permitido...
                '--> cuando el TOTAL PERcibido para la INDEMNIZACION SUPERA LOS 90 SALARIOS MINIMOS

                If SUMA_CLAVES_EXCENTAR > 0 Then
                    ' When the sum fits under the cap, each key is fully exempt and nothing is
                    ' taxable.
                    If SUMA_CLAVES_EXCENTAR <= SEP_2INDEM_X_SER Then
                        INDEM_EXENTA = IND_P
                        PTU_EXENTA = PTU_P
                        ANTE_EXENTA = ANTE_P
                    Else
                        ' Otherwise the cap is filled in order. With cap 45000 and totals of
                        ' 30000, 20000 and 5000, key 32 is exempt for 30000, key 32A gets the
                        ' remaining 15000, and key 33 gets 0, leaving 0, 5000 and 5000 taxable.
                        ' When key 32 alone reaches the cap, 32A and 33 stay fully taxable.
                        If IND_P >= SEP_2INDEM_X_SER Then
                            INDEM_EXENTA = SEP_2INDEM_X_SER
                        Else
                            INDEM_EXENTA = IND_P
                            If PTU_P >= ((SEP_2INDEM_X_SER - INDEM_EXENTA)) Then
                                PTU_EXENTA = SEP_2INDEM_X_SER - INDEM_EXENTA
                            Else
                                PTU_EXENTA = PTU_P
                                If ANTE_P >= (SEP_2INDEM_X_SER - INDEM_EXENTA - PTU_EXENTA) Then
                                    ANTE_EXENTA = SEP_2INDEM_X_SER - INDEM_EXENTA - PTU_EXENTA
                                Else
                                    ANTE_EXENTA = ANTE_P
                                End If
                            End If
                        End If
                    End If
                Else
                    ' A zero or negative sum exempts nothing.
                    INDEM_EXENTA = 0
                    PTU_EXENTA = 0
                    ANTE_EXENTA = 0
                End If

                ' EX32 holds the combined exemption of all three keys and is not added to EXEN
                ' here.
                .Item("EX32").Total = INDEM_EXENTA
                .Item("EX32").Total += PTU_EXENTA
                .Item("EX32").Total += ANTE_EXENTA
                .Item("32").Exento = INDEM_EXENTA
                .Item("32A").Exento = PTU_EXENTA
                .Item("33").Exento = ANTE_EXENTA
                'crear los gravados de estos tres ejes
                .Item("32").Gravado = .Item("32").Total - .Item("32").Exento
                .Item("32A").Gravado = .Item("32A").Total - .Item("32A").Exento
                .Item("33").Gravado = .Item("33").Total - .Item("33").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the whole settlement calculation on mCONCEPTOS in a fixed order. The steps are day
    ''' counts, perceptions, the indemnity exemption split, savings fund and other payouts, and
    ''' summaries of perceptions, exemptions and taxable income. Then come balances and loan
    ''' deductions, the tax routine chosen by ISPTProyectaPeriodo, the other deductions, provisions
    ''' and the final summaries. Data passes between steps through the shared collection, so moving
    ''' a call can make a later one read stale values.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO, _
                                        ByVal LiqPrestamos As Boolean)
        ' Methods of this class show their own errors, so this Catch only sees exceptions that
        ' escape a called routine. When one does, all the remaining steps are skipped.
        Try
            'variables
            Dim TALVIVEL As CLS_TALVIVEL_fin = Me

            'Calculo de ausentismos del trabajador
            TALVIVEL.c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' DVAC is computed before the days-worked step. The days routine
            ' c_DVIG_DiasTrabajados_FIN in this class subtracts DVAC, and the same order is kept
            ' here.
            TALVIVEL.c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            'CONCEPTOS QUE LO AFECTAN
            TALVIVEL.p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            TALVIVEL.p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            TALVIVEL.p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            TALVIVEL.p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            TALVIVEL.p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            TALVIVEL.p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            TALVIVEL.p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            TALVIVEL.p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            TALVIVEL.p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            TALVIVEL.p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            TALVIVEL.p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            TALVIVEL.p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            TALVIVEL.p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            TALVIVEL.p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            TALVIVEL.p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            TALVIVEL.p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            TALVIVEL.p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Overtime uses this class's version, which adds its taxable part to PGR1 and its
            ' exemptions to EXEN before the summary steps run.
            TALVIVEL.p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            TALVIVEL.p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 20A runs before 21 because it may copy its day count into key 21 and flag it
            ' captured.
            TALVIVEL.p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            TALVIVEL.p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The annual collection is passed so the key 30 cap can subtract the EX30 already
            ' exempted this year.
            TALVIVEL.p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            TALVIVEL.p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            TALVIVEL.p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            TALVIVEL.p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Keys 32, 32A and 33 must all hold their Totals before the exemption split that
            ' follows reads them.
            TALVIVEL.p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            '--> Exentos de la indemnizacion, la 32A y la prima de antiguedad
            TALVIVEL.c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '--> Clave 40
            TALVIVEL.p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '--> Clave 41
            TALVIVEL.p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '--> Clave 42
            TALVIVEL.p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            '--> Calculo de Liquidaciones CLAVE 44
            TALVIVEL.p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            'Calculo de Liquidaciones CLAVE 44A
            TALVIVEL.p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            'clave 46
            TALVIVEL.p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'claves 49Z y 49Y
            TALVIVEL.p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            ' 49Z runs before 49Y; neither method reads the other's key.
            TALVIVEL.p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            'clave 50
            TALVIVEL.p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            TALVIVEL.p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            '--> Conceptos de resumen de Percepciones y Consecuencias
            TALVIVEL.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            TALVIVEL.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            '--> Calculo de la PGR1, que es la suma de todos los conceptos gravados que 
            '--> calcularan el gravable de impuesto
            TALVIVEL.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Balances and loan deductions run after the PGR1 step and before tax. LiqPrestamos
            ' and "F" are passed on unchanged.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            '--> Calculo de las DEDUCCIONES del trabajador
            Select Case gPARAMS02.ISPTProyectaPeriodo
                ' ISPTProyectaPeriodo picks the tax routine: 1 and 2 use inherited routines, and 3
                ' uses the monthly projection in this class. Any other value runs no tax routine
                ' at this point.
                Case 1
                    TALVIVEL.d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 2
                    TALVIVEL.d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 3
                    TALVIVEL.d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End Select

            TALVIVEL.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            TALVIVEL.d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            TALVIVEL.d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            TALVIVEL.d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            TALVIVEL.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            TALVIVEL.d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            TALVIVEL.d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            '--> Calculo de las PROVISIONES
            TALVIVEL.c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '--> Calculo de los CONCEPTOS de CONSECUENCIA
            TALVIVEL.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is summarised a second time before DEDU and the payment steps, so changes made
            ' after its first call are included.
            TALVIVEL.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            TALVIVEL.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' Only the local reference is cleared. The instance is Me and stays alive with its
            ' caller.
            TALVIVEL = Nothing

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub


#End Region

End Class
