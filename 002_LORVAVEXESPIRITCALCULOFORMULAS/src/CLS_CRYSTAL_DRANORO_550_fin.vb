' Computes one worker's settlement by writing Total, Cap, Exento and Gravado values into a concept
' collection keyed by short codes, plus companion keys such as EX10, EX30, EX44 and PGR1.
' ProcesarCalculoFiniquito drives it in a fixed sequence: day counters, then perception rules,
' then perception totals, deductions and the tax step, then provisions and the closing totals.
' Rules exchange data only through that shared collection, the global gPARAMS02 parameters and
' global tables, so a rule that reads a key has to run after the rule that writes it. Every method
' declared here except the constructor reports its own exceptions in a message box instead of
' rethrowing.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' REGLAS_FINIQUITO_ESAVIgente (DRANORO_550)
''' </summary>
Public Class CLS_CRYSTAL_DRANORO_550_fin
    Inherits CLS_CRYSTAL_DRANORO_550


    ''' <summary>
    ''' These are the settlement rules for DRANORO_550. Every method works in place on the concept
    ''' collection it receives, writing Total, Exento and Gravado and adding taxable shares to
    ''' PGR1. The Functions return nothing.
    ''' </summary>
    Dim OPERACION As String

    ''' <summary>
    ''' Takes no arguments and sets no fields; the base class's parameterless constructor runs
    ''' first, and each rule below receives its worker, period and concepts as parameters rather
    ''' than from instance state.
    ''' </summary>
    Sub New()
    End Sub

#Region "Captura de Conceptos:Percepciones Grabadas"
    ''' <summary>
    ''' p_10_HORAS_EXTRAS_FIN
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Prices four captured concepts in turn: 10 and 11 per hour from the daily wage over 8,
        ' and 17 and 18 per day. 10, 17 and 18 draw on one shared exempt cap, so each later
        ' concept only gets what EX10 (and then EX17) left of it, while 11 is fully taxable. Each
        ' taxable part is added onto whatever PGR1 already holds.
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS

            Dim trabajador As CLS_TRABAJADOR
            Dim periodo As CLS_PERIODO

            col = mCONCEPTOS
            trabajador = mTRABAJADOR
            periodo = mPERIODO
            ' Zeroing these first means an uncaptured 10 or 11 contributes nothing, and a captured
            ' 10 with both or neither of Cap1 and Cap2 set ends with a zero Total, since neither
            ' formula below fires.
            col("10").Total = 0
            col("11").Total = 0
            col("EX10").Total = 0

            ' The cap multiplier is read from concept 10's Cap1 whether or not 10 is captured:
            ' under 9 gives 1, 9 or more gives 2, and the same multiplier sizes the caps for 17
            ' and 18. With a base of 100, Cap1 = 6 gives a cap of 500 and Cap1 = 12 gives 1000.
            Dim mCAPTCantidad10 As Integer = IIf(col("10").Cap1 < 9, 1, 2)
            If col("10").Capturado = True Then
                ' Cap1 is a count of hours paid at twice the hourly rate (daily wage / 8), and
                ' Cap2 is a ready amount. A daily wage of 400 and Cap1 = 3 give 400 / 8 * 2 * 3 =
                ' 300.
                If col("10").Cap1 <> 0 And col("10").Cap2 = 0 Then col("10").Total = trabajador.SueldoDiario / 8 * 2 * col("10").Cap1
                If col("10").Cap1 = 0 And col("10").Cap2 <> 0 Then col("10").Total = col("10").Cap2

                ' The exempt base is the daily UMA when the concept is flagged Exento_UMA and the
                ' daily minimum wage otherwise; the cap is five of those bases per multiplier
                ' unit.
                Dim base_calculo10 As Double = IIf(col("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim montoEXCplusQuinceUMA As Double = base_calculo10 * 5 * mCAPTCantidad10
                ' A worker earning no more than the minimum wage has the whole amount exempt, and
                ' nothing is added to PGR1.
                If trabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    col("EX10").Total = col("10").Total
                    col("10").Exento = col("10").Total
                    col("10").Gravado = col("10").Total - col("10").Exento
                Else
                    ' Otherwise half the amount is exempt up to the cap. With a cap of 500, a
                    ' Total of 300 gives half 150, within the cap, so EX10 = 150 and PGR1 grows by
                    ' 150; a Total of 1200 gives half 600, over the cap, so EX10 = 500 and PGR1
                    ' grows by 700.
                    If col("10").Total / 2 <= montoEXCplusQuinceUMA Then
                        col("EX10").Total = col("10").Total / 2
                        col("PGR1").Total += col("10").Total / 2
                        col("10").Exento = col("10").Total / 2
                        col("10").Gravado = col("10").Total - col("10").Exento
                    Else
                        ' Once capped, the whole excess over the cap is taxable, not just the
                        ' second half, so Gravado = Total - cap.
                        col("EX10").Total = montoEXCplusQuinceUMA
                        col("PGR1").Total += col("10").Total - montoEXCplusQuinceUMA
                        col("10").Exento = montoEXCplusQuinceUMA
                        col("10").Gravado = col("10").Total - col("10").Exento
                    End If
                End If
            End If
            ' Concept 11 is paid at three times the hourly rate with nothing exempt: a daily wage
            ' of 400 and Cap1 = 2 give 400 / 8 * 3 * 2 = 300, all of it added to PGR1. Cap2 is not
            ' read here.
            If col("11").Capturado = True Then
                col("11").Total = trabajador.SueldoDiario / 8 * 3 * col("11").Cap1
                col("PGR1").Total += col("11").Total
                col("11").Exento = 0
                col("11").Gravado = col("11").Total - col("11").Exento
            End If

            ' Concept 17 counts days rather than hours: Cap1 days at twice the daily wage, or Cap2
            ' as an amount. Its exempt share comes from the same cap as 10, so EX10 has to be
            ' final before this block runs.
            If col("17").Capturado = True Then
                If col("17").Cap1 <> 0 And col("17").Cap2 = 0 Then col("17").Total = trabajador.SueldoDiario * 2 * col("17").Cap1
                If col("17").Cap1 = 0 And col("17").Cap2 <> 0 Then col("17").Total = col("17").Cap2

                Dim base_calculo17 As Double = IIf(col("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim montoEXCplusQuinceUMA As Double = base_calculo17 * 5 * mCAPTCantidad10
                If trabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    col("EX17").Total = col("17").Total
                    col("17").Exento = col("17").Total
                    col("17").Gravado = col("17").Total - col("17").Exento
                Else
                    ' Half of 17 is exempt only if it still fits beside EX10. With a cap of 500
                    ' and EX10 = 150, a Total of 800 gives 400 + 150 = 550, over the cap, so EX17
                    ' = 500 - 150 = 350 and PGR1 grows by 800 - 350 = 450.
                    If col("17").Total / 2 + col("EX10").Total <= montoEXCplusQuinceUMA Then
                        col("EX17").Total = col("17").Total / 2
                        col("PGR1").Total += col("17").Total / 2
                        col("17").Exento = col("17").Total / 2
                        col("17").Gravado = col("17").Total - col("17").Exento
                    Else
                        col("EX17").Total = montoEXCplusQuinceUMA - col("EX10").Total
                        col("PGR1").Total += col("17").Total - col("EX17").Total
                        col("17").Exento = montoEXCplusQuinceUMA - col("EX10").Total
                        col("17").Gravado = col("17").Total - col("17").Exento
                    End If
                End If
            End If
            ' Concept 18 repeats the 17 rule, but its share of the cap is reduced by both EX10 and
            ' EX17, so it only takes what the two earlier concepts left.
            If col("18").Capturado = True Then
                If col("18").Cap1 <> 0 And col("18").Cap2 = 0 Then col("18").Total = trabajador.SueldoDiario * 2 * col("18").Cap1
                If col("18").Cap1 = 0 And col("18").Cap2 <> 0 Then col("18").Total = col("18").Cap2

                Dim base_calculo18 As Double = IIf(col("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim montoEXCplusQuinceUMA As Double = base_calculo18 * 5 * mCAPTCantidad10
                If trabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    col("EX18").Total = col("18").Total
                    col("18").Exento = col("18").Total
                    col("18").Gravado = col("18").Total - col("18").Exento
                Else
                    ' Example with a cap of 500, EX10 = 150 and EX17 = 350: the cap is used up, so
                    ' any nonzero 18 fails this test, EX18 becomes 500 - 150 - 350 = 0, and the
                    ' whole of 18 goes to PGR1.
                    If col("18").Total / 2 + col("EX10").Total + col("EX17").Total <= montoEXCplusQuinceUMA Then
                        col("EX18").Total = col("18").Total / 2
                        col("PGR1").Total += col("18").Total / 2
                        col("18").Exento = col("18").Total / 2
                        col("18").Gravado = col("18").Total - col("18").Exento
                    Else
                        col("EX18").Total = montoEXCplusQuinceUMA - col("EX10").Total - col("EX17").Total
                        col("PGR1").Total += col("18").Total - col("EX18").Total
                        col("18").Exento = montoEXCplusQuinceUMA - col("EX10").Total - col("EX17").Total
                        col("18").Gravado = col("18").Total - col("18").Exento
                    End If
                End If
            End If

        Catch ex As Exception
            ' Errors are shown in a message box and not rethrown, so the run carries on with
            ' whatever totals were written before the failure; the same pattern closes every rule
            ' method in this class.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' p_19_PRIMA_DOMINICAL_FIN_() ESTE SE USA PARA PRIMA DOMINICAL FIN
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Prices concept 19 as units × daily wage × gPARAMS02.PrimaDominical, with one exempt base
        ' allowed per unit. Cap2 takes precedence over Cap1 and skips the exclusion checks; the
        ' Cap1 path first drops workers whose type, department or position is listed, or whose
        ' rest day is DOMINGO.
        Try
            Dim trabajador As CLS_TRABAJADORc
            Dim periodo As CLS_PERIODO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            trabajador = mTRABAJADOR
            periodo = mPERIODO
            Conceptos = mCONCEPTOS

            ' The rule runs when any of Cap1, Cap2 or the capture flag is set, so a value typed
            ' into Cap1 or Cap2 is priced even without the flag.
            If Conceptos("19").Cap1 <> 0 Or Conceptos("19").Cap2 <> 0 Or Conceptos("19").Capturado = True Then
                If Conceptos("19").Cap2 <> 0 Then
                    Conceptos("19").Total = Conceptos("19").Cap2 * trabajador.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim PrimadoExcento As Double = IIf(Conceptos("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The exempt limit scales with the units: with a daily wage of 1000,
                    ' PrimaDominical 0.25, Cap2 = 2 and a base of 100, Total = 500 against a limit
                    ' of 200, so EX19 = 200 and PGR1 grows by 300. With a wage of 400 the Total of
                    ' 200 does not exceed the limit and is fully exempt.
                    If Conceptos("19").Total > PrimadoExcento * Conceptos("19").Cap2 Then
                        Conceptos("EX19").Total = PrimadoExcento * Conceptos("19").Cap2
                        Conceptos("PGR1").Total += (Conceptos("19").Total - PrimadoExcento * Conceptos("19").Cap2)
                        Conceptos("19").Exento = PrimadoExcento * Conceptos("19").Cap2
                        Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                    Else
                        Conceptos("EX19").Total = Conceptos("19").Total
                        Conceptos("19").Exento = Conceptos("19").Total
                        Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                    End If
                ElseIf Conceptos("19").Cap1 <> 0 Then
                    ' Only a whole listed key excludes the worker; a blank key never does.
                    If trabajador.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & trabajador.TipoTrabajador.Trim & ",") <> 0 Then
                        ' An excluded worker has 19 marked as not captured and the method returns
                        ' at once, leaving Total, EX19, Exento and Gravado as they were on entry.
                        Conceptos("19").Capturado = False
                        Exit Function
                    End If

                    If trabajador.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & trabajador.ClaveDepartamento.Trim & ",") <> 0 Then
                        Conceptos("19").Capturado = False
                        Exit Function
                    End If

                    If trabajador.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & trabajador.ClavePuesto.Trim & ",") <> 0 Then
                        Conceptos("19").Capturado = False
                        Exit Function
                    End If

                    ' A rest day reading exactly DOMINGO in either Descanso field, after trimming
                    ' spaces, also excludes the worker.
                    If trabajador.Descanso1.Trim = "DOMINGO" Or trabajador.Descanso2.Trim = "DOMINGO" Then
                        Conceptos("19").Capturado = False
                        Exit Function
                    End If
                    ' Same pricing as the Cap2 path with Cap1 as the unit count: Cap1 = 3, a wage
                    ' of 400 and a factor of 0.25 give 300 against a limit of 3 × 100 = 300, so
                    ' all of it is exempt.
                    Conceptos("19").Total = Conceptos("19").Cap1 * trabajador.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim PrimadoExcento As Double = IIf(Conceptos("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If Conceptos("19").Total > PrimadoExcento * Conceptos("19").Cap1 Then
                        Conceptos("EX19").Total = PrimadoExcento * Conceptos("19").Cap1
                        Conceptos("PGR1").Total += (Conceptos("19").Total - PrimadoExcento * Conceptos("19").Cap1)
                        Conceptos("19").Exento = PrimadoExcento * Conceptos("19").Cap1
                        Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                    Else
                        Conceptos("EX19").Total = Conceptos("19").Total
                        Conceptos("19").Exento = Conceptos("19").Total
                        Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' p_20A_VacacionesProporcion MODIFICADO PARA FINIQUITO
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Sets concept 20A, then hands its day count to DVAC and, when 21 is untouched, to 21.
        ' Captured values are priced directly; otherwise a non-F09 settlement accrues days since
        ' the last anniversary, and an F09 settlement takes a day count from a factor table keyed
        ' by whole years worked.
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A captured 20A is Cap1 days at the daily wage, or Cap2 as an amount when Cap1 is
            ' zero, and is fully taxable and added to PGR1.
            If col("20A").Capturado = True Then
                If col("20A").Cap1 <> 0 Then
                    col("20A").Total = col("20A").Cap1 * trabajador.SueldoDiario
                Else
                    col("20A").Total = col("20A").Cap2
                End If
                col("PGR1").Total += col("20A").Total
                col("20A").Exento = 0
                col("20A").Gravado = col("20A").Total - col("20A").Exento
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' Clearing 21 here lets the hand-off at the end of the method seed 21 from the
                    ' days computed below.
                    mCONCEPTOS("21").Cap1 = 0
                    mCONCEPTOS("21").Capturado = False
                    Dim DiasGozados As Double = 0

                    Dim dfechaAniv As Date
                    'obtiene el ultimo aniversario de ingreso, con respecto a la fecha de baja del trabajador
                    dfechaAniv = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    'si se tiene antiguedad menor a un año 
                    If mFINIQUITO.FechaBaja < dfechaAniv Then
                        ' When the leaving date falls before the anniversary returned, the window
                        ' is moved back one year so that it starts on the last anniversary
                        ' actually reached.
                        dfechaAniv = DateAdd(DateInterval.Year, -1, dfechaAniv)
                    End If
                    'obtenemos los días de vacaciones del ultimo aniversario
                    Dim diasVacacionesAaprovechar As Integer = DateDiff(DateInterval.Day, dfechaAniv, mFINIQUITO.FechaBaja) + 1
                    ' Days accrue at PrestacionVacaciones per 365 days in the window: 12 days of
                    ' benefit over a 146-day window give 12 / 365 × 146 = 4.8 days, and at a daily
                    ' wage of 400 that is 1920.
                    Dim factorDiasGozados As Double = trabajador.PrestacionVacaciones / 365
                    Dim cantDiasTrabajados As Integer = diasVacacionesAaprovechar

                    Dim cantidad20A As Double = DiasGozados
                    cantidad20A += factorDiasGozados * cantDiasTrabajados

                    'Vacaciones y Prima--> Pago proporcional de vacaciones a la fecha de baja
                    Dim MontoNormalVac As Double = cantidad20A * trabajador.SueldoDiario
                    Dim primavacacional As Double = (MontoNormalVac + col("20A").Total) * (trabajador.PrestacionPrimaVacacional / 100)
                    ' Cap1 keeps the fractional day count, which is the value DVAC and 21 receive
                    ' below.
                    col("20A").Cap1 = cantidad20A
                    col("20A").Total = MontoNormalVac
                    col("PGR1").Total += MontoNormalVac

                    col("20A").Exento = 0
                    col("20A").Gravado = col("20A").Total - col("20A").Exento

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' The F09 path releases 21 in the same way before pricing, so the hand-off
                    ' below can seed it from the table's day count.
                    mCONCEPTOS("21").Cap1 = 0
                    mCONCEPTOS("21").Capturado = False
                    Dim AnosTrabajados As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    ' The quotient is truncated to whole years before it is assigned. 547 days
                    ' give 1.499 and so 1, and 548 days give 1.501 and so 1 as well.
                    AnosTrabajados = Fix(AnosTrabajados / 365)
                    ' Under a full year still counts as one year for the factor lookup.
                    AnosTrabajados = IIf(AnosTrabajados <= 0, 1, AnosTrabajados)
                    Dim DiasDiferentes As Double = 0

                    ' The factor table is looked up by company, the fixed codes SAE and SA, and
                    ' the whole years worked. Only the first row is read, and a DBNull
                    ' VACACIONES_DIF counts as 0 days. A returned table with no rows makes Rows(0)
                    ' throw, which ends the method through the handler before DVAC is set.
                    Dim dtDifVacaciones As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", AnosTrabajados)
                    If Not dtDifVacaciones Is Nothing Then
                        Dim drDifVacaciones As DataRow = dtDifVacaciones.Rows(0)
                        DiasDiferentes = IIf(Not IsDBNull(drDifVacaciones("VACACIONES_DIF")), drDifVacaciones("VACACIONES_DIF"), 0)
                    End If

                    col("20A").Cap1 = DiasDiferentes
                    col("20A").Total = DiasDiferentes * trabajador.SueldoDiario
                    col("20A").Exento = 0
                    col("20A").Gravado = col("20A").Total - col("20A").Exento

                End If
            End If
            ' DVAC receives vacation days, not money; a captured 20A priced from Cap2 alone leaves
            ' Cap1, and therefore DVAC, at 0. p_45A_ComplementoVales_FIN_ later reads DVAC as paid
            ' days.
            mCONCEPTOS("DVAC").Total = col("20A").Cap1

            ' 21 is seeded only while it holds no Cap3, no Cap1 and no capture flag; marking it
            ' captured makes p_21_PRIMA_VACACIONAL_FIN_ take its captured branch with these days.
            If mCONCEPTOS("21").Cap3 = 0 And mCONCEPTOS("21").Capturado = False Then
                If mCONCEPTOS("21").Cap1 = 0 And mCONCEPTOS("21").Capturado = False Then
                    mCONCEPTOS("21").Cap1 = col("20A").Cap1
                    mCONCEPTOS("21").Capturado = True
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' p_20B_LiqSaldoVacaciones
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Pays the remaining vacation balance as days × daily wage, fully taxable. The day count
        ' comes from a captured Cap1, or, when PagaVac is "SI", from the first row of
        ' gdtVACACIONESSALDOS for the worker's key; with neither, every figure ends at 0.
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim finiquito As CLS_FINIQUITO = mFINIQUITO

            Dim SaldoDias As Integer = 0
            Dim Prestacion_20B As Integer = 0
            Dim Duracion_20B As Integer = 0
            If col("20B").Capturado = True Then
                SaldoDias = col("20B").Cap1
            Else
                If finiquito.PagaVac = "SI" Then
                    Dim Saldo_20B() As DataRow = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & finiquito.ClaveTrabajador & "'")
                    If Saldo_20B.Length > 0 Then
                        ' SALDO, PRESTACION and DURACION are converted to whole numbers as they
                        ' are assigned to Integer variables, so a fractional balance is rounded.
                        SaldoDias = Saldo_20B(0).Item("SALDO")
                        Prestacion_20B = Saldo_20B(0).Item("PRESTACION")
                        Duracion_20B = Saldo_20B(0).Item("DURACION")

                        col("20B").Cap1 = SaldoDias
                        col("20B").Cap2 = Prestacion_20B
                        col("20B").Cap3 = Duracion_20B
                    End If
                End If
            End If
            ' These writes run on every path, so a captured 20B ends with Cap2 and Cap3 at 0, and
            ' a worker without a balance row ends with a zero Total. Example: 7 days at a daily
            ' wage of 400 give 2800.
            col("20B").Cap1 = SaldoDias
            col("20B").Cap2 = Prestacion_20B
            col("20B").Cap3 = Duracion_20B
            col("20B").Total = SaldoDias * trabajador.SueldoDiario
            col("20B").Exento = 0
            col("20B").Gravado = col("20B").Total

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' p_21_PRIMA_VACACIONAL_FIN_
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Chooses between two routines for 21: the captured one when 21 is flagged or carries a
        ' Cap3, the proportional one otherwise. p_20A_VacacionesProporcion can flag 21 itself, so
        ' calling it first decides which routine runs here.
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS
            Dim trabajador As CLS_TRABAJADORc
            Dim periodo As CLS_PERIODO
            Dim colANUALES As CLS_COLLECTION_CONCEPTOS

            col = mCONCEPTOS
            trabajador = mTRABAJADOR
            periodo = mPERIODO
            colANUALES = mCONCEPTOSANUALES

            If col("21").Capturado = True Or col("21").Cap3 <> 0 Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(trabajador, periodo, col, colANUALES)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(trabajador, periodo, col, colANUALES)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' p_30_AguinaldoProporcion
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        ' Prices concept 30 and splits it against an annual exempt limit of 30 daily bases (UMA or
        ' minimum wage), less what EX30 has already accumulated this year.
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS
            Dim trabajador As CLS_TRABAJADORc
            Dim periodo As CLS_PERIODO

            col = mCONCEPTOS
            trabajador = mTRABAJADOR
            periodo = mPERIODO

            ' A captured 30 is an amount, not days: Cap1 when nonzero, otherwise Cap2, otherwise
            ' 0.
            If col("30").Capturado = True Then
                If col("30").Cap1 <> 0 Then
                    col("30").Total = col("30").Cap1
                ElseIf col("30").Cap2 <> 0 Then
                    col("30").Total = col("30").Cap2
                Else
                    col("30").Total = 0
                End If

            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                    'Dias que corresponden al aguinaldo que el trabajador devengó
                    Dim fecha_aguinaldo As Date = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                    ' The accrual starts on 1 January of the year of the leaving date, or on
                    ' the hire date when that is later.
                    If mFINIQUITO.FechaIngreso >= fecha_aguinaldo Then
                        fecha_aguinaldo = mFINIQUITO.FechaIngreso
                    End If

                    Dim faltasPorAguinaldo As Integer = 0
                    Dim dtAusentismos As DataTable = trabajador.GetAusentismos()
                    If Not dtAusentismos Is Nothing Then
                        ' Dates go into the filter as # literals in month/day/year order, the form
                        ' DataTable.Select expects. Each row of type F, P, X or S inside the
                        ' window counts as one day, so two rows on the same date count twice.
                        Dim filtro As String = "(fecha_ausentismo>=#" & Format(fecha_aguinaldo, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        Dim filasAusentismos() As DataRow = dtAusentismos.Select(filtro)
                        faltasPorAguinaldo = filasAusentismos.Length
                    End If

                    Dim DiasPorAguinaldo As Integer
                    ' Days in the window count both ends and then drop the absences: a 100-day
                    ' window with 4 absences leaves 96.
                    DiasPorAguinaldo = DateDiff(DateInterval.Day, fecha_aguinaldo, mFINIQUITO.FechaBaja) + 1
                    DiasPorAguinaldo = DiasPorAguinaldo - faltasPorAguinaldo 'Se descuenta la faltas injustificadas que tuvo durante el año

                    ' Days accrue at PrestacionAguinaldo / 365 per day: 15 days of benefit over 96
                    ' days give about 3.945 days, stored in Cap1, and at a daily wage of 400 a
                    ' Total of about 1578.08.
                    Dim DiasAguinaldoxDia As Double = trabajador.PrestacionAguinaldo / 365
                    Dim DiasPagadosAguinaldo As Integer = DiasPorAguinaldo
                    Dim CantidadAguinaldo As Double = DiasAguinaldoxDia * DiasPagadosAguinaldo * trabajador.SueldoDiario
                    col("30").Cap1 = DiasAguinaldoxDia * DiasPagadosAguinaldo
                    col("30").Total = CantidadAguinaldo

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' The F09 path reuses the whole-year count and factor table from 20A, reading
                    ' AGUINALDO_DIF instead of VACACIONES_DIF, with a minimum of 1 year.
                    Dim AnosTrabajados As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    AnosTrabajados = Fix(AnosTrabajados / 365)
                    AnosTrabajados = IIf(AnosTrabajados <= 0, 1, AnosTrabajados)
                    Dim DiasDiferentes As Integer = 0

                    Dim dtDifAguinaldo As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", AnosTrabajados)
                    If Not dtDifAguinaldo Is Nothing Then
                        Dim drDifAguinaldo As DataRow = dtDifAguinaldo.Rows(0)
                        ' DiasDiferentes is an Integer here, so a fractional AGUINALDO_DIF is
                        ' rounded to whole days on assignment.
                        DiasDiferentes = IIf(Not IsDBNull(drDifAguinaldo("AGUINALDO_DIF")), drDifAguinaldo("AGUINALDO_DIF"), 0)
                    End If

                    col("30").Cap1 = DiasDiferentes
                    col("30").Total = DiasDiferentes * trabajador.SueldoDiario

                End If
            End If

            ' Example with a base of 100: the annual limit is 30 × 100 = 3000, and if EX30 already
            ' holds 1000 for the year, 2000 remains.
            Dim mExenUMA As Double = IIf(col("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            mExenUMA -= mANUALES("EX30").AcumuladoAnual
            ' A year-to-date exemption above the limit would make the remainder negative, so it is
            ' floored at 0, and the last branch below then makes all of 30 taxable.
            mExenUMA = IIf(mExenUMA < 0, 0, mExenUMA)

            ' Continuing the example, a Total of 2500 against 2000 remaining is split 2000 exempt
            ' and 500 taxable, while a Total of 1500 is fully exempt. These branches write only
            ' EX30, Exento and Gravado.
            If col("30").Total > mExenUMA And mExenUMA > 0 Then
                col("EX30").Total = mExenUMA
                col("30").Exento = mExenUMA
                col("30").Gravado = col("30").Total - col("30").Exento
            ElseIf col("30").Total <= mExenUMA And mExenUMA > 0 Then
                col("EX30").Total = col("30").Total
                col("30").Exento = col("30").Total
                col("30").Gravado = col("30").Total - col("30").Exento
            ElseIf mExenUMA = 0 Then
                col("EX30").Total = 0
                col("30").Exento = 0
                col("30").Gravado = col("30").Total - col("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " + ex.Message)
        End Try
    End Function

    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Sets concept 32 from captured values, or from the settlement record's severance fields
        ' in a fixed order of precedence. Exento and Gravado are not written here.
        Try
            Dim concepto As CLS_CONCEPTO = mCONCEPTOS("32")
            ' Capture only counts when the settlement key is not F05: Cap1 is then days at the
            ' daily wage, else Cap2, else Cap3 as an amount. An F05 settlement takes the computed
            ' F05 branch below even when 32 is captured.
            If concepto.Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If concepto.Cap1 <> 0 Then
                    concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf concepto.Cap2 <> 0 Then
                    concepto.Total = concepto.Cap2
                ElseIf concepto.Cap3 <> 0 Then
                    concepto.Total = concepto.Cap3
                Else
                    concepto.Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito <> "F05" Then

                    ' The first nonzero field wins: AntiguedadMonto as an amount (Cap1 derived
                    ' back as days, e.g. 12000 / 400 = 30), then IndemnizacionMeses at 30 days a
                    ' month (3 months = 90 days, × 400 = 36000), then IndeminizacionDias, then
                    ' AntiguedadDias. With all four at zero, 32 keeps its previous values.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        concepto.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        concepto.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        concepto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        concepto.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        concepto.Cap1 = mFINIQUITO.IndeminizacionDias
                        concepto.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        concepto.Cap1 = mFINIQUITO.AntiguedadDias
                        concepto.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else

                    ' For F05 the same order applies, but the daily rate is the concept's own Cap3
                    ' instead of the worker's wage: 90 days at a Cap3 of 350 give 31500, and a
                    ' Cap3 of 0 gives day-based totals of 0.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        concepto.Cap1 = mFINIQUITO.AntiguedadMonto / concepto.Cap3
                        concepto.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        concepto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        concepto.Total = mFINIQUITO.IndemnizacionMeses * 30 * concepto.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        concepto.Cap1 = mFINIQUITO.IndeminizacionDias
                        concepto.Total = mFINIQUITO.IndeminizacionDias * concepto.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        concepto.Cap1 = mFINIQUITO.AntiguedadDias
                        concepto.Total = mFINIQUITO.AntiguedadDias * concepto.Cap3
                    End If

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' p_32A_INDEMNIZACION_20_DIAS_AÑO_
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        ' Sets concept 32A, fully taxable. The year count comes from a captured Cap1 or from
        ' AntiguedadDias / 365, and Cap1 and Total are recomputed only when that count is positive
        ' and either the key is F03 or the worker has 15 or more years.
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim base_calculo As Double = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim días As Double
            ' A captured 32A takes its Total straight from Cap2 and its year count from Cap1.
            If mCONCEPTOS("32A").Capturado = True Then
                días = mCONCEPTOS("32A").Cap1
                mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
            Else

                días = mFINIQUITO.AntiguedadDias
                días /= 365
                ' A fraction of 0.49 or more rounds the years up, while a smaller fraction is kept
                ' as it is rather than cut off: 2010 days give 5.507 and become 6, while 2000 days
                ' give 5.479 and stay 5.479.
                If días - Convert.ToDouble(Fix(CDec(días))) >= 0.49 Then
                    días = Fix(CDec(días)) + 1
                Else
                    días = mFINIQUITO.AntiguedadDias / 365
                End If

            End If

            'Dias de indemnizacion por año, a los 15 años, debe pagar los 20 dias por año 
            If días > 0 Then
                ' When these conditions hold they replace Cap1 and Total, overriding captured
                ' values too. Both blocks set the same figures, so meeting both conditions changes
                ' nothing further; otherwise Total keeps what capture or earlier steps left.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS("32A").Cap1 = días * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS("32A").Cap1 = días * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
            End If

            ' Nothing here is exempt, so Gravado always ends equal to Total.
            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' p_32B_GRATIF_RETIRO_FIN_
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Concept 32B is set only when captured, straight from Cap1; otherwise its Total is left
        ' alone, and its Exento and Gravado are not written here.
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If col("32B").Capturado = True Then
                col("32B").Total = col("32B").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " + ex.Message)
        End Try
    End Function

    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Prices concept 33 on a daily rate limited to twice the base (UMA when AplicaUma is "SI",
        ' minimum wage otherwise). With a base of 100, a daily wage of 400 is over 200, so 200 is
        ' used; a wage of 150 is used as it is.
        Try
            Dim base_calculo As Double = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim años As Double

            If mCONCEPTOS("33").Capturado = True Then
                ' A captured Cap1 is a day count at the limited rate, e.g. 12 days × 200 = 2400;
                ' Cap2 is a ready amount.
                If mCONCEPTOS("33").Cap1 <> 0 Then    'TOMAR EN CUENTA LOS 2 SUELDOS TOPE
                    If mTRABAJADOR.SueldoDiario > base_calculo * 2 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (base_calculo * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If

            Else
                ' Computed only for an F03 key or a worker whose own Antiguedad is 15 or more,
                ' while the year count is taken from the settlement record; otherwise 33 keeps its
                ' previous values. Both blocks produce the same figures, so when both apply the
                ' second repeats the first.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    'TOMAR EN CUENTA LOS 2 SUELDOS TOPE
                    años = mFINIQUITO.Antiguedad

                    '=======FORMULA PARA REDONDEAR DE MANERA COMERCIAL===============
                    If años - Convert.ToDouble(Fix(CDec(años))) >= 0.49 Then
                        años = Fix(CDec(años)) + 1
                    Else
                        años = Fix(CDec(años))
                    End If

                    ' Cap1 stores PrimaAntiguedad, and Total multiplies it by the rate and the
                    ' rounded years: PrimaAntiguedad 12, 8 years and a limited rate of 200 give
                    ' 19200.
                    If mTRABAJADOR.SueldoDiario > base_calculo * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = base_calculo * 2 * mFINIQUITO.PrimaAntiguedad * años
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * años
                    End If
                End If

                If mTRABAJADOR.Antiguedad >= 15 Then
                    'TOMAR EN CUENTA LOS 2 SUELDOS TOPE
                    años = mFINIQUITO.Antiguedad

                    '=======FORMULA PARA REDONDEAR DE MANERA COMERCIAL===============
                    If años - Convert.ToDouble(Fix(CDec(años))) >= 0.49 Then
                        años = Fix(CDec(años)) + 1
                    Else
                        años = Fix(CDec(años))
                    End If

                    If mTRABAJADOR.SueldoDiario > base_calculo * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = base_calculo * 2 * mFINIQUITO.PrimaAntiguedad * años
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * años
                    End If


                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' p_40B_PREMIO_PUNTUALIDAD_A_FIN_
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Concept 40B is set from Cap1 when captured. Either way its current Total is added to
        ' PGR1 as fully taxable, so an uncaptured 40B adds whatever Total it already holds.
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR

            If col("40B").Capturado = True Then
                col("40B").Total = col("40B").Cap1
            End If
            col("PGR1").Total += col("40B").Total
            col("40B").Exento = 0
            col("40B").Gravado = col("40B").Total - col("40B").Exento

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' p_41A_PREMIO_ASISTENCIA_A_FIN_
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured 41A takes Cap2 when nonzero, else Cap1, as an amount, and copies that Total
        ' to 53E. The Total, captured or not, is added to PGR1 with nothing exempt.
        Try

            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR

            If col("41A").Capturado = True Then
                If col("41A").Cap2 <> 0 Then
                    col("41A").Total = col("41A").Cap2
                Else
                    col("41A").Total = col("41A").Cap1
                End If

                col("53E").Total = col("41A").Total
            End If
            col("PGR1").Total += col("41A").Total
            col("41A").Exento = 0
            col("41A").Gravado = col("41A").Total - col("41A").Exento

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' p_41C_PREMIO_ASISTENCIA_CC_FIN_
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured 41C is Cap1 days at the daily wage (3 × 400 = 1200), and the same amount
        ' overwrites 40B as fully taxable. Only 41C's Total is added to PGR1 here, so 40B's
        ' replaced amount does not reach PGR1 through this rule.
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR

            If col("41C").Capturado = True Then
                col("41C").Total = col("41C").Cap1 * trabajador.SueldoDiario

                col("40B").Total = col("41C").Total
                col("40B").Exento = 0
                col("40B").Gravado = col("40B").Total - col("40B").Exento
            End If
            col("PGR1").Total += col("41C").Total
            col("41C").Exento = 0
            col("41C").Gravado = col("41C").Total - col("41C").Exento

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region


#Region "Captura de Conceptos:Deducciones Grabadas"
    ''' <summary>
    ''' p_44_LiquidacionFondoAhorroTrabajador
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Sets concept 44 as fully exempt and writes that exempt amount to EX44 by assignment.
        ' p_44A_LiquidacionFondoAhorroEmpresa adds onto EX44, so this rule has to run before it.
        Try

            Dim cFondoahorroTra As CLS_CONCEPTO

            cFondoahorroTra = mCONCEPTOS("44")

            ' Captured values are amounts taken in the order Cap1, Cap2, Cap3, with the first
            ' nonzero one winning.
            If cFondoahorroTra.Capturado = True Then
                If cFondoahorroTra.Cap1 <> 0 Then
                    cFondoahorroTra.Total = cFondoahorroTra.Cap1 'el saldo del trabajador
                ElseIf cFondoahorroTra.Cap2 <> 0 Then
                    cFondoahorroTra.Total = cFondoahorroTra.Cap2 'el saldo del trabajador
                ElseIf cFondoahorroTra.Cap3 <> 0 Then
                    cFondoahorroTra.Total = cFondoahorroTra.Cap3 'el saldo del trabajador
                Else
                    cFondoahorroTra.Total = 0
                End If
                cFondoahorroTra.Exento = cFondoahorroTra.Total
                mCONCEPTOS("EX44").Total = cFondoahorroTra.Exento

            Else
                ' Uncaptured, the total is the 54 balance, when the balance collection yields one,
                ' plus concept 42: a balance of 5000 and a 42 of 500 give 5500, all exempt.
                ' Without a 54 entry, 42 is added to whatever Total and Exento 44 already held.
                If mSALDOS("54") Is Nothing = False Then
                    'sumamos el saldo del trabajador
                    cFondoahorroTra.Total = mSALDOS("54").Saldo
                    cFondoahorroTra.Exento = mSALDOS("54").Saldo
                End If

                'sumamos las aportaciones extraordinarias
                cFondoahorroTra.Total += mCONCEPTOS("42").Total
                cFondoahorroTra.Exento += mCONCEPTOS("42").Total

                mCONCEPTOS("EX44").Total = cFondoahorroTra.Exento
            End If


        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' p_44A_LiquidacionFondoAhorroEmpresa
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Mirrors the 44 rule for 44A using the 54A balance, but adds its exempt amount onto EX44
        ' rather than replacing it, so EX44 ends with both shares: 5500 from 44 and 5500 from 44A
        ' give 11000.
        Try
            Dim cFondoahorroEmp As CLS_CONCEPTO
            cFondoahorroEmp = mCONCEPTOS("44A")

            If cFondoahorroEmp.Capturado = True Then
                If cFondoahorroEmp.Cap1 <> 0 Then
                    cFondoahorroEmp.Total = cFondoahorroEmp.Cap1
                ElseIf cFondoahorroEmp.Cap2 <> 0 Then
                    cFondoahorroEmp.Total = cFondoahorroEmp.Cap2
                ElseIf cFondoahorroEmp.Cap3 <> 0 Then
                    cFondoahorroEmp.Total = cFondoahorroEmp.Cap3
                Else
                    cFondoahorroEmp.Total = 0
                End If
                cFondoahorroEmp.Exento = cFondoahorroEmp.Total
                mCONCEPTOS("EX44").Total += cFondoahorroEmp.Exento
            Else
                If mSALDOS("54A") Is Nothing = False Then
                    'sumamos el saldo de la empresa
                    cFondoahorroEmp.Total = mSALDOS("54A").Saldo
                    cFondoahorroEmp.Exento = mSALDOS("54A").Saldo
                End If

                'sumamos las aportaciones extraordinarias
                cFondoahorroEmp.Total += mCONCEPTOS("42").Total
                cFondoahorroEmp.Exento += mCONCEPTOS("42").Total
                mCONCEPTOS("EX44").Total += cFondoahorroEmp.Exento
            End If


        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' p_45_ValesDespensa_FIN
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' trabajador is declared outside the Try so that the handler can name the worker in its
        ' message.
        Dim trabajador As CLS_TRABAJADORc = Nothing
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS
            Dim periodo As CLS_PERIODO
            Dim colANUALES As CLS_COLLECTION_CONCEPTOS

            periodo = mPERIODO
            trabajador = mTRABAJADOR
            col = mCONCEPTOS
            colANUALES = mANUALES


            'Obtenemos del calendario los días para calcular los días pagados de vigencia máximos posibles
            Dim DiasPagadosVigencia As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(trabajador.Clave.Trim, periodo.Ejercicio, periodo.MesAcumula)
            DiasPagadosVigencia += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(trabajador.Clave.Trim, periodo.Ejercicio, periodo.MesAcumula)

            Dim DiasPagados As Integer

            'para tener aunque sea 0 dias y asi poder calcular el importe del vale de despensa
            If col("DVIG").Total <> 0 And col("DNOM").Total = 0 Then
                DiasPagados = col("DVIG").Total
            ElseIf col("DVIG").Total = 0 And col("DNOM").Total <> 0 Then
                DiasPagados = col("DNOM").Total
            ElseIf col("DVIG").Total <> 0 And col("DNOM").Total <> 0 Then
                DiasPagados = col("DNOM").Total
            End If

            DiasPagados = DiasPagados + col("SEPD").Total + col("DPEND").Total

            ' The exempt limit is one daily base per paid day, (base × 30 / 30) × days, so a base
            ' of 100 and 15 days allow 1500.
            Dim MontoExento45 As Double = IIf(col("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim MontoExentoTotal As Double = MontoExento45 * 30
            MontoExentoTotal = (MontoExentoTotal / 30) * DiasPagados
            Dim Montovale45 As Double = 0
            ' 45 is zeroed first, so a failure further on leaves 0 rather than an earlier amount.
            col("45").Total = Montovale45

            ' A captured 45 is the Cap1 amount, copied to 49 and made fully exempt there, with no
            ' check against the limit.
            If col("45").Capturado = True Then
                Montovale45 = col("45").Cap1
                col("45").Total = Montovale45
                col("49").Total = col("45").Total
                col("EX49").Total = Montovale45
                col("49").Exento = Montovale45
                col("49").Gravado = col("49").Total - col("49").Exento
            Else

                Dim montovale As Double

                ' Uncaptured, the rate is ValesDespensaSp for worker types starting with S and
                ' ValesDespensaCp otherwise, and the amount is wage × days × rate: 400 × 15 × 0.1
                ' = 600, within a 1500 limit and so fully exempt; at a rate of 0.3 the 1800 would
                ' split into 1500 exempt and 300 taxable.
                If Mid(trabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
                    montovale = gPARAMS02.ValesDespensaSp
                Else
                    montovale = gPARAMS02.ValesDespensaCp
                End If

                Montovale45 = trabajador.SueldoDiario * DiasPagados * montovale

                col("45").Total = Montovale45
                Dim MontoVPagadoExento As Double = IIf(col("45").Total <= MontoExentoTotal, col("45").Total, MontoExentoTotal)
                ' The exempt split is recorded on 49 and EX49; 45 itself keeps only its Total,
                ' which d_53_VALES_DESPENSA_FIN later copies.
                col("49").Total = col("45").Total
                col("EX49").Total = MontoVPagadoExento
                col("49").Exento = MontoVPagadoExento
                col("49").Gravado = col("49").Total - col("49").Exento
            End If


        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' p_45A_ComplementoVales_FIN_
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Prices concept 45A, fully taxable and added to PGR1. A Cap2 amount is used as is; a Cap1
        ' monthly amount is prorated over the days to settle only for company 005 in a month-end
        ' period at branch 005 or 012, and then limited to 30 daily bases. For any other worker, a
        ' Cap1-only capture leaves 45A at 0.
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim colANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim periodo As CLS_PERIODO = mPERIODO

            col("45A").Total = 0

            trabajador.LoadKardexBasico()

            ' Number of days in the month of the period's start date, used as the divisor outside
            ' category C.
            Dim DiasMesActual As Double = DateTime.DaysInMonth(Year(periodo.FechaInicial), Month(periodo.FechaInicial))

            Dim DiasPagadosXSaldarM As Double

            ' Days to settle are DVIG + DVAC + SEPD + DPEND - DAUS + DIASO from this run, so those
            ' counters must already be set: 12 + 2 + 0 + 1 - 0 + 0 = 15.
            DiasPagadosXSaldarM = col("DVIG").Total + col("DVAC").Total + col("SEPD").Total + col("DPEND").Total
            DiasPagadosXSaldarM = DiasPagadosXSaldarM - col("DAUS").Total
            DiasPagadosXSaldarM = DiasPagadosXSaldarM + col("DIASO").Total  'permiso solidario

            Dim DiasPagadosAcumulados As Double


            DiasPagadosAcumulados = colANUALES("DVIG").AcumuladoMensual + colANUALES("DVAC").AcumuladoMensual + colANUALES("SEPD").AcumuladoMensual + colANUALES("DPEND").AcumuladoMensual 'Dias acumulados
            DiasPagadosAcumulados = DiasPagadosAcumulados - colANUALES("DAUS").AcumuladoMensual
            DiasPagadosAcumulados = DiasPagadosAcumulados + colANUALES("DIASO").AcumuladoMensual 'permiso solidario

            Dim DiasPagados As Double

            DiasPagados = DiasPagadosXSaldarM + DiasPagadosAcumulados

            Dim base_calculo As Double = IIf(col("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim monto_mensual As Double = base_calculo * 30
            ' The monthly limit is rounded to whole money with Math.Round's default
            ' round-half-to-even rule, so 3000.5 becomes 3000.
            monto_mensual = Math.Round(monto_mensual, 0)

            If col("45A").Capturado = True Then
                If col("45A").Cap2 <> 0 Then
                    col("45A").Total = col("45A").Cap2
                Else  'Capturo Cantidad de DiasPagados
                    ' Category C divides Cap1 by a fixed 30, other categories by the actual month
                    ' length: Cap1 = 900 over 15 days gives 450, or 900 / 31 × 15 ≈ 435.48 in a
                    ' 31-day month.
                    If trabajador.ClaveCompania.Trim = "005" And periodo.IsMesFin And trabajador.ClaveSucursal.Trim = "005" Then
                        If trabajador.CategoriaFactor.Trim = "C" Then
                            col("45A").Total = (col("45A").Cap1 / 30) * DiasPagadosXSaldarM
                        Else
                            col("45A").Total = (col("45A").Cap1 / DiasMesActual) * DiasPagadosXSaldarM
                        End If
                    End If
                    If trabajador.ClaveCompania.Trim = "005" And periodo.IsMesFin And trabajador.ClaveSucursal.Trim = "012" Then
                        If trabajador.CategoriaFactor.Trim = "C" Then
                            col("45A").Total = (col("45A").Cap1 / 30) * DiasPagadosXSaldarM
                        Else
                            col("45A").Total = (col("45A").Cap1 / DiasMesActual) * DiasPagadosXSaldarM
                        End If
                    End If

                    ' The limit applies only to the prorated Cap1 value; a Cap2 amount is taken
                    ' without it.
                    If col("45A").Total > monto_mensual Then
                        col("45A").Total = monto_mensual
                    End If
                End If
            End If
            col("PGR1").Total += col("45A").Total
            col("45A").Exento = 0
            col("45A").Gravado = col("45A").Total - col("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' p_49Y_LiquidacionCajaAhorro
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Concept 49Y is a captured amount (the first nonzero of Cap1, Cap2 and Cap3) or,
        ' uncaptured, the 64 balance when one exists; otherwise its Total is left as it was.
        ' Exento and Gravado are not written.
        Try
            Dim concepto_Debe As CLS_CONCEPTO

            concepto_Debe = mCONCEPTOS("49Y")

            Dim mCOLECCION_conceptos As CLS_COLLECTION_CONCEPTOS
            mCOLECCION_conceptos = mCONCEPTOS

            If concepto_Debe.Capturado = True Then
                If concepto_Debe.Cap1 <> 0 Then
                    concepto_Debe.Total = concepto_Debe.Cap1    'este es el saldo del trabajador
                ElseIf concepto_Debe.Cap2 <> 0 Then
                    concepto_Debe.Total = concepto_Debe.Cap2
                ElseIf concepto_Debe.Cap3 <> 0 Then
                    concepto_Debe.Total = concepto_Debe.Cap3
                Else
                    concepto_Debe.Total = 0
                End If
            Else
                If mSALDOS("64") Is Nothing = False Then
                    concepto_Debe.Total = mSALDOS("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' p_49Z_LiquidacionInteresesCaja
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Concept 49Z takes the first nonzero of Cap1, Cap2 and Cap3 when captured, 0 when all
        ' three are zero, and is left untouched when not captured.
        Try
            Dim concepto_Haber As CLS_CONCEPTO

            concepto_Haber = mCONCEPTOS("49Z")

            Dim mCOLECCION_conceptos As CLS_COLLECTION_CONCEPTOS
            mCOLECCION_conceptos = mCONCEPTOS

            If concepto_Haber.Capturado = True Then
                If concepto_Haber.Cap1 <> 0 Then
                    concepto_Haber.Total = concepto_Haber.Cap1     'este es el monto para liquidacion de intereses de caja de ahorro
                ElseIf concepto_Haber.Cap2 <> 0 Then
                    concepto_Haber.Total = concepto_Haber.Cap2
                ElseIf concepto_Haber.Cap3 <> 0 Then
                    concepto_Haber.Total = concepto_Haber.Cap3
                Else
                    concepto_Haber.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        ' Delegates the tax step to CalculaISRFiniquitoIncisoC with the subsidy flag the caller
        ' passes. The method is Overridable, so a derived rule set can replace the tax step while
        ' ProcesarCalculoFiniquito keeps calling it at the same point.
        Try

            'CALCULO DEL ISR DEL FINIQUITO O LIQUIDACION
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' d_53_VALES_DESPENSA_FIN
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 53 copies the Total of 45 unless captured (then Cap1), with a negative 45 giving
        ' 0, so p_45_ValesDespensa_FIN must run first.
        Try

            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If col("53").Capturado = True Then
                col("53").Total = col("53").Cap1
            Else

                If col("45").Total < 0 Then
                    col("53").Total = 0
                Else
                    col("53").Total = col("45").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' d_54B_DevFondoAhorroTrabajador
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' A captured 54B is the first nonzero of Cap1, Cap2 and Cap3. Uncaptured, it is the 54
        ' balance plus the 54A balance plus twice concept 42, less the 54B already accumulated
        ' this year: 5000 + 5000 + 2 × 500 - 2000 = 9000. Without a 54 balance the Total stays as
        ' it was.
        Try

            Dim aportaciontrab As Double
            aportaciontrab = mANUALES("54B").AcumuladoAnual

            Dim cdevFondoahorroTra As CLS_CONCEPTO
            Dim col As CLS_COLLECTION_CONCEPTOS
            cdevFondoahorroTra = mCONCEPTOS("54B")
            col = mCONCEPTOS

            If cdevFondoahorroTra.Capturado = True Then
                If cdevFondoahorroTra.Cap1 <> 0 Then
                    cdevFondoahorroTra.Total = cdevFondoahorroTra.Cap1 'el saldo del trabajador
                ElseIf cdevFondoahorroTra.Cap2 <> 0 Then
                    cdevFondoahorroTra.Total = cdevFondoahorroTra.Cap2 'el saldo del trabajador
                ElseIf cdevFondoahorroTra.Cap3 <> 0 Then
                    cdevFondoahorroTra.Total = cdevFondoahorroTra.Cap3 'el saldo del trabajador
                Else
                    cdevFondoahorroTra.Total = 0
                End If
            Else

                If mSALDOS("54") Is Nothing = False Then
                    'sumado el saldo del trabajador y de la empresa, mas las aportaciones del periodo
                    cdevFondoahorroTra.Total = mSALDOS("54").Saldo + mSALDOS("54A").Saldo + (col("42").Total * 2) - aportaciontrab
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' d_58_CUOTA_SINDICAL_FIN_
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Concept 58 starts at 0 and is either a captured Cap1 amount or, when DVIG is nonzero, a
        ' flat or computed fee chosen by category, company and branch; with DVIG at 0 it stays 0.
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS
            Dim trabajador As CLS_TRABAJADORc
            Dim periodo As CLS_PERIODO
            Dim colANUALES As CLS_COLLECTION_CONCEPTOS

            Dim base_calculo58 As Double = IIf(mCONCEPTOS("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            periodo = mPERIODO
            trabajador = mTRABAJADOR
            col = mCONCEPTOS
            colANUALES = mANUALES

            col("58").Total = 0

            If col("58").Capturado = True Then
                col("58").Total = col("58").Cap1
            Else
                If col("DVIG").Total <> 0 Then
                    ' The flat gPARAMS02.CuotaSindicalMonto applies to category S workers outside
                    ' companies 001, 002, 003, 004, 006, 009 and 012 when that amount is nonzero,
                    ' and to any company 005 worker outside branch 005 whatever the amount.
                    If (trabajador.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (trabajador.ClaveCompania.Trim <> "001" And trabajador.ClaveCompania.Trim <> "002" And trabajador.ClaveCompania.Trim <> "003" And trabajador.ClaveCompania.Trim <> "004" And trabajador.ClaveCompania.Trim <> "006" And trabajador.ClaveCompania.Trim <> "012" And trabajador.ClaveCompania.Trim <> "009")) Or (trabajador.ClaveCompania.Trim = "005" And trabajador.ClaveSucursal.Trim <> "005") Then
                        col("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf trabajador.CategoriaFactor.Trim = "S" Then
                        ' For category S in company 003, the fee is 3% of the daily wage per DNOM
                        ' day: 400 × 0.03 × 15 = 180.
                        If trabajador.ClaveCompania.Trim = "003" Then
                            col("58").Total = (trabajador.SueldoDiario * (3 / 100)) * col("DNOM").Total
                        End If
                        ' For category S in company 009 with DNOM days, the fee is twice the flat
                        ' amount less the monthly accumulation of 58A: 2 × 100 - 69 = 131.
                        If trabajador.ClaveCompania.Trim = "009" And col("DNOM").Total > 0 Then
                            col("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - colANUALES("58A").AcumuladoMensual
                        End If
                    End If

                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' d_58A_SEGURO_VIDA_CROC_FIN_
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS
            Dim trabajador As CLS_TRABAJADORc
            Dim periodo As CLS_PERIODO

            Dim colANUALES As CLS_COLLECTION_CONCEPTOS

            periodo = mPERIODO
            trabajador = mTRABAJADOR
            col = mCONCEPTOS
            colANUALES = mANUALES

            ' Applies only to companies 009 and 012, category S, with at least one DNOM day: a
            ' captured Cap1, or a top-up that brings the monthly accumulation of 58A to 69, so 40
            ' already taken gives 29. At 69 or more, and for every other worker, 58A keeps
            ' whatever Total it held.
            If trabajador.ClaveCompania.Trim = "009" Or trabajador.ClaveCompania.Trim = "012" Then
                If trabajador.CategoriaFactor.Trim = "S" And col("DNOM").Total >= 1 Then
                    If col("58A").Capturado = True Then
                        col("58A").Total = col("58A").Cap1
                    Else
                        If colANUALES("58A").AcumuladoMensual < 69 Then
                            col("58A").Total = 69 - colANUALES("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS
            Dim trabajador As CLS_TRABAJADORc
            Dim periodo As CLS_PERIODO

            Dim colANUALES As CLS_COLLECTION_CONCEPTOS

            periodo = mPERIODO
            trabajador = mTRABAJADOR
            col = mCONCEPTOS
            colANUALES = mANUALES

            ' Same pattern as 58A with a monthly target of 5 for 58B: 2 already taken gives 3.
            If trabajador.ClaveCompania.Trim = "009" Or trabajador.ClaveCompania.Trim = "012" Then
                If trabajador.CategoriaFactor.Trim = "S" And col("DNOM").Total >= 1 Then
                    If col("58B").Capturado = True Then
                        col("58B").Total = col("58B").Cap1
                    Else
                        If colANUALES("58B").AcumuladoMensual < 5 Then
                            col("58B").Total = 5 - colANUALES("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' d_66_SEGURO_VIVIENDA_FIN_
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS
            Dim trabajador As CLS_TRABAJADORc
            Dim periodo As CLS_PERIODO

            Dim colANUALES As CLS_COLLECTION_CONCEPTOS

            periodo = mPERIODO
            trabajador = mTRABAJADOR
            col = mCONCEPTOS
            colANUALES = mANUALES
            ' 66 is charged only when concept 56 holds a nonzero total and is set to 0 otherwise;
            ' ProcesarCalculoFiniquito calls both d_56_CreditoInfonavit and this rule only when
            ' DVIG is positive.
            Dim AportacionPatronales As Double = col("56").Total

            If AportacionPatronales <> 0 Then
                ' Captured values are taken in the order Cap1, Cap2, Cap3; when all are zero, the
                ' final branch assigns Cap1, which is 0.
                If col("66").Capturado = True Then
                    If col("66").Cap1 <> 0 Then
                        col("66").Total = col("66").Cap1
                    ElseIf col("66").Cap2 <> 0 Then
                        col("66").Total = col("66").Cap2
                    ElseIf col("66").Cap3 <> 0 Then
                        col("66").Total = col("66").Cap3
                    Else
                        col("66").Total = col("66").Cap1
                    End If
                Else
                    ' Uncaptured, the charge tops the bimonthly accumulation up to
                    ' PolizaSeguroInfonavit: a policy of 15 with 10 already taken gives 5, and 15
                    ' or more already taken gives 0.
                    If colANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        col("66").Total = gPARAMS02.PolizaSeguroInfonavit - colANUALES("66").AcumuladoBimestral
                    Else
                        col("66").Total = 0
                    End If
                End If
            Else
                col("66").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' d_99_SobreGiroFin_
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS
            Dim trabajador As CLS_TRABAJADORc
            Dim periodo As CLS_PERIODO

            col = mCONCEPTOS
            trabajador = mTRABAJADOR
            periodo = mPERIODO

            ' Concept 99 is Cap1 when captured; otherwise its Total is left as it was.
            If col("99").Capturado = True Then
                col("99").Total = col("99").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " + ex.Message)
        End Try
    End Function
#End Region


#Region "CAlculo de Conceptos"
    ''' <summary>
    ''' c_DINCAP_DiasIncapacidadEGFIN
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim trabajador As CLS_TRABAJADORc
            Dim col As CLS_COLLECTION_CONCEPTOS
            Dim periodo As CLS_PERIODO

            trabajador = mTRABAJADOR
            col = mCONCEPTOS
            periodo = mPERIODO

            Dim DiasIncapacidad As Integer = 0
            Dim DiasNODPagadosEnEstePeriodo As Integer = 0

            If col("DINCAP").Capturado = True Then
                col("DINCAP").Total = col("DINCAP").Cap1
            Else
                Dim FechaIncap As Date
                Dim FechaFIncap As Date
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaIncap = periodo.FechaCorteInicial
                    FechaFIncap = periodo.FechaCorteFinal
                Else
                    FechaIncap = periodo.FechaInicial
                    FechaFIncap = periodo.FechaFinal
                End If

                ' A last movement date inside the window moves its start forward, so earlier days
                ' are not counted: in a 15-day window with a movement on day 6, only days 6 to 15
                ' count.
                If trabajador.FechaUltimoMov >= FechaIncap And trabajador.FechaUltimoMov <= FechaFIncap Then
                    FechaIncap = trabajador.FechaUltimoMov
                End If

                Dim dTabAusentismos As DataTable = trabajador.GetAusentismos()
                If Not dTabAusentismos Is Nothing Then
                    ' The filter uses # date literals in month/day/year order; each matching row
                    ' counts as one day, so two rows on the same date count twice.
                    Dim sFiltro As String = "(fecha_ausentismo>=#" & Format(FechaIncap, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(FechaFIncap, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                    Dim drTabAusentismos() As DataRow = dTabAusentismos.Select(sFiltro)
                    DiasIncapacidad = drTabAusentismos.Length
                End If
                col("DINCAP").Total = DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' c_DIASF_DiasFaltaInjustificada_FIN
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim trabajdor As CLS_TRABAJADORc
            Dim col As CLS_COLLECTION_CONCEPTOS
            Dim periodoa As CLS_PERIODO

            trabajdor = mTRABAJADOR
            col = mCONCEPTOS
            periodoa = mPERIODO

            Dim DiasFaltasAp As Integer = 0

            ' DIASF comes from a captured Cap1 or, only when PagoVigencia is "NO", from the number
            ' of gdtFALTAS rows whose cve146 matches the worker's key; any other PagoVigencia
            ' leaves DIASF as it was.
            If col("DIASF").Capturado = True Then
                col("DIASF").Total = col("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim filtro As String
                    Dim drcFaltas() As DataRow
                    Dim FechaNomI As Date
                    Dim FechaNomF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaNomI = periodoa.FechaCorteInicial
                        FechaNomF = periodoa.FechaCorteFinal
                    Else
                        FechaNomI = periodoa.FechaInicial
                        FechaNomF = periodoa.FechaFinal
                    End If

                    If trabajdor.FechaUltimoMov >= FechaNomI And trabajdor.FechaUltimoMov <= FechaNomF Then
                        FechaNomI = trabajdor.FechaUltimoMov
                    End If

                    filtro = "(cve146='" & trabajdor.Clave.Trim & "')"
                    drcFaltas = gdtFALTAS.Select(filtro)
                    DiasFaltasAp = drcFaltas.Length

                    ' Payroll type 1 is limited to 6 days, so 8 matching rows give 6; the count is
                    ' stored in both Cap1 and Total.
                    If trabajdor.ClaveTipoNomina.Trim = "1" And DiasFaltasAp > 6 Then
                        DiasFaltasAp = 6
                    End If

                    col("DIASF").Cap1 = DiasFaltasAp
                    col("DIASF").Total = DiasFaltasAp
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' c_DVIG_DiasTrabajados_FIN
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim trabajador As CLS_TRABAJADORc = Nothing
        Dim DiasVigencia As Integer = 0
        ' Sets DVIG as days worked less DVAC, so DVAC must be set first. A nonzero Cap1 or the
        ' capture flag uses Cap1 as it is; with PagoConfianza on, a worker whose type is not SA,
        ' in a month-end period of 15 or more days, who worked over 15 days, is paid a fixed 15
        ' less DVAC.
        Try

            trabajador = mTRABAJADOR
            Dim periodo As CLS_PERIODO
            periodo = mPERIODO
            Dim col As CLS_COLLECTION_CONCEPTOS
            col = mCONCEPTOS
            If col("DVIG").Cap1 <> 0 Or col("DVIG").Capturado = True Then
                col("DVIG").Total = col("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza = True Then
                    If trabajador.TipoTrabajador.Trim <> "SA" And periodo.IsMesFin = True Then

                        ' Example: 16 days worked with 3 vacation days give 15 - 3 = 12, while 14
                        ' days worked give 14 - 3 = 11.
                        If periodo.Dias >= 15 And trabajador.DiasTrabajados > 15 Then
                            col("DVIG").Total = 15 - col("DVAC").Total
                        Else
                            col("DVIG").Total = trabajador.DiasTrabajados - col("DVAC").Total
                        End If
                    Else
                        col("DVIG").Total = trabajador.DiasTrabajados - col("DVAC").Total
                    End If
                Else
                    col("DVIG").Total = trabajador.DiasTrabajados - col("DVAC").Total
                End If
            End If

            ' Vacation days above the days worked would make DVIG negative, so it is floored at 0;
            ' a negative captured Cap1 is floored the same way.
            If col("DVIG").Total < 0 Then
                col("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + trabajador.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' c_DAUS_DiasAusentismos_FIN
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Counts DAUS as one per ausentismo row of type F, I, O, P, R, S or PE between the
        ' period's cut dates and subtracts them from DVIG, floored at 0: 15 days with 3 absences
        ' leave 12. DVIG must already hold the worked days, and a second call would subtract the
        ' absences again.
        Try
            Dim trabajador As CLS_TRABAJADORc
            Dim col As CLS_COLLECTION_CONCEPTOS
            Dim periodo As CLS_PERIODO

            trabajador = mTRABAJADOR
            col = mCONCEPTOS
            periodo = mPERIODO

            Dim MesAnterior As Integer = CInt(periodo.FechaCorteFinal.Month.ToString) - 1
            Dim AñoAnterior As Integer = periodo.FechaCorteFinal.Year.ToString

            If MesAnterior <= 0 Then
                MesAnterior = 12
                AñoAnterior = AñoAnterior - 1
            End If

            Dim mFechaAusInic As Date = "23" & "/" & MesAnterior & "/" & AñoAnterior
            Dim mFechaAusFin As Date = "22" & "/" & periodo.FechaCorteFinal.Month.ToString & "/" & periodo.FechaCorteFinal.Year.ToString

            Dim DiasAus As Integer

            Dim dTabAusentismos As DataTable

            dTabAusentismos = trabajador.GetAusentismos()

            ' When no absence table comes back, DiasAus keeps the Integer default of 0, so DAUS
            ' becomes 0 and DVIG is unchanged.
            If Not dTabAusentismos Is Nothing Then

                Dim mFiltroAus As String
                Dim mAusentismo() As DataRow

                mFiltroAus = "(fecha_ausentismo>=#" & Format(periodo.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(periodo.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                mAusentismo = dTabAusentismos.Select(mFiltroAus)
                DiasAus = mAusentismo.Length
            End If

            col("DAUS").Total = 0
            col("DAUS").Total = DiasAus

            col("DVIG").Total -= col("DAUS").Total

            If col("DVIG").Total < 0 Then
                col("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' c_TOTA_NOMINA_EN_EFECTIVO_FIN
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS

            col = mCONCEPTOS
            ' Rounds the net pay to whole money and books the cents as REDO inside the deductions,
            ' so PERC - DEDU still equals the rounded TOTA. Example: 1234.56 - 200 = 1034.56
            ' rounds to 1035, REDO = -0.44, and DEDU becomes 199.56.
            col("TOTA").Total = col("PERC").Total - col("DEDU").Total

            ' Math.Round rounds halves to even, so a net of 1034.50 becomes 1034 with REDO = 0.50.
            Dim montoRedondeaTOTA As Double = Math.Round(col("TOTA").Total, 0)
            Dim restantetota As Double = col("TOTA").Total - montoRedondeaTOTA
            restantetota = Math.Round(restantetota, 2)
            col("REDO").Total = restantetota
            col("TOTA").Total = montoRedondeaTOTA
            col("DEDU").Total += col("REDO").Total

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' c_EXENTOS_INDEMNIZACION_
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only wraps EXENTOS_INDEMNIZACION_G_ in this class's error handling;
            ' ProcesarCalculoFiniquito calls it right after 32, 32A, 32B and 33 are priced.
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message)
        End Try
    End Function

#End Region

#Region "Proceso de Calculo REGLAS_FINIQUITO_ESAVIgente"

    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        ' Runs the whole settlement in a fixed order: day counters, perception rules,
        ' fnAplicaPercepciones and the perception totals, then fnAplicaSaldoSyDeducciones, the tax
        ' step and the deduction rules, then provisions and the closing totals. Several shown
        ' rules read keys that earlier steps write, so reordering changes results.
        Try

            'VARIABLES A USAR.
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' SEPD is computed only for weekly periods other than payroll type 6; elsewhere SEPD
            ' keeps its existing Total, which p_45_ValesDespensa_FIN and
            ' p_45A_ComplementoVales_FIN_ still add into their day counts.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If


            'Conceptos
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' From here on, rules add taxable shares onto PGR1, and the c_PGR1_PERCEPCION_GRAVADA_
            ' call comes only after all of them.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 20A runs before 20B and 21: it sets DVAC and, when uncaptured, clears and may reseed
            ' 21, and p_21_PRIMA_VACACIONAL_FIN_ then picks its branch from 21's capture flag.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' 30 reads EX30's year-to-date accumulation from mANUALES; 32 to 33 follow, and
            ' c_EXENTOS_INDEMNIZACION_ comes right after them.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 40B adds its amount to PGR1 before 41C runs and overwrites 40B's amount, so swapping
            ' these two calls changes what PGR1 receives.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' 45 runs before 45A and, much later, before d_53_VALES_DESPENSA_FIN, which copies
            ' 45's Total.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The subsidy flag for the tax step comes from the settlement record rather than from
            ' the worker or the period.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The credit step runs only with a positive DVIG; d_66_SEGURO_VIVIENDA_FIN_ below has
            ' the same guard and reads concept 56's Total.
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' c_PERC_PERCEPCIONES_ is called a second time here, after the deduction and provision
            ' steps, and c_DEDU_DEDUCCIONES_ follows it before the last two steps.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            ' This handler catches whatever escapes a step; once it fires, every later step in the
            ' sequence is skipped and the collection keeps the values written so far.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

#End Region


End Class
