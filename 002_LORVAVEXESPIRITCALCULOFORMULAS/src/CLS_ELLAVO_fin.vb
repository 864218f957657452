' Computes a worker's severance settlement by running a fixed sequence of concept rules over one
' shared concept collection, part of them inherited and the rest defined here. When a concept's
' Capturado flag is set, its rule takes Total from the captured values Cap1, Cap2 or Cap3.
' Otherwise it derives Total from wage, dates, balances or severance parameters, and many rules
' then split it into Exento and Gravado. Non-exempt parts are added to running totals PGR1, PGR2
' or PGR3, and exempt parts go into EX-prefixed concepts and EXEN, so later rules read what
' earlier ones wrote. ProcesarCalculoFiniquito fixes that order: day counts, perceptions,
' indemnity exemptions, summaries, deductions with a tax rule chosen by parameter, provisions and
' final totals.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Severance rules built on CLS_ELLAVO. Each rule reads and writes concept totals in the collection,
''' keyed by concept code. Each rule catches its own exception and shows it in a message box, so a
''' failure leaves that rule's concepts partly set and the caller goes on.
''' </summary>
Public Class CLS_ELLAVO_fin
    Inherits CLS_ELLAVO


    Private OPERACION As String

    '10 HORAS_EXTRAS_
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' One exemption ceiling is shared by concepts 10, 17 and 18. Each captured block
        ' recomputes it the same way from the minimum wage and DOBLES.
        Dim LIMITE_DOBLE As Double
        Dim DOBLES As Integer
        Dim SALARIO_MINIMO As Double

        Try
            With mCONCEPTOS
                ' Clearing these totals keeps a previous run's values out of this one. PGR1 and
                ' EXEN are added to rather than reset, so they start from whatever the caller left
                ' in them.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' The ceiling doubles when concept 10 has 9 or more in Cap1. With a minimum of
                ' 100, Cap1 = 8 gives 100*5*1 = 500 and Cap1 = 9 gives 1000. Cap1 is read even
                ' when 10 is not captured, and 17 and 18 reuse the factor.
                DOBLES = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then
                    SALARIO_MINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    LIMITE_DOBLE = SALARIO_MINIMO * 5 * DOBLES
                    ' Concept 10 pays double the hourly rate, where the hourly rate is a day's
                    ' wage over 8. A daily wage of 400 and Cap1 = 3 give 400/8*2*3 = 300.
                    .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1

                    ' There are three exemption cases. A daily wage at or under the minimum makes
                    ' the whole amount exempt and adds nothing to PGR1. Otherwise half is exempt
                    ' while that half fits the ceiling. Beyond that, only the ceiling is exempt
                    ' and the rest goes to PGR1.
                    If (mTRABAJADOR.SueldoDiario <= SALARIO_MINIMO) Then ' Si el sueldo diario no rebasa el salario minimo de la zona
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ElseIf ((.Item("10").Total / 2) <= LIMITE_DOBLE) Then
                        .Item("EX10").Total = .Item("10").Total / 2
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total / 2)
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' With a total of 1400 and a ceiling of 500, half is 700, which is over
                        ' 500. So EX10 = 500 and 1400 - 500 = 900 goes to PGR1.
                        .Item("EX10").Total = LIMITE_DOBLE
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total - LIMITE_DOBLE)
                        .Item("10").Exento = LIMITE_DOBLE
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If

                End If

                ' Concept 11 is paid at triple the hourly rate and has no exemption. A daily wage
                ' of 400 and Cap1 = 2 give 400/8*3*2 = 300, all added to PGR1.
                If .Item("11").Capturado Then
                    .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' Concept 17 pays Cap1 whole days at twice the daily wage, not hours. Its
                ' half-exempt test counts EX10 against the same ceiling, so 10 must be settled
                ' first.
                If .Item("17").Capturado Then
                    SALARIO_MINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    LIMITE_DOBLE = SALARIO_MINIMO * 5 * DOBLES
                    .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1

                    If (mTRABAJADOR.SueldoDiario <= SALARIO_MINIMO) Then ' Si el sueldo diario no rebasa el salario minimo de la zona
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ElseIf ((.Item("17").Total / 2) + .Item("EX10").Total) <= LIMITE_DOBLE Then
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total / 2)
                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        .Item("EX17").Total = LIMITE_DOBLE - .Item("EX10").Total
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total - .Item("EX17").Total)
                        .Item("17").Exento = LIMITE_DOBLE - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If

                ' Concept 18 uses the same day formula as 17 and gets whatever ceiling EX10 and
                ' EX17 leave, so the three exemptions draw on one shared limit.
                If .Item("18").Capturado Then
                    SALARIO_MINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    LIMITE_DOBLE = SALARIO_MINIMO * 5 * DOBLES
                    .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1

                    If (mTRABAJADOR.SueldoDiario <= SALARIO_MINIMO) Then ' Si el sueldo diario no rebasa el salario minimo de la zona
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    ElseIf ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= LIMITE_DOBLE Then
                        .Item("EX18").Total = .Item("18").Total / 2
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total / 2)
                        .Item("18").Exento = .Item("18").Total / 2
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        .Item("EX18").Total = LIMITE_DOBLE - .Item("EX10").Total - .Item("EX17").Total
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total - .Item("EX18").Total)
                        .Item("18").Exento = LIMITE_DOBLE - .Item("EX10").Total - .Item("EX17").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If
                End If
                ' EX10, EX17 and EX18 are all added to EXEN even when their concepts were not
                ' captured. EX10 was cleared above, while EX17 and EX18 carry whatever they held
                ' when this call began.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX10").Total
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX17").Total
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX18").Total
            End With


        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try


    End Function

    'VACACIONES_PROPORCION
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        ' This variable holds two different measures. In the general branch it is days since the
        ' last anniversary; in the F09 branch it is whole years of service.
        Dim ANTIGUEDAD As Integer
        Dim mAntiguedadDias As Integer
        With mTRABAJADOR

            With mCONCEPTOS
                Try
                    ' A captured 20A reads Cap1 as days at the daily wage, or else Cap2 as an
                    ' amount. The whole result is added to PGR1 and nothing is exempt.
                    If .Item("20A").Capturado Then
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        ElseIf .Item("20A").Cap2 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap2
                        Else
                            .Item("20A").Total = 0
                        End If

                        .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    Else
                        ' Without capture, the method branches on the trimmed severance key. Any
                        ' key other than F09 pays the stored balance plus the share earned since
                        ' the last anniversary. F09 pays a day count looked up by years of
                        ' service.
                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                            '- Proporcional a dias de trabajo
                            Dim DiasPendientes As Double
                            Dim DiasProporcion As Double
                            Dim DiasPorMes As Double
                            Dim TotalDias As Double
                            Dim PrestacionPV As Double, ImportePV As Double

                            ' The pending balance is fetched by worker key alone, so it does not
                            ' depend on the period passed in.
                            DiasPendientes = CLS_TRABAJADORc.GetSaldoDiasVacaciones(mTRABAJADOR.Clave.Trim)
                            'la fecha de baja debe ser mayor o igual al último aniversario
                            Dim UltimoAniver As Date
                            ' When termination falls before the date fnUltimoAniversario returns,
                            ' one year is subtracted from it. The count therefore starts at the
                            ' earlier anniversary.
                            UltimoAniver = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)
                            If mTRABAJADOR.FechaBaja < UltimoAniver Then
                                UltimoAniver = DateAdd(DateInterval.Year, -1, UltimoAniver)
                            End If
                            ' The day count includes both ends. An anniversary on 1 March and
                            ' termination on 31 March give DateDiff 30 plus 1 = 31 days.
                            ANTIGUEDAD = DateDiff(DateInterval.Day, UltimoAniver, mTRABAJADOR.FechaBaja) + 1

                            'El calculo de proporción se hace sobre el ultimo aniversario a la fecha de baja
                            DiasPorMes = mTRABAJADOR.PrestacionVacaciones / 365
                            ' PrestacionVacaciones divided by 365 is a per-day accrual. With 12
                            ' days a year, 31 days accrue 12/365*31 ≈ 1.02 days.
                            DiasProporcion = (ANTIGUEDAD * DiasPorMes)

                            TotalDias = DiasPendientes
                            TotalDias = TotalDias + (DiasProporcion)

                            ' Pending and proportional days are paid at the daily wage. 5 pending
                            ' days plus 1.02 at a daily wage of 400 give 6.02*400 = 2408, all of
                            ' which goes to PGR1.
                            ImportePV = (TotalDias) * mTRABAJADOR.SueldoDiario
                            PrestacionPV = (ImportePV + .Item("20A").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                            ' Cap1 receives the total days so that the block at the end of this
                            ' method can hand them to concept 21.
                            .Item("20A").Cap1 = TotalDias
                            .Item("20A").Total = ImportePV
                            .Item("PGR1").Total = .Item("PGR1").Total + ImportePV
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            '- Proporcional a dias de trabajo
                            Dim DiasProporcion As Double
                            Dim TotalDias As Double
                            Dim ds As DataTable = Nothing
                            Dim dd_TrabajdorSelected As DataRow
                            Dim VACACIONES_DIF As Integer = 0

                            ' Years of service are the inclusive day count divided by 365,
                            ' rounded, with a floor of 1. 500 days give 1.37, which rounds to 1;
                            ' 600 days give 1.64, which rounds to 2; 100 days round to 0 and
                            ' become 1.
                            ANTIGUEDAD = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1

                            ANTIGUEDAD = Math.Round(ANTIGUEDAD / 365)
                            ANTIGUEDAD = Convert.ToInt32(Math.Truncate(ANTIGUEDAD))
                            ANTIGUEDAD = IIf(ANTIGUEDAD <= 0, 1, ANTIGUEDAD)

                            DiasProporcion = 0
                            ' When FactoresDiferentes returns a table, only its first row's
                            ' VACACIONES_DIF is used, and a null there gives 0 days. A returned
                            ' table with no rows makes Rows(0) throw, which ends in this method's
                            ' catch.
                            ds = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", ANTIGUEDAD)
                            If Not ds Is Nothing Then
                                dd_TrabajdorSelected = ds.Rows(0)
                                DiasProporcion = IIf(Not IsDBNull(dd_TrabajdorSelected.Item("VACACIONES_DIF")), dd_TrabajdorSelected.Item("VACACIONES_DIF"), 0)
                            End If
                            TotalDias = DiasProporcion

                            ' In this branch, Cap1 and Total are set from the looked-up days and
                            ' PGR1 is left unchanged.
                            .Item("20A").Cap1 = DiasProporcion
                            .Item("20A").Total = DiasProporcion * mTRABAJADOR.SueldoDiario
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        End If

                    End If

                    ' When concept 21 has neither captured days nor its capture flag, it takes
                    ' this rule's day count and is flagged as captured. p_21_PRIMA_VACACIONAL_FIN_
                    ' then takes its captured path. This block runs for every branch above, so
                    ' this method must run before concept 21.
                    If mCONCEPTOS.Item("21").Cap1 = 0 And Not (mCONCEPTOS.Item("21").Capturado) Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If

                Catch ex As Exception
                    MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
                End Try
            End With

        End With
    End Function

    '21 PRIMA_VACACIONAL_
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap2 is overwritten with the worker's f_pvaca before the base class's captured
                ' calculation runs. The flag may have been set by p_20A_VacacionesProporcion
                ' rather than by user capture.
                If .Item("21").Capturado Then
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

    '30 AGUINALDO_PROPORCION
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mFINIQUITO As CLS_FINIQUITO)


        Try

            With mCONCEPTOS

                ' A captured 30 reads Cap1 or Cap2 directly as an amount, unlike 20A, where Cap1
                ' counts days.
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
                        '- Proporcional a dias de trabajo : Desde 1/Ene ó Fecha de Ingreso a la Fecha de Baja
                        Dim FechaPeriodo As Date
                        Dim FechaCalculo As Date
                        Dim DiasProporcion As Integer
                        Dim TotalDias As Double
                        Dim ANTIGUEDAD As Integer
                        Dim TotalIncapacidades As Integer
                        Dim ds As DataTable = Nothing
                        Dim rs As DataTable = Nothing
                        Dim dd_PeriodoSelected As DataRow
                        Dim dd_TrabajdorSelected As DataRow
                        Dim Qu_Ausentismos() As DataRow
                        Dim trInc As Integer
                        Dim Qu_Where As String

                        ' The start is 1 January of the termination year. An employee hired after
                        ' that date counts from the hire date instead.
                        FechaPeriodo = New Date(mTRABAJADOR.FechaBaja.Year, 1, 1)
                        If (mTRABAJADOR.FechaIngreso >= FechaPeriodo) Then
                            FechaPeriodo = mTRABAJADOR.FechaIngreso
                        End If

                        'Calculo Desde/hasta
                        rs = mTRABAJADOR.GetAusentismos()
                        ' When no absence table comes back, trInc stays 0 and every calendar day
                        ' from the start counts.
                        If Not rs Is Nothing Then

                            ' DataTable.Select expects date literals between # signs in
                            ' month/day/year order, hence the MM/dd/yyyy format. Absences of types
                            ' F, P, X and S count one day per matching row.
                            Qu_Where = "(fecha_ausentismo>=#" & Format(FechaPeriodo, "MM/dd/yyyy") & "#) AND " & _
                                        "(fecha_ausentismo<=#" & Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                        "(tipo_ausentismo IN ('F','P','X','S'))" 'F a partir de 180015
                            Qu_Ausentismos = rs.Select(Qu_Where)
                            trInc = Qu_Ausentismos.Length

                        End If

                        ' From 1 January to 31 March in a non-leap year, DateDiff gives 89.
                        ' Subtracting 4 absences gives 85, and the inclusive end below adds 1 for
                        ' 86 days.
                        DiasProporcion = DateDiff(DateInterval.Day, FechaPeriodo, mTRABAJADOR.FechaBaja)
                        DiasProporcion = DiasProporcion - trInc

                        ' When termination precedes the start date, the count is forced to 0
                        ' rather than going negative.
                        If mTRABAJADOR.FechaBaja >= FechaPeriodo Then
                            DiasProporcion = DiasProporcion + 1
                        Else
                            DiasProporcion = 0
                        End If
                        Dim Valor As Double
                        ' PrestacionAguinaldo/365 is earned per counted day. 15 days a year over
                        ' 86 days give about 3.53 days, which at a daily wage of 400 is about
                        ' 1413.7. Cap1 stores the days and Total the amount.
                        Valor = mTRABAJADOR.PrestacionAguinaldo / 365
                        TotalDias = DiasProporcion
                        Dim ImporteAguinaldoProp = Valor * TotalDias * mTRABAJADOR.SueldoDiario

                        .Item("30").Cap1 = Valor * TotalDias
                        .Item("30").Total = ImporteAguinaldoProp
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        Dim DiasProporcion As Integer
                        Dim TotalDias As Double
                        Dim ANTIGUEDAD As Integer
                        Dim ds As DataTable = Nothing
                        Dim dd_TrabajdorSelected As DataRow
                        Dim AGUINALDO_DIF As Integer = 0

                        ' This branch uses the same years-of-service lookup as the F09 branch of
                        ' p_20A_VacacionesProporcion, reading AGUINALDO_DIF instead. A returned
                        ' table with no rows throws in the same way.
                        ANTIGUEDAD = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1

                        ANTIGUEDAD = Math.Round(ANTIGUEDAD / 365)
                        ANTIGUEDAD = Convert.ToInt32(Math.Truncate(ANTIGUEDAD))
                        ANTIGUEDAD = IIf(ANTIGUEDAD <= 0, 1, ANTIGUEDAD)

                        DiasProporcion = 0
                        ds = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", ANTIGUEDAD)
                        If Not ds Is Nothing Then
                            dd_TrabajdorSelected = ds.Rows(0)
                            DiasProporcion = IIf(Not IsDBNull(dd_TrabajdorSelected.Item("AGUINALDO_DIF")), dd_TrabajdorSelected.Item("AGUINALDO_DIF"), 0)
                        End If
                        TotalDias = DiasProporcion

                        .Item("30").Cap1 = DiasProporcion
                        .Item("30").Total = DiasProporcion * mTRABAJADOR.SueldoDiario
                    End If

                End If

                ' EX30
                Dim Disponible As Double
                ' The exemption available is 30 minimum wages minus what EX30 has already
                ' accumulated this year, floored at 0. With a minimum of 100 and 1200 already
                ' exempt, 1800 remains. A total of 2500 then gives 1800 exempt and 700 added to
                ' PGR2.
                Disponible = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                Disponible = Disponible - mANUALES.Item("EX30").AcumuladoAnual
                Disponible = IIf(Disponible < 0, 0, Disponible)

                ' The split applies to captured and calculated totals alike. When the total fits
                ' the available amount, all of it is exempt and PGR2 gets 0 added.
                If .Item("30").Total > Disponible Then
                    .Item("EX30").Total = Disponible
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = Disponible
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


    '32 INDEMINIZACION CONSTITUCIONAL
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
              ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim OLDCONCEPTO As CLS_CONCEPTO

        Try
            OLDCONCEPTO = mCONCEPTOS.Item("32")

            ' There are three paths, chosen by severance key; F05 is compared without trimming.
            ' When captured and not F05, Cap1 is read as days at the daily wage, and otherwise
            ' Cap2 or Cap3 as an amount.
            If OLDCONCEPTO.Capturado And (mFINIQUITO.ClaveFiniquito <> "F05") Then
                If OLDCONCEPTO.Cap1 <> 0 Then
                    OLDCONCEPTO.Total = OLDCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf OLDCONCEPTO.Cap2 <> 0 Then
                    OLDCONCEPTO.Total = OLDCONCEPTO.Cap2
                ElseIf OLDCONCEPTO.Cap3 <> 0 Then
                    OLDCONCEPTO.Total = OLDCONCEPTO.Cap3
                Else
                    OLDCONCEPTO.Total = 0
                End If

            ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                ' Without capture, the first nonzero severance field wins, in this order: fixed
                ' amount, months, indemnity days, seniority days. If all four are zero, Cap1 and
                ' Total keep their current values.
                If mFINIQUITO.AntiguedadMonto <> 0 Then

                    ' Cap1 back-calculates days from the amount. 12000 at a daily wage of 400 is
                    ' 30 days.
                    OLDCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    OLDCONCEPTO.Total = mFINIQUITO.AntiguedadMonto

                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    OLDCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    ' Months count as 30 days each. 3 months become 90 days, and at a daily wage
                    ' of 400 that is 36000.
                    OLDCONCEPTO.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario

                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then

                    OLDCONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                    OLDCONCEPTO.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    OLDCONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                    OLDCONCEPTO.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario

                End If
            Else

                ' For F05 the same order of fields applies, but the daily rate is the concept's
                ' own Cap3 instead of the worker's wage. Cap3 must therefore already hold the rate
                ' when this runs, captured or not.
                If mFINIQUITO.AntiguedadMonto <> 0 Then

                    OLDCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / OLDCONCEPTO.Cap3
                    OLDCONCEPTO.Total = mFINIQUITO.AntiguedadMonto

                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    OLDCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    OLDCONCEPTO.Total = (mFINIQUITO.IndemnizacionMeses * 30) * OLDCONCEPTO.Cap3

                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    OLDCONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                    OLDCONCEPTO.Total = mFINIQUITO.IndeminizacionDias * OLDCONCEPTO.Cap3

                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    OLDCONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                    OLDCONCEPTO.Total = mFINIQUITO.AntiguedadDias * OLDCONCEPTO.Cap3

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try

    End Function

    'Indemnización de 20 días por Ley
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim LimiteSalarioMinimoxPeriodo As Double
            With mCONCEPTOS
                LimiteSalarioMinimoxPeriodo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                ' Se tiene capturado
                If mCONCEPTOS.Item("32A").Capturado Then

                    ' Captured amounts are taken as they stand, Cap1 first and then Cap2. Either
                    ' way the total is added to PGR3.
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then

                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1

                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then

                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2

                    Else
                        mCONCEPTOS.Item("32A").Total = 0

                    End If

                    .Item("PGR3").Total = .Item("PGR3").Total + .Item("32A").Total
                Else
                    ' AntiguedadDias/365 times Antiguedad*365 reduces to AntiguedadDias times
                    ' Antiguedad days. 20 days with 4.5 years of service give 90 days, or 36000 at
                    ' a daily wage of 400. Exento is set to 0 here and replaced later by
                    ' c_EXENTOS_INDEMNIZACION_.
                    mCONCEPTOS.Item("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                    .Item("PGR3").Total = .Item("PGR3").Total + .Item("32A").Total
                End If

                ' (No se obtuvo el acumulado aun)
                mCONCEPTOS.Item("32A").Exento = 0

                ' Exento Gravado
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    '32B GRATIFICACION_POR_RETIRO()
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Se tiene capturado
                If mCONCEPTOS.Item("32B").Capturado Then

                    ' Cap1 or Cap2 is read as an amount. Nothing computes 32B when it is not
                    ' captured.
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then

                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1

                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then

                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2

                    Else
                        mCONCEPTOS.Item("32B").Total = 0

                    End If

                End If
                ' PGR2 receives 32B's Total whether or not it was captured. Without capture, that
                ' Total is whatever the concept already held.
                .Item("PGR2").Total = .Item("PGR2").Total + .Item("32B").Total
                ' (No se obtuvo el acumulado aun)
                mCONCEPTOS.Item("32B").Exento = 0

                ' Exento Gravado
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    '33 PRIMA_ANTIGUEDAD_
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            ' The salary used for the seniority premium is capped at twice the minimum. With a
            ' minimum of 100, a daily wage of 350 uses 200, while a daily wage of 180 uses 180.
            Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            With mTRABAJADOR

                If mCONCEPTOS.Item("33").Capturado Then
                    If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                        If mTRABAJADOR.SueldoDiario > (SalarioMinimo * 2) Then
                            mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (SalarioMinimo * 2)
                        Else
                            mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                    Else
                        mCONCEPTOS.Item("33").Total = 0
                    End If

                Else
                    ' The computed premium is the capped salary times PrimaAntiguedad days per
                    ' year times years of service. A cap of 200, 12 days and 5 years give 12000.
                    ' Cap1 records the per-year factor rather than total days, and the exemption
                    ' is assigned later by c_EXENTOS_INDEMNIZACION_.
                    If mTRABAJADOR.SueldoDiario > (SalarioMinimo * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad   'Parametro de PARAMS02
                        mCONCEPTOS.Item("33").Total = (SalarioMinimo * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad   'Parametro de PARAMS02
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function


    'Fondo Ahorro Trabajador 'liquidacion_trabajador '-- persona
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            ' When captured, the total is the first nonzero of Cap1, Cap2 and Cap3, and it is
            ' fully exempt. EX44 is assigned, not added to, and
            ' p_44A_LiquidacionFondoAhorroEmpresa adds to it afterwards, so this rule must run
            ' first.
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
                    ' Without capture, Total and Exento start from balance 54 when that balance
                    ' exists, and otherwise keep their prior values. Concept 42's current total is
                    ' then added to both. A balance of 5000 and 42 = 200 give 5200, all exempt.
                    If Not (mSALDOS.Item("54") Is Nothing) Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If

                    .Total = .Total + mCONCEPTOS.Item("42").Total
                    .Exento = .Exento + mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try


    End Function

    'Fondo Ahorro Empresa 'liquidacion_empresa '-- Empresa 
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        Try
            ' This rule follows p_44_LiquidacionFondoAhorroTrabajador but uses balance 54A, again
            ' adding concept 42's total. It adds its exempt part to EX44 instead of assigning it.
            ' With 5200 already in EX44 and another 5200 here, EX44 becomes 10400.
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
                    mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("EX44").Total + .Exento
                Else
                    '54A -- liquidacion empresa
                    '60A --- Saldo
                    If Not (mSALDOS.Item("54A") Is Nothing) Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If

                    .Total = .Total + mCONCEPTOS.Item("42").Total
                    .Exento = .Exento + mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("EX44").Total + .Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try


    End Function

    '45 VALES_DESPENSA_
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim VALOR_UNITARIO As Double
        Dim CANTIDAD_VALES As Integer
        Dim JORNADAS As Double
        Dim LIMITE_EXENTO As Double
        Dim IMPORTE_VALES As Double
        Dim LIMITE_EX10 As Double
        Dim SALARIO_MINIMO As Double
        Dim VALOR_VALES As Double

        Try


            ' The day count adds the worker's days returned for the previous month and for the
            ' current one, for the period's fiscal year and accumulation month. The result is used
            ' directly as the number of vouchers.
            With mPERIODO
                'Dias Vigentes Acumula mes actual y el anterior
                JORNADAS = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, .Ejercicio, .MesAcumula)
                JORNADAS = JORNADAS + CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, .Ejercicio, .MesAcumula)
            End With

            'Cantidad de Vales
            CANTIDAD_VALES = JORNADAS

            ' The cap is 30 minimum wages rounded to a whole number. A minimum of 103.4 gives
            ' 3102.
            SALARIO_MINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            LIMITE_EX10 = SALARIO_MINIMO * 30
            LIMITE_EX10 = Math.Round(LIMITE_EX10, 0)

            VALOR_VALES = 0
            mCONCEPTOS.Item("45").Total = 0

            ' A captured Cap1 is taken as the amount. Otherwise, with a nonzero day count, the
            ' amount is daily wage times days times a factor: ValesDespensaSp for worker types
            ' starting with S, and ValesDespensaCp for the rest.
            If mCONCEPTOS.Item("45").Capturado Then
                VALOR_VALES = mCONCEPTOS.Item("45").Cap1
            ElseIf JORNADAS <> 0 Then
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    VALOR_UNITARIO = gPARAMS02.ValesDespensaSp
                    VALOR_VALES = mTRABAJADOR.SueldoDiario * CANTIDAD_VALES * VALOR_UNITARIO
                Else
                    VALOR_UNITARIO = gPARAMS02.ValesDespensaCp
                    VALOR_VALES = mTRABAJADOR.SueldoDiario * CANTIDAD_VALES * VALOR_UNITARIO


                End If
            End If
            If VALOR_VALES <> 0 Then
                ' Capping happens before rounding. Because the cap is already whole, rounding
                ' cannot push the amount above it.
                If VALOR_VALES > LIMITE_EX10 Then VALOR_VALES = LIMITE_EX10

                ' Only a fraction above .5 rounds up: 812.51 becomes 813, while 812.5 becomes 812.
                ' Both cases truncate through Decimal first.
                If VALOR_VALES - Convert.ToDouble(Math.Truncate(CDec(VALOR_VALES))) > 0.5 Then
                    VALOR_VALES = Convert.ToDouble(Math.Truncate(CDec(VALOR_VALES)) + 1)
                Else
                    VALOR_VALES = Convert.ToDouble(Math.Truncate(CDec(VALOR_VALES)))
                End If

                mCONCEPTOS.Item("45").Total = VALOR_VALES
                ' After clipping, the total never exceeds LIMITE_EX10. So IMPORTE_VALES equals the
                ' total and the amount added to PGR1 is 0.
                IMPORTE_VALES = IIf(mCONCEPTOS.Item("45").Total <= LIMITE_EX10, mCONCEPTOS.Item("45").Total, LIMITE_EX10)
                mCONCEPTOS.Item("EX49").Total = IMPORTE_VALES
                mCONCEPTOS.Item("EXEN").Total = mCONCEPTOS.Item("EXEN").Total + mCONCEPTOS.Item("EX49").Total
                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("EX49").Total)
                ' The exempt amount is written to concept 49's Exento. Its Gravado is taken from
                ' 49's own Total, not from 45.
                mCONCEPTOS.Item("49").Exento = IMPORTE_VALES
                mCONCEPTOS.Item("49").Gravado = mCONCEPTOS.Item("49").Total - mCONCEPTOS.Item("49").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    'CAJA AHORRO '-- Personas
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        Try
            ' When captured, the total is the first nonzero of Cap1, Cap2 and Cap3. Otherwise it
            ' is read from balance 64 when a 49Y balance exists, and left unchanged when it does
            ' not.
            With mCONCEPTOS.Item("49Y")
                If mCONCEPTOS.Item("49Y").Capturado Then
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
                    If Not (mSALDOS.Item("49Y") Is Nothing) Then
                        .Total = mSALDOS.Item("64").Saldo

                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Only the captured path assigns a total, using the first nonzero of Cap1, Cap2 and Cap3.
    ''' Without capture, 49Z keeps its current value.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        Try
            With mCONCEPTOS.Item("49Z")
                If mCONCEPTOS.Item("49Z").Capturado Then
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
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try


    End Function

    '64 ISPT MENSUAL
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Dim TOTAL_IMSS As Double
        Dim TOTAL_ISPT As Double
        Dim LIMITE_INFERIOR As Double

        Dim PROYECTADO_COTIZADO As Double
        Dim CUOTA_FIJA As Double
        Dim PORCENTAJE As Double
        Dim SECUENCIAS_RESTANTES As Integer

        Dim STPSIE As Double

        Dim TABLA_113 As CLS_TABLAS_IMPUESTOS
        Dim TABLA_114 As CLS_TABLAS_IMPUESTOS
        Dim TABLA_115 As CLS_TABLAS_IMPUESTOS


        Try

            With mTRABAJADOR

                With mCONCEPTOS
                    'Calculo para la proyeccion
                    SECUENCIAS_RESTANTES = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                    If SECUENCIAS_RESTANTES <= 0 Then SECUENCIAS_RESTANTES = 1
                    ' The monthly taxable base is the captured PGR1 when captured. Otherwise it is
                    ' this run's PGR1 plus PGR1 already accumulated in the month, so 2000 plus
                    ' 8000 gives 10000.
                    If mCONCEPTOS.Item("PGR1").Capturado Then
                        mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                        PROYECTADO_COTIZADO = mCONCEPTOS.Item("PGR1").Total
                    Else
                        PROYECTADO_COTIZADO = mCONCEPTOS.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                    End If

                    ' The bracket rows looked up by the base supply the tax (table 113) and the
                    ' credit (table 115).
                    TABLA_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PROYECTADO_COTIZADO)
                    TABLA_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PROYECTADO_COTIZADO)
                    TABLA_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PROYECTADO_COTIZADO)

                    If mCONCEPTOS.Item("IMP1").Capturado Then
                        mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                    Else
                        ' Tax is the fixed fee plus the excess over the lower limit times the
                        ' bracket rate, less tax already withheld this month. A base of 10000,
                        ' lower limit 8000, rate 20% and fee 900 give 1300; minus 1000 withheld,
                        ' that is 300.
                        LIMITE_INFERIOR = TABLA_113.LimiteInferior
                        CUOTA_FIJA = TABLA_113.CuotaFija
                        PORCENTAJE = (TABLA_113.Excedente / 100)

                        TOTAL_ISPT = (((PROYECTADO_COTIZADO - LIMITE_INFERIOR) * PORCENTAJE) + CUOTA_FIJA)

                        mCONCEPTOS.Item("IMP1").Total = (TOTAL_ISPT - mANUALES.Item("IMP1").AcumuladoMensual)
                    End If

                    If mCONCEPTOS.Item("CRED").Capturado Then
                        mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                    Else
                        ' The credit is table 115's fixed amount for the base, less what was
                        ' already credited this month.
                        CUOTA_FIJA = TABLA_115.CuotaFija
                        mCONCEPTOS.Item("CRED").Total = (CUOTA_FIJA - mANUALES.Item("CRED").AcumuladoMensual)
                    End If

                    ' A positive difference goes to 51 and anything else to 51A. A nonzero 51A
                    ' then zeroes both, so without capture a negative difference leaves 51 and 51A
                    ' at 0.
                    STPSIE = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total
                    mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Total
                    mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Total

                    If CDbl(STPSIE) > 0 Then

                        mCONCEPTOS.Item("51").Total = STPSIE
                        mCONCEPTOS.Item("51A").Total = 0
                    Else

                        mCONCEPTOS.Item("51").Total = 0
                        mCONCEPTOS.Item("51A").Total = STPSIE

                    End If

                    If mCONCEPTOS.Item("51A").Total <> 0 Then
                        mCONCEPTOS.Item("51").Total = 0
                        mCONCEPTOS.Item("51A").Total = 0
                    End If

                    ' Captures override the result last. If both are captured, 51A is applied
                    ' second and 51 ends at 0.
                    If mCONCEPTOS.Item("51").Capturado Then
                        mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                        mCONCEPTOS.Item("51A").Total = 0

                    End If

                    If mCONCEPTOS.Item("51A").Capturado Then
                        mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                        mCONCEPTOS.Item("51").Total = 0

                    End If


                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Unless captured, concept 53 copies 45's total, so it must run after p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS

                If .Item("53").Capturado Then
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
    ''' When captured, the total is the first nonzero of Cap1, Cap2 and Cap3. Otherwise it is
    ''' computed from the fund balances below, and only when balance 54 exists.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim OLDCONCEPTO As CLS_CONCEPTO
        Dim DOS_POR_CIENTO_RAZON As Double

        Try
            DOS_POR_CIENTO_RAZON = mANUALES.Item("54B").AcumuladoAnual
            OLDCONCEPTO = mCONCEPTOS.Item("54B")
            With mCONCEPTOS
                If OLDCONCEPTO.Capturado Then
                    If OLDCONCEPTO.Cap1 <> 0 Then
                        OLDCONCEPTO.Total = OLDCONCEPTO.Cap1
                    ElseIf OLDCONCEPTO.Cap2 <> 0 Then
                        OLDCONCEPTO.Total = OLDCONCEPTO.Cap2
                    ElseIf OLDCONCEPTO.Cap3 <> 0 Then
                        OLDCONCEPTO.Total = OLDCONCEPTO.Cap3
                    Else
                        OLDCONCEPTO.Total = 0
                    End If
                Else
                    If Not mSALDOS.Item("54") Is Nothing Then
                        ' The formula is balances 54 and 54A plus twice concept 42's total, minus
                        ' 54B's annual accumulation; a missing 54A counts as 0. For example, 5000
                        ' + 5000 + 400 - 300 = 10100.
                        OLDCONCEPTO.Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0.0, mSALDOS.Item("54A").Saldo) + (.Item("42").Total * 2) - DOS_POR_CIENTO_RAZON
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    '99
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Only a captured 99 sets its total, to Cap1. Otherwise it is left unchanged.
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A nonzero Cap1 or the capture flag wins outright, so a captured 0 yields 0. Otherwise the
    ''' result is the worker's days worked minus DVAC, with some workers capped at 15.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Diasausentismos As Integer = 0
        Dim mTRAB As CLS_TRABAJADORc

        Try
            mTRAB = mTRABAJADOR

            With mCONCEPTOS
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    ' With PagoConfianza on, a non-SA worker is capped at 15 days when the period
                    ' is month-end, its Dias is 15 or more, and the worker worked more than 15
                    ' days. DiasTrabajados of 20 and DVAC of 3 then give 12 instead of 17.
                    If gPARAMS02.PagoConfianza Then
                        If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
                            If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then   'SS 025291
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total  'Tradicional
                        End If
                    Else
                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total  'Tradicional
                    End If
                End If

                ' A DVAC larger than the days worked would give a negative count, so the result is
                ' floored at 0.
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ' Dias AUSENTSISMOS
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim FechaInicio As Date
        Dim FechaFinal As Date
        Dim mes As Integer
        Dim ano As Integer
        Dim ausentismos As Integer

        Dim DS_AUSENTISMOS As DataTable
        Dim myRows() As DataRow
        Dim PEQUENO As String

        Dim mTRAB As CLS_TRABAJADORc

        Try
            mTRAB = mTRABAJADOR
            With mCONCEPTOS

                With mPERIODO

                    mes = CInt(.FechaCorteFinal.Month.ToString) - 1
                    ano = CInt(.FechaCorteFinal.Year.ToString)

                    If mes <= 0 Then
                        mes = 12
                        ano = ano - 1
                    End If

                    FechaInicio = "23" & "/" & mes & "/" & ano
                    FechaFinal = "22" & "/" & .FechaCorteFinal.Month.ToString & "/" & .FechaCorteFinal.Year.ToString

                    ' Absences of types F, I, O, P, R, S and PE between the period's cut dates,
                    ' inclusive, count one per row. Their number is subtracted from DVIG, so DVIG
                    ' must already be set: 15 days with 3 absences leave 12. With no table the
                    ' count stays 0.
                    DS_AUSENTISMOS = mTRAB.GetAusentismos()
                    If Not DS_AUSENTISMOS Is Nothing Then

                        PEQUENO = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                                    "(fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                                    "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                        myRows = DS_AUSENTISMOS.Select(PEQUENO)
                        ausentismos = myRows.Length

                    End If

                    mCONCEPTOS.Item("DAUS").Total = 0

                    mCONCEPTOS.Item("DAUS").Total = ausentismos

                    ' Subtracting absences can drive DVIG below zero, so it is floored at 0 again
                    ' here.
                    mCONCEPTOS.Item("DVIG").Total = mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total
                    If mCONCEPTOS.Item("DVIG").Total < 0 Then mCONCEPTOS.Item("DVIG").Total = 0
                End With

            End With


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function

    ' 60 TOTAL NOMINA EN EFECTIVO
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TOTAL As Double
        Dim ENTERO As Double
        Dim REDONDEO As Double


        Try
            With mCONCEPTOS
                ' Net pay is perceptions minus deductions, rounded to a whole number. The
                ' difference goes to REDO and is added to DEDU, so PERC minus DEDU still equals
                ' TOTA. A net of 1234.56 gives 1235 with REDO of -0.44.
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                ' Math.Round defaults to rounding halves to the even neighbor, so 1234.5 becomes
                ' 1234, and REDO is 0.5.
                ENTERO = Math.Round(.Item("TOTA").Total, 0)

                REDONDEO = .Item("TOTA").Total - ENTERO
                REDONDEO = Math.Round(REDONDEO, 2)
                .Item("REDO").Total = REDONDEO
                .Item("TOTA").Total = ENTERO
                .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total
            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Concepts 32, 32A and 33 share one exemption ceiling, filled in that order. Their exempt sum
    ''' goes to EX32, and each concept's Exento and Gravado are set from its share.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim POL As Int32
        Dim ANTIGUEDAD As Double

        Dim IND_CONST As Double
        Dim IND_LEY As Double
        Dim PRI_ANT As Double

        Dim IND_CONST_EXENTO As Double
        Dim IND_LEY_EXENTO As Double
        Dim PRI_ANT_EXENTO As Double

        Dim LIMITE As Double
        Dim SALDO As Double

        Dim SALARIO_MINIMO As Double


        Try

            ANTIGUEDAD = mTRABAJADOR.Antiguedad
            ' Years are rounded with Math.Round's default half-to-even rule before use, so 4.5
            ' years give 4 and 5.5 give 6.
            ANTIGUEDAD = Math.Round(ANTIGUEDAD, 0)
            POL = ANTIGUEDAD
            SALARIO_MINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            ' The ceiling is 90 minimum wages per rounded year. A minimum of 100 and 5 years give
            ' 45000.
            LIMITE = SALARIO_MINIMO * 90 * POL

            SALDO = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total +
                    mCONCEPTOS.Item("33").Total

            IND_CONST = mCONCEPTOS.Item("32").Total
            IND_LEY = mCONCEPTOS.Item("32A").Total
            PRI_ANT = mCONCEPTOS.Item("33").Total

            IND_CONST_EXENTO = 0
            IND_LEY_EXENTO = 0
            PRI_ANT_EXENTO = 0

            ' A combined total of zero or less leaves all three exemptions at 0.
            If SALDO > 0 Then
                If SALDO <= LIMITE Then
                    IND_CONST_EXENTO = IND_CONST
                    IND_LEY_EXENTO = IND_LEY
                    PRI_ANT_EXENTO = PRI_ANT
                Else
                    ' With a ceiling of 45000, take 32 = 30000, 32A = 10000 and 33 = 12000, a sum
                    ' of 52000. 32 and 32A are fully exempt, and 33 gets the remaining 5000.
                    If IND_CONST >= LIMITE Then
                        IND_CONST_EXENTO = LIMITE
                    Else
                        IND_CONST_EXENTO = IND_CONST
                        If IND_LEY >= (LIMITE - IND_CONST_EXENTO) Then
                            IND_LEY_EXENTO = (LIMITE - IND_CONST_EXENTO)
                        Else
                            IND_LEY_EXENTO = IND_LEY
                            If PRI_ANT >= (LIMITE - IND_CONST_EXENTO - IND_LEY_EXENTO) Then
                                PRI_ANT_EXENTO = (LIMITE - IND_CONST_EXENTO - IND_LEY_EXENTO)
                            Else
                                PRI_ANT_EXENTO = PRI_ANT
                            End If
                        End If
                    End If
                End If
            Else
                IND_CONST_EXENTO = 0
                IND_LEY_EXENTO = 0
                PRI_ANT_EXENTO = 0
            End If

            ' EX32 is assigned, not added to, with the sum of the three exempt parts, so this must
            ' run after 32, 32A and 33 have their final totals.
            mCONCEPTOS.Item("EX32").Total = IND_CONST_EXENTO
            mCONCEPTOS.Item("EX32").Total = mCONCEPTOS.Item("EX32").Total + IND_LEY_EXENTO
            mCONCEPTOS.Item("EX32").Total = mCONCEPTOS.Item("EX32").Total + PRI_ANT_EXENTO

            mCONCEPTOS.Item("32").Exento = IND_CONST_EXENTO
            mCONCEPTOS.Item("32A").Exento = IND_LEY_EXENTO
            mCONCEPTOS.Item("33").Exento = PRI_ANT_EXENTO

            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento


        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Each rule reads totals written by earlier ones, so the order is significant. For example,
    ''' 20A precedes 21, the indemnity rules precede their exemption split, 42 precedes 44, 44A and
    ''' 54B, 45 precedes 53, and the summaries precede the tax rule.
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

                ' The day-count concepts are computed before any perception rule.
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

                '----------------------------------------------------------------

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
                ' 20A must precede 21 because it may fill concept 21's Cap1 and flag it as
                ' captured.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The Christmas bonus rule (aguinaldo) sizes its exemption from the EX30 annual
                ' accumulation held in mANUALES.
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' These rules set totals for 32, 32A, 32B and 33. The exemption step that follows
                ' splits 32, 32A and 33 and replaces p_32A's Exento of 0.
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ' Exentos de la Indemnizacion
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Concept 42 is calculated with the F flag before 44, 44A and 54B, all of which
                ' read its total.
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

                ' 44 assigns EX44 and 44A adds to it, so these two calls cannot be swapped.
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 49Z and 49Y each touch only their own concept, so their relative order has no
                ' effect.
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' The perception and exemption summaries are built here for the tax rule. PERC is
                ' recomputed at the end, after deductions and provisions.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '-------------------------------------------------------------------------------- DEDUCCIONES
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                ' ISPTProyectaPeriodo selects the tax rule. 1 and 2 call base-class methods and 3
                ' calls this class's monthly projection; any other value runs no tax rule here.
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
                ' 53 copies 45's total unless captured, so the food-voucher perception must
                ' already be set.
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

                '-----------------------------------------------------------------------------------PROV
                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '-------------------------------------------------------------------------------- Totales
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End With
        Catch ex As Exception
            ' An exception that reaches this handler stops every remaining step of the sequence.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
