' Works out the amounts paid when a worker leaves, up to the worker's FechaBaja. This covers
' overtime, proportional vacation and year-end bonus, indemnities, seniority premium, savings-fund
' pay-outs, tax projection, worked days and the cash total. Every method reads and writes entries
' of one shared concept collection keyed by string codes, setting Total, Exento and Gravado.
' Several methods also add into running accumulators such as PGR1, PGR2, PGR3, EXEN and the
' EX-prefixed codes. A concept marked Capturado takes its manual Cap1/Cap2/Cap3 values instead of
' the computed ones. ProcesarCalculoFiniquito runs the steps in an order that lets later steps
' read totals written by earlier ones. The Functions return no value, and failures are shown in a
' message box instead of being thrown.
Imports System.Windows.Forms
Imports Minetra_Logic

Partial Public Class CLS_LORVINOR_fin
    Inherits CLS_LORVINOR

    Private OPERACION As String

#Region "Constructor"

#End Region

#Region "CONCEPTOS"

#Region "CALCULOS DE NOMINA A PAGAR"

    ''' <summary>
    ''' Prices overtime and splits it into exempt and taxable parts under one shared exemption
    ''' ceiling. Concept 10 is paid double per hour and 11 triple per hour. Concepts 17 and 18 are
    ''' paid at double the daily wage per day. 10, 17 and 18 share the ceiling in that order, so
    ''' each one can only use what the earlier ones left. Taxable amounts are added to PGR1 and the
    ''' exempt amounts to EXEN.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim NDias, TopeExento, sm As Double
        Dim Factor, X, Gravado As Integer
        Try
            Conceptos = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADOR = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO

            ' Only 10, 11 and EX10 are cleared on entry. EX17, EX18, PGR1 and EXEN keep whatever
            ' they hold, so EX17 and EX18 enter the ceiling checks and EXEN with their entry
            ' values when 17 or 18 are not captured.
            Conceptos("10").Total = 0
            Conceptos("11").Total = 0
            Conceptos("EX10").Total = 0
            ' The factor comes from concept 10's captured hours even for 17 and 18: 8 hours gives
            ' 1, and 9 or more gives 2, doubling the ceiling below.
            Factor = IIf(Conceptos("10").Cap1 < 9, 1, 2)
            Dim xConcepto As CLS_CONCEPTO

            If Conceptos("10").Capturado Then
                sm = GetSalarioMinimo_(Trabajador, Periodo)

                ' Worked number: with a minimum wage of 200 and Factor 1, the ceiling is 200 × 5 ×
                ' 1 = 1000. With Factor 2 it is 2000.
                TopeExento = sm * 5 * Factor
                'Realiza el calculo del 10 'Almacena el resultado total con factor.
                Conceptos("10").Total = (Trabajador.SueldoDiario / 8) * 2 * Conceptos("10").Cap1

                ' A worker earning at most the minimum wage has the whole amount exempt, and
                ' nothing is added to PGR1 in this branch.
                If Trabajador.SueldoDiario <= sm Then
                    Conceptos("EX10").Total = Conceptos("10").Total
                    Conceptos("10").Exento = Conceptos("10").Total
                    Conceptos("10").Gravado = Conceptos("10").Total - Conceptos("10").Exento

                ElseIf Conceptos("10").Total / 2 <= TopeExento Then
                    ' Half of the pay is exempt while that half fits under the ceiling. Example:
                    ' SueldoDiario 400 and 4 hours give (400 / 8) × 2 × 4 = 400, so 200 is exempt
                    ' and 200 is added to PGR1 and stored as Gravado.
                    Conceptos("EX10").Total = (Conceptos("10").Total / 2)
                    Conceptos("PGR1").Total += (Conceptos("10").Total / 2)
                    Conceptos("10").Exento = Conceptos("10").Total / 2
                    Conceptos("10").Gravado = Conceptos("10").Total - Conceptos("10").Exento
                Else
                    ' When half of the pay exceeds the ceiling, only the ceiling is exempt.
                    ' Example: total 2600 against a ceiling of 1000 leaves 1600 taxable.
                    Conceptos("EX10").Total = TopeExento
                    Conceptos("PGR1").Total += (Conceptos("10").Total - TopeExento)
                    Conceptos("10").Exento = TopeExento
                    Conceptos("10").Gravado = Conceptos("10").Total - Conceptos("10").Exento
                End If
            End If

            If Conceptos("11").Capturado Then
                ' Triple-rate hours have no exemption: the whole amount is taxable and goes to
                ' PGR1.
                Conceptos("11").Total = (Trabajador.SueldoDiario / 8) * 3 * Conceptos("11").Cap1
                Conceptos("PGR1").Total += Conceptos("11").Total
                Conceptos("11").Exento = 0
                Conceptos("11").Gravado = Conceptos("11").Total - Conceptos("11").Exento
            End If

            If Conceptos("17").Capturado Then
                sm = GetSalarioMinimo_(Trabajador, Periodo)
                TopeExento = sm * 5 * Factor

                ' Unlike 10 and 11, this uses the full daily wage per captured unit instead of an
                ' hourly rate.
                Conceptos("17").Total = Trabajador.SueldoDiario * 2 * Conceptos("17").Cap1
                If Trabajador.SueldoDiario <= sm Then
                    Conceptos("EX17").Total = Conceptos("17").Total
                    Conceptos("17").Exento = Conceptos("17").Total
                    Conceptos("17").Gravado = Conceptos("17").Total - Conceptos("17").Exento
                ElseIf Conceptos("17").Total / 2 + Conceptos("EX10").Total <= TopeExento Then
                    ' The exempt half of 17 is allowed only while it, added to what 10 already
                    ' took (EX10), stays within the same ceiling.
                    Conceptos("EX17").Total = Conceptos("17").Total / 2
                    Conceptos("PGR1").Total += (Conceptos("17").Total / 2)
                    Conceptos("17").Exento = Conceptos("17").Total / 2
                    Conceptos("17").Gravado = Conceptos("17").Total - Conceptos("17").Exento
                Else
                    ' Otherwise 17 gets the ceiling left after 10. Example: ceiling 1000 and EX10
                    ' 600 give EX17 = 400, and the rest of 17's total goes to PGR1.
                    Conceptos("EX17").Total = TopeExento - Conceptos("EX10").Total
                    Conceptos("PGR1").Total += (Conceptos("17").Total - Conceptos("EX17").Total)
                    Conceptos("17").Exento = TopeExento - Conceptos("EX10").Total
                    Conceptos("17").Gravado = Conceptos("17").Total - Conceptos("17").Exento
                End If
            End If

            If Conceptos("18").Capturado Then
                sm = GetSalarioMinimo_(Trabajador, Periodo)
                TopeExento = sm * 5 * Factor
                Conceptos("18").Total = Trabajador.SueldoDiario * 2 * Conceptos("18").Cap1
                If Trabajador.SueldoDiario <= sm Then
                    Conceptos("EX18").Total = Conceptos("18").Total
                    Conceptos("18").Exento = Conceptos("18").Total
                    Conceptos("18").Gravado = Conceptos("18").Total - Conceptos("18").Exento
                ElseIf Conceptos("18").Total / 2 + Conceptos("EX10").Total + Conceptos("EX17").Total <= TopeExento Then
                    Conceptos("EX18").Total = Conceptos("18").Total / 2
                    Conceptos("PGR1").Total += Conceptos("18").Total / 2
                    Conceptos("18").Exento = Conceptos("18").Total / 2
                    Conceptos("18").Gravado = Conceptos("18").Total - Conceptos("18").Exento
                Else
                    ' 18 gets what remains after both 10 and 17, taken from EX10 and EX17 in that
                    ' order.
                    Conceptos("EX18").Total = TopeExento - Conceptos("EX10").Total - Conceptos("EX17").Total
                    Conceptos("PGR1").Total += (Conceptos("18").Total - Conceptos("EX18").Total)
                    Conceptos("18").Exento = TopeExento - Conceptos("EX10").Total - Conceptos("EX17").Total
                    Conceptos("18").Gravado = Conceptos("18").Total - Conceptos("18").Exento
                End If
            End If

            ' These are additions, not assignments, so running this method twice in one
            ' calculation adds the exempt amounts to EXEN twice.
            Conceptos("EXEN").Total += CDbl(Conceptos("EX10").Total)
            Conceptos("EXEN").Total += CDbl(Conceptos("EX17").Total)
            Conceptos("EXEN").Total += CDbl(Conceptos("EX18").Total)

        Catch ex As Exception
            ' An exception ends the remaining steps of this method, leaves the totals already
            ' written in place, and is only reported in a message box; the caller is not told.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the proportional vacation pay in concept 20A. It also hands the resulting day count to
    ''' concept 21 so that the vacation-premium step run next can use it.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
        'Para realizar operaciones simples.
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS 'Guarda la instancia del objeto original.

        Dim ProporcionVacaciones As Double
        Dim VacacionesCapturadas As Double
        Dim VacacionesFechaBaja As Double
        Dim dias As Integer
        Dim DiasVacaciones_Anual As Double
        Dim UltimoAniversario As Date
        Dim PrimaVacacionalProporcion As Double


        Try
            If Conceptos("20A").Capturado Then

                If Conceptos("20A").Cap1 <> 0 Then
                    ' Captured value priority: Cap1 is a number of days paid at SueldoDiario, and
                    ' Cap2 is an amount used as is. If both are zero the total is zero.
                    Conceptos("20A").Total = Conceptos("20A").Cap1 * Trabajador.SueldoDiario
                ElseIf Conceptos("20A").Cap2 <> 0 Then
                    Conceptos("20A").Total = Conceptos("20A").Cap2
                Else : Conceptos("20A").Total = 0
                End If
                ' Captured vacation pay is fully taxable and added to PGR1. Because it is added,
                ' calling this twice doubles it.
                Conceptos("PGR1").Total += Conceptos("20A").Total
                Conceptos("20A").Exento = 0
                Conceptos("20A").Gravado = Conceptos("20A").Total - Conceptos("20A").Exento

            Else
                'Obtiene saldo ANUAL de vacaciones.
                VacacionesCapturadas = CLS_TRABAJADORc.GetSaldoDiasVacaciones(Trabajador.Clave.Trim)

                ' The count runs from the last work anniversary that is not after FechaBaja, so
                ' accrual restarts every service year.
                UltimoAniversario = fnUltimoAniversario(Trabajador.FechaIngreso) 'Obtiene la fecha de cumpleaños de aniversario.
                If Trabajador.FechaBaja < UltimoAniversario Then 'Si la fecha de aniversario ocurre despues de la fecha de baja
                    UltimoAniversario = DateAdd(DateInterval.Year, -1, UltimoAniversario) 'Le resta 1 año.
                End If

                'Calcula los dias transcurridos desde el aniversario hasta la fecha de baja.
                dias = DateDiff(DateInterval.Day, UltimoAniversario, Trabajador.FechaBaja, _
                                Microsoft.VisualBasic.FirstDayOfWeek.Sunday, _
                                Microsoft.VisualBasic.FirstWeekOfYear.Jan1) + 1

                'Saca el total de dias de VACACIONES que le corresponden al Trabajador.
                DiasVacaciones_Anual = Trabajador.PrestacionVacaciones

                'Saca los dias proporcionales de acuerdo a los acumulados.
                ProporcionVacaciones = DiasVacaciones_Anual / 365

                VacacionesFechaBaja = VacacionesCapturadas 'Iguala el total de vacaciones a las capturadas.
                VacacionesFechaBaja += (ProporcionVacaciones * dias) 'Suma la proporcion a las capturadas.

                Dim VacacionesProporcionalTotal As Double
                ' Worked numbers: PrestacionVacaciones 12 over 100 inclusive days since the
                ' anniversary accrues 12 / 365 × 100 ≈ 3.29 days. With a stored balance of 2 days
                ' that gives 5.29 days, which at a SueldoDiario of 300 pays ≈ 1586.30.
                VacacionesProporcionalTotal = VacacionesFechaBaja * Trabajador.SueldoDiario

                PrimaVacacionalProporcion = (VacacionesProporcionalTotal + Conceptos("20A").Total) * (Trabajador.PrestacionPrimaVacacional / 100)

                ' Cap1 holds the day count, not money. The step below copies it into concept 21.
                Conceptos("20A").Cap1 = VacacionesFechaBaja 'Dias De VACACIONES PROPORCIONALES.
                Conceptos("20A").Total = VacacionesProporcionalTotal 'Pago de dias por su sueldo diario.
                Conceptos("PGR1").Total += VacacionesProporcionalTotal 'Suma las VACACIONES a la percepcion gravada ACUMULADA.
                Conceptos("20A").Exento = 0
                Conceptos("20A").Gravado = Conceptos("20A").Total - Conceptos("20A").Exento
            End If

            'La 21 repite el dato de la 2°A
            If mCONCEPTOS("21").Cap1 = 0 And mCONCEPTOS("21").Capturado = False Then
                ' Only fills 21 when it has neither a day count nor a capture. Marking it
                ' Capturado makes p_21_PRIMA_VACACIONAL_FIN_, which runs next, take its captured
                ' path using these days.
                mCONCEPTOS("21").Cap1 = Conceptos("20A").Cap1
                mCONCEPTOS("21").Capturado = True 'Los datos se toman de la 2°A.
            End If


        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Chooses between the two vacation-premium routines. It depends on p_20A_VacacionesProporcion
    ''' having run first, since that step can mark 21 as captured.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
        Dim Periodo As CLS_PERIODO = mPERIODO
        Dim ConceptosAnuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

        Try

            If Conceptos("21").Capturado Then
                ' The captured routine is given the worker's f_pvaca value in Cap2 before it runs;
                ' this overwrites any Cap2 that was entered.
                Conceptos("21").Cap2 = Trabajador.f_pvaca
                p_21_PRIMA_VACACIONAL_CAPTURADA_(Trabajador, Periodo, Conceptos, ConceptosAnuales)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(Trabajador, Periodo, Conceptos, ConceptosAnuales)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the year-end bonus owed up to FechaBaja, net of absence days, and splits it against
    ''' an annual exemption. Only the taxable part is added to PGR2.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mAguinaldoAnual As Double
        Dim dias, DiasTrabajador As Integer
        Dim Proporcion, AguinaldoTotal, VidaMonto As Double
        Dim fecha As Date

        Dim Trabajador As CLS_TRABAJADOR = mTRABAJADOR
        Dim Periodo As CLS_PERIODO = mPERIODO

        Try

            If Conceptos("30").Capturado Then

                If Conceptos("30").Cap1 <> 0 Then
                    ' Here both Cap1 and Cap2 are amounts used as they are, unlike 20A, where Cap1
                    ' counts days.
                    Conceptos("30").Total = Conceptos("30").Cap1
                ElseIf Conceptos("30").Cap2 <> 0 Then
                    Conceptos("30").Total = Conceptos("30").Cap2
                Else : Conceptos("30").Total = 0
                End If
            Else
                ' The year runs from 1 January of the FechaBaja year, or from the hire date if
                ' that is later.
                fecha = New Date(Trabajador.FechaBaja.Year, 1, 1)
                ' The counting window starts on 1 January of the FechaBaja year, or on the hire
                ' date if that is later in the same year.
                If Trabajador.FechaIngreso >= fecha Then
                    fecha = Trabajador.FechaIngreso
                End If
                ' If the worker has no absence table, the absence count stays at the Integer
                ' default of zero.
                Dim tb As DataTable = Trabajador.GetAusentismos()
                Dim rows As DataRow()
                Dim cadena As String
                If tb IsNot Nothing Then
                    ' DataTable.Select expressions take date literals between # in month/day/year
                    ' order, so the format string must stay MM/dd/yyyy whatever the regional
                    ' settings are.
                    cadena = "(fecha_ausentismo>=#" & _
                                Format(fecha, "MM/dd/yyyy") & "#) AND " & _
                                "(fecha_ausentismo<=#" & _
                                Format(Trabajador.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                "(tipo_ausentismo IN ('F','P','X','S'))"
                    rows = tb.Select(cadena)
                    ' Each matching row counts as one lost day. Only absence types F, P, X and S
                    ' reduce the bonus.
                    dias = rows.Length
                End If

                ' DateDiff gives the days between the two dates without counting the start day;
                ' the absences are then taken off.
                DiasTrabajador = DateDiff(DateInterval.Day, fecha, Trabajador.FechaBaja, _
                                    Microsoft.VisualBasic.FirstDayOfWeek.Sunday, _
                                    Microsoft.VisualBasic.FirstWeekOfYear.Jan1)
                DiasTrabajador = DiasTrabajador - dias
                ' Adding 1 makes both ends count. A FechaBaja before the window start gives zero
                ' days instead of a negative count.
                If Trabajador.FechaBaja >= fecha Then
                    DiasTrabajador += 1
                Else
                    DiasTrabajador = 0
                End If

                mAguinaldoAnual = Trabajador.PrestacionAguinaldo
                Proporcion = mAguinaldoAnual / 365
                dias = DiasTrabajador
                ' Worked numbers: PrestacionAguinaldo 15, a window from 1 January to 30 June of a
                ' non-leap year (181 days) and no absences give 15 / 365 × 181 ≈ 7.44 days. At a
                ' SueldoDiario of 300 that is ≈ 2231.50.
                AguinaldoTotal = Proporcion * dias * Trabajador.SueldoDiario
                Conceptos("30").Cap1 = Proporcion * dias
                Conceptos("30").Total = AguinaldoTotal

            End If

            ' The annual exemption is 30 minimum wages less the exemption already used this year
            ' (EX30 accumulated), floored at zero. Example: 200 × 30 = 6000, less 1000 used,
            ' leaves 5000.
            VidaMonto = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30) - mANUALES("EX30").AcumuladoAnual
            VidaMonto = IIf(VidaMonto < 0, 0, VidaMonto)


            ' Applied to both captured and computed totals. With 5000 available, a bonus of
            ' 2231.50 is fully exempt and adds nothing to PGR2; a bonus of 7000 would add 2000.
            If Conceptos("30").Total > VidaMonto Then
                Conceptos("EX30").Total = VidaMonto
                Conceptos("PGR2").Total += (Conceptos("30").Total - Conceptos("EX30").Total)
                Conceptos("30").Exento = VidaMonto
                Conceptos("30").Gravado = Conceptos("30").Total - Conceptos("30").Exento
            Else
                Conceptos("EX30").Total = Conceptos("30").Total
                Conceptos("PGR2").Total += (Conceptos("30").Total - Conceptos("EX30").Total)
                Conceptos("30").Exento = Conceptos("30").Total
                Conceptos("30").Gravado = Conceptos("30").Total - Conceptos("30").Exento
            End If


        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets indemnity concept 32 from the capture or from the termination record's fields. It fills
    ''' only Total and Cap1; the exempt split is done later by c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        'SALARIOS CAIDOS

        'Objeto del concepto actual.
        Dim ConceptoActual As CLS_CONCEPTO

        Try
            ConceptoActual = mCONCEPTOS("32")
            ' The manual capture is honoured only when ClaveFiniquito is not "F05". With "F05" the
            ' last branch runs whether or not the concept was captured.
            If ConceptoActual.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                ' Priority: Cap1 is days at SueldoDiario, while Cap2 and Cap3 are amounts.
                If ConceptoActual.Cap1 <> 0 Then
                    ConceptoActual.Total = ConceptoActual.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf ConceptoActual.Cap2 <> 0 Then
                    ConceptoActual.Total = ConceptoActual.Cap2
                ElseIf ConceptoActual.Cap3 <> 0 Then
                    ConceptoActual.Total = ConceptoActual.Cap3
                Else : ConceptoActual.Total = 0
                End If
            ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                ' The first non-zero field wins: an amount, then months, then days, then seniority
                ' days. If all four are zero, Cap1 and Total keep the values they had on entry.
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    ConceptoActual.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    ConceptoActual.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    ' Months are turned into days at 30 per month. Example: 3 months give Cap1 =
                    ' 90 and Total = 90 × SueldoDiario.
                    ConceptoActual.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    ConceptoActual.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    ConceptoActual.Cap1 = mFINIQUITO.IndeminizacionDias
                    ConceptoActual.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    ConceptoActual.Cap1 = mFINIQUITO.AntiguedadDias
                    ConceptoActual.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If
            Else
                ' Same priority as above, but the captured Cap3 stands in for the daily rate. Cap3
                ' must therefore be set for this clave, and it also divides the amount in the
                ' first case.
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    ConceptoActual.Cap1 = mFINIQUITO.AntiguedadMonto / ConceptoActual.Cap3
                    ConceptoActual.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    ConceptoActual.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    ConceptoActual.Total = mFINIQUITO.IndemnizacionMeses * 30 * ConceptoActual.Cap3
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    ConceptoActual.Cap1 = mFINIQUITO.IndeminizacionDias
                    ConceptoActual.Total = mFINIQUITO.IndeminizacionDias * ConceptoActual.Cap3
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    ConceptoActual.Cap1 = mFINIQUITO.AntiguedadDias
                    ConceptoActual.Total = mFINIQUITO.AntiguedadDias * ConceptoActual.Cap3
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes indemnity concept 32A from seniority, adds it to PGR3 and provisionally marks it
    ''' fully taxable.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim sm As Double

        Try
            Conceptos = mCONCEPTOS
            'AYUDA PARA LIQUIDACION
            sm = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            If mCONCEPTOS("32A").Capturado Then
                If mCONCEPTOS("32A").Cap1 <> 0 Then
                    ' Captured Cap1 and Cap2 are both plain amounts, and Cap1 is tried first.
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap1
                ElseIf mCONCEPTOS("32A").Cap2 <> 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                Else
                    mCONCEPTOS("32A").Total = 0
                End If
            Else
                ' The /365 and ×365 cancel, so the day count is AntiguedadDias × Antiguedad.
                ' Example: 20 days per year over 4.5 years gives 90 days, and Total = 90 ×
                ' SueldoDiario.
                mCONCEPTOS("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
            End If
            ' Added, not assigned. The Exento and Gravado set just below are later replaced by
            ' c_EXENTOS_INDEMNIZACION_, which runs after this step.
            Conceptos("PGR3").Total += Conceptos("32A").Total

            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento


        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Takes concept 32B only from a manual capture, adds it to PGR2 and treats it as fully
    ''' taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS

        Try
            Conceptos = mCONCEPTOS
            ' When 32B is not captured, its Total is left as it came in, and that value is still
            ' added to PGR2 below.
            If mCONCEPTOS("32B").Capturado Then
                If mCONCEPTOS("32B").Cap1 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                Else
                    mCONCEPTOS("32B").Total = 0
                End If
            End If
            Conceptos("PGR2").Total += Conceptos("32B").Total

            mCONCEPTOS("32B").Exento = 0
            mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento


        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the seniority premium, with the daily rate capped at twice the minimum wage. Exempt
    ''' and taxable parts are set later by c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim sm As Double
        Try
            sm = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            If mCONCEPTOS("33").Capturado Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    ' Captured Cap1 counts days at the capped rate; Cap2 is an amount. A wage
                    ' exactly equal to twice the minimum uses the wage itself.
                    If mTRABAJADOR.SueldoDiario > (sm * 2) Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (sm * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else
                If mTRABAJADOR.SueldoDiario > (sm * 2) Then
                    mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    ' Worked numbers: minimum wage 200 and SueldoDiario 500 give a capped rate of
                    ' 400. With PrimaAntiguedad 12 and Antiguedad 5, the total is 400 × 12 × 5 =
                    ' 24000. Cap1 keeps the per-year figure 12, not the total days.
                    mCONCEPTOS("33").Total = ((sm * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad)
                Else
                    mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out the worker's savings fund in concept 44. The whole amount is exempt and is written
    ''' to EX44, and nothing is added to PGR1.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim ConceptoActual As CLS_CONCEPTO
        Try
            ConceptoActual = mCONCEPTOS("44")
            If ConceptoActual.Capturado Then
                If ConceptoActual.Cap1 <> 0 Then
                    ConceptoActual.Total = ConceptoActual.Cap1
                ElseIf ConceptoActual.Cap2 <> 0 Then
                    ConceptoActual.Total = ConceptoActual.Cap2
                ElseIf ConceptoActual.Cap3 <> 0 Then
                    ConceptoActual.Total = ConceptoActual.Cap3
                Else
                    ConceptoActual.Total = 0
                End If
                ' A captured amount is treated as entirely exempt.
                ConceptoActual.Exento = ConceptoActual.Total
                mCONCEPTOS("EX44").Total = ConceptoActual.Exento
            Else
                ' Without a balance row for 54, Total and Exento keep their entry values. Either
                ' way, the current period's concept 42 total is then added, so p_42_FondoAhorro
                ' must run before this.
                If mSALDOS("54") IsNot Nothing Then
                    ConceptoActual.Total = mSALDOS("54").Saldo
                    ConceptoActual.Exento = mSALDOS("54").Saldo
                End If
                'agregado
                ConceptoActual.Total += mCONCEPTOS("42").Total
                ConceptoActual.Exento += mCONCEPTOS("42").Total
                'Agrega la liquidacion de ahorro a la Nomina."EN EL CALCULO NO SE AGREGA"
                mCONCEPTOS("EX44").Total = ConceptoActual.Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out the employer's savings fund in concept 44A on the same pattern as 44, sharing EX44
    ''' with it. Run after p_44_LiquidacionFondoAhorroTrabajador, its computed path adds onto the
    ''' EX44 that step set.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim ConceptoActual As CLS_CONCEPTO
        Try
            ConceptoActual = mCONCEPTOS("44A")
            If ConceptoActual.Capturado Then
                If ConceptoActual.Cap1 <> 0 Then
                    ConceptoActual.Total = ConceptoActual.Cap1
                ElseIf ConceptoActual.Cap2 <> 0 Then
                    ConceptoActual.Total = ConceptoActual.Cap2
                ElseIf ConceptoActual.Cap3 <> 0 Then
                    ConceptoActual.Total = ConceptoActual.Cap3
                Else
                    ConceptoActual.Total = 0
                End If
                ConceptoActual.Exento = ConceptoActual.Total
                ' A captured 44A replaces EX44 outright, so 44's exempt amount no longer appears
                ' there.
                mCONCEPTOS("EX44").Total = ConceptoActual.Exento
            Else
                ' Uses balance 54A plus concept 42's current total, as 44 does with balance 54.
                If mSALDOS("54A") IsNot Nothing Then
                    ConceptoActual.Total = mSALDOS("54A").Saldo
                    ConceptoActual.Exento = mSALDOS("54A").Saldo
                End If
                'agregado
                ConceptoActual.Total += mCONCEPTOS("42").Total
                ConceptoActual.Exento += mCONCEPTOS("42").Total
                'Agrega la liquidacion de ahorro a la Nomina."EN EL CALCULO NO SE AGREGA"
                mCONCEPTOS("EX44").Total += ConceptoActual.Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes food vouchers as a percentage of daily wage times days in force over the previous
    ''' and current month, capped at 30 minimum wages and rounded to whole units. The exempt part
    ''' goes to EX49 and EXEN.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim DiasActuales As Double
        Dim DiasMesAnterior As Double
        Dim Dias As Integer
        Dim mSueldoDiarioImss As Double
        Dim sm30 As Double
        Dim Monto As Double
        Dim ValesImporte As Double
        Dim ValesPorcentaje As Double
        Dim ValesExento As Double
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS

        Dim Periodo As CLS_PERIODO
        Dim Trabajador As CLS_TRABAJADORc

        Try
            Periodo = mPERIODO
            Trabajador = mTRABAJADOR

            'Asigna lista de conceptos mCONCEPTOS a la instancia de conceptos.

            Conceptos = mCONCEPTOS

            ' Days in force for the previous month plus the current month, both looked up by
            ' worker key, year and MesAcumula.
            DiasActuales = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(Trabajador.Clave.Trim, _
                                                                        Periodo.Ejercicio, _
                                                                        Periodo.MesAcumula)

            'Obtiene los dias efectivamente trabajados en el MES ACTUAL.
            DiasActuales += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(Trabajador.Clave.Trim, Periodo.Ejercicio, Periodo.MesAcumula)

            ' Math.Round rounds to even at .5, so 30.5 becomes 30 and 31.5 becomes 32.
            Dias = Math.Round(DiasActuales) 'evita que se calcule de mas por un dia.

            mSueldoDiarioImss = GetSalarioMinimo_(Trabajador, Periodo)

            ' The ceiling is rounded to whole units before use. Example: 207.44 × 30 = 6223.2
            ' becomes 6223.
            sm30 = mSueldoDiarioImss * 30
            sm30 = Math.Round(sm30, 0)

            'VARIABLES PARA EL CALCULO
            ValesImporte = 0
            Conceptos("45").Total = 0

            'Verifica PASO 1: Determina existencia de CAPTURA MANUAL.
            If Conceptos("45").Capturado Then

                'Obtiene CANTIDAD MANUAL.
                ValesImporte = Conceptos("45").Cap1
            Else

                'Realiza validacion: Si los dias trabajador son CERO.
                If DiasActuales <> 0 Then

                    ' Only the first character of the trimmed worker type decides which of the two
                    ' parameter percentages applies.
                    If Mid(Trabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
                        ValesPorcentaje = gPARAMS02.ValesDespensaSp
                        ValesImporte = Trabajador.SueldoDiario * Dias * ValesPorcentaje
                    Else
                        ValesPorcentaje = gPARAMS02.ValesDespensaCp
                        ValesImporte = Trabajador.SueldoDiario * Dias * ValesPorcentaje
                    End If
                End If
            End If

            If ValesImporte <> 0 Then

                ' The cap applies first, then rounding. A fraction above .5 rounds up, while
                ' exactly .5 or less rounds down. Example: 300 × 30 × 0.1 = 900 stays 900, and
                ' 900.5 becomes 900.
                If ValesImporte > sm30 Then ValesImporte = sm30
                If ValesImporte - Decimal.Truncate(ValesImporte) > 0.5 Then
                    ValesImporte = Decimal.Truncate(ValesImporte) + 1    'redondea hacia arriba.
                Else
                    ValesImporte = Decimal.Truncate(ValesImporte)        'redondea hacia abajo.
                End If

                Conceptos("45").Total = ValesImporte

                'Calcula monto exento
                ValesExento = IIf(Conceptos("45").Total <= sm30, Conceptos("45").Total, sm30)
                ' Because the amount was already capped at sm30, the exempt figure equals the
                ' whole total, so the PGR1 addition below is zero.
                Conceptos("EX49").Total = ValesExento 'Almacena el EXENTO en el primer concepto Manual.

                'Suma el EXENTO a los EXENTOS del periodo de todos los Conceptos.
                Conceptos("EXEN").Total += Conceptos("EX49").Total

                'Suma la diferencia a los acumulados de percepciones gravadas de la nomina.
                Conceptos("PGR1").Total += (Conceptos("45").Total - Conceptos("EX49").Total)

                'Asocia el EXENTO y GRAVADO a la primer columna del concepto expresado.
                Conceptos("49").Exento = ValesExento
                ' Exento is stored on concept 49, and its Gravado is computed from concept 49's
                ' own Total.
                Conceptos("49").Gravado = Conceptos("49").Total - Conceptos("49").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out the savings-bank balance in concept 49Y, from a capture or from balance 64. No
    ''' exempt or taxable split is made here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim ConceptoActual As CLS_CONCEPTO
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            ConceptoActual = mCONCEPTOS("49Y")
            Conceptos = mCONCEPTOS
            If ConceptoActual.Capturado Then
                If ConceptoActual.Cap1 <> 0 Then
                    ConceptoActual.Total = ConceptoActual.Cap1
                ElseIf ConceptoActual.Cap2 <> 0 Then
                    ConceptoActual.Total = ConceptoActual.Cap2
                ElseIf ConceptoActual.Cap3 <> 0 Then
                    ConceptoActual.Total = ConceptoActual.Cap3
                Else
                    ConceptoActual.Total = 0
                End If
            Else
                ' If balance 64 is missing and nothing is captured, Total keeps its entry value.
                If mSALDOS("64") IsNot Nothing Then
                    ConceptoActual.Total = mSALDOS("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the savings-bank interest 49Z only from a capture; otherwise Total is left as it came
    ''' in.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim ConceptoActual As CLS_CONCEPTO
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            ConceptoActual = mCONCEPTOS("49Z")
            Conceptos = mCONCEPTOS
            If ConceptoActual.Capturado Then
                If ConceptoActual.Cap1 <> 0 Then
                    ConceptoActual.Total = ConceptoActual.Cap1
                ElseIf ConceptoActual.Cap2 <> 0 Then
                    ConceptoActual.Total = ConceptoActual.Cap2
                ElseIf ConceptoActual.Cap3 <> 0 Then
                    ConceptoActual.Total = ConceptoActual.Cap3
                Else
                    ConceptoActual.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month's taxable income and works out tax (IMP1) and subsidy (CRED). It then
    ''' spreads the net over the periods left in the month and stores it in 51 when positive.
    ''' ProcesarCalculoFiniquito uses it when ISPTProyectaPeriodo is 3.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim PERCgravadas, CuotaFija, ISPTtotal, ISPTproyectado As Double
        Dim SubCreditoTotal, LimiteInferior, Excedente, CuotaFijaS As Double
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim tabla, tabla114 As CLS_TABLAS_IMPUESTOS
        Dim tablaS As CLS_TABLAS_IMPUESTOS
        Dim factor, secuencia As Integer

        Dim Periodo As CLS_PERIODO
        Dim Trabajador As CLS_TRABAJADORc

        Try
            Trabajador = mTRABAJADOR
            'Asigna coleccion de conceptos.
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO

            'Obtiene valores de tablas
            secuencia = Periodo.SecuenciasMes - Periodo.SecuenciaActual + 1
            ' Periods left including the current one. Example: 2 periods per month, now in period
            ' 1, gives 2 - 1 + 1 = 2. Values below 1 become 1, so the later divisions never divide
            ' by zero.
            If secuencia <= 0 Then secuencia = 1

            ' A captured PGR1 replaces the accumulated total and is used as the monthly base
            ' without projection. Otherwise this period's PGR1 is multiplied by the periods left
            ' and added to what the month already accumulated.
            If Conceptos("PGR1").Capturado Then
                Conceptos("PGR1").Total = Conceptos("PGR1").Cap1
                PERCgravadas = Conceptos("PGR1").Total
            Else
                PERCgravadas = (Conceptos("PGR1").Total * secuencia) + _
                               mANUALES("PGR1").AcumuladoMensual
            End If

            ' All three tables are looked up by the projected monthly amount.
            tabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PERCgravadas)
            tabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PERCgravadas)
            tablaS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PERCgravadas)

            '-------------------------
            'Calcula el del concepto 51
            '-------------------------
            'Verifica si el concepto esta capturado.
            If Conceptos("IMP1").Capturado Then
                Conceptos("IMP1").Total = Conceptos("IMP1").Cap1
            Else

                ' Worked numbers: a base of 10000, a lower limit of 8000, a 10% rate and a fixed
                ' fee of 500 give (2000 × 0.10) + 500 = 700. Tax already withheld this month is
                ' then subtracted.
                LimiteInferior = tabla.LimiteInferior
                CuotaFija = tabla.CuotaFija
                Excedente = (tabla.Excedente / 100)

                ISPTtotal = ((PERCgravadas - LimiteInferior) * Excedente) + CuotaFija
                Conceptos("IMP1").Total = ISPTtotal - mANUALES("IMP1").AcumuladoMensual

            End If
            '-------------------------------
            'Calcula el 51A subsidio al empleo
            '-------------------------------
            'Verifica si el concepto esta capturado.
            If Conceptos("CRED").Capturado Then
                Conceptos("CRED").Total = Conceptos("CRED").Cap1
            Else

                ' The subsidy is the fixed fee from table 115, less the subsidy already given this
                ' month.
                CuotaFijaS = tablaS.CuotaFija

                Conceptos("CRED").Total = CuotaFijaS - mANUALES("CRED").AcumuladoMensual

            End If
            'calcula el resultado
            ISPTproyectado = (Conceptos("IMP1").Total - Conceptos("CRED").Total) / secuencia
            ' Tax and subsidy, captured or computed, are each divided by the periods left.
            ' Example: 700 of tax with no subsidy over 2 periods gives 350 into 51.
            Conceptos("IMP1").Total = Conceptos("IMP1").Total / secuencia
            Conceptos("CRED").Total = Conceptos("CRED").Total / secuencia

            ' A positive net goes to 51 as tax, and a zero or negative one goes to 51A.
            If ISPTproyectado > 0 Then
                Conceptos("51").Total = ISPTproyectado
                Conceptos("51A").Total = 0
            Else
                Conceptos("51").Total = 0
                Conceptos("51A").Total = ISPTproyectado
            End If

            ' A negative net leaves 51A non-zero, so both are cleared here. Without a capture, a
            ' period never ends with a net subsidy in 51A.
            If Conceptos("51A").Total <> 0 Then
                Conceptos("51").Total = 0
                Conceptos("51A").Total = 0
            End If

            ' Captures override the computed values. 51A is checked last, so if both are captured,
            ' 51 ends at zero.
            If Conceptos("51").Capturado Then
                Conceptos("51").Total = Conceptos("51").Cap1
                Conceptos("51A").Total = 0
            End If

            If Conceptos("51A").Capturado Then
                Conceptos("51A").Total = Conceptos("51A").Cap1
                Conceptos("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets deduction 53 to match the food-voucher total 45 unless 53 is captured. It must run
    ''' after 45 has its total.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Conceptos As CLS_COLLECTION_CONCEPTOS

        Try

            'Asigna lista de conceptos mCONCEPTOS a la instancia de conceptos.

            Conceptos = mCONCEPTOS

            If Conceptos("53").Capturado Then
                Conceptos("53").Total = Conceptos("53").Cap1
            Else
                Conceptos("53").Total = Conceptos("45").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes the savings-fund return in 54B from balances 54 and 54A, plus twice concept 42's
    ''' current total, less what was already returned this year.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim ConceptoActual As CLS_CONCEPTO
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim AcumuladoDevol As Double
        Try
            AcumuladoDevol = mANUALES("54B").AcumuladoAnual
            ConceptoActual = mCONCEPTOS("54B")
            Conceptos = mCONCEPTOS
            If ConceptoActual.Capturado Then
                If ConceptoActual.Cap1 <> 0 Then
                    ConceptoActual.Total = ConceptoActual.Cap1
                ElseIf ConceptoActual.Cap2 <> 0 Then
                    ConceptoActual.Total = ConceptoActual.Cap2
                ElseIf ConceptoActual.Cap3 <> 0 Then
                    ConceptoActual.Total = ConceptoActual.Cap3
                Else
                    ConceptoActual.Total = 0
                End If
            Else
                If mSALDOS("54") IsNot Nothing Then
                    ' Worked numbers: balances of 3000 and 3000 with 42 at 200 give 6400. Less
                    ' 1000 already returned, that leaves 5400. Without a balance row for 54, Total
                    ' keeps its entry value.
                    ConceptoActual.Total = mSALDOS("54").Saldo + mSALDOS("54A").Saldo + (Conceptos("42").Total * 2) - AcumuladoDevol
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the worked days in DVIG, net of the vacation days already in DVAC, and floors the
    ''' result at zero.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim NDias As Integer = 0
        Dim Descuento As Integer
        'Proceso quincenal

        Dim Periodo As CLS_PERIODO
        Dim Trabajador As CLS_TRABAJADORc

        Try
            Trabajador = mTRABAJADOR
            Periodo = mPERIODO
            Conceptos = mCONCEPTOS

            ' A non-zero Cap1 is used even when the concept is not marked Capturado.
            If Conceptos("DVIG").Cap1 <> 0 Or Conceptos("DVIG").Capturado Then
                Conceptos("DVIG").Total = Conceptos("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then
                    'Pago quincenal a no ser asimilados (Excepto Confianza).
                    If Trabajador.TipoTrabajador.Trim <> "SA" And Periodo.IsMesFin Then
                        ' At month end, for worker types other than "SA" and when PagoConfianza is
                        ' set, paid days are capped at 15. Example: a 16-day period with 16 days
                        ' worked and 2 vacation days gives 15 - 2 = 13.
                        If Periodo.Dias >= 15 And Trabajador.DiasTrabajados > 15 Then
                            Conceptos("DVIG").Total = 15 - Conceptos("DVAC").Total
                        Else
                            Conceptos("DVIG").Total = Trabajador.DiasTrabajados - Conceptos("DVAC").Total
                        End If
                    Else
                        Conceptos("DVIG").Total = Trabajador.DiasTrabajados - Conceptos("DVAC").Total
                    End If
                Else
                    Conceptos("DVIG").Total = Trabajador.DiasTrabajados - Conceptos("DVAC").Total
                End If

            End If

            ' Vacation days above the days worked would go negative, so the result is floored at
            ' zero.
            If Conceptos("DVIG").Total < 0 Then Conceptos("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence records inside the period's cut-off dates into DAUS and takes them off DVIG.
    ''' It must run after DVIG is set.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                              )
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim tb As DataTable
        Dim mFechaInicio, mFechaFin As Date
        Dim year, days, hours As Integer

        Dim NDias As Integer
        Dim mes As Integer

        Dim Periodo As CLS_PERIODO
        Dim Trabajador As CLS_TRABAJADORc

        Try
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO

            ' The previous month wraps from 0 to 12 of the year before, so a January cut-off gives
            ' December of the prior year.
            mes = CInt(Periodo.FechaCorteFinal.Month.ToString) - 1
            year = Periodo.FechaCorteFinal.Year.ToString

            'El mes anterior 
            If mes <= 0 Then mes = 12 : year = year - 1
            mFechaInicio = "23/" & mes & "/" & year
            mFechaFin = "22/" & Periodo.FechaCorteFinal.Month.ToString & "/" & Periodo.FechaCorteFinal.Year.ToString

            'Obtiene los ausentismos
            tb = Trabajador.GetAusentismos()
            Dim rows As DataRow()
            Dim cadena As String
            If tb IsNot Nothing Then

                ' The filter uses the period's FechaCorteInicial and FechaCorteFinal in the
                ' MM/dd/yyyy literal form DataTable.Select expects, and counts types F, I, O, P,
                ' R, S and PE.
                cadena = "(fecha_ausentismo>=#" & _
                            Format(Periodo.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                            "(fecha_ausentismo<=#" & _
                            Format(Periodo.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                            "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                'Cuenta los ausentismos
                rows = tb.Select(cadena)
                ' Each matching row is one day, so two records on the same date count twice. With
                ' no absence table, NDias stays zero.
                NDias = rows.Length
            End If

            'Almacena los dias ausentismo-vacaciones
            Conceptos("DAUS").Total = 0
            Conceptos("DAUS").Total = NDias

            'Resta los dias ausentismo-vacaciones
            Conceptos("DVIG").Total -= Conceptos("DAUS").Total

            ' DVIG is floored at zero when the absences exceed the days worked.
            If Conceptos("DVIG").Total < 0 Then Conceptos("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets the net pay TOTA to whole units and moves the cents into REDO, which is added to
    ''' deductions so that PERC - DEDU still equals TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim SUMA As Double
        Dim Redondeado As Double

        Try
            Conceptos = mCONCEPTOS

            Conceptos("TOTA").Total = Conceptos("PERC").Total - Conceptos("DEDU").Total

            ' Worked numbers: a net of 1234.56 rounds to 1235, so REDO = -0.44 and DEDU drops by
            ' 0.44. Math.Round rounds to even at the midpoint, so 1234.50 becomes 1234 with REDO
            ' 0.50.
            Redondeado = Math.Round(Conceptos("TOTA").Total, 0) 'Redondea a CERO.
            SUMA = Conceptos("TOTA").Total - Redondeado 'Obtiene los decimales.
            SUMA = Math.Round(SUMA, 2) 'Redondea los decimales.

            Conceptos("REDO").Total = SUMA 'Almacena los DECIMALES en el concepto de REDONDEO "REDO".
            Conceptos("TOTA").Total = Redondeado 'Iguala los pesos al resultado redondeado.

            'Resta los DECIMALES al total de deducciones.
            Conceptos("DEDU").Total += Conceptos("REDO").Total
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Shares one exemption ceiling among indemnity concepts 32, 32A and 33, in that order. It
    ''' replaces any Exento and Gravado they already had, totals the exempt part in EX32, and must
    ''' run after all three have their totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim year As Integer
        Dim LimiteExento, Vida30Exento As Double
        Dim acumulado30 As Double
        Dim AguinaldoExentoRenta As Double
        Dim PrimaExentoRenta As Double
        Dim Dias30Vido As Double
        Dim K01, K02, K03 As Double
        'MONTO EXENTO ACUMULADO.
        Try


            ' Years of service are rounded to the nearest whole year, to even at .5. Under half a
            ' year gives zero years, so the ceiling is zero and nothing is exempt.
            year = Math.Round(mTRABAJADOR.Antiguedad, 0)
            Dias30Vido = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            ' The ceiling is 90 minimum wages per whole year. Example: 200 × 90 × 5 = 90000.
            LimiteExento = Dias30Vido * 90 * year
            acumulado30 = mCONCEPTOS("32").Total + mCONCEPTOS("32A").Total + mCONCEPTOS("33").Total
            K02 = mCONCEPTOS("32").Total
            K01 = mCONCEPTOS("32A").Total
            K03 = mCONCEPTOS("33").Total

            'MONTO EXENTO RENTA MENSUAL
            PrimaExentoRenta = 0
            AguinaldoExentoRenta = 0
            Vida30Exento = 0
            ' Despite the variable names, PrimaExentoRenta is 32's share, AguinaldoExentoRenta is
            ' 32A's and Vida30Exento is 33's. Example with a ceiling of 90000: 32 = 60000, 32A =
            ' 20000 and 33 = 24000 total 104000, so 32 gets 60000, 32A gets 20000 and 33 gets the
            ' last 10000, leaving 14000 of 33 taxable.
            If acumulado30 > 0 Then
                If acumulado30 <= LimiteExento Then
                    PrimaExentoRenta = K02
                    AguinaldoExentoRenta = K01
                    Vida30Exento = K03
                Else
                    If K02 >= LimiteExento Then
                        PrimaExentoRenta = LimiteExento
                    Else
                        PrimaExentoRenta = K02
                        If K01 >= LimiteExento - PrimaExentoRenta Then
                            AguinaldoExentoRenta = LimiteExento - PrimaExentoRenta
                        Else
                            AguinaldoExentoRenta = K01
                            If K03 >= LimiteExento - PrimaExentoRenta - AguinaldoExentoRenta Then
                                Vida30Exento = LimiteExento - PrimaExentoRenta - AguinaldoExentoRenta
                            Else
                                Vida30Exento = K03
                            End If
                        End If
                    End If
                End If
            Else
                PrimaExentoRenta = 0
                AguinaldoExentoRenta = 0
                Vida30Exento = 0
            End If

            'ASIGNAN EXENTOS
            'ASIGNA EL EXENTO PARA EL CALCULO DE RENTA
            mCONCEPTOS("EX32").Total = PrimaExentoRenta
            mCONCEPTOS("EX32").Total += AguinaldoExentoRenta
            mCONCEPTOS("EX32").Total += Vida30Exento
            'ALMACENA EXENTOS EN CONCEPTOS MANUALES
            mCONCEPTOS("32").Exento = PrimaExentoRenta
            mCONCEPTOS("32A").Exento = AguinaldoExentoRenta
            mCONCEPTOS("33").Exento = Vida30Exento
            'CALCULA GRAVADOS
            mCONCEPTOS("32").Gravado = mCONCEPTOS("32").Total - mCONCEPTOS("32").Exento
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
            mCONCEPTOS("33").Gravado = mCONCEPTOS("33").Total - mCONCEPTOS("33").Exento

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function

#End Region


#End Region
    ''' <summary>
    ''' Runs the whole termination calculation on one shared concept collection. Day counts come
    ''' first, then the perceptions, the indemnity exemptions, savings pay-outs, subtotals, balance
    ''' deductions, tax, other deductions, provisions and the final totals. Later steps read totals
    ''' that earlier steps wrote, so reordering the calls changes the results.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, _
                             ByVal LiqPrestamos As Boolean)

        Try
            With Me
                ' The day-count steps run first because the wage and pay steps below work from
                ' them.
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
                ' Overtime runs here, so its taxable parts are already in PGR1 when the subtotal
                ' and tax steps read it further down.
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
                ' Must stay before p_21_PRIMA_VACACIONAL_FIN_, because it can fill concept 21 and
                ' mark it captured for that step.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The year-end bonus adds only its taxable part to PGR2; the indemnity steps that
                ' follow add to PGR2 and PGR3.
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ' Runs after 32, 32A, 32B and 33 so that it splits their final totals against the
                ' seniority ceiling.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Concept 42 must be set before 44 and 44A, which add its current total. 44 also
                ' runs before 44A so that 44A's computed path adds onto EX44.
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' These subtotals run before tax so that the tax step reads this period's gathered
                ' taxable income.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                ' The tax variant comes from a parameter: 1, 2 or 3 picks one of the three tax
                ' routines. Any other value computes no tax in this switch.
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case 1 'INCLUYE SUELDO CONTABLE
                        .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2 'PROYECTADO POR DIAS EXACTOS
                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3 'SUBSIDIO Y CREDITO POR DIAS EXACTOS
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select

                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The perception total is computed a second time here, after the deduction and
                ' provision steps, together with the deduction total and the payment steps.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End With
        Catch ex As Exception
            ' The steps in this file catch their own exceptions, so a failure there shows a
            ' message and the sequence goes on. This handler only sees errors that escape a step,
            ' and it stops the remaining calls.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
