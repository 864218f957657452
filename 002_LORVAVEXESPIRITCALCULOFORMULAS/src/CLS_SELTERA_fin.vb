' Computes a worker's termination settlement by filling one shared concept collection, keyed by
' short codes such as "10", "PGR1", "EXEN" or "EX44". ProcesarCalculoFiniquito runs the whole
' sequence: day counts first, then each perception with its exempt and taxed split, then the tax
' method chosen by a global parameter, then deductions, employer provisions and finally the
' totals. Many steps read totals that earlier steps wrote, and several add into running totals
' (PGR1, PGR2, EXEN, EX44) instead of setting them, so the call order is part of the arithmetic.
' Each step in this class catches its own exceptions and shows a message box, so the sequence goes
' on with whatever values the failed step had already written.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Settlement versions of concept steps, layered on CLS_SELTERA. Steps that
''' ProcesarCalculoFiniquito calls through Me but that are not declared in this class resolve to
''' inherited members.
''' </summary>
Public Class CLS_SELTERA_fin
    Inherits CLS_SELTERA

#Region "FINIQUITOS"

    'Horas extras dobles y triples
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Splits overtime pay into exempt and taxed parts. Concept 10 pays each hour at double the
        ' hourly rate and 11 at triple, with the hourly rate taken as SueldoDiario / 8. Concepts
        ' 17 and 18 pay twice the daily wage per unit in Cap1. The exempt amounts go to EX10, EX17
        ' and EX18, which all draw on one cap TOPE, and the taxed parts are added to PGR1.
        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS
        Dim FACTOR As Integer
        Dim SMin As Double
        Dim TOPE As Double
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADOR

        Try
            COLLECTION = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            ' Only 10, 11 and EX10 are cleared here. EX17 and EX18 keep whatever value they
            ' already held unless concept 17 or 18 is captured, and all three are still added to
            ' EXEN at the end.
            COLLECTION("10").Total = 0
            COLLECTION("11").Total = 0
            COLLECTION("EX10").Total = 0
            ' FACTOR doubles the cap when Cap1 of concept 10 is 9 or more. Example: with a minimum
            ' wage of 100, Cap1 = 8 gives TOPE = 100 * 5 * 1 = 500, and Cap1 = 10 gives TOPE =
            ' 1000. Concepts 17 and 18 reuse the same FACTOR, so their cap also depends on the
            ' hours captured for concept 10.
            FACTOR = IIf(COLLECTION("10").Cap1 < 9, 1, 2)
            If COLLECTION("10").Capturado = True Then
                SMin = MOD_FUNCIONES.GetSalarioMinimo_(TRABAJADOR, PERIODO)
                TOPE = SMin * 5 * FACTOR
                ' Double-time pay is SueldoDiario / 8, times 2, times the hours in Cap1. Example:
                ' a daily wage of 400 and 6 hours give 400 / 8 * 2 * 6 = 600.
                COLLECTION("10").Total = TRABAJADOR.SueldoDiario / 8 * 2 * COLLECTION("10").Cap1
                ' A worker at or below the minimum wage gets the whole amount exempt, and nothing
                ' is added to PGR1. Otherwise half the amount is exempt, up to TOPE. Example: SMin
                ' 100, wage 400, Total 600 and TOPE 500: half is 300, which is within 500, so 300
                ' is exempt, 300 is taxed and 300 is added to PGR1.
                If TRABAJADOR.SueldoDiario <= SMin Then
                    COLLECTION("EX10").Total = COLLECTION("10").Total
                    COLLECTION("10").Exento = COLLECTION("10").Total
                    COLLECTION("10").Gravado = COLLECTION("10").Total - COLLECTION("10").Exento
                ElseIf COLLECTION("10").Total / 2 <= TOPE Then
                    COLLECTION("EX10").Total = COLLECTION("10").Total / 2
                    COLLECTION("PGR1").Total += COLLECTION("10").Total / 2
                    COLLECTION("10").Exento = COLLECTION("10").Total / 2
                    COLLECTION("10").Gravado = COLLECTION("10").Total - COLLECTION("10").Exento
                Else
                    COLLECTION("EX10").Total = TOPE
                    COLLECTION("PGR1").Total += COLLECTION("10").Total - TOPE
                    COLLECTION("10").Exento = TOPE
                    COLLECTION("10").Gravado = COLLECTION("10").Total - COLLECTION("10").Exento
                End If
            End If
            ' Triple-time hours are fully taxed. The whole amount goes to PGR1 and Exento is 0.
            If COLLECTION("11").Capturado = True Then
                ' Example: a daily wage of 400 and 2 hours give 400 / 8 * 3 * 2 = 300.
                COLLECTION("11").Total = TRABAJADOR.SueldoDiario / 8 * 3 * COLLECTION("11").Cap1
                COLLECTION("PGR1").Total += COLLECTION("11").Total
                COLLECTION("11").Exento = 0
                COLLECTION("11").Gravado = COLLECTION("11").Total - COLLECTION("11").Exento
            End If
            ' Concept 17 draws on the same cap that concept 10 may already have used. The test
            ' therefore adds EX10 to this concept's half before comparing with TOPE, and it relies
            ' on concept 10 having been processed above.
            If COLLECTION("17").Capturado = True Then
                SMin = MOD_FUNCIONES.GetSalarioMinimo_(TRABAJADOR, PERIODO)
                TOPE = SMin * 5 * FACTOR
                ' Here the whole daily wage, not an hourly rate, is doubled for each unit in Cap1.
                ' Example: a wage of 400 and Cap1 = 1 give 800.
                COLLECTION("17").Total = TRABAJADOR.SueldoDiario * 2 * COLLECTION("17").Cap1
                If TRABAJADOR.SueldoDiario <= SMin Then
                    COLLECTION("EX17").Total = COLLECTION("17").Total
                    COLLECTION("17").Exento = COLLECTION("17").Total
                    COLLECTION("17").Gravado = COLLECTION("17").Total - COLLECTION("17").Exento
                ElseIf COLLECTION("17").Total / 2 + COLLECTION("EX10").Total <= TOPE Then
                    COLLECTION("EX17").Total = COLLECTION("17").Total / 2
                    COLLECTION("PGR1").Total += COLLECTION("17").Total / 2
                    COLLECTION("17").Exento = COLLECTION("17").Total / 2
                    COLLECTION("17").Gravado = COLLECTION("17").Total - COLLECTION("17").Exento
                Else
                    COLLECTION("EX17").Total = TOPE - COLLECTION("EX10").Total
                    COLLECTION("PGR1").Total += COLLECTION("17").Total - COLLECTION("EX17").Total
                    COLLECTION("17").Exento = TOPE - COLLECTION("EX10").Total
                    COLLECTION("17").Gravado = COLLECTION("17").Total - COLLECTION("17").Exento
                End If
            End If
            ' Concept 18 shares the cap with both earlier exempt parts. EX10 and EX17 are
            ' therefore subtracted from TOPE before its own exempt share is fixed.
            If COLLECTION("18").Capturado = True Then
                SMin = MOD_FUNCIONES.GetSalarioMinimo_(TRABAJADOR, PERIODO)
                TOPE = SMin * 5 * FACTOR
                COLLECTION("18").Total = TRABAJADOR.SueldoDiario * 2 * COLLECTION("18").Cap1
                If TRABAJADOR.SueldoDiario <= SMin Then
                    COLLECTION("EX18").Total = COLLECTION("18").Total
                    COLLECTION("18").Exento = COLLECTION("18").Total
                    COLLECTION("18").Gravado = COLLECTION("18").Total - COLLECTION("18").Exento
                ElseIf COLLECTION("18").Total / 2 + COLLECTION("EX10").Total + COLLECTION("EX17").Total <= TOPE Then
                    COLLECTION("EX18").Total = COLLECTION("18").Total / 2
                    COLLECTION("PGR1").Total += COLLECTION("18").Total / 2
                    COLLECTION("18").Exento = COLLECTION("18").Total / 2
                    COLLECTION("18").Gravado = COLLECTION("18").Total - COLLECTION("18").Exento
                Else
                    COLLECTION("EX18").Total = TOPE - COLLECTION("EX10").Total - COLLECTION("EX17").Total
                    COLLECTION("PGR1").Total += COLLECTION("18").Total - COLLECTION("EX18").Total
                    COLLECTION("18").Exento = TOPE - COLLECTION("EX10").Total - COLLECTION("EX17").Total
                    COLLECTION("18").Gravado = COLLECTION("18").Total - COLLECTION("18").Exento
                End If
            End If
            ' EXEN is accumulated, not set, so it keeps the exempt amounts that other steps add.
            ' Running this method again without clearing EXEN adds the overtime exemptions a
            ' second time.
            COLLECTION("EXEN").Total += COLLECTION("EX10").Total
            COLLECTION("EXEN").Total += COLLECTION("EX17").Total
            COLLECTION("EXEN").Total += COLLECTION("EX18").Total
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    'Vacaciones proporcionales
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes proportional vacation pay. A captured concept uses Cap1 days times the daily
        ' wage, or else a fixed amount in Cap2, or 0 when both are zero. Otherwise the days are
        ' derived from the time between the last work anniversary and the termination date. On
        ' both paths the full amount is taxed and added to PGR1.
        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS
        Dim DIASPROP As Double
        Dim DIAS As Integer
        Dim FACTOR As Double
        Dim PRIMA As Double
        Dim IMPORTE As Double
        Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
        COLLECTION = mCONCEPTOS
        Dim ANIVERSARIO As Date

        Try
            If COLLECTION("20A").Capturado = True Then
                If COLLECTION("20A").Cap1 <> 0 Then
                    COLLECTION("20A").Total = COLLECTION("20A").Cap1 * mTRABAJADOR_.SueldoDiario
                ElseIf COLLECTION("20A").Cap2 <> 0 Then
                    COLLECTION("20A").Total = COLLECTION("20A").Cap2
                Else
                    COLLECTION("20A").Total = 0
                End If
                COLLECTION("PGR1").Total += COLLECTION("20A").Total
                COLLECTION("20A").Exento = 0
                COLLECTION("20A").Gravado = COLLECTION("20A").Total - COLLECTION("20A").Exento
            Else
                ' The count starts at the anniversary that fnUltimoAniversario returns. If the
                ' termination date falls before that anniversary, one year is taken off, so the
                ' start is never later than FechaBaja.
                ANIVERSARIO = fnUltimoAniversario(mTRABAJADOR_.FechaIngreso)
                If mTRABAJADOR_.FechaBaja < ANIVERSARIO Then
                    ANIVERSARIO = DateAdd(DateInterval.Year, -1, ANIVERSARIO)
                End If
                ' Both end dates count, hence the + 1. Example: an anniversary on 1 March and
                ' termination on 30 March give 29 + 1 = 30 days.
                DIAS = DateDiff(DateInterval.Day, ANIVERSARIO, mTRABAJADOR_.FechaBaja) + 1
                ' The yearly vacation entitlement is spread over 365 days. Example: an entitlement
                ' of 12 days and 30 days counted give 12 / 365 * 30, about 0.986 days, which at a
                ' wage of 400 is about 394.52.
                FACTOR = mTRABAJADOR_.PrestacionVacaciones / 365
                DIASPROP = FACTOR * DIAS
                IMPORTE = DIASPROP * mTRABAJADOR_.SueldoDiario
                PRIMA = (IMPORTE + COLLECTION("20A").Total) * (mTRABAJADOR_.PrestacionPrimaVacacional / 100)
                ' Cap1 receives the derived fractional day count and Total receives the amount,
                ' replacing any earlier values.
                COLLECTION("20A").Cap1 = DIASPROP
                COLLECTION("20A").Total = IMPORTE
                COLLECTION("PGR1").Total += IMPORTE
                COLLECTION("20A").Exento = 0
                COLLECTION("20A").Gravado = COLLECTION("20A").Total - COLLECTION("20A").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    'Prima vacacional de finiquito
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Looks up vacation days and the premium percentage for the worker's type and year of
        ' service in dbTIPOSINTEGRACION. It then hands control to the routine for a captured
        ' premium or the routine for a proportional premium.
        Dim ANTIGUEDAD As Double
        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim DIASVAC As Integer = 0
        Dim PERIODO As CLS_PERIODO
        Dim PORCENTAJE As Double = 0
        Dim DROWS() As DataRow
        Dim mTRABAJADOR_ As CLS_TRABAJADORc

        Try
            COLLECTION = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR
            PERIODO = mPERIODO
            ANUALES = mCONCEPTOSANUALES
            ' Years of service are counted up to the period start, truncated, and then increased
            ' by one, so the lookup uses the year in progress. Example: 800 days give 800 / 365,
            ' about 2.19, truncated to 2, so the row with antiguedad 3 is used.
            ANTIGUEDAD = DateDiff(DateInterval.Day, mTRABAJADOR_.FechaIngreso, PERIODO.FechaInicial) / 365
            ANTIGUEDAD = Decimal.Truncate(CDec(ANTIGUEDAD))
            ANTIGUEDAD += 1
            ' The filter compares antiguedad as text. With no matching row, DIASVAC and PORCENTAJE
            ' stay 0.
            DROWS = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR_.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")
            If DROWS.Length > 0 Then
                DIASVAC = DROWS(0)("dias_vacaciones")
                PORCENTAJE = DROWS(0)("porcentaje_prima")
                ' The table stores a percentage, so 25 becomes 0.25.
                PORCENTAJE /= 100
            End If
            If COLLECTION("21").Capturado = True Then
                ' For a captured premium, the looked-up rate is written into Cap2 before the
                ' capture routine runs, replacing whatever Cap2 held.
                COLLECTION("21").Cap2 = PORCENTAJE
                Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR_, PERIODO, COLLECTION, ANUALES)
            Else
                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR_, PERIODO, COLLECTION, ANUALES)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    'Aguinaldo proporcional
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes the proportional year-end bonus and its exempt part. A captured value is taken
        ' as an amount from Cap1, or else from Cap2. Otherwise days are counted from 1 January of
        ' the termination year, or from the hire date if later, up to FechaBaja, less absences,
        ' and then scaled by the yearly bonus days. The exempt ceiling is reduced by what was
        ' already exempt this year, and the taxed remainder goes to PGR2 rather than PGR1.
        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS
        Dim DIASNUM As Integer
        Dim DIAS As Integer
        Dim DT As DataTable
        Dim FACTOR As Double
        Dim FECHAINI As Date
        Dim FALTAS As Integer
        Dim PERIODO As CLS_PERIODO
        Dim IMPORTE As Double
        Dim DROWS() As DataRow
        Dim Sql As String
        Dim TRABAJADOR As CLS_TRABAJADOR
        Dim EXENTO As Double

        Try
            COLLECTION = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            If COLLECTION("30").Capturado = True Then
                If COLLECTION("30").Cap1 <> 0 Then
                    COLLECTION("30").Total = COLLECTION("30").Cap1
                ElseIf COLLECTION("30").Cap2 <> 0 Then
                    COLLECTION("30").Total = COLLECTION("30").Cap2
                Else
                    COLLECTION("30").Total = 0
                End If
            Else
                ' The year start comes from the termination date's year, not from the period. Day and
                ' month are both 01, so date order in the culture does not affect the parse.
                FECHAINI = "01/01/" & TRABAJADOR.FechaBaja.Year.ToString
                ' A worker hired during the termination year counts from the hire date.
                If TRABAJADOR.FechaIngreso >= FECHAINI Then
                    FECHAINI = TRABAJADOR.FechaIngreso
                End If
                ' Only absences of types F, P, X and S inside the counted range reduce the days.
                ' With no absence table, FALTAS stays 0.
                DT = TRABAJADOR.GetAusentismos()
                If DT Is Nothing = False Then
                    ' The range includes both the start date and the termination date.
                    Sql = "(fecha_ausentismo>=#" & Format(FECHAINI, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(TRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                    DROWS = DT.Select(Sql)
                    FALTAS = DROWS.Length
                End If
                ' DIAS counts the whole days between the two dates, absences are taken off, and
                ' then one is added so both ends count. If FechaBaja is before FECHAINI, the
                ' result is forced to 0. Example: 1 January to 31 March is 89 days; less 2
                ' absences gives 87; plus 1 gives 88.
                DIAS = DateDiff(DateInterval.Day, FECHAINI, TRABAJADOR.FechaBaja)
                DIAS = DIAS - FALTAS
                If TRABAJADOR.FechaBaja >= FECHAINI Then
                    DIAS = DIAS + 1
                Else
                    DIAS = 0
                End If
                ' The bonus is the yearly bonus days over 365, times the days counted, times the
                ' daily wage. Example: 15 days, 88 days counted and a wage of 400 give 15 / 365 *
                ' 88 * 400, about 1446.58. Cap1 gets the day share 15 / 365 * 88, about 3.62.
                FACTOR = TRABAJADOR.PrestacionAguinaldo / 365
                DIASNUM = DIAS
                IMPORTE = FACTOR * DIASNUM * TRABAJADOR.SueldoDiario
                COLLECTION("30").Cap1 = FACTOR * DIASNUM
                COLLECTION("30").Total = IMPORTE
            End If
            ' The yearly exemption is 30 times the minimum wage, less the bonus already exempt
            ' this year (EX30 in mANUALES), floored at 0. Example: SMin 100 gives 3000; with 1000
            ' already exempt, 2000 remains, so a bonus of 2500 has 2000 exempt and 500 added to
            ' PGR2. This split runs for captured bonuses as well.
            EXENTO = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            EXENTO -= mANUALES("EX30").AcumuladoAnual
            EXENTO = IIf(EXENTO < 0, 0, EXENTO)
            If COLLECTION("30").Total > EXENTO Then
                COLLECTION("EX30").Total = EXENTO
                COLLECTION("PGR2").Total += COLLECTION("30").Total - COLLECTION("EX30").Total
                COLLECTION("30").Exento = EXENTO
                COLLECTION("30").Gravado = COLLECTION("30").Total - COLLECTION("30").Exento
            Else
                COLLECTION("EX30").Total = COLLECTION("30").Total
                COLLECTION("PGR2").Total += COLLECTION("30").Total - COLLECTION("EX30").Total
                COLLECTION("30").Exento = COLLECTION("30").Total
                COLLECTION("30").Gravado = COLLECTION("30").Total - COLLECTION("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    'Indemnizacion
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Sets the severance amount for concept 32. For a captured value, the first non-zero of
        ' Cap1 (days times the daily wage), Cap2 or Cap3 (amounts) wins. Otherwise the settlement
        ' record is read in a fixed order: AntiguedadMonto, then IndemnizacionMeses, then
        ' IndeminizacionDias, then AntiguedadDias. If all four are 0, Total and Cap1 keep their
        ' earlier values. c_EXENTOS_INDEMNIZACION_ makes the exempt split later.
        Dim CON As CLS_CONCEPTO

        Try
            CON = mCONCEPTOS("32")
            If CON.Capturado = True Then
                If CON.Cap1 <> 0 Then
                    CON.Total = CON.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf CON.Cap2 <> 0 Then
                    CON.Total = CON.Cap2
                ElseIf CON.Cap3 <> 0 Then
                    CON.Total = CON.Cap3
                Else
                    CON.Total = 0
                End If
            Else
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    ' Cap1 is worked back as a number of days from the amount. Example: an amount
                    ' of 12000 and a wage of 400 give 30 days.
                    CON.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    CON.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    ' A month counts as 30 days. Example: 3 months and a wage of 400 give Cap1 =
                    ' 90 and Total = 36000.
                    CON.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    CON.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    CON.Cap1 = mFINIQUITO.IndeminizacionDias
                    CON.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    CON.Cap1 = mFINIQUITO.AntiguedadDias
                    CON.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    'Prima de antiguedad
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Computes the seniority premium for concept 33 on a daily base equal to the wage, capped
        ' at twice the minimum wage. A captured Cap1 is days times that base, and Cap2 is an
        ' amount. Otherwise the days per year from the settlement record are multiplied by the
        ' base and by the worker's Antiguedad.
        Dim SMin As Double

        Try
            SMin = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            If mCONCEPTOS("33").Capturado = True Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    If mTRABAJADOR.SueldoDiario > SMin * 2 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (SMin * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else
                ' Example: SMin 100 and a wage of 400, which is above 200, use a base of 200.
                ' PrimaAntiguedad 12 and Antiguedad 5 give 200 * 12 * 5 = 12000. Cap1 records the
                ' 12 days per year, not the total days.
                If mTRABAJADOR.SueldoDiario > SMin * 2 Then
                    mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS("33").Total = SMin * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_fin.p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    'Saldo de cta bancaria liquidacion FA trabajador
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Settles the worker's savings fund. The whole amount is exempt, and EX44 is set from it
        ' rather than added to, so this step must run before p_44A, which adds to EX44. Without a
        ' capture, the amount is the balance under saldo key 54 plus this run's concept 42.
        Dim CON As CLS_CONCEPTO

        Try
            CON = mCONCEPTOS("44")
            If CON.Capturado = True Then
                If CON.Cap1 <> 0 Then
                    CON.Total = CON.Cap1
                ElseIf CON.Cap2 <> 0 Then
                    CON.Total = CON.Cap2
                ElseIf CON.Cap3 <> 0 Then
                    CON.Total = CON.Cap3
                Else
                    CON.Total = 0
                End If
                CON.Exento = CON.Total
                mCONCEPTOS("EX44").Total = CON.Exento
            Else
                ' Total and Exento are replaced only when a 54 balance exists. Otherwise concept
                ' 42 is added to whatever they already hold.
                If mSALDOS("54") Is Nothing = False Then
                    CON.Total = mSALDOS("54").Saldo
                    CON.Exento = mSALDOS("54").Saldo
                End If
                CON.Total += mCONCEPTOS("42").Total
                CON.Exento += mCONCEPTOS("42").Total
                mCONCEPTOS("EX44").Total = CON.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    'Saldo de cta bancaria liquidacion FA empresa
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Handles the employer side of the savings fund in the same way as p_44, but reads saldo
        ' key 54A. Its exempt amount is added to EX44, so EX44 ends as the sum of both sides.
        Dim CON As CLS_CONCEPTO
        Try
            CON = mCONCEPTOS("44A")
            If CON.Capturado = True Then
                If CON.Cap1 <> 0 Then
                    CON.Total = CON.Cap1
                ElseIf CON.Cap2 <> 0 Then
                    CON.Total = CON.Cap2
                ElseIf CON.Cap3 <> 0 Then
                    CON.Total = CON.Cap3
                Else
                    CON.Total = 0
                End If
                CON.Exento = CON.Total
                ' On the captured path, EX44 is added to, so it keeps the amount p_44 set.
                mCONCEPTOS("EX44").Total += CON.Exento
            Else
                If mSALDOS("54A") Is Nothing = False Then
                    CON.Total = mSALDOS("54A").Saldo
                    CON.Exento = mSALDOS("54A").Saldo
                End If
                ' Concept 42 is added here as well, so when both steps run without a capture it
                ' appears in both 44 and 44A.
                CON.Total += mCONCEPTOS("42").Total
                CON.Exento += mCONCEPTOS("42").Total
                mCONCEPTOS("EX44").Total += CON.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    'Todos los vales
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes grocery vouchers for the settlement. It runs only when DVIG is positive or
        ' concept 45 is captured. The amount is limited by PERCEPCIONES, which is SMin * 15.2
        ' rounded. The part within that limit is exempt in EX49 and is added to EXEN, and anything
        ' above it goes to PGR1. Concept 49 mirrors 45 and carries the split.
        Dim DIAS As Integer
        Dim CON As CLS_CONCEPTO
        Dim PERCEPCIONES As Double
        Dim MAXVALES As Double
        Dim SMin As Double
        Dim VALES As Double
        Dim TASA As Double
        Dim PVasistencia As Double
        Dim SUELDOS As Double
        Dim BONOS As Double
        Dim DAPAC As Integer
        Dim DVACMN As Integer

        Try
            With mCONCEPTOS
                If mCONCEPTOS("DVIG").Total > 0 Or mCONCEPTOS("45").Capturado = True Then
                    ' DIAS adds the current DVIG and DVAC totals. DVACMN and DAUS take the same
                    ' kinds of monthly accumulation from mANUALES.
                    DIAS = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total
                    DVACMN = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual
                    Dim DAUS As Double = mANUALES("01").AcumuladoMensual + mANUALES("05").AcumuladoMensual + mANUALES("20").AcumuladoMensual
                    ' When the hire date lies inside the period, the monthly accumulations are
                    ' ignored.
                    If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                        DVACMN = 0
                        DAUS = 0
                    End If
                    SMin = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' The limit is rounded to a whole number. Example: SMin 100 gives 1520.
                    PERCEPCIONES = SMin * 15.2
                    PERCEPCIONES = Math.Round(PERCEPCIONES, 0)
                    VALES = 0
                    ' Without a capture, vouchers are computed only in a month-end period. In
                    ' other periods VALES stays 0, so concept 45 is set to 0.
                    If mPERIODO.IsMesFin = True Or (mCONCEPTOS("45").Capturado = True) Then
                        If mCONCEPTOS("45").Capturado = True Then
                            If mCONCEPTOS("45").Cap1 <> 0 Then
                                VALES = mCONCEPTOS("45").Cap1
                            Else
                                VALES = 0
                            End If
                        Else
                            ' Worker types that start with S are paid by days at SMin * 8 / 30 per
                            ' day. Example: SMin 100 and 30 days give 800. Other types get a rate
                            ' from gPARAMS02 times concepts 01, 05 and 20 plus DAUS; for example,
                            ' 5000 at a rate of 0.1 gives 500.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                TASA = gPARAMS02.ValesDespensaSp
                                VALES = SMin * 8 / 30 * (DIAS + DVACMN)
                            Else
                                TASA = gPARAMS02.ValesDespensaCp
                                VALES = (mCONCEPTOS("01").Total + mCONCEPTOS("05").Total + mCONCEPTOS("20").Total + DAUS) * TASA
                            End If
                            If VALES > PERCEPCIONES Then
                                VALES = PERCEPCIONES
                            End If
                            ' Rounding sends a fraction above 0.5 up and a fraction of 0.5 or less
                            ' down. Example: 799.5 becomes 799 and 799.6 becomes 800.
                            If VALES - Decimal.Truncate(CDec(VALES)) > 0.5 Then
                                VALES = Decimal.Truncate(CDec(VALES)) + 1
                            Else
                                VALES = Decimal.Truncate(CDec(VALES))
                            End If
                        End If
                    End If
                    mCONCEPTOS("45").Total = VALES
                    ' Computed vouchers are already capped above, so MAXVALES differs from the
                    ' total only for a captured Cap1 above the limit. Example: a limit of 3040 and
                    ' a captured 3500 give 3040 exempt and 460 added to PGR1.
                    MAXVALES = IIf(mCONCEPTOS("45").Total <= PERCEPCIONES, mCONCEPTOS("45").Total, PERCEPCIONES)
                    mCONCEPTOS("EX49").Total = MAXVALES
                    mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX49").Total
                    mCONCEPTOS("PGR1").Total += mCONCEPTOS("45").Total - mCONCEPTOS("EX49").Total
                    mCONCEPTOS("49").Total = mCONCEPTOS("45").Total
                    mCONCEPTOS("49").Exento = MAXVALES
                    mCONCEPTOS("49").Gravado = mCONCEPTOS("49").Total - mCONCEPTOS("49").Exento

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    'Liquidación caja de ahorro 
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Settles the savings box. A captured value takes the first non-zero of Cap1, Cap2 and
        ' Cap3. Otherwise Total is the balance under saldo key 64, and it keeps its earlier value
        ' when that balance is absent. No exempt or taxed split is made.
        Dim CON As CLS_CONCEPTO
        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS

        Try
            CON = mCONCEPTOS("49Y")
            COLLECTION = mCONCEPTOS
            If CON.Capturado = True Then
                If CON.Cap1 <> 0 Then
                    CON.Total = CON.Cap1
                ElseIf CON.Cap2 <> 0 Then
                    CON.Total = CON.Cap2
                ElseIf CON.Cap3 <> 0 Then
                    CON.Total = CON.Cap3
                Else
                    CON.Total = 0
                End If
            Else
                If mSALDOS("64") Is Nothing = False Then
                    CON.Total = mSALDOS("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    'Liquidación intereses por cja ahorro  
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Handles savings-box interest. Only a captured value sets Total, from the first non-zero
        ' Cap; without a capture the concept is left as it was.
        Dim CON As CLS_CONCEPTO
        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS

        Try
            CON = mCONCEPTOS("49Z")
            COLLECTION = mCONCEPTOS
            If CON.Capturado = True Then
                If CON.Cap1 <> 0 Then
                    CON.Total = CON.Cap1
                ElseIf CON.Cap2 <> 0 Then
                    CON.Total = CON.Cap2
                ElseIf CON.Cap3 <> 0 Then
                    CON.Total = CON.Cap3
                Else
                    CON.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes tax on the settlement when ISPTProyectaPeriodo is 1. With days worked, PGR1 is
    ''' scaled up to DiasProyecta days, taxed with the bracket row, and the tax and the credit are
    ''' scaled back down to the days worked. With no days worked, the month's accumulated PGR1 plus
    ''' this run's PGR1 is taxed, and the amounts already charged this month are subtracted.
    ''' </summary>
    Public Overridable Function d_51_ISPT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim CC As CLS_COLLECTION_CONCEPTOS
        Dim ISPT As Double
        Dim XX As Double
        Dim PGR1 As Double
        Dim YY As Double
        Dim CUOTA As Double
        Dim DISPONIBLES As Double
        Dim NORMALES As Double
        Dim ACUMULADOS As Double
        Dim mTabla113 As CLS_TABLAS_IMPUESTOS, mTabla115 As CLS_TABLAS_IMPUESTOS, mTabla114 As CLS_TABLAS_IMPUESTOS
        Dim Limite As Double
        Dim Excedente As Double
        Dim Subsidio As Double
        Dim Credito As Double
        Dim ISR As Double
        Dim Abono As Double
        Dim DiasProyecta As Double
        Dim Diastrabajados As Double
        Dim Acumulado As Double
        Dim TotalDias As Double
        Dim ISR_Acu As Double
        Dim ISR_Ant As Double
        Dim ImpuestoMes As Double


        Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
        Try

            CC = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim AC As CLS_COLLECTION_CONCEPTOS = mANUALES

            DiasProyecta = gPARAMS02.DiasProyecta

            ' Days worked combine DVIG, DVAC and DPEND, and this one figure decides which branch
            ' is used below.
            Diastrabajados = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total
            ACUMULADOS = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
            TotalDias = Diastrabajados + ACUMULADOS


            ' Example: a PGR1 of 6000 over 15 days, with DiasProyecta 30, projects to 6000 / 15 *
            ' 30 = 12000.
            If Diastrabajados > 0 Then
                PGR1 = mCONCEPTOS("PGR1").Total / Diastrabajados * DiasProyecta
            Else
                PGR1 = mANUALES("PGR1").AcumuladoMensual + mCONCEPTOS("PGR1").Total
            End If


            ' The tables are looked up by the projected income. Table 113 supplies the bracket and
            ' table 115 supplies the credit amount.
            mTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
            mTabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
            mTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)

            Limite = mTabla113.LimiteInferior
            CUOTA = mTabla113.CuotaFija
            Excedente = mTabla113.Excedente / 100
            ' The bracket formula is (income - lower limit) * marginal rate + fixed quota, with
            ' the rate stored as a percentage. Example: income 12000, limit 10000, rate 20 and
            ' quota 1000 give 2000 * 0.2 + 1000 = 1400; over 15 of 30 days, IMP1 is 700.
            ISR = (PGR1 - Limite) * Excedente + CUOTA
            If Diastrabajados > 0 Then
                CC("IMP1").Total = ISR / DiasProyecta * Diastrabajados
            Else
                CC("IMP1").Total = ISR - AC("IMP1").AcumuladoMensual
            End If


            ' SUBS is set to 0 on this path.
            Subsidio = 0
            CC("SUBS").Total = Subsidio
            Credito = mTabla115.CuotaFija
            If Diastrabajados > 0 Then
                CC("CRED").Total = Credito / DiasProyecta * Diastrabajados
            Else
                CC("CRED").Total = Credito - AC("CRED").AcumuladoMensual
            End If

            ' A positive net tax goes to 51, and 51A is 0. A zero or negative net goes to 51A.
            ' When no days were worked, 51A is forced to 0 and CRED is set equal to IMP1, so the
            ' two cancel.
            ISPT = CC("IMP1").Total - CC("CRED").Total
            If ISPT > 0 Then
                CC("51").Total = ISPT
                CC("51A").Total = 0
            Else
                CC("51").Total = 0
                CC("51A").Total = ISPT
                If Diastrabajados <= 0 Then
                    CC("51A").Total = 0
                    CC("CRED").Total = CC("IMP1").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_FIN_ (" & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    'Seleccionar Vales de despensa
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sets the voucher deduction 53. A captured, non-zero Cap1 sets both 53 and 45 to that
        ' amount; a captured 53 with Cap1 = 0 changes nothing. Otherwise 53 copies 45, which
        ' relies on p_45_ValesDespensa_FIN having run. Writing 45 here comes after 49, EXEN and
        ' PGR1 were derived from it.
        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS

        Try
            COLLECTION = mCONCEPTOS

            If COLLECTION("53").Capturado = True Then

                If COLLECTION("53").Cap1 <> 0 Then
                    COLLECTION("53").Total = COLLECTION("53").Cap1
                    COLLECTION("45").Total = COLLECTION("53").Cap1
                End If

            Else
                COLLECTION("53").Total = COLLECTION("45").Total

            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    'Devolucion de Fondo de Ahorro patron
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Sets a captured amount for 54B from the first non-zero Cap. Without a capture the
        ' concept is left unchanged.
        Dim CON As CLS_CONCEPTO
        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS
        Dim ACU As Double

        Try
            ACU = mANUALES("54B").AcumuladoAnual
            CON = mCONCEPTOS("54B")
            COLLECTION = mCONCEPTOS
            If CON.Capturado = True Then
                If CON.Cap1 <> 0 Then
                    CON.Total = CON.Cap1
                ElseIf CON.Cap2 <> 0 Then
                    CON.Total = CON.Cap2
                ElseIf CON.Cap3 <> 0 Then
                    CON.Total = CON.Cap3
                Else
                    CON.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    'dias trabajados
    Public Function c_DVIG_DiasTrabajados_FIN2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes days worked as DiasTrabajados less vacation days plus DDESC. A non-zero Cap1,
        ' or a capture, takes Cap1 as it is. Negative results are floored at 0.
        Dim DIAS As Integer = 0
        Dim DESCDIAS As Integer
        Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS

        Try
            mTRABAJADOR_ = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            COLLECTION = mCONCEPTOS

            If COLLECTION("DVIG").Cap1 <> 0 Or COLLECTION("DVIG").Capturado = True Then
                COLLECTION("DVIG").Total = COLLECTION("DVIG").Cap1
            Else
                COLLECTION("DVIG").Total = mTRABAJADOR_.DiasTrabajados - COLLECTION("DVAC").Total + COLLECTION("DDESC").Total
            End If

            If COLLECTION("DVIG").Total < 0 Then
                COLLECTION("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Computes days worked for the period: Cap1 when it is captured or non-zero, otherwise
    ''' DiasTrabajados less DVAC. With PagoConfianza on, a worker type other than SA in a month-end
    ''' period of at least 15 days who worked more than 15 days is limited to 15 less DVAC. Example:
    ''' 20 days worked and 3 vacation days give 12. Negative results become 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim DIAS As Integer = 0
        Dim DESCDIAS As Integer
        Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS

        Try
            mTRABAJADOR_ = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            COLLECTION = mCONCEPTOS

            If COLLECTION("DVIG").Cap1 <> 0 Or COLLECTION("DVIG").Capturado = True Then
                COLLECTION("DVIG").Total = COLLECTION("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza = True Then
                    If mTRABAJADOR_.TipoTrabajador.Trim <> "SA" And PERIODO.IsMesFin = True Then
                        If (PERIODO.Dias >= 15) And mTRABAJADOR_.DiasTrabajados > 15 Then
                            COLLECTION("DVIG").Total = 15 - COLLECTION("DVAC").Total

                        Else
                            COLLECTION("DVIG").Total = mTRABAJADOR_.DiasTrabajados - COLLECTION("DVAC").Total
                        End If
                    Else
                        COLLECTION("DVIG").Total = mTRABAJADOR_.DiasTrabajados - COLLECTION("DVAC").Total
                    End If
                Else
                    COLLECTION("DVIG").Total = mTRABAJADOR_.DiasTrabajados - COLLECTION("DVAC").Total

                End If
            End If

            If COLLECTION("DVIG").Total < 0 Then
                COLLECTION("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)

        End Try

    End Function

    'Ausentismos
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut-off dates,
        ' stores the count in DAUS and subtracts it from DVIG, floored at 0. DVIG must already be
        ' set. Running the step twice subtracts the absences twice. With no absence table, the
        ' count is 0.
        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS
        Dim DIAS As Integer
        Dim DT As DataTable

        Try
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            COLLECTION = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            DT = mTRABAJADOR_.GetAusentismos()
            If DT Is Nothing = False Then

                Dim mReglas As String = "(fecha_ausentismo>=#" & Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#)" & "" _
                                        & " AND (fecha_ausentismo<=#" & Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#)" & " AND (tipo_ausentismo IN " & "('F','I','O','P','R','S','PE'))"
                Dim mSQL() As DataRow = DT.Select(mReglas)
                DIAS = mSQL.Length
            End If

            'Ausentismos
            COLLECTION("DAUS").Total = 0
            COLLECTION("DAUS").Total = DIAS
            COLLECTION("DVIG").Total -= COLLECTION("DAUS").Total

            If COLLECTION("DVIG").Total < 0 Then
                COLLECTION("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts disability days of tipo 'I' in gdtFALTAS for the worker, but only when PagoVigencia
    ''' is "NO"; otherwise a DINCAP that is not captured is left as it was. TipoCorteIncapacidades
    ''' "A" uses the cut-off dates, and any other value uses the period dates. When the last
    ''' movement falls inside the range, counting starts from it.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS
        Dim DIAS As Integer
        Dim d As Integer
        Dim FECHAINI As Date
        Dim FECHAFIN As Date
        Dim DROWS() As DataRow
        Dim Sql As String

        Try
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            COLLECTION = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            d = 0
            DIAS = 0
            If COLLECTION("DINCAP").Capturado = True Then
                COLLECTION("DINCAP").Total = COLLECTION("DINCAP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FECHAINI = PERIODO.FechaCorteInicial
                        FECHAFIN = PERIODO.FechaCorteFinal
                    Else
                        FECHAINI = PERIODO.FechaInicial
                        FECHAFIN = PERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= FECHAINI And mTRABAJADOR.FechaUltimoMov <= FECHAFIN Then
                        FECHAINI = mTRABAJADOR.FechaUltimoMov
                    End If
                    ' Here the dates are written as quoted dd/MM/yyyy text and compared with
                    ' fha194, unlike the #-delimited date filters elsewhere in this class.
                    Sql = "(cve146='" & mTRABAJADOR_.Clave.Trim & "') and (fha194>='" & Format(FECHAINI, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHAFIN, "dd/MM/yyyy") & "') and (tipo ='I')"
                    DROWS = gdtFALTAS.Select(Sql)
                    d = DROWS.Length
                    ' For a period category that starts with S, 6 or more days count as 7.
                    ' Example: 6 rows give 7, and 5 rows stay 5.
                    If Mid(PERIODO.Categoria.Trim, 1, 1) = "S" And d >= 6 Then
                        d = 7
                    End If
                    COLLECTION("DINCAP").Cap1 = d
                    COLLECTION("DINCAP").Total = d
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try

    End Function

    'TOTAL DE NOMINA EN EFECTIVO 
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Net cash is PERC minus DEDU, so both must be recomputed before this runs, as the
                ' last block of ProcesarCalculoFiniquito does.
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    'exentos de indemnización
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'A. El pago de la porción que exceda de 90 salarios mínimos. 
        'B. Cuando se rebase la cantidad, a que se refiere el inciso A), es necesario que la suma de los importes de cada uno de los conceptos gravables no exentos de impuesto sea mayor de 30 salarios mínimos por cada año de servicio o antigüedad del trabajador, para que el excedente de 30 salarios mínimos se grave. Para determinar en qué orden se van aplicando los 90 salarios mínimos, se identificarán todos los conceptos que se van a gravar y se sumará su importe. Posteriormente, el total de los mismos se multiplicará por el porciento que representa cada concepto y al importe obtenido se le aplicará la parte proporcional exenta.
        'El pago de 90 salarios mínimos, se aplicará en el siguiente orden: Prima de antigüedad, 20 días de salario por años de servicio y 90 días de salario mínimo por años de servicio.
        'Ejemplo: Concepto    Total el concepto /  % gravable    % exento 
        'Prima de antigüedad     55,000   100%       100% 
        '20 salarios por años de servicio 600,000   23%        90% 
        '90 salarios por años de servicio 2´199,000    77%       10% 
        '                       _________  _______    ______ 
        '                       2´854,000   100%       200% 

        '90 salarios mínimos por 5 años de servicio = $68,400.00; 30 salarios por 5 años de servicio = $22,800.00 
        'Estos últimos conceptos superan los 90 salarios mínimos, por lo tanto, los 30 salarios no están exentos. 
        Dim Antiguedad As Integer
        ' Applies an exemption ceiling of 90 minimum wages per rounded year of service across
        ' concepts 32, 32A and 33, in that order, each taking what is left. MontoTotal also
        ' includes 32B, so 32B can push the total over the ceiling, although 32B gets no exempt
        ' share here.
        Dim Pmas, SalarioMinimo, PDia, Pparcial, Pexenta As Double
        Dim MontoTotal As Double
        Dim Concepto1, concepto2, concepto3 As Double
        Dim Exentos As Double
        Dim Exento1, Exento2, Exento3, CHECK1, CHECK2 As Double

        Try
            ' Years are rounded so that a fraction above 0.5 goes up; the lines below replace the
            ' Math.Round result. Example: 4.5 years give 4, and 4.6 years give 5.
            Antiguedad = Math.Round(mTRABAJADOR.Antiguedad, 0)
            If mTRABAJADOR.Antiguedad - Decimal.Truncate(CDec(mTRABAJADOR.Antiguedad)) > 0.5 Then
                Antiguedad = Decimal.Truncate(CDec(mTRABAJADOR.Antiguedad)) + 1
            Else
                Antiguedad = Decimal.Truncate(CDec(mTRABAJADOR.Antiguedad))
            End If
            SalarioMinimo = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            ' Example: SMin 100 and 5 years give a ceiling of 100 * 90 * 5 = 45000.
            Pmas = SalarioMinimo * (90) * Antiguedad
            MontoTotal = mCONCEPTOS("32").Total + mCONCEPTOS("32A").Total + mCONCEPTOS("33").Total
            MontoTotal += mCONCEPTOS("32B").Total
            Concepto1 = mCONCEPTOS("32").Total
            concepto2 = mCONCEPTOS("32A").Total
            concepto3 = mCONCEPTOS("33").Total
            Exento1 = 0
            Exento2 = 0
            Exento3 = 0
            ' Everything fits within the ceiling, so each concept is fully exempt.
            If MontoTotal <= Pmas Then
                Exento1 = Concepto1
                Exento2 = concepto2
                Exento3 = concepto3
            Else
                'EXENTOS DE CONCEPTO 1 3.55.100.00.03 indemnizacion constitucional
                If Concepto1 >= Pmas Then
                    Exento1 = Pmas
                    Pmas = 0
                Else
                    Exento1 = Concepto1
                    Pmas -= Concepto1
                    Pmas = IIf(Pmas < 0, 0, Pmas)
                End If
                'EXENTOS DE CONCEPTO 2 3.55.100.03.03  indemnizacion legal
                If concepto2 >= (Pmas) Then
                    Exento2 = Pmas
                    Pmas = 0
                Else
                    Exento2 = concepto2
                    Pmas -= concepto2
                    Pmas = IIf(Pmas < 0, 0, Pmas)
                End If
                'EXENTOS DE CONCEPTO 3 3.55.100.03.06  prima de antiguedad
                If concepto3 >= Pmas Then
                    Exento3 = Pmas
                    Pmas = 0
                Else
                    Exento3 = concepto3
                    Pmas -= concepto3
                    Pmas = IIf(Pmas < 0, 0, Pmas)
                End If
            End If
            ' EX32 holds the combined exemption of all three concepts, and each concept's Gravado
            ' is its own total less its own share.
            mCONCEPTOS("EX32").Total = Exento1
            mCONCEPTOS("EX32").Total += Exento2
            mCONCEPTOS("EX32").Total += Exento3
            mCONCEPTOS("32").Exento = Exento1
            mCONCEPTOS("32A").Exento = Exento2
            mCONCEPTOS("33").Exento = Exento3
            mCONCEPTOS("32").Gravado = mCONCEPTOS("32").Total - mCONCEPTOS("32").Exento
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
            mCONCEPTOS("33").Gravado = mCONCEPTOS("33").Total - mCONCEPTOS("33").Exento
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    'pago de la porción que exceda de 90 salarios mínimos. 
    'pago de 90 salarios mínimos, se aplicará en el siguiente orden: Prima de antigüedad, 20 días de salario por años de servicio y 90 días de salario mínimo por años de servicio.

    'PROVISION DE IMSS FINIQUITO
    Public Function c_PIMSP_PROVISION_IMSS_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Computes the employer social-security provision for the settlement days. Rates come from
        ' dbPORCIMSS, and each charge uses either the integrated wage or, above a threshold, a
        ' base built from gPARAMS02.SalarioMinimoDf. The days come from DVIG, DVAC and DPEND, less
        ' DINCAP and DAUS.
        Dim obrero, excedente, prestaciones, pensionado, invalidez, INFONAVIT, cv_obrero, obrero_ex, cv_patron, cr As Double
        Dim Riesgos As Double
        Dim RIESGO As Double
        Dim V As Double
        Dim PDias As Double
        Dim faltas As Integer
        Dim incapacidad As Integer
        Dim ENFERMEDAD As Double
        Dim CV As Double
        Dim CP As Double
        Dim PRE As Double
        Dim IVST As Double
        Dim INV As Double
        Dim PENS As Double
        Dim INF As Double
        Dim AP As Double
        Dim ifalt As Double
        Dim RIE As Double
        Dim SDINTEG As Double
        Dim CTA As Double

        Try
            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            mTRABAJADOR_ = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO
            PERIODO = mPERIODO
            Dim COLLECTION As CLS_COLLECTION_CONCEPTOS
            Dim CON As CLS_CONCEPTO
            COLLECTION = mCONCEPTOS

            'Checar SM. GDF
            RIESGO = gPARAMS02.SalarioMinimoDf
            ' sm25 and sm3 are 25 and 3 times the minimum wage held in RIESGO. They are the
            ' thresholds for the capped bases and for the excess charge.
            Dim sm25 As Double = RIESGO * 25
            Dim sm3 As Double = RIESGO * 3

            Dim EmpresaRows As DataRow()
            Dim NewExcedenteRow As DataRow
            ' The rates come from the newest row dated at or before the period's start. With no
            ' row, every rate stays 0 and the provision is zero.
            Dim TasasRows As DataRow() = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            If TasasRows.Length > 0 Then
                NewExcedenteRow = TasasRows(0)
                ' These variables first hold rates from the row and are then overwritten with
                ' amounts below. Each rate must be read before its variable is reassigned.
                cv_obrero = NewExcedenteRow.Item("cfp")
                excedente = NewExcedenteRow.Item("cpp")
                prestaciones = NewExcedenteRow.Item("pdp")
                pensionado = NewExcedenteRow.Item("crpp")
                invalidez = NewExcedenteRow.Item("ivp")
                cr = NewExcedenteRow.Item("guard")
                'Nuevos
                IVST = NewExcedenteRow.Item("ivst")
                ' retiro, cvp and APINF count as 0 when they are null; the other columns are read
                ' directly.
                PDias = IIf(Not IsDBNull(NewExcedenteRow.Item("retiro")), NewExcedenteRow.Item("retiro"), 0)
                PRE = IIf(Not IsDBNull(NewExcedenteRow.Item("cvp")), NewExcedenteRow.Item("cvp"), 0)
                'IVAS(CUOTA DEL INFONAVIT)
                INF = IIf(Not IsDBNull(NewExcedenteRow.Item("APINF")), NewExcedenteRow.Item("APINF"), 0)
            End If
            ' v counts DVIG, DVAC and DPEND. faltas holds DINCAP and incapacidad holds DAUS, and
            ' most charges use v less one or both of them.
            v = COLLECTION("DVIG").Total + COLLECTION("DVAC").Total + COLLECTION("DPEND").Total
            incapacidad = COLLECTION("DAUS").Total
            faltas = COLLECTION("DINCAP").Total


            'Comprueba si es de giro comercial el trabajador para poder aplicar la prima de prevision
            EmpresaRows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If EmpresaRows.Length > 0 Then
                Dim EmpresarRow As DataRow = EmpresaRows(0)
                RIE = EmpresarRow.Item("RIESGO_TRABAJO")
            Else
                RIE = 0
            End If

            obrero = RIESGO * (v - faltas) * (cv_obrero / 100)
            'IMSS
            If mTRABAJADOR.SueldoIntegrado > sm3 Then
                excedente = (mTRABAJADOR.SueldoIntegrado - sm3) * (v - faltas) * (excedente / 100)
            Else
                excedente = 0
            End If

            prestaciones = mTRABAJADOR.SueldoIntegrado * (v - faltas) * (prestaciones / 100)
            pensionado = mTRABAJADOR.SueldoIntegrado * (v - faltas) * (pensionado / 100)
            Riesgos = mTRABAJADOR.SueldoIntegrado * (v - (faltas + incapacidad)) * (RIE / 100)
            ' At or above sm25, the base is RIESGO * IVST instead of the integrated wage.
            If mTRABAJADOR.SueldoIntegrado >= sm25 Then
                invalidez = RIESGO * IVST * (v - (faltas + incapacidad)) * (invalidez / 100)
            Else
                invalidez = mTRABAJADOR.SueldoIntegrado * (v - (faltas + incapacidad)) * (invalidez / 100)
            End If

            ENFERMEDAD = mTRABAJADOR.SueldoIntegrado * (v - (faltas + incapacidad)) * (cr / 100)

            If mTRABAJADOR.SueldoIntegrado >= sm25 Then
                INFONAVIT = RIESGO * IVST * (v - (faltas + incapacidad)) * (PRE / 100)
                PENS = RIESGO * IVST * v * (INF / 100)
            Else
                INFONAVIT = mTRABAJADOR.SueldoIntegrado * (v - (faltas + incapacidad)) * (PRE / 100)
                PENS = mTRABAJADOR.SueldoIntegrado * v * (INF / 100)
            End If

            mCONCEPTOS("PROIV").Total = invalidez
            mCONCEPTOS("PROCV").Total = INFONAVIT
            ' PROIV and PROCV hold two of the parts on their own. PIMSP is the sum of eight parts.
            mCONCEPTOS("PIMSP").Total = obrero + excedente + prestaciones + pensionado + Riesgos + invalidez + ENFERMEDAD + INFONAVIT

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_FIN_ : " & ex.Message)
        End Try
    End Function

    'Provision de Infonavit bimestral FIN
    Public Function c_PINFP_PROVISION_INFONAVIT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes a provision of 5% of the integrated wage over v less DAUS days. Example: an
        ' integrated wage of 500 and 15 days give 500 * 15 * 0.05 = 375.
        Dim v As Double
        Dim incapacidad As Integer
        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS

        Try
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            COLLECTION = mCONCEPTOS
            v = COLLECTION("DVIG").Total + COLLECTION("DVAC").Total + COLLECTION("DPEND").Total
            incapacidad = COLLECTION("DAUS").Total
            COLLECTION("PINFP").Total = mTRABAJADOR_.SueldoIntegrado * (v - incapacidad) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_FIN_ : " & ex.Message)
        End Try
    End Function

    'Provision de SAR FIN
    Public Function c_SAR_PROVISION_SAR_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes a provision on the same base as c_PINFP_PROVISION_INFONAVIT_FIN_, at 2%.
        ' Example: 500 * 15 * 0.02 = 150.
        Dim Dias As Integer
        Dim SAR As Double
        Dim V As Double
        Dim incapacidad As Integer
        Dim DRows() As DataRow
        Dim Sql As String
        Dim totaldeducc As Double

        Try
            Dim COLLECTION As CLS_COLLECTION_CONCEPTOS
            COLLECTION = mCONCEPTOS
            V = COLLECTION("DVIG").Total + COLLECTION("DVAC").Total + COLLECTION("DPEND").Total
            incapacidad = COLLECTION("DAUS").Total
            SAR = mTRABAJADOR.SueldoIntegrado * (V - incapacidad) * (0.02)
            COLLECTION("SAR").Total = SAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_FIN_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "PRINCIPAL"

    ''' <summary>
    ''' Runs the full settlement for one worker by calling each step on the same concept collection
    ''' in a fixed order. Steps read totals that earlier steps wrote, so moving a call can change
    ''' the results.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            With Me
                ' Day counts run first, because later steps read DVIG, DVAC, DAUS and DINCAP.
                Call .c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call .c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call .c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call .c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Overtime runs here because it adds to PGR1 and EXEN before the vouchers and the
                ' tax step.
                Call .p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                Call .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Call .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Call .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                Call .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ' The exemption split needs 32, 32A, 33 and 32B to be set already, so it follows
                ' the severance and seniority steps.
                Call .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' p_44 sets EX44 and p_44A adds to it, so these two must stay in this order. Both
                ' read concept 42 from p_42_FondoAhorro just above.
                Call .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                Call .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                Call .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                Call .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                Call .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                ' PERC, EXEN and PGR1 are rebuilt after all perceptions and before the tax step
                ' reads PGR1.
                Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                ' ISPTProyectaPeriodo selects the tax method. Any value other than 1, 2 or 3 skips
                ' the tax step.
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case 1
                        Call .d_51_ISPT_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2
                        Call .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3
                        Call .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select
                Call .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                Call .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                Call .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' d_53 copies or overrides 45 after 45 was computed above.
                Call .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                Call .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Call .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .d_60_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                Call .d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' The provision steps use the day concepts set at the start of the sequence.
                Call .c_PIMSP_PROVISION_IMSS_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_PINFP_PROVISION_INFONAVIT_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_SAR_PROVISION_SAR_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PERC is computed again, DEDU after it, and then TOTA from both.
                Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With
        Catch ex As Exception
            ' Only an exception that a step does not catch itself ends up here, and it stops the
            ' remaining steps.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
