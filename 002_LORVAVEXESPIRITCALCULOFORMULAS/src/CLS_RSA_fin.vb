' Computes a termination-settlement payroll run for one worker by reading and writing a single
' shared CLS_COLLECTION_CONCEPTOS keyed by concept codes. The p_ methods set each earning's Total
' and usually split it into Exento and Gravado, pushing the taxable part into the PGR1 or PGR2
' buckets and the exempt part into EX-prefixed keys and EXEN. The d_ methods fill the 51, 53 and
' 54B concepts, and the c_ methods derive day counts, the indemnity exemption and the rounded net.
' A captured concept (Capturado with Cap1 to Cap3) overrides the automatic formula almost
' everywhere. ProcesarCalculoFiniquito calls the steps in a fixed order that matters, because
' later steps read totals written earlier and several steps accumulate with +=, so running a step
' twice double-counts. Each method catches its own exceptions and shows them in a message box,
' keeping whatever totals it had already written.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_RSA_fin
    Inherits CLS_RSA
    Private OPERACION As String
    ''' <summary>
    ''' Prices overtime concepts 10 (double), 11 (triple), 17 and 18 from hours in Cap1, then splits
    ''' each into exempt and taxable parts. If SueldoDiario is at or below MINIMO, everything is
    ''' exempt. Otherwise half of each amount is exempt, but 10, 17 and 18 share one cap of
    ''' MINIMO*5*SEMANA, used up in that order, and the excess goes to PGR1. Concept 11 is always
    ''' fully taxable. Example: SueldoDiario 400, MINIMO 200, 10 with 6 hours gives 50*2*6 = 600.
    ''' SEMANA is 1, the cap is 1000 and half is 300, so EX10 = 300 and PGR1 += 300. mCONCEPTOSHrs
    ''' is not read.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADOR = mTRABAJADOR
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO

                ' EX10 is zeroed even when 10 is not captured, because the 17 and 18 branches
                ' below subtract it from the shared cap; without the reset a value from an earlier
                ' run would eat into the cap.
                .Item("10").Total = 0.0# : .Item("11").Total = 0.0#
                .Item("EX10").Total = 0.0#
                ' The number of weeks for the exempt cap comes from the hours captured on concept
                ' 10 only, and 17 and 18 reuse it. For example, Cap1 8.5 gives 1 week and Cap1 9
                ' gives 2.
                Dim SEMANA As Integer = IIf(.Item("10").Cap1 < 9.0#, 1, 2)
                Dim MINIMO As Double
                Dim mTOPE_EXENTO As Double
                If .Item("10").Capturado Then
                    MINIMO = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)
                    ' The exempt cap grows with the week count. With MINIMO 200 it is 1000 for one
                    ' week and 2000 for two.
                    mTOPE_EXENTO = MINIMO * 5 * SEMANA
                    ' The hourly rate is one eighth of the daily wage, doubled, times the hours.
                    .Item("10").Total = (mTRABAJADOR_.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    ' When the wage does not exceed MINIMO, the whole amount is exempt, Gravado
                    ' ends at 0 and nothing is added to PGR1.
                    If (mTRABAJADOR_.SueldoDiario <= MINIMO) Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ' Half the amount is exempt when that half fits under the cap, and the other
                    ' half is taxable.
                    ElseIf .Item("10").Total / 2 <= mTOPE_EXENTO Then
                        .Item("EX10").Total = .Item("10").Total / 2
                        .Item("PGR1").Total += .Item("10").Total / 2
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Half would exceed the cap, so only the cap is exempt. Example: total
                        ' 3000 and cap 1000 give a half of 1500, which exceeds 1000, so EX10 =
                        ' 1000 and PGR1 += 2000.
                        .Item("EX10").Total = mTOPE_EXENTO
                        .Item("PGR1").Total += (.Item("10").Total - mTOPE_EXENTO)
                        .Item("10").Exento = mTOPE_EXENTO
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If
                End If
                If .Item("11").Capturado Then
                    ' Triple-time hours at one eighth of the daily wage times 3. No exemption
                    ' applies, so the full amount goes to PGR1.
                    .Item("11").Total = (mTRABAJADOR_.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0.0#
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                '----------------------------------------------------------------------------
                '17.- Horas Extras Dobles
                '18.- Horas Extras Triples
                '----------------------------------------------------------------------------
                If .Item("17").Capturado Then
                    MINIMO = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)
                    mTOPE_EXENTO = MINIMO * 5 * SEMANA
                    ' Here Cap1 is multiplied by the full SueldoDiario, not the hourly eighth used
                    ' for 10 and 11.
                    .Item("17").Total = (mTRABAJADOR_.SueldoDiario) * 2 * .Item("17").Cap1
                    If (mTRABAJADOR_.SueldoDiario <= MINIMO) Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ElseIf (.Item("17").Total / 2 + .Item("EX10").Total <= mTOPE_EXENTO) Then
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("PGR1").Total += .Item("17").Total / 2
                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Continuing the example: EX17 = 1000 - 300 = 700, PGR1 += 1600 - 700 =
                        ' 900 and Gravado is 900.
                        .Item("EX17").Total = mTOPE_EXENTO - .Item("EX10").Total
                        .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                        .Item("17").Exento = mTOPE_EXENTO - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If

                'se programo mezclada las 3 hrs-- despues se extienden

                If .Item("18").Capturado Then
                    MINIMO = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)
                    mTOPE_EXENTO = MINIMO * 5 * SEMANA
                    ' Priced the same way as 17, with the full daily wage times 2 times Cap1.
                    .Item("18").Total = mTRABAJADOR_.SueldoDiario * 2 * .Item("18").Cap1
                    If (mTRABAJADOR_.SueldoDiario <= MINIMO) Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    ElseIf (.Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= mTOPE_EXENTO) Then
                        .Item("EX18").Total = .Item("18").Total / 2
                        .Item("PGR1").Total += (.Item("18").Total / 2)
                        .Item("18").Exento = (.Item("18").Total / 2)
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' The exempt part is whatever is left of the cap after 10 and 17, and the
                        ' rest of 18 is taxable.
                        .Item("EX18").Total = mTOPE_EXENTO - .Item("EX10").Total - .Item("EX17").Total
                        .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                        .Item("18").Exento = mTOPE_EXENTO - .Item("EX10").Total - .Item("EX17").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If
                End If
                ' EXEN is accumulated, not reset, so it gathers exempt parts from several methods.
                ' Calling this method twice in one run would add the overtime exemptions twice.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With
        Catch ex As Exception
            ' On any failure the message is shown and the method returns with the totals set so
            ' far. The caller carries on with the next step.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets vacation pay (20A). When captured, Cap1 is days times the daily wage, otherwise Cap2 is
    ''' a fixed amount, and the result is fully taxable. When not captured, the stored vacation
    ''' balance is added to the days accrued since the last anniversary. Either way it may seed
    ''' concept 21's day count for the vacation premium, so it must run before
    ''' p_21_PRIMA_VACACIONAL_FIN_.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim SalDias As Double
            Dim DiasProporcion As Integer
            Dim FactorDiario As Double
            Dim MontoVacaciones As Double
            Dim MontoPrima As Double
            Dim mTRABAJADOR_ = mTRABAJADOR
            With mCONCEPTOS
                If .Item("20A").Capturado Then
                    If Not .Item("20A").Cap1 = 0.0# Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR_.SueldoDiario
                    ElseIf Not .Item("20A").Cap2 = 0.0# Then
                        .Item("20A").Total = .Item("20A").Cap2
                    Else
                        .Item("20A").Total = 0.0#
                    End If
                    ' Captured vacation pay is entirely taxable and goes straight into PGR1.
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0.0#
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else
                    ' Starts from the worker's outstanding vacation-day balance, to which this
                    ' year's proportional days are added below.
                    SalDias = CLS_TRABAJADORc.GetSaldoDiasVacaciones(mTRABAJADOR_.Clave.Trim)

                    ' The proportional span starts at the anniversary on or before the termination
                    ' date. If the termination falls before the computed anniversary, the start
                    ' moves back one year.
                    Dim FinAnuidad As Date = fnUltimoAniversario(mTRABAJADOR_.FechaIngreso)
                    If mTRABAJADOR_.FechaBaja < FinAnuidad Then
                        FinAnuidad = DateAdd(DateInterval.Year, -1, FinAnuidad)
                    End If

                    ' The count is inclusive: termination on the anniversary day itself gives 1
                    ' day.
                    DiasProporcion = DateDiff(DateInterval.Day, FinAnuidad, mTRABAJADOR_.FechaBaja) + 1
                    ' Yearly vacation entitlement spread per calendar day. For example, 12 days a
                    ' year over 73 elapsed days adds 12/365*73 = 2.4 days.
                    FactorDiario = mTRABAJADOR_.PrestacionVacaciones / 365

                    SalDias = SalDias + (FactorDiario * DiasProporcion)
                    ' Continuing the example: a balance of 3 plus 2.4 accrued gives 5.4 days, and
                    ' at a daily wage of 300 that is 1620.
                    MontoVacaciones = SalDias * mTRABAJADOR_.SueldoDiario                              'IMPORTE VACACIONES
                    MontoPrima = (MontoVacaciones + .Item("20A").Total) * (mTRABAJADOR_.PrestacionPrimaVacacional / 100)   'IMPORTE PRIMA VACACIONAL
                    ' en finiguito lleva 100% de prima vacacional... se pasa "vacaciones"

                    .Item("20A").Cap1 = SalDias
                    ' Cap1 is overwritten with the computed days so the block below can pass them
                    ' to concept 21.
                    .Item("20A").Total = MontoVacaciones

                    ' Proportional vacation pay is also fully taxable.
                    .Item("PGR1").Total += MontoVacaciones
                    .Item("20A").Exento = 0.0#
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento


                End If
                ' Concept 21 is seeded only when it has neither a Cap1 nor a captured flag. It is
                ' then marked captured, which sends p_21_PRIMA_VACACIONAL_FIN_ down its captured
                ' branch with these days. If 20A was captured as an amount through Cap2, its Cap1
                ' is 0 and 21 is marked captured with 0 days.
                If mCONCEPTOS.Item("21").Cap1 = 0.0# And Not mCONCEPTOS.Item("21").Capturado Then
                    mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function
    '===================================================================================================
    '================================ FONDO LEGAL DE VACACIONES ========================================
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR_ = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            With mCONCEPTOS
                ' Concept 21 is captured when the user entered it or when p_20A seeded it. In that
                ' case Cap2 is forced to 25, replacing any value the user entered, before the
                ' captured routine runs. A 21 with a nonzero Cap1 but no captured flag takes the
                ' proportional route.
                If .Item("21").Capturado Then
                    .Item("21").Cap2 = 25.0#
                    Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR_, mPERIODO_, mCONCEPTOS, mANUALES_)
                Else
                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR_, mPERIODO_, mCONCEPTOS, mANUALES_)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    '=======================================================================================================
    '=============================== AGUINALDO =============================================================
    '=======================================================================================================
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADOR = mTRABAJADOR
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                ' A captured year-end bonus is taken as an amount from Cap1, or from Cap2 when
                ' Cap1 is zero. Unlike 20A, Cap1 is not multiplied by the wage here. The exemption
                ' split below still applies.
                If .Item("30").Capturado Then
                    If Not .Item("30").Cap1 = 0.0# Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf Not .Item("30").Cap2 = 0.0# Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0.0#
                    End If
                Else
                    ' The proportional period starts on 1 January of the termination year,
                    ' or on the hire date if that is later.
                    Dim FECHA_PROMEDIO As Date = New Date(mTRABAJADOR_.FechaBaja.Year, 1, 1)
                    If mTRABAJADOR_.FechaIngreso >= FECHA_PROMEDIO Then FECHA_PROMEDIO = mTRABAJADOR_.FechaIngreso
                    Dim DIASF As Integer
                    Dim DiasProporcion As Integer
                    ' Absence rows of types F, P, X and S between the period start and the
                    ' termination date, both ends inclusive, are counted one day per row. Dates go
                    ' into the DataTable.Select filter as #MM/dd/yyyy# literals, which Select
                    ' reads in invariant format. With no absence table, DIASF stays 0.
                    Dim dtABSENT As DataTable = mTRABAJADOR_.GetAusentismos
                    If Not dtABSENT Is Nothing Then
                        Dim filtro = "(fecha_ausentismo>=#" & Format(FECHA_PROMEDIO, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mTRABAJADOR_.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        Dim dtFORDER As DataRow()
                        dtFORDER = dtABSENT.Select(filtro)
                        DIASF = dtFORDER.Length
                    End If
                    ' Elapsed days minus absences, plus 1 to make the span inclusive. Example: 89
                    ' days between start and termination with 4 absences gives 89 - 4 + 1 = 86. A
                    ' hire date after the termination date forces the result to 0.
                    DiasProporcion = DateDiff(DateInterval.Day, FECHA_PROMEDIO, mTRABAJADOR_.FechaBaja)
                    DiasProporcion = DiasProporcion - DIASF
                    If mTRABAJADOR_.FechaBaja >= FECHA_PROMEDIO Then
                        DiasProporcion += 1
                    Else
                        DiasProporcion = 0
                    End If

                    ' The yearly bonus days are spread per calendar day. For example, 15 days a
                    ' year over 86 days gives 3.534 days, which is 1060.27 at a daily wage of 300.
                    Dim FactorDiario As Double = (mTRABAJADOR_.PrestacionAguinaldo / 365)        'proporcion de Aguinaldo
                    Dim SalDias As Integer                                                        'Dias
                    SalDias = DiasProporcion
                    Dim mTotal As Double = FactorDiario * SalDias * mTRABAJADOR_.SueldoDiario   'IMPORTE

                    ' Cap1 keeps the bonus as equivalent days, and Total keeps the money amount.
                    .Item("30").Cap1 = FactorDiario * SalDias
                    .Item("30").Total = mTotal
                End If
                '========================================================'
                ' SE TIENEN 30 DIAS CONFORME A LEY, SE TOMA EXENTO        '
                '   AL EXCEDENTE, SE ASIGNA A GRAVADO                     '
                '========================================================'
                Dim mGEX As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                ' The exempt allowance is 30 times MINIMO, less the EX30 already exempted this
                ' year, floored at 0. Example: MINIMO 200 gives 6000, and with 5000 already used
                ' 1000 remains. A bonus of 1060 then splits into 1000 exempt and 60 taxable.
                mGEX = mGEX - mANUALES.Item("EX30").AcumuladoAnual
                mGEX = IIf(mGEX < 0, 0, mGEX)
                If .Item("30").Total > mGEX Then
                    .Item("EX30").Total = mGEX                                                  'MONTO EXENTO
                    ' The taxable bonus goes to PGR2, a separate bucket from PGR1, where the other
                    ' earnings accumulate.
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)              'MONTO GRAVADO
                    .Item("30").Exento = mGEX
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' The whole bonus fits under the allowance, so the line below adds 0 to PGR2
                    ' and Gravado is 0.
                    .Item("EX30").Total = .Item("30").Total                                        'SE EXENTA TODO _ SI ES MENOR AL LIMITE
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)             'EXENTO
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
    '===================================================================================================
    '====================================== INDEMNIZACION ==============================================
    '===================================================================================================
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            ' Sets the indemnity amount (32). When captured, Cap1 is days times the daily wage,
            ' and Cap2 or Cap3 is a fixed amount. Otherwise it uses the first nonzero value on
            ' CLS_FINIQUITO: AntiguedadMonto as an amount, IndemnizacionMeses at 30 days a month,
            ' IndeminizacionDias, then AntiguedadDias. If all four are zero, the concept keeps its
            ' previous values. The exempt split is done later by c_EXENTOS_INDEMNIZACION_.
            Dim mCONCEPTO = mCONCEPTOS.Item("32")
            If mCONCEPTO.Capturado Then
                If Not mCONCEPTO.Cap1 = 0.0# Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf Not mCONCEPTO.Cap2 = 0.0# Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf Not mCONCEPTO.Cap3 = 0.0# Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0.0#
                End If
            Else
                If Not mFINIQUITO.AntiguedadMonto = 0.0 Then
                    ' Cap1 is back-computed as days by dividing by the wage. A SueldoDiario of 0
                    ' gives Infinity or NaN here, since Double division does not throw.
                    mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                ElseIf Not mFINIQUITO.IndemnizacionMeses = 0.0 Then
                    ' Months are converted to days at 30 each. Example: 3 months at a wage of 300
                    ' gives Cap1 90 and Total 27000.
                    mCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mCONCEPTO.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf Not mFINIQUITO.IndeminizacionDias = 0.0 Then
                    mCONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                    mCONCEPTO.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                ElseIf Not mFINIQUITO.AntiguedadDias = 0.0 Then
                    mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                    mCONCEPTO.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    '===================================================================================================
    '====================================== PRIMA DE ANTIGUEDAD ========================================
    '===================================================================================================
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            ' The seniority premium uses the daily wage capped at twice MINIMO. The captured route
            ' is Cap1 days times the capped wage, or Cap2 as an amount. The automatic route is
            ' PrimaAntiguedad days per year times Antiguedad years times the capped wage. Example:
            ' MINIMO 200 and wage 500 give a rate of 400, so 12 days a year over 5.5 years gives
            ' 400*12*5.5 = 26400.
            Dim miSM As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            If mCONCEPTOS.Item("33").Capturado Then
                If Not mCONCEPTOS.Item("33").Cap1 = 0.0# Then
                    If mTRABAJADOR.SueldoDiario > miSM * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (miSM * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf Not mCONCEPTOS.Item("33").Cap2 = 0.0# Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0.0#
                End If
            Else
                If mTRABAJADOR.SueldoDiario > miSM * 2 Then
                    ' Cap1 stores days per year, not the total days paid.
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = miSM * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_fin.p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
    '===================================================================================================
    '=============== FONDO DE AHORRO - LIQUIDACION  TRABAJADOR =========================================
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                      ByVal mPERIODO As CLS_PERIODO, _
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' Pays out the worker's savings fund (44). A captured amount comes from the first
            ' nonzero Cap and gets no exempt split. Otherwise the stored balance 54 plus this
            ' run's 42 contribution is all exempt and recorded in EX44. When balance 54 is absent,
            ' Total and Exento are not reset before 42 is added, so any earlier values stay.
            ' Concept 42 must be computed before this runs.
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("44")
            If mCONCEPTO.Capturado Then
                If Not mCONCEPTO.Cap1 = 0.0# Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf Not mCONCEPTO.Cap2 = 0.0# Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf Not mCONCEPTO.Cap3 = 0.0# Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0.0#
                End If
            Else
                If Not mSALDOS.Item("54") Is Nothing Then
                    mCONCEPTO.Total = mSALDOS.Item("54").Saldo
                    mCONCEPTO.Exento = mSALDOS.Item("54").Saldo
                End If

                mCONCEPTO.Total += mCONCEPTOS.Item("42").Total
                mCONCEPTO.Exento += mCONCEPTOS.Item("42").Total
                ' EX44 is assigned, not added to, so it is reset by this step and then grown by
                ' p_44A.
                mCONCEPTOS.Item("EX44").Total = mCONCEPTO.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    '===================================================================================================
    '===================  FONDO DE AHORRO - LIQUIDACION DE EMPRESA  ====================================
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                      ByVal mPERIODO As CLS_PERIODO, _
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' The employer counterpart of p_44. It uses balance 54A and adds the same 42 total
            ' again, all exempt. It must run after p_44 because it adds its exemption onto EX44.
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("44A")
            If mCONCEPTO.Capturado Then
                If Not mCONCEPTO.Cap1 = 0.0# Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf Not mCONCEPTO.Cap2 = 0.0# Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf Not mCONCEPTO.Cap3 = 0.0# Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0.0#
                End If
            Else
                If Not mSALDOS.Item("54A") Is Nothing Then
                    mCONCEPTO.Total = mSALDOS.Item("54A").Saldo
                    mCONCEPTO.Exento = mSALDOS.Item("54A").Saldo
                End If
                mCONCEPTO.Total += mCONCEPTOS.Item("42").Total
                mCONCEPTO.Exento += mCONCEPTOS.Item("42").Total
                ' This method runs after p_44 in the sequence, so EX44 ends up holding both
                ' concepts' exempt amounts.
                mCONCEPTOS.Item("EX44").Total += mCONCEPTO.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    '===================================================================================================
    '====================================== VALES DE DESPENSA  =========================================
    '===================================================================================================
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Sets the grocery vouchers (45). The amount is worker-type factor times daily wage times
        ' base days, capped at 30 times MINIMO and rounded to a whole amount. If the base-day
        ' lookup returns 0, nothing is touched, not even the reset of 45. The result later feeds
        ' d_53_VALES_DESPENSA_FIN, so this must run before it.
        Dim DiasABaseDeVales As Double
        Try
            Dim mTRABAJADOR_ = mTRABAJADOR
            Dim mPERIODO_ = mPERIODO
            Dim mCONCEPTOS_ = mCONCEPTOS

            DiasABaseDeVales = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR_.Clave.Trim, _
                                                                               mPERIODO_.Ejercicio, _
                                                                               mPERIODO_.MesAcumula)
            With mCONCEPTOS_
                If Not DiasABaseDeVales = 0.0# Then
                    ' Assigning the Double to an Integer rounds to the nearest whole day, and
                    ' halves go to the even number.
                    Dim DiasValesDesp As Integer = DiasABaseDeVales                                                    'DIAS BASE PARA VALES  --30--
                    Dim FACTOR_MINIMO As Double = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)                       'SALARIO VALIDO PARA DESPENSAS
                    ' The voucher ceiling is 30 times MINIMO, rounded to a whole amount. For
                    ' example, 207.44 gives 6223.2, which rounds to 6223.
                    Dim MONTOMAXIMODEVALES As Double = FACTOR_MINIMO * 30
                    MONTOMAXIMODEVALES = Math.Round(MONTOMAXIMODEVALES, 0)

                    Dim mFACTOR As Double
                    Dim mTOTAL As Double = 0.0#
                    .Item("45").Total = 0.0#                                                    ' SE RECALCULA
                    ' A captured Cap1 is taken as the amount but still goes through the cap and
                    ' rounding below. Otherwise the first letter of TipoTrabajador picks the
                    ' factor: "S" uses ValesDespensaSp and anything else uses ValesDespensaCp.
                    ' Example: a wage of 300 for 30 days at a factor of 0.1 gives 900.
                    If .Item("45").Capturado Then                                               ' si se captura
                        mTOTAL = .Item("45").Cap1
                    ElseIf Mid(mTRABAJADOR_.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mFACTOR = gPARAMS02.ValesDespensaSp
                        mTOTAL = mTRABAJADOR_.SueldoDiario * DiasValesDesp * mFACTOR                'CALCULA
                    Else                                                                        ' DE CONFIANZA
                        mFACTOR = gPARAMS02.ValesDespensaCp
                        mTOTAL = mTRABAJADOR_.SueldoDiario * DiasValesDesp * mFACTOR
                    End If
                    If mTOTAL > MONTOMAXIMODEVALES Then mTOTAL = MONTOMAXIMODEVALES
                    ' Rounds up only when the fraction exceeds one half, so exactly .5 is
                    ' truncated: 900.5 becomes 900 and 900.51 becomes 901.
                    If mTOTAL - Decimal.Truncate(mTOTAL) > 0.5 Then
                        mTOTAL = Decimal.Truncate(mTOTAL) + 1
                    Else
                        mTOTAL = Decimal.Truncate(mTOTAL)
                    End If
                    .Item("45").Total = mTOTAL
                    ' The total was already capped at an integer ceiling, and rounding cannot push
                    ' it past that. So mGEX equals the total, the whole voucher amount is exempt,
                    ' and PGR1 grows by 0.
                    Dim mGEX As Double = IIf(.Item("45").Total <= MONTOMAXIMODEVALES, .Item("45").Total, MONTOMAXIMODEVALES)    ''cuando se paga una parte o todos los vales
                    'BUSQUEDA DE MONTO EXENTO - ASIGNAR----------------->>
                    .Item("EX49").Total = mGEX
                    ' The voucher exemption is recorded under EX49 and added to the running EXEN.
                    .Item("EXEN").Total += .Item("EX49").Total
                    .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total
                    .Item("45").Exento = mGEX
                    .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    '==========================================================================================
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' Pays out the savings-box balance (49Y). A captured amount comes from the first
            ' nonzero Cap. Otherwise it uses stored balance 64. With no balance 64, Total keeps
            ' its previous value. No exempt or taxable split is made.
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("49Y")
            With mCONCEPTOS
                If mCONCEPTO.Capturado Then
                    If Not mCONCEPTO.Cap1 = 0.0# Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf Not mCONCEPTO.Cap2 = 0.0# Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf Not mCONCEPTO.Cap3 = 0.0# Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0.0#
                    End If
                Else
                    If Not mSALDOS.Item("64") Is Nothing Then
                        mCONCEPTO.Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    '==========================================================================================
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' Interest on the savings box (49Z) is set only when captured, from the first nonzero
            ' Cap. Otherwise Total is left exactly as it was.
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("49Z")
            With mCONCEPTOS
                If mCONCEPTO.Capturado Then
                    If Not mCONCEPTO.Cap1 = 0.0# Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf Not mCONCEPTO.Cap2 = 0.0# Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf Not mCONCEPTO.Cap3 = 0.0# Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0.0#
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
    '====================================================================================================================================================================
    '  Calculo final del RSA sin Cred Infonavit....cuando se encuentra en la Nomina Final de Perdiodo                                                               =
    '  tener cautela a los calculos:figuras solidarias y anuales.                                                                                                     =
    '====================================================================================================================================================================
    ' EL 51 CUIDAR   GRAVABLE-BASE PROYECTADA + AJUSTE CREDITO => CALCULO individual VISTO COMO ANUAL  
    '================================================================
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Projects the month's tax for the rest of the month and spreads it over the remaining pay
        ' periods. Taxable income is this period's PGR1 times the periods left, plus PGR1 already
        ' accumulated this month. The tax from table 113 and the credit from table 115 are each
        ' reduced by what the month has already recorded. Their difference per remaining period
        ' becomes 51 when positive. Captured values for PGR1, IMP1, CRED, 51 and 51A override each
        ' stage.
        Dim GRAVABLE As Double
        With mCONCEPTOS
            Try
                Dim mTRABAJADOR_ = mTRABAJADOR
                Dim mPERIODO_ = mPERIODO
                Dim mANUALES_ = mANUALES

                ' Counts the periods left in the month, including the current one. Example: 4
                ' sequences in the month with the 3rd current gives 2, and the result is floored
                ' at 1 so the divisions below never divide by zero.
                Dim mHastahacerPeriodo As Integer = mPERIODO_.SecuenciasMes - mPERIODO_.SecuenciaActual + 1  'EN EL CASO DE LA SEMANAL U OTRO
                If mHastahacerPeriodo <= 0 Then
                    mHastahacerPeriodo = 1
                End If
                ' A captured PGR1 is used as it is, with no projection and no monthly accumulation
                ' added.
                If .Item("PGR1").Capturado Then                                                         'SI CAPTURA NO PROYECTA
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    GRAVABLE = .Item("PGR1").Total
                Else
                    ' Example: PGR1 5000 with 2 periods left and 8000 accumulated this month gives
                    ' GRAVABLE = 18000.
                    GRAVABLE = .Item("PGR1").Total * mHastahacerPeriodo + mANUALES_.Item("PGR1").AcumuladoMensual        'el anual se toma mensualmente
                End If

                ' Each bracket row is chosen by the projected GRAVABLE. Table 113 supplies the tax
                ' bracket and table 115 supplies the credit.
                Dim mTablaImpuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(GRAVABLE)
                Dim mTablaImpuestos2 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(GRAVABLE)
                Dim mTablaImpuestos3 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(GRAVABLE)

                Dim mIMPUESTO As Double
                Dim mLimiteInferior As Double
                Dim mCuotaFija As Double
                Dim mExcedente As Double

                Dim CREDSALARIO As Double
                '-----------------------------------------------------
                ' TABLA 1
                '-----------------------------------------------------
                If .Item("IMP1").Capturado Then                                                       'ESTE CONCEPTO SE CALCULA MENSUALMENTE, PERO SIGUE EL PROCESO ANUAL
                    .Item("IMP1").Total = .Item("IMP1").Cap1                                          ' SE CAPTURA?
                Else
                    mLimiteInferior = mTablaImpuestos.LimiteInferior                                  ' SE CALCULA ESTE CONCEPTO
                    mCuotaFija = mTablaImpuestos.CuotaFija
                    ' The marginal rate is stored as a percentage. Example: GRAVABLE 18000, lower
                    ' limit 15000, rate 21.36 and fixed fee 1500 give 3000*0.2136 + 1500 = 2140.8.
                    ' With 1000 already withheld this month, IMP1 = 1140.8.
                    mExcedente = mTablaImpuestos.Excedente / 100

                    'CALC IMPSOBRE EL TOTAL MENSUAL
                    mIMPUESTO = (GRAVABLE - mLimiteInferior) * mExcedente + mCuotaFija
                    .Item("IMP1").Total = mIMPUESTO - mANUALES_.Item("IMP1").AcumuladoMensual     'El RSA Se ajusta contra el acumulado del mes - SIMULACION 
                End If
                '-----------------------------------------------------
                ' TABLA 2
                '-----------------------------------------------------
                If .Item("CRED").Capturado Then
                    .Item("CRED").Total = .Item("CRED").Cap1                                           'Primero se captura el saldo a favor
                Else
                    CREDSALARIO = mTablaImpuestos3.CuotaFija                                           'Primer y Cuota Fija
                    ' The credit is table 115's fixed amount, minus the credit already applied
                    ' this month.
                    .Item("CRED").Total = CREDSALARIO - mANUALES_.Item("CRED").AcumuladoMensual        'MENSUALIZADO
                End If
                '---------------------------------------------------

                Dim AJUSPAGOPROVISIONAL As Double = (.Item("IMP1").Total - .Item("CRED").Total) / mHastahacerPeriodo          ' Credito de Salario.... A MENSUALIZAR
                '----
                ' MENSUALIZA EL PROCESO_ 
                ' EL ISPT
                ' PERO TOMANDO EN CUENTA MENSUALIZADO CREDITO
                ' DE ISPT
                '-----
                .Item("IMP1").Total = .Item("IMP1").Total / mHastahacerPeriodo                        'MENSUALIZAR
                .Item("CRED").Total = .Item("CRED").Total / mHastahacerPeriodo

                ' The net of tax minus credit is divided over the remaining periods. Example:
                ' (1140.8 - 200) / 2 = 470.4 goes to 51 and 51A is 0. A net of zero or less is
                ' placed in 51A instead. IMP1 and CRED were also cut to per-period amounts just
                ' above.
                If AJUSPAGOPROVISIONAL > 0 Then
                    .Item("51").Total = AJUSPAGOPROVISIONAL
                    .Item("51A").Total = 0.0#
                Else
                    .Item("51").Total = 0.0#
                    .Item("51A").Total = AJUSPAGOPROVISIONAL
                End If


                ' Any nonzero 51A clears both 51 and 51A, so a negative net ends as 0 in both
                ' unless 51A is captured below.
                If Not .Item("51A").Total = 0.0# Then
                    .Item("51").Total = 0.0#
                    .Item("51A").Total = 0.0#
                End If

                ' A captured 51 takes its first nonzero Cap. If all Caps are zero, the computed
                ' value stays. Either way 51A is forced to 0.
                If .Item("51").Capturado Then                                                         'ESTE CONCEPTO SE CALCULA MENSUALMENTE, PERO SIGUE EL PROCESO ANUAL_
                    If Not .Item("51").Cap1 = 0.0# Then                                               ' SE CAPTURA?                            
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf Not .Item("51").Cap2 = 0.0# Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf Not .Item("51").Cap3 = 0.0# Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0.0#
                End If
                '-----------------------------------------------------
                ' TABLA 3 SUBSIDIO_MENSUALIZADO
                '-----------------------------------------------------
                If .Item("51A").Capturado Then                                                         'ESTE CONCEPTO SE CALCULA MENSUALMENTE, PERO SIGUE EL PROCESO ANUAL_
                    ' This block runs after the 51 block, so when both are captured 51A wins and
                    ' 51 is zeroed. A captured 51A whose Caps are all zero keeps its current value
                    ' and still zeroes 51.
                    If Not .Item("51A").Cap1 = 0.0# Then                                               ' SE CAPTURA?                            
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf Not .Item("51A").Cap2 = 0.0# Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf Not .Item("51A").Cap3 = 0.0# Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0.0#
                End If
            Catch ex As Exception
                ' The catch sits inside the With block. A failure leaves IMP1, CRED, 51 and 51A at
                ' whatever stage they reached.
                MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End With
    End Function
    '===================================================================================================
    '================================ VALES DE DESPENSA  ===============================================
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 53 mirrors the voucher amount of 45, so it must run after
        ' p_45_ValesDespensa_FIN. A captured nonzero Cap1 overrides both 53 and 45. The exemption,
        ' EX49 and PGR1 figures that p_45 derived from 45 are not recomputed. A captured 53 whose
        ' Cap1 is zero keeps its previous Total.
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    If Not .Item("53").Cap1 = 0.0# Then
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
    '==========================================================================================
    '================================  DEVOLUCION DE FONDO PLAN ASIST DE VIDA  ================================
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim ANUAL_Rebajado As Double
        Try
            ' The amount of 54B already recorded this year, which is subtracted from the payout
            ' below.
            ANUAL_Rebajado = mANUALES.Item("54B").AcumuladoAnual                                    'BANCO 54B
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("54B")
            With mCONCEPTOS
                If mCONCEPTO.Capturado Then
                    If Not mCONCEPTO.Cap1 = 0.0# Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf Not mCONCEPTO.Cap2 = 0.0# Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf Not mCONCEPTO.Cap3 = 0.0# Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0.0#
                    End If
                Else
                    If Not mSALDOS.Item("54") Is Nothing Then
                        ' Adds balance 54, balance 54A (0 when absent) and twice this run's 42
                        ' total, then subtracts what 54B already recorded this year. Example:
                        ' 10000 + 10000 + 2*500 - 3000 = 18000. Nothing is set when balance 54 is
                        ' absent.
                        mCONCEPTO.Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0.0#, mSALDOS.Item("54A").Saldo) + .Item("42").Total * 2 - ANUAL_Rebajado
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    '====================================================================================================================================================================
    '====================================================================================================================================================================
    '====================================================================================================================================================================

    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Sets the days worked (DVIG). A nonzero or captured Cap1 is taken as it is. Otherwise it
        ' is DiasTrabajados minus vacation days (DVAC), so DVAC must already be computed. The
        ' result is floored at 0.
        Dim dias_a_cobrar As Integer = 0
        Try
            Dim mTrabajador_ = mTRABAJADOR
            Dim mPERIODO_ = mPERIODO
            With mCONCEPTOS
                If Not .Item("DVIG").Cap1 = 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    If gPARAMS02.PagoConfianza Then
                        ' The worker type is compared as the whole trimmed string "SA". The 15-day
                        ' limit applies only in the month-end period, and only when PagoConfianza
                        ' is on.
                        If mTrabajador_.TipoTrabajador.Trim <> "SA" And mPERIODO_.IsMesFin Then
                            ' In a period of 15 days or more with over 15 days worked, the count
                            ' is capped at 15 before vacations are subtracted. Example: 16 days
                            ' worked and 2 vacation days give 13. With 14 days worked, the result
                            ' is 14 - 2 = 12.
                            If mPERIODO_.Dias >= 15 And mTrabajador_.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15.0# - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = mTrabajador_.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = mTrabajador_.DiasTrabajados - .Item("DVAC").Total     'SI NO...MENOS VACACIONES
                        End If
                    Else
                        .Item("DVIG").Total = mTrabajador_.DiasTrabajados - .Item("DVAC").Total         'SI NO...MENOS VACACIONES
                    End If
                End If
                If .Item("DVIG").Total < 0.0# Then .Item("DVIG").Total = 0.0#                       'SI LA DIFERENCIA ES NEGATIVA...NO HAY VIGENTES PE
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    '==========================================================================================================================================
    '========================================= C O N C E P T O S  A U S E N T I S M O S  DIAS  ================================================
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut-off dates,
        ' both inclusive, one day per row. It stores the count in DAUS and subtracts it from DVIG,
        ' floored at 0. It must run after DVIG is set, and running it twice subtracts the absences
        ' twice. With no absence table the count stays 0.
        Dim DiasAusentismos As Integer
        Try
            Dim mTRABAJADOR_ = mTRABAJADOR
            Dim mCONCEPTOS_ = mCONCEPTOS
            Dim mPERIODO_ = mPERIODO
            Dim dtABSENT As DataTable = mTRABAJADOR_.GetAusentismos
            If Not dtABSENT Is Nothing Then
                Dim filtro = "(fecha_ausentismo>=#" & Format(mPERIODO_.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO_.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                Dim dtFORDER As DataRow()
                dtFORDER = dtABSENT.Select(filtro)
                DiasAusentismos = dtFORDER.Length
            End If
            With mCONCEPTOS_
                .Item("DAUS").Total = 0.0#
                .Item("DAUS").Total = DiasAusentismos
                .Item("DVIG").Total -= .Item("DAUS").Total
                If .Item("DVIG").Total < 0.0# Then .Item("DVIG").Total = 0.0#
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function

    '========================================================================================================
    '=============================== TOTAL EN EFECTIVO ======================================================
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Rounds the net pay to a whole amount and records the difference in REDO, cut to
                ' cents. REDO is added to DEDU so PERC minus DEDU equals the rounded TOTA.
                ' Example: 10000.40 - 2000.00 = 8000.40 gives TOTA 8000, REDO 0.40 and DEDU
                ' 2000.40. A net of 8000.60 gives 8001 and REDO -0.40. Math.Round sends exact
                ' halves to the even number, unlike the rounding in p_45.
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Dim TOTAAESCRIBIR As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim REDONDEO As Double = .Item("TOTA").Total - TOTAAESCRIBIR
                REDONDEO = Math.Round(REDONDEO, 2)
                .Item("REDO").Total = REDONDEO
                .Item("TOTA").Total = TOTAAESCRIBIR
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Splits the combined indemnity payments into exempt and taxable parts. The exempt cap is
    ''' MINIMO*90 per year of service. Years are rounded with Math.Round, so a half goes to the even
    ''' integer: 4.5 becomes 4. Concept 32B counts toward the total that is compared with the cap
    ''' but gets no exempt share. It must run after 32, 32A, 32B and 33 are priced.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'NO HAY PARA ANUAL
            Dim ANTIG As Integer = Math.Round(mTRABAJADOR.Antiguedad, 0)
            Dim MINIMO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            Dim TOPEEXENTO = MINIMO * 90 * ANTIG                                            ' LIMITE EXENTO 
            Dim TOTALINDEMNIZACION As Double = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total    ''TOTAL DE INDEMNIZACIONES MENOS PPTU
            TOTALINDEMNIZACION += mCONCEPTOS.Item("32B").Total

            Dim T32 As Double = mCONCEPTOS.Item("32").Total           ''TOTAL Gravable de 20 dias
            Dim T32A As Double = mCONCEPTOS.Item("32A").Total         ''TOTAL Gravable de 70 dias
            Dim T33 As Double = mCONCEPTOS.Item("33").Total           ''TOTAL PRIMA A + 12 dias

            Dim G32 As Double = 0.0#
            Dim G32A As Double = 0.0#
            Dim G33 As Double = 0.0#

            ' When everything fits under the cap, each of 32, 32A and 33 is fully exempt.
            If TOTALINDEMNIZACION <= TOPEEXENTO Then                  ''Busca entre los Exentos y En automatico topa 

                G32 = T32
                G32A = T32A
                G33 = T33
            Else                                                       'EXCEDENTE DEL LIMITE EXENTO''''' 
                ' In these single-line Ifs, each colon-separated statement belongs to the branch
                ' it follows. The cap is handed to 32, then 32A, then 33 until it runs out.
                ' Example: cap 90000 with 32 = 60000, 32A = 20000 and 33 = 20000 exempts 60000,
                ' then 20000, then the remaining 10000.
                If T32 >= TOPEEXENTO Then G32 = TOPEEXENTO : TOPEEXENTO = 0.0# Else G32 = T32 : TOPEEXENTO -= T32
                If T32A >= TOPEEXENTO Then G32A = TOPEEXENTO : TOPEEXENTO = 0.0# Else G32A = T32A : TOPEEXENTO -= T32A
                ' This is the last claimant, so the remaining cap is not reduced further.
                ' Continuing the example, 33 ends with Gravado 10000 and EX32 totals 90000.
                If T33 >= TOPEEXENTO Then G33 = TOPEEXENTO Else G33 = T33                              ''LO ANUAL SE MODIFICARIA EN EL PROCESO_ LO SABEMOS MODIFICADO
            End If
            mCONCEPTOS.Item("EX32").Total = G32                                                          '' LO ANUAL O VARIABLE
            mCONCEPTOS.Item("EX32").Total += G32A
            mCONCEPTOS.Item("EX32").Total += G33
            mCONCEPTOS.Item("32").Exento = G32
            mCONCEPTOS.Item("32A").Exento = G32A
            mCONCEPTOS.Item("33").Exento = G33
            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Runs the whole settlement calculation for one worker in a fixed sequence over the shared
    ''' concept collection. The order is: day counts, earnings, the indemnity exemption, fund and
    ''' savings payouts, the perception, exemption and taxable aggregates, the selected tax method,
    ''' other deductions, provisions, then perceptions and deductions again for the final totals.
    ''' The dependencies are: 20A before 21, 32, 32B and 33 before c_EXENTOS_INDEMNIZACION_, 42
    ''' before 44 and 44A, 44 before 44A, 45 before 53, and every PGR1 contribution before the tax
    ''' step.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO, _
                                         ByVal LiqPrestamos As Boolean)
        Try
            ' rsafin is only a local alias of this instance. Setting it to Nothing at the end
            ' clears the variable, not the object.
            Dim rsafin As CLS_RSA_fin = Me
            With rsafin
                '- MUCHOS TIPOS DE AUSENTISMOS
                .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)                        '''--SE CALCULA TBM COMO PERCEPCION
                .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '======================' PERCEPCIONES '======================================================
                '      --> LA MAYOR PARTE SOLO CON PROMEDIOS'SIEMPRE SE REVISAN

                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                        'PROMEDIO
                .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                      'PROMEDIO
                .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                          'PROMEDIO
                .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                  'PROMEDIO
                .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                          'PROMEDIO
                .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                 'PROMEDIO
                .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                   'PROMEDIO
                .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                         'PROMEDIO
                .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                       'PROMEDIO
                .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                   'PROMEDIO

                .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' Overtime adds its taxable part straight into PGR1 and its exempt part into EXEN.
                ' It must come before the aggregate and tax steps further down.
                .p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)                                        'NO SE CONSIDERA ANUAL, PCION NORMAL'
                .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                        'SON  ANUALES si los turnos son semanales o quincenales
                .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Vacation proportion must precede the vacation premium. It may give concept 21
                ' its day count and captured flag, which decides the route
                ' p_21_PRIMA_VACACIONAL_FIN_ takes.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)           ''''' juicios judiciales
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The annual collection is passed so the bonus exemption can deduct the EX30
                ' already used this year.
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' All indemnity-type amounts (32, 32B, 33) are priced before
                ' c_EXENTOS_INDEMNIZACION_ divides the exemption among them.
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Concept 42 must exist before the payouts, because 44, 44A and, later, d_54B all
                ' add its total.
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '-----------------------------------------------------------------------------------------
                'CONCEPTOS DE LIQUIDACION DE FONDO DE AHORRO
                '-----------------------------------------------------------------------------------------
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                ' Runs after 44 because 44 resets EX44 and 44A adds to it.
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                '--------------------------------------------------------------------------------------
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                '======================' DEDUCCIONES'=========================================================
                '-->la mayoria ya se provisiona ,el exento de isr es el de anuales
                ' los deducibles exentos se separan siempre en la precalificacion
                '-->
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '==============================================================================================
                ' P E R C E P C I O N E S
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '==============================================================================================
                ' EXENTOS
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '==============================================================================================
                ' D E D U C I B L E S  EXENTOS
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '==============================================================================================
                ' PERCEPCION GRAVADA 
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '=============================================================================================
                ' AJUSTE PRESTAMOS
                '=============================================================================================
                ' FINIQUITOS DE BAJA
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
                '-------------------------------------------------------------
                '=========================ISPT=================================
                '  AQUI SE DEFINE QUE METODO SE APLICA PARA EL ISPT SI ES EL
                '  NORMAL U ANUAL PROYECTADO A LA FECHA DEL FIN DE AÑO
                '-------------------------------------------------------------
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    ' Only modes 1, 2 and 3 run a tax method. Any other setting runs none, and 51
                    ' and 51A keep their earlier values.
                    Case 1  ' ESTE ES EL ISPT NORMAL NO SE ALTERO EN PTU='0' 
                        .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2 ' SE PROYECTO UN AÑO COMPLETO mprt=2
                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3 ' EL ISPT4 PROPONE UNA REFORMULACION DE LOS CALCULOS MENSUALMENTE PARA EVITAR EL INCREMENTO EN LA PROVISION DEL DOBLE CALCULO
                        ' Mode 3 uses the month-projection method defined in this class.
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                   'EL ISPT3 DEFINIDO PARA MENSUALIZA EL SUBSIDIO AL EMPLEO MEJORANDO EL PROCESO ANUAL
                End Select
                '-------------------------------------------------------------------------
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                 'Art 86 fRAC Vi inciso a  reglamento 182 antes art 100: mensualizar la porcion
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)      ''AJUSTE DE CREDITO INFONAVIT
                '-------------------------------------------------------------------------
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Runs after p_45_ValesDespensa_FIN because 53 copies 45's total, or overrides it.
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

                '- CUENTAS Y PROVISIONES
                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                         ''PROVISION DEL SUBTOTAL DE INFONAVIT 
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                         ''PROVICION GENERAL DE AGUINALDOS
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                        ''PROVISION GENERAL 72380
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                ''PROVISION SAR 72377
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                 ''PROVISION GENERAL
                '========================================================================
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '========================================================================
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Clears only the local alias. The instance and the concept collection keep all
                ' results.
                rsafin = Nothing
            End With
        Catch ex As Exception
            ' Each step shown in this class catches its own errors, so one failing step usually
            ' does not stop the rest. An exception that reaches this handler skips all remaining
            ' steps in the sequence.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
End Class
