' Settlement formulas built on CLS_CALDENOR_034. Each Public method computes one concept code in
' the shared mCONCEPTOS collection, writing its Total and, where relevant, Exento, Gravado, Cap
' fields, matching EX* items and additions to "PGR1". ProcesarCalculoFiniquito runs them, together
' with inherited formulas, in a fixed order. Later steps read what earlier ones wrote: 20A sets
' DVAC and seeds 21, 17 and 18 read EX10, and 53 reads 45. Exemption ceilings come from
' gPARAMS02.UMA_Diario or SalarioMinimoDf, picked per concept by its Exento_UMA or AplicaUma flag.
' Each method traps its own exceptions and shows a message box, so the run continues with whatever
' values were already written.
Imports Procnasa.Mensajes
Imports Microsoft.VisualBasic
Imports System
Imports ConsoftLogic
Imports ConsoftCore
Imports ConsoftTasks
Imports System.Data
Imports Procnasa.Utilerias
''' <summary>
''' Most formulas called by ProcesarCalculoFiniquito are inherited; this class adds or replaces the
''' ones whose names end in FIN or that take the settlement object mFINIQUITO.
''' </summary>
Public Class CLS_CALDENOR_034_fin : Inherits LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CALDENOR_034
    Dim OPERACION As String
    ''' <summary>
    ''' Computes concepts 10, 11, 17 and 18. Concepts 10, 17 and 18 share one exemption ceiling,
    ''' mUMA * 5 * Dias, and they use it in that order. 10 takes its part first, 17 gets what is
    ''' left after EX10, and 18 gets what is left after EX10 and EX17. Concept 11 is never exempt.
    ''' Any non-exempt part is added to PGR1, so this method must run before PGR1 is totalled.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' 10, 11 and EX10 are zeroed at the start so their values are rebuilt on every
                ' run. EX10 is reset as well because the 17 and 18 blocks below read it as
                ' already-used ceiling.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' Dias is the multiplier for the ceiling: 1 when concept 10's Cap1 is below 9,
                ' otherwise 2. For example, Cap1 = 6 gives 1 and Cap1 = 12 gives 2. It is always
                ' taken from concept 10, even when 10 is not captured, and the 17 and 18 blocks
                ' reuse it.
                Dim Dias As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then
                    ' When only Cap1 is given, it is treated as hours. Hourly rate is SueldoDiario
                    ' / 8, paid twice. Example: SueldoDiario 400 and Cap1 3 gives 50 * 2 * 3 =
                    ' 300. If Cap1 and Cap2 are both non-zero, neither branch runs and Total stays
                    ' at the 0 set above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If
                    ' When only Cap2 is given, it is used directly as the amount.
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    Dim mUMA As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Example: a base of 100 with Dias 1 gives a ceiling of 500; with Dias 2 it
                    ' gives 1000.
                    Dim LimiteExento As Double = mUMA * 5 * Dias
                    ' At or below SalarioMinimoDf, the whole amount is exempt, Gravado ends at 0
                    ' and nothing is added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half of the amount is exempt, up to the ceiling. Example with
                        ' a ceiling of 500: Total 300 gives 150 exempt and 150 to PGR1. Total 1200
                        ' has a half of 600, which is over 500, so 500 is exempt and 700 goes to
                        ' PGR1.
                        If (.Item("10").Total / 2) <= LimiteExento Then
                            .Item("EX10").Total = (.Item("10").Total / 2)
                            .Item("PGR1").Total += (.Item("10").Total / 2)
                            .Item("10").Exento = (.Item("10").Total / 2)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = LimiteExento
                            .Item("PGR1").Total += (.Item("10").Total - LimiteExento)
                            .Item("10").Exento = LimiteExento
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                ' Concept 11 pays the hourly rate three times and is fully taxed. Example:
                ' SueldoDiario 400 and Cap1 2 gives 50 * 3 * 2 = 300, all of it added to PGR1.
                If .Item("11").Capturado Then
                    .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                '*****************************************************
                'DOMINGO TRIPLE
                '*****************************************************
                If .Item("17").Capturado Then
                    ' Here Cap1 counts days: SueldoDiario * 2 per day. Example: 400 and Cap1 1
                    ' gives 800. As with 10, supplying both Cap1 and Cap2 leaves the Total
                    ' untouched.
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    ' The ceiling is rebuilt with 17's own Exento_UMA flag but with the same Dias
                    ' taken from concept 10.
                    Dim mUMA As Double = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim LimiteExento As Double = mUMA * 5 * Dias
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Half of 17 is exempt only if it fits in the ceiling still left after
                        ' EX10. Example: ceiling 500, EX10 150, Total 800. The half is 400, and
                        ' 400 + 150 = 550 is over 500, so EX17 = 350 and 800 - 350 = 450 goes to
                        ' PGR1.
                        If ((.Item("17").Total / 2) + .Item("EX10").Total) <= LimiteExento Then
                            .Item("EX17").Total = (.Item("17").Total / 2)
                            .Item("PGR1").Total += (.Item("17").Total / 2)
                            .Item("17").Exento = (.Item("17").Total / 2)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' The exempt part is the remainder of the shared ceiling, and
                            ' everything else of 17 counts as taxed.
                            .Item("EX17").Total = (LimiteExento - .Item("EX10").Total)
                            .Item("PGR1").Total += (.Item("17").Total - (.Item("EX17").Total))
                            .Item("17").Exento = (LimiteExento - .Item("EX10").Total)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If
                '*****************************************************
                'DOMINGO EXTRA
                '*****************************************************
                If .Item("18").Capturado Then
                    ' Same day-based formula as 17, applied to concept 18.
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    Dim mUMA As Double = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim LimiteExento As Double = mUMA * 5 * Dias
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' 18 may only use the ceiling left after both EX10 and EX17. This is why
                        ' 10 and 17 are computed first in this method.
                        If ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= LimiteExento Then
                            .Item("EX18").Total = (.Item("18").Total / 2)
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' Example: ceiling 500, EX10 150, EX17 200 leaves 150 for EX18. With
                            ' Total 600, 600 - 150 = 450 goes to PGR1.
                            .Item("EX18").Total = (LimiteExento - .Item("EX10").Total - .Item("EX17").Total)
                            .Item("PGR1").Total += (.Item("18").Total - (.Item("EX18").Total))
                            .Item("18").Exento = (LimiteExento - .Item("EX10").Total - .Item("EX17").Total)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            ' The error is only displayed. The concepts keep whatever values were written before
            ' the exception.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 19 from a day count times SueldoDiario times gPARAMS02.PrimaDominical. Cap2
    ''' takes priority and skips the eligibility checks. A Cap1-only entry first passes four
    ''' exclusion checks. The exempt part is the per-day base times the same day count. Example:
    ''' SueldoDiario 400, PrimaDominical 0.25, Cap1 2 gives 200; with a base of 100, the cap is 200,
    ''' so all 200 is exempt.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' Here LimiteExento holds only the per-day base. It is multiplied by Cap2 or Cap1
            ' wherever a ceiling is needed.
            Dim LimiteExento As Double

            With mCONCEPTOS
                ' The block runs when either count is non-zero or the concept is marked captured.
                ' Otherwise 19 and EX19 keep their prior values.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                    If .Item("19").Cap2 <> 0 Then
                        ' Cap2 is used as the day count with no check of worker type, department,
                        ' job or rest day.
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        LimiteExento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Only the excess over base * days is taxed and added to PGR1. Example:
                        ' Total 500, base 100, Cap2 3: 300 is exempt and 200 goes to PGR1.
                        If .Item("19").Total > (LimiteExento * .Item("19").Cap2) Then
                            .Item("EX19").Total = (LimiteExento * .Item("19").Cap2)
                            .Item("PGR1").Total += (.Item("19").Total - (LimiteExento * .Item("19").Cap2))
                            .Item("19").Exento = (LimiteExento * .Item("19").Cap2)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' The key and the parameter lists are wrapped in commas, so only a whole
                        ' listed code counts as excluded; a blank code never does.
                        If mTRABAJADOR.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                            ' On an excluded worker, Capturado is cleared and the method exits at
                            ' once. Total and EX19 are not recalculated and keep whatever they
                            ' held.
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        ' A worker whose first or second rest day is "DOMINGO" (compared as
                        ' trimmed text) gets no 19 from Cap1, handled the same way as the
                        ' exclusion lists.
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' Same formula and exemption as the Cap2 branch, with Cap1 as the day
                        ' count.
                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        LimiteExento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > (LimiteExento * .Item("19").Cap1) Then
                            .Item("EX19").Total = (LimiteExento * .Item("19").Cap1)
                            .Item("PGR1").Total += (.Item("19").Total - (LimiteExento * .Item("19").Cap1))
                            .Item("19").Exento = (LimiteExento * .Item("19").Cap1)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the vacation amount 20A three ways. A captured 20A is paid from Cap1 days or the
    ''' Cap2 amount. For settlement keys other than "F09", days are accrued since the last
    ''' anniversary. For "F09", days come from a factor table by whole years of service. Every path
    ''' ends at SiEsLaboral, which copies the day count into DVAC and, if concept 21 is still empty,
    ''' into 21's Cap1, so the prima vacacional formula called next uses the same days.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim Datos As System.Data.DataTable
            Dim DatosDRow As System.Data.DataRow
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20A").Capturado Then
                        If .Item("20A").Cap1 <> 0 Then
                            ' Cap1 is a number of days at SueldoDiario; otherwise Cap2 is taken as
                            ' the amount. All of it is taxed and added to PGR1.
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("20A").Total = .Item("20A").Cap2
                        End If
                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        ' The jump skips both computed paths but still runs the DVAC and concept
                        ' 21 update at SiEsLaboral.
                        GoTo SiEsLaboral
                    End If

                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' Concept 21 is cleared so the SiEsLaboral block refills it with this
                        ' run's proportional days instead of an earlier capture.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False
                        Dim Dias As Integer
                        Dim FINIQUITO As Double = 0
                        ' fnUltimoAniversario gives an anniversary of FechaIngreso. If FechaBaja
                        ' falls before it, the code steps back one year so the count starts at the
                        ' anniversary before the termination. Dias includes both end days.
                        Dim UltimoAniversario As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        If mFINIQUITO.FechaBaja < UltimoAniversario Then UltimoAniversario = DateAdd(DateInterval.Year, -1, UltimoAniversario)
                        Dias = DateDiff(DateInterval.Day, UltimoAniversario, mFINIQUITO.FechaBaja) + 1

                        ' PrestacionVacaciones is a yearly day entitlement spread per calendar
                        ' day. Example: 12 days and Dias 120 gives 12 / 365 * 120 ≈ 3.945 days; at
                        ' SueldoDiario 400 that is about 1578.08.
                        Dim Incremento As Double = mTRABAJADOR.PrestacionVacaciones / 365
                        Dim DiasProp As Double = FINIQUITO
                        DiasProp += (Incremento * Dias)
                        'ACUMULADOS Y SALDO APLICADO AL CONCEPTO
                        Dim Importe As Double = (DiasProp * mTRABAJADOR.SueldoDiario)
                        Dim PrimaVacaciones As Double = (Importe + .Item("20A").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100)
                        'APLICAMOS VALORES AL CONCEPTO
                        .Item("20A").Cap1 = DiasProp
                        .Item("20A").Total = Importe

                        ' The whole proportional amount is taxed, so all of it is added to PGR1.
                        .Item("PGR1").Total += Importe
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False
                        Dim Lejania As Integer

                        ' Service is counted in days, both ends included, and then turned into
                        ' years. Because Lejania is an Integer, assigning the quotient rounds it
                        ' to a whole number before Truncate runs. Example: 548 days gives 1.501,
                        ' which is stored as 2.
                        Lejania = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        Lejania = Lejania / 365
                        Lejania = Decimal.Truncate(Lejania)
                        ' Zero or negative years become 1, so the factor lookup always gets at
                        ' least year 1.
                        Lejania = IIf(Lejania <= 0, 1, Lejania)
                        Dim DiasProp As Double = 0
                        ' Only the first returned row is read. A DBNull VACACIONES_DIF gives 0
                        ' days. A Nothing table also leaves 0. A table with no rows raises an
                        ' exception on Rows(0), which the handler below reports.
                        Datos = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Lejania)
                        If Not Datos Is Nothing Then
                            DatosDRow = Datos.Rows(0)
                            DiasProp = IIf(Not IsDBNull(DatosDRow.Item("VACACIONES_DIF")), DatosDRow.Item("VACACIONES_DIF"), 0)
                        End If
                        ' The looked-up days are recorded in Cap1 so SiEsLaboral can pass them on.
                        ' The amount is days * SueldoDiario, fully taxed.
                        .Item("20A").Cap1 = DiasProp
                        'ACUMULADOS Y SALDO APLICADO AL CONCEPTO
                        .Item("20A").Total = DiasProp * mTRABAJADOR.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                End With
SiEsLaboral:
                ' DVAC receives 20A's day count. p_45A_ComplementoVales_FIN_ reads DVAC when
                ' counting paid days.
                mCONCEPTOS.Item("DVAC").Total = mCONCEPTOS.Item("20A").Cap1
                ' Concept 21 is seeded only when it has no Cap3 and is not captured. After the
                ' non-captured paths above have cleared it, this fills 21's Cap1 with 20A's days
                ' and marks it captured, which sends p_21_PRIMA_VACACIONAL_FIN_ to its captured
                ' branch.
                If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                        mCONCEPTOS.Item("21").Cap1 = mCONCEPTOS.Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the vacation balance 20B as days * SueldoDiario. The days come from the captured Cap1.
    ''' Otherwise, when mFINIQUITO.PagaVac is "SI", they come from the worker's row in
    ''' gdtVACACIONESSALDOS. With neither, every value is 0 and Total is 0. The whole amount is
    ''' recorded as taxed.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        Try
            With mCONCEPTOS
                Dim Dias As Integer = 0
                Dim Prestacion As Integer = 0
                Dim Duracion As Integer = 0
                Dim DataRows() As System.Data.DataRow

                If .Item("20B").Capturado Then
                    Dias = .Item("20B").Cap1
                Else
                    If mFINIQUITO.PagaVac = "SI" Then
                        ' Apostrophes in the worker key are doubled so the DataTable.Select filter
                        ' literal stays valid. Only the first matching row is used.
                        DataRows = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                        If DataRows.Length > 0 Then
                            ' SALDO is stored into an Integer, so a fractional balance is rounded
                            ' to whole days. A DBNull field raises an exception, which the handler
                            ' reports.
                            Dias = DataRows(0)!SALDO
                            Prestacion = DataRows(0)!PRESTACION
                            Duracion = DataRows(0)!DURACION

                            .Item("20B").Cap1 = Dias
                            .Item("20B").Cap2 = Prestacion
                            .Item("20B").Cap3 = Duracion

                        End If
                    End If

                End If
                'ACUMULADOS Y SALDO APLICADO AL CONCEPTO
                .Item("20B").Cap1 = Dias
                .Item("20B").Cap2 = Prestacion
                .Item("20B").Cap3 = Duracion

                ' Example: a balance of 7 days at SueldoDiario 400 gives 2800, all of it taxed.
                .Item("20B").Total = Dias * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between the two inherited prima vacacional formulas. The captured one runs when
    ''' concept 21 is captured or has a Cap3. The proportional one runs otherwise. When
    ''' p_20A_VacacionesProporcion has run first, it has usually marked 21 as captured with its
    ''' days, so the captured formula is the one normally reached.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("21").Capturado = True Or .Item("21").Cap3 <> 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the aguinaldo 30 and then its exemption. The amount comes from capture, from days
    ''' worked this year less counted absences (settlement keys other than "F09"), or from an
    ''' AGUINALDO_DIF factor by years of service ("F09"). The exemption ceiling is 30 days of the
    ''' chosen base, less the EX30 already accumulated in the year from mANUALES.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim f As DateTime
            Dim dias As Integer
            Dim diasA As Integer
            Dim Incremento As Double
            Dim DiasProp As Integer
            Dim Importe As Double

            With mCONCEPTOS
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        ' A captured 30 is taken as an amount: Cap1 first, then Cap2, otherwise 0.
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' The start is January 1 of the year of FechaBaja. A later hire date
                        ' replaces it.
                        f = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                        If mFINIQUITO.FechaIngreso >= f Then
                            f = mFINIQUITO.FechaIngreso
                        End If
                        ' Only absence types F, P, X and S between the start date and FechaBaja
                        ' are subtracted. Each matching row counts as one day.
                        Dim mAUSENTISMOS As DataTable = mTRABAJADOR.GetAusentismos()
                        Dim AusentismodRows() As DataRow = Nothing
                        Dim strBuscaAbsoluto As String
                        Dim TotalAusentismos As Integer = 0

                        If Not mAUSENTISMOS Is Nothing Then
                            ' Dates are written as #MM/dd/yyyy# literals, the form
                            ' DataTable.Select expressions use for dates.
                            strBuscaAbsoluto = "(fecha_ausentismo>=#" & Format(f, "MM/dd/yyyy") & "#) AND " &
                                                "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " &
                                                "(tipo_ausentismo IN ('F','P','X','S'))"
                            AusentismodRows = mAUSENTISMOS.Select(strBuscaAbsoluto)
                            TotalAusentismos = AusentismodRows.Length
                        End If
                        ' Days are counted with both ends included, then reduced by the absences.
                        ' Example: 100 days with 4 absences gives 96.
                        dias = DateDiff(DateInterval.Day, f, mFINIQUITO.FechaBaja) + 1
                        dias = dias - TotalAusentismos

                        ' PrestacionAguinaldo days per year are spread per calendar day. Example:
                        ' 15 / 365 * 96 ≈ 3.945 days; at SueldoDiario 400 that is about 1578.08.
                        Incremento = mTRABAJADOR.PrestacionAguinaldo / 365
                        DiasProp = dias
                        Importe = Incremento * DiasProp * mTRABAJADOR.SueldoDiario
                        'APLICAMOS VALORES AL CONCEPTO
                        .Item("30").Cap3 = dias
                        .Item("30").Cap1 = (Incremento * DiasProp)
                        .Item("30").Total = Importe
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        Dim LejaniaInc As Integer
                        Dim FINIQUITO As Integer
                        ' Years of service are derived the same way as for 20A: inclusive days
                        ' divided by 365, stored to an Integer, truncated, and at least 1.
                        LejaniaInc = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        LejaniaInc = LejaniaInc / 365
                        LejaniaInc = Decimal.Truncate(LejaniaInc)
                        LejaniaInc = IIf(LejaniaInc <= 0, 1, LejaniaInc)
                        FINIQUITO = 0
                        Dim tb As DataTable
                        Dim mRow As DataRow
                        tb = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", LejaniaInc)
                        If Not tb Is Nothing Then
                            mRow = tb.Rows(0)
                            ' FINIQUITO is an Integer, so a fractional AGUINALDO_DIF is rounded
                            ' when stored. A missing table or a DBNull value leaves 0.
                            FINIQUITO = IIf(Not IsDBNull(mRow.Item("AGUINALDO_DIF")), mRow.Item("AGUINALDO_DIF"), 0)
                        End If
                        .Item("30").Cap1 = FINIQUITO
                        .Item("30").Total = (FINIQUITO * mTRABAJADOR.SueldoDiario)
                    End If
                End If

                ' The yearly ceiling is 30 days of UMA_Diario or SalarioMinimoDf. It is reduced by
                ' the EX30 already accumulated for the year and never goes below 0. Example: a
                ' base of 100 gives 3000; with 1000 accumulated, 2000 remains.
                Dim LimiteExento As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                LimiteExento = LimiteExento - mANUALES.Item("EX30").AcumuladoAnual
                LimiteExento = IIf(LimiteExento < 0, 0, LimiteExento)
                ' Above the remaining ceiling, only the ceiling is exempt. Example: Total 2500
                ' with 2000 left gives 2000 exempt and 500 taxed.
                If .Item("30").Total > LimiteExento And LimiteExento > 0 Then
                    .Item("EX30").Total = LimiteExento
                    .Item("30").Exento = LimiteExento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ' Below the remaining ceiling, the whole amount is exempt. Example: Total 1500
                ' with 2000 left is fully exempt.
                ElseIf .Item("30").Total < LimiteExento And LimiteExento > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf LimiteExento = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes indemnification 32 as a day count times a daily rate, recording the days in Cap1.
    ''' Settlement key "F05" always takes the computed branch and uses 32's own Cap3 as the daily
    ''' rate instead of SueldoDiario. The computed branch takes the first non-zero source among
    ''' AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias and AntiguedadDias. If all four are
    ''' 0, Total is left unchanged.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                ' The condition uses And, so a captured 32 under "F05" still falls through to the
                ' computed branch below.
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        ' Captured values are tried in order: Cap1 as days at SueldoDiario, then
                        ' Cap2 as an amount, then Cap3 as an amount, otherwise 0.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' A fixed amount is converted back to days for Cap1. Example: 12000 at
                            ' SueldoDiario 400 gives 30.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months count as 30 days each. Example: 3 months gives Cap1 90 and,
                            ' at SueldoDiario 400, Total 36000.
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = (mFINIQUITO.IndeminizacionDias) * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = (mFINIQUITO.AntiguedadDias) * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        ' Under "F05", Cap3 must already hold the daily rate, because it both
                        ' divides the fixed amount and multiplies the day counts below.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = (mFINIQUITO.IndeminizacionDias) * .Cap3
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = (mFINIQUITO.AntiguedadDias) * .Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 32A from a per-year factor, DiasProp. That factor is the captured Cap1, or else
    ''' AntiguedadDias / 365, rounded up to the next whole number when its fraction is 0.49 or more
    ''' and otherwise left fractional. Example: 2010 days gives 5.507, rounded to 6; 2000 days gives
    ''' 5.479, which is kept. For settlement key "F03", or a worker Antiguedad of 15 or more, Cap1
    ''' becomes DiasProp * Antiguedad * 365 and Total becomes that times SueldoDiario, replacing any
    ''' captured Total. The whole amount is recorded as taxed.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        Try
            With mCONCEPTOS
                Dim LimiteExento As Double = IIf(.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim DiasProp As Double
                If .Item("32A").Capturado Then
                    DiasProp = .Item("32A").Cap1
                    ' A captured 32A takes Cap2 as the amount. The recalculation further down can
                    ' still replace it when its conditions hold.
                    .Item("32A").Total = .Item("32A").Cap2

                Else
                    DiasProp = mFINIQUITO.AntiguedadDias
                    DiasProp = DiasProp / 365
                    ' Decimal.Truncate takes the whole years. Only a fraction of 0.49 or more is
                    ' rounded up.
                    If (DiasProp - Decimal.Truncate(DiasProp)) >= 0.49 Then
                        DiasProp = Decimal.Truncate(DiasProp) + 1
                    Else
                        DiasProp = mFINIQUITO.AntiguedadDias / 365
                    End If
                End If
                If DiasProp > 0 Then
                    ' Both conditions use the same formula, so when both hold, the second simply
                    ' writes the same values again.
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        .Item("32A").Cap1 = DiasProp * (mTRABAJADOR.Antiguedad * 365)
                        .Item("32A").Total = (mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1)
                    End If
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        .Item("32A").Cap1 = DiasProp * (mTRABAJADOR.Antiguedad * 365)
                        .Item("32A").Total = (mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1)
                    End If

                End If


                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' 32B is set only when captured, from Cap1 as an amount. Otherwise its Total is left as it
    ''' was.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes seniority pay 33 on a daily rate capped at twice the chosen base. A captured Cap1
    ''' is a day count, a captured Cap2 is an amount. Otherwise it is computed for settlement key
    ''' "F03" or a worker Antiguedad of 15 or more, as years times mFINIQUITO.PrimaAntiguedad times
    ''' the capped rate. Years take mFINIQUITO.Antiguedad, rounded up when the fraction is 0.49 or
    ''' more and truncated otherwise. Exento and Gravado are not set here; c_EXENTOS_INDEMNIZACION_
    ''' is called right after in ProcesarCalculoFiniquito.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim Antiguedad As Double
            ' Unlike concepts that test the Boolean Exento_UMA, this concept's base is chosen by
            ' comparing AplicaUma with the text "SI".
            Dim LimiteExento As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS
                If .Item("33").Capturado Then
                    If .Item("33").Cap1 <> 0 Then
                        ' The daily rate is the lower of SueldoDiario and twice the base. Example:
                        ' a base of 100 caps the rate at 200, so a wage of 400 is paid at 200.
                        If mTRABAJADOR.SueldoDiario > (LimiteExento * 2) Then
                            .Item("33").Total = (.Item("33").Cap1) * (LimiteExento * 2)
                        Else
                            .Item("33").Total = (.Item("33").Cap1) * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Item("33").Cap2 <> 0 Then
                        .Item("33").Total = .Item("33").Cap2
                    Else
                        .Item("33").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        Antiguedad = mFINIQUITO.Antiguedad
                        ' Example: Antiguedad 7.5 becomes 8, and 7.3 becomes 7.
                        If (Antiguedad - Decimal.Truncate(Antiguedad)) >= 0.49 Then
                            Antiguedad = Decimal.Truncate(Antiguedad) + 1
                        Else
                            Antiguedad = Decimal.Truncate(Antiguedad)
                        End If

                        If mTRABAJADOR.SueldoDiario > (LimiteExento * 2) Then
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            ' Example: rate capped at 200, PrimaAntiguedad 12, 8 years gives 200 *
                            ' 12 * 8 = 19200. Cap1 records PrimaAntiguedad.
                            .Item("33").Total = ((LimiteExento * 2) * (mFINIQUITO.PrimaAntiguedad) * (Antiguedad))
                        Else
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * (Antiguedad)
                        End If
                    End If
                    ' Same computation as the "F03" branch. When both conditions hold, the result
                    ' is simply written again with the same values.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        Antiguedad = mFINIQUITO.Antiguedad
                        If (Antiguedad - Decimal.Truncate(Antiguedad)) >= 0.49 Then
                            Antiguedad = Decimal.Truncate(Antiguedad) + 1
                        Else
                            Antiguedad = Decimal.Truncate(Antiguedad)
                        End If
                        If mTRABAJADOR.SueldoDiario > (LimiteExento * 2) Then
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = ((LimiteExento * 2) * (mFINIQUITO.PrimaAntiguedad) * (Antiguedad))
                        Else
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * (Antiguedad)
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 40B takes Cap1 as the amount. Whatever Total 40B then holds, including a value
    ''' from an earlier formula, is added to PGR1 and recorded as fully taxed.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If

                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 41A takes Cap2 when non-zero, otherwise Cap1, and the same amount is copied into
    ''' 53E. PGR1 receives 41A's Total on every call, captured or not.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total

                End If
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 41C pays Cap1 days at SueldoDiario and copies that amount into 40B as fully
    ''' taxed. In ProcesarCalculoFiniquito, p_40B_PREMIO_PUNTUALIDAD_A_FIN_ has already run by then,
    ''' so this 40B value is not added to PGR1 by that method. 41C's own Total is added to PGR1
    ''' here.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento


                End If
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 44 as a fully exempt amount. When captured, the first non-zero of Cap1, Cap2 and Cap3
    ''' is used. Otherwise the balance of saldo "54" is used, plus this period's concept 42 Total.
    ''' EX44 is assigned here, while p_44A_LiquidacionFondoAhorroEmpresa adds to it, so this method
    ''' has to run first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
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
                    ' When saldo "54" is missing, Total and Exento keep their prior values and
                    ' only 42 is added. Example: balance 5000 and 42 at 300 gives 5300, all
                    ' exempt.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Company counterpart of concept 44: the same capture rules, but using saldo "54A". Its exempt
    ''' amount is added to the EX44 already set by p_44_LiquidacionFondoAhorroTrabajador.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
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
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If

                    ' Concept 42's period Total is added here as well, so it appears in both 44
                    ' and 44A when both are computed.
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total

                    mCONCEPTOS.Item("EX44").Total += .Exento

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes food vouchers 45 and mirrors them into 49 and EX49. The day count is DNOM when
    ''' present, otherwise DVIG, plus SEPD and DPEND. A captured 45 takes Cap1 as the amount and is
    ''' fully exempt. A computed 45 is SueldoDiario * days * a factor: ValesDespensaSp for worker
    ''' types starting with "S", ValesDespensaCp for the rest. It is exempt only up to the chosen
    ''' base times the days.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim DiasT As Integer
                        Dim ValeDescansos As Double
                        Dim LimiteExento As Double
                        Dim ValeDbase As Double
                        Dim Vale As Double
                        Dim DiasVig As Integer
                        Dim exe As Double

                        Dim Fechota As Date
                        Dim FechaIni As Date
                        Dim LimiteUMA As Double
                        Dim QUERY As String
                        Dim DATAROW() As System.Data.DataRow
                        Dim TABLA As System.Data.DataTable
                        Dim QUERYQ As String
                        Dim Dias As Double
                        Dim rvigentesMA1 As Double = 0
                        rvigentesMA1 = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        Dim rvigentesMA As Double = 0
                        rvigentesMA = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        Dim CLAVEMES As String

                        rvigentesMA1 = rvigentesMA1 + rvigentesMA


                        'verificar vales
                        If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                            DiasT = .Item("DVIG").Total
                        ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                            DiasT = .Item("DNOM").Total
                        ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                            DiasT = .Item("DNOM").Total
                        End If
                        'QUINCENAL LUNES A SABADO
                        DiasT = DiasT + .Item("SEPD").Total + .Item("DPEND").Total
                        LimiteExento = IIf(.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Multiplying by 30 and dividing by 30 cancels, leaving base * DiasT.
                        ' Example: a base of 100 and 15 days gives 1500.
                        LimiteUMA = LimiteExento * 30
                        LimiteUMA = (LimiteUMA / 30) * DiasT
                        Vale = 0
                        ' 45 is zeroed first, so a run that throws before the branches leaves 0
                        ' rather than an old amount.
                        .Item("45").Total = Vale

                        If .Item("45").Capturado = True Then
                            Vale = .Item("45").Cap1
                            .Item("45").Total = Vale
                            .Item("49").Total = .Item("45").Total
                            .Item("EX49").Total = Vale
                            .Item("49").Exento = Vale
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                        Else

                            Dim Limite As Double

                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                Limite = gPARAMS02.ValesDespensaSp
                            Else
                                Limite = gPARAMS02.ValesDespensaCp
                            End If
                            ' Example: SueldoDiario 400, 15 days and a factor of 0.1 gives 600.
                            ' Against a 1500 ceiling, all 600 is exempt in 49 and EX49.
                            Vale = mTRABAJADOR.SueldoDiario * DiasT * Limite

                            .Item("45").Total = Vale

                            exe = IIf(.Item("45").Total <= LimiteUMA, .Item("45").Total, LimiteUMA)
                            .Item("49").Total = .Item("45").Total
                            .Item("EX49").Total = exe
                            .Item("49").Exento = exe
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 45A only when it is captured; otherwise it ends at 0. Cap2 is used as a direct
    ''' amount. Cap1 is prorated by the days counted this run: by 30 for CategoriaFactor "C", by the
    ''' days in the month of FechaInicial for all others. The prorated value is capped at 30 days of
    ''' the chosen base, rounded. The result is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                ' Zeroing first means a non-captured 45A adds 0 to PGR1.
                .Item("45A").Total = 0
                'CARGAR KARDEX

                mTRABAJADOR.LoadKardexBasico()

                Dim DiasMes As Double
                Dim TotalDias As Double
                Dim dias As Double
                Dim Ndias As Double
                Dim LimiteUMA As Double

                DiasMes = Date.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))

                ' Paid days are DVIG + DVAC + SEPD + DPEND - DAUS + DIASO from this run. DVAC here
                ' comes from p_20A_VacacionesProporcion.
                TotalDias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                TotalDias = TotalDias - mCONCEPTOS.Item("DAUS").Total
                TotalDias = TotalDias + mCONCEPTOS.Item("DIASO").Total

                Ndias = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                Ndias = Ndias - mANUALES.Item("DAUS").AcumuladoMensual
                Ndias = Ndias + mANUALES.Item("DIASO").AcumuladoMensual

                dias = TotalDias + Ndias

                Dim mUMA As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                LimiteUMA = mUMA * 30
                ' Math.Round with no mode rounds halves to even. Example: 2994.5 becomes 2994.
                LimiteUMA = Math.Round(LimiteUMA, 0)

                If .Item("45A").Capturado = True Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            ' Example: Cap1 900, TotalDias 10, category "C" gives 300; in a 31-day
                            ' month, any other category gives about 290.32.
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * TotalDias
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / DiasMes) * TotalDias
                        End If
                        ' Only the prorated Cap1 path is capped; a Cap2 amount is used as given.
                        If .Item("45A").Total > LimiteUMA Then
                            .Item("45A").Total = LimiteUMA
                        End If
                    End If

                Else
                    'se quitó esta condición porque no debe de carga el cálculo de lo que se debió de pagar dependiendo del tipo de trabajador
                End If
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 49Y from the first non-zero of Cap1, Cap2 and Cap3 when captured. Otherwise it uses
    ''' saldo "64" when that exists; if not, Total keeps its prior value.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Y")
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
                Else
                    If mSALDOS.Item("64") IsNot Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 49Z changes only when captured, taking the first non-zero capture field or 0.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Z")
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
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable so a derived class can replace the settlement tax step. Here it only delegates
    ''' to CalculaISRFiniquitoIncisoC with the AplicaPagoSubs flag passed in.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 53 takes Cap1. Otherwise it copies 45's Total, with a negative value turned into
    ''' 0. It relies on p_45_ValesDespensa_FIN having run earlier in the same pass.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    If .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A computed 54B is saldo "54" plus saldo "54A" plus twice concept 42's period Total, less the
    ''' 54B already accumulated in the year. Example: 5000 + 4000 + 2 * 300 - 1000 = 8600. It is
    ''' computed only when saldo "54" exists; otherwise Total keeps its prior value.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim FondoAcumuladoAnualTrabajador As Double = mANUALES("54B").AcumuladoAnual

            With mCONCEPTOS.Item("54B")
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
                Else
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = (mSALDOS("54").Saldo + mSALDOS("54A").Saldo + (mCONCEPTOS("42").Total * 2)) - FondoAcumuladoAnualTrabajador
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 58. It is zeroed first, then set from Cap1 when captured. Otherwise it is computed
    ''' only when DVIG is non-zero, with rules that depend on company and branch keys.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim LimiteExento As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    .Item("58").Total = 0
                    If .Item("58").Capturado Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        If .Item("DVIG").Total <> 0 Then
                            ' And binds tighter than Or, so this condition reads as two
                            ' alternatives. The first is CategoriaFactor "S", a non-zero
                            ' CuotaSindicalMonto and a company outside the listed keys. The second
                            ' is company "005" with a branch other than "005". Either one gives
                            ' the fixed CuotaSindicalMonto.
                            If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR.ClaveCompania.Trim <> "001" And
                            mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And
                            mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012" And mTRABAJADOR.ClaveCompania.Trim <> "009") Or
                            mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005" Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                                    ' For company "003", 3 percent of SueldoDiario per DNOM day.
                                    ' Example: 400 * 0.03 = 12, times 15 days gives 180.
                                    .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03) * .Item("DNOM").Total
                                End If
                                If mTRABAJADOR.ClaveCompania.Trim = "009" And .Item("DNOM").Total > 0 Then
                                    ' For company "009" with DNOM days, twice CuotaSindicalMonto
                                    ' less the 58A accumulated this month.
                                    .Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mANUALES("58A").AcumuladoMensual
                                End If
                            End If
                        End If

                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For companies "009" and "012", CategoriaFactor "S" and at least one DNOM day: a captured 58A
    ''' takes Cap1. Otherwise the month's accumulated 58A is topped up to 69. Example: 40
    ''' accumulated gives 29. At or above 69, and for other workers, Total is left unchanged.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                                    If mCONCEPTOS.Item("58A").Capturado = True Then
                                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                    Else
                                        If mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                            mCONCEPTOS.Item("58A").Total = (69 - mANUALES.Item("58A").AcumuladoMensual)
                                        End If
                                    End If
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 58A for 58B, but topping the month's accumulated amount up to 5. Example: 2
    ''' accumulated gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" And mCONCEPTOS("DNOM").Total >= 1 Then
                                    If mCONCEPTOS.Item("58B").Capturado = True Then
                                        mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                    Else
                                        If mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                            mCONCEPTOS.Item("58B").Total = (5 - mANUALES.Item("58B").AcumuladoMensual)
                                        End If
                                    End If
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 66 is computed only when 56 has a non-zero Total; otherwise it is 0. A captured 66 uses the
    ''' first non-zero capture field. A computed 66 tops the bimonthly accumulated amount up to
    ''' PolizaSeguroInfonavit. Example: a policy of 15 with 10 accumulated gives 5.
    ''' ProcesarCalculoFiniquito calls this only when DVIG is positive.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("56").Total <> 0 Then
                            If .Item("66").Capturado Then
                                If .Item("66").Cap1 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap1
                                ElseIf .Item("66").Cap2 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap2
                                ElseIf .Item("66").Cap3 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap3
                                Else
                                    .Item("66").Total = .Item("66").Cap1
                                End If
                            Else
                                If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                Else
                                    .Item("66").Total = 0
                                End If
                            End If
                        Else
                            .Item("66").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' 99 is set from Cap1 only when captured. Otherwise its Total is left as it was.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim DiasV, Diasp As Integer
                    DiasV = 0
                    Diasp = 0


                    Dim mFINI As DateTime
                    Dim mFFIN As DateTime
                    If .Item("DINCAP").Capturado Then
                        .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    Else
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            mFINI = mPERIODO.FechaCorteInicial
                            mFFIN = mPERIODO.FechaCorteFinal
                        Else
                            mFINI = mPERIODO.FechaInicial
                            mFFIN = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= mFINI And mTRABAJADOR.FechaUltimoMov <= mFFIN Then
                            mFINI = mTRABAJADOR.FechaUltimoMov
                        End If

                        Dim mAUSENTISMOS As DataTable = mTRABAJADOR.GetAusentismos()
                        Dim AusentismodRows() As DataRow = Nothing
                        Dim strBuscaAbsoluto As String
                        Dim TotalAusentismos As Integer = 0

                        If Not mAUSENTISMOS Is Nothing Then
                            strBuscaAbsoluto = "(fecha_ausentismo>=#" & Format(mFINI, "MM/dd/yyyy") & "#) AND " &
                                                "(fecha_ausentismo<=#" & Format(mFFIN, "MM/dd/yyyy") & "#) AND " &
                                                "(tipo_ausentismo IN ('I'))"
                            AusentismodRows = mAUSENTISMOS.Select(strBuscaAbsoluto)
                            TotalAusentismos = AusentismodRows.Length
                        End If

                        ' Each matching row counts as one day. With no absence table, the count is
                        ' 0.
                        .Item("DINCAP").Total = TotalAusentismos
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absence days. A captured DIASF takes Cap1. Otherwise the count is made
    ''' only when PagoVigencia is "NO"; for any other setting, DIASF keeps its prior values.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim NumFaltas As Integer
                    NumFaltas = 0

                    If .Item("DIASF").Capturado Then
                        .Item("DIASF").Total = .Item("DIASF").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim strBuscaAbsoluto As String
                            Dim AusientismodRows() As System.Data.DataRow
                            Dim qIni As DateTime
                            Dim qFin As DateTime

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                qIni = mPERIODO.FechaCorteInicial
                                qFin = mPERIODO.FechaCorteFinal
                            Else
                                qIni = mPERIODO.FechaInicial
                                qFin = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= qIni And mTRABAJADOR.FechaUltimoMov <= qFin Then
                                qIni = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' The filter is on the worker key alone, with apostrophes doubled, and
                            ' each row of gdtFALTAS that matches counts as one absence.
                            strBuscaAbsoluto = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "')"
                            AusientismodRows = gdtFALTAS.Select(strBuscaAbsoluto)

                            NumFaltas = AusientismodRows.Length
                            ' For payroll type "1", the count is capped at 6. Example: 8 rows give
                            ' 6.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And NumFaltas > 6 Then
                                NumFaltas = 6
                            End If
                            .Item("DIASF").Cap1 = NumFaltas
                            .Item("DIASF").Total = NumFaltas
                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG. A non-zero or captured Cap1 is used as is. Otherwise DVIG is DiasTrabajados less
    ''' the vacation days in DVAC. With PagoConfianza, a worker type other than "SA", a period
    ''' marked IsMesFin of at least 15 days and more than 15 days worked, the base is 15. Example:
    ''' 16 worked, DVAC 3, 16-day period gives 15 - 3 = 12. A negative result becomes 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim DiasTrab As Integer = 0
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else

                            If gPARAMS02.PagoConfianza Then

                                If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
                                    If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                        .Item("DVIG").Total = 15 - mCONCEPTOS.Item("DVAC").Total
                                    Else
                                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mCONCEPTOS.Item("DVAC").Total
                                    End If
                                Else
                                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mCONCEPTOS.Item("DVAC").Total
                                End If

                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mCONCEPTOS.Item("DVAC").Total

                            End If
                        End If
                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between the cut-off dates into DAUS,
    ''' then subtracts DAUS from DVIG, with a floor of 0. DVIG must already hold the worked days,
    ''' and calling this twice subtracts the absences twice.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim Mesvigente As Integer = mPERIODO.FechaCorteFinal.Month.ToString - 1
                        Dim AnioVigente As Integer = mPERIODO.FechaCorteFinal.Year.ToString
                        If Mesvigente <= 0 Then
                            Mesvigente = 12
                            AnioVigente = AnioVigente - 1
                        End If
                        Dim Datavigente As Date = "23/" & Mesvigente & "/" & AnioVigente
                        Dim dataacumula As Date = "22/" & mPERIODO.FechaCorteFinal.Month.ToString & "/" & mPERIODO.FechaCorteFinal.Year.ToString
                        Dim mAUSENTISMOS As DataTable = mTRABAJADOR.GetAusentismos()
                        Dim AusentismodRows() As DataRow = Nothing
                        Dim strBuscaAbsoluto As String
                        Dim TotalAusentismos As Integer = 0

                        If Not mAUSENTISMOS Is Nothing Then
                            strBuscaAbsoluto = "(fecha_ausentismo>=#" & Format(.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " &
                                                "(fecha_ausentismo<=#" & Format(.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " &
                                                "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                            AusentismodRows = mAUSENTISMOS.Select(strBuscaAbsoluto)
                            TotalAusentismos = AusentismodRows.Length
                        End If

                        ' DAUS is replaced, not accumulated, so it always holds this call's count.
                        mCONCEPTOS.Item("DAUS").Total = 0
                        mCONCEPTOS.Item("DAUS").Total = TotalAusentismos

                        mCONCEPTOS.Item("DVIG").Total -= mCONCEPTOS.Item("DAUS").Total
                        If mCONCEPTOS.Item("DVIG").Total < 0 Then mCONCEPTOS.Item("DVIG").Total = 0

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net pay TOTA (PERC - DEDU) to whole units. The difference is kept in REDO and
    ''' added to DEDU so PERC - DEDU still equals TOTA. Example: 8500.40 gives TOTA 8500, REDO 0.40;
    ''' 8500.60 gives TOTA 8501, REDO -0.60. Math.Round rounds halves to even, so 8500.50 gives
    ''' 8500.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Dim TotaV As Double = .Item("TOTA").Total
                TotaV = Math.Round(TotaV, 0)
                Dim VDif As Double = .Item("TOTA").Total - TotaV
                VDif = Math.Round(VDif, 2)
                .Item("REDO").Total = VDif
                .Item("TOTA").Total = TotaV
                .Item("DEDU").Total += .Item("REDO").Total

            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Wrapper that calls EXENTOS_INDEMNIZACION_G_ inside its own error handler.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Call EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs a full settlement for one worker. Day counters come first, because the earnings
    ''' formulas read DVIG, DNOM, DVAC, SEPD and DAUS. Then all earnings are computed, and the PERC,
    ''' EXEN and PGR1 totals are built. Balances and deductions follow, including tax and social
    ''' security, then provisions and the final totals. Each formula handles its own errors, so one
    ''' failure does not stop the later steps, which will read whatever that formula left behind.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO,
                                        ByVal LiqPrestamos As Boolean)
        Try
            '^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^
            '                       C A L C U L O        F I N I Q U I T O
            '^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^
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

            ' SEPD is computed only for "SEMANAL" periods whose payroll type is not "6"; otherwise
            ' it keeps its prior value for the formulas that read it.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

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
            ' Hours and Sunday concepts add their taxed parts to PGR1, so they must run before
            ' c_PGR1_PERCEPCION_GRAVADA_ below.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'SE COMPENSO ESTO PARA QUE SI APLIQUE, 
            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 20A runs before 21 because it sets DVAC and seeds concept 21's days, which decide
            ' the branch taken by p_21_PRIMA_VACACIONAL_FIN_.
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
            ' The aguinaldo exemption reads EX30 accumulated for the year from mANUALES.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Runs after 32, 32A, 32B and 33 have their Totals, since it works out their exemption
            ' as a group.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 41C writes 40B after p_40B_PREMIO_PUNTUALIDAD_A_FIN_ has already added 40B to PGR1.
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 45 runs after the day counters and before 45A and d_53_VALES_DESPENSA_FIN, which
            ' read the day totals and 45 respectively.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The earnings, exemption and taxed totals are built after every earnings formula, so
            ' the tax step below sees them complete.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' The settlement object decides whether AplicaPagoSubs is passed to the tax
            ' calculation.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The credit deduction runs only when DVIG is positive. d_66_SEGURO_VIVIENDA_FIN_
            ' later depends on 56 having a Total.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The three union-related deductions run in this order because the "009" rule in 58
            ' reads the 58A accumulated for the month from mANUALES, not the 58A computed here.
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Provisions are computed after all earnings and deductions.
            c_PIMSP_PROVISION_IMSS_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c_PINFP_PROVISION_INFONAVIT_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC and DEDU are recomputed last, so the final totals include every deduction and
            ' provision step run above.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

End Class
