' Computes a worker's settlement by filling Total, Cap1, Exento and Gravado on the concept items
' of one shared CLS_COLLECTION_CONCEPTOS, keyed by concept code. ProcesarCalculoFiniquito calls
' the control, perception, deduction and provision steps in a fixed order, mixing inherited
' routines with the settlement versions defined here. Later steps read the totals that earlier
' steps left behind. Running items such as PGR1, PGR2, PGR3, EXEN and EX44 are added to by several
' steps, so the call order decides their final values. In most steps a captured item (Capturado
' with Cap1, Cap2 or Cap3) replaces the computed amount, and the first nonzero capture field wins.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Settlement formulas layered on CLS_ALMEVEL and driven by ProcesarCalculoFiniquito. Every
''' method catches its own exceptions and only shows a message box. A step that fails therefore
''' leaves its concepts partly written, and the run goes on with the later steps.
''' </summary>
Public Class CLS_ALMEVEL_fin
    Inherits CLS_ALMEVEL
    Private OPERACION As String

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Prices captured overtime: item 10 at twice the hourly rate (SueldoDiario / 8) per hour, item
    ''' 11 at three times, and items 17 and 18 at twice the daily wage per captured day. The exempt
    ''' parts of 10, 17 and 18 share one cap, used up in that order. They are written to EX10, EX17
    ''' and EX18 and summed into EXEN, while the taxable parts are added to PGR1. A worker earning
    ''' at most the minimum wage has 10, 17 and 18 fully exempt and adds nothing to PGR1 for them.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim WkSalMin As Double
                Dim WkFactor As Int32
                Dim WkTope As Double
                Dim WkCompFacT2 As Int32
                Dim WkTope2 As Double
                Dim WkTrabajador As CLS_TRABAJADOR = mTRABAJADOR
                Dim WkPeriodo As CLS_PERIODO = mPERIODO

                ' Only 10, 11 and EX10 are zeroed here. EX17 and EX18 are assigned only when 17 or
                ' 18 are captured in this call, and the final EXEN sums read them as the
                ' collection holds them.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' The factor depends on the hours captured on item 10 and also doubles the cap for
                ' 17 and 18: a Cap1 of 8 gives 1, and a Cap1 of 9 or more gives 2.
                WkFactor = IIf(.Item("10").Cap1 < 9, 1, 2)
                If .Item("10").Capturado Then
                    'Obtenemos el tope ( 5 Veces el Salario Minimo)
                    WkSalMin = GetSalarioMinimo_(WkTrabajador, WkPeriodo)
                    ' The cap is five minimum wages times the factor; with a minimum wage of 100
                    ' and factor 2 it is 1000.
                    WkTope = WkSalMin * 5 * WkFactor
                    ' Hours times the hourly rate times 2: with SueldoDiario 400 and 6 hours, 400
                    ' / 8 = 50, so 50 × 2 × 6 = 600.
                    .Item("10").Total = CDbl((WkTrabajador.SueldoDiario / 8) * 2 * .Item("10").Cap1)
                    If WkTrabajador.SueldoDiario <= WkSalMin Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Above the minimum wage, half the pay is exempt while that half fits the
                        ' cap, and the other half goes to PGR1. With a total of 600 and a cap of
                        ' 1000, exempt is 300 and PGR1 grows by 300. With a cap of 200, exempt is
                        ' 200 and PGR1 grows by 400.
                        If .Item("10").Total / 2 <= WkTope Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total / 2)
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = WkTope
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total - WkTope)
                            .Item("10").Exento = WkTope
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If


                'CAPTURADAS SIMPLE : 11  , 12  , 14  , 15  , 16  , 16A  -- 17 , 18
                If .Item("11").Capturado Then
                    ' These hours are fully taxable: 4 hours at SueldoDiario 400 give 50 × 3 × 4 =
                    ' 600, all added to PGR1.
                    .Item("11").Total = CDbl((WkTrabajador.SueldoDiario / 8) * 3 * .Item("11").Cap1)
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' Item 17 is paid by day, not by hour. Its exemption may use only what is left of
                ' the cap after EX10, and the cap is recomputed with the same item-10 factor.
                If .Item("17").Capturado Then
                    WkSalMin = GetSalarioMinimo_(WkTrabajador, WkPeriodo)
                    WkTope = WkSalMin * 5 * WkFactor
                    .Item("17").Total = CDbl(WkTrabajador.SueldoDiario * 2 * .Item("17").Cap1)
                    If WkTrabajador.SueldoDiario <= WkSalMin Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Example: cap 1000, EX10 300 and a 17 total of 1600. Half is 800, and 800
                        ' + 300 exceeds 1000, so the else branch gives EX17 = 700 and adds 900 to
                        ' PGR1.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= WkTope Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total / 2)
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = WkTope - .Item("EX10").Total
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = WkTope - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If
                ' Item 18 follows the same rule as 17, but its exemption gets only what the cap
                ' has left after EX10 and EX17 together.
                If .Item("18").Capturado Then
                    'c:Recuerde A PARTIR DEL 2004 SE LE PAGARA DIA DOBLE AL QUE TRABAJE EN
                    '      SABADO INGLES O DOMINGO
                    WkSalMin = GetSalarioMinimo_(WkTrabajador, WkPeriodo)
                    WkTope = WkSalMin * 5 * WkFactor
                    .Item("18").Total = CDbl(WkTrabajador.SueldoDiario * 2 * .Item("18").Cap1)
                    If WkTrabajador.SueldoDiario <= WkSalMin Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= WkTope Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total / 2)
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' Continuing the example, EX10 300 and EX17 700 use up the cap of
                            ' 1000, so EX18 is 0 and all of 18 goes to PGR1.
                            .Item("EX18").Total = WkTope - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = WkTope - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If

                End If
                ' EXEN is added to rather than assigned, so it combines with whatever other steps
                ' have already put there.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX10").Total
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX17").Total
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX18").Total

            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Settles vacation pay as item 20A. A captured 20A is paid as days times the daily wage (Cap1)
    ''' or as a plain amount (Cap2), and is fully taxable. Otherwise, the F09 settlement key takes
    ''' days from the FactoresDiferentes table by years of service, and every other key pays the
    ''' balance of vacation days plus the days accrued since the last anniversary. At the end, the
    ''' 20A days are copied into item 21 when 21 has neither a Cap1 nor a capture.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)


        Dim kSuma As Double
        Dim kVaca As Double
        Dim kDiasFracc As Integer
        Dim Dt As DataTable
        Dim vacaProp As Double
        Dim iDias As Integer
        Dim KRow As DataRow
        Dim WkDiasTrabajados As Double
        Dim WkTrabajador As CLS_TRABAJADORc = mTRABAJADOR

        With mCONCEPTOS

            Try
                If .Item("20A").Capturado Then
                    'c:Busca de que forma se Captura: Dias o Importe
                    If .Item("20A").Cap1 <> 0 Then
                        ' Cap1 is read as days and wins over Cap2, which is an amount: a Cap1 of 6
                        ' at a daily wage of 400 gives 2400.
                        .Item("20A").Total = (.Item("20A").Cap1 * WkTrabajador.SueldoDiario)
                    ElseIf .Item("20A").Cap2 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap2
                    Else
                        .Item("20A").Total = 0
                    End If
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' The balance returned for the trimmed worker key is counted as days still
                        ' owed, before the accrual for the current year is added.
                        kSuma = CLS_TRABAJADORc.GetSaldoDiasVacaciones(WkTrabajador.Clave.Trim)
                        Dim AnivDate As Date = fnUltimoAniversario(WkTrabajador.FechaIngreso)
                        ' When the leave date falls before the computed anniversary, the window
                        ' starts one year earlier, so it opens at the anniversary before the leave
                        ' date.
                        If WkTrabajador.FechaBaja < AnivDate Then
                            AnivDate = DateAdd(DateInterval.Year, -1, AnivDate)
                        End If
                        ' The count includes both ends: an anniversary on the 10th and a leave on
                        ' the 19th of the same month give 10 days.
                        iDias = DateDiff(DateInterval.Day, AnivDate, WkTrabajador.FechaBaja) + 1
                        ' Annual vacation days are spread per calendar day. 12 days a year over 73
                        ' days accrues 12 / 365 × 73 = 2.4; with a balance of 3 that is 5.4 days,
                        ' and at a daily wage of 400 the total is 2160.
                        vacaProp = (WkTrabajador.PrestacionVacaciones) / 365
                        kVaca = kSuma
                        kVaca = kVaca + (vacaProp * iDias)
                        WkDiasTrabajados = (kVaca * WkTrabajador.SueldoDiario)
                        'aqui el calculo de la prima
                        Dim vImss As Double = (WkDiasTrabajados + .Item("20A").Total) * (WkTrabajador.PrestacionPrimaVacacional / 100)
                        ' Cap1 keeps the days, not the amount, so the copy into item 21 at the end
                        ' passes days.
                        .Item("20A").Cap1 = kVaca
                        .Item("20A").Total = WkDiasTrabajados
                        ' Vacation pay on this computed path is fully taxable, and its amount is
                        ' added to PGR1.
                        .Item("PGR1").Total = .Item("PGR1").Total + WkDiasTrabajados
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        ' Storing the quotient in an Integer rounds it to the nearest whole
                        ' number, with halves to even: 547 inclusive days give 1 year and 548 give
                        ' 2. Truncate then receives a whole number, and zero or less becomes 1.
                        Dim anios As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        anios = anios / 365
                        anios = Convert.ToInt32(Decimal.Truncate(anios))
                        anios = IIf(anios <= 0, 1, anios)
                        kVaca = 0
                        ' Only the first row's VACACIONES_DIF is read, and a DBNull there gives 0
                        ' days. If the lookup returns Nothing, the days stay 0. An empty table
                        ' makes Rows(0) throw, and the message box is shown with 20A left as far
                        ' as it got.
                        Dt = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", anios)
                        If Not Dt Is Nothing Then
                            With Dt
                                KRow = .Rows(0)
                                kVaca = IIf(Not IsDBNull(KRow.Item("VACACIONES_DIF")), KRow.Item("VACACIONES_DIF"), 0)
                            End With
                        End If
                        ' This branch marks 20A fully taxable but, unlike the other computed
                        ' branch, adds nothing to PGR1.
                        .Item("20A").Cap1 = kVaca
                        .Item("20A").Total = kVaca * WkTrabajador.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If


                End If

                ' After this copy, item 21 counts as captured, so p_21_PRIMA_VACACIONAL_FIN_ takes
                ' its captured path with these days. The copy also runs when 20A itself was
                ' captured.
                If (mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False) Then
                    mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If

            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
            End Try


        End With
    End Function

    ''' <summary>
    ''' Chooses how item 21 is computed. A captured 21, including one marked captured by
    ''' p_20A_VacacionesProporcion, first gets Cap2 from WkTrabajador.f_pvaca and is passed to
    ''' p_21_PRIMA_VACACIONAL_CAPTURADA_. Otherwise p_21_PRIMA_VACACIONAL_PROPORCIONAL_ computes it.
    ''' Both receive the annual concepts collection.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim WkTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim WkPeriodo As CLS_PERIODO = mPERIODO
                Dim WkConcAnual As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                '----------------------------
                'VALIDACIONES  DE ACUMULADOS
                '----------------------------
                'BUSCAMOS SI SE CAPTURO EL CONCEPTO 21 COMO 2DO. CONCEPTO DE PAGO

                If .Item("21").Capturado Then
                    .Item("21").Cap2 = WkTrabajador.f_pvaca
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(WkTrabajador, WkPeriodo, mCONCEPTOS, WkConcAnual)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(WkTrabajador, WkPeriodo, mCONCEPTOS, WkConcAnual)
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles item 30 and splits it into exempt and taxable parts. A captured Cap1 or Cap2 is
    ''' taken as the amount itself, not as days. For the F09 key, the days come from the
    ''' AGUINALDO_DIF column of FactoresDiferentes. For any other key, the amount accrues from the
    ''' start of the leave year (or the hire date, if later) to the leave date, less absence days.
    ''' The exempt part is capped by 30 minimum wages less what was already exempted this year, and
    ''' the taxable rest is added to PGR2.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim WkAguinMax As Double
                Dim DiasAnio As Integer
                Dim TablaAuxDiferentes As DataTable
                Dim TablaAusentismos As DataTable
                Dim KRow As DataRow
                Dim vAguinaldo As Double
                Dim vImporteAguinaldo As Double
                Dim vDias As Integer
                Dim vDiasTrabajados As Integer

                Dim vFechaAguinaldo As Date

                Dim WkTrabajador As CLS_TRABAJADOR = mTRABAJADOR
                Dim WkPeriodo As CLS_PERIODO = mPERIODO
                Dim iDiasAusentismos As Integer
                Dim aryDiasAusentismo() As DataRow
                Dim strDiasAusentismos As String

                'BUSCAMOS SI SE CAPTURO EL CONCEPTO 30 COMO 2DO. CONCEPTO DE PAGO
                If .Item("30").Capturado Then
                    'buscamos de que forma se Captura: Dias o Importe
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' The year start comes from the year of the leave date, not from the period.
                        ' The start moves to the hire date when hiring was this year.
                        vFechaAguinaldo = "01/01/" & WkTrabajador.FechaBaja.Year.ToString
                        'c:Buscamos la fecha de inicio de trabajo para saber si existe en el
                        'aReGlo 30 de retiro pues del aguinaldo proporcional
                        If WkTrabajador.FechaIngreso >= vFechaAguinaldo Then
                            vFechaAguinaldo = WkTrabajador.FechaIngreso
                        End If
                        ' Absences are counted one per selected row, between the start date and
                        ' the leave date, and only for types F, P, X and S. If the table is
                        ' Nothing, the count stays 0.
                        TablaAusentismos = WkTrabajador.GetAusentismos
                        If Not TablaAusentismos Is Nothing Then
                            ' DataTable.Select expects date literals between # signs in
                            ' month/day/year order, so both dates are formatted as MM/dd/yyyy
                            ' whatever the current culture.
                            strDiasAusentismos = "(fecha_ausentismo>=#" & Format(vFechaAguinaldo, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(WkTrabajador.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            aryDiasAusentismo = TablaAusentismos.Select(strDiasAusentismos)
                            iDiasAusentismos = aryDiasAusentismo.Length
                        End If

                        ' Example in a non-leap year: from 1 January to 31 March, DateDiff gives
                        ' 89; 4 absences leave 85, and counting the last day makes 86. A leave
                        ' date before the start date gives 0 days regardless of absences.
                        vDias = DateDiff(DateInterval.Day, vFechaAguinaldo, WkTrabajador.FechaBaja)
                        vDias = vDias - iDiasAusentismos

                        If WkTrabajador.FechaBaja >= vFechaAguinaldo Then
                            vDias += 1
                        Else
                            vDias = 0
                        End If

                        ' Annual days are spread per calendar day: 15 days a year over 73 days
                        ' gives 15 / 365 × 73 = 3 days, and at a daily wage of 400 the amount is
                        ' 1200.
                        vAguinaldo = WkTrabajador.PrestacionAguinaldo / 365

                        vDiasTrabajados = vDias

                        vImporteAguinaldo = vAguinaldo * vDiasTrabajados * WkTrabajador.SueldoDiario

                        ' Cap1 holds the days earned (3 in the example), not the calendar days
                        ' counted.
                        .Item("30").Cap1 = vAguinaldo * vDiasTrabajados
                        .Item("30").Total = vImporteAguinaldo

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        Dim anios As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        anios = anios / 365
                        anios = Convert.ToInt32(Decimal.Truncate(anios))
                        anios = IIf(anios <= 0, 1, anios)
                        vDiasTrabajados = 0

                        TablaAuxDiferentes = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", anios)
                        If Not TablaAuxDiferentes Is Nothing Then
                            With TablaAuxDiferentes
                                KRow = .Rows(0)
                                vDiasTrabajados = IIf(Not IsDBNull(KRow.Item("AGUINALDO_DIF")), KRow.Item("AGUINALDO_DIF"), 0)
                            End With
                        End If
                        ' F09 pays the table's days at the daily wage; 15 days at 400 give 6000.
                        .Item("30").Cap1 = vDiasTrabajados
                        .Item("30").Total = vDiasTrabajados * WkTrabajador.SueldoDiario
                    End If

                End If

                'C:Agregado el 15-OCT-2004 Para manejo de AGUINALDO PROPORCIONAL 
                WkAguinMax = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

                ' The exempt cap shrinks by the EX30 already exempted this year and never goes
                ' below zero: 30 × 100 = 3000 less an accumulated 1000 leaves 2000.
                WkAguinMax = WkAguinMax - mANUALES.Item("EX30").AcumuladoAnual
                WkAguinMax = IIf(WkAguinMax < 0, 0, WkAguinMax)

                ' Example: an amount of 2500 against a cap of 2000 gives EX30 2000, Gravado 500
                ' and adds 500 to PGR2. An amount of 1500 is fully exempt and adds 0 to PGR2. The
                ' split applies to captured and computed amounts alike.
                If .Item("30").Total > WkAguinMax Then
                    .Item("EX30").Total = WkAguinMax
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = WkAguinMax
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
    ''' Sets the total of item 32 and leaves Exento and Gravado to c_EXENTOS_INDEMNIZACION_. Unless
    ''' the settlement key is F05, a captured 32 is paid as days times the daily wage (Cap1) or as
    ''' an amount from Cap2 or Cap3. Without a capture, the first nonzero field of mFINIQUITO
    ''' decides, in the order AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias,
    ''' AntiguedadDias. Under F05 the same order applies, but Cap3 replaces SueldoDiario as the
    ''' daily rate and a capture is not read. When every field is zero, Total and Cap1 keep their
    ''' incoming values.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    'c:Determinamos la forma en que se Capturo la Inde.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' A fixed amount is turned back into days: 12000 at a daily wage of 400 is
                        ' 30 days.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months count as 30 days each: 3 months at 400 give 90 days and 36000.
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
                        ' Under F05, Cap3 is divided into the amount and multiplied by the days,
                        ' so it acts as the daily rate. With a Cap3 of 500, 3 months give 90 days
                        ' and 45000.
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
    End Function

    ''' <summary>
    ''' Computes item 32A. A captured Cap1 or Cap2 is taken as the amount itself. Otherwise, days =
    ''' AntiguedadDias / 365 × (Antiguedad × 365), which equals AntiguedadDias × Antiguedad, and the
    ''' total is those days at the daily wage. The whole total is added to PGR3 and marked taxable
    ''' here. c_EXENTOS_INDEMNIZACION_ later replaces Exento and Gravado with its cap-based split.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try

            With mCONCEPTOS
                Dim Max20Dias As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                'buscamos si hay captura del concepto en menú de Captura de Pagos de Fin de mes
                If mCONCEPTOS.Item("32A").Capturado Then
                    'buscamos de que forma se Captura: Dias o Importe
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If
                Else
                    ' Example: AntiguedadDias 20 and Antiguedad 3 give 20 / 365 × 1095 = 60 days,
                    ' and at 400 a day the total is 24000.
                    mCONCEPTOS.Item("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                End If

                mCONCEPTOS.Item("PGR3").Total = mCONCEPTOS.Item("PGR3").Total + .Item("32A").Total
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Item 32B takes only captured values, Cap1 first and then Cap2, as an amount. When it is not
    ''' captured, its Total stays as it came in, and that value is still added to PGR2 and marked
    ''' fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                'buscamos si hay captura del concepto en menú de Captura de Pagos de Fin de mes
                If mCONCEPTOS.Item("32B").Capturado Then
                    'buscamos de que forma se Captura: Dias o Importe
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1 'OJO - Aqui si eran dias 20 x Años Trabajados /365
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If

                mCONCEPTOS.Item("PGR2").Total = mCONCEPTOS.Item("PGR2").Total + .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes item 33 on a daily base capped at two minimum wages. A captured Cap1 is a number of
    ''' days on that base, and Cap2 is an amount. Otherwise Cap1 holds mFINIQUITO.PrimaAntiguedad
    ''' and the total is base × PrimaAntiguedad × Antiguedad. Exento and Gravado are left to
    ''' c_EXENTOS_INDEMNIZACION_, and no running total is touched.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try

            Dim WkSalMin As Double

            WkSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)


            'buscamos si hay captura del concepto en menú de Captura de Pagos de Fin de mes
            If mCONCEPTOS.Item("33").Capturado Then
                'buscamos de que forma se Captura: Dias o Importe
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' Example: a minimum wage of 100 and a daily wage of 300 give a base of 200,
                    ' so 12 captured days pay 2400. With a daily wage of 150, the wage itself is
                    ' the base.
                    If mTRABAJADOR.SueldoDiario > WkSalMin * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (WkSalMin * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                If mTRABAJADOR.SueldoDiario > WkSalMin * 2 Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    ' Example: base 200, PrimaAntiguedad 12 and Antiguedad 5 give 200 × 12 × 5 =
                    ' 12000; Cap1 keeps the 12, not the 60 days.
                    mCONCEPTOS.Item("33").Total = (WkSalMin * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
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

#Region "DEDUCCIONES"
    ''' <summary>
    ''' Settles item 44 as an exempt amount and writes that amount to EX44 by assignment. A captured
    ''' 44 takes Cap1, Cap2 or Cap3 as the amount. Otherwise the amount is the balance of saldo 54,
    ''' when that saldo exists, plus this run's concept 42 total, so p_42_FondoAhorro must run
    ''' first. Because EX44 is assigned here, this step must run before
    ''' p_44A_LiquidacionFondoAhorroEmpresa, which adds to it.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                'buscamos si se capturo el concepto 44 para liquidacion
                If .Capturado Then
                    'buscamos de que forma se Captura: Dias o Importe
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                    'El sado será el importe ya sea que se haya calculado o capturado
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    '     Saldo Aportacion BopGrupo 021 , Concepto 04 DescTrabReal 0 
                    If mSALDOS.Item("54") IsNot Nothing Then
                        ' When saldo 54 is missing, Total and Exento start from whatever the item
                        ' already held instead of from zero.
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If

                    ' Example: a saldo of 5000 and a concept 42 of 200 give Total and Exento of
                    ' 5200, and EX44 becomes 5200.
                    .Total = .Total + mCONCEPTOS.Item("42").Total
                    .Exento = .Exento + mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Mirrors p_44_LiquidacionFondoAhorroTrabajador for item 44A. It reads saldo 54A and also adds
    ''' this run's concept 42 total, but it adds its exempt amount to EX44 instead of assigning it.
    ''' Example: EX44 of 5200 from item 44 plus a 44A of 5200 gives EX44 of 10400.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
                'buscamos si se capturo el concepto 44 para liquidacion
                If .Capturado Then
                    'buscamos de que forma se Captura: Dias o Importe
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                    'El sado será el importe ya sea que se haya calculado o capturado
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("EX44").Total + .Exento
                Else
                    '     Saldo Aportacion BopGrupo 021 , Concepto 04 DescTrabReal 0 
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        ' As with item 44, a missing saldo 54A leaves Total and Exento at their
                        ' incoming values before concept 42 is added.
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If

                    .Total = .Total + mCONCEPTOS.Item("42").Total
                    .Exento = .Exento + mCONCEPTOS.Item("42").Total
                    ' This adds to EX44, so 44 must run first because it assigns EX44. The
                    ' captured branch above adds in the same way.
                    mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("EX44").Total + .Exento

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes item 45 and its exempt part. The days are the sum of what
    ''' GetTrabajadorVigenteMesAnterior and GetTrabajadorVigenteMesActual return for the trimmed
    ''' key, the year and MesAcumula. A captured Cap1 is the credit itself; otherwise the credit is
    ''' days × daily wage × a parameter factor. The credit is capped at 30 minimum wages, rounded to
    ''' whole units, recorded as EX49 and added to EXEN. Nothing is computed when the days are zero
    ''' and 45 is not captured.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                Dim WkExenTot As Double
                Dim WkMaxD As Double
                Dim WkFactor As Double
                Dim WkTope As Double
                Dim cHRS740 As Double
                Dim WkSalMin As Double
                Dim DiasMaximo As Int32
                Dim WkTotDia As Double
                Dim WkLiqD As Double
                Dim WkSaldoGv As Double
                Dim WkSaldoSv As Double
                Dim FechaTerminoXAsist As Date
                Dim FechaTerminoXPunt As Date
                Dim _Year As Int32 = 0
                Dim _Month As Int32 = 0
                Dim Dias As Double = 0
                Dim WkPeriodo As CLS_PERIODO = mPERIODO
                Dim WkTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim DiasevalMes As Integer
                Dim Cred As Double
                Dim UltSDI As Double

                Dias = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(WkTrabajador.Clave.Trim, WkPeriodo.Ejercicio, WkPeriodo.MesAcumula)
                Dias = Dias + CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(WkTrabajador.Clave.Trim, WkPeriodo.Ejercicio, WkPeriodo.MesAcumula)

                ' CInt rounds to the nearest whole day with halves to even, so 29.5 becomes 30 and
                ' 30.5 also becomes 30.
                DiasevalMes = CInt(Dias)

                'CAPTURADAS SIMPLE : 45  , 49  , 50 
                WkSalMin = GetSalarioMinimo_(WkTrabajador, WkPeriodo)
                WkMaxD = WkSalMin * 30
                ' Math.Round with no mode rounds halves to even: a minimum wage of 101.35 gives
                ' 3040.5, which becomes 3040.
                WkMaxD = System.Math.Round(WkMaxD, 0)
                Cred = 0
                ' Item 45 is zeroed first, so when Cred ends at 0 the item stays 0 and EX49, EXEN
                ' and PGR1 are left untouched.
                .Item("45").Total = 0

                If .Item("45").Capturado Then
                    Cred = .Item("45").Cap1


                ElseIf Dias <> 0 Then

                    ' The first character of the trimmed worker type picks the factor. S uses
                    ' ValesDespensaSp; anything else, including an empty type, uses
                    ' ValesDespensaCp.
                    If Mid(WkTrabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
                        WkFactor = gPARAMS02.ValesDespensaSp
                        ' Example: a daily wage of 400, 30 days and a factor of 0.1 give 1200.
                        Cred = WkTrabajador.SueldoDiario * DiasevalMes * WkFactor
                    Else
                        WkFactor = gPARAMS02.ValesDespensaCp
                        Cred = WkTrabajador.SueldoDiario * DiasevalMes * WkFactor
                    End If

                End If

                If Cred <> 0 Then
                    ' Example of the cap: with a WkMaxD of 3040, a computed 3500 becomes 3040.
                    If Cred > WkMaxD Then
                        Cred = WkMaxD
                    End If

                    ' A fraction above one half rounds up and anything else rounds down, so
                    ' 1200.51 becomes 1201 while 1200.5 becomes 1200.
                    If (Cred - Decimal.Truncate(Cred)) > 0.5 Then
                        Cred = Decimal.Truncate(Cred) + 1
                    Else
                        Cred = Decimal.Truncate(Cred)
                    End If
                    .Item("45").Total = Cred

                    ' Cred cannot exceed WkMaxD at this point, so WkTope equals the total, Gravado
                    ' is 0 and PGR1 grows by 0.
                    WkTope = IIf(.Item("45").Total <= WkMaxD, .Item("45").Total, WkMaxD)
                    ' The exempt part is recorded under EX49 and on item 45.
                    .Item("EX49").Total = WkTope
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX49").Total
                    .Item("PGR1").Total = .Item("PGR1").Total + (.Item("45").Total - .Item("EX49").Total)
                    .Item("45").Exento = WkTope
                    .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Item 49Y takes a captured Cap1, Cap2 or Cap3 as the amount; otherwise it takes the balance
    ''' of saldo 64 when that saldo exists. When neither applies, Total keeps its incoming value. No
    ''' exempt, taxable or running total is written.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("49Y")
                If .Capturado Then
                    'buscamos de que forma se Captura: Dias o Importe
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
                    If mSALDOS.Item("64") IsNot Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If

                    'c:Agregado el 20-ABR-2005 Para manejo de la Liq. de Caja de Ahorro
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Item 49Z is set only from a captured Cap1, Cap2 or Cap3; without a capture, its Total is
    ''' left as it came in.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("49Z")
                If .Capturado Then
                    'buscamos de que forma se Captura: Dias o Importe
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


#End Region

#Region "DEDUCCIONES - PERCEPCIONES"

    ''' <summary>
    ''' Computes the month's tax net of subsidy and writes a positive net to item 51 and a negative
    ''' net to 51A. The monthly base is this run's PGR1 plus the month's accumulated PGR1, unless
    ''' PGR1 was captured. The tax uses the row GetTablaImpuestos113 returns for that base, less the
    ''' tax already accumulated this month. The subsidy is the CuotaFija of GetTablaImpuestos115's
    ''' row, less what was already credited. A captured IMP1, CRED, 51 or 51A replaces the computed
    ''' value.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim WkTrabajador As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS
                Dim iSemestre As Int32
                Dim MaxISPTMensual As Double
                Dim WkISPTMes As Double
                Dim MaxSUBSMen As Double
                Dim MinSBMB As Double
                Dim WkSubsdio As Double
                Dim WkISPTMensual As Double
                Dim TotISPTMes As Double
                Dim TotCreditoMes As Double
                Dim WkSecActual As Double
                'ajustes al credito al salario 
                Dim Tisr As CLS_TABLAS_IMPUESTOS
                Dim TsubsI As CLS_TABLAS_IMPUESTOS
                Dim TSubsF As CLS_TABLAS_IMPUESTOS

                Dim ISPTMaxMensual As Double
                Dim SDFMaxMensual As Double
                Dim ISPTProyectado As Double
                Dim CreditoSDF As Double
                Dim WkBaseGrav As Double
                Dim WkISPTMenos As Double
                Dim WkCumImp As Double
                Dim NETO1 As Double
                Dim anio As Int32

                Dim WkPeriodo As CLS_PERIODO = mPERIODO
                Dim WkISPTAux As Double
                iSemestre = WkPeriodo.SecuenciasMes - WkPeriodo.SecuenciaActual + 1
                If iSemestre <= 0 Then iSemestre = 1

                ' A captured PGR1 replaces both the base and PGR1's own total, so steps after this
                ' one see Cap1 instead of the accumulated taxable income.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    WkISPTMensual = .Item("PGR1").Total
                Else
                    WkISPTMensual = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                End If

                ' Each table lookup is keyed by the same monthly base.
                Tisr = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(WkISPTMensual)
                TsubsI = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(WkISPTMensual)
                TSubsF = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(WkISPTMensual)


                'ISPT para el Mes
                If .Item("IMP1").Capturado Then
                    .Item("IMP1").Total = .Item("IMP1").Cap1
                Else
                    MinSBMB = Tisr.LimiteInferior
                    MaxSUBSMen = Tisr.CuotaFija
                    WkSubsdio = Tisr.Excedente / 100
                    ' The excess over the lower limit is multiplied by Excedente / 100 and the
                    ' fixed fee is added. A base of 10000, lower limit 8000, Excedente 20 and fee
                    ' 700 give 2000 × 0.20 + 700 = 1100. With 300 already accumulated this month,
                    ' IMP1 becomes 800.
                    WkISPTMes = ((WkISPTMensual - MinSBMB) * WkSubsdio) + MaxSUBSMen
                    .Item("IMP1").Total = WkISPTMes - mANUALES.Item("IMP1").AcumuladoMensual
                End If

                'SUBSIDIO PARA EL MES
                'BUSCAMOS SI SE CAPTURÓ EL SUBSIDIO CORRES PONDIENTE AL MES   Prestacion 130 de la Captura de Anuals
                If .Item("CRED").Capturado Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                Else
                    WkSubsdio = TSubsF.CuotaFija
                    ' Example: a CuotaFija of 200 with 50 already credited this month gives a CRED
                    ' of 150. With an IMP1 of 800, the net is 650 and goes to item 51.
                    .Item("CRED").Total = WkSubsdio - mANUALES.Item("CRED").AcumuladoMensual
                End If

                'AHORA CALCULEMOS EL IMPUESTO TRIMESTRAL ( A PAGAR=POSITIVO)
                WkISPTMenos = .Item("IMP1").Total - .Item("CRED").Total

                ' aqui se coloca el que se muestra en el payroll
                .Item("IMP1").Total = .Item("IMP1").Total
                .Item("CRED").Total = .Item("CRED").Total


                'c:El codigo del programa original debe ser variable ya que sobre esta iran cambiando
                'seguro la forma en que se lleva a cabo el ISPT

                If WkISPTMenos > 0 Then
                    'Este concepto debe considerarse deduccion no neutra
                    .Item("51").Total = WkISPTMenos
                    'Este concepto debe tener parametro "ASIGNABLE"
                    .Item("51A").Total = 0
                Else
                    'Este concepto debe considerarse deduccion no neutra
                    .Item("51").Total = 0
                    'Este concepto debe tener parametro "ASIGNABLE"
                    .Item("51A").Total = WkISPTMenos
                End If

                'c:Si resulta que existe saldo a favor del trabajador independientemente de 
                '  del concepto a usar es a favor entonces hay que validar que no exista
                '  saldo mixto

                'c:Ejemplo: 51 = -63.70 , 51A= 7.98 , el monto a considerar sera el 51A 
                'c:Debido a que hubo compensación a favor.

                If .Item("51A").Total <> 0 Then
                    ' Any nonzero 51A clears 51 and keeps 51A. After this a positive net
                    ' survives as 51 and a negative net as 51A.
                    .Item("51").Total = 0
                End If


                ' A captured 51 replaces the computed net and clears 51A. The check for a captured
                ' 51A comes after, so if both are captured, 51A wins and 51 ends at 0.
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
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Item 53 equals item 45's total unless captured, so it must run after p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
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
    ''' Item 54B takes a captured Cap1, Cap2 or Cap3 as the amount. Otherwise, when saldo 54 exists,
    ''' it sums saldos 54 and 54A plus twice this run's concept 42, less the annual 54B already
    ''' accumulated: 5000 + 5000 + 2 × 200 − 1000 = 9400. With no capture and no saldo 54, its Total
    ''' stays as it came in.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim AhorroAcumAnual As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")

                If .Capturado Then
                    'buscamos de que forma se Captura: Dias o Importe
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
                    If mSALDOS.Item("54") IsNot Nothing Then
                        'calculamos lo que aportaria el trabajador al Fondo por una Jubilacion 
                        .Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + (mCONCEPTOS.Item("42").Total * 2) - AhorroAcumAnual

                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Item 99 is set only from a captured Cap1; otherwise its Total is left as it came in.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim SumAux As Double ' Declarada Para el Calculo de Percepciones - Deducciones y Presentacion en Cuadricula
        Try

            With mCONCEPTOS
                Dim WkTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim WkPeriodo As CLS_PERIODO = mPERIODO

                If mCONCEPTOS.Item("99").Capturado Then
                    mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try

    End Function


#End Region

#Region "CONTROL"

    ''' <summary>
    ''' Sets DVIG and keeps it from going below zero. A nonzero Cap1 or a capture makes Cap1 the
    ''' value. Otherwise DVIG is DiasTrabajados less DVAC. The exception: with PagoConfianza on, a
    ''' worker type other than SA, a month-end period of at least 15 days and more than 15 days
    ''' worked, it is held to 15 less DVAC. Because DVAC is read here, the step that sets it must
    ''' run first.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim Dias As Integer = 0
            Dim WkTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim WkPeriodo As CLS_PERIODO = mPERIODO
            With mCONCEPTOS

                'buscamos si algun concepto esta capturado
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    'buscamos si se paga confianza para los trabajadores
                    If gPARAMS02.PagoConfianza Then
                        ' y no es sindicalizado
                        If WkTrabajador.TipoTrabajador.Trim <> "SA" And WkPeriodo.IsMesFin Then
                            ' Example: 16 days worked and 2 DVAC days give 15 − 2 = 13 instead of
                            ' 14.
                            If WkPeriodo.Dias >= 15 And WkTrabajador.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = WkTrabajador.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            'c:Este control solo debe ser utilizado para el caso en que sea el ultimo periodo del mes
                            'para calcular prestamos INFONAVIT o CREDITO FONACOT de 15 dias iguales a 30 dias trabajados
                            .Item("DVIG").Total = WkTrabajador.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = WkTrabajador.DiasTrabajados - .Item("DVAC").Total
                    End If
                End If

                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts absence rows of the listed types dated inside the period's cut-off range, stores the
    ''' count in DAUS and takes it off DVIG, which is kept from going below zero. DVIG is reduced,
    ''' not recomputed, so it must be set before this step.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim WkTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim ClsConcepTot As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim WkPeriodo As CLS_PERIODO = mPERIODO

            Dim iDiasAusentismos As Integer
            Dim aryDiasAusentismo() As DataRow
            Dim strDiasAusentismos As String

            Dim xMes As Int32
            Dim xAno As Int32

            Dim vFechaFin As Date
            Dim vFechaIni As Date


            Dim TablaAusentismos As DataTable

            ' Takes the month before the cut-off month, with January wrapping to December of the
            ' previous year.
            xMes = CInt(WkPeriodo.FechaCorteFinal.Month.ToString) - 1
            xAno = CInt(WkPeriodo.FechaCorteFinal.Year.ToString)
            If xMes <= 0 Then
                xMes = 12
                xAno = xAno - 1
            End If

            'Fechas INICIO Y FIN que tomaremos de referencia para obtener los dias 
            '  del trabajador dentro de un Rango. 
            vFechaIni = "23" & "/" & xMes & "/" & xAno ' Fecha_Ini
            vFechaFin = "22" & "/" & WkPeriodo.FechaCorteFinal.Month.ToString & "/" & WkPeriodo.FechaCorteFinal.Year.ToString ' Fecha_Fin

            'c: Ahora buscamos el numero de dias de ausentismos dentro del periodo de corte
            'c: Para no afectar los dias de DescansosXVacaciones
            TablaAusentismos = WkTrabajador.GetAusentismos

            If Not TablaAusentismos Is Nothing Then

                strDiasAusentismos = "(fecha_ausentismo>=#" & Format(WkPeriodo.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(WkPeriodo.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                aryDiasAusentismo = TablaAusentismos.Select(strDiasAusentismos)
                iDiasAusentismos = aryDiasAusentismo.Length
            End If
            'DAUS inicializado con los dias de AUSENTISMOS que se supone acumulado de 
            'c:las Faltas Justificadas e Injustificadas entre algunos tipos de ausentismos facturables
            ClsConcepTot.Item("DAUS").Total = 0
            ' Each selected row counts as one day. The filter uses FechaCorteInicial and
            ' FechaCorteFinal, formatted month-first for DataTable.Select.
            ClsConcepTot.Item("DAUS").Total = iDiasAusentismos

            ' Example: a DVIG of 15 with 3 absence rows leaves 12; with 20 rows, DVIG is set to 0.
            ClsConcepTot.Item("DVIG").Total = ClsConcepTot.Item("DVIG").Total - ClsConcepTot.Item("DAUS").Total

            If ClsConcepTot.Item("DVIG").Total < 0 Then
                ClsConcepTot.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net to whole units and books the difference in REDO, which is added to DEDU so
    ''' that PERC − DEDU still equals TOTA. A net of 1234.56 becomes 1235 with REDO −0.44, and DEDU
    ''' drops by 0.44. A net of 1234.40 becomes 1234 with REDO 0.40. Math.Round rounds halves to
    ''' even, so 1234.5 becomes 1234.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim WkRedondoN As Double
            Dim WkRedondoS As Double
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Nueva Politica de Redondeos al Peso
                WkRedondoN = Math.Round(.Item("TOTA").Total, 0)
                WkRedondoS = .Item("TOTA").Total - WkRedondoN
                WkRedondoS = Math.Round(WkRedondoS, 2)
                .Item("REDO").Total = WkRedondoS
                .Item("TOTA").Total = WkRedondoN
                .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total
            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Splits items 32, 32A and 33 into exempt and taxable parts against one limit of 90 minimum
    ''' wages per rounded year of service, filling the limit in the order 32, 32A, 33. The total
    ''' exempt amount goes to EX32 by assignment, and each item's Gravado is its total less its
    ''' exempt share. It needs the totals from p_32_Indemnizacion, p_32A_INDEMNIZACION_20_DIAS_AÑO_
    ''' and p_33_PRIMA_ANTIGUEDAD_, and it overwrites the Exento and Gravado that p_32A set.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim WkAntig As Int32
                Dim WkSalMin As Double
                Dim totaIndem As Double
                Dim totaXTA As Double
                Dim totaPAD As Double
                Dim totaConceptos As Double
                Dim F32Exen As Double
                Dim F32AExen As Double
                Dim F33Exen As Double
                Dim LimitF33 As Double

                ' Round with no mode rounds halves to even: 4.6 years gives 5 and 4.5 gives 4.
                ' With a minimum wage of 100 and 5 years, the limit is 45000.
                WkAntig = Round(mTRABAJADOR.Antiguedad, 0)
                'c:Tomamos los 90 Dias de Salario Minimo por cada año de antiguedad
                WkSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                LimitF33 = WkSalMin * 90 * WkAntig

                'Contra el limite exento se disminuyen en orden la Indemnizacion, los 20 dias por Año
                'y la Prima de Antiguedad
                'Asi el Excedente Seria lo gravable


                totaConceptos = .Item("32").Total + .Item("32A").Total + .Item("33").Total

                F32Exen = .Item("32").Total
                F32AExen = .Item("32A").Total
                F33Exen = .Item("33").Total

                totaIndem = 0 : totaXTA = 0 : totaPAD = 0

                ' Example: 32 = 30000, 32A = 10000 and 33 = 8000 sum to 48000, above 45000. So 32
                ' keeps 30000 exempt, 32A 10000, and 33 the remaining 5000, leaving 3000 of 33
                ' taxable. When the sum is at most the limit, each item is fully exempt; a sum of
                ' zero or less exempts nothing.
                If totaConceptos > 0 Then
                    If totaConceptos <= LimitF33 Then

                        totaIndem = F32Exen
                        totaXTA = F32AExen
                        totaPAD = F33Exen
                    Else
                        '1.-Indemnizaciones
                        If F32Exen >= LimitF33 Then
                            totaIndem = LimitF33
                        Else
                            totaIndem = F32Exen

                            If F32AExen >= LimitF33 - totaIndem Then
                                'c:Aqui existe Excedente
                                totaXTA = LimitF33 - totaIndem
                            Else
                                totaXTA = F32AExen
                                If F33Exen >= LimitF33 - totaIndem - totaXTA Then
                                    'c:Aqui existe Excedente
                                    totaPAD = LimitF33 - totaIndem - totaXTA
                                Else
                                    totaPAD = F33Exen
                                End If
                            End If
                        End If
                    End If
                Else
                    totaIndem = 0 : totaXTA = 0 : totaPAD = 0
                    'c:Aqui no existe nada que sobre
                End If

                .Item("EX32").Total = totaIndem
                .Item("EX32").Total = .Item("EX32").Total + totaXTA
                .Item("EX32").Total = .Item("EX32").Total + totaPAD

                mCONCEPTOS.Item("32").Exento = totaIndem
                mCONCEPTOS.Item("32A").Exento = totaXTA
                mCONCEPTOS.Item("33").Exento = totaPAD

                mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
                mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Each step reads what earlier steps wrote, so moving a call can change running totals such as
    ''' PGR1, EXEN and EX44. The Try here only shows exceptions that a called step lets escape, and
    ''' any remaining steps are then skipped. LiqPrestamos is passed only to
    ''' fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            With Me

                'CONTROL PRIMEROS CONCEPTOS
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

                'PERCEPCIONES INICIALES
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
                ' Overtime adds taxable parts to PGR1 and exempt parts to EXEN. It must run before
                ' d_51_ISPT_ProyectaSUBSMen_FIN, which reads PGR1.
                .p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                'PRIMER COMPLEMENTO DE LAS PERCEPCIONES
                'VACACIONES TIEMPO PROPORCIONAL
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Must precede p_21_PRIMA_VACACIONAL_FIN_, because it may copy its days into item
                ' 21 and mark it captured.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                'PRIMA VACACIONAL PROPORCIONAL
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Adds the taxable part to PGR2 and reads the annual EX30 accumulated in mANUALES.
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ' Must follow items 32, 32A and 33, whose totals it splits into exempt and taxable
                ' parts.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'c:Incluirles aqui las Prestaciones Normales
                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Passes "F" and must precede 44 and 44A, which add concept 42's total. 44 then
                ' assigns EX44 before 44A adds to it.
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                ' Runs before d_53_VALES_DESPENSA_FIN, which copies item 45's total.
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'c:Aqui se agrego el 17-MAY-2005 La Liquidación de la Caja de Ahorro
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                ' 49Z and 49Y are independent of each other; each writes only its own item.
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' c_PERC_PERCEPCIONES_ runs here, before taxes and deductions, and again near the
                ' end once all deductions are set.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'PERC EXACTAMENTE

                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Receives LiqPrestamos and the "F" flag. It runs after the exempt and taxable
                ' totals and before the tax selection.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                'c:Agregado el 01-NOV-2011
                'DEDUCCIONES
                'Calculo de la MENSUALIDAD DE TRABAJO DE CUOTAS DE RECUPERACION

                Select Case gPARAMS02.ISPTProyectaPeriodo
                    ' At most one tax routine runs, chosen by gPARAMS02.ISPTProyectaPeriodo. Any
                    ' other setting runs none, leaving 51 and 51A as they came in.
                    Case CalculoISPTProyectado.ISPT1613y1614_c_aguinaldoTrimestral
                        .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case CalculoISPTProyectado.Proyectado_ISPT1613_SubsidioActual1614
                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case CalculoISPTProyectado.Proyectado_ISPT1613_SubsidioMensualActual1614 'Proyectado_ISPT1613_SubsidioMensualActual1614 Implementación 2012
                        ' This is the override defined in this class.
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select

                'Deduccion en Regla 86
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'calcula retencion con REGLA 79
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                'DEDUCCION / PERCEPCION
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'Anticipo de Sueldo
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                .d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Con Que Base SBC o Neto
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Totals come last so that they include every perception and deduction written
                ' above.
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With

            Exit Sub
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)

        End Try
    End Sub


#End Region
End Class
