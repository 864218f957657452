Option Strict Off
Imports LORVAVEX.ESPIRIT
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Windows.Forms

''' <summary>
''' The public functions here declare no return type and never assign a result, so under Option
''' Strict Off they return an Object that is Nothing; callers get their effect only through the
''' entries these methods change in the collections passed in.
''' </summary>
Public Class CLS_WELMEDEX_fin : Inherits CLS_WELMEDEX

Private OPERACION As String

#Region " CONCEPTOS DE PERCEPCIONES "


    ''' <summary>
    ''' Prices overtime concepts 10, 11, 17 and 18 from the daily salary and the quantity in Cap1,
    ''' then splits 10, 17 and 18 into exempt and taxable parts under one shared cap. The cap is
    ''' five times the minimum wage times f_hextra, and 17 and 18 may only use what earlier concepts
    ''' left of it: 17 subtracts EX10, and 18 subtracts EX10 and EX17. Taxable parts go into PGR1,
    ''' and EX10, EX17 and EX18 are added to EXEN at the end.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim MGRAT As Double, LimExento As Double
            Dim f_hextra As Integer


            ' Only 10, 11 and EX10 are cleared here; EX17 and EX18 are assigned only inside their
            ' own captured branches, so the cap checks and the EXEN sums below read them as they
            ' stand in the collection.
            conceptos("10").Total = 0.0
            conceptos("11").Total = 0.0
            conceptos("EX10").Total = 0.0


            ' f_hextra doubles the exempt cap when concept 10 has 9 or more in Cap1, so 6 gives a
            ' factor of 1 and 12 gives 2; the same factor, taken from concept 10, is reused for
            ' the caps of 17 and 18.
            f_hextra = IIf(conceptos("10").Cap1 < 9.0, 1, 2)

            If conceptos("10").Capturado = True Then
                ' The minimum wage and the cap are computed here only when 10 is captured; the 17
                ' and 18 branches compute them again on their own.
                MGRAT = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                LimExento = MGRAT * 5 * f_hextra
                ' Concept 10 pays twice the hourly rate, where the hourly rate is the daily salary
                ' over 8; a daily salary of 400 with 6 in Cap1 gives 50 × 2 × 6 = 600.
                conceptos("10").Total = (TRABAJADOR.SueldoDiario / 8 * 2) * conceptos("10").Cap1
                ' At or below the minimum wage the whole amount is exempt, Gravado comes out zero
                ' and nothing is added to PGR1.
                If TRABAJADOR.SueldoDiario <= MGRAT Then
                    '--- Si es es menor, los paga todos 
                    conceptos("EX10").Total = conceptos("10").Total
                    conceptos("10").Exento = conceptos("10").Total
                    conceptos("10").Gravado = conceptos("10").Total - conceptos("10").Exento
                Else
                    ' Above the minimum wage, half of the amount is exempt when that half fits
                    ' under the cap. With 600 and a cap of 1000 (minimum wage 200 × 5 × 1), EX10
                    ' is 300 and PGR1 receives the other 300.
                    If (conceptos("10").Total / 2) <= LimExento Then
                        conceptos("EX10").Total = conceptos("10").Total / 2
                        conceptos("PGR1").Total += (conceptos("10").Total / 2)
                        conceptos("10").Exento = conceptos("10").Total / 2
                        conceptos("10").Gravado = conceptos("10").Total - conceptos("10").Exento
                    Else
                        '--- Si no mas son [x] hrs 
                        conceptos("EX10").Total = LimExento
                        ' When half the amount exceeds the cap, the exempt part is the cap itself
                        ' and everything above it is taxable: a total of 2400 against a cap of
                        ' 1000 leaves EX10 at 1000 and adds 1400 to PGR1.
                        conceptos("PGR1").Total += (conceptos("10").Total - LimExento)
                        conceptos("10").Exento = LimExento
                        conceptos("10").Gravado = conceptos("10").Total - conceptos("10").Exento
                    End If
                End If
            End If
            '---------------------- HORAS EXTRAS DOBLES

            If conceptos("11").Capturado = True Then
                ' Concept 11 pays three times the hourly rate and is fully taxable, with no cap
                ' and no minimum-wage test; a daily salary of 400 with 4 in Cap1 gives 50 × 3 × 4
                ' = 600, all added to PGR1.
                conceptos("11").Total = (TRABAJADOR.SueldoDiario / 8 * 3) * conceptos("11").Cap1
                conceptos("PGR1").Total += conceptos("11").Total
                conceptos("11").Exento = 0.0
                conceptos("11").Gravado = conceptos("11").Total - conceptos("11").Exento
            End If

            '---------------------- HORAS EXTRAS TRIPLES
            If conceptos("17").Capturado = True Then
                MGRAT = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                LimExento = MGRAT * 5 * f_hextra

                ' Concept 17 multiplies Cap1 by twice the whole daily salary rather than an hourly
                ' rate, so 3 in Cap1 at 400 gives 2400.
                conceptos("17").Total = TRABAJADOR.SueldoDiario * 2 * conceptos("17").Cap1

                ' The same minimum-wage test as concept 10: at or below it, the whole of 17 is
                ' exempt and PGR1 is not touched.
                If TRABAJADOR.SueldoDiario <= MGRAT Then
                    '--- Si es es menor, los paga todos 
                    conceptos("EX17").Total = conceptos("17").Total
                    conceptos("17").Exento = conceptos("17").Total
                    conceptos("17").Gravado = conceptos("17").Total - conceptos("17").Exento
                Else
                    ' The exemptible half of 17 is tested together with what EX10 already used.
                    ' With a cap of 1000 and EX10 of 300, half of 2400 is 1200, and 1200 + 300
                    ' exceeds 1000, so the else branch runs.
                    If (conceptos("17").Total / 2 + conceptos("EX10").Total) <= LimExento Then
                        conceptos("EX17").Total = conceptos("17").Total / 2
                        conceptos("PGR1").Total += (conceptos("17").Total / 2)
                        conceptos("17").Exento = conceptos("17").Total / 2
                        conceptos("17").Gravado = conceptos("17").Total - conceptos("17").Exento
                    Else '-- Si no mas son [x] hrs
                        ' Concept 17 gets only the cap that EX10 left: 1000 − 300 = 700 exempt,
                        ' and PGR1 receives 2400 − 700 = 1700.
                        conceptos("EX17").Total = LimExento - conceptos("EX10").Total
                        conceptos("PGR1").Total += (conceptos("17").Total - conceptos("EX17").Total)
                        conceptos("17").Exento = LimExento - conceptos("EX10").Total
                        conceptos("17").Gravado = conceptos("17").Total - conceptos("17").Exento
                    End If
                End If
            End If

            '---------------------------- HORAS EXTRAS PAGO DOBLE TERGIO
            If conceptos("18").Capturado = True Then
                MGRAT = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                LimExento = MGRAT * 5 * f_hextra

                ' Concept 18 is priced like 17, at twice the daily salary for each unit of Cap1.
                conceptos("18").Total = TRABAJADOR.SueldoDiario * 2 * conceptos("18").Cap1

                If TRABAJADOR.SueldoDiario <= MGRAT Then
                    '--- Si es es menor, los paga todos 
                    conceptos("EX18").Total = conceptos("18").Total
                    conceptos("18").Exento = conceptos("18").Total
                    conceptos("18").Gravado = conceptos("18").Total - conceptos("18").Exento
                Else
                    ' Concept 18 competes for the cap with both EX10 and EX17, so its exempt share
                    ' is whatever those two left.
                    If (conceptos("18").Total / 2 + conceptos("EX10").Total + conceptos("EX17").Total) <= LimExento Then
                        conceptos("EX18").Total = conceptos("18").Total / 2
                        conceptos("PGR1").Total += (conceptos("18").Total / 2)
                        conceptos("18").Exento = conceptos("18").Total / 2
                        conceptos("18").Gravado = conceptos("18").Total - conceptos("18").Exento
                    Else '-- Si no mas son [x] hrs
                        ' With a cap of 1000, EX10 of 300 and EX17 of 700, nothing is left for 18,
                        ' so EX18 is 0 and its whole total goes to PGR1.
                        conceptos("EX18").Total = LimExento - conceptos("EX10").Total - conceptos("EX17").Total
                        conceptos("PGR1").Total += (conceptos("18").Total - conceptos("EX18").Total)
                        conceptos("18").Exento = LimExento - conceptos("EX10").Total - conceptos("EX17").Total
                        conceptos("18").Gravado = conceptos("18").Total - conceptos("18").Exento
                    End If
                End If
            End If
            ' These three lines add to EXEN rather than assign it, so EXEN must already hold the
            ' running exempt total from earlier steps, and a second run on the same collection
            ' would add the exemptions again.
            conceptos("EXEN").Total += conceptos("EX10").Total
            conceptos("EXEN").Total += conceptos("EX17").Total
            conceptos("EXEN").Total += conceptos("EX18").Total

        Catch ex As Exception
            ' A failure is shown in a message box and swallowed, so the caller goes on with
            ' whatever concepts were already written.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Proporcionales"
    '-----------------------------------------------PROPORCION VACACIONES AJUSTADO
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Vacation proportion 20A: a captured entry is priced from Cap1 days or a Cap2 amount;
        ' otherwise the day count is the carried balance plus the entitlement accrued since the
        ' last anniversary, priced at the daily salary. In both cases the whole amount is taxable
        ' and is added to PGR1, and the days are passed to concept 21 when 21 has neither a
        ' quantity nor a capture.
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim VIG_ANIO_ANT As Double, VIGENTE As Double, DIAS As Integer, PRESTACION As Double
            Dim Fechavencimiento As Date
            Dim Suma_Prop As Double
            Dim PROPORCION As Double

            ' Cap1 takes precedence and is read as a number of days; Cap2 is read only when Cap1
            ' is zero and is used as a ready amount. Cap1 of 5 at a daily salary of 400 gives
            ' 2000.
            If conceptos("20A").Capturado = True Then
                If conceptos("20A").Cap1 <> 0 Then
                    conceptos("20A").Total = conceptos("20A").Cap1 * TRABAJADOR.SueldoDiario
                Else
                    If conceptos("20A").Cap2 <> 0 Then
                        conceptos("20A").Total = conceptos("20A").Cap2
                    Else
                        conceptos("20A").Total = 0
                    End If
                End If
                conceptos("PGR1").Total += conceptos("20A").Total
                conceptos("20A").Exento = 0.0
                conceptos("20A").Gravado = conceptos("20A").Total - conceptos("20A").Exento
            Else
                ' The carried balance comes from GetSaldoDiasVacaciones for the trimmed worker
                ' key.
                VIG_ANIO_ANT = TRABAJADOR.GetSaldoDiasVacaciones(TRABAJADOR.Clave.Trim)
                Fechavencimiento = fnUltimoAniversario(TRABAJADOR.FechaIngreso)
                ' When the leave date falls before the anniversary returned, that anniversary is
                ' moved back one year to start the accrual window.
                If TRABAJADOR.FechaBaja < Fechavencimiento Then Fechavencimiento = DateAdd(DateInterval.Year, -1, Fechavencimiento)
                ' DateDiff counts the days between the two dates without the first one, and the +
                ' 1 counts both ends, so an anniversary 100 days before the leave date gives 101
                ' days.
                DIAS = DateDiff(DateInterval.Day, Fechavencimiento, TRABAJADOR.FechaBaja) + 1

                ' Daily accrual is the yearly vacation entitlement spread over 365 days. With 12
                ' days a year and 146 days in the window, 12 / 365 × 146 = 4.8 days are added; a
                ' carried balance of 2 gives 6.8 days, or 2720 at a daily salary of 400.
                PRESTACION = TRABAJADOR.PrestacionVacaciones / 365

                VIGENTE = VIG_ANIO_ANT
                VIGENTE += (PRESTACION * DIAS)

                PROPORCION = VIGENTE * TRABAJADOR.SueldoDiario
                Suma_Prop = (PROPORCION + conceptos("20A").Total) * (TRABAJADOR.PrestacionPrimaVacacional / 100)

                ' Cap1 is overwritten with the computed day count so that the hand-off to concept
                ' 21 below passes days, not money.
                conceptos("20A").Cap1 = VIGENTE
                conceptos("20A").Total = PROPORCION

                conceptos("PGR1").Total += PROPORCION

                conceptos("20A").Exento = 0
                conceptos("20A").Gravado = conceptos("20A").Total - conceptos("20A").Exento

                ' LIBERAR SIGUIENTE CONCEPTO 21 SI NO TIENE CANTIDAD
            End If
            ' Concept 21 receives the 20A day count only when it is both uncaptured and zero, and
            ' marking it captured sends p_21_PRIMA_VACACIONAL_FIN_ into its captured branch. When
            ' 20A was captured with an amount in Cap2, its Cap1 is zero, so 21 becomes captured
            ' with zero days.
            If mCONCEPTOS("21").Cap1 = 0 And mCONCEPTOS("21").Capturado = False Then
                mCONCEPTOS("21").Cap1 = conceptos("20A").Cap1
                mCONCEPTOS("21").Capturado = True
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    '--------------------------------------- PRIMA VACACIONAL FINIQUITO
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim concepto As CLS_CONCEPTO
        Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim PERIODO As CLS_PERIODO = mPERIODO
        Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
        ' Chooses between the captured and proportional routines for concept 21. After
        ' p_20A_VacacionesProporcion has run, 21 is captured unless it already held a nonzero Cap1
        ' without being captured, which is the case that reaches the proportional routine.
        Try

            If conceptos("21").Capturado = True Then
                ' Cap2 is overwritten with the worker's f_pvaca before the captured routine runs,
                ' so any value typed into Cap2 is replaced.
                conceptos("21").Cap2 = TRABAJADOR.f_pvaca
                p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, conceptos, CONCEPTOSANUALES)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, conceptos, CONCEPTOSANUALES)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

#Region "Aguinaldo Proporcion"

    ''' <summary>
    ''' Year-end bonus proportion 30: a captured Cap1 or Cap2 is taken as the amount; otherwise the
    ''' yearly entitlement accrues per day from the start of the leave year or the hire date,
    ''' whichever is later, up to the leave date, less absences. The exempt limit is thirty times
    ''' the minimum wage less what EX30 has already accumulated in the year, floored at zero; the
    ''' exempt part goes to EX30 and the excess to PGR2.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR

            Dim fechainicio As Date, DIAS As Integer, PRESTACION As Double, TOTAL As Double, Exe As Double
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DT As DataTable, Faltas As Integer
            Dim DR As DataRow()

            If conceptos("30").Capturado = True Then
                ' Unlike 20A, Cap1 here is an amount, not a number of days.
                If conceptos("30").Cap1 <> 0 Then
                    conceptos("30").Total = conceptos("30").Cap1
                Else
                    If conceptos("30").Cap2 <> 0 Then
                        conceptos("30").Total = conceptos("30").Cap2
                    Else
                        conceptos("30").Total = 0
                    End If
                End If
            Else

                ' The start date is January 1 of the leave date's year.
                fechainicio = New Date(TRABAJADOR.FechaBaja.Year, 1, 1)
                ' A worker hired during the leave year accrues only from the hire date.
                If TRABAJADOR.FechaIngreso >= fechainicio Then
                    fechainicio = TRABAJADOR.FechaIngreso
                End If


                ' Faltas keeps its Integer default of zero when the worker has no absence table,
                ' so every day in the window counts.
                DT = TRABAJADOR.GetAusentismos
                Dim Where As String
                If Not DT Is Nothing Then
                    ' The filter uses # date literals in MM/dd/yyyy form, which DataTable.Select
                    ' reads as month first, and both ends are inclusive; only rows of the four
                    ' listed absence types reduce the bonus days.
                    Where = "(fecha_ausentismo>=#" & Format(fechainicio, "MM/dd/yyyy") & "#)" & _
                            " AND " & _
                            "(fecha_ausentismo<=#" & Format(TRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#)" & _
                            " AND " & _
                            "(tipo_ausentismo IN ('F','P','X','S'))"
                    DR = DT.Select(Where)
                    Faltas = DR.Length
                End If

                ' DateDiff does not count the first day; absences are removed here and one day is
                ' added back below so both ends count.
                DIAS = DateDiff(DateInterval.Day, fechainicio, TRABAJADOR.FechaBaja)

                '--- Se calculan los dias laborados 
                DIAS = DIAS - Faltas

                ' A leave date before the start date gives zero days instead of a negative count.
                If TRABAJADOR.FechaBaja >= fechainicio Then
                    DIAS += 1
                Else
                    DIAS = 0
                End If

                ' With 15 days of entitlement, 72 days between the dates and 2 absences, DIAS is
                ' 72 − 2 + 1 = 71, Cap1 becomes 15 / 365 × 71 ≈ 2.918 days, and at a daily salary
                ' of 400 the total is about 1167.12.
                PRESTACION = TRABAJADOR.PrestacionAguinaldo / 365

                TOTAL = (PRESTACION * DIAS) * TRABAJADOR.SueldoDiario

                conceptos("30").Cap1 = PRESTACION * DIAS
                conceptos("30").Total = TOTAL

            End If

            ' With a minimum wage of 200 the limit is 6000; with 1000 already in EX30 for the
            ' year, 5000 remains, so a total of 1167.12 is wholly exempt and PGR2 receives
            ' nothing.
            Exe = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            Exe = Exe - mANUALES("EX30").AcumuladoAnual
            Exe = IIf(Exe < 0, 0, Exe)

            ' Only the part over the remaining limit is taxable: a total of 7000 against 5000
            ' leaves EX30 at 5000 and adds 2000 to PGR2. The else branch adds zero to PGR2.
            If conceptos("30").Total > Exe Then
                conceptos("EX30").Total = Exe
                conceptos("PGR2").Total += (conceptos("30").Total - conceptos("EX30").Total)
                conceptos("30").Exento = Exe
                conceptos("30").Gravado = conceptos("30").Total - conceptos("30").Exento
            Else
                conceptos("EX30").Total = conceptos("30").Total
                conceptos("PGR2").Total += (conceptos("30").Total - conceptos("EX30").Total)
                conceptos("30").Exento = conceptos("30").Total
                conceptos("30").Gravado = conceptos("30").Total - conceptos("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

#End Region

    '-------------------------- INDEMNIZACION
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        ' Concept 32 sets only Cap1 and Total; its Exento and Gravado are written later by
        ' c_EXENTOS_INDEMNIZACION_, which must run after it.
        Dim concepto32 As CLS_CONCEPTO
        Try
            concepto32 = mCONCEPTOS("32")
            ' The captured branch is used only when ClaveFiniquito is not "F05"; with "F05" even a
            ' captured entry goes through the calculated branch, where Cap3 becomes the daily rate
            ' in place of the worker's salary.
            If concepto32.Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                ' Cap1 is days priced at the daily salary, Cap2 and Cap3 are ready amounts, and
                ' the first nonzero one wins; 10 days at 400 give 4000.
                If concepto32.Cap1 <> 0 Then
                    concepto32.Total = concepto32.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf concepto32.Cap2 <> 0 Then
                    concepto32.Total = concepto32.Cap2
                ElseIf concepto32.Cap3 <> 0 Then
                    concepto32.Total = concepto32.Cap3
                Else
                    concepto32.Total = 0
                End If
            Else
                ' The settlement record is read in fixed order: AntiguedadMonto as a ready amount,
                ' then IndemnizacionMeses at 30 days a month, then IndeminizacionDias, then
                ' AntiguedadDias. Three months at a daily salary of 400 give Cap1 = 90 and Total =
                ' 36000. If all four are zero, Cap1 and Total keep their previous values.
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' For a ready amount, Cap1 is worked back as days at the daily salary, so
                        ' 36000 at 400 shows 90.
                        concepto32.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        concepto32.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        concepto32.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        concepto32.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        concepto32.Cap1 = mFINIQUITO.IndeminizacionDias
                        concepto32.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        concepto32.Cap1 = mFINIQUITO.AntiguedadDias
                        concepto32.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' For "F05" the same order applies but each day is priced at Cap3, so 90 days
                    ' with Cap3 of 350 give 31500; Cap3 has to be filled for this branch to
                    ' produce an amount.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        concepto32.Cap1 = mFINIQUITO.AntiguedadMonto / concepto32.Cap3
                        concepto32.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        concepto32.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        concepto32.Total = (mFINIQUITO.IndemnizacionMeses * 30) * concepto32.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        concepto32.Cap1 = mFINIQUITO.IndeminizacionDias
                        concepto32.Total = mFINIQUITO.IndeminizacionDias * concepto32.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        concepto32.Cap1 = mFINIQUITO.AntiguedadDias
                        concepto32.Total = mFINIQUITO.AntiguedadDias * concepto32.Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 32A: a captured Cap1 or Cap2 is taken as the amount; otherwise Cap1 is
    ''' AntiguedadDias / 365 × Antiguedad × 365, which equals AntiguedadDias × Antiguedad, and Total
    ''' prices those days at the daily salary. AntiguedadDias of 20 and Antiguedad of 4.5 give 90
    ''' days, or 36000 at 400.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Dim concepto As CLS_CONCEPTO
        Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        ' Parametros 
        Dim SalarioMinimo As Double

        Try
            SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            ' --- INDEMNIZACION DE 20 DIAS CAPTURADO
            If mCONCEPTOS("32A").Capturado = True Then
                If mCONCEPTOS("32A").Cap1 <> 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap1
                ElseIf mCONCEPTOS("32A").Cap2 <> 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                Else
                    mCONCEPTOS("32A").Total = 0
                End If
            Else
                mCONCEPTOS("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
            End If
            ' PGR3 receives the total in every branch, including a captured zero.
            concepto = conceptos("PGR3")
            concepto.Total = concepto.Total + conceptos("32A").Total
            ' Exento is zeroed so Gravado equals the full total until c_EXENTOS_INDEMNIZACION_
            ' splits the cap among 32, 32A and 33 and replaces both.
            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 32B is filled only from a captured Cap1 or Cap2 amount; when not captured its Total
    ''' keeps whatever it held. In every case that Total is added to PGR2 and treated as fully
    ''' taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim concepto As CLS_CONCEPTO
        Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try
            If mCONCEPTOS("32B").Capturado = True Then
                If mCONCEPTOS("32B").Cap1 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                Else
                    mCONCEPTOS("32B").Total = 0
                End If
            End If

            concepto = conceptos("PGR2")
            concepto.Total = concepto.Total + conceptos("32B").Total
            mCONCEPTOS("32B").Exento = 0
            mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

#Region "Prima de Antigüedad"
    ''' <summary>
    ''' Concept 33 prices days at the daily salary, but no higher than twice the minimum wage.
    ''' Captured, it takes Cap1 days at that base or a Cap2 amount; otherwise Cap1 takes
    ''' PrimaAntiguedad from the settlement record and Total is base × PrimaAntiguedad × Antiguedad.
    ''' With a minimum wage of 200, a salary of 500, PrimaAntiguedad of 12 and Antiguedad of 4.5,
    ''' the base is held at 400 and the total is 21600. A captured Cap1 is not multiplied by
    ''' Antiguedad, and Exento is left to c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Dim MGRAT As Double

        Try
            MGRAT = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            If mCONCEPTOS("33").Capturado = True Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    ' The limit applies only when the salary is strictly above twice the minimum
                    ' wage; at exactly twice, both branches give the same base.
                    If mTRABAJADOR.SueldoDiario > MGRAT * 2 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (MGRAT * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else
                If mTRABAJADOR.SueldoDiario > MGRAT * 2 Then
                    mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS("33").Total = ((MGRAT * 2) * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "Liquidacion Fondo Ahorro"
    ''' <summary>
    ''' Concept 44: a captured entry takes the first nonzero of Cap1 to Cap3 as fully exempt and
    ''' resets EX44 to it; otherwise the balance of saldo "54" plus the total of concept 42 becomes
    ''' both Total and Exento, so p_42_FondoAhorro must have run first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim concepto44 As CLS_CONCEPTO
        Dim concepto As CLS_CONCEPTO

        Try
            concepto44 = mCONCEPTOS("44")
            If concepto44.Capturado = True Then
                If concepto44.Cap1 <> 0 Then
                    concepto44.Total = concepto44.Cap1
                ElseIf concepto44.Cap2 <> 0 Then
                    concepto44.Total = concepto44.Cap2
                ElseIf concepto44.Cap3 <> 0 Then
                    concepto44.Total = concepto44.Cap3
                Else
                    concepto44.Total = 0
                End If
                concepto44.Exento = concepto44.Total
                mCONCEPTOS("EX44").Total = concepto44.Exento
            Else
                ' When saldo "54" exists its balance replaces Total and Exento; when it is missing
                ' both keep their previous values and 42 is still added on top. A balance of 5000
                ' with 42 at 300 makes both 5300.
                If mSALDOS("54") IsNot Nothing Then
                    concepto44.Total = mSALDOS("54").Saldo
                    concepto44.Exento = mSALDOS("54").Saldo
                End If
                concepto = concepto44
                concepto.Total = concepto.Total + mCONCEPTOS("42").Total

                concepto = concepto44
                concepto.Exento = concepto.Exento + mCONCEPTOS("42").Total

                ' EX44 is overwritten with the worker part. p_44A then adds the company part, so 44
                ' must run before 44A.
                mCONCEPTOS("EX44").Total = concepto44.Exento

            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 44A mirrors 44 with saldo "54A": the balance plus the 42 total becomes both Total
    ''' and Exento, and that exempt amount is added to EX44. The same 42 total is added here as in
    ''' concept 44, so it counts twice in EX44; with 5000 and 300 on each side, EX44 goes from 5300
    ''' to 10600.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim concepto44A As CLS_CONCEPTO
        Dim concepto As CLS_CONCEPTO
        Try
            concepto44A = mCONCEPTOS("44A")
            ' A captured amount is fully exempt. In this branch it is added to EX44.
            If concepto44A.Capturado = True Then
                If concepto44A.Cap1 <> 0 Then
                    concepto44A.Total = concepto44A.Cap1
                ElseIf concepto44A.Cap2 <> 0 Then
                    concepto44A.Total = concepto44A.Cap2
                ElseIf concepto44A.Cap3 <> 0 Then
                    concepto44A.Total = concepto44A.Cap3
                Else
                    concepto44A.Total = 0
                End If
                concepto44A.Exento = concepto44A.Total
                mCONCEPTOS("EX44").Total += concepto44A.Exento
            Else
                ' When saldo "54A" is missing, Total and Exento keep their previous values before
                ' the 42 total is added.
                If mSALDOS("54A") IsNot Nothing Then
                    concepto44A.Total = mSALDOS("54A").Saldo
                    concepto44A.Exento = mSALDOS("54A").Saldo
                End If
                concepto = concepto44A
                concepto.Total = concepto.Total + mCONCEPTOS("42").Total
                concepto = concepto44A
                concepto.Exento = concepto.Exento + mCONCEPTOS("42").Total
                concepto = mCONCEPTOS("EX44")
                concepto.Total = concepto.Total + concepto44A.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Concept 45: the amount is a captured Cap1 or, when not captured, the daily salary times a
    ''' day count times a factor from gPARAMS02, held to thirty times the minimum wage and rounded
    ''' to whole units. The exempt part is written to EX49 and added to EXEN, and any remainder goes
    ''' to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DT As DataTable, DD As DataTable
        Dim DZR() As DataRow, DR() As DataRow
        Dim Tot_VD As Double, PERIODO As CLS_PERIODO, Faltas As Integer
        Dim mesactual As Integer, mesanterior As Integer, Ano As Integer
        Dim Dia As Integer, fechadeltrabajador As Date, f As Date
        Dim diasmes As Integer, Dias As Integer
        Dim salmin As Double, salminmes As Double
        Dim CantidadVale As Double, Porcentaje As Double, Tope As Double
        Dim Exento As Double, Cantidad As Double
        Dim strSQL As String
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try

            ' The day count is the sum of two class-level lookups for the trimmed worker key with
            ' PERIODO.Ejercicio and PERIODO.MesAcumula.
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR

            '--- Faltas en todo el mes 
            Tot_VD = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(TRABAJADOR.Clave.Trim, _
                                                                        PERIODO.Ejercicio, _
                                                                        PERIODO.MesAcumula)

            '------ agregado
            Tot_VD += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(TRABAJADOR.Clave.Trim, _
                                                                    PERIODO.Ejercicio, _
                                                                    PERIODO.MesAcumula)
            ' Faltas takes Tot_VD converted to Integer, which under Option Strict Off rounds
            ' halves to the even number, so 20.5 becomes 20; this whole count scales the amount
            ' below.
            Faltas = Tot_VD

            ' Math.Round with zero decimals also rounds halves to even, so 6222.5 becomes 6222 and
            ' 6223.2 becomes 6223.
            salmin = GetSalarioMinimo_(TRABAJADOR, PERIODO)
            salminmes = salmin * 30

            '--- Se reajusta a entero
            salminmes = Math.Round(salminmes, 0)

            '--- Se inicializan los valores del concepto
            CantidadVale = 0
            conceptos("45").Total = 0

            If conceptos("45").Capturado = True Then
                '--- Captura manual
                CantidadVale = conceptos("45").Cap1
            Else
                ' With no days from the two lookups nothing is computed, so 45 stays at zero and
                ' EX49, EXEN and PGR1 are left untouched.
                If Tot_VD <> 0 Then
                    '--- Dependiendo del tipo de trabajador (Confianza / Sindicalizado) se toma % de Vales de Desp.
                    If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        ' Workers whose trimmed TipoTrabajador starts with "S" take
                        ' ValesDespensaSp and all others ValesDespensaCp; the factor multiplies
                        ' directly, so 0.1 with 20 days at 400 gives 800.
                        Porcentaje = gPARAMS02.ValesDespensaSp
                        CantidadVale = (TRABAJADOR.SueldoDiario * Faltas) * Porcentaje
                    Else
                        Porcentaje = gPARAMS02.ValesDespensaCp
                        CantidadVale = (TRABAJADOR.SueldoDiario * Faltas) * Porcentaje
                    End If
                End If
            End If

            '--- Se aplica el tope del salario minimo * 30 días
            If CantidadVale <> 0 Then
                ' The limit applies to captured and computed amounts alike.
                If CantidadVale > salminmes Then
                    CantidadVale = salminmes
                End If
                '--- Se redondea la fraccion decimal para que salga como en el sistema anterior
                If CantidadVale - CDbl(Decimal.Truncate(CDec(CantidadVale))) > 0.5 Then
                    ' Only a fraction strictly above one half rounds up, so 800.6 becomes 801
                    ' while 800.5 stays 800; Decimal.Truncate keeps the whole part exact.
                    CantidadVale = CDbl(Decimal.Truncate(CDec(CantidadVale)) + 1)
                Else
                    CantidadVale = CDbl(Decimal.Truncate(CDec(CantidadVale)))
                End If

                conceptos("45").Total = CantidadVale

                ' The exempt amount is the voucher total held to salminmes; the same value is
                ' stored as Exento on concept 45.
                Exento = IIf(conceptos("45").Total <= salminmes, _
                             conceptos("45").Total, _
                             salminmes)


                conceptos("EX49").Total = Exento

                conceptos("EXEN").Total += conceptos("EX49").Total
                conceptos("PGR1").Total += (conceptos("45").Total - conceptos("EX49").Total)

                conceptos("45").Exento = Exento
                conceptos("45").Gravado = conceptos("45").Total - conceptos("45").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & TRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function


    ' ------------------------------------------------ LIQUIDACCION DE CAJAS DE AHORRO
    '---------------------- LIQUIDACION CAJA DE AHORRO
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' Concept 49Y takes the first nonzero of Cap1 to Cap3 when captured; otherwise the balance
        ' of saldo "64" when present, and its previous Total when not. It writes no exempt or
        ' taxable split and feeds no accumulator.
        Dim concepto49Y As CLS_CONCEPTO
        Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try
            concepto49Y = mCONCEPTOS("49Y")
            If concepto49Y.Capturado = True Then
                If concepto49Y.Cap1 <> 0 Then
                    concepto49Y.Total = concepto49Y.Cap1
                ElseIf concepto49Y.Cap2 <> 0 Then
                    concepto49Y.Total = concepto49Y.Cap2
                ElseIf concepto49Y.Cap3 <> 0 Then
                    concepto49Y.Total = concepto49Y.Cap3
                Else
                    concepto49Y.Total = 0
                End If
            Else
                If mSALDOS("64") IsNot Nothing Then
                    concepto49Y.Total = mSALDOS("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 49Z is filled only from a captured Cap1 to Cap3; when not captured its Total is left
    ''' as it was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim concepto49Z As CLS_CONCEPTO
        Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try

            concepto49Z = mCONCEPTOS("49Z")
            If concepto49Z.Capturado = True Then
                If concepto49Z.Cap1 <> 0 Then
                    concepto49Z.Total = concepto49Z.Cap1
                ElseIf concepto49Z.Cap2 <> 0 Then
                    concepto49Z.Total = concepto49Z.Cap2
                ElseIf concepto49Z.Cap3 <> 0 Then
                    concepto49Z.Total = concepto49Z.Cap3
                Else
                    concepto49Z.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try

    End Function
#End Region

#Region "DEDUCCIONES DEL TRABAJADOR"

    '---------------------------------- IMPUESTO SOBRE LA RENTA --------------------
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Projects the taxable base over the periods left in the month, computes tax from table
        ' 113 and the subsidy fixed fee from table 115 for that base, subtracts what each already
        ' accumulated in the month, and spreads the difference over the remaining periods. A
        ' positive result becomes deduction 51; captured 51 or 51A override the computed values.
        ' Being Overridable, a derived class can replace it, and the With Me call in
        ' ProcesarCalculoFiniquito reaches the replacement.
        Dim Periodos As Integer, Excedente As Double, BProy As Double
        Dim TProy As Double, LimInfProy As Double, CuotaFijaProy As Double
        Dim ISPTProy As Double, Diferencia As Double
        Dim Porcentaje As Double
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim PERIODO As CLS_PERIODO = mPERIODO
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

        '-- OBJETOS TABLA IMPUESTO
        Dim TablaImpuesto As CLS_TABLAS_IMPUESTOS, _
            TablaCredSub As CLS_TABLAS_IMPUESTOS, _
            TablaSubsidio As CLS_TABLAS_IMPUESTOS

        Try

            '-- se obtiene el numero de periodos que faltan por decontar las Percepciones
            Periodos = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1

            ' Periodos is kept at 1 or more, which also keeps the divisions below from dividing by
            ' zero; SecuenciasMes 2 with SecuenciaActual 1 gives 2.
            If Periodos <= 0 Then Periodos = 1

            ' A captured PGR1 replaces this period's taxable total and is used as the base with no
            ' projection and no month-to-date amount.
            If conceptos("PGR1").Capturado = True Then
                conceptos("PGR1").Total = conceptos("PGR1").Cap1
                BProy = conceptos("PGR1").Total
            Else
                ' The projected base repeats this period's taxable total for every remaining
                ' period and adds what PGR1 already accumulated in the month: 5000 × 2 + 0 =
                ' 10000.
                BProy = (conceptos("PGR1").Total * Periodos) + ANUALES("PGR1").AcumuladoMensual
            End If

            '-- Se obtienen los valores de la Tabla que se ocupará.
            TablaImpuesto = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BProy)
            TablaCredSub = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BProy)
            TablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BProy)

            
            '' IMPUESTO_NOMINA ''
            If conceptos("IMP1").Capturado = True Then
                conceptos("IMP1").Total = conceptos("IMP1").Cap1
            Else
                'Calcula Exedente
                LimInfProy = TablaImpuesto.LimiteInferior
                CuotaFijaProy = TablaImpuesto.CuotaFija
                Porcentaje = TablaImpuesto.Excedente / 100

                ' With a lower limit of 8000, a fixed fee of 500 and 20 percent, (10000 − 8000) ×
                ' 0.2 + 500 = 900, from which the month's accumulated IMP1 is subtracted.
                ISPTProy = (BProy - LimInfProy) * Porcentaje + CuotaFijaProy

                conceptos("IMP1").Total = (ISPTProy) - ANUALES("IMP1").AcumuladoMensual
            End If
            '' IMPUESTO_NOMINA ''

            ''------------------------------------------------------------
            '' CREDITO_AL_SALARIO_NOMINA_ ''

            If conceptos("CRED").Capturado = True Then
                conceptos("CRED").Total = conceptos("CRED").Cap1
            Else
                CuotaFijaProy = TablaSubsidio.CuotaFija
                ' The credit is the fixed fee of table 115 for the projected base, less what CRED
                ' already accumulated in the month.
                conceptos("CRED").Total = CuotaFijaProy - ANUALES("CRED").AcumuladoMensual
            End If

            ' Tax, credit and their difference are all spread over the remaining periods: IMP1 of
            ' 900, CRED of 200 and 2 periods give 51 = 350, with IMP1 and CRED stored as 450 and
            ' 100.
            Diferencia = (conceptos("IMP1").Total - conceptos("CRED").Total) / Periodos
            conceptos("IMP1").Total = conceptos("IMP1").Total / Periodos
            conceptos("CRED").Total = conceptos("CRED").Total / Periodos

            If Diferencia > 0 Then
                conceptos("51").Total = Diferencia
                conceptos("51A").Total = 0.0
            Else
                conceptos("51").Total = 0.0
                conceptos("51A").Total = Diferencia
            End If

            ' A negative difference first lands in 51A and is then cleared together with 51, so
            ' without captures the result is either a positive 51 or zero in both.
            If conceptos("51A").Total <> 0 Then
                conceptos("51").Total = 0.0
                conceptos("51A").Total = 0.0
            End If

            ' SI CAPTURAN IMPUESTO NOMINA
            If conceptos("51").Capturado = True Then
                conceptos("51").Total = conceptos("51").Cap1
                conceptos("51A").Total = 0.0
            End If
            ' SI CAPTURAN   IMPUESTO AJUSTE UNO
            If conceptos("51A").Capturado = True Then
                conceptos("51A").Total = conceptos("51A").Cap1
                conceptos("51").Total = 0.0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    '--------------- VALES DE DESPENSA --------------------
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        ' Concept 53 copies the total of concept 45 unless captured, so it has to run after 45 has
        ' been computed on the same collection.
        Try
            If conceptos("53").Capturado = True Then
                conceptos("53").Total = conceptos("53").Cap1
            Else
                conceptos("53").Total = conceptos("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function


    '--------------------------------------------------------------------------
    '--------  DEVOLUCION DE FONDO DE AHORRO ---- VACACIONES
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Concept 54B: captured, it takes the first nonzero of Cap1 to Cap3; otherwise the balance
        ' of saldo "54" plus twice the 42 total less the yearly accumulation of 54B, plus the
        ' balance of saldo "54A" when present. Example: 5000 + 2 × 300 − 1000 + 5000 = 9600. The
        ' doubled 42 matches the 42 total that p_44 and p_44A each add to their own side. When
        ' saldo "54" is missing, "54A" is not read and Total keeps its previous value.
        Dim P_54B As Double
        Dim Concepto54B As CLS_CONCEPTO
        Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try
            ' The yearly accumulation is read before the branch, even when the entry is captured.
            P_54B = mANUALES("54B").AcumuladoAnual


            Concepto54B = mCONCEPTOS("54B")

            If Concepto54B.Capturado = True Then
                If Concepto54B.Cap1 <> 0 Then
                    Concepto54B.Total = Concepto54B.Cap1
                ElseIf Concepto54B.Cap2 <> 0 Then
                    Concepto54B.Total = Concepto54B.Cap2
                ElseIf Concepto54B.Cap3 <> 0 Then
                    Concepto54B.Total = Concepto54B.Cap3
                Else
                    Concepto54B.Total = 0
                End If
            Else
                If mSALDOS("54") IsNot Nothing Then
                    Concepto54B.Total = mSALDOS("54").Saldo + (conceptos("42").Total * 2) _
                                        - P_54B
                    If mSALDOS("54A") IsNot Nothing Then
                        Concepto54B.Total += mSALDOS("54A").Saldo
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function
#End Region

#Region "CONCEPTOS DE CONTROL"


    ''' <summary>
    ''' Computes worked days DVIG: a nonzero Cap1 or a capture is taken as is; otherwise the
    ''' worker's DiasTrabajados less the vacation days in DVAC, held to 15 in one case below, and
    ''' floored at zero. DVAC must already be computed for the same collection.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Dim Diferencia As Integer = 0
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim PERIODO As CLS_PERIODO = mPERIODO


        Try

            If conceptos("DVIG").Cap1 <> 0 Or conceptos("DVIG").Capturado = True Then
                conceptos("DVIG").Total = conceptos("DVIG").Cap1
            Else
                ' The 15-day limit applies only when PagoConfianza is set, the trimmed
                ' TipoTrabajador is not "SA", the period is a month end, PERIODO.Dias is 15 or
                ' more and DiasTrabajados is above 15; 16 days worked with 3 in DVAC then gives 15
                ' − 3 = 12 instead of 13.
                If gPARAMS02.PagoConfianza Then
                    If TRABAJADOR.TipoTrabajador.Trim <> "SA" And PERIODO.IsMesFin Then
                        If PERIODO.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15 Then
                            conceptos("DVIG").Total = 15 - conceptos("DVAC").Total
                        Else
                            conceptos("DVIG").Total = (TRABAJADOR.DiasTrabajados - conceptos("DVAC").Total)
                        End If
                    Else
                        conceptos("DVIG").Total = (TRABAJADOR.DiasTrabajados - conceptos("DVAC").Total)
                    End If
                Else
                    conceptos("DVIG").Total = (TRABAJADOR.DiasTrabajados - conceptos("DVAC").Total)
                End If

            End If

            ' A DVAC larger than the days worked would give a negative count, which is floored at
            ' zero here.
            If conceptos("DVIG").Total < 0 Then
                conceptos("DVIG").Total = 0.0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function


    '---------------------- DIAS DE AUSENTISMOS
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Counts the worker's absence rows dated between the period's two cut-off dates whose type
        ' is one of the seven listed codes, stores the count in DAUS and subtracts it from DVIG,
        ' flooring DVIG at zero. DVIG must already hold its value, and a second run would subtract
        ' the absences again.
        Dim DT As DataTable
        Dim DR() As DataRow
        Dim PERIODO As CLS_PERIODO
        Dim M_INI As Integer, A_INI As Integer
        Dim FECHA_INI As Date, FECHA_FIN As Date, strSQL As String, Faltas As Integer
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try

            PERIODO = mPERIODO
            M_INI = CInt(PERIODO.FechaCorteFinal.Month.ToString) - 1
            A_INI = PERIODO.FechaCorteFinal.Year.ToString

            If M_INI <= 0 Then
                M_INI = 12
                A_INI = A_INI - 1
            End If

            '---
            FECHA_INI = New Date(A_INI, M_INI, 23)
            FECHA_FIN = New Date(PERIODO.FechaCorteFinal.Year, PERIODO.FechaCorteFinal.Month, 22)

            DT = TRABAJADOR.GetAusentismos

            If Not DT Is Nothing Then


                ' Both cut-off dates are written as MM/dd/yyyy # literals for DataTable.Select and
                ' both ends are inclusive; each matching row counts as one day.
                strSQL = "(fecha_ausentismo>=#" & Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#)" & _
                         " AND " & _
                         "(fecha_ausentismo<=#" & Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#)" & _
                         " AND " & _
                         "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                DR = DT.Select(strSQL)
                Faltas = DR.Length
            End If

            conceptos("DAUS").Total = 0
            ' Faltas stays at its Integer default of zero when the worker has no absence table,
            ' leaving DVIG unchanged.
            conceptos("DAUS").Total = Faltas
            conceptos("DVIG").Total = conceptos("DVIG").Total - conceptos("DAUS").Total
            If conceptos("DVIG").Total < 0 Then
                conceptos("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Redondeo As Double, TotalEntero As Double
        Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        ' Net pay TOTA is PERC − DEDU rounded to whole units; the removed fraction goes to REDO
        ' and is added to DEDU, so PERC − DEDU then equals TOTA. PERC 10000.60 and DEDU 2000 give
        ' 8000.60, TOTA 8001, REDO −0.40 and DEDU 1999.60. Math.Round rounds halves to even, so
        ' 8000.50 gives TOTA 8000 and REDO 0.50.
        Try
            conceptos("TOTA").Total = conceptos("PERC").Total - conceptos("DEDU").Total
            TotalEntero = Math.Round(conceptos("TOTA").Total, 0)
            Redondeo = conceptos("TOTA").Total - TotalEntero
            ' REDO is rounded to two decimals so that the amount added to DEDU carries no more
            ' than cents.
            Redondeo = Math.Round(Redondeo, 2)
            conceptos("REDO").Total = Redondeo
            conceptos("TOTA").Total = TotalEntero

            conceptos("DEDU").Total += conceptos("REDO").Total

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    '--------------------------------------------- CONCEPTOS DE CONTROL EXENTOS --------
    '-------------- EXENTOS POR INDEMINIZACION DE TRABAJADOR
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Splits one exemption cap, ninety times the minimum wage per whole year of seniority,
        ' among indemnity concepts 32, 32A and 33, then writes each one's Exento and Gravado and
        ' the sum of the exempt parts to EX32. It reads the three totals, so it must run after
        ' p_32_Indemnizacion, p_32A_INDEMNIZACION_20_DIAS_AÑO_ and p_33_PRIMA_ANTIGUEDAD_.
        Dim SalarioMinimo As Double
        Dim AntiguedadAnios As Integer, TopeExentoRetiro As Double
        Dim SumaIndenizacion As Double
        Dim Renglon20Dias As Double, RenglonAntigued As Double, Renglon32 As Double
        Dim Exento20Dias As Double, ExentoAntigued As Double, Exento32 As Double

        Try

            ' Antiguedad is rounded to whole years with halves going to the even number and stored
            ' as Integer, so 4.5 years count as 4 and 5.5 as 6; zero years make the cap zero,
            ' which leaves all three concepts fully taxable.
            AntiguedadAnios = Math.Round(mTRABAJADOR.Antiguedad, 0)
            SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            ' With a minimum wage of 200 and 4 years the cap is 200 × 90 × 4 = 72000, shared by
            ' all three concepts.
            TopeExentoRetiro = (SalarioMinimo * 90) * AntiguedadAnios

            SumaIndenizacion = mCONCEPTOS("32").Total + mCONCEPTOS("32A").Total + mCONCEPTOS("33").Total
            Renglon32 = mCONCEPTOS("32").Total
            Renglon20Dias = mCONCEPTOS("32A").Total
            RenglonAntigued = mCONCEPTOS("33").Total

            Exento32 = 0
            Exento20Dias = 0
            ExentoAntigued = 0

            ' When the sum fits under the cap, each concept is wholly exempt; a zero or negative
            ' sum leaves all three exemptions at zero.
            If SumaIndenizacion > 0 Then
                If SumaIndenizacion <= TopeExentoRetiro Then
                    Exento32 = Renglon32
                    Exento20Dias = Renglon20Dias
                    ExentoAntigued = RenglonAntigued
                Else
                    ' Over the cap, the exemption is filled in order: 32 first, then 32A from what
                    ' remains, then 33. With 32 at 36000, 32A at 36000 and 33 at 21600 (sum
                    ' 93600), 32 and 32A are fully exempt and 33 gets 72000 − 72000 = 0, leaving
                    ' its 21600 taxable.
                    If Renglon32 >= TopeExentoRetiro Then
                        Exento32 = TopeExentoRetiro
                    Else
                        Exento32 = Renglon32
                        If Renglon20Dias >= (TopeExentoRetiro - Exento32) Then
                            Exento20Dias = (TopeExentoRetiro - Exento32)
                        Else
                            Exento20Dias = Renglon20Dias
                            If RenglonAntigued >= (TopeExentoRetiro - Exento32 - Exento20Dias) Then
                                ExentoAntigued = TopeExentoRetiro - Exento32 - Exento20Dias
                            Else
                                ExentoAntigued = RenglonAntigued
                            End If
                        End If
                    End If
                End If
            Else
                Exento32 = 0
                Exento20Dias = 0
                ExentoAntigued = 0

            End If
            '--- Se alimenta el concepto de control de Exentos de Retiro
            mCONCEPTOS("EX32").Total = Exento32
            ' EX32 was assigned, not added to, on the line above, so after these two additions it
            ' holds only this run's three exempt parts.
            mCONCEPTOS("EX32").Total += Exento20Dias
            mCONCEPTOS("EX32").Total += ExentoAntigued

            '--- Se asigna el exento que corresponde a cada renglon
            mCONCEPTOS("32").Exento = Exento32
            mCONCEPTOS("32A").Exento = Exento20Dias
            mCONCEPTOS("33").Exento = ExentoAntigued

            ' Writing Gravado here replaces the values set by p_32A_INDEMNIZACION_20_DIAS_AÑO_,
            ' which had zeroed the exemption of 32A.
            mCONCEPTOS("32").Gravado = mCONCEPTOS("32").Total - mCONCEPTOS("32").Exento
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
            mCONCEPTOS("33").Gravado = mCONCEPTOS("33").Total - mCONCEPTOS("33").Exento

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function


#End Region


    ''' <summary>
    ''' Runs the whole settlement for one worker against the collections passed in, calling each
    ''' step through With Me so that an override in a derived class changes that step. Each call
    ''' reads totals left by earlier calls, so moving a call can change results without any error.
    ''' LiqPrestamos and the "F" flag are passed on to fnAplicaSaldoSyDeducciones, and "F" also to
    ''' p_42_FondoAhorro.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO, _
                                        ByVal LiqPrestamos As Boolean)


        '======================================================================================================================
        '                                                   C O N C E P T O S   D E   C O N T R O L 
        '======================================================================================================================

        Try


            With Me
                .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' DVAC is filled before DVIG; in this class the worked-day count
                ' c_DVIG_DiasTrabajados_FIN subtracts DVAC, so the vacation days have to be
                ' current first.
                .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)               '-- DIAS DE NOMINA
                .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)                 '-- DIAS VIGENTES

                '======================================================================================================================
                '                                                   P E R C E P C I O N E S   D E L   T R A B A J A D O R
                '======================================================================================================================

                '------------ no se captura
                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                                '01 SUELDO
                .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                            '02 SEPTIMO
                .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                          '02A FALTA
                '------------ no se captura
                .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                              '02B INCAPACIDADES EG
                '----------- no se captura
                .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                      '02C INCAPACIDAD MATERNIDAD
                '---------- no se captura 
                .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                              '-- IMSS INCAP RIESGO TRAB.
                .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                    '-- PERMISO SOLIDARIO
                .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                       '-- PERMISOS SOLO SUELDO
                .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                             '-- RETARDOS
                .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                           '-- SUSPENDIDOS
                .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                       '-- PERMISOS CON SUELDO
                .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                            '-- COMICIONES
                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                         '-- CUARTOS EXTRAS
                .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                        '-- DIAS PENDIENTES
                .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                              '-- DESTAJOS
                .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                      '-- NIVELACION PUESTO
                .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                          '-- VALES DE DESPENSA 

                '----------- CALCULADO EN PM
                .p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)                                         '-- HORAS EXTRAS NO SE CAPTURAN 
                '------------ NO SE CAPTURA 
                .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                       '-- ANTICIPO A SUELDOS
                '----------------- CALCULADO
                .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                       '-- GRATIFICACIONES
                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                           '-- RETROACTIVO POR BECHMARK 
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                         '-- TURNOS DOBLES LEGAL
                .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                        '-- COMPENSACIONES
                .p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                              '-- EVENTOS
                .p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                               '-- PREMIO POR MES
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                       '-- PRIMA DOMINICAL
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                            '-- VACACIONES DISFRUTADAS
                ' 20A runs right before 21 because it may mark 21 captured and hand over its day
                ' count, which decides which routine p_21_PRIMA_VACACIONAL_FIN_ takes.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                  '-- PROPORCION DE VACACIONES
                '------------------------------------------------------------------------------------------------
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                                      '-- PRIMA VACACIONAL PROPORCION

                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                  '-- PREMIO POR PRODUCTIVIDAD
                .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                        '-- COMPENSACION FIJA 
                .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                            '-- FONDO FIJO
                .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                             '-- INCENTIVO
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                           '-- AYUDA POR RENTA
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                    '-- OTRAS PERCEPCIONES 

                '------- AGUINALDO PROPORCION 

                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                              '-- PTU
                '-- INDEMNIZACION
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)                                '-- INDEMNIZACION DE 20 DIAS POR AÑO
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                    '-- GRATIFICACION RETIRO
                ' 32, 32A and 33 all run before c_EXENTOS_INDEMNIZACION_ on the next line, which
                ' reads their totals to split the exemption cap; any new indemnity concept has to
                ' be placed before that call.
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)                                          '-- PRIMA DE ANTIGUEDAD 

                '---
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                     '-- PREMIO POR PUNTUALIDAD
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                      '-- PREMIO POR ASISTENCIA

                '----------------------------------------- F O N D O   D E   A H O R R O   D E L   T R A B A J A D O R 
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")                      '-- FONDO DE AHORRO FINIQUITO 

                ' p_44 and p_44A read the total of concept 42, so they come after
                ' p_42_FondoAhorro.
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)                              '-- LIQUIDACION DE FONDO DE AHORRO  (TRABAJADOR )
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)                                '-- LIQUIDACION DE FONDO DE AHORRO  (EMPRESA )

                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                    '-- SUBSIDIO POR INCAPACIDAD
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)                           '-- LIQUIDACION INTERESES CAJAS DE AHORRO 
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)                              '-- LIQUIDACION DE CAJAS DE AHORRO
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '------------------ CONCEPTOS DE PERCEPCION EN CAMPO DESPUES NO SON GRAVABLES
                '-------- AHORRO A INFONAVIT
                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                '----------------------------------------------  C O N C E P T O S   D E   C O N T R O L 
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_PERC_PERCEPCIONES_ runs here before the deductions and again after the
                ' provisions, so the final totals include every change made in between.
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '---------------------------------------------
                '----------------------------------------------  CONCEPTOS DE DEDUCCION TRABAJADOR
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                ' The tax routine is chosen by gPARAMS02.ISPTProyectaPeriodo: 3 selects the
                ' month-projecting routine of this class, and any value other than 1, 2 or 3 runs
                ' no tax routine at all.
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case 1
                        .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2
                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select



                '----------------CORRECCION ISPT R 86
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '----------------CORRECCION ISPT R 79
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)                                              '-- AJUSTE AL CREDITO AL SALARIO
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                                  '-- IMSS
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                '****************************************************************************************************************
                '----------------------------------------------  C O N C E P T O S   D E   P R O V I S I O N E S

                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '----------------------------------------------  CONCEPTOS DE CALCULO FINALES 
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Deductions are totaled after the second perception total and before the last two
                ' steps of the sequence.
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With

        Catch ex As Exception
            ' A failure that reaches this handler stops the remaining steps; failures inside the
            ' methods declared in this class are caught within them, and the sequence goes on.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

End Class
