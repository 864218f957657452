' Computes the concept amounts of a worker's final settlement. Each method reads and writes
' entries of one shared CLS_COLLECTION_CONCEPTOS, looked up by code, and uses the global gPARAMS02
' parameters and global data tables. Amounts are split into Exento and Gravado, and running
' accumulators such as PGR1, PGR3, EXEN and the EX-prefixed entries are added to along the way.
' ProcesarCalculoFiniquito fixes the order: day counters first, then perceptions and their
' exemptions, then the perception and gravado totals, then taxes and deductions, then provisions
' and the final totals. Every method catches its own exceptions, shows them in a MessageBox and
' returns, so a failed step leaves its concept partly written and the run goes on.
Imports System.Math


''' <summary>
''' Inherits CLS_TORLERA. The methods marked Overridable can be replaced by a subclass without
''' changing the call order in ProcesarCalculoFiniquito.
''' </summary>
Public Class CLS_TORLERA_fin
    Inherits CLS_TORLERA
    Dim OPERACION As String

    ''' <summary>
    ''' Prices captured overtime for concepts 10, 11, 17 and 18 and splits each into exempt and
    ''' taxed parts. The exempt parts of 10, 17 and 18 share one cap: each later block subtracts the
    ''' EX entries the earlier blocks left, so the blocks must stay in this order.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            With CONCEPTOS
                ' EX10 is cleared here because the 17 and 18 blocks subtract it from their own
                ' cap. Concepts 17 and 18 are not cleared, so if neither of their Cap rules
                ' applies their Total keeps its earlier value.
                CONCEPTOS("10").Total = 0
                CONCEPTOS("11").Total = 0
                CONCEPTOS("EX10").Total = 0

                ' The exemption multiplier depends only on concept 10's Cap1: under 9 gives 1, 9
                ' or more gives 2. The 17 and 18 blocks reuse this same value.
                Dim COEF_His As Integer = IIf(CONCEPTOS("10").Cap1 < 9, 1, 2)
                ' CALCULO DE LAS PRIMERAS 9 HORAS EXTRAS   "CAPTURA"
                If CONCEPTOS("10").Capturado Then
                    ' Cap1 counts hours, paid at double the hourly rate (daily wage / 8). For
                    ' example, SueldoDiario 400 and Cap1 4 give 50 × 2 × 4 = 400. When Cap1 and
                    ' Cap2 are both nonzero, neither rule applies and Total stays at the 0 set
                    ' above.
                    If CONCEPTOS("10").Cap1 <> 0 And CONCEPTOS("10").Cap2 = 0 Then CONCEPTOS("10").Total = (TRABAJADOR.SueldoDiario / 8) * 2 * CONCEPTOS("10").Cap1
                    ' With Cap1 at 0, Cap2 is taken as a ready amount rather than a count of
                    ' hours.
                    If CONCEPTOS("10").Cap1 = 0 And Not (CONCEPTOS("10").Cap2 = 0) Then CONCEPTOS("10").Total = CONCEPTOS("10").Cap2

                    'POLIGONO EXENTO DE LAS PRIMERAS HORAS EXTRAS
                    Dim POXH As Double = IIf(CONCEPTOS("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Cap on the exempt part. Example: POXH 100 and COEF_His 1 give 500; with
                    ' COEF_His 2 it becomes 1000.
                    Dim EXEN1 As Double = (POXH * 5) * COEF_His

                    ' A worker earning at most SalarioMinimoDf per day has the whole amount
                    ' exempt, and nothing is added to PGR1.
                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        CONCEPTOS("EX10").Total = CONCEPTOS("10").Total
                        CONCEPTOS("10").Exento = CONCEPTOS("10").Total
                        CONCEPTOS("10").Gravado = CONCEPTOS("10").Total - CONCEPTOS("10").Exento
                    Else
                        ' Half of the amount is exempt while that half fits under the cap.
                        ' Example: Total 400 gives a half of 200, which is at most 500, so EX10 is
                        ' 200, PGR1 grows by 200 and Gravado is 200.
                        If CONCEPTOS("10").Total / 2 <= EXEN1 Then
                            CONCEPTOS("EX10").Total = CONCEPTOS("10").Total / 2
                            CONCEPTOS("PGR1").Total += CONCEPTOS("10").Total / 2
                            CONCEPTOS("10").Exento = CONCEPTOS("10").Total / 2
                            CONCEPTOS("10").Gravado = CONCEPTOS("10").Total - CONCEPTOS("10").Exento
                        Else
                            ' When half the amount exceeds the cap, only the cap is exempt.
                            ' Example: Total 1600 gives a half of 800, which is over 500, so EX10
                            ' is 500 and the remaining 1100 goes to PGR1 and Gravado.
                            CONCEPTOS("EX10").Total = EXEN1
                            CONCEPTOS("PGR1").Total += CONCEPTOS("10").Total - EXEN1
                            CONCEPTOS("10").Exento = EXEN1
                            CONCEPTOS("10").Gravado = CONCEPTOS("10").Total - CONCEPTOS("10").Exento
                        End If
                    End If
                End If

                ' CALCULO DE LAS PRIMERAS 3 HORAS EXTRAS TRIPLES    "CAPTURA"
                If CONCEPTOS("11").Capturado Then
                    ' Triple hours: Cap1 hours × hourly rate × 3. The whole amount is taxed and
                    ' goes to PGR1.
                    CONCEPTOS("11").Total = (TRABAJADOR.SueldoDiario / 8) * 3 * CONCEPTOS("11").Cap1

                    CONCEPTOS("PGR1").Total += CONCEPTOS("11").Total
                    CONCEPTOS("11").Exento = 0
                    CONCEPTOS("11").Gravado = CONCEPTOS("11").Total - CONCEPTOS("11").Exento
                End If

                ' CALCULO DE LAS HORAS EXTRAS DOBLES  "PROCESO"

                If CONCEPTOS("17").Capturado Then
                    ' Unlike concept 10, Cap1 here is multiplied by the full daily wage, not by
                    ' the hourly rate.
                    If CONCEPTOS("17").Cap1 <> 0 And CONCEPTOS("17").Cap2 = 0 Then CONCEPTOS("17").Total = TRABAJADOR.SueldoDiario * 2 * CONCEPTOS("17").Cap1
                    If CONCEPTOS("17").Cap1 = 0 And Not (CONCEPTOS("17").Cap2 = 0) Then CONCEPTOS("17").Total = CONCEPTOS("17").Cap2

                    'POLIGONO EXENTO DE LAS PRIMERAS HORAS EXTRAS
                    Dim POXH As Double = IIf(CONCEPTOS("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim EXEN17 As Double = (POXH * 5) * COEF_His

                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        CONCEPTOS("EX17").Total = CONCEPTOS("17").Total
                        CONCEPTOS("17").Exento = CONCEPTOS("17").Total
                        CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento
                    Else
                        ' The half of 17 is tested together with the exemption already used by
                        ' EX10. Example: cap 500, EX10 200 and 17 Total 800 give 400 + 200 = 600,
                        ' which is over 500, so the other branch runs.
                        If CONCEPTOS("17").Total / 2 + CONCEPTOS("EX10").Total <= EXEN17 Then
                            CONCEPTOS("EX17").Total = CONCEPTOS("17").Total / 2
                            CONCEPTOS("PGR1").Total += CONCEPTOS("17").Total / 2
                            CONCEPTOS("17").Exento = CONCEPTOS("17").Total / 2
                            CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento
                        Else
                            ' Only what EX10 left of the cap is exempt. In the example above EX17
                            ' = 500 − 200 = 300, and 800 − 300 = 500 goes to PGR1 and Gravado.
                            CONCEPTOS("EX17").Total = EXEN17 - CONCEPTOS("EX10").Total
                            CONCEPTOS("PGR1").Total += CONCEPTOS("17").Total - CONCEPTOS("EX17").Total
                            CONCEPTOS("17").Exento = EXEN17 - CONCEPTOS("EX10").Total
                            CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento
                        End If
                    End If
                End If

                ' CALCULO DE LAS EXTRAS FIJAS DOBLES  "PROCESO"
                If CONCEPTOS("18").Capturado Then
                    ' Same pricing as concept 17: Cap1 × daily wage × 2, or Cap2 as an amount when
                    ' Cap1 is 0.
                    If CONCEPTOS("18").Cap1 <> 0 And CONCEPTOS("18").Cap2 = 0 Then CONCEPTOS("18").Total = TRABAJADOR.SueldoDiario * 2 * CONCEPTOS("18").Cap1
                    If CONCEPTOS("18").Cap1 = 0 And Not (CONCEPTOS("18").Cap2 = 0) Then CONCEPTOS("18").Total = CONCEPTOS("18").Cap2

                    'POLIGONO EXENTO DE LAS HORAS EXTRAS Fijas
                    Dim POXH As Double = IIf(CONCEPTOS("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim EXEN18 As Double = (POXH * 5) * COEF_His

                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        CONCEPTOS("EX18").Total = CONCEPTOS("18").Total
                        CONCEPTOS("18").Exento = CONCEPTOS("18").Total
                        CONCEPTOS("18").Gravado = CONCEPTOS("18").Total - CONCEPTOS("18").Exento
                    Else
                        ' Concept 18 shares the cap with both EX10 and EX17, as they were left by
                        ' the blocks above or by earlier code.
                        If CONCEPTOS("18").Total / 2 + CONCEPTOS("EX10").Total + CONCEPTOS("EX17").Total <= EXEN18 Then
                            CONCEPTOS("EX18").Total = CONCEPTOS("18").Total / 2
                            CONCEPTOS("PGR1").Total += CONCEPTOS("18").Total / 2
                            CONCEPTOS("18").Exento = CONCEPTOS("18").Total / 2
                            CONCEPTOS("18").Gravado = CONCEPTOS("18").Total - CONCEPTOS("18").Exento
                        Else
                            ' Example: cap 500, EX10 200 and EX17 300 leave 0, so none of concept
                            ' 18 is exempt and all of it goes to PGR1.
                            CONCEPTOS("EX18").Total = EXEN18 - CONCEPTOS("EX10").Total - CONCEPTOS("EX17").Total
                            CONCEPTOS("PGR1").Total += CONCEPTOS("18").Total - CONCEPTOS("EX18").Total
                            CONCEPTOS("18").Exento = EXEN18 - CONCEPTOS("EX10").Total - CONCEPTOS("EX17").Total
                            CONCEPTOS("18").Gravado = CONCEPTOS("18").Total - CONCEPTOS("18").Exento
                        End If
                        ' A negative remainder is stored in EX18 as 0. Exento and Gravado were
                        ' already set from the unclamped value.
                        If CONCEPTOS("EX18").Total <= 0 Then CONCEPTOS("EX18").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            ' The error is only shown. Totals written before the failure remain in the collection.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    'Pago Completo de la Prima Dominical
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes the Sunday premium for concept 19. Cap2 is a count of days that bypasses the
        ' exclusion checks. Cap1 is a count of days that first passes exclusions by worker type,
        ' department, position and rest day. On either path, the part above the per-day exemption
        ' goes to PGR1.
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The method does nothing unless a count was captured or the concept is flagged as
            ' Capturado.
            If CONCEPTOS("19").Cap1 <> 0 Or CONCEPTOS("19").Cap2 <> 0 Or CONCEPTOS("19").Capturado Then
                If Not (CONCEPTOS("19").Cap2 = 0) Then
                    ' Pay is days × daily wage × the PrimaDominical parameter. Example: Cap2 2,
                    ' SueldoDiario 500 and PrimaDominical 0.25 give 250.
                    CONCEPTOS("19").Total = CONCEPTOS("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                    'CALCULO DE LA PARTE EXENTAVEZ POR CAPTURA PARCIAL
                    Dim COEF_Ptu As Double = IIf(CONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Exemption is one UMA or minimum-wage amount per Sunday. With a rate of 100,
                    ' the cap for 2 days is 200, so 200 is exempt and 50 goes to PGR1.
                    If CONCEPTOS("19").Total > COEF_Ptu * CONCEPTOS("19").Cap2 Then

                        CONCEPTOS("EX19").Total = COEF_Ptu * CONCEPTOS("19").Cap2
                        CONCEPTOS("PGR1").Total += CONCEPTOS("19").Total - COEF_Ptu * CONCEPTOS("19").Cap2
                        CONCEPTOS("19").Exento = COEF_Ptu * CONCEPTOS("19").Cap2
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    Else
                        CONCEPTOS("EX19").Total = CONCEPTOS("19").Total
                        CONCEPTOS("19").Exento = CONCEPTOS("19").Total
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    End If
                Else
                    ' Cap2 takes precedence: this path is used only when Cap2 is 0 and Cap1 is
                    ' not.
                    If Not (CONCEPTOS("19").Cap1 = 0) Then

                        ' A blank key matches nothing, and a code counts as listed only as a
                        ' whole entry of the comma-separated list. The same applies to the
                        ' department and position checks.
                        If TRABAJADOR.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & TRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                            ' Clearing Capturado and returning early marks the premium as not paid
                            ' for this worker. Total, EX19 and PGR1 are not touched on this exit.
                            CONCEPTOS("19").Capturado = False
                            Exit Function
                        End If

                        If TRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & TRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                            CONCEPTOS("19").Capturado = False
                            Exit Function
                        End If

                        If TRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & TRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                            CONCEPTOS("19").Capturado = False
                            Exit Function
                        End If

                        ' A worker whose first or second rest day, after trimming, equals DOMINGO
                        ' is excluded the same way as the listed codes.
                        If TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            CONCEPTOS("19").Capturado = False
                            Exit Function
                        End If

                        'Pago prima dominical a todos los trabajadores sin importar el Sueldo diario
                        CONCEPTOS("19").Total = CONCEPTOS("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        ' Same exemption rule as the Cap2 path, applied to the Cap1 day count.
                        Dim COEF_Ptu As Double = IIf(CONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If CONCEPTOS("19").Total > COEF_Ptu * CONCEPTOS("19").Cap1 Then
                            CONCEPTOS("EX19").Total = COEF_Ptu * CONCEPTOS("19").Cap1
                            CONCEPTOS("PGR1").Total += CONCEPTOS("19").Total - COEF_Ptu * CONCEPTOS("19").Cap1
                            CONCEPTOS("19").Exento = COEF_Ptu * CONCEPTOS("19").Cap1
                            CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                        Else
                            CONCEPTOS("EX19").Total = CONCEPTOS("19").Total
                            CONCEPTOS("19").Exento = CONCEPTOS("19").Total
                            CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento

                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    'Concepto de Vacaciones Proporcionales
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        ' Computes proportional vacation pay for concept 20A. The day count it produces is passed
        ' on to DVAC and, through Cap1, to prima vacacional concept 21. A captured value wins.
        ' Otherwise settlement type F09 uses a factor table, and any other type prorates from the
        ' last work anniversary.
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("20A").Capturado Then

                ' Captured Cap1 is a number of days paid at the daily wage. With Cap1 at 0, Cap2
                ' is used as an amount.
                If Not CONCEPTOS("20A").Cap1 = 0 Then
                    CONCEPTOS("20A").Total = CONCEPTOS("20A").Cap1 * TRABAJADOR.SueldoDiario
                Else
                    CONCEPTOS("20A").Total = CONCEPTOS("20A").Cap2
                End If

                ' The captured amount is fully taxed and added to PGR1.
                CONCEPTOS("PGR1").Total += CONCEPTOS("20A").Total
                CONCEPTOS("20A").Exento = 0
                CONCEPTOS("20A").Gravado = CONCEPTOS("20A").Total - CONCEPTOS("20A").Exento

            Else

                '******Proc F03 Y fecha baja=25/mes
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                    Dim VacProp As Double = 0
                    Dim VacProp_Dif As Double = 0
                    Dim dias_vacap As Integer = 0
                    Dim Vac_Prop_Dif As Double = 0
                    Dim DXA As Double = 0
                    Dim Monto_Vac As Double = 0
                    Dim PrimaVac As Double = 0

                    Dim Aniversario As Date
                    ' Vacation days accrue from the anniversary returned by fnUltimoAniversario.
                    ' If that date falls after FechaBaja, the year before is used.
                    Aniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < Aniversario Then Aniversario = DateAdd(DateInterval.Year, -1, Aniversario)

                    ' The +1 counts both the anniversary day and the leaving day.
                    dias_vacap = DateDiff(DateInterval.Day, Aniversario, mFINIQUITO.FechaBaja) + 1
                    ' Days accrued per calendar day. Example: PrestacionVacaciones 12 over 146
                    ' days gives 12 / 365 × 146 = 4.8 days; at SueldoDiario 300 that is 1440.
                    DXA = TRABAJADOR.PrestacionVacaciones / 365
                    Vac_Prop_Dif += DXA * dias_vacap
                    Monto_Vac = Vac_Prop_Dif * TRABAJADOR.SueldoDiario
                    PrimaVac = (Monto_Vac + CONCEPTOS("20A").Total) * (TRABAJADOR.PrestacionPrimaVacacional / 100)

                    ' Cap1 now holds the fractional day count, not a captured value. DVAC and
                    ' concept 21 read it below.
                    CONCEPTOS("20A").Cap1 = Vac_Prop_Dif
                    CONCEPTOS("20A").Total = Monto_Vac
                    CONCEPTOS("PGR1").Total += Monto_Vac
                    CONCEPTOS("20A").Exento = 0
                    CONCEPTOS("20A").Gravado = CONCEPTOS("20A").Total - CONCEPTOS("20A").Exento

                    ' Concept 21 is cleared here so the block at the end of the method hands it
                    ' the new day count.
                    mCONCEPTOS("21").Cap1 = 0
                    mCONCEPTOS("21").Capturado = False

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                    Dim dias_vacap As Integer = 0
                    Dim Vac_Prop_Dif As Double = 0
                    Dim DiasVacProp As DataRow

                    ' Whole years of service: integer division of the inclusive day count by 365.
                    ' Example: 800 days gives 2; fewer than 365 gives 0, which is raised to 1 for
                    ' the lookup.
                    dias_vacap = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    dias_vacap \= 365
                    dias_vacap = Math.Truncate(dias_vacap)
                    dias_vacap = IIf(dias_vacap <= 0, 1, dias_vacap)

                    Vac_Prop_Dif = 0
                    ' The table comes from FactoresDiferentes on the settlement. Only its first
                    ' row's VACACIONES_DIF column is read, and a DBNull there counts as 0.
                    Dim dtDiasVac As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", dias_vacap)

                    If Not dtDiasVac Is Nothing Then
                        ' A returned table with no rows makes Rows(0) throw, which the Catch
                        ' reports, and the rest of the method is skipped.
                        DiasVacProp = dtDiasVac.Rows(0)
                        Vac_Prop_Dif = IIf(Not IsDBNull(DiasVacProp("VACACIONES_DIF")), DiasVacProp("VACACIONES_DIF"), 0)
                    End If

                    CONCEPTOS("20A").Cap1 = Vac_Prop_Dif
                    CONCEPTOS("20A").Total = Vac_Prop_Dif * TRABAJADOR.SueldoDiario
                    CONCEPTOS("20A").Exento = 0
                    CONCEPTOS("20A").Gravado = CONCEPTOS("20A").Total - CONCEPTOS("20A").Exento

                End If

            End If

            ' DVAC takes the vacation days on every path. On the captured path these are the
            ' captured Cap1 days; the count is 0 when only an amount was captured.
            mCONCEPTOS("DVAC").Total = CONCEPTOS("20A").Cap1

            ' Concept 21 inherits the vacation days only if it has no Cap3, no Cap1 and is not
            ' flagged. Setting Capturado makes p_21_PRIMA_VACACIONAL_FIN_ take its captured
            ' branch.
            If mCONCEPTOS("21").Cap3 = 0 And mCONCEPTOS("21").Capturado = False Then
                If mCONCEPTOS("21").Cap1 = 0 And mCONCEPTOS("21").Capturado = False Then
                    mCONCEPTOS("21").Cap1 = CONCEPTOS("20A").Cap1
                    mCONCEPTOS("21").Capturado = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    'Concepto de Vacaciones Proporcionales
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        ' Pays the worker's remaining vacation balance as concept 20B. Days are either captured in
        ' Cap1, or read from gdtVACACIONESSALDOS when the settlement's PagaVac is SI. The total is
        ' days × daily wage, fully taxed.
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim FINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO = mFINIQUITO

            Dim Dias As Integer = 0
            Dim Prestacion As Integer = 0
            Dim Duracion As Integer = 0

            If CONCEPTOS("20B").Capturado Then
                ' On the captured path only Dias is set, so the rewrite below leaves Cap2 and Cap3
                ' at 0.
                Dias = CONCEPTOS("20B").Cap1
            Else
                If FINIQUITO.PagaVac = "SI" Then
                    ' Obtener los dias de Prestacion de la misma tabla  
                    Dim drV As DataRow() = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & FINIQUITO.ClaveTrabajador & "'")
                    If drV.Length > 0 Then
                        Dias = drV(0).Item("SALDO")
                        Prestacion = drV(0).Item("PRESTACION")
                        Duracion = drV(0).Item("DURACION")
                        CONCEPTOS("20B").Cap1 = Dias
                        CONCEPTOS("20B").Cap2 = Prestacion
                        CONCEPTOS("20B").Cap3 = Duracion
                    End If
                End If
            End If
            ' Cap1 to Cap3 are rewritten from the locals on every path, so they always match the
            ' days used for Total.
            CONCEPTOS("20B").Cap1 = Dias
            CONCEPTOS("20B").Cap2 = Prestacion
            CONCEPTOS("20B").Cap3 = Duracion
            ' Example: a balance of 6 days at SueldoDiario 300 gives 1800. This amount is not
            ' added to PGR1 here.
            CONCEPTOS("20B").Total = Dias * TRABAJADOR.SueldoDiario
            CONCEPTOS("20B").Exento = 0
            CONCEPTOS("20B").Gravado = CONCEPTOS("20B").Total
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function


    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            ' A flag or a nonzero Cap3 sends concept 21 to the captured routine.
            ' p_20A_VacacionesProporcion may have set the flag and Cap1 just before.
            If CONCEPTOS("21").Capturado Or Not CONCEPTOS("21").Cap3 = 0 Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function


    'Aguinaldo
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        ' Computes the year-end bonus for concept 30: captured, F09 from the factor table, or
        ' otherwise prorated over the days since the start of the year. Absences are discounted
        ' from those days. The exemption is what remains of 30 UMA or minimum-wage days after the
        ' exemption already used in the year, read from mANUALES.
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            If CONCEPTOS("30").Capturado Then
                ' Here Cap1 is an amount, not a count of days. Cap2 is used only when Cap1 is 0.
                If Not CONCEPTOS("30").Cap1 = 0 Then
                    CONCEPTOS("30").Total = CONCEPTOS("30").Cap1
                ElseIf Not CONCEPTOS("30").Cap2 = 0 Then
                    CONCEPTOS("30").Total = CONCEPTOS("30").Cap2
                Else
                    CONCEPTOS("30").Total = 0
                End If
            Else

                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                    Dim Aguinaldo As Double = 0
                    Dim Dias_Agui As Integer = 0
                    Dim Agui_Prop_Dif As Double = 0


                    Dim DXA As Double = 0
                    Dim MontoAgui As Double = 0
                    Dim InicioAnio As Date
                    ' The start is 1 January of the year of FechaBaja. It is moved forward when
                    ' the worker joined later that year.
                    InicioAnio = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

                    If mFINIQUITO.FechaIngreso >= InicioAnio Then
                        InicioAnio = mFINIQUITO.FechaIngreso
                    End If

                    Dim DiasFaltasAusentismos As Integer = 0
                    Dim DiasFaltasInca As Integer = 0
                    Dim DrCommand As String
                    Dim Dr As DataRow()


                    Dim dtAusnt As DataTable = TRABAJADOR.GetAusentismos
                    If Not dtAusnt Is Nothing Then

                        ' Absences of types F, P, X, S and O between the start date and FechaBaja
                        ' are counted from the worker's table, one row per day, using DataTable #
                        ' date literals.
                        DrCommand = "(fecha_ausentismo>=#" & Format(InicioAnio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S','O'))"
                        Dr = dtAusnt.Select(DrCommand)
                        DiasFaltasAusentismos = Dr.Length

                    End If
                    '*******Faltas de aguinaldo por incapacidad a consorcio
                    If (Not gdtINCAPACIDADES Is Nothing) Then

                        DrCommand = "(CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave & "') and " & _
                                    "(fecha>='" & Format(InicioAnio, "dd/MM/yyyy") & "' and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "') and " & _
                                    "(CLAVE_AUSENTISMO ='I') and (clasificacion = 'E')"

                        Dr = gdtINCAPACIDADES.Select(DrCommand)
                        DiasFaltasInca = Dr.Length

                    End If

                    ' Inclusive day count minus absences. Example: 181 days minus 3 absences is
                    ' 178; with PrestacionAguinaldo 15, that is 15 / 365 × 178 ≈ 7.32 days, and at
                    ' 300 per day ≈ 2194.5.
                    Dias_Agui = DateDiff(DateInterval.Day, InicioAnio, mFINIQUITO.FechaBaja) + 1
                    Dias_Agui = Dias_Agui - (DiasFaltasAusentismos + DiasFaltasInca)

                    DXA = TRABAJADOR.PrestacionAguinaldo / 365
                    Agui_Prop_Dif = DXA * Dias_Agui
                    MontoAgui = Agui_Prop_Dif * TRABAJADOR.SueldoDiario

                    CONCEPTOS("30").Cap1 = Agui_Prop_Dif
                    CONCEPTOS("30").Total = MontoAgui

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    Dim dias_aguip As Integer = 0
                    Dim Agui_Prop_Dif As Double = 0
                    Dim DiasAguiProp As DataRow

                    ' Same whole-years rule as in vacations: integer years of service, at least 1,
                    ' used to read AGUINALDO_DIF from the factor table.
                    dias_aguip = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    dias_aguip \= 365
                    dias_aguip = Math.Truncate(dias_aguip)
                    dias_aguip = IIf(dias_aguip <= 0, 1, dias_aguip)
                    Agui_Prop_Dif = 0
                    Dim dtDiasAgui As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", dias_aguip)

                    If Not dtDiasAgui Is Nothing Then
                        DiasAguiProp = dtDiasAgui.Rows(0)
                        Agui_Prop_Dif = IIf(Not IsDBNull(DiasAguiProp("AGUINALDO_DIF")), DiasAguiProp("AGUINALDO_DIF"), 0)
                    End If

                    CONCEPTOS("30").Cap1 = Agui_Prop_Dif
                    CONCEPTOS("30").Total = Agui_Prop_Dif * TRABAJADOR.SueldoDiario

                End If


            End If

            Dim mEXENTO30 As Double
            ' The yearly exemption is 30 days of UMA or minimum wage, depending on the concept's
            ' Exento_UMA flag.
            mEXENTO30 = IIf(CONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            'CALCULO DE LA EXENCION ANUAL DEL AGUINALDO
            mEXENTO30 -= mANUALES("EX30").AcumuladoAnual
            ' Exemption already taken this year is subtracted and the result floored at 0.
            ' Example: 3000 − 1000 = 2000, so a bonus of 2194.5 leaves 194.5 taxed.
            mEXENTO30 = IIf(mEXENTO30 < 0, 0, mEXENTO30)

            ' A Total equal to a positive mEXENTO30 is fully exempt.
            If CONCEPTOS("30").Total > mEXENTO30 And mEXENTO30 > 0 Then
                CONCEPTOS("EX30").Total = mEXENTO30
                CONCEPTOS("30").Exento = mEXENTO30
                CONCEPTOS("30").Gravado = CONCEPTOS("30").Total - CONCEPTOS("30").Exento
            ElseIf CONCEPTOS("30").Total <= mEXENTO30 And mEXENTO30 > 0 Then
                CONCEPTOS("EX30").Total = CONCEPTOS("30").Total
                CONCEPTOS("30").Exento = CONCEPTOS("30").Total
                CONCEPTOS("30").Gravado = CONCEPTOS("30").Total - CONCEPTOS("30").Exento
            ElseIf mEXENTO30 = 0 Then
                CONCEPTOS("EX30").Total = 0
                CONCEPTOS("30").Exento = 0
                CONCEPTOS("30").Gravado = CONCEPTOS("30").Total - CONCEPTOS("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the indemnity for concept 32. For settlements other than F05, the rate is the
    ''' worker's daily wage. For F05, the concept's own Cap3 is the daily rate and the settlement's
    ''' fields supply the days or the amount.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim FINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO = mFINIQUITO
            With CONCEPTOS("32")
                ' A captured concept counts only for settlements other than F05. Cap1 is days at
                ' the daily wage; Cap2 or Cap3 are amounts, tried in that order.
                If .Capturado And Not FINIQUITO.ClaveFiniquito = "F05" Then
                    If Not (.Cap1 = 0) Then
                        .Total = .Cap1 * TRABAJADOR.SueldoDiario
                    ElseIf Not (.Cap2 = 0) Then
                        .Total = .Cap2
                    ElseIf Not (.Cap3 = 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                ElseIf Not FINIQUITO.ClaveFiniquito = "F05" Then
                    ' The settlement fields are tried in a fixed order: amount, months (× 30
                    ' days), indemnity days, then seniority days. The first nonzero one wins. If
                    ' all are 0, Total keeps its earlier value.
                    If Not FINIQUITO.AntiguedadMonto = 0 Then
                        ' Cap1 is set back to the number of days the amount represents. Example:
                        ' 12000 at 400 per day is 30.
                        .Cap1 = FINIQUITO.AntiguedadMonto / TRABAJADOR.SueldoDiario
                        .Total = FINIQUITO.AntiguedadMonto
                    ElseIf Not FINIQUITO.IndemnizacionMeses = 0 Then
                        .Cap1 = FINIQUITO.IndemnizacionMeses * 30
                        .Total = FINIQUITO.IndemnizacionMeses * 30 * TRABAJADOR.SueldoDiario
                    ElseIf Not FINIQUITO.IndeminizacionDias = 0 Then
                        .Cap1 = FINIQUITO.IndeminizacionDias
                        .Total = FINIQUITO.IndeminizacionDias * TRABAJADOR.SueldoDiario
                    ElseIf Not FINIQUITO.AntiguedadDias = 0 Then
                        .Cap1 = FINIQUITO.AntiguedadDias
                        .Total = FINIQUITO.AntiguedadDias * TRABAJADOR.SueldoDiario
                    End If
                Else
                    ' Same priority as above, but Cap3 is the daily rate. Example:
                    ' IndemnizacionMeses 3 and Cap3 400 give Cap1 90 and Total 36000.
                    If Not FINIQUITO.AntiguedadMonto = 0 Then
                        .Cap1 = FINIQUITO.AntiguedadMonto / .Cap3
                        .Total = FINIQUITO.AntiguedadMonto
                    ElseIf Not FINIQUITO.IndemnizacionMeses = 0 Then
                        .Cap1 = FINIQUITO.IndemnizacionMeses * 30
                        .Total = FINIQUITO.IndemnizacionMeses * 30 * .Cap3
                    ElseIf Not FINIQUITO.IndeminizacionDias = 0 Then
                        .Cap1 = FINIQUITO.IndeminizacionDias
                        .Total = FINIQUITO.IndeminizacionDias * .Cap3
                    ElseIf Not FINIQUITO.AntiguedadDias = 0 Then
                        .Cap1 = FINIQUITO.AntiguedadDias
                        .Total = FINIQUITO.AntiguedadDias * .Cap3
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 32A. A captured Cap1 or Cap2 is used as an amount. Otherwise a value is
    ''' computed for F03 settlements or workers with Antiguedad 15 or more. The total is added to
    ''' PGR3 and treated as fully taxed in this method.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            Dim mUma As Double = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            'Calculo.
            ' El calculo se efectua tomando la Antiguedad cumplida del Trabajador. Si el Trabajdor no ha Completado 1 año, entonos se le pagaran
            ' Solo los Dias que ha trabajado.
            If CONCEPTOS("32A").Capturado Then
                If Not CONCEPTOS("32A").Cap1 = 0 Then
                    CONCEPTOS("32A").Total = CONCEPTOS("32A").Cap1
                ElseIf Not CONCEPTOS("32A").Cap2 = 0 Then
                    CONCEPTOS("32A").Total = CONCEPTOS("32A").Cap2
                Else
                    CONCEPTOS("32A").Total = 0
                End If
            Else
                Dim ddvac As Double

                ' Seniority in years. If the fraction is 0.49 or more, it rounds up to the next
                ' whole year; otherwise the fractional value is kept. Example: 2740 / 365 ≈ 7.507
                ' becomes 8, while 2700 / 365 ≈ 7.397 stays 7.397.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ddvac = mFINIQUITO.AntiguedadDias
                    ddvac = ddvac / 365
                    If ddvac - Truncate(CDec(ddvac)) >= 0.49 Then
                        ddvac = Truncate(CDec(ddvac)) + 1
                    Else
                        ddvac = mFINIQUITO.AntiguedadDias / 365
                    End If

                    ' Cap1 is the rounded years times the worker's Antiguedad times 365, and Total
                    ' prices those units at SueldoDiario.
                    mCONCEPTOS("32A").Cap1 = ddvac * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If

                ' This test is independent of the F03 one. When both hold, the same formula runs
                ' twice with the same result.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    ddvac = mFINIQUITO.AntiguedadDias
                    ddvac = ddvac / 365
                    If ddvac - Truncate(CDec(ddvac)) >= 0.49 Then
                        ddvac = Truncate(CDec(ddvac)) + 1
                    Else
                        ddvac = mFINIQUITO.AntiguedadDias / 365
                    End If

                    mCONCEPTOS("32A").Cap1 = ddvac * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
            End If

            ' PGR3 grows by whatever Total holds, including a value left from before when neither
            ' condition applied.
            CONCEPTOS("PGR3").Total += CONCEPTOS("32A").Total
            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 32B is set only when captured, and then it is Cap1 as an amount. Otherwise Total is
    ''' left as it is.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            If CONCEPTOS("32B").Capturado Then
                CONCEPTOS("32B").Total = CONCEPTOS("32B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the seniority premium for concept 33. The daily base is capped at twice the UMA or
    ''' minimum wage. When not captured, the premium is computed for F03 settlements or workers with
    ''' Antiguedad of 15 or more, as base × PrimaAntiguedad days × rounded years.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim FINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO = mFINIQUITO

            Dim mUma As Double
            Dim Antig As Double

            mUma = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If CONCEPTOS("33").Capturado Then
                If Not CONCEPTOS("33").Cap1 = 0 Then
                    ' Captured Cap1 days are paid at the lower of the daily wage and 2 × mUma.
                    ' Example: SueldoDiario 500 and mUma 100 give 200 per day.
                    If TRABAJADOR.SueldoDiario > mUma * 2 Then
                        CONCEPTOS("33").Total = CONCEPTOS("33").Cap1 * (mUma * 2)
                    Else
                        CONCEPTOS("33").Total = CONCEPTOS("33").Cap1 * TRABAJADOR.SueldoDiario
                    End If
                ElseIf Not CONCEPTOS("33").Cap2 = 0 Then
                    CONCEPTOS("33").Total = CONCEPTOS("33").Cap2
                Else
                    CONCEPTOS("33").Total = 0
                End If
            Else
                If FINIQUITO.ClaveFiniquito = "F03" Then
                    Antig = FINIQUITO.Antiguedad
                    ' Unlike concept 32A, a fraction under 0.49 is dropped. Example: 7.6 becomes
                    ' 8, and 7.3 becomes 7.
                    If Antig - Truncate(CDec(Antig)) >= 0.49 Then
                        Antig = Truncate(CDec(Antig)) + 1
                    Else
                        Antig = Truncate(CDec(Antig))
                    End If

                    If TRABAJADOR.SueldoDiario > mUma * 2 Then

                        mCONCEPTOS("33").Cap1 = FINIQUITO.PrimaAntiguedad
                        ' Example: base 200, PrimaAntiguedad 12 and 8 years give 200 × 12 × 8 =
                        ' 19200. Cap1 records the premium days per year.
                        mCONCEPTOS("33").Total = ((mUma * 2) * FINIQUITO.PrimaAntiguedad) * Antig
                    Else
                        mCONCEPTOS("33").Cap1 = FINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (TRABAJADOR.SueldoDiario * FINIQUITO.PrimaAntiguedad) * Antig
                    End If

                End If
                ' Independent of the F03 test, so both can run; the second run gives the same
                ' values.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    Antig = FINIQUITO.Antiguedad
                    If Antig - Truncate(CDec(Antig)) >= 0.49 Then
                        Antig = Truncate(CDec(Antig)) + 1
                    Else
                        Antig = Truncate(CDec(Antig))
                    End If
                    If TRABAJADOR.SueldoDiario > mUma * 2 Then

                        mCONCEPTOS("33").Cap1 = FINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = ((mUma * 2) * FINIQUITO.PrimaAntiguedad) * Antig

                    Else
                        mCONCEPTOS("33").Cap1 = FINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (TRABAJADOR.SueldoDiario * FINIQUITO.PrimaAntiguedad) * Antig

                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Concept 40B takes Cap1 as an amount when captured. In every case its Total is added to PGR1
    ''' as fully taxed.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If CONCEPTOS("40B").Capturado Then
                CONCEPTOS("40B").Total = CONCEPTOS("40B").Cap1
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("40B").Total
            CONCEPTOS("40B").Exento = 0
            CONCEPTOS("40B").Gravado = CONCEPTOS("40B").Total - CONCEPTOS("40B").Exento
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 41A prefers Cap2 over Cap1 as the amount and copies it into 53E. Its Total is added
    ''' to PGR1 even when not captured.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If CONCEPTOS("41A").Capturado Then
                If Not CONCEPTOS("41A").Cap2 = 0 Then
                    CONCEPTOS("41A").Total = CONCEPTOS("41A").Cap2
                Else
                    CONCEPTOS("41A").Total = CONCEPTOS("41A").Cap1
                End If
                CONCEPTOS("53E").Total = CONCEPTOS("41A").Total
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("41A").Total

            CONCEPTOS("41A").Exento = 0
            CONCEPTOS("41A").Gravado = CONCEPTOS("41A").Total - CONCEPTOS("41A").Exento
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 41C is Cap1 days at the daily wage, and the result is also written into 40B.
    ''' ProcesarCalculoFiniquito calls this after p_40B_PREMIO_PUNTUALIDAD_A_FIN_, so 40B's earlier
    ''' addition to PGR1 is not redone here.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If CONCEPTOS("41C").Capturado Then
                CONCEPTOS("41C").Total = CONCEPTOS("41C").Cap1 * TRABAJADOR.SueldoDiario
                CONCEPTOS("40B").Total = CONCEPTOS("41C").Total
                CONCEPTOS("40B").Exento = 0
                CONCEPTOS("40B").Gravado = CONCEPTOS("40B").Total - CONCEPTOS("40B").Exento
            End If

            ' Every call adds 41C's Total to PGR1, whether or not it was captured.
            CONCEPTOS("PGR1").Total += CONCEPTOS("41C").Total
            CONCEPTOS("41C").Exento = 0
            CONCEPTOS("41C").Gravado = CONCEPTOS("41C").Total - CONCEPTOS("41C").Exento
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    'Liquidacion Fondo de Ahorro Trabajador
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Settles the worker's savings fund as concept 44, fully exempt. It is either a captured
        ' amount or saldo 54 plus this run's concept 42. EX44 is assigned here, so
        ' p_44A_LiquidacionFondoAhorroEmpresa, which adds to EX44, must run afterwards.
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim SALDOS As CLS_SALDOS_COLLECTION = mSALDOS

            With CONCEPTOS("44")
                If .Capturado Then
                    If Not (.Cap1 = 0) Then
                        .Total = .Cap1
                    ElseIf Not (.Cap2 = 0) Then
                        .Total = .Cap2
                    ElseIf Not (.Cap3 = 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    ' A captured amount is entirely exempt.
                    .Exento = .Total
                    CONCEPTOS("EX44").Total = .Exento
                Else
                    ' Without a 54 balance, Total and Exento keep their previous values before 42
                    ' is added.
                    If Not (SALDOS("54") Is Nothing) Then
                        .Total = SALDOS("54").Saldo
                        .Exento = SALDOS("54").Saldo
                    End If

                    ' Concept 42 must already be computed. ProcesarCalculoFiniquito calls
                    ' p_42_FondoAhorro just before.
                    .Total += CONCEPTOS("42").Total
                    .Exento += CONCEPTOS("42").Total

                    CONCEPTOS("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rules as p_44_LiquidacionFondoAhorroTrabajador, using balance 54A. EX44 is incremented
    ''' rather than assigned, so it ends as the sum of both funds' exempt parts.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim SALDOS As CLS_SALDOS_COLLECTION = mSALDOS

            With CONCEPTOS("44A")
                If .Capturado Then
                    If Not (.Cap1 = 0) Then
                        .Total = .Cap1
                    ElseIf Not (.Cap2 = 0) Then
                        .Total = .Cap2
                    ElseIf Not (.Cap3 = 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    CONCEPTOS("EX44").Total += .Exento
                Else
                    If Not (SALDOS("54A") Is Nothing) Then
                        .Total = SALDOS("54A").Saldo
                        .Exento = SALDOS("54A").Saldo
                    End If

                    .Total += CONCEPTOS("42").Total
                    .Exento += CONCEPTOS("42").Total

                    CONCEPTOS("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes grocery vouchers for concept 45 over the pay days. The exemption is one UMA or
    ''' minimum wage per day, measured against the month's accumulated vouchers. A computed amount
    ''' is capped and rounded to a whole number. The non-exempt part goes to PGR1 and the exempt
    ''' part to EX49 and EXEN.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim Total_VacacionesVigentes As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
            Total_VacacionesVigentes += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)

            Dim VAL, VALX30, VALXD, VTOT, RODI, PBP, PVAC, VALX30NO, VAL_EXN, DNO As Double
            Dim DNO1, DIASMES As Integer

            ' DNOM is preferred when it is nonzero; DVIG is used only when DNOM is 0. If both are
            ' 0, DNO1 stays 0.
            If Not CONCEPTOS("DVIG").Total = 0 And CONCEPTOS("DNOM").Total = 0 Then
                DNO1 = CONCEPTOS("DVIG").Total
            ElseIf CONCEPTOS("DVIG").Total = 0 And Not CONCEPTOS("DNOM").Total = 0 Then
                DNO1 = CONCEPTOS("DNOM").Total
            ElseIf Not CONCEPTOS("DVIG").Total = 0 And Not CONCEPTOS("DNOM").Total = 0 Then
                DNO1 = CONCEPTOS("DNOM").Total
            End If

            ' Seventh days and pending days add to the voucher days.
            DNO1 = DNO1 + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total

            '************Seleccion de parametros de Vales de Despensa.
            VALX30 = IIf(CONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            VALX30 *= 30
            ' The ×30 then ÷30 cancel out, so VALX30 is the daily base times the days. Example:
            ' 100 × 15 = 1500.
            VALX30 = (VALX30 / 30) * DNO1
            VTOT = 0
            CONCEPTOS("45").Total = VTOT
            Dim Coef_Vales As Double = 0
            If CONCEPTOS("45").Capturado Then
                VTOT = CONCEPTOS("45").Cap1
                If Not CONCEPTOS("45").Cap2 = 0 Then VTOT = CONCEPTOS("45").Cap2
            Else
                ' A worker type beginning with S uses ValesDespensaSp, and any other type uses
                ' ValesDespensaCp, as a fraction of the daily wage.
                If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    'VD=PARAMETRO PARA CONSULTAR EL VALOR DIARIO DE VALES DE DESPENSA
                    Coef_Vales = gPARAMS02.ValesDespensaSp
                Else
                    'VD=PARAMETRO PARA CONSULTAR EL VALOR DIARIO DE VALES DE DESPENSA
                    Coef_Vales = gPARAMS02.ValesDespensaCp
                End If
                ' Example: 300 × 15 × 0.1 = 450.
                VTOT = TRABAJADOR.SueldoDiario * DNO1 * Coef_Vales
            End If
            CONCEPTOS("45").Total = VTOT

            'Se redondea el creditoVdp al proximo Inmediato.
            If VTOT <> 0 And CONCEPTOS("45").Cap2 = 0 Then
                If VALX30 > 0 Then
                    ' If this run plus the month's accumulation exceeds the limit, VTOT is set to
                    ' the full limit. Example: 450 + 1200 > 1500 makes VTOT 1500.
                    If VTOT + ANUALES("45").AcumuladoMensual > VALX30 Then
                        VTOT = VALX30
                    End If
                End If
                ' Rounding: a fraction above 0.5 rounds up; 0.5 or less is dropped. Example:
                ' 123.51 becomes 124, and 123.5 becomes 123.
                If Not (VTOT - Truncate(CDec(VTOT)) <= 0.5) Then
                    VTOT = Truncate(CDec(VTOT)) + 1
                Else
                    VTOT = Truncate(CDec(VTOT))
                End If
                CONCEPTOS("45").Total = VTOT

                ' The exempt part is the whole amount while amount plus accumulation fits in
                ' VALX30, and VALX30 otherwise. Example: 450 with 0 accumulated is all exempt.
                VAL_EXN = IIf((CONCEPTOS("45").Total + ANUALES("45").AcumuladoMensual) <= VALX30, CONCEPTOS("45").Total, VALX30)
                CONCEPTOS("EX49").Total = VAL_EXN
                CONCEPTOS("EXEN").Total += CONCEPTOS("EX49").Total
                CONCEPTOS("PGR1").Total += CONCEPTOS("45").Total - CONCEPTOS("EX49").Total
                CONCEPTOS("45").Exento = VAL_EXN
                CONCEPTOS("45").Gravado = CONCEPTOS("45").Total - CONCEPTOS("45").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the voucher complement for concept 45A only when captured. Cap2 is used as an
    ''' amount; otherwise Cap1 is a monthly figure prorated by the voucher days and capped at 30
    ''' days of UMA or minimum wage. The result is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim VALORNETO, VAL_EXNN, VALxNoIMSS, VALNoIMSS, VALNoProm, DiasVales As Double
            Dim mUMA As Double

            CONCEPTOS("45A").Total = 0

            TRABAJADOR.LoadKardexBasico()
            Dim dias_mes As Double = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            ' Voucher days are vigencia, vacation, seventh and pending days, minus unpaid absence
            ' days, plus DIASO days.
            DiasVales = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total

            'Se toman los dias de vale equivalentes al dia de ausentismo sin sueldo
            DiasVales -= CONCEPTOS("DAUS").Total

            DiasVales += CONCEPTOS("DIASO").Total

            Dim Siguentesvales As Double
            Dim DiasValesMes As Double
            Dim VigenciaAcumulada As Double
            Dim VigenciaFINAL As Double
            Dim ValesAcumulados As Boolean = False
            Dim ResultadoVales As Double = 0
            Dim Coef_ComV As Double = 0

            '************Seleccion de parametros de Vales de Despensa.
            VigenciaAcumulada = ANUALES("DVIG").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DPEND").AcumuladoMensual
            VigenciaAcumulada -= ANUALES("DAUS").AcumuladoMensual
            VigenciaAcumulada += ANUALES("DIASO").AcumuladoMensual

            VigenciaFINAL = DiasVales + VigenciaAcumulada

            mUMA = IIf(CONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            VAL_EXNN = mUMA * 30

            ' The monthly cap is rounded to whole units. Example: a rate of 100.4 gives 3012.
            VAL_EXNN = Math.Round(VAL_EXNN, 0)

            '*********05/03/2010
            ' Si el Concepto esta Capturado se toma el valor capturado, de lo Contrario se calcula proporcional a los dias trabajados del mes 
            ' Pero no pueden exceder al valor mensual de la exención
            If CONCEPTOS("45A").Capturado Then
                If Not (CONCEPTOS("45A").Cap2 = 0) Then
                    CONCEPTOS("45A").Total = CONCEPTOS("45A").Cap2
                Else
                    ' Example: Cap1 1200 over 12 days gives 1200 / 30 × 12 = 480.
                    CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / 30) * DiasVales

                    If CONCEPTOS("45A").Total > VAL_EXNN Then CONCEPTOS("45A").Total = VAL_EXNN
                End If
            End If

            ' Without a capture, Total is the 0 set at the top, so nothing is added.
            CONCEPTOS("PGR1").Total += CONCEPTOS("45A").Total
            CONCEPTOS("45A").Exento = 0
            CONCEPTOS("45A").Gravado = CONCEPTOS("45A").Total - CONCEPTOS("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 49Y is a captured Cap1, Cap2 or Cap3, taken in that order, or else the worker's
    ''' saldo 64 when present.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("49Y")
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If .Capturado Then
                    If Not (.Cap1 = 0) Then
                        .Total = .Cap1
                    ElseIf Not (.Cap2 = 0) Then
                        .Total = .Cap2
                    ElseIf Not (.Cap3 = 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    If Not (mSALDOS("64") Is Nothing) Then
                        .Total = mSALDOS("64").Saldo

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 49Z changes only when captured, using the first nonzero of Cap1, Cap2 and Cap3.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("49Z")
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If .Capturado Then
                    If Not (.Cap1 = 0) Then
                        .Total = .Cap1
                    ElseIf Not (.Cap2 = 0) Then
                        .Total = .Cap2
                    ElseIf Not (.Cap3 = 0) Then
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
    ''' Income tax for the settlement is delegated to CalculaISRFiniquitoIncisoC, with the
    ''' settlement's AplicaPagoSubs flag. A subclass can override this method to change it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)

        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 53 is a captured Cap1, or else the voucher amount of concept 45 floored at 0.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    If CONCEPTOS("45").Total < 0 Then
                        CONCEPTOS("53").Total = 0
                    Else
                        CONCEPTOS("53").Total = CONCEPTOS("45").Total
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 54B returns the savings fund. It is a captured amount, or balances 54 and 54A plus
    ''' twice this run's concept 42, minus the year's accumulated 54B.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim acumuladoanualFaAho As Double = mANUALES("54B").AcumuladoAnual
            With mCONCEPTOS("54B")
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If .Capturado Then
                    If Not (.Cap1 = 0) Then
                        .Total = .Cap1
                    ElseIf Not (.Cap2 = 0) Then
                        .Total = .Cap2
                    ElseIf Not (.Cap3 = 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    ' El fondo de ahorro presuntamente regresa lo que aporto el trabajador
                    If Not (mSALDOS("54") Is Nothing) Then
                        ' Example: 5000 + 5000 + 2 × 250 − 1000 = 9500. Only the presence of
                        ' balance 54 is checked before 54A is read.
                        .Total = mSALDOS("54").Saldo + mSALDOS("54A").Saldo + (CONCEPTOS("42").Total * 2) - acumuladoanualFaAho

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the housing credit discount for concept 56. Credit type 1 or 4 is a percentage of
    ''' SueldoIntegrado, type 2 a fixed amount per month and type 3 a multiple of UMA or minimum
    ''' wage. Each is charged for a day count that is either proportional to the credit's days minus
    ''' absences, or the payroll's paid days.
    ''' </summary>
    Public Function d_56_CreditoInfonavitFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim IMPORTE As Double = 0
        Dim IMSS_MENSUAL As Double
        Dim IMSS As Double
        Dim SDI As Double
        Dim DIAS_DESCUENTO As Double
        Dim FALTAS_ADICIONAL As Double
        Dim DIAS_MES As Double
        Dim U As Double
        Dim ADIC As Double
        Dim Numdatos As Integer
        Dim Comando As String


        Try
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            ' Days in the month of the period's start, used by the credit 2 proration.
            DIAS_MES = DateTime.DaysInMonth(PERIODO.FechaInicial.Year, PERIODO.FechaInicial.Month)

            With mCONCEPTOS("56")

                'INFONAVIT 80
                If .Capturado Then
                    If Not (.Cap1 = 0) Then
                        .Total = .Cap1
                    ElseIf Not (.Cap2 = 0) Then
                        .Total = .Cap2
                    ElseIf Not (.Cap3 = 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Tipo_mov_infonavit 1 sets the discount to 0. Credit types outside 1 to 4
                    ' leave Total unchanged.
                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                            If mTRABAJADOR.InfonavitProporcional Then
                                ' SDI holds a day count here, starting from DiasCalculoInfonavit.
                                SDI = mTRABAJADOR.DiasCalculoInfonavit

                                ' Absences of types F, O, P, R and S from the credit's start date
                                ' to the end of the period are counted in gdtFALTAS, one row per
                                ' day.
                                Comando = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(PERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"

                                Dim DrFaltas As DataRow() = gdtFALTAS.Select(Comando)
                                Numdatos = DrFaltas.Length

                                Comando = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(PERIODO.FechaFinal, "dd/MM/yyyy") & "') and (clasificacion in ('I','M','T'))"

                                Dim DrInca As DataRow() = gdtINCAPACIDADES.Select(Comando)
                                Numdatos = Numdatos + DrInca.Length

                                ' Incapacities classified I, M or T in the same range are also
                                ' subtracted, and the result is floored at 0.
                                SDI = SDI - Numdatos

                                If SDI <= 0 Then SDI = 0
                            Else
                                ' The non-proportional day count adds vigencia, vacation,
                                ' paid-leave, pending and seventh days.
                                SDI = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            End If

                            'CREDITO CON VSM O UMA.
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                                'Si Infonavit No proporcional, aqui decidimos si lo dejamos igual si el credito es 20 o 25%, pero si es mayor a 25% solo bajamos a 25%
                                If Not (mTRABAJADOR.FechaOtorgamiento > CDate("30/1/1998")) Then

                                    'Dar valor de vsm y convertir credito a factor substituendo lo mismo por las faltas
                                    'Y se Convierte a UMAS
                                    Dim mUma As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    ' Wage expressed in UMA or minimum-wage multiples, used to
                                    ' find the table row where Rango_inferior < factor ≤
                                    ' Rango_superior.
                                    Dim Fac56VSM As Double = mTRABAJADOR.SueldoIntegrado / mUma
                                    Dim DrInfo As DataRow() = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & Fac56VSM & " AND Rango_superior >= " & Fac56VSM)

                                    If DrInfo.Length > 0 Then
                                        ' A ValorCredito of 20, 25 or 30 reads the column of that
                                        ' name. Any other value is used directly as the
                                        ' percentage. With no matching row, U stays 0 and so does
                                        ' Total.
                                        If mTRABAJADOR.ValorCredito = 20 Then
                                            U = DrInfo(0).Item("20%")
                                        ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                            U = DrInfo(0).Item("25%")
                                        ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                            U = DrInfo(0).Item("30%")
                                        Else
                                            U = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    U = mTRABAJADOR.ValorCredito
                                End If

                                ' Example: U 20, SueldoIntegrado 500 and 15 days give 20 × 500 ×
                                ' 15 / 100 = 1500.
                                .Total = U * ((mTRABAJADOR.SueldoIntegrado * (SDI))) / 100
                                ADIC = (mTRABAJADOR.SueldoIntegrado * DIAS_MES) * (U / 100)
                                IMPORTE = ADIC

                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                ' Example: ValorCredito 3000 in a 30-day month over 15 days gives
                                ' 1500.
                                .Total = (mTRABAJADOR.ValorCredito / DIAS_MES) * (SDI)
                                IMPORTE = (mTRABAJADOR.ValorCredito)
                                IMPORTE = (IMPORTE / 30) * DIAS_MES

                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                Dim vsm As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' Example: rate 100, ValorCredito 15 and Dias_Bim 60 give 50 per
                                ' day; 14 days plus 1 absence day gives 750.
                                .Total = (vsm * mTRABAJADOR.ValorCredito * 2 / PERIODO.Dias_Bim) * (SDI + mCONCEPTOS("DAUS").Total)
                                ADIC = (vsm) * mTRABAJADOR.ValorCredito
                                IMPORTE = ADIC
                                IMPORTE = (IMPORTE / 30) * DIAS_MES
                            End If
                        End If
                    Else
                        .Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavitFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the union fee for concept 58 when DVIG is nonzero. A captured Cap1 wins. Otherwise
    ''' a flat CuotaSindicalMonto applies to the company and branch combinations tested below, and
    ''' other S-category workers pay 3% of their daily wage per day worked.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim mUma As Double
            mUma = IIf(CONCEPTOS("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            CONCEPTOS("58").Total = 0
            If CONCEPTOS("58").Capturado Then
                CONCEPTOS("58").Total = CONCEPTOS("58").Cap1
            Else
                If Not CONCEPTOS("DVIG").Total = 0 Then
                    ' The flat amount needs category S, a nonzero parameter and a company outside
                    ' the listed codes. Alternatively, company 005 gets it with any branch other
                    ' than 005, whatever the category.
                    If (TRABAJADOR.CategoriaFactor.Trim = "S" And Not gPARAMS02.CuotaSindicalMonto = 0 And (TRABAJADOR.ClaveCompania.Trim <> "001" And TRABAJADOR.ClaveCompania.Trim <> "002" And TRABAJADOR.ClaveCompania.Trim <> "003" And TRABAJADOR.ClaveCompania.Trim <> "004" And TRABAJADOR.ClaveCompania.Trim <> "006" And TRABAJADOR.ClaveCompania.Trim <> "012" And TRABAJADOR.ClaveCompania.Trim <> "009")) Or (TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim <> "005") Then
                        CONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                        Exit Function
                    Else
                        If TRABAJADOR.CategoriaFactor.Trim = "S" Then
                            Dim mBase As Double = CONCEPTOS("DVIG").Total + CONCEPTOS("DPEND").Total
                            mBase -= CONCEPTOS("DAUS").Total
                            ' Example: SueldoDiario 400, DVIG 15, DPEND 0 and DAUS 1 give 400 ×
                            ' 0.03 × 14 = 168.
                            CONCEPTOS("58").Total = TRABAJADOR.SueldoDiario * 0.03 * mBase
                        End If
                    End If

                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For companies 009 or 012, S-category workers with at least one payroll day get concept 58A.
    ''' It is a captured Cap1, or whatever brings the month's accumulation up to 69. Example: 40
    ''' already taken gives 29; at 69 or more nothing is set.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                If TRABAJADOR.CategoriaFactor.Trim = "S" And CONCEPTOS("DNOM").Total >= 1 Then
                    If CONCEPTOS("58A").Capturado Then
                        CONCEPTOS("58A").Total = CONCEPTOS("58A").Cap1
                    Else
                        If ANUALES("58A").AcumuladoMensual < 69 Then
                            CONCEPTOS("58A").Total = 69 - ANUALES("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rules as concept 58A with a monthly target of 5. Example: 2 already taken gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                If TRABAJADOR.CategoriaFactor.Trim = "S" And CONCEPTOS("DNOM").Total >= 1 Then
                    If CONCEPTOS("58B").Capturado Then
                        CONCEPTOS("58B").Total = CONCEPTOS("58B").Cap1
                    Else
                        If ANUALES("58B").AcumuladoMensual < 5 Then
                            CONCEPTOS("58B").Total = 5 - ANUALES("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the housing insurance for concept 66, only when concept 56 has a discount this run.
    ''' ProcesarCalculoFiniquito must therefore call d_56_CreditoInfonavitFIN first. Without a
    ''' capture, it charges what is left of PolizaSeguroInfonavit after the bimonthly accumulation.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            'SEGUROS DE VIVIENDA MOD MARZO 2008
            If Not (CONCEPTOS("56").Total = 0) Then
                ' The first nonzero of Cap1, Cap2 and Cap3 is used. If all are 0, the result is 0.
                If CONCEPTOS("66").Capturado Then
                    If Not CONCEPTOS("66").Cap1 = 0 Then
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap1
                    ElseIf Not CONCEPTOS("66").Cap2 = 0 Then
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap2
                    ElseIf Not CONCEPTOS("66").Cap3 = 0 Then
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap3
                    Else
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap1
                    End If
                Else

                    ' Example: a policy of 15 with 10 already taken gives 5; at 15 or more it is
                    ' 0.
                    If ANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then

                        CONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit - ANUALES("66").AcumuladoBimestral

                    Else
                        CONCEPTOS("66").Total = 0
                    End If

                End If
            Else
                CONCEPTOS("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 99 takes Cap1 as an amount when captured and is otherwise left unchanged.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            With CONCEPTOS("99")
                If .Capturado Then
                    .Total = .Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes payroll days for DNOM from captured values, DVIG, or worked days less vacation,
    ''' paid leave and absences. Without PagoVigencia, it also copies each absence counter's Total
    ''' into its Cap1 and totals them in DAUS. Every path floors the result at 0.
    ''' </summary>
    Public Function c_DNOM_DiasDeNominaFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim dv As Double = 0
        Dim dd As Double = 0
        Dim diasm As Double = 0

        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' A captured DNOM also overwrites DVIG, so both counters agree for later steps.
            If CONCEPTOS("DNOM").Capturado Then
                CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Cap1
                CONCEPTOS("DVIG").Total = CONCEPTOS("DNOM").Cap1
            Else
                If CONCEPTOS("DVIG").Capturado Then
                    CONCEPTOS("DNOM").Total = CONCEPTOS("DVIG").Total
                Else
                    If gPARAMS02.PagoVigencia = "SI" Then
                        ' With PagoVigencia SI, dv and dd are still 0, so DNOM is worked days
                        ' minus vacation days plus seventh days.
                        CONCEPTOS("DNOM").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                        diasm = CONCEPTOS("DNOM").Total
                        CONCEPTOS("DNOM").Total = diasm - (dv + dd) + CONCEPTOS("SEPD").Total
                    Else

                        ' Example: 15 worked days, no seventh days, 2 vacation days and no paid
                        ' leave give 13 before absences.
                        diasm = TRABAJADOR.DiasTrabajados + CONCEPTOS("SEPD").Total
                        dv = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total
                        dd = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                        CONCEPTOS("DNOM").Total = diasm - dv

                        If CONCEPTOS("DNOM").Total < 0 Then CONCEPTOS("DNOM").Total = 0
                        ' Cap1 of each absence counter mirrors its Total, so later code can read
                        ' either.
                        CONCEPTOS("DIASF").Cap1 = CONCEPTOS("DIASF").Total
                        CONCEPTOS("DINCAP").Cap1 = CONCEPTOS("DINCAP").Total
                        CONCEPTOS("DIASM").Cap1 = CONCEPTOS("DIASM").Total
                        CONCEPTOS("DIAST").Cap1 = CONCEPTOS("DIAST").Total
                        CONCEPTOS("DIASO").Cap1 = CONCEPTOS("DIASO").Total
                        CONCEPTOS("DIASP").Cap1 = CONCEPTOS("DIASP").Total
                        CONCEPTOS("DIASR").Cap1 = CONCEPTOS("DIASR").Total
                        CONCEPTOS("DIASS").Cap1 = CONCEPTOS("DIASS").Total
                        CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DINCAP").Cap1 + CONCEPTOS("DIASM").Cap1 + CONCEPTOS("DIAST").Cap1 + CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1
                        CONCEPTOS("DAUS").Total = CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                        CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                        ' Example: DIASF 1 and DINCAP 2 give DAUS 3, so 13 becomes 10.
                        CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Total - CONCEPTOS("DAUS").Total
                    End If
                End If
            End If
            If CONCEPTOS("DNOM").Total < 0 Then CONCEPTOS("DNOM").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes vigencia days for DVIG: worked days minus vacation, paid leave, paternity, marriage
    ''' and bereavement days. With PagoVigencia NO and a category starting with Q, DVIG becomes 15
    ''' when the absence days reach 15. The result is floored at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajadosFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dv As Double = 0
        Dim dd As Double = 0

        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DVIG").Capturado Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
            Else
                ' Example: 15 worked days, DVAC 2 and DIASC 1 give 12.
                dv = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total + CONCEPTOS("DPXP").Total + CONCEPTOS("DMAT").Total + CONCEPTOS("DDEF").Total

                dd = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - dv

                'Mod 200611
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' dd sums unjustified, DIASO, unpaid-leave, lateness and suspension days.
                    If Mid(PERIODO.Categoria, 1, 1) = "Q" And dd >= 15 Then
                        CONCEPTOS("DVIG").Total = 15
                    End If
                End If
                If CONCEPTOS("DVIG").Total < 0 Then CONCEPTOS("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts general-illness incapacity days for DINCAP from the worker's absence table, one per
    ''' type-I row. It counts over the cut-off or the period dates, starting later if the worker's
    ''' last movement falls inside. Unlike the maternity and work-risk counters, it does not depend
    ''' on PagoVigencia.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim diasant As Integer = 0
        Dim diasact As Integer = 0
        Dim DrAUS As DataRow()

        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            diasant = 0
            diasact = 0

            If CONCEPTOS("DINCAP").Capturado Then
                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
            Else

                Dim Inicio, Fin As Date
                ' TipoCorteIncapacidades A selects the cut-off dates; any other value selects the
                ' period dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    Inicio = PERIODO.FechaCorteInicial
                    Fin = PERIODO.FechaCorteFinal
                Else
                    Inicio = PERIODO.FechaInicial
                    Fin = PERIODO.FechaFinal
                End If

                ' A last movement inside the window moves the start, so days before it are not
                ' counted.
                If TRABAJADOR.FechaUltimoMov >= Inicio And TRABAJADOR.FechaUltimoMov <= Fin Then
                    Inicio = TRABAJADOR.FechaUltimoMov
                End If

                Dim dtAusnt As DataTable = TRABAJADOR.GetAusentismos
                Dim DrCommand As String

                'DIAS DE INCAPACIDAD
                If Not dtAusnt Is Nothing Then
                    DrCommand = "(fecha_ausentismo>=#" & Format(Inicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(Fin, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                    DrAUS = dtAusnt.Select(DrCommand)
                    diasant = DrAUS.Length
                End If
                CONCEPTOS("DINCAP").Total = diasant

            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts maternity incapacity days for DIASM in gdtINCAPACIDADES, over the same window rules
    ''' as DINCAP. It runs only when PagoVigencia is NO; otherwise an uncaptured DIASM keeps its
    ''' previous Total.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidadFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            Dim diasant As Integer = 0


            If CONCEPTOS("DIASM").Capturado Then
                CONCEPTOS("DIASM").Total = CONCEPTOS("DIASM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim DrCommand As String
                    Dim DrAUS As DataRow()
                    Dim Inicio, Fin As Date

                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        Inicio = PERIODO.FechaCorteInicial
                        Fin = PERIODO.FechaCorteFinal
                    Else
                        Inicio = PERIODO.FechaInicial
                        Fin = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR.FechaUltimoMov >= Inicio And TRABAJADOR.FechaUltimoMov <= Fin Then
                        Inicio = TRABAJADOR.FechaUltimoMov
                    End If

                    DrCommand = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(Inicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(Fin, "dd/MM/yyyy") & "') and (clasificacion ='M')"

                    DrAUS = gdtINCAPACIDADES.Select(DrCommand)
                    diasant = DrAUS.Length

                    ' Payroll type 1 caps the count at 6. Example: 9 rows give 6.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And diasant > 6 Then diasant = 6

                    CONCEPTOS("DIASM").Cap1 = diasant
                    CONCEPTOS("DIASM").Total = diasant
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidadFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts work-risk incapacity days for DIAST the same way as DIASM, using clasificacion T and
    ''' the same cap of 6 for payroll type 1.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRTFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            Dim DiasI As Integer = 0


            If CONCEPTOS("DIAST").Capturado Then
                CONCEPTOS("DIAST").Total = CONCEPTOS("DIAST").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim DrCommand As String
                    Dim DrAUS As DataRow()

                    Dim Inicio, Fin As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        Inicio = PERIODO.FechaCorteInicial
                        Fin = PERIODO.FechaCorteFinal
                    Else
                        Inicio = PERIODO.FechaInicial
                        Fin = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR.FechaUltimoMov >= Inicio And TRABAJADOR.FechaUltimoMov <= Fin Then
                        Inicio = TRABAJADOR.FechaUltimoMov
                    End If

                    DrCommand = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(Inicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(Fin, "dd/MM/yyyy") & "') and (clasificacion ='T')"
                    DrAUS = gdtINCAPACIDADES.Select(DrCommand)
                    DiasI = DrAUS.Length

                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasI > 6 Then DiasI = 6

                    CONCEPTOS("DIAST").Cap1 = DiasI
                    CONCEPTOS("DIAST").Total = DiasI
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRTFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absences for DIASF from gdtFALTAS, one row per day, when PagoVigencia is
    ''' NO. The window uses TipoCorteAusentismo instead of the incapacity setting. Payroll type 1 is
    ''' capped at 6 days.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            Dim DiasF As Integer = 0

            If CONCEPTOS("DIASF").Capturado Then
                CONCEPTOS("DIASF").Total = CONCEPTOS("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim DrCommand As String
                    Dim DrAUS As DataRow()
                    Dim Inicio, Fin As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Inicio = PERIODO.FechaCorteInicial
                        Fin = PERIODO.FechaCorteFinal
                    Else
                        Inicio = PERIODO.FechaInicial
                        Fin = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR.FechaUltimoMov >= Inicio And TRABAJADOR.FechaUltimoMov <= Fin Then
                        Inicio = TRABAJADOR.FechaUltimoMov
                    End If

                    ' Every row for the worker in the date range counts; the absence type is not
                    ' filtered.
                    DrCommand = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(Inicio, "dd/MM/yyyy") & "' and fha194<='" & Format(Fin, "dd/MM/yyyy") & "')"

                    DrAUS = gdtFALTAS.Select(DrCommand)
                    DiasF = DrAUS.Length

                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasF > 6 Then DiasF = 6

                    CONCEPTOS("DIASF").Cap1 = DiasF
                    CONCEPTOS("DIASF").Total = DiasF
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes vigencia days for DVIG as worked days minus DVAC. A nonzero Cap1 or the Capturado
    ''' flag wins. Under PagoConfianza at month end, non-SA workers with more than 15 worked days in
    ''' a period of 15 or more days are limited to 15.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dv As Integer = 0

        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DVIG").Cap1 <> 0 Or CONCEPTOS("DVIG").Capturado Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
            Else

                'Para empresas con prestaciones de confianza.
                'Mod. 20091106
                If gPARAMS02.PagoConfianza = True Then
                    If Not (TRABAJADOR.TipoTrabajador.Trim = "SA") And PERIODO.IsMesFin = True Then
                        ' Example: 16 worked days, period 15 days and DVAC 2 give 13; with 10
                        ' worked days the result is 8.
                        If PERIODO.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15 Then
                            CONCEPTOS("DVIG").Total = 15 - CONCEPTOS("DVAC").Total
                        Else
                            CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                        End If
                    Else
                        CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                    End If
                Else

                    CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total

                End If

            End If
            If CONCEPTOS("DVIG").Total < 0 Then CONCEPTOS("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE between the period cut-off dates, stores
    ''' the count in DAUS and subtracts it from DVIG, floored at 0. Because it subtracts from DVIG,
    ''' a second call would subtract again.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO

        Dim dtAusnt As DataTable
        Dim DrAUS As DataRow()
        Dim DrCommand As String
        Dim dd As Integer

        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            Dim Mes_Anterior As Integer
            Dim Ejercicio_Anterior As Integer
            Dim Inicio_Anterior, Final_Actual As Date

            Mes_Anterior = CInt(PERIODO.FechaCorteFinal.Month.ToString) - 1
            Ejercicio_Anterior = PERIODO.FechaCorteFinal.Year.ToString

            If Not Mes_Anterior > 0 Then
                Mes_Anterior = 12
                Ejercicio_Anterior = Ejercicio_Anterior - 1
            End If

            Inicio_Anterior = CDate("23/" & Mes_Anterior & "/" & Ejercicio_Anterior)
            Final_Actual = CDate("22/" & CStr((PERIODO.FechaCorteFinal.Month.ToString)) & "/" & CStr(PERIODO.FechaCorteFinal.Year.ToString))

            dtAusnt = TRABAJADOR.GetAusentismos

            If Not dtAusnt Is Nothing Then
                ' Each matching absence row counts as one day. Without an absence table, dd keeps
                ' its default of 0.
                DrCommand = "(fecha_ausentismo>=#" & Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                DrAUS = dtAusnt.Select(DrCommand)
                dd = DrAUS.Length

            End If

            CONCEPTOS("DAUS").Total = 0
            CONCEPTOS("DAUS").Total = dd

            CONCEPTOS("DVIG").Total -= CONCEPTOS("DAUS").Total
            If CONCEPTOS("DVIG").Total < 0 Then CONCEPTOS("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the net TOTA as perceptions minus deductions, rounded to whole units. The rounding
    ''' difference goes to REDO and is added to DEDU so that PERC − DEDU still equals TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With CONCEPTOS
                ' Example: PERC 1000.37 and DEDU 200 give 800.37, so TOTA is 800, REDO 0.37 and
                ' DEDU 200.37. For 800.6, TOTA is 801 and REDO −0.4.
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Math.Round without a mode rounds halves to even, so 800.5 becomes 800.
                Dim valor_entero As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim valor_dec As Double = .Item("TOTA").Total - valor_entero
                valor_dec = Math.Round(valor_dec, 2)
                .Item("REDO").Total = valor_dec
                .Item("TOTA").Total = valor_entero
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Exemptions for the indemnity concepts are delegated to EXENTOS_INDEMNIZACION_G_.
    ''' ProcesarCalculoFiniquito calls it after concepts 32, 32A and 33 have their totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs one full settlement calculation for a worker on the shared collections, in a fixed
    ''' order. Later steps read totals, day counts and accumulators that earlier steps write, so
    ''' moving a call changes results.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)

        Try
            ' Absence and leave counters come first. DVIG and DNOM are derived from them.
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASM_DiasIncapacidadMaternidadFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIAST_DiasIncapacidadRTFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DMAT_DiasMatrimonio(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDEF_DiasDefunsion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' DVIG must follow DVAC and the leave counters it subtracts. DNOM reads DVIG when DVIG
            ' is captured, so it comes next.
            c_DVIG_DiasTrabajadosFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DNOM_DiasDeNominaFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Seventh-day computation runs only for periods whose Categoria is exactly SEMANAL
            ' after trimming.
            If mPERIODO.Categoria.Trim = "SEMANAL" Then c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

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
            p_02S_PermisoDefunsion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Overtime adds its taxed part to PGR1. Like the other perceptions, it must run before
            ' the gravado total is computed.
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
            ' p_20A_VacacionesProporcion rewrites DVAC and may flag concept 21, so it must precede
            ' p_21_PRIMA_VACACIONAL_FIN_. DVIG and DNOM above were computed with the earlier DVAC.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The indemnity concepts must have totals before c_EXENTOS_INDEMNIZACION_ computes
            ' their exemptions.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Concept 42 is computed before the savings-fund settlements, which add it in. Concept
            ' 44 assigns EX44 and 44A adds to it.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' Runs after p_20A_VacacionesProporcion, so its voucher days include the proportional
            ' vacation days in DVAC.
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Perception, exempt and gravado totals are computed after all perceptions, and before
            ' tax and deductions read them.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Tax runs after the gravado totals and before the deductions that follow it.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The housing credit and, later, its insurance are computed only when the worker has
            ' vigencia days. The insurance also depends on the credit's result.
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_56_CreditoInfonavitFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mCONCEPTOS("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Provisions run after deductions. Perceptions and deductions are then totalled again,
            ' so any later changes are reflected in the final figures.
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
