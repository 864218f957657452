' Calculates the concept amounts of a severance settlement for one worker. Each method reads and
' writes entries of a shared concept collection keyed by string codes, using their Total, Exento,
' Gravado, Cap1–Cap3 and Capturado fields. ProcesarCalculoFiniquito runs the methods in a fixed
' order: day counts first, then earnings and their exempt/taxable splits, aggregation, income tax
' chosen by a parameter, deductions, and employer provisions. Several methods add to shared totals
' such as PGR1, PGR2, EXEN and EX44 with +=, so calling a step twice or out of order changes those
' totals. Each method catches its own exceptions and shows them in a message box, so a failing
' step leaves the collection partly updated and the run goes on.
Imports System.Windows.Forms
Partial Public Class CLS_REEF_fin
    Inherits CLS_REEF

    ''' <summary>
    ''' Computes overtime for concepts 10, 11, 17 and 18 and splits each into exempt and taxable
    ''' parts. Concepts 10 and 11 are paid per hour (SueldoDiario / 8 times 2 or 3). Concepts 17 and
    ''' 18 are paid per captured day at twice the daily wage. Concepts 10, 17 and 18 share one
    ''' exempt cap, consumed in that order. Taxable parts go to PGR1, and the EX10, EX17 and EX18
    ''' totals are added to EXEN at the end.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim id As Integer
        Dim mc As CLS_COLLECTION_CONCEPTOS
        Dim SalarioMin, ExcentoDiario As Double
        Dim FactorHoras As Integer

        Try
            mc = mCONCEPTOS
            Dim trab As CLS_TRABAJADORc = mTRABAJADOR
            Dim per As CLS_PERIODO = mPERIODO

            mc("10").Total = 0
            mc("11").Total = 0
            mc("EX10").Total = 0
            ' The cap doubles once 9 or more hours are captured for concept 10. With a minimum
            ' wage of 100, 6 hours give a cap of 100*5*1 = 500, and 10 hours give 100*5*2 = 1000.
            ' The 17 and 18 branches reuse this factor.
            FactorHoras = IIf(mc("10").Cap1 < 9, 1, 2)

            'Calculo del Tiempo extra doble
            If mc("10").Capturado Then
                SalarioMin = GetSalarioMinimo_(trab, per)
                ExcentoDiario = SalarioMin * 5 * FactorHoras
                ' Example: SueldoDiario 400 and Cap1 6 hours give 400/8 = 50 per hour, times 2 =
                ' 100, times 6 = 600.
                mc("10").Total = trab.SueldoDiario / 8 * 2 * mc("10").Cap1
                ' At or below the minimum wage the whole overtime amount is exempt, nothing goes
                ' to PGR1, and Gravado ends at 0.
                If trab.SueldoDiario <= SalarioMin Then
                    mc("EX10").Total = mc("10").Total
                    mc("10").Exento = mc("10").Total
                    mc("10").Gravado = mc("10").Total - mc("10").Exento
                Else
                    ' Half of the pay is exempt when that half fits under the cap. In the example,
                    ' half of 600 is 300, which is at most 500, so EX10 = 300 and 300 is added to
                    ' PGR1. With 30 hours the total is 3000 and the cap is 1000 (factor 2); half
                    ' is 1500, which exceeds 1000, so the else branch exempts 1000 and taxes 2000.
                    If mc("10").Total / 2 <= ExcentoDiario Then
                        'EXENTO LA MITAD
                        mc("EX10").Total = mc("10").Total / 2
                        mc("PGR1").Total += mc("10").Total / 2

                        mc("10").Exento = mc("10").Total / 2
                        mc("10").Gravado = mc("10").Total - mc("10").Exento
                    Else
                        mc("EX10").Total = ExcentoDiario
                        mc("PGR1").Total += mc("10").Total - ExcentoDiario
                        mc("10").Exento = ExcentoDiario
                        mc("10").Gravado = mc("10").Total - mc("10").Exento
                    End If
                End If
            End If

            'GRAVADO DIRECTAMENTE
            If mc("11").Capturado Then
                ' Triple-time hours have no exemption. Example: 400/8*3*2 hours = 300, all added
                ' to PGR1 and to Gravado.
                mc("11").Total = trab.SueldoDiario / 8 * 3 * mc("11").Cap1
                mc("PGR1").Total += mc("11").Total
                mc("11").Exento = 0d
                mc("11").Gravado = mc("11").Total - mc("11").Exento
            End If

            ' The minimum wage and cap are recomputed with the same FactorHoras as concept 10, so
            ' 17 draws from the same cap that EX10 has already used.
            If mc("17").Capturado Then
                SalarioMin = GetSalarioMinimo_(trab, per)
                ExcentoDiario = SalarioMin * 5 * FactorHoras
                ' Cap1 counts days here, not hours. Example: wage 400 and 1 day give 400*2*1 =
                ' 800.
                mc("17").Total = trab.SueldoDiario * 2 * mc("17").Cap1

                If trab.SueldoDiario <= SalarioMin Then
                    mc("EX17").Total = mc("17").Total
                    mc("17").Exento = mc("17").Total
                    mc("17").Gravado = mc("17").Total - mc("17").Exento
                Else
                    ' The exempt room left for 17 is the cap minus EX10. Example: cap 500, EX10
                    ' 300, total 800. Then 400 + 300 = 700, which exceeds 500, so EX17 = 500 - 300
                    ' = 200 and 800 - 200 = 600 goes to PGR1.
                    If mc("17").Total / 2 + mc("EX10").Total <= ExcentoDiario Then
                        'EXENTO LA MITAD
                        mc("EX17").Total = mc("17").Total / 2
                        mc("PGR1").Total += mc("17").Total / 2
                        mc("17").Exento = mc("17").Total / 2
                        mc("17").Gravado = mc("17").Total - mc("17").Exento
                    Else
                        mc("EX17").Total = ExcentoDiario - mc("EX10").Total
                        mc("PGR1").Total += mc("17").Total - mc("EX17").Total
                        mc("17").Exento = ExcentoDiario - mc("EX10").Total
                        mc("17").Gravado = mc("17").Total - mc("17").Exento
                    End If
                End If
            End If

            If mc("18").Capturado Then
                SalarioMin = GetSalarioMinimo_(trab, per)
                ExcentoDiario = SalarioMin * 5 * FactorHoras
                mc("18").Total = trab.SueldoDiario * 2 * mc("18").Cap1

                If trab.SueldoDiario <= SalarioMin Then
                    mc("EX18").Total = mc("18").Total
                    mc("18").Exento = mc("18").Total
                    mc("18").Gravado = mc("18").Total - mc("18").Exento
                Else
                    ' Concept 18 gets what is left after both EX10 and EX17. If 10 and 17 have
                    ' already used the whole cap, EX18 becomes 0 and the full 18 total is taxable.
                    If mc("18").Total / 2 + mc("EX10").Total + mc("EX17").Total <= ExcentoDiario Then
                        'EXENTO LA MITAD
                        mc("EX18").Total = mc("18").Total / 2
                        mc("PGR1").Total += mc("18").Total / 2
                        mc("18").Exento = mc("18").Total / 2
                        mc("18").Gravado = mc("18").Total - mc("18").Exento
                    Else
                        mc("EX18").Total = ExcentoDiario - mc("EX10").Total - mc("EX17").Total
                        mc("PGR1").Total += mc("18").Total - mc("EX18").Total
                        mc("18").Exento = ExcentoDiario - mc("EX10").Total - mc("EX17").Total
                        mc("18").Gravado = mc("18").Total - mc("18").Exento
                    End If
                End If
            End If

            ' The exempt parts of all three concepts are added to, not assigned to, the overall
            ' EXEN total.
            mc("EXEN").Total += mc("EX10").Total
            mc("EXEN").Total += mc("EX17").Total
            mc("EXEN").Total += mc("EX18").Total

        Catch ex As Exception
            ' Any exception skips the remaining concepts. Totals already written stay as they are.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes proportional vacation pay (20A). A captured value is used when present. Otherwise
    ''' the code prorates the yearly vacation entitlement over the days from the last anniversary
    ''' through the termination date. The whole amount is taxable and is added to PGR1.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mc As CLS_COLLECTION_CONCEPTOS
        Dim DiasVaca, FactorVaca, ImporteVaca As Double
        Dim IMporteAniv As Date
        Dim DiasTranscurridos As Integer
        Dim VacacionesProporcion As Double
        Dim trab As CLS_TRABAJADORc = mTRABAJADOR
        mc = mCONCEPTOS
        Try
            'para el caso de la oficina,  cuando capturan ya sale la prima vacacional
            If mc("20A").Capturado Then
                ' Cap1 is read as days and multiplied by the daily wage. Cap2 is read as a ready
                ' amount and is used only when Cap1 is 0. When both are 0 the total is 0.
                If mc("20A").Cap1 <> 0d Then 'Pago
                    mc("20A").Total = mc("20A").Cap1 * trab.SueldoDiario
                ElseIf mc("20A").Cap2 <> 0d Then
                    mc("20A").Total = mc("20A").Cap2
                Else
                    mc("20A").Total = 0d
                End If
                mc("PGR1").Total += mc("20A").Total
                mc("20A").Exento = 0d
                mc("20A").Gravado = mc("20A").Total - mc("20A").Exento
            Else
                ' When the termination date falls before the anniversary that was found, the start
                ' moves back one year. This keeps the counting start on or before the termination
                ' date.
                IMporteAniv = fnUltimoAniversario(trab.FechaIngreso)

                If trab.FechaBaja < IMporteAniv Then
                    IMporteAniv = DateAdd(DateInterval.Year, -1, IMporteAniv)
                End If

                ' The +1 counts both ends. Example: anniversary March 1 and termination March 10
                ' give 10 days. An entitlement of 12 days gives 12/365*10 ≈ 0.3288 days, which at
                ' a wage of 400 is ≈ 131.51.
                DiasTranscurridos = DateDiff(DateInterval.Day, IMporteAniv, trab.FechaBaja) + 1
                DiasVaca = trab.PrestacionVacaciones / 365
                FactorVaca = DiasVaca * DiasTranscurridos


                ImporteVaca = FactorVaca * trab.SueldoDiario
                VacacionesProporcion = (ImporteVaca + mc("20A").Total) * (trab.PrestacionPrimaVacacional / 100)

                ' The computed days factor is stored in Cap1, so the concept keeps the
                ' proportional days next to the amount.
                mc("20A").Cap1 = FactorVaca
                mc("20A").Total = ImporteVaca
                mc("PGR1").Total += ImporteVaca
                mc("20A").Exento = 0d
                mc("20A").Gravado = mc("20A").Total - mc("20A").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Dispatches the vacation premium (21) either to the captured calculation or to the
    ''' proportional calculation, passing both the run's concepts and the yearly accumulations.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mc, mca As CLS_COLLECTION_CONCEPTOS
        Dim cnpt As CLS_CONCEPTO
        Dim per As CLS_PERIODO

        Try
            mc = mCONCEPTOS
            Dim trab As CLS_TRABAJADORc = mTRABAJADOR
            per = mPERIODO
            mca = mCONCEPTOSANUALES

            If mc("21").Capturado Then
                ' Cap2 is set to 25 before the captured path runs, which replaces any captured
                ' Cap2.
                mc("21").Cap2 = 25
                p_21_PRIMA_VACACIONAL_CAPTURADA_(trab, per, mc, mca)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(trab, per, mc, mca)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the year-end bonus (30). A captured value is used when present. Otherwise the
    ''' yearly entitlement is prorated over the days from January 1 of the termination year, or from
    ''' a later hire date, through termination, minus absences. The result is then split against the
    ''' yearly exempt allowance of 30 minimum wages, less what EX30 has already accumulated this
    ''' year. The taxable excess is added to PGR2.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mc As CLS_COLLECTION_CONCEPTOS
        Dim AguinaldoDiasTranscurridos, DiasTranscurridos As Integer
        Dim dtAusetnismos As DataTable
        Dim AguinaldoDias As Double
        Dim FechaIni As Date
        Dim iDiasAusentes As Integer
        Dim per As CLS_PERIODO
        Dim AguinaldoImporte As Double
        Dim rows() As DataRow
        Dim sFilter As String
        Dim trab As CLS_TRABAJADOR
        Dim SalarioMinimoEq As Double
        Try
            mc = mCONCEPTOS
            trab = mTRABAJADOR
            per = mPERIODO

            If mc("30").Capturado Then 'SE CAPTURO
                ' Cap1 is taken as the total amount directly, with no multiplication by the wage.
                ' Cap2 is used only when Cap1 is 0.
                If mc("30").Cap1 <> 0d Then 'SE CAPTURO UN COEFICIENTE DIRECTAMENTE
                    mc("30").Total = mc("30").Cap1
                ElseIf mc("30").Cap2 <> 0d Then 'SE CAPTURO UN IMPORTE DIRECTAMENTE
                    mc("30").Total = mc("30").Cap2
                Else 'NO SE CAPTURO NADA SE PONE EL TOTAL EN 0
                    mc("30").Total = 0
                End If
            Else
                ' The year comes from the termination date, not from the period. Day and month are
                ' both 01, so the parse does not depend on the culture's date order.
                FechaIni = CDate("01/01/" & trab.FechaBaja.Year.ToString)
                ' A worker hired during the termination year is counted from the hire date.
                If trab.FechaIngreso >= FechaIni Then
                    FechaIni = trab.FechaIngreso
                End If
                dtAusetnismos = trab.GetAusentismos
                If Not dtAusetnismos Is Nothing Then
                    ' DataTable filter expressions need dates as #MM/dd/yyyy# literals. Each
                    ' matching row counts as one absent day of type F, P, X or S within the
                    ' counting window.
                    sFilter = "(fecha_ausentismo>=#" & Format(FechaIni, "MM/dd/yyyy") &
                   "#) AND (fecha_ausentismo<=#" & Format(trab.FechaBaja, "MM/dd/yyyy") &
                   "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                    rows = dtAusetnismos.Select(sFilter)
                    iDiasAusentes = rows.Length
                End If

                ' Example: start January 1 and termination March 31 of a non-leap year give
                ' DateDiff 89. Subtracting 4 absences gives 85, and the +1 below gives 86 days.
                DiasTranscurridos = DateDiff(DateInterval.Day, FechaIni, trab.FechaBaja)
                DiasTranscurridos -= iDiasAusentes

                ' If termination is before the counting start, the day count is forced to 0,
                ' whatever the absences were.
                If trab.FechaBaja >= FechaIni Then
                    DiasTranscurridos += 1
                Else
                    DiasTranscurridos = 0
                End If

                ' Example: an entitlement of 15 days gives 15/365*86 ≈ 3.534 days in Cap1. At a
                ' wage of 400 that is ≈ 1413.70 as the total.
                AguinaldoDias = trab.PrestacionAguinaldo / 365
                AguinaldoDiasTranscurridos = DiasTranscurridos
                AguinaldoImporte = AguinaldoDias * AguinaldoDiasTranscurridos * trab.SueldoDiario
                mc("30").Cap1 = AguinaldoDias * AguinaldoDiasTranscurridos
                mc("30").Total = AguinaldoImporte
            End If

            'VERIFICA SI EXISTE TOPE EXENTO PARA EL AGUINALDO
            SalarioMinimoEq = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            SalarioMinimoEq -= mANUALES("EX30").AcumuladoAnual
            ' Once the year's allowance is used up, the room floors at 0 and the whole bonus
            ' becomes taxable.
            SalarioMinimoEq = IIf(SalarioMinimoEq < 0, 0, SalarioMinimoEq)

            ' Example: with room 2000, a total of 1413.70 is fully exempt. A total of 2500 exempts
            ' 2000 and adds 500 to PGR2. EX30 is not added to EXEN here.
            If mc("30").Total > SalarioMinimoEq Then
                mc("EX30").Total = SalarioMinimoEq
                mc("PGR2").Total += mc("30").Total - mc("EX30").Total
                mc("30").Exento = SalarioMinimoEq
                mc("30").Gravado = mc("30").Total - mc("30").Exento
            Else
                mc("EX30").Total = mc("30").Total
                mc("PGR2").Total += mc("30").Total - mc("EX30").Total
                mc("30").Exento = mc("30").Total
                mc("30").Gravado = mc("30").Total - mc("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes the indemnity (32). Captured values give Cap1 days times the daily wage, or else
    ''' the Cap2 or Cap3 amount. Otherwise the code uses the first non-zero settlement field, in
    ''' this order: AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias, AntiguedadDias. No
    ''' exempt split happens here; c_EXENTOS_INDEMNIZACION_ does it later.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim c As CLS_CONCEPTO

        Try

            c = mCONCEPTOS("32")

            If c.Capturado Then
                If c.Cap1 <> 0d Then
                    c.Total = c.Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If c.Cap2 <> 0d Then
                        c.Total = c.Cap2
                    Else
                        If c.Cap3 <> 0 Then
                            c.Total = c.Cap3
                        Else
                            c.Total = 0
                        End If
                    End If
                End If
            Else
                If mFINIQUITO.AntiguedadMonto <> 0d Then
                    ' An amount-based indemnity stores the equivalent days in Cap1. Example: 12000
                    ' at a wage of 400 gives 30.
                    c.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    c.Total = mFINIQUITO.AntiguedadMonto
                Else
                    If mFINIQUITO.IndemnizacionMeses <> 0d Then
                        ' Months are converted at 30 days each. Example: 3 months gives Cap1 90
                        ' and, at a wage of 400, a total of 36000.
                        c.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        c.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    Else
                        If mFINIQUITO.IndeminizacionDias <> 0d Then
                            c.Cap1 = mFINIQUITO.IndeminizacionDias
                            c.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        Else
                            ' When all four settlement fields are 0, Total and Cap1 keep whatever
                            ' they held before.
                            If mFINIQUITO.AntiguedadDias <> 0d Then
                                c.Cap1 = mFINIQUITO.AntiguedadDias
                                c.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the seniority premium (33). The daily base is capped at twice the minimum wage. A
    ''' captured Cap1 is read as days; otherwise Cap2 is a ready amount. Without capture, the
    ''' settlement's PrimaAntiguedad days are multiplied by the worker's Antiguedad and by the
    ''' capped base.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim SalarioMinimoEq As Double
        Try

            SalarioMinimoEq = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            If mCONCEPTOS("33").Capturado Then
                If mCONCEPTOS("33").Cap1 <> 0d Then
                    ' The cap applies only when the wage is strictly above twice the minimum. A
                    ' wage exactly equal to it yields the same base either way.
                    If mTRABAJADOR.SueldoDiario > SalarioMinimoEq * 2 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (SalarioMinimoEq * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If mCONCEPTOS("33").Cap2 <> 0d Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                    Else
                        mCONCEPTOS("33").Total = 0
                    End If
                End If
            Else
                If mTRABAJADOR.SueldoDiario > SalarioMinimoEq * 2 Then
                    mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad 'Numero de dias
                    ' Example: minimum wage 100 gives a base cap of 200. A wage of 400 is
                    ' therefore paid at 200. PrimaAntiguedad 12 and Antiguedad 5.5 give 200*12*5.5
                    ' = 13200.
                    mCONCEPTOS("33").Total = (SalarioMinimoEq * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad 'Numero de dias
                    mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_fin.p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays out the worker's savings fund (44) as a fully exempt amount and assigns EX44, which
    ''' p_44A then adds to. Captured values take Cap1, then Cap2, then Cap3. Otherwise the amount is
    ''' the stored balance 54 plus this run's concept 42.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                      ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        Dim c As CLS_CONCEPTO
        Try

            c = mCONCEPTOS("44")

            If c.Capturado Then
                If c.Cap1 <> 0d Then 'Pago
                    c.Total = c.Cap1
                Else
                    If c.Cap2 <> 0d Then
                        c.Total = c.Cap2
                    Else
                        If c.Cap3 <> 0 Then
                            c.Total = c.Cap3
                        Else
                            c.Total = 0
                        End If
                    End If
                End If
                c.Exento = c.Total
                mCONCEPTOS("EX44").Total = c.Exento
            Else
                ' Without a balance record, Total and Exento are not reset, so concept 42 is added
                ' on top of their previous values.
                If Not mSALDOS("54") Is Nothing Then
                    c.Total = mSALDOS("54").Saldo
                    c.Exento = mSALDOS("54").Saldo
                End If
                c.Total += mCONCEPTOS("42").Total
                c.Exento += mCONCEPTOS("42").Total
                ' EX44 is assigned here. This gives p_44A a fresh starting value to add to.
                mCONCEPTOS("EX44").Total = c.Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out the company's savings fund contribution (44A) as a fully exempt amount and adds it
    ''' to EX44. The rules match p_44, except that the balance comes from record 54A.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim c As CLS_CONCEPTO
        Try

            c = mCONCEPTOS("44A")

            If c.Capturado Then
                If c.Cap1 <> 0d Then
                    c.Total = c.Cap1
                Else
                    If c.Cap2 <> 0d Then
                        c.Total = c.Cap2
                    Else
                        If c.Cap3 <> 0 Then
                            c.Total = c.Cap3
                        Else
                            c.Total = 0
                        End If
                    End If
                End If
                c.Exento = c.Total
                ' In the captured branch EX44 is added to, so it keeps what p_44 left
                ' there.
                mCONCEPTOS("EX44").Total += c.Exento
            Else
                ' As in p_44, a missing 54A balance leaves the previous Total and Exento in place
                ' before concept 42 is added.
                If Not mSALDOS("54A") Is Nothing Then
                    c.Total = mSALDOS("54A").Saldo
                    c.Exento = mSALDOS("54A").Saldo
                End If
                ' Concept 42's total is added here as well, so it is counted in both 44 and 44A
                ' and twice in EX44.
                c.Total += mCONCEPTOS("42").Total
                c.Exento += mCONCEPTOS("42").Total
                mCONCEPTOS("EX44").Total += c.Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes grocery vouchers (45) and mirrors them into concept 49. The method does nothing
    ''' unless there are worked days (DVIG above 0) or 45 is captured. Without capture, an amount is
    ''' calculated only for a month-end period; otherwise it is 0. The amount is capped at IE,
    ''' rounded to whole units, and split so that up to IE is exempt (EX49 and EXEN) and the rest is
    ''' taxable (PGR1).
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mc As CLS_COLLECTION_CONCEPTOS
        Dim DiasPagadosMES As Integer
        Dim TotalValesAcumuladoMes As Double
        Dim DiasPagadosAcumuladosMES As Integer
        Dim TopeExento, SalarioMinimoEq As Double
        Dim PorcentValesDe, IE, ImporteValesDespensa As Double
        Dim per As CLS_PERIODO
        Dim trab As CLS_TRABAJADORc

        Try
            per = mPERIODO
            trab = mTRABAJADOR
            mc = mCONCEPTOS

            If mc("DVIG").Total > 0 Or mc("45").Capturado Then
                DiasPagadosMES = mc("DVIG").Total + mc("DVAC").Total
                ' Monthly accumulations from earlier runs are added to this run's days and
                ' earnings, so the voucher covers the whole month.
                DiasPagadosAcumuladosMES = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual
                TotalValesAcumuladoMes = mANUALES("01").AcumuladoMensual + mANUALES("05").AcumuladoMensual + mANUALES("20").AcumuladoMensual
                ' When the hire date falls inside this period, earlier monthly accumulations are
                ' ignored and only this run counts.
                If trab.FechaIngreso >= per.FechaInicial And trab.FechaIngreso <= per.FechaFinal Then
                    DiasPagadosAcumuladosMES = 0
                    TotalValesAcumuladoMes = 0d
                End If

                SalarioMinimoEq = GetSalarioMinimo_(trab, per)
                ' Math.Round without a mode rounds halves to even. Example: a minimum wage of
                ' 100.3 gives 1524.56, which rounds to 1525.
                IE = SalarioMinimoEq * 15.2
                IE = System.Math.Round(IE, 0)
                ImporteValesDespensa = 0d

                If per.IsMesFin Or mc("45").Capturado Then
                    If mc("45").Capturado Then
                        If mc("45").Cap1 <> 0d Then
                            ImporteValesDespensa = mc("45").Cap1
                        Else
                            ImporteValesDespensa = 0d
                        End If
                    Else
                        ' Workers whose type starts with "S" get 10 minimum-wage days per 30 paid
                        ' days. Example: minimum wage 100 and 15 + 10 paid days give 100*10/30*25
                        ' ≈ 833.33.
                        If Mid(trab.TipoTrabajador.Trim, 1, 1) = "S" Then
                            PorcentValesDe = gPARAMS02.ValesDespensaSp
                            ImporteValesDespensa = SalarioMinimoEq * 10 / 30 * (DiasPagadosMES + DiasPagadosAcumuladosMES)
                        Else
                            PorcentValesDe = gPARAMS02.ValesDespensaCp
                            ' Other workers get a share of the month's earnings 01, 05 and 20. The
                            ' parameter is multiplied directly, with no division by 100.
                            ImporteValesDespensa = (mc("01").Total + mc("05").Total + mc("20").Total + TotalValesAcumuladoMes) * PorcentValesDe
                        End If
                        If ImporteValesDespensa > IE Then
                            ImporteValesDespensa = IE
                        End If
                        ' Rounding goes up only when the fraction is above 0.5. So 833.51 becomes
                        ' 834, while 833.50 and 833.33 both become 833.
                        If (ImporteValesDespensa - Decimal.Truncate(ImporteValesDespensa)) > 0.5 Then
                            ImporteValesDespensa = Decimal.Truncate(ImporteValesDespensa) + 1
                        Else
                            ImporteValesDespensa = Decimal.Truncate(ImporteValesDespensa)
                        End If
                    End If
                End If
                mc("45").Total = ImporteValesDespensa
                ' A captured Cap1 skips the IE cap above but not this split. Example: captured
                ' 2000 with IE 1520 gives exempt 1520, and 480 is added to PGR1.
                TopeExento = IIf(mc("45").Total <= IE, mc("45").Total, IE)
                mc("EX49").Total = TopeExento
                mc("EXEN").Total += mc("EX49").Total
                mc("PGR1").Total += mc("45").Total - mc("EX49").Total

                ' Concept 49 repeats the voucher amount with its exempt and taxable parts.
                mc("49").Total = mc("45").Total
                mc("49").Exento = TopeExento
                mc("49").Gravado = mc("49").Total - mc("49").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_ (" & trab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the savings-box payout (49Y). Captured values take Cap1, then Cap2, then Cap3.
    ''' Otherwise the stored balance 64 is used, and a missing record leaves Total unchanged. No
    ''' exempt split or taxable total is touched here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        Dim mc As CLS_COLLECTION_CONCEPTOS
        Dim cpto49Y As CLS_CONCEPTO
        Try
            cpto49Y = mCONCEPTOS("49Y")
            mc = mCONCEPTOS

            If cpto49Y.Capturado Then
                If cpto49Y.Cap1 <> 0d Then
                    cpto49Y.Total = cpto49Y.Cap1
                Else
                    If cpto49Y.Cap2 <> 0d Then
                        cpto49Y.Total = cpto49Y.Cap2
                    Else
                        If cpto49Y.Cap3 <> 0 Then
                            cpto49Y.Total = cpto49Y.Cap3
                        Else
                            cpto49Y.Total = 0
                        End If
                    End If
                End If
            Else
                If Not mSALDOS("64") Is Nothing Then
                    cpto49Y.Total = mSALDOS("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the savings-box interest (49Z) from Cap1, then Cap2, then Cap3, but only when captured.
    ''' Without capture the concept is left as it was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        Dim mc As CLS_COLLECTION_CONCEPTOS
        Dim cpto49z As CLS_CONCEPTO
        Try
            cpto49z = mCONCEPTOS("49Z")
            mc = mCONCEPTOS

            If cpto49z.Capturado Then
                If cpto49z.Cap1 <> 0d Then
                    cpto49z.Total = cpto49z.Cap1
                Else
                    If cpto49z.Cap2 <> 0d Then
                        cpto49z.Total = cpto49z.Cap2
                    Else
                        If cpto49z.Cap3 <> 0 Then
                            cpto49z.Total = cpto49z.Cap3
                        Else
                            cpto49z.Total = 0
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes income tax for the settlement by projecting to a monthly base. The run's taxable
    ''' income per paid day is scaled to DiasProyecta days and looked up in the tax tables, and the
    ''' result is prorated back to the paid days. With no paid days, the month's accumulated taxable
    ''' income is used instead, and tax and credit already recorded this month are subtracted. Tax
    ''' minus credit goes to 51 when positive or to 51A when not.
    ''' </summary>
    Public Overridable Function d_51_ISPT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mca As CLS_COLLECTION_CONCEPTOS
        Dim _IspToStudy As Double
        Dim mc As CLS_COLLECTION_CONCEPTOS
        Dim MontoSubs, _SubsidyAmount, MontoIsr As Double
        Dim DiasNomina, TotalDiasNomina, DiasAcum, DiasADepositar As Double
        Dim dtTablaSubEmp As DataTable
        Dim SubAplicar, TotalIsptFin, LimiteInferior, TotalIsp As Double
        Dim TablaISSPT_113, TablaISSPT_114, TablaISSPT_115 As CLS_TABLAS_IMPUESTOS
        Dim per As CLS_PERIODO
        Dim TaxExcedesSuperiorLimit, CuotaFija, TaxExtra, SubCreditoEmpleo, _LimiteInfTax As Double
        Dim Trab As CLS_TRABAJADORc

        Try

            Trab = mTRABAJADOR
            mc = mCONCEPTOS
            per = mPERIODO
            mca = mANUALES
            DiasADepositar = gPARAMS02.DiasProyecta
            ' Paid days combine worked, vacation and pending days from this run. DiasAcum and
            ' TotalDiasNomina are computed but not used below.
            DiasNomina = mc("DVIG").Total + mc("DVAC").Total + mc("DPEND").Total
            DiasAcum = mca("DVIG").AcumuladoMensual + mca("DVAC").AcumuladoMensual + mca("DPEND").AcumuladoMensual
            TotalDiasNomina = DiasNomina + DiasAcum


            If DiasNomina > 0 Then
                ' Example: PGR1 6000 over 15 paid days with DiasProyecta 30 gives a projected base
                ' of 6000/15*30 = 12000.
                _IspToStudy = (mc("PGR1").Total / DiasNomina) * DiasADepositar ''' TOTAL PERCEPCIONES GRAVADAS / DIAS TOTAL DE BASE DIVIDIDO EL FACTOR DE DIAS DE BASE (SEMANA.MES,Q)
            Else
                ' With no paid days the base is the whole month's taxable income, earlier runs
                ' plus this one, and is not projected.
                _IspToStudy = mca("PGR1").AcumuladoMensual + mc("PGR1").Total
            End If

            'para sacar el ispt de esa tabla
            'de acuerdo a la configuracion si en este momento se esta calculando part time o no
            'de acuerdo a los dias

            TablaISSPT_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(_IspToStudy)
            TablaISSPT_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(_IspToStudy)
            TablaISSPT_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(_IspToStudy)

            ' _SubsidyAmount holds table 113's CuotaFija, and Excedente is a percentage, so it is
            ' divided by 100.
            LimiteInferior = TablaISSPT_113.LimiteInferior
            _SubsidyAmount = TablaISSPT_113.CuotaFija
            TaxExcedesSuperiorLimit = TablaISSPT_113.Excedente / 100

            '''obtener el ispt OBTIENE EL ISPT DE ACUERDO A LA MENSUALIDAD
            SubAplicar = (_IspToStudy - LimiteInferior) * TaxExcedesSuperiorLimit + _SubsidyAmount

            'y aquí prorratea el impuesto
            If DiasNomina > 0 Then
                ' The projected tax is scaled back to the paid days. In the example 1400/30*15 =
                ' 700. With no paid days, the month's tax less the IMP1 already accumulated
                ' becomes this run's tax.
                mc("IMP1").Total = (SubAplicar / DiasADepositar) * DiasNomina
            Else
                mc("IMP1").Total = SubAplicar - mca("IMP1").AcumuladoMensual
            End If


            '''Aqui sacan el subsidio de empleo  es el de 115

            mc("SUBS").Total = 0
            ' The credit comes from table 115's CuotaFija for the same projected base and is
            ' prorated in the same way as the tax.
            MontoSubs = TablaISSPT_115.CuotaFija

            '''aqui prorratean el subsidio de empleo
            If DiasNomina > 0 Then
                mc("CRED").Total = (MontoSubs / DiasADepositar) * DiasNomina
            Else
                mc("CRED").Total = MontoSubs - mca("CRED").AcumuladoMensual
            End If

            ' Y AHORA SI EL ISPT = Isp- CREDITO
            '*****************************************************************
            '****************ASIGNAMIENTO DEL IMPUESTO*************************
            '*****************************************************************

            TotalIsptFin = mc("IMP1").Total - mc("CRED").Total

            'si resulta un total positivo 
            If TotalIsptFin > 0 Then
                'A PAGAR
                mc("51").Total = TotalIsptFin
                ' A positive net goes entirely to 51, and 51A is cleared. Example: IMP1 700 and
                ' CRED 200 give 51 = 500.
                mc("51A").Total = 0
            Else 'SI ES NEGATIVO.. Nos Pagan. Por ello se almacena en el concepto del impuesto pagado
                mc("51").Total = 0
                ' A zero or negative net is kept in 51A with its sign, and 51 is cleared.
                mc("51A").Total = TotalIsptFin
                ' With no paid days, a negative balance is not carried. 51A is zeroed and CRED is
                ' lowered to IMP1, so tax and credit cancel.
                If DiasNomina <= 0 Then 'Esto solo se hace cuando No hay dias y por lo tanto no hay sueldo o prima vacacional,etc
                    'Saldo favor
                    mc("51A").Total = 0
                    mc("CRED").Total = mc("IMP1").Total
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_FIN_ (" & Trab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the voucher deduction (53). A captured non-zero Cap1 sets both 53 and 45. Captured with
    ''' Cap1 0 leaves both as they were. Without capture, 53 copies 45. Changing 45 here does not
    ''' redo EX49, 49 or PGR1, which p_45 has already set.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mc As CLS_COLLECTION_CONCEPTOS

        Try
            mc = mCONCEPTOS

            If mc("53").Capturado Then
                If mc("53").Cap1 <> 0d Then
                    mc("53").Total = mc("53").Cap1
                    mc("45").Total = mc("53").Cap1
                End If
            Else
                mc("53").Total = mc("45").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the worker savings-fund refund deduction (54B) from Cap1, then Cap2, then Cap3, only
    ''' when captured. Without capture the concept is left unchanged.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        'disminuye el saldo
        Dim mc As CLS_COLLECTION_CONCEPTOS
        Dim cnp As CLS_CONCEPTO
        Dim FA As Double

        Try
            FA = mANUALES("54B").AcumuladoAnual
            cnp = mCONCEPTOS("54B")
            mc = mCONCEPTOS

            If cnp.Capturado Then
                If cnp.Cap1 <> 0d Then
                    cnp.Total = cnp.Cap1
                Else
                    If cnp.Cap2 <> 0d Then
                        cnp.Total = cnp.Cap2
                    Else
                        If cnp.Cap3 <> 0 Then
                            cnp.Total = cnp.Cap3
                        Else
                            cnp.Total = 0
                        End If
                    End If
                End If
            Else

            End If

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets worked days (DVIG). A non-zero Cap1 or the captured flag makes Cap1 the value.
    ''' Otherwise the value is the worker's DiasTrabajados minus vacation days plus rest days,
    ''' floored at 0. ProcesarCalculoFiniquito calls it after c_DAUS_DiasAusentismos_FIN, so this
    ''' assignment replaces the DVIG that method reduced by absences.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN2(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mc As CLS_COLLECTION_CONCEPTOS
        Dim DiasDelPeriodo As Integer = 0
        Dim per As CLS_PERIODO
        Dim trab As CLS_TRABAJADORc




        Try
            trab = mTRABAJADOR
            per = mPERIODO
            mc = mCONCEPTOS
            'quitar las vacaciones, incapaciddes y descansos al total de dias

            If mc("DVIG").Cap1 <> 0d Or mc("DVIG").Capturado Then
                ' A non-zero Cap1 counts as captured even when Capturado is false.
                mc("DVIG").Total = mc("DVIG").Cap1
            Else
                ' Example: DiasTrabajados 20, DVAC 5 and DDESC 2 give 17.
                mc("DVIG").Total = trab.DiasTrabajados _
                                                    - mc("DVAC").Total + mc("DDESC").Total
            End If

            If mc("DVIG").Total < 0 Then mc("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & trab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Another rule for worked days, which ProcesarCalculoFiniquito does not call; it uses the FIN2
    ''' variant. When PagoConfianza is set, the worker type is not "SA", and the period is a month
    ''' end of at least 15 days, worked days above 15 are limited to 15 before vacation days are
    ''' subtracted.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mc As CLS_COLLECTION_CONCEPTOS
        Dim DiasDelPeriodo As Integer = 0
        Dim per As CLS_PERIODO
        Dim trab As CLS_TRABAJADORc

        Try
            trab = mTRABAJADOR
            per = mPERIODO
            mc = mCONCEPTOS

            If mc("DVIG").Cap1 <> 0d Or mc("DVIG").Capturado Then
                mc("DVIG").Total = mc("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then
                    If trab.TipoTrabajador.Trim <> "SA" And per.IsMesFin Then
                        ' Example: a 31-day month-end period, DiasTrabajados 28 and DVAC 3 give 15
                        ' - 3 = 12. DiasTrabajados of exactly 15 takes the else branch and gives
                        ' 15 - 3 = 12 as well.
                        If per.Dias >= 15 And trab.DiasTrabajados > 15 Then
                            mc("DVIG").Total = 15 _
                                                        - mc("DVAC").Total
                        Else
                            mc("DVIG").Total = trab.DiasTrabajados _
                                                        - mc("DVAC").Total
                        End If
                    Else
                        mc("DVIG").Total = trab.DiasTrabajados _
                                                    - mc("DVAC").Total
                    End If
                Else
                    mc("DVIG").Total = trab.DiasTrabajados _
                                                    - mc("DVAC").Total
                End If
            End If

            If mc("DVIG").Total < 0 Then mc("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & trab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence days (DAUS) of types F, O, P, R, S and PE in the period window and subtracts
    ''' them from DVIG, floored at 0. Only the calculated branch touches DVIG; a captured Cap1 just
    ''' sets DAUS.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mc As CLS_COLLECTION_CONCEPTOS
        Dim dtAusetnismos As DataTable
        Dim FechaFin, FechaIni As Date
        Dim NumeroDiasAusentismosMES As Integer
        Dim per As CLS_PERIODO
        Dim rows() As DataRow
        Dim sFilter As String
        Dim trab As CLS_TRABAJADORc

        Try

            trab = mTRABAJADOR
            mc = mCONCEPTOS
            per = mPERIODO

            ' DAUS starts at 0 on every call, so repeated runs do not build on an earlier count.
            mc("DAUS").Total = 0d


            If mc("DAUS").Capturado Then
                mc("DAUS").Total = mc("DAUS").Cap1
            Else
                ' Parameter "A" switches the window to the period's cut-off dates instead of its
                ' start and end dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaIni = per.FechaCorteInicial
                    FechaFin = per.FechaCorteFinal
                Else
                    FechaIni = per.FechaInicial
                    FechaFin = per.FechaFinal
                End If
                ' If the worker's last movement falls inside the window, counting starts there, so
                ' absences before that movement are left out.
                If trab.FechaUltimoMov >= FechaIni _
                    And trab.FechaUltimoMov <= FechaFin Then
                    FechaIni = trab.FechaUltimoMov
                End If
                dtAusetnismos = trab.GetAusentismos
                If Not dtAusetnismos Is Nothing Then
                    sFilter = "(fecha_ausentismo>=#" & Format(FechaIni, "MM/dd/yyyy") &
                         "#) AND (fecha_ausentismo<=#" & Format(FechaFin, "MM/dd/yyyy") &
                         "#) AND (tipo_ausentismo IN ('F','O','P','R','S','PE'))"
                    ' Each matching row counts as one day. When the worker has no absence table,
                    ' the count stays 0.
                    rows = dtAusetnismos.Select(sFilter)
                    NumeroDiasAusentismosMES = rows.Length
                End If

                mc("DAUS").Total = NumeroDiasAusentismosMES
                mc("DVIG").Total -= mc("DAUS").Total
                If mc("DVIG").Total < 0 Then mc("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts incapacity days (type I) with the same window rules as c_DAUS_DiasAusentismos_FIN and
    ''' stores them in DINCAP. DVIG is not changed. The IMSS provision later subtracts these days
    ''' from its bases.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mc As CLS_COLLECTION_CONCEPTOS
        Dim dtAusetnismos As DataTable
        Dim FechaFin, FechaIni As Date
        Dim NumeroDiasIncapacidadEGMES, NumeroDiasIncapacidadEMES, NumeroDiasIncapacidadGMES As Integer
        Dim per As CLS_PERIODO
        Dim rows() As DataRow
        Dim sFilter As String
        Dim trab As CLS_TRABAJADORc
        Try


            trab = mTRABAJADOR
            mc = mCONCEPTOS
            per = mPERIODO
            NumeroDiasIncapacidadEMES = 0
            NumeroDiasIncapacidadGMES = 0
            NumeroDiasIncapacidadEGMES = 0

            If mc("DINCAP").Capturado Then
                mc("DINCAP").Total = mc("DINCAP").Cap1
            Else

                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaIni = per.FechaCorteInicial
                    FechaFin = per.FechaCorteFinal
                Else
                    FechaIni = per.FechaInicial
                    FechaFin = per.FechaFinal
                End If
                If trab.FechaUltimoMov >= FechaIni _
                    And trab.FechaUltimoMov <= FechaFin Then
                    FechaIni = trab.FechaUltimoMov
                End If

                dtAusetnismos = trab.GetAusentismos
                'obtener dias de incapacidades
                If Not dtAusetnismos Is Nothing Then
                    sFilter = "(fecha_ausentismo>=#" & Format(FechaIni, "MM/dd/yyyy") &
                         "#) AND (fecha_ausentismo<=#" & Format(FechaFin, "MM/dd/yyyy") &
                         "#) AND (tipo_ausentismo IN ('I'))"
                    rows = dtAusetnismos.Select(sFilter)
                    NumeroDiasIncapacidadEGMES = rows.Length
                End If
                mc("DINCAP").Total = NumeroDiasIncapacidadEGMES
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds the net pay (PERC - DEDU) to whole units and keeps the totals consistent. The removed
    ''' fraction is stored in REDO and added to DEDU, so PERC minus DEDU equals the rounded net.
    ''' Example: PERC 10000.40 and DEDU 2000 give 8000.40, which becomes TOTA 8000, REDO 0.40 and
    ''' DEDU 2000.40. For a net of 7999.60, REDO is -0.40 and DEDU goes down. Math.Round rounds
    ''' halves to even, so 8000.50 becomes 8000.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mc As CLS_COLLECTION_CONCEPTOS
        Dim ValorRedondeo As Double
        Dim TOTAL As Double

        Try

            mc = mCONCEPTOS
            mc("TOTA").Total = mc("PERC").Total - mc("DEDU").Total
            TOTAL = System.Math.Round(mc("TOTA").Total, 0)
            ValorRedondeo = mc("TOTA").Total - TOTAL
            ValorRedondeo = System.Math.Round(ValorRedondeo, 2)
            mc("REDO").Total = ValorRedondeo
            mc("TOTA").Total = TOTAL
            mc("DEDU").Total += mc("REDO").Total

        Catch ex As Exception

            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits the separation payments 32, 32A and 33 into exempt and taxable parts under one cap of
    ''' 90 minimum wages per year of service. The cap is consumed in the order 32, 32A, 33. It must
    ''' run after the totals of those three concepts are final.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C33, C32A, C32, Ex33, Ex32A, Ex32 As Double
        Dim AnosDeSueldo As Integer
        Dim SDMF, SD90, TotalIndemn As Double
        Try
            ' Antiguedad is rounded with round-half-to-even, so 2.5 years counts as 2 and 5.4 as
            ' 5.
            AnosDeSueldo = System.Math.Round(mTRABAJADOR.Antiguedad, 0)
            SDMF = gPARAMS02.SalarioMinimoDf
            SD90 = SDMF * 90 * AnosDeSueldo


            TotalIndemn = mCONCEPTOS("32").Total + mCONCEPTOS("32A").Total + mCONCEPTOS("33").Total
            C32 = mCONCEPTOS("32").Total
            C32A = mCONCEPTOS("32A").Total
            C33 = mCONCEPTOS("33").Total

            Ex32 = 0
            Ex32A = 0
            Ex33 = 0

            If TotalIndemn > 0 Then
                ' Example: minimum wage 100 and 5 years give a cap of 45000. If 32 = 40000, 32A =
                ' 3000 and 33 = 10000, the total 53000 exceeds the cap. Then Ex32 = 40000, Ex32A =
                ' 3000 and Ex33 = 2000, so 8000 of concept 33 is taxable.
                If TotalIndemn <= SD90 Then
                    Ex32 = C32
                    Ex32A = C32A
                    Ex33 = C33
                Else
                    ' When 32 alone reaches the cap, all of 32A and 33 is taxable.
                    If C32 >= SD90 Then
                        Ex32 = SD90
                    Else
                        Ex32 = C32
                        If C32A >= SD90 - Ex32 Then
                            Ex32A = SD90 - Ex32
                        Else
                            Ex32A = C32A
                            If C33 >= SD90 - Ex32 - Ex32A Then
                                Ex33 = SD90 - Ex32 - Ex32A
                            Else
                                Ex33 = C33
                            End If
                        End If
                    End If
                End If
            Else
                Ex32 = 0
                Ex32A = 0
                Ex33 = 0
            End If
            mCONCEPTOS("EX32").Total = Ex32
            mCONCEPTOS("EX32A").Total = Ex32A
            mCONCEPTOS("EX33").Total = Ex33
            mCONCEPTOS("32").Exento = Ex32
            mCONCEPTOS("32A").Exento = Ex32A
            mCONCEPTOS("33").Exento = Ex33
            ' Gravado is the remainder of each total. None of these amounts are added to EXEN or
            ' PGR here.
            mCONCEPTOS("32").Gravado = mCONCEPTOS("32").Total - mCONCEPTOS("32").Exento
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
            mCONCEPTOS("33").Gravado = mCONCEPTOS("33").Total - mCONCEPTOS("33").Exento
        Catch GEX As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & GEX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Estimates the employer's IMSS contributions from the rate row in effect at the period start
    ''' and the worker's risk rate. Fixed and excess-quota parts discount incapacity days. Risk,
    ''' disability, childcare and retirement parts also discount absence days. Disability and
    ''' retirement use a capped base once the integrated wage reaches 25 minimum wages. PROIV and
    ''' PROCV get their own parts, and PIMSP gets the sum.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DiasIncapacidad para no superar el SD3SMDF dividido entre los quincenas que se trabajan
        '30 dias / 15 dias promedio = 2 quincenas mensuales
        'calculos del empleador
        Dim mc As CLS_COLLECTION_CONCEPTOS
        Dim p As CLS_PERIODO
        Dim PIMSS8, APINFO, PIMSS_AP, PIMSS1, AP_PV As Double
        Dim DiasAusentismoMES, DiasIncapacidadMES As Integer
        Dim DiasNomina, PIMSS2, prc1, prc2, prc42, PIMSS41, prcGuar, PIMSS5, prc4, PIMSS4, prc41, PIMSSXT As Double
        Dim porcentajes_pimss As DataRow()
        Dim PIMSS9, RYV As Double
        Dim dj As DataRow
        Dim IMSSApretiroAsumIMSS, SalarioMinimoDf, PrcCsarDiv, SD3SMDF, CSYSFM3 As Double
        Try

            mc = mCONCEPTOS
            p = mPERIODO
            SalarioMinimoDf = gPARAMS02.SalarioMinimoDf
            ' SD3SMDF is 25 minimum wages and marks where the capped base starts. CSYSFM3 is 3
            ' minimum wages, the threshold for the excess quota.
            SD3SMDF = SalarioMinimoDf * 25
            CSYSFM3 = SalarioMinimoDf * 3

            ' Takes the most recent rate row not later than the period's start. If there is none,
            ' every rate stays 0.
            porcentajes_pimss = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            If porcentajes_pimss.Length > 0 Then
                dj = porcentajes_pimss(0)
                prc1 = dj("cfp")
                prc2 = dj("cpp")
                prc41 = dj("pdp")
                prc42 = dj("crpp")
                prc4 = dj("ivp")
                prcGuar = dj("guard")
                PrcCsarDiv = dj("ivst")
                ' Only retiro, cvp and APINF are defaulted to 0 when null. The other rate columns
                ' are read as they are.
                IMSSApretiroAsumIMSS = IIf(IsDBNull(dj("retiro")), 0, dj("retiro"))
                AP_PV = IIf(IsDBNull(dj("cvp")), 0, dj("cvp"))
                APINFO = IIf(IsDBNull(dj("APINF")), 0, dj("APINF"))
            End If

            DiasNomina = mc("DVIG").Total + mc("DVAC").Total + mc("DPEND").Total
            DiasAusentismoMES = mc("DAUS").Total
            DiasIncapacidadMES = mc("DINCAP").Total

            ' Single quotes in the worker key are doubled so the filter expression stays valid.
            ' Only the first matching row is used, and with no row the risk rate is 0.
            porcentajes_pimss = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" + Replace(mTRABAJADOR.Clave, "'", "''") + "'")
            If porcentajes_pimss.Length > 0 Then
                dj = porcentajes_pimss(0)
                RYV = dj("RIESGO_TRABAJO")
            Else
                RYV = 0
            End If

            ' This part is based on the minimum wage and the period's calendar days, not on paid
            ' days.
            PIMSS1 = SalarioMinimoDf * (p.Dias - DiasIncapacidadMES) * (prc1 / 100)
            If mTRABAJADOR.SueldoIntegrado > CSYSFM3 Then
                ' Only the integrated wage above 3 minimum wages is charged. Example: minimum wage
                ' 100, SueldoIntegrado 500, 15 paid days, no incapacity and rate 1.1 give (500 -
                ' 300) * 15 * 0.011 = 33.
                PIMSS2 = (mTRABAJADOR.SueldoIntegrado - CSYSFM3) * (DiasNomina - DiasIncapacidadMES) * (prc2 / 100)
            Else
                PIMSS2 = 0
            End If
            PIMSSXT = mTRABAJADOR.SueldoIntegrado * (DiasNomina - DiasIncapacidadMES) * (prc41 / 100)
            PIMSS41 = mTRABAJADOR.SueldoIntegrado * (DiasNomina - DiasIncapacidadMES) * (prc42 / 100)

            PIMSS9 = mTRABAJADOR.SueldoIntegrado * (DiasNomina - (DiasIncapacidadMES + DiasAusentismoMES)) * (RYV / 100)

            ' At or above 25 minimum wages the base becomes minimum wage times the ivst column,
            ' independent of the worker's wage.
            If mTRABAJADOR.SueldoIntegrado >= SD3SMDF Then
                PIMSS4 = SalarioMinimoDf * PrcCsarDiv * (DiasNomina - (DiasIncapacidadMES + DiasAusentismoMES)) * (prc4 / 100)
            Else
                PIMSS4 = mTRABAJADOR.SueldoIntegrado * (DiasNomina - (DiasIncapacidadMES + DiasAusentismoMES)) * (prc4 / 100)
            End If
            PIMSS5 = mTRABAJADOR.SueldoIntegrado * (DiasNomina - (DiasIncapacidadMES + DiasAusentismoMES)) * (prcGuar / 100)
            If mTRABAJADOR.SueldoIntegrado >= SD3SMDF Then
                PIMSS_AP = SalarioMinimoDf * PrcCsarDiv * (DiasNomina - (DiasIncapacidadMES + DiasAusentismoMES)) * (AP_PV / 100)
                PIMSS8 = SalarioMinimoDf * PrcCsarDiv * DiasNomina * (APINFO / 100)
            Else
                PIMSS_AP = mTRABAJADOR.SueldoIntegrado * (DiasNomina - (DiasIncapacidadMES + DiasAusentismoMES)) * (AP_PV / 100)
                PIMSS8 = mTRABAJADOR.SueldoIntegrado * DiasNomina * (APINFO / 100)
            End If

            ' PROIV and PROCV hold only these two parts. Both are also included in PIMSP.
            mc("PROIV").Total = PIMSS4
            mc("PROCV").Total = PIMSS_AP

            mc("PIMSP").Total = PIMSS1 + PIMSS2 + PIMSSXT + PIMSS41 + PIMSS9 + PIMSS4 + PIMSS5 + PIMSS_AP
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Estimates the employer housing-fund provision as 5% of the integrated wage over paid days
    ''' minus absence days. Example: 500 * (15 - 0) * 0.05 = 375.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try
            Dim DiasAusentismoMES As Integer
            Dim DiasNomina As Double
            Dim trab As CLS_TRABAJADORc = mTRABAJADOR
            mc = mCONCEPTOS
            DiasNomina = mc("DVIG").Total + mc("DVAC").Total + mc("DPEND").Total
            DiasAusentismoMES = mc("DAUS").Total
            mc("PINFP").Total = trab.SueldoIntegrado * (DiasNomina - DiasAusentismoMES) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Estimates the retirement-savings provision as 2% of the integrated wage over paid days minus
    ''' absence days. Example: 500 * 15 * 0.02 = 150.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mc As CLS_COLLECTION_CONCEPTOS
        Dim DiasAusentismoMES As Integer
        Dim DiasNomina, SAR As Double

        Try


            mc = mCONCEPTOS
            DiasNomina = mc("DVIG").Total + mc("DVAC").Total + mc("DPEND").Total
            DiasAusentismoMES = mc("DAUS").Total
            SAR = mTRABAJADOR.SueldoIntegrado * (DiasNomina - DiasAusentismoMES) * 0.02
            mc("SAR").Total = SAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs the whole settlement calculation for one worker on the shared collections in a fixed
    ''' order. Day counts come first, because earnings, vouchers, tax and provisions read DVIG,
    ''' DVAC, DAUS and DINCAP. Earnings and their exempt splits come next, then the aggregate
    ''' totals, the income-tax method, the deductions, and the employer provisions. LiqPrestamos is
    ''' passed only to fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO,
                                                  ByVal LiqPrestamos As Boolean)
        Dim rv As CLS_REEF_fin
        Try

            ' Every step runs on this same instance, so a derived class that overrides an
            ' Overridable step changes the result.
            rv = Me

            rv.c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            rv.c_DAUS_DiasAusentismos_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            rv.c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' This runs after c_DAUS_DiasAusentismos_FIN and assigns DVIG again, replacing the
            ' absence-reduced value. The DAUS total itself stays for the provisions.
            rv.c_DVIG_DiasTrabajados_FIN2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' DINCAP is needed only by the IMSS provision near the end.
            rv.c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            rv.p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            rv.p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            rv.p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            rv.p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            rv.p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            rv.p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            rv.p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Overtime reads the minimum wage and adds its taxable parts to PGR1 before the
            ' taxable aggregation step.
            rv.p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            rv.p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            rv.p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The yearly collection is passed so the bonus can subtract the EX30 already used this
            ' year.
            rv.p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            rv.p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            rv.p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Must follow p_32 and p_33, because it splits their final totals, and the total of
            ' 32A, against the shared cap.
            rv.c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            rv.p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Concept 42 has to be computed before p_44 and p_44A, which both add its total.
            rv.p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            rv.p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' p_44A must follow p_44. Both its branches add to EX44 instead of assigning
            ' it, so it relies on p_44 having set EX44 first.
            rv.p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' Vouchers read DVIG and this run's 01, 05 and 20 totals, so they follow the day
            ' counts and the salary steps.
            rv.p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            rv.p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call rv.p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Call rv.p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            rv.p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            ' Aggregation runs after every earning step and after fnAplicaPercepciones, so the
            ' totals include all earnings.
            rv.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            'Por default
            Select Case gPARAMS02.ISPTProyectaPeriodo
                ' The tax method is chosen by ISPTProyectaPeriodo. Any value other than 1, 2 or 3
                ' skips income tax for this run.
                Case 1
                    rv.d_51_ISPT_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 2
                    rv.d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 3
                    rv.d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End Select

            rv.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            rv.d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Reads or overrides concept 45, so it must follow p_45_ValesDespensa_FIN.
            rv.d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            rv.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            rv.d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            rv.d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.d_60_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            rv.d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' The provisions use the final day counts and integrated wage, and they write only
            ' their own concepts.
            rv.c_PIMSP_PROVISION_IMSS_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.c_PINFP_PROVISION_INFONAVIT_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.c_SAR_PROVISION_SAR_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            rv.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Clears only the local reference. The instance and the collections are unaffected.
            rv = Nothing

        Catch GEX As Exception
            ' Catches only exceptions that escape the called steps. The steps shown here catch
            ' their own, so reaching this handler stops the remaining steps.
            MessageBox.Show("ProcesarCalculoFiniquito : " & GEX.Message)
        End Try
    End Sub

End Class
