' Computes a settlement for one worker by filling entries of a shared concept collection keyed by
' short codes; each entry has capture fields (Capturado, Cap1, Cap2, Cap3) and computed Total,
' Exento and Gravado. ProcesarCalculoFiniquito drives the run as one fixed sequence: day counters,
' then perceptions, then totals, then deductions and tax. Each perception method either takes
' captured values or derives an amount from the worker, period and settlement record. It then
' splits that amount into exempt and taxable parts and adds the taxable part to PGR1, PGR2 or
' PGR3, with exempt parts going to EX entries and EXEN. None of the Functions assigns a return
' value; results live only in the mutated collections. Every method shown catches its own
' exceptions and reports them in a message box.
Imports System.Data
Imports LORVAVEX.ESPIRIT.BDConsultas
Imports LORVAVEX.ESPIRIT


Partial Public Class CLS_IXBEFEN_fin
    Inherits CLS_IXBEFEN


    Private OPERACION As String

    ''' <summary>
    ''' Turns captured DPEND days into concept 05. The day count is copied into 05.Cap1 and priced
    ''' at the worker's daily wage. Example: Cap1 = 6 in a period whose category starts with S gives
    ''' 6 × 1.1666 = 6.9996 days, which at a daily wage of 300 is 2,099.88 in 05.Total.
    ''' </summary>
    Public Function p_05_DiasPendientesFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim aCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim aPERIODO As CLS_PERIODO = mPERIODO


            ' DPEND is reset before the capture test. When DPEND is not captured, or its Cap1 is
            ' zero, DPEND ends at 0 and concept 05 keeps whatever it held on entry.
            aCONCEPTOS("DPEND").Total = 0
            If aCONCEPTOS("DPEND").Capturado Then
                If aCONCEPTOS("DPEND").Cap1 <> 0 Then
                    aCONCEPTOS("DPEND").Total = aCONCEPTOS("DPEND").Cap1
                    ' Mid(...,1,1) checks only the first character of the period category. The
                    ' factor scales the day count, not the money amount, so 05.Cap1 shows the
                    ' scaled days.
                    If Mid(aPERIODO.Categoria, 1, 1) = "S" Then aCONCEPTOS("DPEND").Total = aCONCEPTOS("DPEND").Total * 1.1666
                    aCONCEPTOS("05").Cap1 = aCONCEPTOS("DPEND").Total
                    aCONCEPTOS("05").Total = aCONCEPTOS("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If
            End If

            ' This runs outside the capture test, so a 05 total set elsewhere is still counted in
            ' PGR1. PGR1 is accumulated, not assigned, so each call adds 05 again.
            aCONCEPTOS("PGR1").Total += aCONCEPTOS("05").Total

            ' Concept 05 has no exempt part: Exento is 0 and Gravado equals the total.
            aCONCEPTOS("05").Exento = 0
            aCONCEPTOS("05").Gravado = aCONCEPTOS("05").Total - aCONCEPTOS("05").Exento
        Catch ex As Exception
            MessageBox.Show("p_05_DiasPendientesFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices concepts 10, 11, 17 and 18 and splits 10, 17 and 18 against one shared exempt
    ''' ceiling. Concept 10 is Cap1 hours at twice the hourly rate, or a Cap2 amount. Concept 11 is
    ''' Cap1 hours at three times the rate, or a Cap2 amount. Concepts 17 and 18 are Cap1 units at
    ''' twice the daily wage. Concept 10 uses the ceiling first, 17 takes what EX10 left, and 18
    ''' takes what EX10 and EX17 left. Taxable parts are added to PGR1 and the exempt amounts are
    ''' summed into EXEN. The mCONCEPTOSHrs argument is not read.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim aCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim aTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            Dim aPERIODO As CLS_PERIODO = mPERIODO

            Dim TOPE_EXENTO_HRSe As Double
            Dim TOPE_EXTRAS_EXENTAS As Double
            Dim VECES_Sm As Integer

            ' These totals are cleared so that a concept that is not captured, or is captured with
            ' both Cap1 and Cap2 non-zero, ends at 0 instead of keeping an earlier value. EX10 is
            ' cleared for the same reason before the split.
            aCONCEPTOS("10").Total = 0
            aCONCEPTOS("11").Total = 0


            aCONCEPTOS("EX10").Total = 0

            ' The multiplier comes from concept 10's Cap1 before it is known whether 10 is
            ' captured, and the same value is reused for 17 and 18. Below 9 gives 1, otherwise 2.
            ' With a GetSalarioMinimo_ value of 200 the shared ceiling is 1,000 or 2,000.
            VECES_Sm = IIf(aCONCEPTOS("10").Cap1 < 9, 1, 2)

            If aCONCEPTOS("10").Capturado Then

                ' The GetSalarioMinimo_ value has two roles: it is the wage threshold for the
                ' fully exempt case, and it is the base of the five-fold ceiling.
                TOPE_EXENTO_HRSe = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                TOPE_EXTRAS_EXENTAS = TOPE_EXENTO_HRSe * 5 * VECES_Sm

                ' The hourly rate is the daily wage divided by 8. Example: wage 400 and Cap1 = 4
                ' give 400 / 8 × 2 × 4 = 400. The two blocks exclude each other, so a total is set
                ' only when exactly one of Cap1 and Cap2 is non-zero.
                If aCONCEPTOS("10").Cap1 <> 0 And aCONCEPTOS("10").Cap2 = 0 Then
                    aCONCEPTOS("10").Total = aTRABAJADOR.SueldoDiario / 8 * 2 * aCONCEPTOS("10").Cap1
                End If

                If aCONCEPTOS("10").Cap1 = 0 And aCONCEPTOS("10").Cap2 <> 0 Then
                    aCONCEPTOS("10").Total = aCONCEPTOS("10").Cap2
                End If

                ' A worker whose daily wage is at or below the GetSalarioMinimo_ value has the
                ' whole amount exempt, and nothing is added to PGR1.
                If aTRABAJADOR.SueldoDiario <= TOPE_EXENTO_HRSe Then
                    aCONCEPTOS("EX10").Total = aCONCEPTOS("10").Total
                    aCONCEPTOS("10").Exento = aCONCEPTOS("10").Total
                    aCONCEPTOS("10").Gravado = aCONCEPTOS("10").Total - aCONCEPTOS("10").Exento
                Else
                    ' Otherwise half the amount is exempt, up to the ceiling. With ceiling 1,000,
                    ' a total of 400 has half 200, so EX10 = 200, Gravado = 200 and PGR1 grows by
                    ' 200. A total of 3,000 has half 1,500, which exceeds the ceiling, so EX10 =
                    ' 1,000 and 2,000 is taxable.
                    If aCONCEPTOS("10").Total / 2 <= TOPE_EXTRAS_EXENTAS Then
                        aCONCEPTOS("EX10").Total = aCONCEPTOS("10").Total / 2
                        aCONCEPTOS("PGR1").Total += aCONCEPTOS("10").Total / 2
                        aCONCEPTOS("10").Exento = aCONCEPTOS("10").Total / 2
                        aCONCEPTOS("10").Gravado = aCONCEPTOS("10").Total - aCONCEPTOS("10").Exento
                    Else
                        aCONCEPTOS("EX10").Total = TOPE_EXTRAS_EXENTAS
                        aCONCEPTOS("PGR1").Total += (aCONCEPTOS("10").Total - TOPE_EXTRAS_EXENTAS)
                        aCONCEPTOS("10").Exento = TOPE_EXTRAS_EXENTAS
                        aCONCEPTOS("10").Gravado = aCONCEPTOS("10").Total - aCONCEPTOS("10").Exento
                    End If
                End If

            End If

            ' Concept 11 gets no exemption: whenever it is priced here, the full amount is taxable
            ' and added to PGR1. Example: wage 400 and Cap1 = 2 give 400 / 8 × 3 × 2 = 300.
            If aCONCEPTOS("11").Capturado Then
                If aCONCEPTOS("11").Cap1 <> 0 And aCONCEPTOS("11").Cap2 = 0 Then
                    aCONCEPTOS("11").Total = aTRABAJADOR.SueldoDiario / 8 * 3 * aCONCEPTOS("11").Cap1
                    aCONCEPTOS("PGR1").Total += aCONCEPTOS("11").Total
                    aCONCEPTOS("11").Exento = 0
                    aCONCEPTOS("11").Gravado = aCONCEPTOS("11").Total - aCONCEPTOS("11").Exento
                End If

                If aCONCEPTOS("11").Cap1 = 0 And aCONCEPTOS("11").Cap2 <> 0 Then
                    aCONCEPTOS("11").Total = aCONCEPTOS("11").Cap2
                    aCONCEPTOS("PGR1").Total += aCONCEPTOS("11").Total
                    aCONCEPTOS("11").Exento = 0
                    aCONCEPTOS("11").Gravado = aCONCEPTOS("11").Total - aCONCEPTOS("11").Exento
                End If

            End If

            ' Concept 17 recomputes the same ceiling, so it does not depend on concept 10 being
            ' captured. Its exempt half must fit in whatever EX10 left.
            If aCONCEPTOS("17").Capturado Then

                TOPE_EXENTO_HRSe = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                TOPE_EXTRAS_EXENTAS = TOPE_EXENTO_HRSe * 5 * VECES_Sm

                aCONCEPTOS("17").Total = aTRABAJADOR.SueldoDiario * 2 * aCONCEPTOS("17").Cap1

                If aTRABAJADOR.SueldoDiario <= TOPE_EXENTO_HRSe Then
                    aCONCEPTOS("EX17").Total = aCONCEPTOS("17").Total
                    aCONCEPTOS("17").Exento = aCONCEPTOS("17").Total
                    aCONCEPTOS("17").Gravado = aCONCEPTOS("17").Total - aCONCEPTOS("17").Exento
                Else
                    ' Example with ceiling 1,000 and EX10 = 200. A 17 total of 1,200 has half 600,
                    ' and 600 + 200 = 800 fits, so EX17 = 600. A total of 2,000 gives 1,000 + 200
                    ' > 1,000, so EX17 = 1,000 − 200 = 800 and 1,200 is added to PGR1.
                    If aCONCEPTOS("17").Total / 2 + aCONCEPTOS("EX10").Total <= TOPE_EXTRAS_EXENTAS Then
                        aCONCEPTOS("EX17").Total = aCONCEPTOS("17").Total / 2
                        aCONCEPTOS("PGR1").Total += aCONCEPTOS("17").Total / 2
                        aCONCEPTOS("17").Exento = aCONCEPTOS("17").Total / 2
                        aCONCEPTOS("17").Gravado = aCONCEPTOS("17").Total - aCONCEPTOS("17").Exento
                    Else
                        aCONCEPTOS("EX17").Total = TOPE_EXTRAS_EXENTAS - aCONCEPTOS("EX10").Total
                        aCONCEPTOS("PGR1").Total += (aCONCEPTOS("17").Total - aCONCEPTOS("EX17").Total)
                        aCONCEPTOS("17").Exento = TOPE_EXTRAS_EXENTAS - aCONCEPTOS("EX10").Total
                        aCONCEPTOS("17").Gravado = aCONCEPTOS("17").Total - aCONCEPTOS("17").Exento
                    End If
                End If

            End If

            ' A captured EX17 replaces the computed exempt amount after the split. However,
            ' 17.Exento, 17.Gravado and PGR1 keep the values computed above, and concept 18's
            ' remaining ceiling is measured against this replaced EX17.
            If aCONCEPTOS("EX17").Capturado Then
                aCONCEPTOS("EX17").Total = aCONCEPTOS("EX17").Cap1
            End If


            ' Concept 18 repeats the rule for 17, using the ceiling left after both EX10 and EX17.
            If aCONCEPTOS("18").Capturado Then

                TOPE_EXENTO_HRSe = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                TOPE_EXTRAS_EXENTAS = TOPE_EXENTO_HRSe * 5 * VECES_Sm

                aCONCEPTOS("18").Total = aTRABAJADOR.SueldoDiario * 2 * aCONCEPTOS("18").Cap1

                If aTRABAJADOR.SueldoDiario <= TOPE_EXENTO_HRSe Then
                    aCONCEPTOS("EX18").Total = aCONCEPTOS("18").Total
                    aCONCEPTOS("18").Exento = aCONCEPTOS("18").Total
                    aCONCEPTOS("18").Gravado = aCONCEPTOS("18").Total - aCONCEPTOS("18").Exento
                Else
                        ' Example continuing with EX10 = 200, EX17 = 600 and ceiling 1,000: only
                        ' 200 remains. An 18 total of 1,000 (half 500) fails the test, so EX18 =
                        ' 200 and 800 is added to PGR1.
                        If aCONCEPTOS("18").Total / 2 + aCONCEPTOS("EX10").Total + aCONCEPTOS("EX17").Total <= TOPE_EXTRAS_EXENTAS Then
                            aCONCEPTOS("EX18").Total = aCONCEPTOS("18").Total / 2
                            aCONCEPTOS("PGR1").Total += aCONCEPTOS("18").Total / 2
                            aCONCEPTOS("18").Exento = aCONCEPTOS("18").Total / 2
                            aCONCEPTOS("18").Gravado = aCONCEPTOS("18").Total - aCONCEPTOS("18").Exento
                        Else
                            aCONCEPTOS("EX18").Total = TOPE_EXTRAS_EXENTAS - aCONCEPTOS("EX10").Total - aCONCEPTOS("EX17").Total
                            aCONCEPTOS("PGR1").Total += (aCONCEPTOS("18").Total - aCONCEPTOS("EX18").Total)
                            aCONCEPTOS("18").Exento = TOPE_EXTRAS_EXENTAS - aCONCEPTOS("EX10").Total - aCONCEPTOS("EX17").Total
                            aCONCEPTOS("18").Gravado = aCONCEPTOS("18").Total - aCONCEPTOS("18").Exento
                        End If
                    End If

                End If

                ' As with EX17, a captured EX18 overrides the exempt amount after the split,
                ' leaving 18's Exento and Gravado unchanged.
                If aCONCEPTOS("EX18").Capturado Then
                    aCONCEPTOS("EX18").Total = aCONCEPTOS("EX18").Cap1
                End If

                ' These additions are outside every capture test, so each call adds EX10, EX17 and
                ' EX18 to EXEN, whatever they hold. EXEN is only ever added to here, never reset.
                aCONCEPTOS("EXEN").Total += aCONCEPTOS("EX10").Total
                aCONCEPTOS("EXEN").Total += aCONCEPTOS("EX17").Total
                aCONCEPTOS("EXEN").Total += aCONCEPTOS("EX18").Total

        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Produces concept 20A (with its day count in DVAC) and concept 21, then splits 21 against an
    ''' exemption of 15 times the GetSalarioMinimo_ value. When 20A is captured, 21 follows from
    ''' 20A's amount. Otherwise, unless the settlement key is EXTRA, the amount is built from three
    ''' parts: days since the last anniversary of the hire date, less counted absence days, plus the
    ''' carried balance from GetSaldoDiasVacaciones. That day total is then priced at the daily
    ''' wage. Whenever 20A is set here it is fully taxable and added to PGR1; only the part of 21
    ''' above the exemption joins PGR1.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim aTRbAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim aCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim aPERIODO As CLS_PERIODO = mPERIODO
            Dim aCONCEPTOSa As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim pDiasVacaciones As Double
            Dim Antiguedad As Integer
            Dim VACACIONES_PROP As Double
            Dim VACACIONES_TOTAL As Double
            Dim PRIMA_VACACIONES_CAT_A As Double
            Dim aFecha As Date
            Dim aCONCEPTO As CLS_CONCEPTO
            Dim SALARIO_MINIMO As Double
            Dim TablaAusentismo As DataTable
            Dim TopeExento As Double
            Dim SdoExeVacaPropAnt As Double
            Dim FiltroAusentismos As String
            Dim Rows() As DataRow

            Dim SDFI As Integer 'solo dias faltas injustificadas
            Dim SDDI As Integer  'solo dias de incapacidades


            ' The absence window starts on 1 January of the current calendar year, taken from the
            ' system clock, or on the hire date if the worker was hired later. It ends on the
            ' termination date.
            aFecha = "01/01/" & Date.Now.Year.ToString
            If mFINIQUITO.FechaIngreso >= aFecha Then aFecha = mFINIQUITO.FechaIngreso


            ' ********************************************************************************************
            ' AUSENTISMOS ( SOLO JUNTA DE CONCILIACION Y ARBITRAJE )
            ' ********************************************************************************************

            TablaAusentismo = aTRbAJADOR.GetAusentismos
            ' Absences are counted only when a table is returned. Otherwise SDFI and SDDI keep
            ' their default of 0 and nothing is subtracted later.
            If Not TablaAusentismo Is Nothing Then

                FiltroAusentismos = "(fecha_ausentismo>=#" & Format(aFecha, "MM/dd/yyyy") & _
                            "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#)" & _
                                    " AND (tipo_ausentismo IN ('F','P','X','S'))"

                Rows = TablaAusentismo.Select(FiltroAusentismos)
                SDFI = Rows.Length

                FiltroAusentismos = "(fecha_ausentismo>=#" & Format(aFecha, "MM/dd/yyyy") & _
                            "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#)" & _
                                    " AND (tipo_ausentismo IN ('I'))"

                Rows = TablaAusentismo.Select(FiltroAusentismos)
                SDDI = Rows.Length
            End If

            ' Captured path. Cap1 is a day count priced at the daily wage and copied into DVAC and
            ' 21.Cap1. Cap2 is a ready-made amount. If both are zero the total is 0. Example: Cap1
            ' = 5 at wage 300 gives 1,500 in 20A.
            If aCONCEPTOS("20A").Capturado Then
                If aCONCEPTOS("20A").Cap1 <> 0 Then
                    aCONCEPTOS("20A").Total = aCONCEPTOS("20A").Cap1 * aTRbAJADOR.SueldoDiario
                    aCONCEPTOS("DVAC").Total = aCONCEPTOS("20A").Cap1

                    aCONCEPTOS("21").Cap1 = aCONCEPTOS("20A").Cap1
                Else
                    If aCONCEPTOS("20A").Cap2 <> 0 Then
                        aCONCEPTOS("20A").Total = aCONCEPTOS("20A").Cap2
                    Else
                        aCONCEPTOS("20A").Total = 0
                    End If
                End If

                aCONCEPTOS("PGR1").Total += aCONCEPTOS("20A").Total

                aCONCEPTOS("20A").Exento = 0
                aCONCEPTOS("20A").Gravado = aCONCEPTOS("20A").Total - aCONCEPTOS("20A").Exento

                ' In the captured path, 21 is f_pvaca percent of 20A's amount, and the percentage
                ' is recorded in 21.Cap2. Example: 1,500 with f_pvaca 25 gives 375. This also
                ' applies when 20A came from a fixed Cap2 amount.
                aCONCEPTOS("21").Cap2 = aTRbAJADOR.f_pvaca
                aCONCEPTOS("21").Total = aCONCEPTOS("20A").Total * (aTRbAJADOR.f_pvaca / 100)
            Else


                ' A non-captured settlement with key EXTRA gets neither 20A nor 21 from this
                ' method. Concept 21 then reaches the exemption split below only if it already
                ' holds a positive total.
                If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then

                    ' The carried balance for the worker key is read first and added to the days
                    ' accrued below.
                    SdoExeVacaPropAnt = aTRbAJADOR.GetSaldoDiasVacaciones(aTRbAJADOR.Clave.Trim)
                    ' Accrual starts on the date fnUltimoAniversario returns for the hire date. If
                    ' termination falls before that date, the start moves back one year. Days are
                    ' counted inclusively, so a start and a termination 30 days apart count 31
                    ' days.
                    aFecha = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                    If mFINIQUITO.FechaBaja < aFecha Then
                        aFecha = DateAdd(DateInterval.Year, -1, aFecha)
                    End If

                    Antiguedad = DateDiff(DateInterval.Day, aFecha, mFINIQUITO.FechaBaja) + 1

                    ' A positive Dias_AntiguedadVig replaces the computed day count completely,
                    ' before any absences are taken off.
                    If aTRbAJADOR.Dias_AntiguedadVig > 0 Then
                        Antiguedad = aTRbAJADOR.Dias_AntiguedadVig
                    End If

                    ' Absence days are subtracted depending on the factor type. For CE, SA, SE and
                    ' CH only SDFI is removed. For every other type, SDFI + SDDI is removed, but
                    ' only when TipoNomina is 3, 5 or 6. Example: 146 days with SDFI 4 and SDDI 2
                    ' leaves 142 for a CE worker, 140 for another type in payroll type 3, and 146
                    ' otherwise.
                    If aTRbAJADOR.TipoFactor <> "CE" And _
                           aTRbAJADOR.TipoFactor <> "SA" And _
                               aTRbAJADOR.TipoFactor <> "SE" And _
                                     aTRbAJADOR.TipoFactor <> "CH" Then
                        If aPERIODO.TipoNomina = 3 Or aPERIODO.TipoNomina = 5 Or aPERIODO.TipoNomina = 6 Then


                                Antiguedad -= (SDFI + SDDI)

                        End If
                    Else
                        Antiguedad -= SDFI
                    End If

                    ' Days accrue at the yearly entitlement divided by 365. Example: entitlement
                    ' 12 over 146 days gives 4.8. Adding a carried balance of 2 gives 6.8 days,
                    ' which at wage 300 prices 20A at 2,040.
                    VACACIONES_PROP = aTRbAJADOR.PrestacionVacaciones / 365
                    VACACIONES_TOTAL = SdoExeVacaPropAnt
                    VACACIONES_TOTAL += VACACIONES_PROP * Antiguedad
                    pDiasVacaciones = VACACIONES_TOTAL

                    ' From here VACACIONES_PROP holds money, not days. pDiasVacaciones keeps the
                    ' day count so that concept 21 can be priced from it.
                    VACACIONES_PROP = VACACIONES_TOTAL * aTRbAJADOR.SueldoDiario
                    PRIMA_VACACIONES_CAT_A = (VACACIONES_PROP + aCONCEPTOS("20A").Total) * (aTRbAJADOR.PrestacionPrimaVacacional / 100)

                    ' The day count goes to DVAC and 20A.Cap1, and the money amount to 20A.Total
                    ' and PGR1. DVAC is later part of the days that p_45_ValesDespensa_FIN prices.
                    aCONCEPTOS("DVAC").Total = VACACIONES_TOTAL
                    aCONCEPTOS("20A").Cap1 = VACACIONES_TOTAL
                    aCONCEPTOS("20A").Total = VACACIONES_PROP
                    aCONCEPTOS("PGR1").Total += VACACIONES_PROP

                    aCONCEPTOS("20A").Exento = 0
                    aCONCEPTOS("20A").Gravado = aCONCEPTOS("20A").Total - aCONCEPTOS("20A").Exento

                    ' A captured 21 in this path takes the first that applies, in this order: Cap1
                    ' days at f_pvaca percent, the computed days at Cap2 percent, or the Cap3
                    ' amount. Otherwise 21 follows the computed days, e.g. 6.8 days × 300 × 25 % =
                    ' 510.
                    If aCONCEPTOS("21").Capturado Then

                        If aCONCEPTOS("21").Cap1 <> 0 Then
                            aCONCEPTOS("21").Total = aCONCEPTOS("21").Cap1 * aTRbAJADOR.SueldoDiario * (aTRbAJADOR.f_pvaca / 100)
                            aCONCEPTOS("21").Cap2 = aTRbAJADOR.f_pvaca

                        Else
                            If aCONCEPTOS("21").Cap2 <> 0 Then
                                aCONCEPTOS("21").Total = pDiasVacaciones * aTRbAJADOR.SueldoDiario * (aCONCEPTOS("21").Cap2 / 100)
                            Else
                                If aCONCEPTOS("21").Cap3 <> 0 Then
                                    aCONCEPTOS("21").Total = aCONCEPTOS("21").Cap3
                                End If
                            End If
                        End If

                    Else

                        aCONCEPTOS("21").Cap1 = pDiasVacaciones
                        aCONCEPTOS("21").Cap2 = aTRbAJADOR.f_pvaca
                        aCONCEPTOS("21").Total = pDiasVacaciones * aTRbAJADOR.SueldoDiario * (aTRbAJADOR.f_pvaca / 100)

                    End If

                End If

            End If

            ' The split runs for any positive 21, whichever branch produced it. With an annual
            ' collection, the cap is reduced by what EX21 already accumulated this year, unless
            ' the period opens the year. Example: a GetSalarioMinimo_ value of 200 gives 3,000;
            ' with 2,600 already exempt, the cap is 400. A 510 amount is then split into 400
            ' exempt and 110 added to PGR1.
            If aCONCEPTOS("21").Total > 0 Then
                SALARIO_MINIMO = GetSalarioMinimo_(aTRbAJADOR, aPERIODO) * 15

                If Not mANUALES Is Nothing Then
                    aCONCEPTO = mANUALES("EX21")

                    If aPERIODO.IsAnioInicio Then
                        TopeExento = SALARIO_MINIMO
                    Else
                        TopeExento = SALARIO_MINIMO - aCONCEPTO.AcumuladoAnual
                    End If

                    ' The cap is floored at 0, so an annual accumulation above the yearly limit
                    ' leaves the whole amount taxable rather than producing a negative exemption.
                    If TopeExento < 0 Then TopeExento = 0

                    If TopeExento > aCONCEPTOS("21").Total Then
                        aCONCEPTOS("EX21").Total = aCONCEPTOS("21").Total
                        aCONCEPTOS("21").Exento = aCONCEPTOS("21").Total
                        aCONCEPTOS("21").Gravado = aCONCEPTOS("21").Total - aCONCEPTOS("21").Exento
                    Else
                        aCONCEPTOS("EX21").Total = TopeExento
                        aCONCEPTOS("PGR1").Total += (aCONCEPTOS("21").Total - TopeExento)
                        aCONCEPTOS("21").Exento = TopeExento
                        aCONCEPTOS("21").Gravado = aCONCEPTOS("21").Total - aCONCEPTOS("21").Exento
                    End If
                Else
                    ' Without an annual collection, the full 15-fold amount is available. An
                    ' amount equal to it is entirely exempt.
                    If aCONCEPTOS("21").Total > SALARIO_MINIMO Then
                        aCONCEPTOS("EX21").Total = SALARIO_MINIMO
                        aCONCEPTOS("PGR1").Total += (aCONCEPTOS("21").Total - SALARIO_MINIMO)
                        aCONCEPTOS("21").Exento = SALARIO_MINIMO
                        aCONCEPTOS("21").Gravado = aCONCEPTOS("21").Total - aCONCEPTOS("21").Exento
                    Else
                        aCONCEPTOS("EX21").Total = aCONCEPTOS("21").Total
                        aCONCEPTOS("21").Exento = aCONCEPTOS("21").Total
                        aCONCEPTOS("21").Gravado = aCONCEPTOS("21").Total - aCONCEPTOS("21").Exento
                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Separate routine for concept 21. A captured 21 is priced from Cap1 days at f_pvaca percent,
    ''' or with the Cap2 percentage applied to Cap1 × wage, or taken as Cap3. It is then split
    ''' against 15 times the GetSalarioMinimo_ value without any yearly accumulation. The settlement
    ''' record is read only for its key.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim aCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim aTRbAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim aPERIODO As CLS_PERIODO = mPERIODO
            Dim aCONCEPTOSa As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim SALARIO_MINIMO_EXENTO As Double
            Dim aCONCEPTO As CLS_CONCEPTO


            If aCONCEPTOS("21").Capturado Then

                If aCONCEPTOS("21").Cap1 <> 0 Then
                    aCONCEPTOS("21").Total = aCONCEPTOS("21").Cap1 * aTRbAJADOR.SueldoDiario * (aTRbAJADOR.f_pvaca / 100)
                    aCONCEPTOS("21").Cap2 = aTRbAJADOR.f_pvaca

                Else
                    If aCONCEPTOS("21").Cap2 <> 0 Then
                        aCONCEPTOS("21").Total = aCONCEPTOS("21").Cap1 * aTRbAJADOR.SueldoDiario * (aCONCEPTOS("21").Cap2 / 100)
                    Else
                        If aCONCEPTOS("21").Cap3 <> 0 Then
                            aCONCEPTOS("21").Total = aCONCEPTOS("21").Cap3
                        End If
                    End If
                End If


                ' Unlike p_20A_VacacionesProporcion, this cap ignores EX21 already exempted this
                ' year. Example: value 200 gives 3,000, so an amount of 3,500 is split into 3,000
                ' exempt and 500 added to PGR1.
                SALARIO_MINIMO_EXENTO = GetSalarioMinimo_(aTRbAJADOR, aPERIODO) * 15

                If aCONCEPTOS("21").Total > SALARIO_MINIMO_EXENTO Then
                    aCONCEPTOS("EX21").Total = SALARIO_MINIMO_EXENTO
                    aCONCEPTOS("PGR1").Total += (aCONCEPTOS("21").Total - SALARIO_MINIMO_EXENTO)
                    aCONCEPTOS("21").Exento = SALARIO_MINIMO_EXENTO
                    aCONCEPTOS("21").Gravado = aCONCEPTOS("21").Total - aCONCEPTOS("21").Exento

                Else
                    aCONCEPTOS("EX21").Total = aCONCEPTOS("21").Total
                    aCONCEPTOS("21").Exento = aCONCEPTOS("21").Total
                    aCONCEPTOS("21").Gravado = aCONCEPTOS("21").Total - aCONCEPTOS("21").Exento
                End If
            Else

                ' In this branch 21 is not captured, so the inner Capturado test is false. For
                ' non-EXTRA keys, control always goes to p_21_PRIMA_VACACIONAL_PROPORCIONAL_.
                If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then

                    If aCONCEPTOS("21").Capturado Then
                        aCONCEPTOS("21").Cap2 = aTRbAJADOR.f_pvaca
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(aTRbAJADOR, aPERIODO, aCONCEPTOS, aCONCEPTOSa)
                    Else
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(aTRbAJADOR, aPERIODO, aCONCEPTOS, aCONCEPTOSa)
                    End If

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices concept 30 from capture or, for non-EXTRA settlements, from days between 1 January
    ''' (or a later hire date) and termination, less absence days of types F, P, X and S. It then
    ''' exempts up to 30 times the GetSalarioMinimo_ value, minus what EX30 already exempted this
    ''' year. The taxable part goes to PGR2, not PGR1. mANUALES must hold EX30, because it is read
    ''' without a Nothing check.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try

            Dim Antiguedad As Integer
            Dim AntiguedadExe As Integer
            Dim AGUINALDO_PROP As Double
            Dim AGUINALDO_IMPORTE As Double
            Dim aFecha As Date
            Dim aCONCEPTO As CLS_CONCEPTO
            Dim aCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim SALARIO_MINIMO As Double
            Dim TablaAusentismos As DataTable
            Dim FiltroAusentismos As String
            Dim Rows() As DataRow
            Dim DIAS_SIN_AGUINALDO As Integer
            Dim aTRBAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            Dim aPERIODO As CLS_PERIODO = mPERIODO

            ' Captured path: Cap1 is days at the daily wage and Cap2 is a fixed amount. If both
            ' are zero, 30 is zero.
            If aCONCEPTOS("30").Capturado Then
                If aCONCEPTOS("30").Cap1 <> 0 Then
                    aCONCEPTOS("30").Total = aCONCEPTOS("30").Cap1 * aTRBAJADOR.SueldoDiario
                Else
                    If aCONCEPTOS("30").Cap2 <> 0 Then
                        aCONCEPTOS("30").Total = aCONCEPTOS("30").Cap2
                    Else
                        aCONCEPTOS("30").Total = 0
                    End If
                End If
            Else

                If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then
                    aFecha = "01/01/" & Date.Now.Year.ToString
                    If mFINIQUITO.FechaIngreso >= aFecha Then aFecha = mFINIQUITO.FechaIngreso

                    ' ********************************************************************************************
                    ' AUSENTISMOS ( SOLO JUNTA DE CONCILIACION Y ARBITRAJE )
                    ' ********************************************************************************************

                    TablaAusentismos = aTRBAJADOR.GetAusentismos
                    If Not TablaAusentismos Is Nothing Then

                        FiltroAusentismos = "(fecha_ausentismo>=#" & Format(aFecha, "MM/dd/yyyy") & _
                                    "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#)" & _
                                            " AND (tipo_ausentismo IN ('F','P','X','S'))"

                        Rows = TablaAusentismos.Select(FiltroAusentismos)
                        DIAS_SIN_AGUINALDO = Rows.Length

                    End If


                    ' The day count is inclusive, and a positive Dias_AntiguedadVig replaces it
                    ' before absences are removed. Example: 146 days with 2 absences leaves 144.
                    Antiguedad = DateDiff(DateInterval.Day, aFecha, mFINIQUITO.FechaBaja) + 1
                    If aTRBAJADOR.Dias_AntiguedadVig > 0 Then
                        Antiguedad = aTRBAJADOR.Dias_AntiguedadVig
                    End If

                    Antiguedad -= DIAS_SIN_AGUINALDO

                    ' Days accrue at the yearly entitlement divided by 365, and Cap1 records the
                    ' resulting days. Example: entitlement 15 over 146 days gives 6 days, which at
                    ' wage 300 is 1,800.
                    AGUINALDO_PROP = aTRBAJADOR.PrestacionAguinaldo / 365
                    AntiguedadExe = Antiguedad

                    AGUINALDO_IMPORTE = AGUINALDO_PROP * AntiguedadExe * aTRBAJADOR.SueldoDiario

                    aCONCEPTOS("30").Cap1 = AGUINALDO_PROP * AntiguedadExe
                    aCONCEPTOS("30").Total = (AGUINALDO_IMPORTE)
                End If

            End If

            ' The exempt cap is 30 times the GetSalarioMinimo_ value minus EX30's annual
            ' accumulation, floored at 0. Example: value 200 gives 6,000; with 5,000 already
            ' exempt, the cap is 1,000. An amount of 1,800 therefore splits into 1,000 exempt and
            ' 800 added to PGR2.
            SALARIO_MINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

            SALARIO_MINIMO = SALARIO_MINIMO - mANUALES("EX30").AcumuladoAnual
            SALARIO_MINIMO = IIf(SALARIO_MINIMO < 0, 0, SALARIO_MINIMO)

            If aCONCEPTOS("30").Total > SALARIO_MINIMO Then
                aCONCEPTOS("EX30").Total = SALARIO_MINIMO
                aCONCEPTOS("PGR2").Total += (aCONCEPTOS("30").Total - aCONCEPTOS("EX30").Total)
                aCONCEPTOS("30").Exento = SALARIO_MINIMO
                aCONCEPTOS("30").Gravado = aCONCEPTOS("30").Total - aCONCEPTOS("30").Exento
            Else
                ' When the amount fits under the cap, Total − EX30 is 0, so PGR2 does not change
                ' here.
                aCONCEPTOS("EX30").Total = aCONCEPTOS("30").Total
                aCONCEPTOS("PGR2").Total += (aCONCEPTOS("30").Total - aCONCEPTOS("EX30").Total)
                aCONCEPTOS("30").Exento = aCONCEPTOS("30").Total
                aCONCEPTOS("30").Gravado = aCONCEPTOS("30").Total - aCONCEPTOS("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 32 either from capture or from the settlement record. From capture, the first
    ''' non-zero value wins: Cap1 days at the daily wage, then Cap2, then Cap3. From the record, the
    ''' order is AntiguedadMonto as an amount, then IndemnizacionMeses at 30 days each, then
    ''' IndeminizacionDias, then AntiguedadDias. For key F05 (digital settlements, per the code's
    ''' own note) the capture branch is skipped and Cap3 is the daily rate. No exempt split happens
    ''' here; c_EXENTOS_INDEMNIZACION_ does that later.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try

            With mCONCEPTOS("32")
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' In a single-line If, every statement after Then runs only when the condition
                    ' holds. So the first non-zero capture sets Total and leaves the function, and
                    ' the closing .Total = 0 runs only when all three are zero.
                    If .Cap1 <> 0 Then .Total = .Cap1 * mTRABAJADOR.SueldoDiario : Exit Function
                    If .Cap2 <> 0 Then .Total = .Cap2 : Exit Function
                    If .Cap3 <> 0 Then .Total = .Cap3 : Exit Function
                    .Total = 0
                Else
                    ' Reached when 32 is not captured or the key is F05. When all four record
                    ' fields are zero, Cap1 and Total keep their entry values.
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Cap1 is worked back from the amount as days. Example: 27,000 at wage
                            ' 300 gives 90 days, the same as IndemnizacionMeses = 3, i.e. 3 × 30
                            ' days.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        Else
                            If mFINIQUITO.IndemnizacionMeses <> 0 Then
                                .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                                .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                            Else
                                If mFINIQUITO.IndeminizacionDias <> 0 Then
                                    .Cap1 = mFINIQUITO.IndeminizacionDias
                                    .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                                Else
                                    If mFINIQUITO.AntiguedadDias <> 0 Then
                                        .Cap1 = mFINIQUITO.AntiguedadDias
                                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' finiquitos digitales
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Same priority as above, with Cap3 as the daily rate. Cap3 must be
                            ' non-zero for the amount-to-days division to give a finite Cap1.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        Else
                            If mFINIQUITO.IndemnizacionMeses <> 0 Then
                                .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                                .Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3
                            Else
                                If mFINIQUITO.IndeminizacionDias <> 0 Then
                                    .Cap1 = mFINIQUITO.IndeminizacionDias
                                    .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                                Else
                                    If mFINIQUITO.AntiguedadDias <> 0 Then
                                        .Cap1 = mFINIQUITO.AntiguedadDias
                                        .Total = mFINIQUITO.AntiguedadDias * .Cap3
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 32A. A captured Cap1 or Cap2 is taken directly as a money amount. Otherwise, days
    ''' are AntiguedadDias per year times years of service, priced at the daily wage. The whole
    ''' amount goes to PGR3 as taxable. c_EXENTOS_INDEMNIZACION_ later reassigns Exento and Gravado
    ''' but does not touch PGR3.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        '32A GRATIF. RETIRO
        Try
            Dim aCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim SALARIO_MINIMO As Double


            SALARIO_MINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            If mCONCEPTOS("32A").Capturado Then

                If mCONCEPTOS("32A").Cap1 <> 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap1
                Else
                    If mCONCEPTOS("32A").Cap2 <> 0 Then
                        mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                    Else
                        mCONCEPTOS("32A").Total = 0
                    End If
                End If
            Else

                ' Dividing by 365 and then multiplying by Antiguedad × 365 cancels to
                ' AntiguedadDias × Antiguedad. Example: 20 days per year over 3.5 years gives 70
                ' days, which at wage 300 is 21,000.
                mCONCEPTOS("32A").Cap1 = mFINIQUITO.AntiguedadDias / 365 * (mTRABAJADOR.Antiguedad * 365)
                mCONCEPTOS("32A").Total = (mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365)) * (mTRABAJADOR.Antiguedad * 365)

            End If

            ' This runs whether or not 32A was captured, and it adds to PGR3 rather than assigning
            ' it.
            aCONCEPTOS("PGR3").Total += aCONCEPTOS("32A").Total

            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 32B is set only from capture, with Cap1 or Cap2 as the amount. When not captured,
    ''' its existing total is left as is but is still added to PGR2 and marked fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '32B
        Try
            Dim aCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS("32B").Capturado Then
                If mCONCEPTOS("32B").Cap1 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                Else
                    If mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If
                End If
            End If


            aCONCEPTOS("PGR2").Total += aCONCEPTOS("32B").Total

            mCONCEPTOS("32B").Exento = 0
            mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento


        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 33 uses a daily base capped at twice the GetSalarioMinimo_ value. Captured: Cap1
    ''' days at that base, or Cap2 as an amount. Otherwise it is computed only when Antiguedad is at
    ''' least 15, as base × PrimaAntiguedad × Antiguedad, with PrimaAntiguedad recorded in Cap1.
    ''' Below 15, a non-captured 33 keeps its entry values. Nothing is added to a PGR accumulator
    ''' here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim TOPE_PRIMA As Double
            TOPE_PRIMA = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)


            If mCONCEPTOS("33").Capturado Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    ' The capped base also applies to captured days. Example: value 200 caps the
                    ' base at 400, so Cap1 = 10 with wage 500 gives 4,000.
                    If mTRABAJADOR.SueldoDiario > (TOPE_PRIMA * 2) Then
                        mCONCEPTOS("33").Total = (mCONCEPTOS("33").Cap1 * (TOPE_PRIMA * 2))
                    Else
                        mCONCEPTOS("33").Total = (mCONCEPTOS("33").Cap1 * (mTRABAJADOR.SueldoDiario))
                    End If
                Else
                    If mCONCEPTOS("33").Cap2 <> 0 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                    Else
                        mCONCEPTOS("33").Total = 0
                    End If
                End If
            Else
                If mTRABAJADOR.Antiguedad >= 15 Then
                    ' Example: value 200 caps the base at 400. A wage of 500 uses 400, so
                    ' PrimaAntiguedad 12 and Antiguedad 16 give 400 × 12 × 16 = 76,800. A wage of
                    ' 350 would use 350.
                    If mTRABAJADOR.SueldoDiario > (TOPE_PRIMA * 2) Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = ((TOPE_PRIMA * 2) * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 44 is fully exempt and mirrored into EX44. Captured: the first non-zero of Cap1,
    ''' Cap2 and Cap3, otherwise 0. Not captured: the saldo under key 54 plus concept 42's current
    ''' total. Example: saldo 5,000 and 42 = 200 give 5,200 in 44.Total, 44.Exento and EX44.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '44
        Try

            With mCONCEPTOS("44")
                If .Capturado Then
                    ' GoTo 20 skips the reset to 0 but still reaches the shared exempt assignment.
                    ' The labelled line belongs to the captured branch only.
                    If .Cap1 <> 0 Then .Total = .Cap1 : GoTo 20
                    If .Cap2 <> 0 Then .Total = .Cap2 : GoTo 20
                    If .Cap3 <> 0 Then .Total = .Cap3 : GoTo 20
                    .Total = 0
20:                 .Exento = .Total
                    mCONCEPTOS("EX44").Total = .Exento
                Else
                    ' Without a 54 saldo, Total and Exento are not reset. Concept 42 is added to
                    ' whatever they already hold.
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total = .Exento
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_44_LiquidacionFondoAhorroTrabajador for concept 44A, using saldo key 54A.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '44A
        Try

            With mCONCEPTOS("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then .Total = .Cap1 : GoTo 20
                    If .Cap2 <> 0 Then .Total = .Cap2 : GoTo 20
                    If .Cap3 <> 0 Then .Total = .Cap3 : GoTo 20
                    .Total = 0
20:                 .Exento = .Total
                    mCONCEPTOS("EX44").Total = .Exento
                Else
                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    ' The non-captured branch adds to EX44 instead of assigning it. With p_44 run
                    ' first, as ProcesarCalculoFiniquito does, EX44 then holds both amounts, e.g.
                    ' 5,200 + 5,200 = 10,400. The captured branch assigns EX44 instead.
                    mCONCEPTOS("EX44").Total += .Exento
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices concept 45 as daily wage × days (DVIG + DVAC) × a percentage, or takes Cap1 when
    ''' captured. The percentage is ValesDespensaSp when the worker type starts with S, otherwise
    ''' ValesDespensaCp. The amount is capped at 30 times the GetSalarioMinimo_ value rounded to a
    ''' whole number, then rounded itself. The exempt part is written to EX49, EXEN and 49's Exento,
    ''' and the remainder is added to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
        Try

            Dim aPERIODO As CLS_PERIODO = mPERIODO
            Dim aCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim aTRbAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim aDiasTrabajados As Integer
            Dim aDiasTrabajadosNomina As Integer
            Dim SalarioMinimo As Double
            Dim SalarioMinimoMinimorum As Double
            Dim PorcentajeValesDespensa As Double
            Dim ValesDespensa As Double
            Dim SuperaTope As Double
            Dim AuxDoble As Double

            ' The sum is stored in an Integer, so fractional days from p_20A_VacacionesProporcion
            ' are rounded by the conversion, with halves going to the even number. Example: 12 +
            ' 6.8 = 18.8 becomes 19.
            aDiasTrabajados = aCONCEPTOS("DVIG").Total + aCONCEPTOS("DVAC").Total
            SalarioMinimo = GetSalarioMinimo_(aTRbAJADOR, aPERIODO) 'DIARIO
            ' The cap is rounded to whole units. Example: a value of 207.44 gives 6,223.2, which
            ' becomes 6,223.
            SalarioMinimoMinimorum = SalarioMinimo * 30
            SalarioMinimoMinimorum = Math.Round(SalarioMinimoMinimorum, 0)

            AuxDoble = 0
            aCONCEPTOS("45").Total = 0
            If aCONCEPTOS("45").Capturado Then
                AuxDoble = aCONCEPTOS("45").Cap1
            Else

                ' Example: wage 300, 15 days and a percentage of 0.1 give 450. The percentage is
                ' applied as a plain factor, not divided by 100.
                If Mid(aTRbAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    PorcentajeValesDespensa = gPARAMS02.ValesDespensaSp
                    AuxDoble = (aTRbAJADOR.SueldoDiario * aDiasTrabajados * PorcentajeValesDespensa)
                Else
                    PorcentajeValesDespensa = gPARAMS02.ValesDespensaCp
                    AuxDoble = (aTRbAJADOR.SueldoDiario * aDiasTrabajados * PorcentajeValesDespensa)
                End If

            End If

                    ' The cap applies to captured and computed amounts alike. Rounding sends
                    ' halves down: 450.5 becomes 450 and 450.51 becomes 451.
                    If AuxDoble > SalarioMinimoMinimorum Then AuxDoble = SalarioMinimoMinimorum
                    If AuxDoble - Decimal.Truncate(AuxDoble) > 0.5 Then
                        AuxDoble = Decimal.Truncate(AuxDoble) + 1
                    Else
                        AuxDoble = Decimal.Truncate(AuxDoble)
                    End If

            aCONCEPTOS("45").Total = AuxDoble

            ' AuxDoble is already capped, so SuperaTope always equals Total here. The whole amount
            ' is therefore recorded as exempt, and the PGR1 addition below comes to 0.
            SuperaTope = IIf(aCONCEPTOS("45").Total <= SalarioMinimoMinimorum, aCONCEPTOS("45").Total, SalarioMinimoMinimorum)

            aCONCEPTOS("EX49").Total = SuperaTope
            aCONCEPTOS("EXEN").Total += aCONCEPTOS("EX49").Total

            aCONCEPTOS("PGR1").Total += (aCONCEPTOS("45").Total - aCONCEPTOS("EX49").Total)

            aCONCEPTOS("49").Exento = SuperaTope
            aCONCEPTOS("49").Gravado = aCONCEPTOS("49").Total - aCONCEPTOS("49").Exento


        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 49Y is the first non-zero capture (otherwise 0) or, when not captured, the saldo
    ''' under key 64 if it exists. No exempt or taxable split is made and no accumulator changes.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '49Y
        Try
            With mCONCEPTOS("49Y")
                Dim as_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If .Capturado Then
                    If .Cap1 <> 0 Then .Total = .Cap1 : GoTo 20
                    If .Cap2 <> 0 Then .Total = .Cap2 : GoTo 20
                    If .Cap3 <> 0 Then .Total = .Cap3 : GoTo 20
                    .Total = 0
20:
                Else
                    If Not mSALDOS("64") Is Nothing Then .Total = mSALDOS("64").Saldo
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 49Z is set only from capture. When it is not captured, it is left as it was on
    ''' entry.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '49Z
        Try

            With mCONCEPTOS("49Z")
                Dim as_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If .Capturado Then
                    If .Cap1 <> 0 Then .Total = .Cap1 : GoTo 20
                    If .Cap2 <> 0 Then .Total = .Cap2 : GoTo 20
                    If .Cap3 <> 0 Then .Total = .Cap3 : GoTo 20
                    .Total = 0
20:
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds a taxable base from PGR1. At month end it is the month's accumulated PGR1 plus the
    ''' current one; otherwise the current PGR1 is projected from days worked to DiasProyecta days.
    ''' It then looks up a bracket row for that base and prorates the result back to the days worked
    ''' as IMP1. CRED is the CuotaFija of the GetTablaImpuestos115 row, prorated the same way, and
    ''' SUBS is zeroed. IMP1 − CRED goes to 51 when positive, otherwise as a negative number to 51A,
    ''' and Cap values override each step.
    ''' </summary>
    Public Overridable Function d_51_ISPT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'MASTER
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim aCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim aPERIODO As CLS_PERIODO = mPERIODO
            Dim aANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim Factor As Double

            Dim LIMITE_INFERIOR_ISPT As Double
            Dim CUOTA_FIJA As Double
            Dim TASA_EXCEDENTE As Double
            Dim ISR_GRAVABLE As Double
            Dim ISR_NO_GRAVABLE As Double
            Dim ISR_CALCULADO As Double
            Dim aTABLA As CLS_TABLAS_IMPUESTOS
            Dim aTABLA13 As CLS_TABLAS_IMPUESTOS
            Dim aTABLA14 As CLS_TABLAS_IMPUESTOS
            Dim aTABLA15 As CLS_TABLAS_IMPUESTOS

            Dim DiasMesCalendario As Integer
            Dim DiasTrabajados As Double
            Dim DiasTrabajadosAcum As Double
            Dim DiasTrabajadosTotal As Double
            Dim DiasProyecta As Double
            Dim PercenGravadas As Double
            Dim PercenGravadasProyec As Double


            DiasProyecta = gPARAMS02.DiasProyecta
            ' The days include DPEND, so pending days from p_05_DiasPendientesFIN widen both the
            ' projection and the proration.
            DiasTrabajados = aCONCEPTOS("DVIG").Total + aCONCEPTOS("DVAC").Total + aCONCEPTOS("DPEND").Total
            DiasTrabajadosAcum = aANUALES("DVIG").AcumuladoMensual + aANUALES("DVAC").AcumuladoMensual + aANUALES("DPEND").AcumuladoMensual
            DiasTrabajadosTotal = DiasTrabajados + DiasTrabajadosAcum

            ' 1SE OBTIENE LA PIP POR LOS DIAS TRABAJADOS
            If cPERIODO.IsMesFin Then

                PercenGravadas = aANUALES("PGR1").AcumuladoMensual + cCONCEPTOS("PGR1").Total

            Else
                ' With no days worked the base is 0, which avoids dividing by zero.
                If DiasTrabajados > 0 Then
                    PercenGravadas = (cCONCEPTOS("PGR1").Total / DiasTrabajados) * DiasProyecta
                Else
                    PercenGravadas = 0
                End If

            End If

            ' PGR1 overrides do not check Capturado. The first non-zero of Cap1, Cap2 and Cap3
            ' replaces PGR1's total and the projected base, even at month end.
            If aCONCEPTOS("PGR1").Cap1 <> 0 Then
                aCONCEPTOS("PGR1").Total = aCONCEPTOS("PGR1").Cap1
                PercenGravadas = If(DiasTrabajados > 0, (aCONCEPTOS("PGR1").Total / DiasTrabajados) * DiasProyecta, 0)

            Else

                If aCONCEPTOS("PGR1").Cap2 <> 0 Then
                    aCONCEPTOS("PGR1").Total = aCONCEPTOS("PGR1").Cap2
                    PercenGravadas = If(DiasTrabajados > 0, (aCONCEPTOS("PGR1").Total / DiasTrabajados) * DiasProyecta, 0)

                Else
                    If aCONCEPTOS("PGR1").Cap3 <> 0 Then
                        aCONCEPTOS("PGR1").Total = aCONCEPTOS("PGR1").Cap3
                        PercenGravadas = If(DiasTrabajados > 0, (aCONCEPTOS("PGR1").Total / DiasTrabajados) * DiasProyecta, 0)

                    End If
                End If
            End If

            ' aTABLA supplies the bracket row and aTABLA14 the credit amount, both chosen by the
            ' same base.
            aTABLA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PercenGravadas)
            aTABLA13 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PercenGravadas)
            aTABLA14 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PercenGravadas)

            LIMITE_INFERIOR_ISPT = aTABLA.LimiteInferior
            CUOTA_FIJA = aTABLA.CuotaFija
            TASA_EXCEDENTE = aTABLA.Excedente / 100

            ' Bracket formula: (base − lower limit) × excess rate + fixed fee. Example: PGR1 3,000
            ' over 15 days with DiasProyecta 30.4 projects to 6,080. With lower limit 5,000, rate
            ' 10 % and fee 300, the result is 408, and IMP1 = 408 / 30.4 × 15 ≈ 201.32.
            ISR_GRAVABLE = ((PercenGravadas - LIMITE_INFERIOR_ISPT) * TASA_EXCEDENTE) + CUOTA_FIJA

            aCONCEPTOS("IMP1").Total = (ISR_GRAVABLE / DiasProyecta) * DiasTrabajados
            If aCONCEPTOS("IMP1").Capturado Then
                If aCONCEPTOS("IMP1").Cap1 <> 0 Then
                    aCONCEPTOS("IMP1").Total = aCONCEPTOS("IMP1").Cap1

                Else
                    If aCONCEPTOS("IMP1").Cap2 <> 0 Then
                        aCONCEPTOS("IMP1").Total = aCONCEPTOS("IMP1").Cap2
                    Else
                        If aCONCEPTOS("IMP1").Cap3 <> 0 Then
                            aCONCEPTOS("IMP1").Total = aCONCEPTOS("IMP1").Cap3
                        End If
                    End If
                End If
            End If

            aCONCEPTOS("SUBS").Total = 0

            ISR_NO_GRAVABLE = aTABLA14.CuotaFija
            aCONCEPTOS("CRED").Total = (ISR_NO_GRAVABLE / DiasProyecta) * DiasTrabajados

            ' As with PGR1, the CRED overrides apply on any non-zero Cap field without checking
            ' Capturado.
            If aCONCEPTOS("CRED").Cap1 <> 0 Then
                aCONCEPTOS("CRED").Total = aCONCEPTOS("CRED").Cap1

            Else
                If aCONCEPTOS("CRED").Cap2 <> 0 Then
                    aCONCEPTOS("CRED").Total = aCONCEPTOS("CRED").Cap2
                Else
                    If aCONCEPTOS("CRED").Cap3 <> 0 Then
                        aCONCEPTOS("CRED").Total = aCONCEPTOS("CRED").Cap3
                    End If
                End If
            End If

            ' *********************************************************************************
            ISR_CALCULADO = aCONCEPTOS("IMP1").Total - (aCONCEPTOS("SUBS").Total + aCONCEPTOS("CRED").Total)

            ' Example: IMP1 201.32 with CRED 150 gives 51 = 51.32. With CRED 250 instead, 51A =
            ' −48.68. A result of exactly 0 leaves both at 0.
            If ISR_CALCULADO > 0 Then
                aCONCEPTOS("51").Total = ISR_CALCULADO
                aCONCEPTOS("51A").Total = 0
            Else
                aCONCEPTOS("51").Total = 0
                aCONCEPTOS("51A").Total = ISR_CALCULADO
            End If

            If aCONCEPTOS("51").Capturado Then
                If aCONCEPTOS("51").Cap1 <> 0 Then
                    aCONCEPTOS("51").Total = aCONCEPTOS("51").Cap1
                Else
                    If aCONCEPTOS("51").Cap2 <> 0 Then
                        aCONCEPTOS("51").Total = aCONCEPTOS("51").Cap2
                    Else
                        If aCONCEPTOS("51").Cap3 <> 0 Then
                            aCONCEPTOS("51").Total = aCONCEPTOS("51").Cap3
                        End If
                    End If
                End If
            End If

            ' 51A's overrides need no capture flag, so any stored Cap value replaces the computed
            ' negative balance.
            If aCONCEPTOS("51A").Cap1 <> 0 Then
                aCONCEPTOS("51A").Total = aCONCEPTOS("51A").Cap1
            Else
                If aCONCEPTOS("51A").Cap2 <> 0 Then
                    aCONCEPTOS("51A").Total = aCONCEPTOS("51A").Cap2
                Else
                    If aCONCEPTOS("51A").Cap3 <> 0 Then
                        aCONCEPTOS("51A").Total = aCONCEPTOS("51A").Cap3
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_FIN_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Monthly variant, and the one ProcesarCalculoFiniquito calls. The base is the current PGR1
    ''' plus PGR1 already accumulated in the month, or PGR1.Cap1 alone when PGR1 is captured. The
    ''' bracket result and the GetTablaImpuestos115 CuotaFija are reduced by IMP1 and CRED already
    ''' accumulated in the month, and the difference decides between 51 and 51A. A credit larger
    ''' than the tax is cut down to the tax. Captured values are applied again at the end, because
    ''' that clipping step can overwrite CRED.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'MASTER
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim aCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim aPERIODO As CLS_PERIODO = mPERIODO
            Dim aANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim LIMITE_INFERIOR_ISPT As Double
            Dim CUOTA_FIJA As Double
            Dim CREDITO_FIJO As Double
            Dim TASA_EXCEDENTE As Double
            Dim ISR_GRAVABLE As Double
            Dim ISR_CALCULADO As Double
            Dim aTABLA As CLS_TABLAS_IMPUESTOS
            Dim aTABLA13 As CLS_TABLAS_IMPUESTOS
            Dim aTABLA14 As CLS_TABLAS_IMPUESTOS
            Dim PercenGravadas As Double
            Dim SECUENCIAS_RESTANTE As Integer

            'PROYECTA ISR Y SUBSIDIO EN MES DESDE EL INICIO DE MES
            SECUENCIAS_RESTANTE = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
            If SECUENCIAS_RESTANTE <= 0 Then SECUENCIAS_RESTANTE = 1

            ' A captured PGR1 replaces both the current total and the month's accumulation; it is
            ' not added to earlier periods.
            If cCONCEPTOS("PGR1").Capturado Then
                cCONCEPTOS("PGR1").Total = cCONCEPTOS("PGR1").Cap1
                PercenGravadas = cCONCEPTOS("PGR1").Total
            Else
                PercenGravadas = cCONCEPTOS("PGR1").Total + aANUALES("PGR1").AcumuladoMensual
            End If

            '2 SE OBTIENE DATOS DE LA TABLA ISPT MENSUAL
            aTABLA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PercenGravadas)
            aTABLA13 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PercenGravadas)
            aTABLA14 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PercenGravadas)

            '3 SE OBTIENE EL ISR Y SUBSIDIO AL EMPLEO PROYECTADO PARA EL ESTE MES
            '3.1 PRIMERO SI ES FIN DE MES CALCULA Y GUARDA ISR
            If cCONCEPTOS("IMP1").Capturado Then
                cCONCEPTOS("IMP1").Total = cCONCEPTOS("IMP1").Cap1

            Else
                LIMITE_INFERIOR_ISPT = aTABLA.LimiteInferior
                CUOTA_FIJA = aTABLA.CuotaFija
                TASA_EXCEDENTE = aTABLA.Excedente / 100

                ISR_GRAVABLE = ((PercenGravadas - LIMITE_INFERIOR_ISPT) * TASA_EXCEDENTE) + CUOTA_FIJA
                ' Only the part of the month's amount not already charged in earlier periods is
                ' assigned. Example: a bracket result of 900 with 600 accumulated gives IMP1 =
                ' 300.
                cCONCEPTOS("IMP1").Total = ISR_GRAVABLE - aANUALES("IMP1").AcumuladoMensual

            End If


            '3.2 PRIMERO SI ES FIN DE MES CALCULA Y GUARDA SUBS
            If cCONCEPTOS("CRED").Capturado Then
                cCONCEPTOS("CRED").Total = cCONCEPTOS("CRED").Cap1
            Else
                CREDITO_FIJO = aTABLA14.CuotaFija
                ' Example: table credit 400 with 250 already accumulated gives CRED = 150, so 300
                ' − 150 = 150 goes to 51.
                cCONCEPTOS("CRED").Total = CREDITO_FIJO - aANUALES("CRED").AcumuladoMensual
            End If

            ' SUBS does not enter this difference, unlike in d_51_ISPT_FIN_.
            ISR_CALCULADO = cCONCEPTOS("IMP1").Total - cCONCEPTOS("CRED").Total

            ' *********************************************************************************
            If ISR_CALCULADO > 0 Then
                cCONCEPTOS("51").Total = ISR_CALCULADO
                cCONCEPTOS("51A").Total = 0
            Else
                cCONCEPTOS("51").Total = 0
                cCONCEPTOS("51A").Total = ISR_CALCULADO
            End If

            ' A negative result is cleared by lowering CRED to IMP1, so the net is zero. Example:
            ' IMP1 150 and CRED 200 give −50 in 51A; after this step 51 = 0, 51A = 0 and CRED =
            ' 150.
            If cCONCEPTOS("51A").Total <> 0 Then
                cCONCEPTOS("51").Total = 0
                cCONCEPTOS("51A").Total = 0
                cCONCEPTOS("CRED").Total = cCONCEPTOS("IMP1").Total
            End If


            ' Captured 51 and 51A override the computed split and zero the other side. If both are
            ' captured, 51A is applied last and 51 ends at 0.
            If cCONCEPTOS("51").Capturado Then
                cCONCEPTOS("51").Total = cCONCEPTOS("51").Cap1
                cCONCEPTOS("51A").Total = 0
            End If

            If cCONCEPTOS("51A").Capturado Then
                cCONCEPTOS("51A").Total = cCONCEPTOS("51A").Cap1
                cCONCEPTOS("51").Total = 0
            End If

            ' IMP1 was already set from Cap1 above. CRED has to be applied again because the
            ' clipping step may have replaced it with IMP1.
            If cCONCEPTOS("IMP1").Capturado Then
                cCONCEPTOS("IMP1").Total = cCONCEPTOS("IMP1").Cap1
            End If

            If cCONCEPTOS("CRED").Capturado Then
                cCONCEPTOS("CRED").Total = cCONCEPTOS("CRED").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 53 equals concept 45's total unless captured. It must run after
    ''' p_45_ValesDespensa_FIN, which ProcesarCalculoFiniquito calls earlier in its sequence.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim aCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If aCONCEPTOS("53").Capturado Then
                aCONCEPTOS("53").Total = aCONCEPTOS("53").Cap1
            Else

                aCONCEPTOS("53").Total = aCONCEPTOS("45").Total

            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 54B is the first non-zero capture, otherwise 0. When not captured and saldo 54
    ''' exists, it is saldo 54 plus saldo 54A (0 if absent) plus twice concept 42's total, minus 54B
    ''' already paid this year. Without saldo 54, the non-captured total is left unchanged.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
   ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '54B
        Try
            Dim ImporteAnualExentoPagado As Double
            ImporteAnualExentoPagado = mANUALES("54B").AcumuladoAnual

            With mCONCEPTOS("54B")
                Dim aCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If .Capturado Then
                    If .Cap1 <> 0 Then .Total = .Cap1 : GoTo 20
                    If .Cap2 <> 0 Then .Total = .Cap2 : GoTo 20
                    If .Cap3 <> 0 Then .Total = .Cap3 : GoTo 20
                    .Total = 0
