' Computes the payroll concepts for a worker's exit, writing every result into one shared
' CLS_COLLECTION_CONCEPTOS keyed by concept codes such as "10", "30" or "PGR1". Each routine
' either takes a captured value (Capturado with Cap1, Cap2 or Cap3) or derives an amount from the
' daily salary, the minimum wage, the hire and exit dates in CLS_FINIQUITO and stored balances. It
' then splits the amount into Exento and Gravado and adds the taxable share to PGR1, PGR2 or PGR3
' and exempt shares to EX* concepts and EXEN. ProcesarCalculoFiniquito runs day counts,
' perceptions, exemptions, totals, tax, deductions and provisions in a fixed order, and later
' steps read totals written by earlier ones. Each routine in this file traps its own exceptions in
' a message box, so a failing step leaves its concept partly updated and the run goes on.
Imports System.Math
Imports MINETRA.GENERALES
Imports MINETRA.APPLICATION.BaseDeDatos
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
''' <summary>
''' Three members are Overridable (d_51_ISPT_ProyectaSUBSMen_FIN, c_DINCAP_DiasIncapacidadEGFIN and
''' c_DIASF_DiasFaltaInjustificada_FIN), so a derived class can replace the tax projection and two
''' absence counters while ProcesarCalculoFiniquito keeps calling them at the same point.
''' </summary>
Public Class CLS_CRYSTAL_CIS_fin
    Inherits CLS_CRYSTAL_CIS

    Private OPERACION As String

#Region "CONCEPTOS DE PERCEPCIONES CALCULO DE FINIQUITOS"
    ''' <summary>
    ''' Splits overtime into exempt and taxable parts: concept 10 is hours at double rate, 11 hours
    ''' at triple rate, and 17 and 18 are days at double the daily salary. Concepts 10, 17 and 18
    ''' share one exempt ceiling, mDobleHoraExtra, equal to the minimum wage × 5 × Multiplicador. 17
    ''' gets only what 10 left unused, and 18 only what 10 and 17 left, so the order 10, 17, 18
    ''' matters. Concept 11 is always fully taxable. The exempt shares are summed into EXEN at the
    ''' end.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mdTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            Dim mdPERIODO As CLS_PERIODO = mPERIODO
            Dim ValorHoraExtra As Double
            Dim Multiplicador As Integer
            Dim mDobleHoraExtra As Double

            ' When 10 is not captured, this reset is what makes EX10 zero for the ceiling checks
            ' of 17 and 18; it also keeps a recalculation from starting on old totals.
            Conceptos("10").Total = 0
            Conceptos("11").Total = 0
            Conceptos("EX10").Total = 0

            ' Multiplicador doubles the exempt ceiling when concept 10's Cap1 is 9 or more: Cap1 =
            ' 8 gives 1 and Cap1 = 9 gives 2. It is read from concept 10 even when only 17 or 18
            ' are captured.
            Multiplicador = IIf(Conceptos("10").Cap1 < 9, 1, 2)
            If Conceptos("10").Capturado Then
                ' ValorHoraExtra holds the minimum wage from GetSalarioMinimo_, not an hourly
                ' rate. It is both the low-wage threshold and the base of the ceiling: a minimum
                ' wage of 200 with Multiplicador 1 gives 200 × 5 × 1 = 1000.
                ValorHoraExtra = GetSalarioMinimo_(mdTRABAJADOR, mdPERIODO)
                mDobleHoraExtra = ValorHoraExtra * 5 * Multiplicador
                If Conceptos("10").Cap1 <> 0 Then
                    ' Cap1 is a number of hours paid at twice the hourly rate, where the hourly
                    ' rate is the daily salary / 8. Example: salary 400 and Cap1 4 → 400 / 8 × 2 ×
                    ' 4 = 400. With Cap1 zero, Cap2 is taken as a ready amount.
                    Conceptos("10").Total = mdTRABAJADOR.SueldoDiario / 8 * 2 * Conceptos("10").Cap1
                Else
                    Conceptos("10").Total = Conceptos("10").Cap2
                End If
                ' A worker earning at or below the minimum wage has the whole amount exempt, and
                ' nothing is added to PGR1.
                If mdTRABAJADOR.SueldoDiario <= ValorHoraExtra Then
                    Conceptos("EX10").Total = Conceptos("10").Total
                    Conceptos("10").Exento = Conceptos("10").Total
                    Conceptos("10").Gravado = Conceptos("10").Total - Conceptos("10").Exento
                Else
                    ' Above the minimum wage only half of the overtime may be exempt, and that
                    ' half is limited by the ceiling. Example: Total 400 and ceiling 1000 → half
                    ' is 200 ≤ 1000, so EX10 = 200, Gravado = 200 and PGR1 += 200.
                    If Conceptos("10").Total / 2 <= mDobleHoraExtra Then
                        Conceptos("EX10").Total = Conceptos("10").Total / 2
                        Conceptos("PGR1").Total += Conceptos("10").Total / 2
                        Conceptos("10").Exento = Conceptos("10").Total / 2
                        Conceptos("10").Gravado = Conceptos("10").Total - Conceptos("10").Exento
                    Else
                        ' Half exceeds the ceiling, so exactly the ceiling is exempt and
                        ' everything else is taxable. Example: Total 3000 and ceiling 1000 → EX10
                        ' = 1000 and PGR1 += 2000.
                        Conceptos("EX10").Total = mDobleHoraExtra
                        Conceptos("PGR1").Total += (Conceptos("10").Total - mDobleHoraExtra)
                        Conceptos("10").Exento = mDobleHoraExtra
                        Conceptos("10").Gravado = Conceptos("10").Total - Conceptos("10").Exento
                    End If
                End If
            End If

            If Conceptos("11").Capturado Then
                ' Triple-rate hours pay salary / 8 × 3 per hour and are added whole to PGR1 with
                ' nothing exempt. Example: salary 400 and Cap1 2 → 300.
                Conceptos("11").Total = mdTRABAJADOR.SueldoDiario / 8 * 3 * Conceptos("11").Cap1
                Conceptos("PGR1").Total += Conceptos("11").Total
                Conceptos("11").Exento = 0
                Conceptos("11").Gravado = Conceptos("11").Total - Conceptos("11").Exento
            End If

            ' Concept 17 repeats the logic of 10, but Cap1 counts days paid at twice the daily
            ' salary: salary 400 and Cap1 1 → 800. The ceiling is recomputed with the same
            ' Multiplicador.
            If Conceptos("17").Capturado Then
                ValorHoraExtra = GetSalarioMinimo_(mdTRABAJADOR, mdPERIODO)
                mDobleHoraExtra = ValorHoraExtra * 5 * Multiplicador
                If Conceptos("17").Cap1 <> 0 Then
                    Conceptos("17").Total = mdTRABAJADOR.SueldoDiario * 2 * Conceptos("17").Cap1
                Else
                    Conceptos("17").Total = Conceptos("17").Cap2
                End If
                If mdTRABAJADOR.SueldoDiario <= ValorHoraExtra Then
                    Conceptos("EX17").Total = Conceptos("17").Total
                    Conceptos("17").Exento = Conceptos("17").Total
                    Conceptos("17").Gravado = Conceptos("17").Total - Conceptos("17").Exento
                Else
                    ' Half of 17 is tested together with what 10 already exempted. Example:
                    ' ceiling 1000, EX10 600 and 17 Total 1000 → 500 + 600 = 1100 > 1000. The else
                    ' branch then exempts 1000 − 600 = 400 and sends the other 600 to PGR1.
                    If Conceptos("17").Total / 2 + Conceptos("EX10").Total <= mDobleHoraExtra Then
                        Conceptos("EX17").Total = Conceptos("17").Total / 2
                        Conceptos("PGR1").Total += Conceptos("17").Total / 2
                        Conceptos("17").Exento = Conceptos("17").Total / 2
                        Conceptos("17").Gravado = Conceptos("17").Total - Conceptos("17").Exento
                    Else
                        Conceptos("EX17").Total = (mDobleHoraExtra - Conceptos("EX10").Total)
                        Conceptos("PGR1").Total += (Conceptos("17").Total - Conceptos("EX17").Total)
                        Conceptos("17").Exento = (mDobleHoraExtra - Conceptos("EX10").Total)
                        Conceptos("17").Gravado = Conceptos("17").Total - Conceptos("17").Exento
                    End If
                End If
            End If

            If Conceptos("18").Capturado Then
                ValorHoraExtra = GetSalarioMinimo_(mdTRABAJADOR, mdPERIODO)
                mDobleHoraExtra = ValorHoraExtra * 5 * Multiplicador
                If Conceptos("18").Cap1 <> 0 Then
                    Conceptos("18").Total = mdTRABAJADOR.SueldoDiario * 2 * Conceptos("18").Cap1
                Else
                    Conceptos("18").Total = Conceptos("18").Cap2
                End If
                If mdTRABAJADOR.SueldoDiario <= ValorHoraExtra Then
                    Conceptos("EX18").Total = Conceptos("18").Total
                    Conceptos("18").Exento = Conceptos("18").Total
                    Conceptos("18").Gravado = Conceptos("18").Total - Conceptos("18").Exento
                Else
                    ' Concept 18 competes for what remains after EX10 and EX17. Example: ceiling
                    ' 1000, EX10 200, EX17 300 and 18 Total 1200 → 600 + 500 > 1000, so EX18 = 500
                    ' and PGR1 += 700.
                    If Conceptos("18").Total / 2 + Conceptos("EX10").Total + Conceptos("EX17").Total <= mDobleHoraExtra Then
                        Conceptos("EX18").Total = Conceptos("18").Total / 2
                        Conceptos("PGR1").Total += Conceptos("18").Total / 2
                        Conceptos("18").Exento = Conceptos("18").Total / 2
                        Conceptos("18").Gravado = Conceptos("18").Total - Conceptos("18").Exento
                    Else
                        Conceptos("EX18").Total = mDobleHoraExtra - Conceptos("EX10").Total - Conceptos("EX17").Total
                        Conceptos("PGR1").Total += (Conceptos("18").Total - Conceptos("EX18").Total)
                        Conceptos("18").Exento = mDobleHoraExtra - Conceptos("EX10").Total - Conceptos("EX17").Total
                        Conceptos("18").Gravado = Conceptos("18").Total - Conceptos("18").Exento
                    End If
                End If
            End If

            ' EXEN is raised with +=, so it keeps whatever it held before this call. Running the
            ' method twice in one calculation adds these exemptions twice.
            Conceptos("EXEN").Total += Conceptos("EX10").Total
            Conceptos("EXEN").Total += Conceptos("EX17").Total
            Conceptos("EXEN").Total += Conceptos("EX18").Total

        Catch ex As Exception
            ' On an exception the message is shown and the method ends, and concepts written
            ' before the failure keep their new values. The function declares no return value, so
            ' callers read its results only from the collection.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sunday premium (concept 19). The source is the first non-zero capture: Cap3 is a fixed
    ''' amount, Cap2 is a number of Sundays paid without eligibility checks, and Cap1 is a number of
    ''' Sundays paid only if the worker passes the exclusion lists. In each case the exempt ceiling
    ''' is the minimum wage times a Sunday count, and the excess goes to PGR1. EX19 is then added to
    ''' EXEN.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim mdTRABAJADOR As CLS_TRABAJADORc
        Dim mdPERIODO As CLS_PERIODO
        Try
            mdTRABAJADOR = mTRABAJADOR
            mdPERIODO = mPERIODO
            Conceptos = mCONCEPTOS
            Dim DiasTrabajadosEfectivos As Double = Conceptos("DVIG").Total - Conceptos("DAUS").Total

            If Conceptos("19").Cap1 <> 0 Or Conceptos("19").Cap2 <> 0 Or Conceptos("19").Cap3 <> 0 Or Conceptos("19").Capturado Then
                ' With Cap3 the amount is taken as given, but the ceiling still uses Cap2 as the
                ' Sunday count. If Cap2 is zero the ceiling is zero and the whole amount is
                ' taxable.
                If Conceptos("19").Cap3 <> 0 Then
                    Conceptos("19").Total = Conceptos("19").Cap3
                    Dim ComparaSalarioMinimo As Double = GetSalarioMinimo_(mdTRABAJADOR, mdPERIODO)
                    If Conceptos("19").Total > ComparaSalarioMinimo * Conceptos("19").Cap2 Then
                        Conceptos("EX19").Total = ComparaSalarioMinimo * Conceptos("19").Cap2
                        Conceptos("PGR1").Total += (Conceptos("19").Total - (ComparaSalarioMinimo * Conceptos("19").Cap2))
                        Conceptos("19").Exento = ComparaSalarioMinimo * Conceptos("19").Cap2
                        Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                    Else
                        Conceptos("EX19").Total = Conceptos("19").Total
                        Conceptos("19").Exento = Conceptos("19").Total
                        Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                    End If
                ElseIf Conceptos("19").Cap2 <> 0 Then
                    ' The amount is Cap2 Sundays × daily salary × the PrimaDominical factor.
                    ' Example: 2 Sundays, salary 300 and factor 0.25 → 150. A minimum wage of 200
                    ' gives a ceiling of 400, so all 150 is exempt.
                    Conceptos("19").Total = Conceptos("19").Cap2 * mdTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim ComparaSalarioMinimo As Double = GetSalarioMinimo_(mdTRABAJADOR, mdPERIODO)
                    If Conceptos("19").Total > ComparaSalarioMinimo * Conceptos("19").Cap2 Then
                        Conceptos("EX19").Total = ComparaSalarioMinimo * Conceptos("19").Cap2
                        Conceptos("PGR1").Total += (Conceptos("19").Total - (ComparaSalarioMinimo * Conceptos("19").Cap2))
                        Conceptos("19").Exento = ComparaSalarioMinimo * Conceptos("19").Cap2
                        Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                    Else
                        Conceptos("EX19").Total = Conceptos("19").Total
                        Conceptos("19").Exento = Conceptos("19").Total
                        Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                    End If
                ElseIf Conceptos("19").Cap1 <> 0 Then
                    ' The worker is skipped when the trimmed worker type, department or position
                    ' appears anywhere inside the matching parameter string, since InStr is a
                    ' substring search. The worker is also skipped when either rest day is
                    ' DOMINGO. Exit Function here also skips the EXEN update at the end.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mdTRABAJADOR.TipoTrabajador.Trim) <> 0 Then Exit Function
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mdTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then Exit Function
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mdTRABAJADOR.ClavePuesto.Trim) <> 0 Then Exit Function
                    If mdTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mdTRABAJADOR.Descanso2.Trim = "DOMINGO" Then Exit Function
                    Conceptos("19").Total = Conceptos("19").Cap1 * mdTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim ComparaSalarioMinimo As Double = GetSalarioMinimo_(mdTRABAJADOR, mdPERIODO)
                    ' Example: 3 Sundays, salary 1000 and factor 0.25 → 750. A minimum wage of 200
                    ' gives a ceiling of 600, so EX19 = 600 and PGR1 += 150.
                    If Conceptos("19").Total > ComparaSalarioMinimo * Conceptos("19").Cap1 Then
                        Conceptos("EX19").Total = ComparaSalarioMinimo * Conceptos("19").Cap1
                        Conceptos("PGR1").Total += (Conceptos("19").Total - (ComparaSalarioMinimo * Conceptos("19").Cap1))
                        Conceptos("19").Exento = ComparaSalarioMinimo * Conceptos("19").Cap1
                        Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                    Else
                        Conceptos("EX19").Total = Conceptos("19").Total
                        Conceptos("19").Exento = Conceptos("19").Total
                        Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                    End If
                End If
            End If

            ' Reached on every path except the exclusion exits above, so EX19 is added to EXEN
            ' once per completed call.
            Conceptos("EXEN").Total += Conceptos("EX19").Total

        Catch Ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & Ex.Message)
        End Try
        Exit Function
    End Function
    ''' <summary>
    ''' Proportional vacation pay (concept 20A). A captured concept uses Cap1 days × salary or the
    ''' Cap2 amount. Exit type F09 takes the days from FactoresDiferentes by years of service. Every
    ''' other exit type prorates the yearly entitlement over the days since the last anniversary.
    ''' The resulting days go to DVAC and are seeded into concept 21's Cap1 for the vacation premium
    ''' that ProcesarCalculoFiniquito calls next.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim Miscvizc As Double
            Dim miCveiz As Integer
            Dim mdTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If Conceptos("20A").Capturado Then
                If Conceptos("20A").Cap1 <> 0 Then
                    Conceptos("20A").Total = Conceptos("20A").Cap1 * mdTrabajador.SueldoDiario
                Else
                    Conceptos("20A").Total = Conceptos("20A").Cap2
                End If
                ' Captured vacation pay is fully taxable and added whole to PGR1.
                Conceptos("PGR1").Total += Conceptos("20A").Total
                Conceptos("20A").Exento = 0
                Conceptos("20A").Gravado = Conceptos("20A").Total - Conceptos("20A").Exento
            ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                Dim mDiasVac As Double = 0
                ' The accrual year starts at the most recent anniversary of the hire date, or at
                ' the one before it when the exit date falls earlier. Days are counted
                ' inclusively, so an anniversary 100 days before the exit gives mdias = 101.
                Dim fecaniver As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                If mFINIQUITO.FechaBaja < fecaniver Then fecaniver = DateAdd(DateInterval.Year, -1, fecaniver)
                Dim mdias As Integer = CInt(DateDiff(DateInterval.Day, fecaniver, mFINIQUITO.FechaBaja) + 1)
                ' DiasAguinaldo here holds the vacation days earned per calendar day,
                ' PrestacionVacaciones / 365. Example: 12 days a year × 101 days → about 3.32
                ' days, which at salary 300 is about 996.
                Dim DiasAguinaldo As Double = mdTrabajador.PrestacionVacaciones / 365
                Dim acumdias As Double = mDiasVac
                acumdias += DiasAguinaldo * mdias
                Dim mMontoAguinaldo As Double
                Dim mmontoprimavac As Double
                mMontoAguinaldo = acumdias * mdTrabajador.SueldoDiario
                mmontoprimavac = (mMontoAguinaldo + Conceptos("20A").Total) * (mdTrabajador.PrestacionPrimaVacacional / 100)
                ' Cap1 keeps the fractional days, which later become DVAC and the seed for concept
                ' 21.
                Conceptos("20A").Cap1 = acumdias
                Conceptos("20A").Total = mMontoAguinaldo
                Conceptos("PGR1").Total += mMontoAguinaldo
                Conceptos("20A").Exento = 0
                Conceptos("20A").Gravado = Conceptos("20A").Total - Conceptos("20A").Exento
                ' Concept 21 is cleared so the block after the branches reseeds its Cap1 with
                ' these days. Only a non-zero 21 Cap3 prevents that.
                mCONCEPTOS("21").Cap1 = 0
                mCONCEPTOS("21").Capturado = False
            ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                ' F09 path: the years run from hire to exit with both dates counted. CInt rounds
                ' to the nearest whole number, so 700 days → 1.92 → 2 and 500 days → 1.37 → 1.
                ' Under roughly half a year the result is 0, which is raised to 1.
                ' Decimal.Truncate leaves the already whole value unchanged.
                miCveiz = CInt(DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1)
                miCveiz = CInt(CInt(miCveiz / 365))
                miCveiz = Convert.ToInt32(Decimal.Truncate(miCveiz))
                miCveiz = CInt(IIf(miCveiz <= 0, 1, miCveiz))
                Miscvizc = 0
                ' The lookup takes the company key, two fixed codes and the years, and only its
                ' first row is read. An empty table raises an exception that the catch reports. A
                ' DBNull VACACIONES_DIF counts as 0 days.
                Dim DtFactores As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", miCveiz)
                If Not DtFactores Is Nothing Then
                    Dim drFacs As DataRow
                    drFacs = DtFactores.Rows(0)
                    Miscvizc = CDbl(IIf(Not IsDBNull(drFacs.Item("VACACIONES_DIF")), drFacs.Item("VACACIONES_DIF"), 0))
                End If
                ' This path sets Total and the tax split but leaves PGR1 as it was.
                Conceptos("20A").Cap1 = Miscvizc
                Conceptos("20A").Total = Miscvizc * mdTrabajador.SueldoDiario
                Conceptos("20A").Exento = 0
                Conceptos("20A").Gravado = Conceptos("20A").Total - Conceptos("20A").Exento
            End If
            ' DVAC receives 20A's Cap1 on every path. On the captured path this is whatever was
            ' typed, which is zero when only Cap2 was given.
            mCONCEPTOS("DVAC").Total = Conceptos("20A").Cap1
            ' Concept 21 is seeded only when it has no Cap3, no Cap1 and no capture flag. It is
            ' then flagged captured, which sends p_21_PRIMA_VACACIONAL_FIN_ down its captured path
            ' with these days.
            If mCONCEPTOS("21").Cap3 = 0 And Not mCONCEPTOS("21").Capturado Then
                If mCONCEPTOS("21").Cap1 = 0 And Not mCONCEPTOS("21").Capturado Then
                    mCONCEPTOS("21").Cap1 = Conceptos("20A").Cap1
                    mCONCEPTOS("21").Capturado = True
                End If
            End If
        Catch Ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured concept 21, or one with a non-zero Cap3, is computed by
    ''' p_21_PRIMA_VACACIONAL_CAPTURADA_; anything else goes to p_21_PRIMA_VACACIONAL_PROPORCIONAL_.
    ''' Because p_20A_VacacionesProporcion may set 21's Capturado, its outcome decides which routine
    ''' runs here.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS("21").Capturado Or mCONCEPTOS("21").Cap3 <> 0 Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
            End If
        Catch Ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional year-end bonus (concept 30). A captured value is used as an amount. Exit type
    ''' F09 takes bonus days from FactoresDiferentes. Other exits prorate PrestacionAguinaldo over
    ''' the days since January 1 or the hire date, less certain absences. The exemption is capped at
    ''' 30 minimum wages minus what EX30 already exempted this year, and the taxable rest goes to
    ''' PGR2.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrabaj As CLS_TRABAJADOR = mTRABAJADOR
            Dim mPeriodo_ As CLS_PERIODO = mPERIODO
            Dim fFechaInicial As Date
            Dim MiscveizF As Integer

            If Conceptos("30").Capturado Then
                If Conceptos("30").Cap1 <> 0 Then
                    Conceptos("30").Total = Conceptos("30").Cap1
                ElseIf Conceptos("30").Cap2 <> 0 Then
                    Conceptos("30").Total = Conceptos("30").Cap2
                Else
                    Conceptos("30").Total = 0
                End If
            ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                ' The count starts on January 1 of the current system year (Now), not the period's
                ' year. Day and month are both 01, so the text converts to the same date under
                ' either date order. A hire date later in the year replaces it.
                Dim FechaInicialStr As String = "01/01/" & Now.Year.ToString()
                fFechaInicial = FechaInicialStr
                If mFINIQUITO.FechaIngreso >= fFechaInicial Then fFechaInicial = mFINIQUITO.FechaIngreso
                Dim ausentismos As DataTable = mTrabaj.GetAusentismos()
                Dim dayPrinterRows As Array
                Dim ausenImss As Integer
                Dim selectStr As String
                If Not ausentismos Is Nothing Then
                    ' Counts absences of types F, P, X and S between the start date and the exit
                    ' date, both ends included. The dates are written as #MM/dd/yyyy#, the form
                    ' DataTable.Select expects. Without an absence table, ausenImss stays 0.
                    selectStr = "(" + "fecha_ausentismo>=#" & Format(fFechaInicial, "MM/dd/yyyy") & "#) AND " + "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " + "(tipo_ausentismo IN ('F','P','X','S'))"
                    dayPrinterRows = ausentismos.Select(selectStr)
                    ausenImss = dayPrinterRows.Length
                End If
                ' The result is days elapsed minus those absences, plus one so both ends count; an
                ' exit before the start date gives 0. Example: 180 days elapsed and 5 absences →
                ' 176 days. With 15 bonus days a year, 15 / 365 × 176 ≈ 7.23 days, about 2169 at
                ' salary 300.
                Dim mDiasTranscurridos As Integer = DateDiff(DateInterval.Day, fFechaInicial, mFINIQUITO.FechaBaja)
                mDiasTranscurridos -= ausenImss
                If mFINIQUITO.FechaBaja >= fFechaInicial Then
                    mDiasTranscurridos += 1
                Else
                    mDiasTranscurridos = 0
                End If
                Dim DiasAguinaldo As Double = mTrabaj.PrestacionAguinaldo / 365
                Dim acumdias As Integer = mDiasTranscurridos
                Dim mMontoAguinaldo As Double
                mMontoAguinaldo = DiasAguinaldo * acumdias * mTrabaj.SueldoDiario
                ' Cap1 stores the fractional bonus days and Total stores the amount.
                Conceptos("30").Cap1 = DiasAguinaldo * acumdias
                Conceptos("30").Total = mMontoAguinaldo
            ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                ' Years of service are computed as in p_20A_VacacionesProporcion's F09 path:
                ' rounded, with a minimum of 1. AGUINALDO_DIF from the first row gives the days,
                ' with DBNull counting as 0. CInt rounds a fractional value to whole days.
                MiscveizF = CInt(DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1)
                MiscveizF = CInt(CInt(MiscveizF / 365))
                MiscveizF = Convert.ToInt32(Decimal.Truncate(MiscveizF))
                MiscveizF = CInt(IIf(MiscveizF <= 0, 1, MiscveizF))
                Dim mDiasTranscurridos As Integer = 0
                Dim DtFactores As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", MiscveizF)
                If Not DtFactores Is Nothing Then
                    Dim drFacs As DataRow
                    drFacs = DtFactores.Rows(0)
                    mDiasTranscurridos = CInt(IIf(Not IsDBNull(drFacs.Item("AGUINALDO_DIF")), drFacs.Item("AGUINALDO_DIF"), 0))
                End If
                Conceptos("30").Cap1 = mDiasTranscurridos
                Conceptos("30").Total = mDiasTranscurridos * mTrabaj.SueldoDiario
            End If

            ' The exemption room is 30 minimum wages less EX30's annual accumulation, never below
            ' zero. Example: minimum wage 200 → 6000, and with 1000 already exempt → 5000. A bonus
            ' of 7000 then gives EX30 = 5000 and PGR2 += 2000.
            Dim ComparaSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            ComparaSalarioMinimo -= mANUALES("EX30").AcumuladoAnual
            ComparaSalarioMinimo = IIf(ComparaSalarioMinimo < 0, 0, ComparaSalarioMinimo)

            If Conceptos("30").Total > ComparaSalarioMinimo Then
                Conceptos("EX30").Total = ComparaSalarioMinimo
                Conceptos("PGR2").Total += (Conceptos("30").Total - Conceptos("EX30").Total)
                Conceptos("30").Exento = ComparaSalarioMinimo
                Conceptos("30").Gravado = Conceptos("30").Total - Conceptos("30").Exento
            Else
                Conceptos("EX30").Total = Conceptos("30").Total
                ' Within the room the whole bonus is exempt and PGR2 grows by zero.
                Conceptos("PGR2").Total += (Conceptos("30").Total - Conceptos("EX30").Total)
                Conceptos("30").Exento = Conceptos("30").Total
                Conceptos("30").Gravado = Conceptos("30").Total - Conceptos("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Indemnity (concept 32). The exempt part is set later by c_EXENTOS_INDEMNIZACION_, and
    ''' nothing is added to PGR here. Outside exit type F05, a captured concept uses Cap1 days ×
    ''' salary or the Cap2 or Cap3 amount. An uncaptured one uses the first non-zero of
    ''' AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias and AntiguedadDias. Under F05 that
    ''' cascade runs whatever the capture flag, with Cap3 as the daily rate instead of the salary.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("32")
            If mCONCEPTO.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    ' An amount is kept as given, and Cap1 is back-filled with the equivalent
                    ' days: 9000 at salary 300 → 30 days.
                    mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    ' Months count as 30 days each: 3 months → 90 days, which at salary 300 →
                    ' 27000. When none of the four fields is set, Cap1 and Total keep their
                    ' previous values.
                    mCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mCONCEPTO.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    mCONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                    mCONCEPTO.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                    mCONCEPTO.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If
            Else
                ' On the F05 path Cap3 is the daily rate. Example: 6 months → 180 days × Cap3 500
                ' = 90000.
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mCONCEPTO.Cap3
                    mCONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    mCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mCONCEPTO.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mCONCEPTO.Cap3
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    mCONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                    mCONCEPTO.Total = mFINIQUITO.IndeminizacionDias * mCONCEPTO.Cap3
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                    mCONCEPTO.Total = mFINIQUITO.AntiguedadDias * mCONCEPTO.Cap3
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Indemnity at 20 days per year (concept 32A). A captured concept takes Cap1 or Cap2 as an
    ''' amount. Otherwise it is computed when the exit type is F03 or the worker's Antiguedad is at
    ''' least 15. Both blocks use the same formula, so when both conditions hold the second repeats
    ''' the result. The final Total is added whole to PGR3 and marked taxable. The later split by
    ''' c_EXENTOS_INDEMNIZACION_ does not touch PGR3.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Misc As Double
            Dim mdSalarioMinimo As Double
            Conceptos = mCONCEPTOS
            mdSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            If mCONCEPTOS("32A").Capturado Then
                If mCONCEPTOS("32A").Cap1 <> 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap1
                ElseIf mCONCEPTOS("32A").Cap2 <> 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                Else
                    mCONCEPTOS("32A").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Misc = mFINIQUITO.AntiguedadDias
                    Misc = Misc / 365
                    ' Years = AntiguedadDias / 365, rounded up to the next whole year when the
                    ' fraction is 0.49 or more and left fractional otherwise. Example: 1300 days →
                    ' 3.56 → 4, while 1200 days → 3.29 stays 3.29.
                    If Misc - Decimal.Truncate(Misc) >= 0.49 Then
                        Misc = Decimal.Add(Decimal.Truncate(Misc), Decimal.One)
                    Else
                        Misc = mFINIQUITO.AntiguedadDias / 365
                    End If
                    ' Cap1 = years × the worker's Antiguedad × 365, and Total = daily salary ×
                    ' Cap1. Example: 4 years and Antiguedad 16 → 4 × 5840 = 23360 days' worth.
                    mCONCEPTOS("32A").Cap1 = Misc * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    Misc = mFINIQUITO.AntiguedadDias
                    Misc = Misc / 365
                    If Misc - Decimal.Truncate(Misc) >= 0.49 Then
                        Misc = Decimal.Add(Decimal.Truncate(Misc), Decimal.One)
                    Else
                        Misc = mFINIQUITO.AntiguedadDias / 365
                    End If
                    mCONCEPTOS("32A").Cap1 = Misc * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
            End If

            Conceptos("PGR3").Total += Conceptos("32A").Total

            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Retirement gratuity (concept 32B). Only a captured Cap1, or else Cap2, sets the amount;
    ''' without a capture Total keeps its prior value. The whole Total is added to PGR2 and marked
    ''' taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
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
    ''' Seniority premium (concept 33). The daily base is capped at twice SalarioMinimoZona from
    ''' gPARAMS02. A captured Cap1 means days × capped salary, and Cap2 is an amount. Otherwise, for
    ''' exit type F03 or worker Antiguedad of 15 or more, the amount is capped salary ×
    ''' PrimaAntiguedad × rounded years. Nothing is added to PGR here; c_EXENTOS_INDEMNIZACION_ sets
    ''' the exempt part.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim Misc As Double
            Dim mdSalarioMinimo As Double = gPARAMS02.SalarioMinimoZona
            If mCONCEPTOS("33").Capturado Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    ' Example: minimum wage 200 gives a cap of 400. A salary of 500 with Cap1 12
                    ' days → 12 × 400 = 4800, while a salary of 350 → 12 × 350 = 4200.
                    If mTRABAJADOR.SueldoDiario > mdSalarioMinimo * 2 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (mdSalarioMinimo * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ' Years come from the settlement's Antiguedad, rounding up when the fraction
                    ' is 0.49 or more and down otherwise: 7.5 → 8 and 7.4 → 7. With
                    ' PrimaAntiguedad 12, salary 500 and minimum wage 200, the total is 400 × 12 ×
                    ' 8 = 38400. Cap1 records the days per year, not the total days.
                    Misc = mFINIQUITO.Antiguedad
                    If Misc - Decimal.Truncate(Misc) >= 0.49 Then
                        Misc = Decimal.Add(Decimal.Truncate(Misc), Decimal.One)
                    Else
                        Misc = Decimal.Truncate(Misc)
                    End If
                    If mTRABAJADOR.SueldoDiario > mdSalarioMinimo * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (mdSalarioMinimo * 2) * mFINIQUITO.PrimaAntiguedad * Misc
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Misc
                    End If
                End If
                ' This block is gated by the worker's Antiguedad but rounds the settlement's
                ' Antiguedad. It recomputes the same figures when the F03 block already ran.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    Misc = mFINIQUITO.Antiguedad
                    If Misc - Decimal.Truncate(Misc) >= 0.49 Then
                        Misc = Decimal.Add(Decimal.Truncate(Misc), Decimal.One)
                    Else
                        Misc = Decimal.Truncate(Misc)
                    End If
                    If mTRABAJADOR.SueldoDiario > mdSalarioMinimo * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (mdSalarioMinimo * 2) * mFINIQUITO.PrimaAntiguedad * Misc
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Misc
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "CONCEPTOS DE PERCEPCIONES MIXTOS"
    ''' <summary>
    ''' Punctuality bonus (concept 40B). A captured Cap1 is the amount, and the Total is added to
    ''' PGR1 as fully taxable. p_41C_PREMIO_ASISTENCIA_CC_FIN_, called later by
    ''' ProcesarCalculoFiniquito, can overwrite 40B's Total, Exento and Gravado, while the PGR1
    ''' increase made here stays.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Misc As Double
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mdTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If Conceptos("40B").Capturado Then
                Conceptos("40B").Total = Conceptos("40B").Cap1
            End If

            Conceptos("PGR1").Total += Conceptos("40B").Total

            Conceptos("40B").Exento = 0
            Conceptos("40B").Gravado = Conceptos("40B").Total - Conceptos("40B").Exento
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Attendance bonus (concept 41A). A captured Cap2 amount wins over Cap1. The result is also
    ''' copied to 53E, and the Total goes whole to PGR1 as taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mdTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If Conceptos("41A").Capturado Then
                If Conceptos("41A").Cap2 <> 0 Then
                    Conceptos("41A").Total = Conceptos("41A").Cap2
                Else
                    Conceptos("41A").Total = Conceptos("41A").Cap1
                End If
                Conceptos("53E").Total = Conceptos("41A").Total
            End If

            Conceptos("PGR1").Total += Conceptos("41A").Total

            Conceptos("41A").Exento = 0
            Conceptos("41A").Gravado = Conceptos("41A").Total - Conceptos("41A").Exento
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 41C is captured Cap1 days × daily salary: 2 days at 300 → 600. The same amount is
    ''' written into 40B as fully taxable, and 41C's Total is added to PGR1.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Misc As Double
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mdTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If Conceptos("41C").Capturado Then
                Conceptos("41C").Total = Conceptos("41C").Cap1 * mdTRABAJADOR.SueldoDiario
                Conceptos("40B").Total = Conceptos("41C").Total
                Conceptos("40B").Exento = 0
                Conceptos("40B").Gravado = Conceptos("40B").Total - Conceptos("40B").Exento
            End If

            Conceptos("PGR1").Total += Conceptos("41C").Total
            Conceptos("41C").Exento = 0
            Conceptos("41C").Gravado = Conceptos("41C").Total - Conceptos("41C").Exento
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "CONCEPTOS DE OPERACION DE FINIQUITO"

    ''' <summary>
    ''' Concept 44 is paid fully exempt. A captured concept takes the first non-zero of Cap1, Cap2
    ''' and Cap3. Otherwise it pays the balance of saldo 54 plus this calculation's concept 42. EX44
    ''' is assigned here, while p_44A_LiquidacionFondoAhorroEmpresa adds to it on its uncaptured
    ''' path, so running this one first lets EX44 hold both.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("44")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
                mCONCEPTO.Exento = mCONCEPTO.Total
                mCONCEPTOS("EX44").Total = mCONCEPTO.Exento
            Else
                ' When saldo 54 is missing, Total and Exento keep their previous values and
                ' concept 42 is added on top.
                If Not mSALDOS("54") Is Nothing Then
                    mCONCEPTO.Total = mSALDOS("54").Saldo
                    mCONCEPTO.Exento = mSALDOS("54").Saldo
                End If
                mCONCEPTO.Total += mCONCEPTOS("42").Total
                mCONCEPTO.Exento += mCONCEPTOS("42").Total
                mCONCEPTOS("EX44").Total = mCONCEPTO.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the same rules as p_44_LiquidacionFondoAhorroTrabajador to concept 44A, using saldo
    ''' 54A and also adding concept 42. On the uncaptured path EX44 grows by this exempt amount; on
    ''' the captured path EX44 is replaced.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("44A")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
                mCONCEPTO.Exento = mCONCEPTO.Total
                mCONCEPTOS("EX44").Total = mCONCEPTO.Exento
            Else
                If Not mSALDOS("54A") Is Nothing Then
                    mCONCEPTO.Total = mSALDOS("54A").Saldo
                    mCONCEPTO.Exento = mSALDOS("54A").Saldo
                End If
                mCONCEPTO.Total += mCONCEPTOS("42").Total
                mCONCEPTO.Exento += mCONCEPTOS("42").Total
                mCONCEPTOS("EX44").Total += mCONCEPTO.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Voucher concept 45. The day base is DNOM when set, otherwise DVIG, plus SEPD and DPEND. The
    ''' amount is a captured Cap1, or else daily salary × days × a per-day factor chosen by worker
    ''' type. The whole amount is exempt while it plus this month's accumulated 45 stays within one
    ''' minimum wage per day; otherwise the exempt part is that ceiling. The rest goes to PGR1, and
    ''' the exempt part goes to EX49 and EXEN.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DiasLiborHD As Integer
        Dim Misc As Double
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim mdSalarioMinimo As Double
        Dim mdPeriodo As CLS_PERIODO
        Dim mdAnuales As CLS_COLLECTION_CONCEPTOS
        Dim mdTrabajador As CLS_TRABAJADORc
        Try
            mdPeriodo = mPERIODO
            mdTrabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            mdAnuales = mANUALES
            Dim AcumuladoMensualANT As Double

            AcumuladoMensualANT = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mdTrabajador.Clave.Trim, mdPeriodo.Ejercicio, mdPeriodo.MesAcumula)
            AcumuladoMensualANT = AcumuladoMensualANT + CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mdTrabajador.Clave.Trim, mdPeriodo.Ejercicio, mdPeriodo.MesAcumula)

            'DIAS
            If Conceptos("DVIG").Total <> 0 And Conceptos("DNOM").Total = 0 Then
                DiasLiborHD = Conceptos("DVIG").Total
            ElseIf Conceptos("DVIG").Total = 0 And Conceptos("DNOM").Total <> 0 Then
                DiasLiborHD = Conceptos("DNOM").Total
            ElseIf Conceptos("DVIG").Total <> 0 And Conceptos("DNOM").Total <> 0 Then
                DiasLiborHD = Conceptos("DNOM").Total
            End If
            ' NOTA : Adicionando los días de Sepd y Desc Pendientes
            ' 25/02/2004
            DiasLiborHD = DiasLiborHD + Conceptos("SEPD").Total + Conceptos("DPEND").Total

            ' The monthly ceiling reduces to SalarioMinimoZona × days: 200 × 30 / 30 × 15 = 3000
            ' for 15 days.
            mdSalarioMinimo = gPARAMS02.SalarioMinimoZona
            Dim ValeMaximoMes As Double
            ValeMaximoMes = mdSalarioMinimo * 30
            ValeMaximoMes = (ValeMaximoMes / 30) * DiasLiborHD

            Dim mdValeDia As Double
            Dim msalariominimo As Double
            msalariominimo = 0
            Conceptos("45").Total = msalariominimo
            If Conceptos("45").Capturado Then
                msalariominimo = Conceptos("45").Cap1
            Else
                ' Worker types starting with S use ValesDespensaSp, and the rest use
                ' ValesDespensaCp. Example: salary 300, 15 days and factor 0.1 → 450.
                If Mid(mdTrabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
                    mdValeDia = gPARAMS02.ValesDespensaSp
                Else
                    mdValeDia = gPARAMS02.ValesDespensaCp
                End If
                msalariominimo = (mdTrabajador.SueldoDiario * DiasLiborHD) * mdValeDia
            End If
            Conceptos("45").Total = msalariominimo
            If msalariominimo <> 0 Then
                If ValeMaximoMes > 0 Then
                    ' msalariominimo is cut to the ceiling when it plus the month's accumulated 45
                    ' would pass it. It is then rounded up when the fraction exceeds 0.5 and down
                    ' otherwise, so exactly .5 goes down.
                    If msalariominimo + mdAnuales("45").AcumuladoMensual > ValeMaximoMes Then
                        msalariominimo = ValeMaximoMes
                    End If
                End If
                If msalariominimo - Decimal.Truncate(msalariominimo) > 0.5 Then
                    msalariominimo = Decimal.Add(Decimal.Truncate(msalariominimo), Decimal.One)
                Else
                    msalariominimo = Decimal.Truncate(msalariominimo)
                End If
                ' The exempt amount is read from Total. Example: 450 with nothing accumulated and
                ' a 3000 ceiling is fully exempt, so PGR1 grows by 0.
                Misc = IIf(Conceptos("45").Total + mdAnuales("45").AcumuladoMensual <= ValeMaximoMes, Conceptos("45").Total, ValeMaximoMes)

                Conceptos("EX49").Total = Misc
                Conceptos("EXEN").Total += Conceptos("EX49").Total
                Conceptos("PGR1").Total += (Conceptos("45").Total - Conceptos("EX49").Total)
                Conceptos("45").Exento = Misc
                Conceptos("45").Gravado = Conceptos("45").Total - Conceptos("45").Exento

            End If
            Exit Function
        Catch Ex As Exception
            ' The worker key is added to the message so the failing worker can be identified.
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mdTrabajador.Clave.Trim & "): " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Voucher complement (concept 45A). It is reset to 0 first, is always fully taxable and is
    ''' added to PGR1. A captured Cap2 is taken as given for any worker. Otherwise only company key
    ''' 006 computes it: category S prorates a captured Cap1 by paid days over the days of the
    ''' month, and category C, when not captured, earns 10% of the daily salary per paid day.
    ''' Computed amounts are capped at 30 minimum wages.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mdPeriodo As CLS_PERIODO = mPERIODO
            Dim mdTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim DiasPagados As Double
            Dim DiasDelMes As Double
            Dim TotalDiasTrabajadosRealizados As Double
            Dim AcumuladoMensualANT As Double
            Dim mdSalarioMinimo As Double
            Dim ValeMaximoMes As Double

            mCONCEPTOS_("45A").Total = 0

            mdTrabajador.LoadKardexBasico()

            ' Takes the number of days in the month of the period's start date, for example 30 for
            ' a period starting in a 30-day month.
            DiasDelMes = Date.DaysInMonth(DateAndTime.Year(mdPeriodo.FechaInicial), DateAndTime.Month(mdPeriodo.FechaInicial))

            ' Paid days = DVIG + DVAC + SEPD + DPEND − DAUS + DIASO. The same sum over the month's
            ' accumulations gives AcumuladoMensualANT.
            DiasPagados = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("DVAC").Total + mCONCEPTOS_("SEPD").Total + mCONCEPTOS_("DPEND").Total
            DiasPagados -= mCONCEPTOS_("DAUS").Total
            DiasPagados += mCONCEPTOS_("DIASO").Total

            AcumuladoMensualANT = mANUALES_("DVIG").AcumuladoMensual + mANUALES_("DVAC").AcumuladoMensual + mANUALES_("SEPD").AcumuladoMensual + mANUALES_("DPEND").AcumuladoMensual
            AcumuladoMensualANT -= mANUALES_("DAUS").AcumuladoMensual
            AcumuladoMensualANT += mANUALES_("DIASO").AcumuladoMensual

            TotalDiasTrabajadosRealizados = DiasPagados + AcumuladoMensualANT

            mdSalarioMinimo = GetSalarioMinimo_(mdTrabajador, mdPeriodo)
            ' Math.Round without a mode rounds halves to even. The ceiling is 30 minimum wages,
            ' e.g. 200 × 30 = 6000.
            ValeMaximoMes = mdSalarioMinimo * 30
            ValeMaximoMes = Math.Round(ValeMaximoMes, 0)

            If mCONCEPTOS_("45A").Capturado Then
                If mCONCEPTOS_("45A").Cap2 <> 0 Then
                    mCONCEPTOS_("45A").Total = mCONCEPTOS_("45A").Cap2
                Else
                    If mdTrabajador.ClaveCompania.Trim = "006" Then
                        If mdTrabajador.CategoriaFactor.Trim = "S" Then
                            ' Example: Cap1 3000, a 30-day month and 15 paid days → 1500. For
                            ' other companies or categories, a capture with only Cap1 leaves the
                            ' reset value 0.
                            mCONCEPTOS_("45A").Total = mCONCEPTOS_("45A").Cap1 / DiasDelMes * DiasPagados
                        End If
                    End If
                    If mCONCEPTOS_("45A").Total > ValeMaximoMes Then mCONCEPTOS_("45A").Total = ValeMaximoMes
                End If
            Else
                If mdTrabajador.ClaveCompania.Trim = "006" Then
                    If mdTrabajador.CategoriaFactor.Trim = "C" Then
                        ' Example: salary 300 × 0.1 × 15 days = 450, well below a 6000 ceiling.
                        mCONCEPTOS_("45A").Total = mdTrabajador.SueldoDiario * 0.1 * DiasPagados
                        If mCONCEPTOS_("45A").Total > ValeMaximoMes Then mCONCEPTOS_("45A").Total = ValeMaximoMes
                    End If
                End If
            End If

            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("45A").Total

            mCONCEPTOS_("45A").Exento = 0
            mCONCEPTOS_("45A").Gravado = mCONCEPTOS_("45A").Total - mCONCEPTOS_("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 49Y takes the first non-zero captured Cap1, Cap2 or Cap3, otherwise saldo 64's
    ''' balance. When saldo 64 is missing, Total keeps its value. No exempt, taxable or PGR figures
    ''' are touched.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("49Y")
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                If Not mSALDOS("64") Is Nothing Then
                    mCONCEPTO.Total = mSALDOS("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 49Z is set only when captured, with the same Cap1, Cap2, Cap3 priority; otherwise it
    ''' is left as it was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("49Z")
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

#End Region

#Region "CONCEPTOS DE DEDUCCIONES CALCULO DE FINIQUITOS"
    ''' <summary>
    ''' Monthly income-tax projection. The base is a captured PGR1 Cap1, which also replaces PGR1's
    ''' Total, or else this calculation's PGR1 plus PGR1 accumulated this month. Tax comes from the
    ''' table 113 row for that base, and the credit from the fixed fee of the table 115 row. Each is
    ''' reduced by what IMP1 and CRED already hold for the month. A positive difference is withheld
    ''' as 51; otherwise it goes to 51A, scaled by paid days.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                              ByVal mPERIODO As CLS_PERIODO, _
                                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mdTrabajador As CLS_TRABAJADORc
        Try
            mdTrabajador = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mdPeriodo As CLS_PERIODO = mPERIODO
            Dim mdAnuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim pmes As Integer = mdPeriodo.SecuenciasMes - mdPeriodo.SecuenciaActual + 1
            Dim Proyeccionimss As Double

            ' Proyeccionimss is the day count DVIG + DVAC + SEPD + DPEND, used below to scale a
            ' negative result to the days paid.
            Proyeccionimss = Conceptos("DVIG").Total + Conceptos("DVAC").Total + Conceptos("SEPD").Total + Conceptos("DPEND").Total
            If pmes <= 0 Then
                pmes = 1
            End If

            Dim ProyeccionISPT As Double
            If Conceptos("PGR1").Capturado Then
                Conceptos("PGR1").Total = Conceptos("PGR1").Cap1
                ProyeccionISPT = Conceptos("PGR1").Total
            Else
                ProyeccionISPT = Conceptos("PGR1").Total + mdAnuales("PGR1").AcumuladoMensual
            End If

            Dim Impuesto113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ProyeccionISPT)
            Dim Impuesto114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ProyeccionISPT)
            Dim Impuesto115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ProyeccionISPT)
            If Conceptos("IMP1").Capturado Then
                Conceptos("IMP1").Total = Conceptos("IMP1").Cap1
            Else
                Dim LimiteI As Double = Impuesto113.LimiteInferior
                Dim Cuota As Double = Impuesto113.CuotaFija
                Dim Multiplica As Double = Impuesto113.Excedente / 100
                ' Example: base 8000, lower limit 6000, fixed fee 500 and rate 20 → 2000 × 0.20 +
                ' 500 = 900. With 300 already recorded this month, IMP1 = 600.
                Dim MultEx As Double = (ProyeccionISPT - LimiteI) * Multiplica
                Dim MultSumCuot As Double = MultEx + Cuota
                Conceptos("IMP1").Total = MultSumCuot - mdAnuales("IMP1").AcumuladoMensual
            End If

            If Conceptos("CRED").Capturado Then
                Conceptos("CRED").Total = Conceptos("CRED").Cap1
            Else
                Dim Cuota As Double = Impuesto115.CuotaFija
                Conceptos("CRED").Total = Cuota - mdAnuales("CRED").AcumuladoMensual
            End If

            ' Example: IMP1 600 and CRED 200 → 51 = 400. IMP1 100 and CRED 400 → −300 / 30 × 15
            ' days = −150 in 51A, which stays negative.
            Dim IMPTOT As Double = Conceptos("IMP1").Total - Conceptos("CRED").Total

            If IMPTOT > 0 Then
                Conceptos("51").Total = IMPTOT
                Conceptos("51A").Total = 0
            Else
                Conceptos("51").Total = 0
                IMPTOT = IMPTOT / 30 * Proyeccionimss
                Conceptos("51A").Total = IMPTOT
            End If

            ' A captured 51 or 51A overrides the result and clears the other. If both are
            ' captured, 51A wins because it is checked last.
            If Conceptos("51").Capturado Then
                Conceptos("51").Total = Conceptos("51").Cap1
                Conceptos("51A").Total = 0
            End If

            If Conceptos("51A").Capturado Then
                Conceptos("51A").Total = Conceptos("51A").Cap1
                Conceptos("51").Total = 0
            End If

        Catch Ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & mdTrabajador.Clave.Trim & "): " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 53 deducts the same amount as concept 45, so p_45_ValesDespensa_FIN must have run
    ''' first. A negative 45 gives 0, and a captured Cap1 replaces the mirrored value.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS_("53").Capturado Then
                mCONCEPTOS_("53").Total = mCONCEPTOS_("53").Cap1
            Else
                If mCONCEPTOS_("45").Total < 0 Then
                    mCONCEPTOS_("53").Total = 0
                Else
                    mCONCEPTOS_("53").Total = mCONCEPTOS_("45").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 54B takes a captured Cap1, Cap2 or Cap3. Otherwise it is saldo 54 + saldo 54A +
    ''' twice this calculation's concept 42 − 54B's annual accumulation. Example: 5000 + 5000 + 2 ×
    ''' 200 − 1000 = 9400. When saldo 54 is missing, Total keeps its value.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mdAcumFA As Double
            mdAcumFA = mANUALES("54B").AcumuladoAnual
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("54B")
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                If Not mSALDOS("54") Is Nothing Then
                    mCONCEPTO.Total = mSALDOS("54").Saldo + mSALDOS("54A").Saldo + (Conceptos("42").Total * 2) - mdAcumFA
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Union dues (concept 58), reset to 0 first. A captured Cap1 is used; otherwise nothing is
    ''' charged unless DVIG is non-zero. A non-zero flat CuotaSindicalMonto applies to category S
    ''' workers of companies other than 001, 002, 003, 004, 006, 009 and 012. It also applies to any
    ''' company 005 worker outside branch 005, whatever the category. Other category S workers are
    ''' charged only in companies 003 and 009, each by its own rule.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mdPeriodo As CLS_PERIODO = mPERIODO
            Dim mdTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mdSalarioMinimo As Double = gPARAMS02.SalarioMinimoZona

            mCONCEPTOS_("58").Total = 0

            If mCONCEPTOS_("58").Capturado Then
                mCONCEPTOS_("58").Total = mCONCEPTOS_("58").Cap1
            Else
                If mCONCEPTOS_("DVIG").Total <> 0 Then
                    If (mdTrabajador.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mdTrabajador.ClaveCompania.Trim <> "001" And mdTrabajador.ClaveCompania.Trim <> "002" And mdTrabajador.ClaveCompania.Trim <> "003" And mdTrabajador.ClaveCompania.Trim <> "004" And mdTrabajador.ClaveCompania.Trim <> "006" And mdTrabajador.ClaveCompania.Trim <> "012" And mdTrabajador.ClaveCompania.Trim <> "009")) Or (mdTrabajador.ClaveCompania.Trim = "005" And mdTrabajador.ClaveSucursal.Trim <> "005") Then
                        mCONCEPTOS_("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf mdTrabajador.CategoriaFactor.Trim = "S" Then
                        ' Company 003 pays 3% of the daily salary per DNOM day: salary 300 × 0.03
                        ' × 15 days = 135.
                        If mdTrabajador.ClaveCompania.Trim = "003" Then mCONCEPTOS_("58").Total = mdTrabajador.SueldoDiario * 0.03 * mCONCEPTOS_("DNOM").Total
                        ' Company 009 pays twice the flat amount less what 58A accumulated this
                        ' month: amount 50 with 69 accumulated → 100 − 69 = 31.
                        If mdTrabajador.ClaveCompania.Trim = "009" And mCONCEPTOS_("DNOM").Total > 0 Then mCONCEPTOS_("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - mANUALES_("58A").AcumuladoMensual
                    End If
                End If
            End If
            Exit Function
        Catch Ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 58A applies to category S workers of companies 009 and 012 with at least one DNOM
    ''' day. It is a captured Cap1, or else a top-up to 69 for the month: 40 already deducted → 29.
    ''' At 69 or more, Total is left as it was.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mdPeriodo As CLS_PERIODO = mPERIODO
            Dim mdTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            If mdTrabajador.ClaveCompania.Trim = "009" Or mdTrabajador.ClaveCompania.Trim = "012" Then
                If mdTrabajador.CategoriaFactor.Trim = "S" And mCONCEPTOS_("DNOM").Total >= 1 Then
                    If mCONCEPTOS_("58A").Capturado Then
                        mCONCEPTOS_("58A").Total = mCONCEPTOS_("58A").Cap1
                    Else
                        If mANUALES_("58A").AcumuladoMensual < 69 Then mCONCEPTOS_("58A").Total = 69 - mANUALES_("58A").AcumuladoMensual
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 58B follows the same rules as 58A with a monthly top-up to 5: 2 already deducted →
    ''' 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mdPeriodo As CLS_PERIODO = mPERIODO
            Dim mdTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            If mdTrabajador.ClaveCompania.Trim = "009" Or mdTrabajador.ClaveCompania.Trim = "012" Then
                If mdTrabajador.CategoriaFactor.Trim = "S" And mCONCEPTOS_("DNOM").Total >= 1 Then
                    If mCONCEPTOS_("58B").Capturado Then
                        mCONCEPTOS_("58B").Total = mCONCEPTOS_("58B").Cap1
                    Else
                        If mANUALES_("58B").AcumuladoMensual < 5 Then mCONCEPTOS_("58B").Total = 5 - mANUALES_("58B").AcumuladoMensual
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 66 is charged only when concept 56 is non-zero; otherwise it is forced to 0. A
    ''' captured concept takes the first non-zero Cap1, Cap2 or Cap3, or 0 if none. Otherwise it
    ''' tops PolizaSeguroInfonavit up against 66's bimonthly accumulation: a policy of 30 with 12
    ''' already paid → 18, and 0 once the policy is reached.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mdTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mdPeriodo As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES

            If mCONCEPTOS_("56").Total <> 0 Then
                If mCONCEPTOS_("66").Capturado Then
                    If mCONCEPTOS_("66").Cap1 <> 0 Then
                        mCONCEPTOS_("66").Total = mCONCEPTOS_("66").Cap1
                    ElseIf mCONCEPTOS_("66").Cap2 <> 0 Then
                        mCONCEPTOS_("66").Total = mCONCEPTOS_("66").Cap2
                    ElseIf mCONCEPTOS_("66").Cap3 <> 0 Then
                        mCONCEPTOS_("66").Total = mCONCEPTOS_("66").Cap3
                    Else
                        mCONCEPTOS_("66").Total = mCONCEPTOS_("66").Cap1
                    End If
                Else
                    If mANUALES_("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        mCONCEPTOS_("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES_("66").AcumuladoBimestral
                    Else
                        mCONCEPTOS_("66").Total = 0
                    End If
                End If
            Else
                mCONCEPTOS_("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 99 is set only from a captured Cap1; otherwise its Total is left as it was.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mdTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mdPeriodo As CLS_PERIODO = mPERIODO
            Dim mSaldoSueldo As Double
            If mCONCEPTOS_("99").Capturado Then
                mCONCEPTOS_("99").Total = mCONCEPTOS_("99").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "CALCULO DE CONCEPTOS ESPECIALES"
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                              ByVal mPERIODO As CLS_PERIODO, _
                                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mdTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mdPeriodo As CLS_PERIODO = mPERIODO
            Dim FechaInicial As Date
            Dim FechaFinal As Date
            Dim mmedicas As Integer = 0
            Dim ConTipo As Integer = 0

            If Conceptos("DINCAP").Capturado Then
                Conceptos("DINCAP").Total = Conceptos("DINCAP").Cap1
            Else
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaInicial = mdPeriodo.FechaCorteInicial
                    FechaFinal = mdPeriodo.FechaCorteFinal
                Else
                    FechaInicial = mdPeriodo.FechaInicial
                    FechaFinal = mdPeriodo.FechaFinal
                End If
                ' When the worker's last movement date falls inside the window, the count starts
                ' there, so days before that movement are not counted.
                If mdTrabajador.FechaUltimoMov >= FechaInicial And mdTrabajador.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = mdTrabajador.FechaUltimoMov
                End If
                Dim ausentismos As DataTable = mdTrabajador.GetAusentismos
                Dim dayPrinterRows As Array
                Dim ausenImss As Integer
                Dim selectStr As String
                If Not ausentismos Is Nothing Then
                    selectStr = "(" & "fecha_ausentismo>=#" & Format(FechaInicial, "MM/dd/yyyy") & "#) AND " & "(fecha_ausentismo<=#" & Format(FechaFinal, "MM/dd/yyyy") & "#) AND " & "(tipo_ausentismo IN ('I'))"
                    dayPrinterRows = ausentismos.Select(selectStr)
                    ausenImss = dayPrinterRows.Length
                Else
                    ausenImss = 0
                End If
                Conceptos("DINCAP").Total = ausenImss
            End If


        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unjustified absence days (DIASF) are a captured Cap1. Otherwise, only when PagoVigencia is
    ''' NO, they are the number of gdtFALTAS rows whose cve146 equals the worker key. With any other
    ''' PagoVigencia value an uncaptured DIASF is left as it was.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mFaltas As Integer = 0
            Dim mdTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mdPeriodo As CLS_PERIODO = mPERIODO
            Dim FechaInicial As Date
            Dim FechaFinal As Date
            If Conceptos("DIASF").Capturado Then
                Conceptos("DIASF").Total = Conceptos("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim drFaltas As DataRow()
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = mdPeriodo.FechaCorteInicial
                        FechaFinal = mdPeriodo.FechaCorteFinal
                    Else
                        FechaInicial = mdPeriodo.FechaInicial
                        FechaFinal = mdPeriodo.FechaFinal
                    End If
                    If mdTrabajador.FechaUltimoMov >= FechaInicial And _
                        mdTrabajador.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = mdTrabajador.FechaUltimoMov
                    End If
                    Dim Filtro1 As String = "(cve146='" & mdTrabajador.Clave.Trim & "')"
                    drFaltas = gdtFALTAS.Select(Filtro1)
                    mFaltas = drFaltas.Length
                    ' Payroll type 1 is capped at 6 days: 8 rows for a type 1 worker → 6, while
                    ' another type keeps 8.
                    If mdTrabajador.ClaveTipoNomina.Trim = "1" And mFaltas > 6 Then
                        mFaltas = 6
                    End If
                    Conceptos("DIASF").Cap1 = mFaltas
                    Conceptos("DIASF").Total = mFaltas
                End If
            End If
        Catch Ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Worked days (DVIG): a non-zero or captured Cap1 is taken as is. Otherwise it is the worker's
    ''' DiasTrabajados less the vacation days in DVAC, so DVAC must already be set. With
    ''' PagoConfianza on, a worker type other than SA in a month-end period of at least 15 days is
    ''' limited to 15 before DVAC is subtracted. Example: 16 days worked and 3 vacation days → 15 −
    ''' 3 = 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Faltas As Integer = 0
        Dim mdTrabajador As CLS_TRABAJADORc
        Dim mdPeriodo As CLS_PERIODO
        Try
            mdTrabajador = mTRABAJADOR
            mdPeriodo = mPERIODO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If Conceptos("DVIG").Cap1 <> 0 Or Conceptos("DVIG").Capturado Then
                Conceptos("DVIG").Total = Conceptos("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then
                    If mdTrabajador.TipoTrabajador.Trim <> "SA" And mdPeriodo.IsMesFin Then
                        If mdPeriodo.Dias >= 15 And mdTrabajador.DiasTrabajados > 15 Then
                            Conceptos("DVIG").Total = 15 - Conceptos("DVAC").Total
                        Else
                            Conceptos("DVIG").Total = mdTrabajador.DiasTrabajados - Conceptos("DVAC").Total
                        End If
                    Else
                        Conceptos("DVIG").Total = mdTrabajador.DiasTrabajados - Conceptos("DVAC").Total
                    End If
                Else
                    Conceptos("DVIG").Total = mdTrabajador.DiasTrabajados - Conceptos("DVAC").Total
                End If
            End If
            ' Negative results, for example more vacation days than days worked, are clamped to 0.
            If Conceptos("DVIG").Total < 0 Then Conceptos("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mdTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Absence days (DAUS) count absence rows of types F, I, O, P, R, S and PE between the period's
    ''' cut-off start and end dates. The count is stored in DAUS and subtracted from DVIG, which is
    ''' clamped at 0. DVIG must be computed first, and a second call subtracts again.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mAusentismosIMSS As Integer
            Dim mdTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mdPeriodo As CLS_PERIODO = mPERIODO
            Dim FechaInicial As Date
            Dim FechaFinal As Date
            Dim mmes As Integer = CInt(mdPeriodo.FechaCorteFinal.Month.ToString()) - 1
            Dim mano As Integer = CInt(mdPeriodo.FechaCorteFinal.Year.ToString())

            ' January, month 1, turns into month 12 of the previous year.
            If mmes <= 0 Then
                mmes = 12
                mano -= 1
            End If

            FechaInicial = "23/" & mmes & "/" & mano
            FechaFinal = "22/" & mdPeriodo.FechaCorteFinal.Month.ToString() & "/" & mdPeriodo.FechaCorteFinal.Year.ToString()

            Dim ausentismos As DataTable = mdTrabajador.GetAusentismos
            If Not ausentismos Is Nothing Then
                Dim dayPrinterRows As Array
                Dim selectStr As String
                selectStr = "(" & "fecha_ausentismo>=#" & Format(mdPeriodo.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & "(fecha_ausentismo<=#" & Format(mdPeriodo.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                dayPrinterRows = ausentismos.Select(selectStr)
                mAusentismosIMSS = dayPrinterRows.Length
            End If
            ' DAUS is replaced, not increased; with no absence table the count is 0.
            Conceptos("DAUS").Total = 0
            Conceptos("DAUS").Total = mAusentismosIMSS
            Conceptos("DVIG").Total -= Conceptos("DAUS").Total
            If Conceptos("DVIG").Total < 0 Then Conceptos("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net pay TOTA = PERC − DEDU, rounded to whole units. The rounding difference, to two
    ''' decimals, is stored in REDO and added to DEDU so that PERC − DEDU still equals TOTA.
    ''' Example: 1234.56 → TOTA 1235, REDO −0.44, and DEDU drops by 0.44; 1234.40 → 1234 with REDO
    ''' 0.40. Math.Round sends an exact .5 to the even whole number.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim REDONDEO As Double
            Dim RD As Double
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Conceptos("TOTA").Total = Conceptos("PERC").Total - Conceptos("DEDU").Total
            REDONDEO = Math.Round(Conceptos("TOTA").Total, 0)
            RD = Conceptos("TOTA").Total - REDONDEO
            RD = Math.Round(RD, 2)
            Conceptos("REDO").Total = RD
            Conceptos("TOTA").Total = REDONDEO
            Conceptos("DEDU").Total += Conceptos("REDO").Total
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Exempt parts of concepts 32, 32A and 33. The limit is SalarioMinimoDf × 90 × years of
    ''' service, with Antiguedad rounded to whole years (2.5 → 2). The limit is filled in the order
    ''' 32, 32A, 33, and any excess is taxable. Example: minimum wage 200 and 5 years → 90000. With
    ''' 32 = 60000, 32A = 20000 and 33 = 30000, the exemptions are 60000, 20000 and 10000, so 33
    ''' keeps 20000 taxable.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mdAntigueda As Integer
            mdAntigueda = CInt(Math.Round(mTRABAJADOR.Antiguedad, 0))
            Dim SalarioIMSS As Double = gPARAMS02.SalarioMinimoDf
            Dim Exento90SMG As Double
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Exento90SMG = SalarioIMSS * 90
            Exento90SMG = Exento90SMG * mdAntigueda

            Dim SumaPercibida As Double = Conceptos("32").Total + Conceptos("32A").Total + Conceptos("33").Total
            Dim mIndem As Double = Conceptos("32").Total
            Dim mIndem20Dias As Double = Conceptos("32A").Total
            Dim mPrimaAnt As Double = Conceptos("33").Total

            Dim mExento32 As Double = 0
            Dim mExento32A As Double = 0
            Dim mExento33 As Double = 0

            ' A seniority that rounds to 0 gives a limit of 0, making a positive total fully
            ' taxable. A total of zero or less leaves every exemption at zero. EXEN and the PGR
            ' totals are not changed by this routine.
            If SumaPercibida > 0 Then
                If SumaPercibida <= Exento90SMG Then
                    mExento32 = mIndem
                    mExento32A = mIndem20Dias
                    mExento33 = mPrimaAnt
                Else
                    If mIndem >= Exento90SMG Then
                        mExento32 = Exento90SMG
                    Else
                        mExento32 = mIndem
                        If mIndem20Dias >= (Exento90SMG - mExento32) Then
                            mExento32A = Exento90SMG - mExento32
                        Else
                            mExento32A = mIndem20Dias
                            If mPrimaAnt >= (Exento90SMG - mExento32 - mExento32A) Then
                                mExento33 = Exento90SMG - mExento32 - mExento32A
                            Else
                                mExento33 = mPrimaAnt
                            End If
                        End If
                    End If
                End If
            Else
                mExento32 = 0
                mExento32A = 0
                mExento33 = 0
            End If

            Conceptos("EX32").Total = mExento32
            Conceptos("EX32A").Total = mExento32A
            Conceptos("EX33").Total = mExento33

            Conceptos("32").Exento = mExento32
            Conceptos("32A").Exento = mExento32A
            Conceptos("33").Exento = mExento33
            Conceptos("32").Gravado = Conceptos("32").Total - Conceptos("32").Exento
            Conceptos("32A").Gravado = Conceptos("32A").Total - Conceptos("32A").Exento
            Conceptos("33").Gravado = Conceptos("33").Total - Conceptos("33").Exento

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function


#End Region

    ''' <summary>
    ''' Runs the whole exit calculation on one concept collection, in the order listed. Day and
    ''' absence counters run first, then perceptions. The indemnity exemptions follow once 32, 32A
    ''' and 33 exist, then the savings and voucher concepts, then the perception, exempt and taxable
    ''' totals. After that come balances and deductions, the tax projection, the remaining
    ''' deductions, provisions and fresh PERC and DEDU totals. LiqPrestamos is passed only to
    ''' fnAplicaSaldoSyDeducciones. Reordering calls can change results because many routines here
    ''' read totals that earlier ones write or add to.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As CLS_FINIQUITO, _
                                        ByVal LiqPrestamos As Boolean)
        Try
            With Me
                .c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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
                ' The SEPD counter runs only for weekly periods whose payroll type is not 6.
                If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString().Trim <> "6" Then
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
                ' The overtime routine adds its taxable shares straight to PGR1 and its exemptions
                ' to EXEN, ahead of the totals routines further down.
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
                ' p_20A_VacacionesProporcion must precede p_21_PRIMA_VACACIONAL_FIN_. It fills
                ' DVAC and seeds concept 21's Cap1 and Capturado, which choose the premium's path.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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
                ' The exemption split needs the final totals of 32, 32A and 33, so it runs right
                ' after p_33_PRIMA_ANTIGUEDAD_.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' 41C comes after 40B because it overwrites 40B's Total, Exento and Gravado.
                .p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_45_ValesDespensa_FIN sets concept 45, which d_53_VALES_DESPENSA_FIN deducts
                ' further down.
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' These totals routines run after every perception above has added to PGR1 and
                ' EXEN, and before the tax projection reads PGR1.
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
                ' ISPTProyectaPeriodo values 1 and 3 use d_51_ISPT_ProyectaSUBSMen_FIN and 2 uses
                ' d_51_ISPT_Proyecta; any other value calls neither.
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case 1
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2
                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' d_56_CreditoInfonavit and d_66_SEGURO_VIVIENDA_FIN_ run only when DVIG is
                ' positive. d_66_SEGURO_VIVIENDA_FIN_ also requires concept 56 to be non-zero.
                If mCONCEPTOS("DVIG").Total > 0 Then
                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                If mCONCEPTOS("DVIG").Total > 0 Then
                    .d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End If
                .d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PERC and DEDU are computed again at the end, after every perception, deduction
                ' and provision above has run.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With

            Exit Sub
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub


End Class
