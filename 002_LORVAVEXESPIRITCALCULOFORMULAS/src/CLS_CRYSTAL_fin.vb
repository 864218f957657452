' Computes the settlement concepts for one worker by reading and writing totals in a shared
' concept collection keyed by codes such as "10", "20A", "PGR1" or "EXEN". Most perception methods
' fill a concept's Total from captured inputs (Cap1, Cap2, Cap3) or from worker, period and
' settlement data. They then split that Total into Exento and Gravado, add the taxable part to
' PGR1, PGR2 or PGR3, and add the exempt part to an EX-prefixed concept or to EXEN.
' ProcesarCalculoFiniquito fixes the order: day counts, perceptions, the indemnity exemption
' split, totals, tax, deductions, provisions and final totals, because later methods read values
' that earlier ones leave in the collection. Each method catches its own exceptions and shows a
' message box, so a failure leaves that concept partly updated while the rest of the sequence
' still runs.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

Imports System.Data
Imports System.Data.SqlClient

Imports Procnasa.BaseDatos

''' <summary>
''' Formulas utilizadas en el calculo de Finiquitos
''' </summary>
Public Class CLS_CRYSTAL_fin
    Inherits CLS_CRYSTAL

    Dim OPERACION As String

#Region " CONCEPTOS DE PERCEPCIONES "

    ''' <summary>
    ''' Overtime for concepts 10, 11, 17 and 18. Concepts 10, 17 and 18 share one exempt cap,
    ''' GravadoFijo, which is the base wage from GetSalarioMinimo_ times 5 times the factor i;
    ''' concept 11 is fully taxable. Example: a base wage of 200 and 6 hours in Cap1 give i = 1 and
    ''' a cap of 1000. A daily salary of 400 then makes concept 10 worth 400 / 8 × 2 × 6 = 600. Half
    ''' of it (300) fits under the cap, so 300 is exempt, 300 goes to PGR1 and EX10 holds 300.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Dim i As Integer

        Dim SbyMin As Double        'Salario base en (sm)
        Dim GravadoFijo As Double   'Gravado 50 % hora normal
        Dim GravadoVar As Double    'Hrs. Extras Variables (GRAVADO)
        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS

        Dim TRABAJADOR As CLS_TRABAJADOR
        Dim PERIODO As CLS_PERIODO

        Dim EX10 As Double

        Try

            COLLECTION = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            ' Only 10, 11 and EX10 are reset here. EX17 and EX18 keep whatever values they already
            ' hold unless their concepts are captured, and those values are still read by the cap
            ' checks and added to EXEN at the end.
            COLLECTION.Item("10").Total = 0
            COLLECTION.Item("11").Total = 0
            COLLECTION.Item("EX10").Total = 0

            ' The cap factor doubles once concept 10 has 9 or more hours in Cap1. For example, 8
            ' hours keep i = 1 and 12 hours give i = 2.
            i = IIf(COLLECTION.Item("10").Cap1 < 9, 1, 2)

            ' Concept 10 is computed only when captured. Otherwise its Total stays at the 0 set
            ' above, and EX10 uses none of the cap shared with 17 and 18.
            If COLLECTION.Item("10").Capturado = True Then
                SbyMin = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                GravadoFijo = SbyMin * 5 * i

                'Calculo HE al 200%
                COLLECTION.Item("10").Total = (TRABAJADOR.SueldoDiario / 8) * 2 * COLLECTION.Item("10").Cap1

                ' A worker paid at or below the base wage gets the whole amount exempt, so Gravado
                ' is 0 and nothing is added to PGR1.
                If TRABAJADOR.SueldoDiario <= SbyMin Then
                    COLLECTION.Item("EX10").Total = COLLECTION.Item("10").Total
                    COLLECTION.Item("10").Exento = COLLECTION.Item("10").Total
                    COLLECTION.Item("10").Gravado = COLLECTION.Item("10").Total - COLLECTION.Item("10").Exento
                Else

                    ' Half of the overtime pay is the exempt candidate. It is exempt in full while
                    ' it fits under the cap, and the other half is taxable.
                    If COLLECTION.Item("10").Total / 2 <= GravadoFijo Then

                        COLLECTION.Item("EX10").Total = COLLECTION.Item("10").Total / 2
                        COLLECTION.Item("PGR1").Total += (COLLECTION.Item("10").Total / 2)

                        COLLECTION.Item("10").Exento = COLLECTION.Item("10").Total / 2
                        COLLECTION.Item("10").Gravado = COLLECTION.Item("10").Total - COLLECTION.Item("10").Exento
                    Else

                        ' Above the cap, exactly the cap is exempt and everything else is taxable.
                        ' Example: a base wage of 200, 10 hours (i = 2, cap 2000) and a daily
                        ' salary of 2000 give a total of 5000. Half of that is 2500, so 2000 is
                        ' exempt and 3000 goes to PGR1.
                        COLLECTION.Item("EX10").Total = GravadoFijo
                        COLLECTION.Item("PGR1").Total += (COLLECTION.Item("10").Total - GravadoFijo)

                        COLLECTION.Item("10").Exento = GravadoFijo
                        COLLECTION.Item("10").Gravado = COLLECTION.Item("10").Total - COLLECTION.Item("10").Exento

                    End If

                End If

            End If

            ' Triple-rate hours have no exempt part and do not use the shared cap, so the whole
            ' amount goes to PGR1.
            If COLLECTION.Item("11").Capturado = True Then

                'Calculo HE al 300%
                COLLECTION.Item("11").Total = (TRABAJADOR.SueldoDiario / 8) * 3 * COLLECTION.Item("11").Cap1
                COLLECTION.Item("PGR1").Total += COLLECTION.Item("11").Total
                COLLECTION.Item("11").Exento = 0
                COLLECTION.Item("11").Gravado = COLLECTION.Item("11").Total - COLLECTION.Item("11").Exento
            End If

            'Horas extras fijas
            If COLLECTION.Item("17").Capturado = True Then

                SbyMin = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                GravadoFijo = SbyMin * 5 * i

                ' Unlike concept 10, Cap1 here multiplies the full daily salary rather than the
                ' hourly eighth of it.
                COLLECTION.Item("17").Total = TRABAJADOR.SueldoDiario * 2 * COLLECTION.Item("17").Cap1
                If TRABAJADOR.SueldoDiario <= SbyMin Then
                    COLLECTION.Item("EX17").Total = COLLECTION.Item("17").Total
                    COLLECTION.Item("17").Exento = COLLECTION.Item("17").Total
                    COLLECTION.Item("17").Gravado = COLLECTION.Item("17").Total - COLLECTION.Item("17").Exento
                Else

                    ' The cap is shared: the exempt half of 17 must fit together with what EX10
                    ' already used. Example: a cap of 1000, EX10 of 300 and a total of 1000 give
                    ' 500 + 300 = 800, which fits, so EX17 is 500.
                    If COLLECTION.Item("17").Total / 2 + COLLECTION.Item("EX10").Total <= GravadoFijo Then
                        COLLECTION.Item("EX17").Total = COLLECTION.Item("17").Total / 2
                        COLLECTION.Item("PGR1").Total += COLLECTION.Item("17").Total / 2
                        COLLECTION.Item("17").Exento = COLLECTION.Item("17").Total / 2
                        COLLECTION.Item("17").Gravado = COLLECTION.Item("17").Total - COLLECTION.Item("17").Exento
                    Else

                        ' Here 17 gets only what remains of the cap after EX10. Example: a cap of
                        ' 1000, EX10 of 300 and a total of 2000 give EX17 = 700 and add 1300 to
                        ' PGR1. In this branch the salary is above the base wage, so EX10 is
                        ' either 0 or at most the same cap, and the remainder is not negative.
                        COLLECTION.Item("EX17").Total = GravadoFijo - COLLECTION.Item("EX10").Total
                        COLLECTION.Item("PGR1").Total += (COLLECTION.Item("17").Total - COLLECTION.Item("EX17").Total)
                        COLLECTION.Item("17").Exento = GravadoFijo - COLLECTION.Item("EX10").Total
                        COLLECTION.Item("17").Gravado = COLLECTION.Item("17").Total - COLLECTION.Item("17").Exento

                    End If

                End If

            End If

            'Horas extras fijas (concepto 18)
            If COLLECTION.Item("18").Capturado = True Then

                SbyMin = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                GravadoFijo = SbyMin * 5 * i

                COLLECTION.Item("18").Total = TRABAJADOR.SueldoDiario * 2 * COLLECTION.Item("18").Cap1
                If TRABAJADOR.SueldoDiario <= SbyMin Then
                    COLLECTION.Item("EX18").Total = COLLECTION.Item("18").Total
                    COLLECTION.Item("18").Exento = COLLECTION.Item("18").Total
                    COLLECTION.Item("18").Gravado = COLLECTION.Item("18").Total - COLLECTION.Item("18").Exento
                Else

                    ' Concept 18 uses the cap left after both EX10 and EX17, in the same way 17
                    ' uses what is left after EX10.
                    If COLLECTION.Item("18").Total / 2 + COLLECTION.Item("EX10").Total + COLLECTION.Item("EX17").Total <= GravadoFijo Then
                        COLLECTION.Item("EX18").Total = COLLECTION.Item("18").Total / 2
                        COLLECTION.Item("PGR1").Total += COLLECTION.Item("18").Total / 2
                        COLLECTION.Item("18").Exento = COLLECTION.Item("18").Total / 2
                        COLLECTION.Item("18").Gravado = COLLECTION.Item("18").Total - COLLECTION.Item("18").Exento
                    Else

                        ' Example: a cap of 1000, EX10 of 300, EX17 of 200 and a total of 1200
                        ' give 600 + 500 > 1000. So EX18 is 1000 − 300 − 200 = 500 and 700 goes to
                        ' PGR1.
                        COLLECTION.Item("EX18").Total = GravadoFijo - COLLECTION.Item("EX10").Total - COLLECTION.Item("EX17").Total
                        COLLECTION.Item("PGR1").Total += (COLLECTION.Item("18").Total - COLLECTION.Item("EX18").Total)
                        COLLECTION.Item("18").Exento = GravadoFijo - COLLECTION.Item("EX10").Total - COLLECTION.Item("EX17").Total
                        COLLECTION.Item("18").Gravado = COLLECTION.Item("18").Total - COLLECTION.Item("18").Exento

                    End If

                End If
            End If

            ' EXEN is accumulated with +=, so it must start from its reset value. The three EX
            ' concepts are added whether or not their concepts were captured in this call.
            COLLECTION.Item("EXEN").Total += COLLECTION.Item("EX10").Total
            COLLECTION.Item("EXEN").Total += COLLECTION.Item("EX17").Total
            COLLECTION.Item("EXEN").Total += COLLECTION.Item("EX18").Total

        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sunday premium, concept 19, with three input modes. In the first, Cap3 is a rate applied to
    ''' Cap2 Sundays. In the second, Cap2 alone is used with the configured PrimaDominical rate. In
    ''' the third, Cap1 alone is used with that rate, but only after the exclusion lists and rest
    ''' days are checked. In each mode the exempt part is at most the base wage from
    ''' GetSalarioMinimo_ per Sunday counted, and the excess goes to PGR1.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim SbyMin As Double        'Salario base en (sm)
        Dim Dtrab As Double

        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        Dim EX19 As Double

        Try

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            COLLECTION = mCONCEPTOS

            'Dias de trabajo
            Dtrab = COLLECTION.Item("DVIG").Total - COLLECTION.Item("DAUS").Total
            ' Entering requires any of the three inputs or the captured flag. A captured concept
            ' with all three inputs at zero falls through every branch and computes nothing,
            ' though EX19 is still added to EXEN below.
            If COLLECTION.Item("19").Cap1 <> 0 Or COLLECTION.Item("19").Cap2 <> 0 Or COLLECTION.Item("19").Cap3 <> 0 Or COLLECTION.Item("19").Capturado Then

                If COLLECTION.Item("19").Cap3 <> 0 Then

                    ' Example: 2 Sundays in Cap2, a daily salary of 500 and a rate of 0.25 in Cap3
                    ' give 250. With a base wage of 200 the cap is 400, so all 250 is exempt. With
                    ' a salary of 1000 the total is 500, so 400 is exempt and 100 goes to PGR1.
                    COLLECTION.Item("19").Total = COLLECTION.Item("19").Cap2 * TRABAJADOR.SueldoDiario * COLLECTION.Item("19").Cap3
                    SbyMin = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                    If COLLECTION.Item("19").Total > SbyMin * COLLECTION.Item("19").Cap2 Then
                        COLLECTION.Item("EX19").Total = SbyMin * COLLECTION.Item("19").Cap2
                        COLLECTION.Item("PGR1").Total += (COLLECTION.Item("19").Total - SbyMin * COLLECTION.Item("19").Cap2)
                        COLLECTION.Item("19").Exento = SbyMin * COLLECTION.Item("19").Cap2
                        COLLECTION.Item("19").Gravado = COLLECTION.Item("19").Total - COLLECTION.Item("19").Exento
                    Else
                        COLLECTION.Item("EX19").Total = COLLECTION.Item("19").Total
                        COLLECTION.Item("19").Exento = COLLECTION.Item("19").Total
                        COLLECTION.Item("19").Gravado = COLLECTION.Item("19").Total - COLLECTION.Item("19").Exento
                    End If

                ElseIf COLLECTION.Item("19").Cap2 <> 0 Then

                    ' Same split as above, with the rate taken from gPARAMS02.PrimaDominical
                    ' instead of Cap3.
                    COLLECTION.Item("19").Total = COLLECTION.Item("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    SbyMin = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                    If COLLECTION.Item("19").Total > SbyMin * COLLECTION.Item("19").Cap2 Then
                        COLLECTION.Item("EX19").Total = SbyMin * COLLECTION.Item("19").Cap2
                        COLLECTION.Item("PGR1").Total += (COLLECTION.Item("19").Total - SbyMin * COLLECTION.Item("19").Cap2)
                        COLLECTION.Item("19").Exento = SbyMin * COLLECTION.Item("19").Cap2
                        COLLECTION.Item("19").Gravado = COLLECTION.Item("19").Total - COLLECTION.Item("19").Exento
                    Else
                        COLLECTION.Item("EX19").Total = COLLECTION.Item("19").Total
                        COLLECTION.Item("19").Exento = COLLECTION.Item("19").Total
                        COLLECTION.Item("19").Gravado = COLLECTION.Item("19").Total - COLLECTION.Item("19").Exento
                    End If

                Else

                    ' The Cap1 mode applies only when Cap2 and Cap3 are both 0. Any exclusion, or
                    ' a Sunday rest day, jumps to Terminar, which also skips adding EX19 to EXEN.
                    If COLLECTION.Item("19").Cap1 <> 0 Then

                        ' Only a whole listed key counts as excluded, and a blank key never does.
                        If TRABAJADOR.TipoTrabajador.Trim() <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & TRABAJADOR.TipoTrabajador.Trim() & ",") <> 0 Then GoTo Terminar
                        If TRABAJADOR.ClaveDepartamento.Trim() <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & TRABAJADOR.ClaveDepartamento.Trim() & ",") <> 0 Then GoTo Terminar
                        If TRABAJADOR.ClavePuesto.Trim() <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & TRABAJADOR.ClavePuesto.Trim() & ",") <> 0 Then GoTo Terminar

                        ' A worker whose first or second rest day is "DOMINGO" gets no premium in
                        ' this mode; the rest day text is trimmed before the comparison.
                        If (TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO") Then GoTo Terminar

                        COLLECTION.Item("19").Total = COLLECTION.Item("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        SbyMin = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                        ' Example: 3 Sundays, a salary of 300 and a rate of 0.25 give 225. That is
                        ' under the cap of 3 × 200 = 600 for a base wage of 200, so all of it is
                        ' exempt.
                        If COLLECTION.Item("19").Total > SbyMin * COLLECTION.Item("19").Cap1 Then
                            COLLECTION.Item("EX19").Total = SbyMin * COLLECTION.Item("19").Cap1
                            COLLECTION.Item("PGR1").Total += (COLLECTION.Item("19").Total - SbyMin * COLLECTION.Item("19").Cap1)
                            COLLECTION.Item("19").Exento = SbyMin * COLLECTION.Item("19").Cap1
                            COLLECTION.Item("19").Gravado = COLLECTION.Item("19").Total - COLLECTION.Item("19").Exento
                        Else
                            COLLECTION.Item("EX19").Total = COLLECTION.Item("19").Total
                            COLLECTION.Item("19").Exento = COLLECTION.Item("19").Total
                            COLLECTION.Item("19").Gravado = COLLECTION.Item("19").Total - COLLECTION.Item("19").Exento
                        End If

                    End If

                End If

            End If

            ' EX19 is not reset in this method, so when no mode computed a premium this adds
            ' whatever value EX19 already holds.
            COLLECTION.Item("EXEN").Total += COLLECTION.Item("EX19").Total

' The label sits inside the Try. The GoTo exits therefore leave 19's Total and EX19 unchanged and
' skip the EXEN addition.
Terminar:

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Proportional vacation pay, concept 20A. A captured value wins. Otherwise, settlements other
    ''' than "F09" prorate the yearly vacation days over the days since the last anniversary, and
    ''' "F09" takes days from a table keyed by completed years of service. Afterwards DVAC gets the
    ''' day count, and concept 21 is seeded with the same days so that the later vacation premium
    ''' uses them.
    ''' </summary>
    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim d As Integer 'Dias Trabajados

        Dim VALOR As Double
        Dim FACTORES As Double
        Dim IMPORTE As Double

        Dim PRIMA As Double
        Dim FechaUltimoAniversario As Date
        Dim DV As DataTable
        Dim D_VACACIONES As Double
        Dim r As DataRow

        Try

            If COLLECTION.Item("20A").Capturado = True Then

                ' Cap1 is a number of days paid at the daily salary, and Cap2 is a ready amount;
                ' with both at 0 the Total is 0.
                If COLLECTION.Item("20A").Cap1 <> 0 Then COLLECTION.Item("20A").Total = COLLECTION.Item("20A").Cap1 * TRABAJADOR.SueldoDiario _
                Else If COLLECTION.Item("20A").Cap2 <> 0 Then COLLECTION.Item("20A").Total = COLLECTION.Item("20A").Cap2 _
                Else COLLECTION.Item("20A").Total = 0

                ' The captured amount is fully taxable. The "F09" branch below sets Exento and
                ' Gravado but adds nothing to PGR1.
                COLLECTION.Item("PGR1").Total += COLLECTION.Item("20A").Total
                COLLECTION.Item("20A").Exento = 0
                COLLECTION.Item("20A").Gravado = COLLECTION.Item("20A").Total - COLLECTION.Item("20A").Exento

            ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                Dim DiasTotal As Double = 0
                FechaUltimoAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                ' fnUltimoAniversario is given the hire date. When the leaving date falls before
                ' the anniversary it returns, the window moves back one year, so it starts on the
                ' anniversary before the leaving date.
                If mFINIQUITO.FechaBaja < FechaUltimoAniversario Then
                    FechaUltimoAniversario = DateAdd(DateInterval.Year, -1, FechaUltimoAniversario)
                End If

                ' The count includes both ends. Example: an anniversary on 10 March and a leaving
                ' date of 9 April give 30 + 1 = 31 days.
                d = DateDiff(DateInterval.Day, FechaUltimoAniversario, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1


                ' Yearly vacation days are spread evenly over 365 days. Example: 12 days a year
                ' and 73 days served give 12 / 365 × 73 = 2.4 days, and at a daily salary of 500
                ' the amount is 1200.
                VALOR = TRABAJADOR.PrestacionVacaciones / 365
                FACTORES = VALOR
                DiasTotal += FACTORES * d

                IMPORTE = DiasTotal * TRABAJADOR.SueldoDiario
                PRIMA = (IMPORTE + COLLECTION.Item("20A").Total) * (TRABAJADOR.PrestacionPrimaVacacional / 100)
                ' Cap1 is overwritten with the fractional day count, which later becomes DVAC and
                ' the seed for concept 21.
                COLLECTION.Item("20A").Cap1 = DiasTotal
                COLLECTION.Item("20A").Total = IMPORTE
                COLLECTION.Item("PGR1").Total += IMPORTE
                COLLECTION.Item("20A").Exento = 0
                COLLECTION.Item("20A").Gravado = COLLECTION.Item("20A").Total - COLLECTION.Item("20A").Exento

                ''Vamos a capturar los dias de vacaciones para evitar que el dato se pierda al momento de calcular la prima vacacional 
                mCONCEPTOS.Item("21").Cap1 = 0
                ' Clearing 21 here discards any earlier Cap1 and capture flag on it, so the block
                ' below reseeds it with these days when 21's Cap3 is 0.
                mCONCEPTOS.Item("21").Capturado = False

            ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                ' Days from hire to leaving, with both ends included, feed the completed-years
                ' count below.
                d = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                ' Integer division keeps whole years only. For example, 548 days gives 1 year and
                ' 730 gives 2. Anything below one year counts as 1.
                d \= 365
                d = System.Math.Truncate(d)
                d = IIf(d <= 0, 1, d)

                D_VACACIONES = 0

                ' The lookup is made with the company key, the fixed arguments "SAE" and "SA", and
                ' the year count. Only the first row is read, and an empty table raises an error
                ' that is caught below.
                DV = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", d)

                If Not DV Is Nothing Then

                    r = DV.Rows.Item(0)
                    ' A null VACACIONES_DIF counts as 0 days. When no table comes back,
                    ' D_VACACIONES stays 0 and the concept becomes 0.
                    D_VACACIONES = IIf(Not IsDBNull(r.Item("VACACIONES_DIF")), r.Item("VACACIONES_DIF"), 0)

                End If

                COLLECTION.Item("20A").Cap1 = D_VACACIONES
                COLLECTION.Item("20A").Total = D_VACACIONES * TRABAJADOR.SueldoDiario
                COLLECTION.Item("20A").Exento = 0
                COLLECTION.Item("20A").Gravado = COLLECTION.Item("20A").Total - COLLECTION.Item("20A").Exento

            End If

            ' DVAC receives Cap1 from whichever branch ran, including the captured one, where Cap1
            ' may hold days or 0.
            mCONCEPTOS.Item("DVAC").Total = COLLECTION.Item("20A").Cap1

            ' Concept 21 is seeded only when it is not captured, has no Cap3 value and has a Cap1
            ' of 0. Marking it captured sends p_21_PRIMA_VACACIONAL_FIN_ down its captured path.
            If mCONCEPTOS.Item("21").Cap3 = 0 And Not mCONCEPTOS.Item("21").Capturado Then

                If mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                    mCONCEPTOS.Item("21").Cap1 = COLLECTION.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation premium, concept 21. When 21 is captured or has a Cap3, Cap2 receives the worker's
    ''' f_pvaca value and p_21_PRIMA_VACACIONAL_CAPTURADA_ does the work; otherwise
    ''' p_21_PRIMA_VACACIONAL_PROPORCIONAL_ does. p_20A_VacacionesProporcion runs first and can mark
    ''' 21 captured with the vacation days in Cap1, so the order of those two calls decides which
    ''' path runs.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS
        Dim COLLECTION_ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim i As CLS_CONCEPTO

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        Try
            COLLECTION = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            COLLECTION_ANUALES = mCONCEPTOSANUALES

            If COLLECTION.Item("21").Capturado Or COLLECTION.Item("21").Cap3 <> 0 Then
                COLLECTION.Item("21").Cap2 = TRABAJADOR.f_pvaca
                p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, COLLECTION, COLLECTION_ANUALES)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, COLLECTION, COLLECTION_ANUALES)
            End If

        Catch ex As Exception : MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Proportional concept 30. A captured Cap1 or Cap2 is used as an amount. Otherwise,
    ''' settlements other than "F09" prorate the yearly PrestacionAguinaldo days over the days in
    ''' the leaving year net of absences, and "F09" uses a table keyed by completed years. Every
    ''' path then splits the result against a yearly exempt cap of 30 base wages, less the EX30
    ''' already accumulated for the year, with the excess going to PGR2.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

        Dim d As Integer ' Dias Trabajados
        Dim VALOR As Double
        Dim FACTORES As Double
        Dim IMPORTE As Double
        Dim FechaPrimerDiaAño As Date
        Dim DV As DataTable
        Dim D_AGUINALDO As Integer
        Dim r As DataRow
        Dim Ausentismos As DataTable
        Dim Ausentismos2 As DataRow()
        Dim Faltas_Aus As Integer
        Dim Where As String

        Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
        Dim PERIODO As CLS_PERIODO = mPERIODO

        Dim EX30 As Double


        Try

            If COLLECTION.Item("30").Capturado Then

                ' Unlike 20A, a captured Cap1 here is an amount, not a day count.
                If COLLECTION.Item("30").Cap1 <> 0 Then
                    COLLECTION.Item("30").Total = COLLECTION.Item("30").Cap1
                ElseIf COLLECTION.Item("30").Cap2 <> 0 Then
                    COLLECTION.Item("30").Total = COLLECTION.Item("30").Cap2
                Else
                    COLLECTION.Item("30").Total = 0
                End If

            ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                ' The window starts on 1 January of the leaving year.
                FechaPrimerDiaAño = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

                ' A worker hired during the leaving year is counted from the hire date instead of
                ' 1 January.
                If mFINIQUITO.FechaIngreso >= FechaPrimerDiaAño Then
                    FechaPrimerDiaAño = mFINIQUITO.FechaIngreso
                End If

                Ausentismos = TRABAJADOR.GetAusentismos()

                If Not Ausentismos Is Nothing Then

                    ' The DataTable filter uses #MM/dd/yyyy# literals, which DataTable expressions
                    ' read in month/day/year order. Only absence types F, P, X and S inside the
                    ' window reduce the days.
                    Where = "(fecha_ausentismo>=#" & Format(FechaPrimerDiaAño, "MM/dd/yyyy") & "#) " & _
                    "AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) " & _
                    "AND (tipo_ausentismo IN ('F','P','X','S'))"

                    Ausentismos2 = Ausentismos.Select(Where)

                    ' Each matching row counts as one day. Without an absence table Faltas_Aus
                    ' stays 0.
                    Faltas_Aus = Ausentismos2.Length

                End If

                ' DateDiff excludes the end date, the absences come off, and the +1 below adds the
                ' end date back. Example: 1 January to 31 March gives 89, 3 absences leave 86, and
                ' the +1 makes 87.
                d = DateDiff(DateInterval.Day, FechaPrimerDiaAño, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                d = d - Faltas_Aus

                ' A leaving date before the window start gives 0 days, which also discards the
                ' absence subtraction.
                If mFINIQUITO.FechaBaja >= FechaPrimerDiaAño Then
                    d = d + 1
                Else
                    d = 0
                End If

                ' Example: 15 days a year and 87 days give 15 / 365 × 87 ≈ 3.575 days, which at a
                ' daily salary of 400 is about 1430.14.
                VALOR = TRABAJADOR.PrestacionAguinaldo / 365
                FACTORES = VALOR
                IMPORTE = FACTORES * d
                IMPORTE = (IMPORTE * TRABAJADOR.SueldoDiario)

                ' Cap1 keeps the fractional day count, while Total holds the amount.
                COLLECTION.Item("30").Cap1 = FACTORES * d
                COLLECTION.Item("30").Total = IMPORTE

            ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                ' This is the same completed-years count as in the vacation method, used as the
                ' key for the lookup below.
                d = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                ' This is the same year count as for vacations: whole years by integer division,
                ' with a minimum of 1.
                d \= 365
                d = System.Math.Truncate(d)
                d = IIf(d <= 0, 1, d)

                D_AGUINALDO = 0

                DV = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", d)
                If Not DV Is Nothing Then

                    r = DV.Rows.Item(0)
                    ' A null AGUINALDO_DIF counts as 0. D_AGUINALDO is an Integer, so a fractional
                    ' value from the table is rounded to whole days before it is multiplied by the
                    ' salary.
                    D_AGUINALDO = IIf(Not IsDBNull(r.Item("AGUINALDO_DIF")), r.Item("AGUINALDO_DIF"), 0)

                End If

                COLLECTION.Item("30").Cap1 = D_AGUINALDO
                COLLECTION.Item("30").Total = D_AGUINALDO * TRABAJADOR.SueldoDiario

            End If

            'Tope exento anual corresponde a sm*30
            EX30 = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

            'Restamos el aguinaldo que haya recibido el trabajador con otro patron
            EX30 -= ANUALES.Item("EX30").AcumuladoAnual

            ' The cap cannot go below 0. Example: a base wage of 200 gives 6000, and with 1000
            ' already exempt this year the cap is 5000. A concept 30 of 7000 then has 5000 exempt
            ' and 2000 added to PGR2.
            EX30 = IIf(EX30 < 0, 0, EX30)

            ' The captured path also runs through this split, so a captured amount is capped in
            ' the same way.
            If COLLECTION.Item("30").Total > EX30 Then
                COLLECTION.Item("EX30").Total = EX30
                COLLECTION.Item("PGR2").Total += (COLLECTION.Item("30").Total - COLLECTION.Item("EX30").Total)
                COLLECTION.Item("30").Exento = EX30
                COLLECTION.Item("30").Gravado = COLLECTION.Item("30").Total - COLLECTION.Item("30").Exento
            Else
                COLLECTION.Item("EX30").Total = COLLECTION.Item("30").Total
                ' Within the cap the PGR2 addition is 0, since EX30 equals the whole Total.
                COLLECTION.Item("PGR2").Total += (COLLECTION.Item("30").Total - COLLECTION.Item("EX30").Total)
                COLLECTION.Item("30").Exento = COLLECTION.Item("30").Total
                COLLECTION.Item("30").Gravado = COLLECTION.Item("30").Total - COLLECTION.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Indemnity, concept 32. A captured value is used unless the settlement key is "F05".
    ''' Otherwise the amount comes from the settlement record in this order: AntiguedadMonto, then
    ''' IndemnizacionMeses (30 days each), then IndeminizacionDias, then AntiguedadDias. Settlements
    ''' other than "F05" price days at the daily salary, while "F05" prices them at Cap3 of the
    ''' concept. No exempt split is made here; c_EXENTOS_INDEMNIZACION_ does that once 32A and 33
    ''' are known.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        Dim CONCEPTO As CLS_CONCEPTO

        Try

            CONCEPTO = mCONCEPTOS.Item("32")

            If CONCEPTO.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then

                ' Cap1 is a number of days at the daily salary; otherwise Cap2 or Cap3 is a ready
                ' amount, checked in that order.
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

                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    ' Cap1 is back-calculated as the days the amount represents. Example: 15000 at
                    ' a daily salary of 500 gives 30 days.
                    CONCEPTO.Cap1 = (mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario)
                    CONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses Then
                    CONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    CONCEPTO.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias Then
                    CONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                    CONCEPTO.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias Then
                    CONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                    CONCEPTO.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If

            Else

                ' For "F05" the daily rate comes from Cap3, so a captured 32 is not used as an
                ' amount in this case.
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    CONCEPTO.Cap1 = (mFINIQUITO.AntiguedadMonto / CONCEPTO.Cap3)
                    CONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses Then
                    CONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    CONCEPTO.Total = mFINIQUITO.IndemnizacionMeses * 30 * CONCEPTO.Cap3
                ElseIf mFINIQUITO.IndeminizacionDias Then
                    CONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                    CONCEPTO.Total = mFINIQUITO.IndeminizacionDias * CONCEPTO.Cap3
                ElseIf mFINIQUITO.AntiguedadDias Then
                    CONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                    CONCEPTO.Total = mFINIQUITO.AntiguedadDias * CONCEPTO.Cap3
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 32A. A captured Cap1 or Cap2 is used as the amount. Otherwise the concept is
    ''' computed only when the worker's Antiguedad is 15 or more, from the years in AntiguedadDias
    ''' and from Antiguedad itself. The whole Total is added to PGR3 and marked taxable here, and
    ''' c_EXENTOS_INDEMNIZACION_ later replaces Exento and Gravado.
    ''' </summary>
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim SbyMin As Double
        Dim i As Double

        Try

            SbyMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            If mCONCEPTOS.Item("32A").Capturado Then

                If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else
                    mCONCEPTOS.Item("32A").Total = 0
                End If

            Else

                If mTRABAJADOR.Antiguedad >= 15 Then

                    i = mFINIQUITO.AntiguedadDias
                    i = i / 365

                    ' Years with a fraction of 0.49 or more round up to the next whole year; below
                    ' that, the exact fractional years are kept. Example: 5657 days is about
                    ' 15.499 years and becomes 16, while 5600 days stays about 15.342.
                    If i - System.Math.Truncate(CDec(i)) >= 0.49 Then
                        i = System.Math.Truncate(CDec(i)) + 1
                    Else
                        i = mFINIQUITO.AntiguedadDias
                        i = i / 365

                    End If

                    ' Cap1 is the year value times Antiguedad × 365, and the Total prices it at
                    ' the daily salary.
                    mCONCEPTOS.Item("32A").Cap1 = i * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                End If

            End If

            ' Without capture and with Antiguedad below 15, Total keeps whatever it held, and that
            ' value is still added to PGR3.
            COLLECTION.Item("PGR3").Total += COLLECTION.Item("32A").Total
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Concept 32B: only a captured Cap1 or Cap2 sets the Total. In every case the Total is then
    ''' added to PGR2 and marked fully taxable.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try
            If mCONCEPTOS.Item("32B").Capturado Then

                If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                Else
                    mCONCEPTOS.Item("32B").Total = 0
                End If

            End If


            COLLECTION.Item("PGR2").Total += COLLECTION.Item("32B").Total
            mCONCEPTOS.Item("32B").Exento = 0
            mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Concept 33, priced per day at the daily salary capped at twice gPARAMS02.SalarioMinimoZona,
    ''' not the GetSalarioMinimo_ value used elsewhere. A captured Cap1 counts days at that capped
    ''' rate, and a captured Cap2 is an amount. Without capture, the concept is computed only for an
    ''' Antiguedad of 15 or more, as capped rate × PrimaAntiguedad × rounded years. No taxable or
    ''' exempt split is made here.
    ''' </summary>
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        Dim Antig As Double
        Dim Dias As Double
        Dim SALMIN As Double
        Dim FComp As Date
        Dim FechaPrimeroEnero As Date

        Try

            SALMIN = gPARAMS02.SalarioMinimoZona

            If mCONCEPTOS.Item("33").Capturado Then

                If mCONCEPTOS.Item("33").Cap1 <> 0 Then

                    ' Example: with SalarioMinimoZona at 200 the rate is capped at 400, so a
                    ' salary of 600 pays Cap1 × 400 and a salary of 350 pays Cap1 × 350.
                    If mTRABAJADOR.SueldoDiario > SALMIN * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (SALMIN * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If

            ElseIf mTRABAJADOR.Antiguedad >= 15 Then

                Antig = mFINIQUITO.Antiguedad

                ' This uses the same 0.49 threshold as 32A, but a fraction below it is dropped.
                ' Example: 15.6 years become 16, and 15.48 years become 15.
                If ((Antig - System.Math.Truncate(CDec(Antig))) >= 0.49) Then
                    Antig = System.Math.Truncate(CDec(Antig)) + 1
                Else
                    Antig = System.Math.Truncate(CDec(Antig))
                End If

                If mTRABAJADOR.SueldoDiario > SALMIN * 2 Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    ' Example: a capped rate of 400, a PrimaAntiguedad of 12 and 16 years give 400
                    ' × 12 × 16 = 76800. Cap1 records PrimaAntiguedad.
                    mCONCEPTOS.Item("33").Total = (SALMIN * 2) * mFINIQUITO.PrimaAntiguedad * Antig
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antig
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Concept 40B: a captured Cap1 is the amount. The Total, whether computed or left as it was,
    ''' is added to PGR1 and is fully taxable.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim ANUAL As CLS_COLLECTION_CONCEPTOS

        Try

            If COLLECTION.Item("40B").Capturado Then

                COLLECTION.Item("40B").Total = COLLECTION.Item("40B").Cap1

            End If
            COLLECTION.Item("PGR1").Total += COLLECTION.Item("40B").Total
            COLLECTION.Item("40B").Exento = 0
            COLLECTION.Item("40B").Gravado = COLLECTION.Item("40B").Total - COLLECTION.Item("40B").Exento

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 41A: when captured, Cap2 wins over Cap1 as the amount, and the result is copied into
    ''' 53E's Total. The Total is then added to PGR1 as fully taxable.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

        Try

            If COLLECTION.Item("41A").Capturado Then
                If COLLECTION.Item("41A").Cap2 <> 0 Then
                    COLLECTION.Item("41A").Total = COLLECTION.Item("41A").Cap2
                Else
                    COLLECTION.Item("41A").Total = COLLECTION.Item("41A").Cap1
                End If
                COLLECTION.Item("53E").Total = COLLECTION.Item("41A").Total
            End If
            COLLECTION.Item("PGR1").Total += COLLECTION.Item("41A").Total
            COLLECTION.Item("41A").Exento = 0
            COLLECTION.Item("41A").Gravado = COLLECTION.Item("41A").Total - COLLECTION.Item("41A").Exento

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 41C: a captured Cap1 counts days at the daily salary. The result also replaces 40B's
    ''' Total and marks it fully taxable. p_40B_PREMIO_PUNTUALIDAD_A_FIN_ runs earlier in
    ''' ProcesarCalculoFiniquito and has already added its own 40B Total to PGR1, so this overwrite
    ''' does not change PGR1.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

        Try

            If COLLECTION.Item("41C").Capturado Then
                COLLECTION.Item("41C").Total = COLLECTION.Item("41C").Cap1 * TRABAJADOR.SueldoDiario
                COLLECTION.Item("40B").Total = COLLECTION.Item("41C").Total

                COLLECTION.Item("40B").Exento = 0
                COLLECTION.Item("40B").Gravado = COLLECTION.Item("40B").Total - COLLECTION.Item("40B").Exento

            End If

            COLLECTION.Item("PGR1").Total += COLLECTION.Item("41C").Total
            COLLECTION.Item("41C").Exento = 0
            COLLECTION.Item("41C").Gravado = COLLECTION.Item("41C").Total - COLLECTION.Item("41C").Exento

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "  CALCULO DE LIQUIDACIONES  "
    ''' <summary>
    ''' Concept 44: a captured Cap1, Cap2 or Cap3 is the amount. Otherwise the amount is the "54"
    ''' balance, when present, plus this calculation's concept 42. In both cases the whole amount is
    ''' exempt and EX44 is set to it.
    ''' </summary>
    Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim CONCEPTO As CLS_CONCEPTO

        Try

            CONCEPTO = mCONCEPTOS.Item("44")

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
                mCONCEPTOS.Item("EX44").Total = CONCEPTO.Exento

            Else

                If mSALDOS.Item("54") IsNot Nothing Then
                    CONCEPTO.Total = mSALDOS.Item("54").Saldo
                    CONCEPTO.Exento = mSALDOS.Item("54").Saldo
                End If

                ' Concept 42 is added even when no "54" balance exists; Total then starts from its
                ' previous value rather than 0.
                CONCEPTO.Total += mCONCEPTOS.Item("42").Total
                CONCEPTO.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total = CONCEPTO.Exento

            End If

        Catch ex As Exception : MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Concept 44A mirrors p_44_LiquidacionFondoAhorroTrabajador using the "54A" balance. In the
    ''' captured path, EX44 is assigned and replaces the value left by concept 44. In the computed
    ''' path, the exempt amount is added to EX44 instead.
    ''' </summary>
    Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim CONCEPTO As CLS_CONCEPTO

        Try

            CONCEPTO = mCONCEPTOS.Item("44A")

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
                mCONCEPTOS.Item("EX44").Total = CONCEPTO.Exento

            Else

                If mSALDOS.Item("54A") IsNot Nothing Then
                    CONCEPTO.Total = mSALDOS.Item("54A").Saldo
                    CONCEPTO.Exento = mSALDOS.Item("54A").Saldo
                End If

                CONCEPTO.Total += mCONCEPTOS.Item("42").Total
                ' Concept 42 is added here as well as in concept 44, so each of the two computed
                ' paths includes it.
                CONCEPTO.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total += CONCEPTO.Exento

            End If

        Catch ex As Exception : MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Concept 45. The day base is DNOM when it is nonzero, otherwise DVIG, plus SEPD and DPEND. A
    ''' captured Cap1 or Cap2 is the amount; otherwise it is daily salary × days × a percentage from
    ''' gPARAMS02 chosen by the first letter of the worker type. The exempt limit is
    ''' SalarioMinimoZona × days, shared with what concept 45 already accumulated this month, and
    ''' the exempt part is booked under EX49.
    ''' </summary>
    Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Const DiasDelMES = 30

        Dim dias_pagomesanterior As Double
        Dim PERIODO As CLS_PERIODO = mPERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim AcumuladoAnterior As CLS_COLLECTION_CONCEPTOS = mANUALES
        Dim fecha As Date
        Dim fechafinmesanterior, Finmes As Date
        Dim REGISTRO As Double
        Dim i As CLS_CONCEPTO
        Dim slimite As Double
        Dim slimiteauxiliar As Double
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

        Dim PAGOVALESDESPENSAS As Double
        Dim PORCENTAJE_VALES As Double
        Dim DiasXPagoVale As Integer
        Try


            'obtener los dias para el pago de vales 
            dias_pagomesanterior = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
            dias_pagomesanterior += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)

            i = CONCEPTOS.Item("45")
            i.Total = 0

            ' With DVIG and DNOM both 0, DiasXPagoVale stays 0 and only SEPD and DPEND count.
            ' Example: DVIG 15, DNOM 0, SEPD 2 and DPEND 0 give 17 days.
            If CONCEPTOS.Item("DVIG").Total <> 0 And CONCEPTOS.Item("DNOM").Total = 0 Then
                DiasXPagoVale = System.Math.Round(CONCEPTOS.Item("DVIG").Total)
            ElseIf CONCEPTOS.Item("DVIG").Total = 0 And CONCEPTOS.Item("DNOM").Total <> 0 Then
                DiasXPagoVale = System.Math.Round(CONCEPTOS.Item("DNOM").Total)
            ElseIf CONCEPTOS.Item("DVIG").Total <> 0 And CONCEPTOS.Item("DNOM").Total <> 0 Then
                DiasXPagoVale = System.Math.Round(CONCEPTOS.Item("DNOM").Total)
            End If

            ' Math.Round uses banker's rounding by default, so a sum of 16.5 becomes 16 and 17.5
            ' becomes 18.
            DiasXPagoVale = System.Math.Round(DiasXPagoVale + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total)


            slimite = gPARAMS02.SalarioMinimoZona
            slimiteauxiliar = slimite * DiasDelMES
            ' Multiplying by 30 and dividing by 30 cancel out, so the limit is SalarioMinimoZona ×
            ' days. Example: 200 and 17 days give 3400.
            slimiteauxiliar = (((slimiteauxiliar) / DiasDelMES) * DiasXPagoVale)
            REGISTRO = 0
            CONCEPTOS.Item("45").Total = REGISTRO

            If CONCEPTOS.Item("45").Capturado Then
                REGISTRO = CONCEPTOS.Item("45").Cap1
                ' A nonzero Cap2 replaces Cap1 as the amount and, further down, also skips the
                ' exempt split.
                If CONCEPTOS.Item("45").Cap2 <> 0 Then REGISTRO = CONCEPTOS.Item("45").Cap2
            Else

                ' Worker types starting with "S" use ValesDespensaSp, and all others use
                ' ValesDespensaCp. Example: a salary of 500, 17 days and a rate of 0.1 give 850.
                If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    PORCENTAJE_VALES = gPARAMS02.ValesDespensaSp
                Else
                    PORCENTAJE_VALES = gPARAMS02.ValesDespensaCp
                End If

                REGISTRO = (TRABAJADOR.SueldoDiario * DiasXPagoVale * PORCENTAJE_VALES)

            End If

            CONCEPTOS.Item("45").Total = REGISTRO

            ' When the amount is 0 or Cap2 is set, this method leaves 45's Exento and Gravado,
            ' EX49, EXEN and PGR1 untouched.
            If REGISTRO <> 0 And CONCEPTOS.Item("45").Cap2 = 0 Then
                If slimiteauxiliar > 0 Then ' Exento
                    If REGISTRO + AcumuladoAnterior.Item("45").AcumuladoMensual > slimiteauxiliar Then
                        REGISTRO = slimiteauxiliar
                    End If
                End If

                If REGISTRO - System.Math.Truncate(CDec(REGISTRO)) > 0.5 Then
                    REGISTRO = System.Math.Truncate(CDec(REGISTRO)) + 1
                Else
                    REGISTRO = System.Math.Truncate(CDec(REGISTRO))
                End If

                ' If the vouchers plus the amount already paid this month fit under the limit, all
                ' of 45 is exempt. Otherwise the exempt part is what the limit leaves after this
                ' month's earlier vouchers, never below 0. Example: limit 1500 and total 1800 with
                ' nothing earlier give 1500 exempt and 300 to PGR1.
                PAGOVALESDESPENSAS = IIf(CONCEPTOS.Item("45").Total + AcumuladoAnterior.Item("45").AcumuladoMensual <= slimiteauxiliar, CONCEPTOS.Item("45").Total, Math.Max(0, slimiteauxiliar - AcumuladoAnterior.Item("45").AcumuladoMensual))

                ' The exempt part is booked under EX49, and the exempt/taxable split goes on 45.
                CONCEPTOS.Item("EX49").Total = PAGOVALESDESPENSAS
                ' EXEN and PGR1 are accumulated, so running this method twice in one calculation
                ' would add the amounts twice.
                CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("EX49").Total
                CONCEPTOS.Item("PGR1").Total += (CONCEPTOS.Item("45").Total - CONCEPTOS.Item("EX49").Total)
                CONCEPTOS.Item("45").Exento = PAGOVALESDESPENSAS
                CONCEPTOS.Item("45").Gravado = CONCEPTOS.Item("45").Total - CONCEPTOS.Item("45").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN" & " (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 45A. The day count is DVIG, DVAC, SEPD and DPEND, less DAUS, plus DIASO, taken both
    ''' for this calculation and for the month accumulations. A captured Cap2 is an amount. A
    ''' captured Cap1 is a monthly amount prorated over those days by company key and
    ''' CategoriaFactor, then limited so that the month's total does not pass Cap1. Without capture,
    ''' only company "006" with category "C" gets 10% of the daily salary per day, capped at 30 base
    ''' wages. The result is fully taxable and added to PGR1.
    ''' </summary>
    Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim COLLECTION_ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim DiasOrdinariosLab As Double
        Dim DiasLaborados As Double
        Dim TotalDiasLaborados As Double
        Dim DiasdelMes As Double
        Dim SALMD As Double
        Dim SUBSIDIO As Double
        Dim LIMITE As Double
        Dim PERIODO As CLS_PERIODO = mPERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

        Try

            COLLECTION.Item("45A").Total = 0
            TRABAJADOR.LoadKardexBasico()

            ' The month length comes from the period's start date and is used for prorating
            ' outside category "C".
            DiasdelMES = System.DateTime.DaysInMonth(DateAndTime.Year(PERIODO.FechaInicial), DateAndTime.Month(PERIODO.FechaInicial))

            DiasLaborados = COLLECTION.Item("DVIG").Total + COLLECTION.Item("DVAC").Total + COLLECTION.Item("SEPD").Total + COLLECTION.Item("DPEND").Total
            DiasLaborados -= COLLECTION.Item("DAUS").Total
            DiasLaborados += COLLECTION.Item("DIASO").Total
            TotalDiasLaborados = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
            TotalDiasLaborados -= mANUALES.Item("DAUS").AcumuladoMensual
            TotalDiasLaborados += mANUALES.Item("DIASO").AcumuladoMensual
            ' Example: 12 days now plus 10 already accumulated this month give 22 days.
            TotalDiasLaborados = TotalDiasLaborados + DiasLaborados

            'Limite mensual: salario minimo por 30 dias
            SALMD = GetSalarioMinimo_(TRABAJADOR, PERIODO)
            LIMITE = SALMD * 30
            ' LIMITE is rounded to whole units; for a base wage of 207.44 it is 6223.
            LIMITE = System.Math.Round(LIMITE, 0)

            If COLLECTION.Item("45A").Capturado Then
                If COLLECTION.Item("45A").Cap2 <> 0 Then
                    COLLECTION.Item("45A").Total = COLLECTION.Item("45A").Cap2
                Else

                    ' Companies "001" and "004" prorate in any period. Category "C" divides Cap1
                    ' by 30, and other categories divide by the real month length. Example: Cap1
                    ' 900, a 31-day month and 22 days worked give 900 / 31 × 22 ≈ 638.71.
                    If (TRABAJADOR.ClaveCompania.Trim() = "001" _
                    Or TRABAJADOR.ClaveCompania.Trim() = "004") Then

                        If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                            COLLECTION.Item("45A").Total = (COLLECTION.Item("45A").Cap1 / 30) * TotalDiasLaborados
                        Else
                            COLLECTION.Item("45A").Total = (COLLECTION.Item("45A").Cap1 / DiasdelMES) * TotalDiasLaborados
                        End If

                    End If

                    ' Company "005" prorates only in a month-end period and only for branches
                    ' "005" and "012". In other cases not covered by these blocks, the Total stays
                    ' at the 0 set at the start.
                    If TRABAJADOR.ClaveCompania.Trim() = "005" And PERIODO.IsMesFin And TRABAJADOR.ClaveSucursal.Trim() = "005" Then

                        If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                            COLLECTION.Item("45A").Total = (COLLECTION.Item("45A").Cap1 / 30) * TotalDiasLaborados
                        Else
                            COLLECTION.Item("45A").Total = (COLLECTION.Item("45A").Cap1 / DiasdelMES) * TotalDiasLaborados
                        End If

                    End If

                    If TRABAJADOR.ClaveCompania.Trim() = "005" And PERIODO.IsMesFin And TRABAJADOR.ClaveSucursal.Trim() = "012" Then

                        If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                            COLLECTION.Item("45A").Total = (COLLECTION.Item("45A").Cap1 / 30) * TotalDiasLaborados
                        Else
                            COLLECTION.Item("45A").Total = (COLLECTION.Item("45A").Cap1 / DiasdelMES) * TotalDiasLaborados
                        End If

                    End If

                    If (TRABAJADOR.ClaveCompania.Trim() = "002") Or (TRABAJADOR.ClaveCompania.Trim() = "003") Then

                        If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                            COLLECTION.Item("45A").Total = (COLLECTION.Item("45A").Cap1 / 30) * TotalDiasLaborados
                        Else
                            COLLECTION.Item("45A").Total = (COLLECTION.Item("45A").Cap1 / DiasdelMES) * TotalDiasLaborados
                        End If

                    End If

                    ' Company "006" prorates only category "S", and always over the real month
                    ' length.
                    If TRABAJADOR.ClaveCompania.Trim() = "006" Then
                        If TRABAJADOR.CategoriaFactor.Trim = "S" Then
                            COLLECTION.Item("45A").Total = (COLLECTION.Item("45A").Cap1 / DiasdelMES) * TotalDiasLaborados
                        End If

                    End If

                    'Validacion del limite de acumulado que se registro anteriormente
                    If COLLECTION.Item("45A").Total > 0 Then
                        ' A prorated amount that would take this month's payments past Cap1 is
                        ' cut to what remains of Cap1. Example: Cap1 900 with 300 paid gives at
                        ' most 600. When the paid amount reaches Cap1, the prorated amount stays.
                        If mANUALES.Item("45A").AcumuladoMensual < COLLECTION.Item("45A").Cap1 And COLLECTION.Item("45A").Total + mANUALES.Item("45A").AcumuladoMensual > COLLECTION.Item("45A").Cap1 Then
                            COLLECTION.Item("45A").Total = COLLECTION.Item("45A").Cap1 - mANUALES.Item("45A").AcumuladoMensual
                        End If
                    End If

                End If

            Else

                ' Example: a salary of 300 and 22 days give 300 × 0.1 × 22 = 660, which is kept
                ' unless it passes LIMITE.
                If TRABAJADOR.ClaveCompania.Trim() = "006" Then
                    If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                        COLLECTION.Item("45A").Total = TRABAJADOR.SueldoDiario * 0.1 * TotalDiasLaborados
                        If COLLECTION.Item("45A").Total > LIMITE Then
                            COLLECTION.Item("45A").Total = LIMITE
                        End If
                    End If
                End If

            End If

            COLLECTION.Item("PGR1").Total += COLLECTION.Item("45A").Total
            COLLECTION.Item("45A").Exento = 0
            COLLECTION.Item("45A").Gravado = COLLECTION.Item("45A").Total - COLLECTION.Item("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 49Y: a captured Cap1, Cap2 or Cap3 is the amount; otherwise the "64" balance, when
    ''' present. No exempt split is made and no PGR total is touched.
    ''' </summary>
    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim CONCEPTO As CLS_CONCEPTO
        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS

        Try
            CONCEPTO = mCONCEPTOS.Item("49Y")
            COLLECTION = mCONCEPTOS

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
                ' Without capture and without a "64" balance, Total keeps its previous value.
                If mSALDOS.Item("64") IsNot Nothing Then
                    CONCEPTO.Total = mSALDOS.Item("64").Saldo
                End If
            End If

        Catch ex As Exception : MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Concept 49Z is set only when captured, from the first nonzero of Cap1, Cap2 and Cap3;
    ''' otherwise it is left unchanged.
    ''' </summary>
    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim CONCEPTO As CLS_CONCEPTO
        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS

        Try
            CONCEPTO = mCONCEPTOS.Item("49Z")
            COLLECTION = mCONCEPTOS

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

        Catch ex As Exception : MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)

        End Try

    End Function

#End Region

    ''' <summary>
    ''' Monthly tax for the settlement, concepts IMP1, CRED, 51 and 51A. The taxable base is PGR1
    ''' plus what PGR1 accumulated this month, or a captured PGR1 Cap1 alone, and it selects rows
    ''' from three tax tables. IMP1 and CRED are the month's amounts less their month accumulations.
    ''' Their difference becomes 51 when positive; when it is not, it is scaled by days over 30 into
    ''' 51A. A captured 51 or 51A overrides the result.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim PERIODO As CLS_PERIODO = mPERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
        Dim MesesPagados As Integer

        Dim DiasRetardo As Double
        Dim DiasPPagarMesActual As Double
        Dim DiasPPagarMesAnteror As Double
        Dim ISPTMES As Double
        Dim DiasTrabajados As Double
        Dim SALM As Double
        Dim SubsidioGenerado As Double
        Dim MONTO_REPUTEI As Double
        Dim IMPORTE_REPUTEI As Double
        Dim ISR As Double = 0
        Dim SUBS As Double = 0
        Dim i As Double
        Dim DC As Double
        Dim SuSueldo As Double
        Dim SubsidioMensual As Double
        Dim ImpuestoMensual As Double
        Dim DiasXPagarQuincena As Double
        Dim DIA As Double

        Dim LimiteInferiorISPT As CLS_TABLAS_IMPUESTOS
        Dim LimiteInferiorSUBS As CLS_TABLAS_IMPUESTOS
        Dim LimiteInferiorISPTX As CLS_TABLAS_IMPUESTOS
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

        Try

            MesesPagados = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
            ' These days are DVIG, DVAC, SEPD and DPEND, and they only scale a non-positive result
            ' into 51A.
            DiasPPagarMesAnteror = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total

            If MesesPagados <= 0 Then MesesPagados = 1

            'Para Pago Quincenal
            If CONCEPTOS.Item("PGR1").Capturado Then
                CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap1
                ' A captured PGR1 replaces the month base entirely, and the month accumulation is
                ' not added to it.
                MONTO_REPUTEI = CONCEPTOS.Item("PGR1").Total
            Else
                MONTO_REPUTEI = CONCEPTOS.Item("PGR1").Total + ANUALES.Item("PGR1").AcumuladoMensual
            End If

            LimiteInferiorISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(MONTO_REPUTEI)
            LimiteInferiorSUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(MONTO_REPUTEI)
            ' All three rows are looked up with the same base. GetTablaImpuestos113 supplies the
            ' bracket for IMP1, and GetTablaImpuestos115 supplies the fixed amount for CRED.
            LimiteInferiorISPTX = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(MONTO_REPUTEI)

            'Para Pago Mensual
            If CONCEPTOS.Item("IMP1").Capturado Then
                CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap1
            Else
                i = LimiteInferiorISPT.LimiteInferior
                DC = LimiteInferiorISPT.CuotaFija
                ISR = LimiteInferiorISPT.Excedente / 100
                ' The tax is (base − LimiteInferior) × Excedente% + CuotaFija. Example: a base of
                ' 10000, a lower limit of 8000, a rate of 20 and a fixed amount of 500 give 900.
                ' With 300 already accumulated, IMP1 is 600.
                SuSueldo = (MONTO_REPUTEI - i) * ISR + DC
                CONCEPTOS.Item("IMP1").Total = SuSueldo - ANUALES.Item("IMP1").AcumuladoMensual
            End If

            ' PARA QUE SIEMPRE CALCULE EL SUBSIDIO
            If CONCEPTOS.Item("CRED").Capturado Then
                CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap1
            Else
                SuSueldo = LimiteInferiorISPTX.CuotaFija
                ' CRED is the CuotaFija of the third table less the month's accumulated CRED.
                CONCEPTOS.Item("CRED").Total = SuSueldo - ANUALES.Item("CRED").AcumuladoMensual
            End If

            ImpuestoMensual = CONCEPTOS.Item("IMP1").Total - CONCEPTOS.Item("CRED").Total

            ' Example: IMP1 of 600 and CRED of 200 give 51 = 400. If CRED were 900, the result of
            ' −300 over 15 days would become −150 in 51A.
            If ImpuestoMensual > 0 Then

                CONCEPTOS.Item("51").Total = ImpuestoMensual
                CONCEPTOS.Item("51A").Total = 0
            Else

                CONCEPTOS.Item("51").Total = 0
                ImpuestoMensual = ImpuestoMensual / 30 * DiasPPagarMesAnteror
                CONCEPTOS.Item("51A").Total = ImpuestoMensual
            End If

            ' A captured 51 zeroes 51A. 51A is checked last, so when both are captured 51A keeps
            ' its Cap1 and 51 ends at 0.
            If CONCEPTOS.Item("51").Capturado Then
                CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap1
                CONCEPTOS.Item("51A").Total = 0
            End If
            If CONCEPTOS.Item("51A").Capturado Then
                CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap1
                CONCEPTOS.Item("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta" & " (" & TRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Concept 53 follows concept 45: a captured Cap1 wins, a negative 45 gives 0, and otherwise 53
    ''' equals 45's Total. It must run after p_45_ValesDespensa_FIN.
    ''' </summary>
    Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADorc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS
        COLLECTION = mCONCEPTOS

        Try
            If COLLECTION.Item("53").Capturado Then
                COLLECTION.Item("53").Total = COLLECTION.Item("53").Cap1
            ElseIf COLLECTION.Item("45").Total < 0 Then
                COLLECTION.Item("53").Total = 0
            Else
                COLLECTION.Item("53").Total = COLLECTION.Item("45").Total
            End If
        Catch ex As Exception : MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Concept 54B: a captured Cap1, Cap2 or Cap3 is the amount. Otherwise it is the "54" balance
    ''' plus the "54A" balance (0 when absent) plus twice this calculation's 42, less the 54B
    ''' already accumulated this year. Nothing is computed when the "54" balance is missing.
    ''' </summary>
    Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADorc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim CONCEPTO As CLS_CONCEPTO
        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS
        Dim Acumulado54B As Double

        Try
            Acumulado54B = mANUALES.Item("54B").AcumuladoAnual
            CONCEPTO = mCONCEPTOS.Item("54B")
            COLLECTION = mCONCEPTOS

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
                If mSALDOS.Item("54") IsNot Nothing Then
                    CONCEPTO.Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0.0, mSALDOS.Item("54A").Saldo) + COLLECTION.Item("42").Total * 2 - Acumulado54B
                End If
            End If

        Catch ex As Exception : MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)

        End Try
    End Function