20:
                Else
                    If Not mSALDOS("54") Is Nothing Then
                        ' Example: 5,000 + 5,000 + 2 × 200 − 1,000 = 9,400. Concept 42 counts
                        ' twice, consistent with p_44 and p_44A each adding it once.
                        .Total = mSALDOS("54").Saldo + If(mSALDOS("54A") Is Nothing, 0, mSALDOS("54A").Saldo) + (aCONCEPTOS("42").Total * 2) - ImporteAnualExentoPagado
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim aCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim aTRbAJADOR As CLS_TRABAJADORc = mTRABAJADOR


            Dim dInicial As Date
            Dim dFinal As Date
            Dim Faltas As Integer
            Dim diasENSeptimo As Integer
            Dim RowsTemp() As DataRow

            Dim aPERIODO As CLS_PERIODO = mPERIODO
            Faltas = 0
            diasENSeptimo = 0


            If aCONCEPTOS("DINCAP").Capturado Then
                aCONCEPTOS("DINCAP").Total = aCONCEPTOS("DINCAP").Cap1
            Else

                ' With PagoVigencia set to anything other than NO, a non-captured DINCAP keeps its
                ' entry values.
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        dInicial = aPERIODO.FechaCorteInicial
                        dFinal = aPERIODO.FechaCorteFinal
                    Else
                        dInicial = aPERIODO.FechaInicial
                        dFinal = aPERIODO.FechaFinal
                    End If

                    ' If the worker's last movement date falls inside the window, counting starts
                    ' there, so days before that movement are excluded.
                    If aTRbAJADOR.FechaUltimoMov >= dInicial And aTRbAJADOR.FechaUltimoMov <= dFinal Then dInicial = aTRbAJADOR.FechaUltimoMov

                    ' The worker key and the date range are embedded into the Select filter text,
                    ' and each returned row counts as one day.
                    RowsTemp = gdtFALTAS.Select("(cve146='" & aTRbAJADOR.Clave.Trim & _
                                                     "') and (fha194>='" & Format(dInicial, "dd/MM/yyyy") & _
                                                          "' and fha194<='" & Format(dFinal, "dd/MM/yyyy") & "') and (tipo ='I')")
                    Faltas = RowsTemp.Length

                    ' In a period whose category starts with S, six or more days become 7.
                    ' Example: 6 rows give 7, while 5 rows stay 5.
                    If Mid(aPERIODO.Categoria.Trim, 1, 1) = "S" And Faltas >= 6 Then
                        Faltas = 7
                    End If

                    aCONCEPTOS("DINCAP").Cap1 = Faltas
                    aCONCEPTOS("DINCAP").Total = Faltas

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' DVIG is days worked minus DVAC, so DVAC must already be set. DVIG takes Cap1 directly
    ''' whenever it is captured or Cap1 is non-zero. With PagoConfianza on, a non-SA worker at month
    ''' end is limited to 15 days when the period has at least 15 days and DiasTrabajados exceeds
    ''' 15. Example: 16 days worked in a 16-day month-end period with DVAC 3 gives 15 − 3 = 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim aDIASInca As Integer = 0
            Dim aPERIODO As CLS_PERIODO = mPERIODO
            Dim aTRbAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim aCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Either condition is enough, so a stored non-zero Cap1 takes effect even without the
            ' capture flag.
            If aCONCEPTOS("DVIG").Cap1 <> 0 Or aCONCEPTOS("DVIG").Capturado Then
                aCONCEPTOS("DVIG").Total = aCONCEPTOS("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then

                    'PARA LOS DIAS TRABAJADOS (BTS 2228)
                    If aTRbAJADOR.TipoTrabajador.Trim <> "SA" And aPERIODO.IsMesFin Then
                        ' Both conditions are needed. A 15-day period with exactly 15 days worked
                        ' uses DiasTrabajados, which gives the same 15.
                        If aPERIODO.Dias >= 15 And aTRbAJADOR.DiasTrabajados > 15 Then
                            aCONCEPTOS("DVIG").Total = 15 - aCONCEPTOS("DVAC").Total
                        Else
                            aCONCEPTOS("DVIG").Total = aTRbAJADOR.DiasTrabajados - aCONCEPTOS("DVAC").Total
                        End If
                    Else
                        aCONCEPTOS("DVIG").Total = aTRbAJADOR.DiasTrabajados - aCONCEPTOS("DVAC").Total
                    End If
                Else
                    aCONCEPTOS("DVIG").Total = aTRbAJADOR.DiasTrabajados - aCONCEPTOS("DVAC").Total
                End If
            End If

            ' The floor keeps DVIG from going negative when DVAC exceeds the days worked.
            If aCONCEPTOS("DVIG").Total < 0 Then aCONCEPTOS("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE between the period's cut-off dates, stores
    ''' the count in DAUS and subtracts it from DVIG, floored at 0. DVIG must be set before this
    ''' runs. Example: DVIG 15 with 3 absences leaves 12.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim aTRbAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim aCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim aPERIODO As CLS_PERIODO = mPERIODO
            Dim mesActual As Integer
            Dim mesFinAnterior As Integer
            Dim añoAnt As Integer
            Dim fechaFinAnterior As Date
            Dim fechaFinInicial As Date
            Dim Rows() As DataRow
            Dim strSQL As String
            Dim tmp As DataTable
            Dim zFaltas As Integer

            ' When the cut-off ends in January, the previous month becomes 12 of the prior year.
            mesActual = CInt(aPERIODO.FechaCorteFinal.Month.ToString) - 1
            añoAnt = aPERIODO.FechaCorteFinal.Year.ToString

            If mesActual <= 0 Then
                mesActual = 12
                añoAnt -= 1
            End If
            fechaFinInicial = CDate("23/" & mesActual & "/" & añoAnt)
            fechaFinAnterior = CDate("22/" & aPERIODO.FechaCorteFinal.Month.ToString & "/" & aPERIODO.FechaCorteFinal.Year.ToString)

            tmp = aTRbAJADOR.GetAusentismos
            ' Without an absence table, zFaltas keeps its default of 0, so DAUS is 0 and DVIG is
            ' unchanged.
            If Not tmp Is Nothing Then

                strSQL = "(fecha_ausentismo>=#" & Format(aPERIODO.FechaCorteInicial, "MM/dd/yyyy") & _
                                 "#) AND (fecha_ausentismo<=#" & Format(aPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#)" & _
                                            " AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                'Filtrando ausentismos para solo cortes normales y pagar anual
                Rows = tmp.Select(strSQL)
                zFaltas = Rows.Length

            End If

            aCONCEPTOS("DAUS").Total = 0
            aCONCEPTOS("DAUS").Total = zFaltas

            ' DVIG is reduced in place, so running this twice subtracts the absences twice.
            aCONCEPTOS("DVIG").Total -= aCONCEPTOS("DAUS").Total
            If aCONCEPTOS("DVIG").Total < 0 Then aCONCEPTOS("DVIG").Total = 0


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' TOTA is set to PERC − DEDU rounded to a whole number. The rounding difference moves into
    ''' REDO and DEDU, so PERC − DEDU equals TOTA afterwards.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            Dim aCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Entero As Double
            Dim Decimales As Double

            aCONCEPTOS("TOTA").Total = (aCONCEPTOS("PERC").Total - aCONCEPTOS("DEDU").Total)

            ' Math.Round rounds halves to the even number by default. Example: 1,234.56 gives
            ' 1,235 with REDO −0.44, and 1,234.50 gives 1,234 with REDO 0.50.
            Entero = Math.Round(aCONCEPTOS("TOTA").Total, 0)
            Decimales = aCONCEPTOS("TOTA").Total - Entero
            Decimales = Math.Round(Decimales, 2)

            aCONCEPTOS("REDO").Total = Decimales
            aCONCEPTOS("TOTA").Total = Entero

            ' Adding the signed difference to DEDU keeps deductions consistent with the rounded
            ' net; a negative REDO lowers DEDU.
            aCONCEPTOS("DEDU").Total += aCONCEPTOS("REDO").Total
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Allocates one exempt ceiling across concepts 32, 32A and 33 in that order. It then writes
    ''' EX32, EX32A and EX33 and each concept's Exento and Gravado. It must run after all three
    ''' amounts exist.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim ANTIGUEDAD_INT As Integer
            Dim SALARIO_MINIMO As Double
            Dim TOPE_EXENTO As Double


            Dim TOTAL_PERCEPCIONES As Double
            Dim TOTAL_32 As Double
            Dim TOTAL_32A As Double
            Dim TOTAL_33 As Double

            Dim EXENTO_32 As Double
            Dim EXENTO_32A As Double
            Dim EXENTO_33 As Double

            ' Antiguedad is rounded with halves to even, so 2.5 years counts as 2. The ceiling is
            ' SalarioMinimoDf × 90 per rounded year.
            ANTIGUEDAD_INT = Math.Round(mTRABAJADOR.Antiguedad, 0)

            SALARIO_MINIMO = gPARAMS02.SalarioMinimoDf
            TOPE_EXENTO = SALARIO_MINIMO * 90 * ANTIGUEDAD_INT

            TOTAL_PERCEPCIONES = mCONCEPTOS("32").Total + mCONCEPTOS("32A").Total + mCONCEPTOS("33").Total

            TOTAL_32 = mCONCEPTOS("32").Total
            TOTAL_32A = mCONCEPTOS("32A").Total
            TOTAL_33 = mCONCEPTOS("33").Total

            EXENTO_32 = 0
            EXENTO_32A = 0
            EXENTO_33 = 0

            If TOTAL_PERCEPCIONES > 0 Then

                ' If the combined amount fits, all of it is exempt. Otherwise the concepts fill
                ' the ceiling in order. Example: ceiling 200 × 90 × 3 = 54,000 with amounts
                ' 40,000, 20,000 and 10,000. 32 gets 40,000 exempt and 32A gets 14,000. 33 gets 0
                ' because 32A reached the ceiling, leaving 6,000 and 10,000 taxable.
                If TOTAL_PERCEPCIONES <= TOPE_EXENTO Then
                    EXENTO_32 = TOTAL_32
                    EXENTO_32A = TOTAL_32A
                    EXENTO_33 = TOTAL_33
                Else
                    ' When 32 alone reaches the ceiling, 32A and 33 keep 0 exempt.
                    If TOTAL_32 >= TOPE_EXENTO Then
                        EXENTO_32 = TOPE_EXENTO
                    Else
                        EXENTO_32 = TOTAL_32
                        If TOTAL_32A >= TOPE_EXENTO - EXENTO_32 Then
                            EXENTO_32A = TOPE_EXENTO - EXENTO_32
                        Else
                            EXENTO_32A = TOTAL_32A
                            If TOTAL_33 >= TOPE_EXENTO - EXENTO_32 - EXENTO_32A Then
                                EXENTO_33 = TOPE_EXENTO - EXENTO_32 - EXENTO_32A
                            Else
                                EXENTO_33 = TOTAL_33
                            End If
                        End If
                    End If
                End If
            Else
                ' A zero or negative combined total leaves every exempt amount at 0.
                EXENTO_32 = 0
                EXENTO_32A = 0
                EXENTO_33 = 0

            End If

            ' All values are assigned, not accumulated, so running this again gives the same
            ' split. The Exento and Gravado that p_32A_INDEMNIZACION_20_DIAS_AÑO_ set are
            ' overwritten here.
            mCONCEPTOS("EX32").Total = EXENTO_32
            mCONCEPTOS("EX32A").Total = EXENTO_32A
            mCONCEPTOS("EX33").Total = EXENTO_33

            mCONCEPTOS("32").Exento = EXENTO_32
            mCONCEPTOS("32A").Exento = EXENTO_32A
            mCONCEPTOS("33").Exento = EXENTO_33

            mCONCEPTOS("32").Gravado = mCONCEPTOS("32").Total - mCONCEPTOS("32").Exento
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
            mCONCEPTOS("33").Gravado = mCONCEPTOS("33").Total - mCONCEPTOS("33").Exento

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the settlement for one worker as a fixed sequence over one concept collection. The
    ''' order is day counters, perceptions, fnAplicaPercepciones with mode F, totals, and then, only
    ''' when PERC is positive, deductions, tax, provisions and the final totals. Each call fills
    ''' concepts that later calls read, so moving a call can change the result. LiqPrestamos is
    ''' passed only to fnAplicaSaldoSyDeducciones.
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
                ' Day counting runs before any perception. DVIG, DVAC and DPEND are read later by
                ' p_45_ValesDespensa_FIN and by the tax routines.
                .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASJ_DiasFaltaJustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The FIN variant of the incapacity count runs here among the day counters; a
                ' second incapacity step, with the longer argument list, follows the block.
                .c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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

                'FIGURAS ESPECIALES
                'LOS SIGUIENTES INCAP NO SE PAGAN EN FINIQUITOS:

                .c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                ' *********** 01
                .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)            ' *********** 01B
                .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)          ' ********** 01A
                .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)              ' *********  03A
                .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)      ' *********** 03B
                .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)              ' ******** 03C
                .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)     ' ******* 02D
                'LOS CONCEPTOS 02F, 02G, 02H, 02J, AL 02L NO GENERAN NINGUN MONTO Y SOLO SIRVEN
                'PARA MOSTRAR EL DETALLE DE LAS PERCEPCIONES EN EL FINIQUITO DETALLADO.
                .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)       ' ******* 02E
                .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)             ' ******** 01F
                .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)           ' ******** 01H
                .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)       ' ******** 02L
                .p_02J_DESCANSO_X_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)       ' ******** 02M
                .P_02K_PERMISOS_AL_50(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)       ' ******* 02N
                .p_02L_FaltaJust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)            ' ******* A1

                .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)            ' ******* 02
                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)         ' ******** 04

                .p_04A_DESPENSA_CONTRATO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' p_05_DiasPendientesFIN adds concept 05 to PGR1 and sets DPEND, which the day
                ' count in d_51_ISPT_FIN_ includes.
                .p_05_DiasPendientesFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)     ' ******** 14
                .P_05A_DESC_FESTIVO_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)     ' ********* 14C

                .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)              ' Q
                .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)      ' Q
                .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)          ' Q
                ' mHORAsEXTRAS is passed but not read by p_10_HORAS_EXTRAS_FIN. This call adds
                ' EX10, EX17 and EX18 to EXEN.
                .p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)  '10A, 11A, 10B, 11B, EX10
                .p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)          'NO SE USA?
                .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                       ' *********** 17
                .P_12A_BONOS_EJECT_2006(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)     ' Q
                .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                       ' 14
                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                           ' A4
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                         ' 15
                .P_15A_TRANSPORTE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)           ' Q
                .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                        ' 16
                .p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                              ' 16A
                .p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                               ' 16B
                .P_16C_CAMAS_EXTRAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)         ' Q
                .P_16D_TURNO_SENCILLO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)       ' Q
                .P_17A_DESC_FECT_X_VAC_SDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)  ' Q
                .p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                            ' 17A
                .p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                     ' 18A
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                       ' 19
                .p_19A_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                            ' 20
                ' p_20A_VacacionesProporcion runs before p_45_ValesDespensa_FIN, so the days it
                ' stores in DVAC are included in concept 45's day count.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO, mANUALES)            ' *********** 20A
                'p_20B_GRATIF_X_VACACIONES, VACACIONES_PROP(20 A) se capturan en 20B_BONOS.
                .p_20B_GRATIF_X_VACACIONES(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)  ' Q
                .p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)   ' Q
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                  ' 22A
                .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                        ' 23 
                .p_23A_SEGURO_DE_VIDA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)       ' Q
                .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                            ' 24
                .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                             ' 25
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                           ' 26
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                    ' 27
                .p_29A_DIF_DE_SALARIO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' p_30_AguinaldoProporcion adds its taxable part to PGR2, not PGR1.
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)              ' ******** 30
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                              ' 31 SOLO PONE CAP1
                .p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)   ' Q
                ' Concepts 32, 32A and 33 are all set before their shared ceiling is allocated.
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)                              ' *********** 32
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)                ' *********** 32A
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                    ' *********** 32B
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)                          ' *********** 32C 
                .p_39_COMPENSACION_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                ' 39
                ' Placed after the three amounts; calling it earlier would split totals that have
                ' not been computed yet in this run.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)     ' Q
                .p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)     ' Q
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)      ' Q

                ' p_44 must come before p_44A, because the latter adds to EX44 in its non-captured
                ' branch.
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)              ' ********* 44
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)                ' ********* 44A

                ' p_45_ValesDespensa_FIN runs after the day and DVAC steps and before
                ' d_53_VALES_DESPENSA_FIN, which copies its total.
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)     ' ********* 45
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                    ' 46
                .p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)     ' Q
                .p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)   ' Q
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)           ' *********** 49Z
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)              ' *********** 49Y
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                  ' 49

                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)    ' Q

                'Percepciones son aplicadas del nombre de la PK = nominas_anticipadas
                '14 percepcion es especial importe_a_pagar/ 1.02/1.05

                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

                ' Totals are formed only after every perception, so PERC decides below whether the
                ' deduction block runs.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                        ' EXENTO  161
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                      'Exento ?
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                           '? EX20C
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                  ' EX20A
                ' A settlement without positive perceptions skips all deductions, tax and
                ' provisions; those concepts keep whatever they held.
                If mCONCEPTOS("PERC").Total > 0 Then

                    fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
                    ' Only the monthly variant of the tax routine is called. It reads PGR1 after
                    ' all perception steps and fnAplicaSaldoSyDeducciones.
                    .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                     ' ******** 51
                    .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                        ' ******** 51XX
                    .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)                              ' Q
                    .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)                                              ' 51C 
                    .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                  ' *********** 52

                    .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                     ' *********** 53
                    .d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)  ' Q
                    .d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' Q
                    .d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                   ' 55
                    .d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' Q
                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)      ' Q
                    .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                     ' 56 
                    .d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' Q
                    .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                        ' 58
                    .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                              ' 58A 
                    .d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                 ' 58B
                    .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                      ' *********** 59
                    .d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                          ' 60A
                    .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                       ' *********** 61
                    .d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                     ' *********** 65
                    .d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)                        ' 65A
                    .d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                          ' 65B
                    .d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                    ' 65C
                    .d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                    ' 65F
                    .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                             ' 66
                    .d_67B_DEUDORES_DIVERSOS2(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                    ' 67B
                    .d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_73_CuotaEMME_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                             ' 73
                    .d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                    '?
                    .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                               '?
                    .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                '?
                    .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                               '?
                    .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                       '? c_SDI
                    .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                        '?
                    ' PERC and DEDU are recomputed after deductions and provisions, ahead of the
                    ' final steps.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

            End With

        Catch ex As Exception
            ' Each method shown in this class catches its own errors and shows a message, so the
            ' sequence continues past a failure inside one of them. An exception raised outside
            ' those handlers ends the remaining steps here.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