#Region "  DEDUCCIONES  "

    ''' <summary>
    ''' Concept 58 is reset to 0, and then a captured Cap1 wins. Without capture it is computed only
    ''' when DVIG is nonzero. It is the fixed gPARAMS02.CuotaSindicalMonto for category "S" outside
    ''' the listed company keys, or for company "005" outside branch "005". Otherwise
    ''' company-specific rules apply to category "S" in companies "003" and "009".
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADorc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim COLLECTION, ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO = mPERIODO
        Dim TRABAJADOR As CLS_TRABAJADorc = mTRABAJADOR
        Dim SALMIN As Double

        Dim SmintxMesxCto As Double

        Try

            COLLECTION = mCONCEPTOS
            ANUALES = mANUALES
            SALMIN = gPARAMS02.SalarioMinimoZona


            COLLECTION.Item("58").Total = 0

            If COLLECTION.Item("58").Capturado Then

                COLLECTION.Item("58").Total = COLLECTION.Item("58").Cap1

            ElseIf COLLECTION.Item("DVIG").Total <> 0 Then

                ' The second alternative applies to company "005" with any branch other than
                ' "005", whatever the category and even when CuotaSindicalMonto is 0.
                If (TRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (TRABAJADOR.ClaveCompania.Trim() <> "001" And TRABAJADOR.ClaveCompania.Trim() <> "002" And TRABAJADOR.ClaveCompania.Trim() <> "003" And TRABAJADOR.ClaveCompania.Trim() <> "004" And TRABAJADOR.ClaveCompania.Trim() <> "006" And TRABAJADOR.ClaveCompania.Trim() <> "012" And TRABAJADOR.ClaveCompania.Trim() <> "009")) Or (TRABAJADOR.ClaveCompania.Trim() = "005" And TRABAJADOR.ClaveSucursal.Trim() <> "005") Then

                    COLLECTION.Item("58").Total = gPARAMS02.CuotaSindicalMonto

                ElseIf (TRABAJADOR.CategoriaFactor.Trim = "S") Then

                    If (TRABAJADOR.ClaveCompania.Trim() = "003") Then

                        ' Example: a salary of 400 and 15 DNOM days give 400 × 0.03 × 15 = 180.
                        COLLECTION.Item("58").Total = (TRABAJADOR.SueldoDiario * 0.03) * COLLECTION.Item("DNOM").Total

                    End If

                    If (TRABAJADOR.ClaveCompania.Trim() = "009" And COLLECTION.Item("DNOM").Total > 0) Then

                        ' Company "009" gets twice the fixed amount less what concept 58A has
                        ' accumulated this month, so the result is negative when 58A has passed
                        ' that figure.
                        COLLECTION.Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - ANUALES.Item("58A").AcumuladoMensual

                    End If

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 58A applies to companies "009" and "012", category "S" and at least one DNOM day. A
    ''' captured Cap1 wins; otherwise the concept tops the month up to 69.
    ''' </summary>
    Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADorc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim COLLECTION, ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO = mPERIODO
        Dim TRABAJADOR As CLS_TRABAJADorc = mTRABAJADOR

        Try

            ANUALES = mANUALES
            COLLECTION = mCONCEPTOS

            If TRABAJADOR.ClaveCompania.Trim() = "009" Or TRABAJADOR.ClaveCompania.Trim() = "012" Then

                If TRABAJADOR.CategoriaFactor.Trim = "S" And COLLECTION.Item("DNOM").Total >= 1 Then

                    If COLLECTION.Item("58A").Capturado Then

                        COLLECTION.Item("58A").Total = COLLECTION.Item("58A").Cap1

                    Else
                        ' Example: 40 already accumulated gives 29. At 69 or more, the Total is
                        ' not set here and keeps its previous value.
                        If ANUALES.Item("58A").AcumuladoMensual < 69 Then
                            COLLECTION.Item("58A").Total = 69 - ANUALES.Item("58A").AcumuladoMensual
                        End If

                    End If

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 58B follows the same rules as 58A, with a monthly figure of 5.
    ''' </summary>
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADorc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim COLLECTION, ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO = mPERIODO
        Dim TRABAJADOR As CLS_TRABAJADorc = mTRABAJADOR

        Try

            ANUALES = mANUALES
            COLLECTION = mCONCEPTOS

            If TRABAJADOR.ClaveCompania.Trim() = "009" Or TRABAJADOR.ClaveCompania.Trim() = "012" Then

                If TRABAJADOR.CategoriaFactor.Trim = "S" And COLLECTION.Item("DNOM").Total >= 1 Then

                    If COLLECTION.Item("58B").Capturado Then

                        COLLECTION.Item("58B").Total = COLLECTION.Item("58B").Cap1

                    Else
                        ' Example: 2 already accumulated gives 3.
                        If ANUALES.Item("58B").AcumuladoMensual < 5 Then
                            COLLECTION.Item("58B").Total = 5 - ANUALES.Item("58B").AcumuladoMensual
                        End If

                    End If

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 99 is set only when captured, to Cap1; otherwise it keeps its previous Total.
    ''' </summary>
    Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADorc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADorc = mTRABAJADOR
        Dim PERIODO As CLS_PERIODO = mPERIODO

        Try

            COLLECTION = mCONCEPTOS

            If COLLECTION.Item("99").Capturado Then
                COLLECTION.Item("99").Total = COLLECTION.Item("99").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Days worked, DVIG, net of vacation days DVAC and floored at 0. A captured DVIG, or a nonzero
    ''' Cap1, is used directly and no vacation days are subtracted.
    ''' </summary>
    Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim intDiasfaltas As Integer = 0

        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS
        Try

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            COLLECTION = mCONCEPTOS

            If COLLECTION.Item("DVIG").Cap1 <> 0 Or COLLECTION.Item("DVIG").Capturado Then
                COLLECTION.Item("DVIG").Total = COLLECTION.Item("DVIG").Cap1

            ElseIf gPARAMS02.PagoConfianza Then        'Para CIA  dias max en quincena son 15 dias

                ' With PagoConfianza on, workers of any type other than "SA" in a month-end period
                ' are limited to 15 days. Example: a 16-day period, 16 worked days and 3 vacation
                ' days give 15 − 3 = 12.
                If TRABAJADOR.TipoTrabajador.Trim <> "SA" And PERIODO.IsMesFin Then
                    If PERIODO.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15 Then
                        COLLECTION.Item("DVIG").Total = 15 - COLLECTION.Item("DVAC").Total
                    Else
                        COLLECTION.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - COLLECTION.Item("DVAC").Total
                    End If
                Else
                    COLLECTION.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - COLLECTION.Item("DVAC").Total
                End If

            Else
                COLLECTION.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - COLLECTION.Item("DVAC").Total

            End If

            If COLLECTION.Item("DVIG").Total < 0 Then COLLECTION.Item("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_" & " (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE between the period's FechaCorteInicial and
    ''' FechaCorteFinal into DAUS, and takes them off DVIG, floored at 0. Because DVIG is
    ''' decremented, this must run after DVIG is set and only once per calculation.
    ''' </summary>
    Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim Faltas_Aus As Integer
        Dim Ausentismos As DataTable
        Dim Ausentismos2 As DataRow()
        Dim FLimite As Date
        Dim FInicio As Date
        Dim Where As String
        Dim Mes As Integer
        Dim Ano As Integer

        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS
        Try

            TRABAJADOR = mTRABAJADOR
            COLLECTION = mCONCEPTOS
            PERIODO = mPERIODO

            Mes = PERIODO.FechaCorteFinal.Month.ToString - 1
            Ano = PERIODO.FechaCorteFinal.Year.ToString

            If Mes <= 0 Then
                Mes = 12
                Ano -= 1
            End If

            FInicio = New Date(Ano, Mes, 23)
            FLimite = New Date(PERIODO.FechaCorteFinal.Year, PERIODO.FechaCorteFinal.Month, 22)

            Ausentismos = TRABAJADOR.GetAusentismos()

            If Not Ausentismos Is Nothing Then
                Where = "(fecha_ausentismo>=#" & Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) " & _
                    "AND (fecha_ausentismo<=#" & Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) " & _
                    "AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                'Select faltas imss
                Ausentismos2 = Ausentismos.Select(Where)

                Faltas_Aus = Ausentismos2.Length

            End If

            COLLECTION.Item("DAUS").Total = 0
            ' Each matching row counts as one day, and the count is 0 when there is no absence
            ' table.
            COLLECTION.Item("DAUS").Total = Faltas_Aus

            COLLECTION.Item("DVIG").Total -= COLLECTION.Item("DAUS").Total
            If COLLECTION.Item("DVIG").Total < 0 Then COLLECTION.Item("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Net pay TOTA is PERC − DEDU rounded to whole units. The difference goes to REDO and is added
    ''' to DEDU, so PERC − DEDU equals the rounded TOTA. Example: 1234.56 becomes 1235 with REDO at
    ''' −0.44. Math.Round defaults to banker's rounding, so 1234.5 becomes 1234.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS
        Dim REDONDEO3 As Double, REDONDEO2 As Double

        Try
            COLLECTION = mCONCEPTOS

            COLLECTION.Item("TOTA").Total = COLLECTION.Item("PERC").Total - COLLECTION.Item("DEDU").Total
            REDONDEO3 = Math.Round(COLLECTION.Item("TOTA").Total, 0)
            REDONDEO2 = COLLECTION.Item("TOTA").Total - REDONDEO3
            REDONDEO2 = Math.Round(REDONDEO2, 2)
            COLLECTION.Item("REDO").Total = REDONDEO2
            COLLECTION.Item("TOTA").Total = REDONDEO3
            COLLECTION.Item("DEDU").Total += COLLECTION.Item("REDO").Total

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Shares one exempt limit, 90 base wages per rounded year of Antiguedad, among concepts 32,
    ''' 32A and 33 in that order. If their sum fits, each is fully exempt; otherwise 32 takes what
    ''' it needs first, then 32A, and 33 gets what is left. The exempt parts go to EX32, EX32A and
    ''' EX32B and to each concept's Exento, with Gravado as the remainder.
    ''' </summary>
    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADorc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Antig As Integer
        Dim Exen32 As Double, Exen32A As Double, EXEN33 As Double
        Dim CT32 As Double, CT32A As Double, CT33 As Double
        Dim LimExen As Double
        Dim TotalIndemnizaciones As Double
        Dim SALMIN As Double

        Try

            ' Antiguedad is rounded to whole years with Math.Round's default banker's rounding;
            ' for example, 4.5 becomes 4 and 5.5 becomes 6.
            Antig = Math.Round(mTRABAJADOR.Antiguedad, 0)
            SALMIN = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)


            ' Example: a base wage of 200 and 5 years give 200 × 90 × 5 = 90000.
            LimExen = SALMIN * 90 * Antig

            TotalIndemnizaciones = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total
            CT32 = mCONCEPTOS.Item("32").Total
            CT32A = mCONCEPTOS.Item("32A").Total
            CT33 = mCONCEPTOS.Item("33").Total
            Exen32 = 0
            EXEN33 = 0
            Exen32A = 0

            If TotalIndemnizaciones > 0 Then
                If TotalIndemnizaciones <= LimExen Then

                    Exen32 = CT32
                    Exen32A = CT32A
                    EXEN33 = CT33
                Else

                    ' Example: with a limit of 90000, concepts 32 = 60000, 32A = 20000 and 33 =
                    ' 30000 give exempt amounts of 60000, 20000 and 10000. When 32 alone reaches
                    ' the limit, 32A and 33 get no exemption.
                    If CT32 >= LimExen Then
                        Exen32 = LimExen
                    Else
                        Exen32 = CT32
                        If (CT32A >= (LimExen - Exen32)) Then
                            Exen32A = LimExen - Exen32
                        Else
                            Exen32A = CT32A
                            If (CT33 >= (LimExen - Exen32 - Exen32A)) Then
                                EXEN33 = LimExen - Exen32 - Exen32A
                            Else
                                EXEN33 = CT33
                            End If
                        End If
                    End If

                End If
            Else
                Exen32 = 0
                Exen32A = 0
                EXEN33 = 0
            End If

            mCONCEPTOS.Item("EX32").Total = Exen32
            mCONCEPTOS.Item("EX32A").Total = Exen32A
            ' The exempt part of concept 33 is stored under EX32B.
            mCONCEPTOS.Item("EX32B").Total = EXEN33
            mCONCEPTOS.Item("32").Exento = Exen32
            mCONCEPTOS.Item("32A").Exento = Exen32A
            mCONCEPTOS.Item("33").Exento = EXEN33

            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs the whole settlement calculation for one worker against the shared collections. Day
    ''' counts come first because the perceptions read them, and the indemnity exemptions follow
    ''' concepts 32, 32A and 33. Totals and the balance and deduction step come before tax, and
    ''' deductions follow tax. Provisions and final totals come last. mFINIQUITO feeds only the
    ''' settlement-specific perceptions, and LiqPrestamos is passed through to
    ''' fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito _
    (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
    , ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)

        Try

            With Me

                ' The day concepts fill DAUS, DVAC, DVIG, DNOM and others that later methods read,
                ' such as concepts 45, 45A and the tax.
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
                ' Seventh-day days are computed only for weekly periods whose TipoNomina is not
                ' "6".
                If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                    .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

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
                .p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Overtime concepts 10, 11, 17 and 18 are computed together, so 17 and 18 can use
                ' the cap left by EX10.
                .p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Vacations must come before the vacation premium, since 20A seeds concept 21 and
                ' sets DVAC.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                .p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ' The exempt split runs right after 32, 32A and 33, so all three totals are final
                ' when it reads them.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' 40B comes before 41C, which overwrites 40B's Total after 40B's PGR1 contribution
                ' has already been made.
                .p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Concept 42 is computed here, with the "F" flag, before the methods that read its
                ' Total.
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Concept 45 is computed before 53, which copies its Total later on.
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Perceptions, exempt amounts and the taxable base are totalled before the tax is
                ' computed from PGR1.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Called without the With prefix, on the same instance; the "F" flag and
                ' LiqPrestamos are passed through unchanged.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                ' Settings 1 and 3 use this class's settlement tax method, 2 uses
                ' d_51_ISPT_Proyecta, and any other value computes no tax here.
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case 1
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2 : .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3 : .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select


                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Concepts 56 and 66 are deducted only while DVIG is positive.
                If mCONCEPTOS.Item("DVIG").Total > 0 Then

                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                End If
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                If mCONCEPTOS.Item("DVIG").Total > 0 Then
                    .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End If

                .d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Perceptions and then deductions are totalled again after the deductions and
                ' provisions, so the final figures include every concept written above.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End With

        Catch ex As Exception
            ' An exception that escapes a called method stops the rest of the sequence. The
            ' methods in this class catch their own errors, so a failure inside them does not stop
            ' it.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)

        End Try

    End Sub


End Class
